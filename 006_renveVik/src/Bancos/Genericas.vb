Namespace Bancos

''' <summary>
''' Cálculos bancarios: IBAN (ISO 13616, módulo 97), dígitos de control de la cuenta española y
''' identificador de acreedor SEPA.
''' </summary>
Public Class Genericas

    ''' <summary>
    ''' Un IBAN es correcto si tiene la forma país, dos dígitos y hasta 30 letras o cifras, y su
    ''' resto módulo 97 es 1. Los espacios no cuentan.
    ''' </summary>
    Public Shared Function IBANCorrecto(ByVal IBAN As String) As Boolean
        If IBAN Is Nothing Then Return False
        IBAN = IBAN.Replace(" ", "").ToUpperInvariant
        If Not System.Text.RegularExpressions.Regex.IsMatch(IBAN, "^[A-Z]{2}[0-9]{2}[A-Z0-9]{1,30}$") Then Return False
        Return Modulo97(IBAN.Substring(4) & IBAN.Substring(0, 4)) = 1
    End Function

    ''' <summary>
    ''' Identificador de acreedor SEPA: país, dígitos de control sobre NIF y país, sufijo y NIF.
    ''' </summary>
    Public Shared Function CalcularIdentificadorSEPA(ByVal NIF As String, ByVal Pais As String, ByVal Sufijo As String) As String
        Return Pais & DigitosIBAN(NIF & Pais) & Sufijo & NIF
    End Function

    ''' <summary>
    ''' IBAN de una cuenta: país, dígitos de control y la cuenta (entidad, oficina, control y número).
    ''' </summary>
    Public Shared Function CalcularIBAN(ByVal Pais As String, ByVal Entidad As String, ByVal Oficina As String, ByVal DC As String, ByVal Cuenta As String) As String
        Dim BBAN As String = Entidad & Oficina & DC & Cuenta
        Return Pais & DigitosIBAN(BBAN & Pais) & BBAN
    End Function

    ''' <summary>
    ''' Los dos dígitos de control de una cuenta española: el primero de entidad y oficina, el segundo
    ''' del número de cuenta. Las partes se completan con ceros a la izquierda (4, 4 y 10 cifras), de
    ''' modo que se puede llamar también con números.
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
    ''' 98 menos el resto módulo 97 de la cadena seguida de "00", con dos cifras.
    ''' </summary>
    Private Shared Function DigitosIBAN(ByVal Cadena As String) As String
        Return (98 - Modulo97(Cadena & "00")).ToString("00")
    End Function

    ''' <summary>
    ''' Resto módulo 97 de la cadena leída como número, con cada letra como 10 (A) a 35 (Z).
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
