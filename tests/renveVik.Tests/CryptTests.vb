Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Class CryptTests

    <Fact>
    Public Sub SHA1_y_SHA256_de_un_texto_conocido()
        ' Digests come back as upper-case hex with no separators.
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", crypt.SHA1ASCII("abc"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", crypt.SHA256("abc", System.Text.Encoding.UTF8))
    End Sub

    <Fact>
    Public Sub AES_y_TripleDES_devuelven_el_original()
        Dim datos = Encoding.UTF8.GetBytes("Factura 2024/001: 1.234,50 €")
        Dim clave = crypt.ArrayAleatorio(32)
        ' New Byte(15) {} is a 16-byte zero IV, because VB gives the upper bound. Encrypting and
        ' then decrypting with the same key and IV must return the input.
        Assert.Equal(datos, crypt.AES(crypt.AES(datos, True, clave, New Byte(15) {}), False, clave, New Byte(15) {}))
        Dim clave3 = crypt.ArrayAleatorio(24)
        ' Triple DES takes a 24-byte key and an 8-byte IV.
        Assert.Equal(datos, crypt.TripleDES(crypt.TripleDES(datos, True, clave3, New Byte(7) {}), False, clave3, New Byte(7) {}))
    End Sub

    <Fact>
    Public Sub EncriptarTexto_vuelve_con_la_clave_y_falla_con_otra()
        Dim cifrado = crypt.EncriptarTexto("texto secreto", "clave1")
        Assert.Equal("texto secreto", crypt.DesencriptarTexto(cifrado, "clave1"))
        ' A wrong key usually fails the padding check; if the padding happens to pass, the text differs.
        Dim otro As String = Nothing
        Try
            ' If the padding check throws, otro stays Nothing, and Nothing also differs from the
            ' original text.
            otro = crypt.DesencriptarTexto(cifrado, "clave2")
        Catch ex As Security.Cryptography.CryptographicException
        End Try
        Assert.NotEqual("texto secreto", otro)
    End Sub

    <Fact>
    Public Sub ComprimirCadena_da_gzip_del_texto()
        ' Reading the result through GZipStream as UTF-8 shows that the output is plain gzip of
        ' the UTF-8 text, accents included.
        Using gz As New GZipStream(New MemoryStream(Compresion.ComprimirCadena("canción ñ")), CompressionMode.Decompress), sr As New StreamReader(gz, Encoding.UTF8)
            Assert.Equal("canción ñ", sr.ReadToEnd)
        End Using
    End Sub

End Class
