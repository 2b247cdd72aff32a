Imports System.Text.RegularExpressions

''' <summary>
''' Comprueba un documento de identidad español: NIF (8 cifras y letra), NIE (X, Y o Z, 7 cifras y
''' letra) o CIF (letra, 7 cifras y dígito o letra de control). Se ignoran espacios, guiones y
''' puntos y no distingue mayúsculas.
''' </summary>
Public Class ValidarDocumentoIdentidad
    Private Const LetrasNIF As String = "TRWAGMYFPDXBNJZSQVHLCKE"

    Public ReadOnly Property Documento As String
    Public ReadOnly Property EsCorrecto As Boolean

    Public Sub New(Documento As String)
        Me.Documento = Regex.Replace(If(Documento, "").ToUpperInvariant, "[\s.\-]", "")
        EsCorrecto = EsNIF(Me.Documento) OrElse EsNIE(Me.Documento) OrElse EsCIF(Me.Documento)
    End Sub

    Private Shared Function EsNIF(d As String) As Boolean
        Return Regex.IsMatch(d, "^\d{8}[A-Z]$") AndAlso LetrasNIF(CInt(d.Substring(0, 8)) Mod 23) = d(8)
    End Function

    ''' <summary>
    ''' La letra inicial vale 0 (X), 1 (Y) o 2 (Z) y el resto se comprueba como un NIF.
    ''' </summary>
    Private Shared Function EsNIE(d As String) As Boolean
        Return Regex.IsMatch(d, "^[XYZ]\d{7}[A-Z]$") AndAlso EsNIF("XYZ".IndexOf(d(0)).ToString & d.Substring(1))
    End Function

    ''' <summary>
    ''' Control: las cifras en posición par se suman; las de posición impar se doblan y se suman
    ''' sus dígitos. El dígito es (10 - suma mod 10) mod 10 y la letra la de ese índice en
    ''' "JABCDEFGHI". Las sociedades A, B, E y H llevan dígito; N, P, Q, R, S y W letra.
    ''' </summary>
    Private Shared Function EsCIF(d As String) As Boolean
        If Not Regex.IsMatch(d, "^[ABCDEFGHJNPQRSUVW]\d{7}[0-9A-J]$") Then Return False
        Dim suma As Integer = 0
        For i = 1 To 7
            Dim n = CInt(d(i).ToString)
            If i Mod 2 = 1 Then n = (n * 2) \ 10 + (n * 2) Mod 10
            suma += n
        Next
        Dim digito = (10 - suma Mod 10) Mod 10
        Dim control = d(8)
        If "ABEH".Contains(d(0)) Then Return control = CChar(digito.ToString)
        If "NPQRSW".Contains(d(0)) Then Return control = "JABCDEFGHI"(digito)
        Return control = CChar(digito.ToString) OrElse control = "JABCDEFGHI"(digito)
    End Function
End Class
