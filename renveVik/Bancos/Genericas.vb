Namespace Bancos

''' <summary>
''' Bank calculations: IBAN (ISO 13616, modulo 97), check digits of a Spanish account and the
''' SEPA creditor identifier.
''' </summary>
Public Class Genericas

    ''' <summary>
    ''' An IBAN is valid when it has the form country, two digits and up to 30 letters or digits, and its
    ''' remainder modulo 97 is 1. Spaces do not count.
    ''' </summary>
    Public Shared Function IBANCorrecto(ByVal IBAN As String) As Boolean
        If IBAN Is Nothing Then Return False
        IBAN = IBAN.Replace(" ", "").ToUpperInvariant
        If Not System.Text.RegularExpressions.Regex.IsMatch(IBAN, "^[A-Z]{2}[0-9]{2}[A-Z0-9]{1,30}$") Then Return False
        Return Modulo97(IBAN.Substring(4) & IBAN.Substring(0, 4)) = 1
    End Function

    ''' <summary>
    ''' SEPA creditor identifier: country, check digits over NIF and country, suffix and NIF.
    ''' </summary>
    Public Shared Function CalcularIdentificadorSEPA(ByVal NIF As String, ByVal Pais As String, ByVal Sufijo As String) As String
        Return Pais & DigitosIBAN(NIF & Pais) & Sufijo & NIF
    End Function

    ''' <summary>
    ''' IBAN of an account: country, check digits and the account (bank, branch, check and number).
    ''' </summary>
    Public Shared Function CalcularIBAN(ByVal Pais As String, ByVal Entidad As String, ByVal Oficina As String, ByVal DC As String, ByVal Cuenta As String) As String
        Dim BBAN As String = Entidad & Oficina & DC & Cuenta
        Return Pais & DigitosIBAN(BBAN & Pais) & BBAN
    End Function

    ''' <summary>
    ''' The two check digits of a Spanish account: the first from bank and branch, the second
    ''' from the account number. The parts are padded with zeros on the left (4, 4 and 10 digits), so
    ''' it can also be called with numbers.
    ''' </summary>
    Public Shared Function CalcularDigitoControlBancario(ByVal Entidad As String, ByVal Oficina As String, ByVal Cuenta As String) As String
        Return DigitoControl("00" & Entidad.PadLeft(4, "0"c) & Oficina.PadLeft(4, "0"c)) & DigitoControl(Cuenta.PadLeft(10, "0"c))
    End Function

    Private Shared Function DigitoControl(ByVal Cifras As String) As String
        Dim Pesos() As Integer = {1, 2, 4, 8, 5, 10, 9, 7, 3, 6}
        Dim Suma As Integer = 0
        For i As Integer = 0 To 9
            Suma += (AscW(Cifras(i)) - 48) * Pesos(i)
        Next
        Dim Digito As Integer = 11 - Suma Mod 11
        Return If(Digito = 11, "0", If(Digito = 10, "1", Digito.ToString))
    End Function

    ''' <summary>
    ''' 98 minus the remainder modulo 97 of the string followed by "00", as two digits.
    ''' </summary>
    Private Shared Function DigitosIBAN(ByVal Cadena As String) As String
        Return (98 - Modulo97(Cadena & "00")).ToString("00")
    End Function

    ''' <summary>
    ''' Remainder modulo 97 of the string read as a number, with each letter as 10 (A) to 35 (Z).
    ''' </summary>
    Private Shared Function Modulo97(ByVal Cadena As String) As Integer
        Dim Resto As Integer = 0
        For Each c As Char In Cadena.ToUpperInvariant
            Dim Valor As Integer = If(Char.IsDigit(c), AscW(c) - 48, AscW(c) - 55)
            Resto = (Resto * If(Valor > 9, 100, 10) + Valor) Mod 97
        Next
        Return Resto
    End Function
End Class

End Namespace
