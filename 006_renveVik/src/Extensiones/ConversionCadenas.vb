Imports System.Runtime.CompilerServices

Namespace Extensiones
Partial Public Module StringExtensions
    ''' <summary>
    ''' Caracteres de HP Roman-8 de &amp;HA0 a &amp;HFE, en ese orden. Por debajo de &amp;HA0 el juego
    ''' coincide con Windows.
    ''' </summary>
    Private ReadOnly Roman8Superior As String = ChrW(&HA0) & "ÀÂÈÊËÎÏ´ˋˆ¨˜ÙÛ₤¯Ýý°ÇçÑñ¡¿¤£¥§ƒ¢âêôûáéóúàèòùäëöüÅîØÆåíøæÄìÖÜÉïßÔÁÃãÐðÍÌÓÒÕõŠšÚŸÿÞþ·µ¶¾—¼½ªº«■»±"

    ''' <summary>
    ''' Texto en hexadecimal (dos cifras por byte) a cadena, un carácter por byte.
    ''' </summary>
    <Extension()>
    Public Function HexToString(Hex As String) As String
        Return System.Text.Encoding.Latin1.GetString(Convert.FromHexString(Hex))
    End Function

    ''' <summary>
    ''' Cadena cuyos caracteres son bytes de HP Roman-8 a texto de Windows.
    ''' </summary>
    <Extension()>
    Public Function ConvierteDeRoman8AWindows(Cadena As String) As String
        Dim Resultado As New System.Text.StringBuilder(Cadena.Length)
        For Each c As Char In Cadena
            Dim i As Integer = AscW(c) - &HA0
            Resultado.Append(If(i >= 0 AndAlso i < Roman8Superior.Length, Roman8Superior(i), c))
        Next
        Return Resultado.ToString
    End Function

    ''' <summary>
    ''' Cambia cada carácter de Origen por el de la misma posición en Destino; los que no están en
    ''' Permitidos quedan como espacio.
    ''' </summary>
    <Extension()>
    Public Function ConvierteAAlfanumerico(Cadena As String, Origen As String, Destino As String, Permitidos As String) As String
        Dim Resultado As New System.Text.StringBuilder(Cadena.Length)
        For Each c As Char In Cadena
            Dim i As Integer = Origen.IndexOf(c)
            If i >= 0 Then c = Destino(i)
            Resultado.Append(If(Permitidos.IndexOf(c) >= 0, c, " "c))
        Next
        Return Resultado.ToString
    End Function

    ''' <summary>
    ''' Nothing a cadena vacía.
    ''' </summary>
    <Extension()>
    Public Function NothingAVacio(Cadena As String) As String
        Return rennoNo8.Extensiones.ObjetoNothingAVacio(Cadena)
    End Function
End Module
End Namespace
