Imports System.Runtime.CompilerServices

Namespace Extensiones
Partial Public Module StringExtensions
    ''' <summary>
    ''' HP Roman-8 characters from &amp;HA0 to &amp;HFE, in that order. Below &amp;HA0 the set
    ''' matches Windows.
    ''' </summary>
    Private ReadOnly Roman8Superior As String = ChrW(&HA0) & "ÀÂÈÊËÎÏ´ˋˆ¨˜ÙÛ₤¯Ýý°ÇçÑñ¡¿¤£¥§ƒ¢âêôûáéóúàèòùäëöüÅîØÆåíøæÄìÖÜÉïßÔÁÃãÐðÍÌÓÒÕõŠšÚŸÿÞþ·µ¶¾—¼½ªº«■»±"

    ''' <summary>
    ''' Hexadecimal text (two digits per byte) to a string, one character per byte.
    ''' </summary>
    <Extension()>
    Public Function HexToString(Hex As String) As String
        Return System.Text.Encoding.Latin1.GetString(Convert.FromHexString(Hex))
    End Function

    ''' <summary>
    ''' String whose characters are HP Roman-8 bytes to Windows text.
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
    ''' Replaces each character of Origen with the one at the same position in Destino; those not in
    ''' Permitidos become a space.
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
    ''' Nothing to an empty string.
    ''' </summary>
    <Extension()>
    Public Function NothingAVacio(Cadena As String) As String
        Return rennoNo8.Extensiones.ObjetoNothingAVacio(Cadena)
    End Function
End Module
End Namespace
