Imports System.IO
Imports System.Security.Cryptography

Public Class TripleDES
  Private proveedorTripleDes As TripleDESCryptoServiceProvider
  Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
    Dim sha1 As New SHA1CryptoServiceProvider

    ' Hash the key.
    Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
    Dim hash() As Byte = sha1.ComputeHash(keyBytes)

    ' Truncate or pad the hash.
    ReDim Preserve hash(length - 1)
    Return hash
  End Function

  Sub New(ByVal key As String)
    ' Initialize the crypto provider.
    proveedorTripleDes = New TripleDESCryptoServiceProvider
    proveedorTripleDes.Key = System.Text.Encoding.ASCII.GetBytes(key)
    Dim ivtexto As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
    proveedorTripleDes.IV = ivtexto
    proveedorTripleDes.Padding = PaddingMode.None
    proveedorTripleDes.Mode = CipherMode.CBC
  End Sub
  Function EncryptData(ByVal plaintext As String) As String

    ' The same printable hex as EncryptDataHex, which DecryptData(String) reads back.
    Return EncryptDataHex(plaintext)
  End Function
  Function EncryptDataHex(ByVal plaintext As String) As String

    ' Convert the plaintext string to a byte array.
    Dim plaintextBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(plaintext)

    ' Create the stream.
    Dim ms As New System.IO.MemoryStream
    ' Create the encoder to write to the stream.
    Dim encStream As New CryptoStream(ms, proveedorTripleDes.CreateEncryptor(), CryptoStreamMode.Write)

    ' Use the crypto stream to write the byte array to the stream.
    encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
    encStream.FlushFinalBlock()

    ' Convert the encrypted stream to a printable string.
    Return crypt.ArrayToHex(ms.ToArray)
  End Function
  Function DecryptData(ByVal encryptedtext As String) As String

    ' Convert the encrypted text string to a byte array.
    Dim encryptedBytes() As Byte = Convert.FromHexString(encryptedtext)

    '' Create the stream.
    Dim ms As New System.IO.MemoryStream
    ' Create the decoder to write to the stream.
    Dim decStream As New CryptoStream(ms, proveedorTripleDes.CreateDecryptor(), CryptoStreamMode.Write)

    ' Use the crypto stream to write the byte array to the stream.
    decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
    decStream.FlushFinalBlock()

    ' Convert the plaintext stream to a string.
    Return System.Text.Encoding.ASCII.GetString(ms.ToArray)


  End Function
  Function DecryptData(ByVal Encriptado As Byte()) As String
    '' Create the stream.
    Dim ms As New System.IO.MemoryStream
    ' Create the decoder to write to the stream.
    Dim decStream As New CryptoStream(ms, proveedorTripleDes.CreateDecryptor(), CryptoStreamMode.Write)

    ' Use the crypto stream to write the byte array to the stream.
    decStream.Write(Encriptado, 0, Encriptado.Length)
    decStream.FlushFinalBlock()

    ' Convert the plaintext stream to a string.
    Return System.Text.Encoding.ASCII.GetString(ms.ToArray)

  End Function

End Class
