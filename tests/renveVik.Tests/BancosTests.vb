Imports renveVik.Bancos

Public Class BancosTests
    <Fact>
    Public Sub Genericas_CalculanYCompruebanDatosBancariosConocidos()
        ' The entity, office and account together give the two check digits of a Spanish account
        ' number.
        Assert.Equal("45", Genericas.CalcularDigitoControlBancario("2100", "0418", "0200051332"))
        ' ucExtractosBancarios calls it with numbers: the leading zeros come back.
        Assert.Equal("45", Genericas.CalcularDigitoControlBancario(CInt("2100"), CInt("0418"), CDbl("0200051332")))
        ' The digits come back as two characters, so a zero first digit is kept.
        Assert.Equal("01", Genericas.CalcularDigitoControlBancario("0000", "0000", "1000000000"))
        ' The IBAN joins the country code, its check digits 91, the entity, the office, the
        ' control digits 45 and the account.
        Assert.Equal("ES9121000418450200051332", Genericas.CalcularIBAN("ES", "2100", "0418", "45", "0200051332"))
        ' Spaces in the IBAN are ignored. A changed last digit fails the check, and so does a
        ' hyphenated, shortened number.
        Assert.True(Genericas.IBANCorrecto("ES91 2100 0418 4502 0005 1332"))
        Assert.False(Genericas.IBANCorrecto("ES9121000418450200051333"))
        Assert.False(Genericas.IBANCorrecto("ES91-2100"))
        Assert.Equal("DE98ZZZ09999999999", Genericas.CalcularIdentificadorSEPA("09999999999", "DE", "ZZZ"))
    End Sub
End Class
