Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Extensiones
Partial Public Module StringExtensions
    ''' <summary>
    ''' Cuts the string to at most Longitud characters. Nothing stays Nothing.
    ''' </summary>
    <Extension()>
    Public Function Acortar(Cadena As String, Longitud As Integer) As String
        If Cadena Is Nothing OrElse Cadena.Length <= Longitud Then Return Cadena
        Return Cadena.Substring(0, Longitud)
    End Function

    ''' <summary>
    ''' An e-mail address with a user, "@" and a domain with a dot, without spaces.
    ''' </summary>
    <Extension()>
    Public Function EsEmailValido(Cadena As String) As Boolean
        If String.IsNullOrWhiteSpace(Cadena) Then Return False
        Return Regex.IsMatch(Cadena, "^[^@\s]+@[^@\s]+\.[^@\s.]+$")
    End Function

    ''' <summary>
    ''' Removes accents and diaereses: "canción" gives "cancion" and "ñ" gives "n".
    ''' </summary>
    <Extension()>
    Public Function RemoveDiacritics(Cadena As String) As String
        Dim normalizedText As String = Cadena.Normalize(NormalizationForm.FormD)
        Return String.Concat(normalizedText.Where(Function(ch) CharUnicodeInfo.GetUnicodeCategory(ch) <> UnicodeCategory.NonSpacingMark)).Normalize(NormalizationForm.FormC)
    End Function
End Module
End Namespace
