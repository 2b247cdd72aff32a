Public Class TripleDESTests
    <Fact>
    Public Sub EncryptDataHex_ConClaveDe16Caracteres()
        Dim cifrador As New renveVik.TripleDES("0123456789ABCDEF")

        Dim hex = cifrador.EncryptDataHex("ABCDEFGH12345678")

        ' 3DES-CBC (two keys), zero IV, no padding: the value openssl gives for the same input.
        Assert.Equal("2EB5CFEA795A08B7958936EC7D786815", hex)
        Assert.Equal("ABCDEFGH12345678", cifrador.DecryptData(Convert.FromHexString(hex)))
        ' The text methods give the same printable hex, and DecryptData reads it back as text.
        Assert.Equal(hex, cifrador.EncryptData("ABCDEFGH12345678"))
        Assert.Equal("ABCDEFGH12345678", cifrador.DecryptData(hex))
    End Sub
End Class
