Public Class CryptTests

    <Fact>
    Public Sub SHA1_y_SHA256_de_un_texto_conocido()
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", crypt.SHA1ASCII("abc"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", crypt.SHA256("abc", System.Text.Encoding.UTF8))
    End Sub

End Class
