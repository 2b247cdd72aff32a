Imports System.Text.RegularExpressions

''' <summary>
''' Checks a Spanish identity document: NIF (8 digits and a letter), NIE (X, Y or Z, 7 digits and
''' a letter) or CIF (letter, 7 digits and a check digit or letter). Spaces, hyphens and
''' dots are ignored, and case does not matter.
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
    ''' The leading letter counts as 0 (X), 1 (Y) or 2 (Z) and the rest is checked as a NIF.
    ''' </summary>
    Private Shared Function EsNIE(d As String) As Boolean
        Return Regex.IsMatch(d, "^[XYZ]\d{7}[A-Z]$") AndAlso EsNIF("XYZ".IndexOf(d(0)).ToString & d.Substring(1))
    End Function

    ''' <summary>
    ''' Check: the digits in even positions are added; those in odd positions are doubled and their
    ''' digits added. The digit is (10 - sum mod 10) mod 10 and the letter the one at that index in
    ''' "JABCDEFGHI". Companies A, B, E and H take a digit; N, P, Q, R, S and W a letter.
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
