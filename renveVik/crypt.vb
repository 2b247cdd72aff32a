' Gathers static helpers for text transformation, hashing, symmetric encryption and byte-array
' utilities. FEncS maps text character by character between two character sets under a numeric
' key, and first calls itself in mode 0 to expand bracketed set macros. The hash functions return
' uppercase hexadecimal digests of differently encoded input. The byte-array AES and TripleDES
' overloads wrap their stream overloads, and EncriptarTexto and DesencriptarTexto form a matched
' pair that shares a password-derived key and a Base64 layout with the IV in front.
Imports System.Text
Imports System.Security.Cryptography

Public Class crypt
    ''' <summary>
    ''' Works in two modes chosen by Xs0: zero expands bracket macros at the start of X into
    ''' character sets, and any other value maps X one character at a time from one set to another,
    ''' positive to encode and negative to decode with the same magnitude and the sets swapped. The
    ''' output has the same length as X, and the shifts come from a pseudo-random sequence seeded by
    ''' the key and the length of X, so decoding needs the same key, sets and length.
    ''' </summary>
    Public Shared Function FEncS(ByVal X As String, ByVal Jco0 As String, ByVal Jcd0 As String, ByVal Xs0 As Long) As String
        Dim S0 As String, WR As String, J As Long, C As Integer, CAD As String, FINC As Long
        Dim ACO As Long, ACD As Long, ACC As Long, ALCO As Long, ALCD As Long, ALC As Long, AORD As Long, APOX As Long, AX As String, ABA As String, DIR As Long
        Dim POS As Long, AXN As Long
        ' Recognised tokens are consumed only at the front of S0, and the loop stops at the first
        ' prefix that matches none, appending the rest literally; "[AM][N]xy" yields the 26
        ' capitals, the ten digits and then "xy", while "x[N]" comes back unchanged.
        If Xs0 = 0 Then  'Codificamos
            S0 = X
            Do
                J = 0
                If Left(S0, 3) = "[V]" Then WR = WR & "" : S0 = Mid(S0, 4) : J = 1
                If Left(S0, 4) = "[AM]" Then WR = WR & "ABCDEFGHIJKLMNOPQRSTUVWXYZ" : S0 = Mid(S0, 5) : J = 1
                If Left(S0, 4) = "[Am]" Then WR = WR & "abcdefghijklmnopqrstuvwxyz" : S0 = Mid(S0, 5) : J = 1
                If Left(S0, 3) = "[N]" Then WR = WR & "0123456789" : S0 = Mid(S0, 4) : J = 1
                If Left(S0, 4) = "[AN]" Then WR = WR & "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789" : S0 = Mid(S0, 5) : J = 1
                If Left(S0, 5) = "[JO1]" Then WR = WR & "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789ÁÉÍÓÚáéíóúÄËÏÖÜäëïöüÂÊÎÔÛâêîôûºªÑñÇç'.,+-_@/\* =#|!:;$%&" : S0 = Mid(S0, 6) : J = 1
                If Left(S0, 5) = "[JD1]" Then WR = WR & "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789ÁÉÍÓÚáéíóúÄËÏÖÜäëïöüÂÊÎÔÛâêîôûºªÑñÇç'.,+-_@/\*)=#|!:;$%&" : S0 = Mid(S0, 6) : J = 1
            Loop Until J = 0
            Return WR & S0
        Else  'Encriptamos/desencriptamos
            ' Keys whose magnitude is below 100000000 raise a runtime error, and the sign alone
            ' picks the direction.
            If Math.Abs(Xs0) < 100000000 Then Error 11
            Dim S As Integer = Math.Sign(Xs0)
            Dim JCOD, JCDE As String
            ' Decoding swaps the sets so that the loop always looks characters up in the set being
            ' read and writes into the other one.
            If S > 0 Then JCOD = Jco0 : JCDE = Jcd0 Else JCOD = Jcd0 : JCDE = Jco0
            'Eliminamos posibles caracteres de control en los juegos (RETORNO Y FIN COMENTARIO)
            JCOD = FEncS(JCOD, "", "", 0)
            JCDE = FEncS(JCDE, "", "", 0)
            ACO = Len(JCOD)
            ACC = Len(JCDE)
            ' A comparison that is True counts as -1 in VB, so an empty set stands for 256
            ' characters: ACO = 0 gives 0 - 256 * -1 = 256, while ACO = 62 gives 62. FINC holds
            ' this size only until the loop reuses it as the random offset.
            FINC = ACO - (256 * (ACO = 0))
            ALCD = ACC - (256 * (ACC = 0))
            ' In both directions ALCO ends up as the size of Jcd0, or 256 when it is empty, so
            ' encoding and decoding reduce positions by the same modulus.
            If S > 0 Then ALCO = ALCD Else ALCO = FINC
            ' Adding a multiple of the input length gives texts of different lengths under the
            ' same key different seeds, and APOX is the starting shift.
            AORD = Math.Abs(Xs0) + 611957 * (Len(X) Mod 1000)
            APOX = Math.Abs(Xs0) Mod ALCO
            For C = 1 To Len(X)
                AX = Mid(X, C, 1)
                ' POS is the 1-based position of the character in the source set, or its character
                ' code plus one when that set is empty; a character missing from the set raises a
                ' runtime error on the next line.
                If ACO <> 0 Then POS = InStr(JCOD, AX) Else POS = Asc(AX) + 1 'Busca en juego Si no está SALE CON ERROR
                If POS = 0 Then CAD = "" : Error 11
                ' Advances the seed as 16807 times AORD modulo 2147483647, splitting by 127773 so
                ' the products stay within Long; a negative result is wrapped back into range on
                ' the next line.
                AORD = (16807 * (AORD Mod 127773&)) - (2836 * (AORD \ 127773&))
                If AORD < 0 Then AORD = AORD + 2147483647
                ' Scales the seed to an offset from 0 to ALCO - 1.
                FINC = Int(AORD / 2147483647.0# * ALCO)
                ' Shifts POS forward or backward by FINC + APOX around the set, and adding 2 *
                ' ALCO keeps the sum non-negative because VB Mod keeps the sign of the dividend.
                ' With ALCO 10, POS 3, FINC 4 and APOX 5, encoding gives (2 + 9 + 20) Mod 10 + 1 =
                ' 2, and decoding POS 2 gives (1 - 9 + 20) Mod 10 + 1 = 3.
                DIR = ((POS - 1 + S * (FINC + APOX) + 2 * ALCO) Mod ALCO) + 1
                ' AXN is the plaintext position in both directions, so APOX evolves the same way
                ' when encoding and decoding, and each shift depends on every earlier character.
                If S > 0 Then AXN = POS Else AXN = DIR
                APOX = (APOX + AXN * 17) Mod ALCO
                ' An empty target set writes the character whose code is DIR - 1.
                If ACC <> 0 Then ABA = Mid(JCDE, DIR, 1) Else ABA = Chr(DIR - 1)
                CAD = CAD & ABA
            Next C
            Return CAD
        End If
    End Function

    ''' <summary>
    ''' Encodes with ASCII, so characters outside that range become '?' before hashing and different
    ''' non-ASCII strings can give the same digest; the result is 40 uppercase hex digits.
    ''' </summary>
    Public Shared Function SHA1ASCII(ByVal strToHash As String) As String
        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim bytesToHash() As Byte
        bytesToHash = System.Text.Encoding.ASCII.GetBytes(strToHash)
        bytesToHash = sha1Obj.ComputeHash(bytesToHash)
        Dim hEx As String = ""
        For Each b As Byte In bytesToHash
            hEx += b.ToString("x2")
        Next
        Return hEx.ToUpper
    End Function
    ''' <summary>
    ''' Hashes the UTF-16 little-endian bytes, so the result differs from SHA1ASCII even for plain
    ''' ASCII text.
    ''' </summary>
    Public Shared Function SHA1(ByVal strToHash As String) As String
        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim bytesToHash() As Byte
        bytesToHash = System.Text.Encoding.Unicode.GetBytes(strToHash)
        bytesToHash = sha1Obj.ComputeHash(bytesToHash)
        Dim hEx As String = ""
        For Each b As Byte In bytesToHash
            hEx += b.ToString("x2")
        Next
        Return hEx.ToUpper
    End Function
    Public Shared Function SHA1(ByVal Datos As Byte()) As String
        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim bytesToHash() As Byte
        bytesToHash = Datos
        bytesToHash = sha1Obj.ComputeHash(bytesToHash)
        Dim hEx As String = ""
        For Each b As Byte In bytesToHash
            hEx += b.ToString("x2")
        Next
        Return hEx.ToUpper
    End Function
    Public Shared Function SHA256(ByVal Datos As Byte()) As String
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim hashArray() As Byte = sha.ComputeHash(Datos)
            Dim hexString As New System.Text.StringBuilder()
            For Each b As Byte In hashArray
                hexString.Append(b.ToString("x2"))
            Next
            Return hexString.ToString.ToUpper
        End Using
    End Function
    ''' <summary>
    ''' Defaults to UTF-16 little-endian like SHA1(String); passing Encoding.UTF8 hashes UTF-8 bytes
    ''' instead, and the result is 64 uppercase hex digits.
    ''' </summary>
    Public Shared Function SHA256(ByVal Cadena As String, Optional encoding As System.Text.Encoding = Nothing) As String
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            If encoding Is Nothing Then encoding = System.Text.Encoding.Unicode
            Dim bytesToHash() As Byte = encoding.GetBytes(Cadena)
            Dim hashArray() As Byte = sha.ComputeHash(bytesToHash)
            Dim hexString As New System.Text.StringBuilder()
            For Each b As Byte In hashArray
                hexString.Append(b.ToString("x2"))
            Next
            Return hexString.ToString.ToUpper
        End Using
    End Function
    ''' <summary>
    ''' Both inputs are trimmed and joined with the salt last before UTF-8 hashing, so "abc " with
    ''' salt "x" gives the same digest as "abc" with "x".
    ''' </summary>
    Public Shared Function ObtenerCadenaHashSHA256AportandoSal(ByVal cadenaQueQuieroHashear As String, ByVal sal As String)
        Dim sBuilder As New StringBuilder()
        Dim data() As Byte = GetHashSHA256(cadenaQueQuieroHashear, sal)
        For Each d As Byte In data
            sBuilder.Append(d.ToString("X2"))
        Next d
        Return sBuilder.ToString()
    End Function
    Private Shared Function GetHashSHA256(ByVal cadenaQueQuieroHashear As String, ByVal sal As String) As Byte()
        Using hasher As HashAlgorithm = System.Security.Cryptography.SHA256.Create()
            Dim BinaryValue As Byte() = hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes(String.Format("{0}{1}", cadenaQueQuieroHashear.Trim(), sal.Trim())))
            Return BinaryValue
        End Using
    End Function

    'Codificación
    Public Shared Function AES(ByVal streamOrigen As System.IO.Stream, ByVal encriptar As Boolean, ByVal clave As Byte(), ByVal IV As Byte(), ByVal streamDestino As System.IO.Stream, Optional ByVal padding As PaddingMode = PaddingMode.PKCS7) As Long
        ' Any failure, including the argument checks, is rethrown with a "Calculando AES." prefix
        ' and the original exception as inner exception.
        Try
            If streamOrigen Is Nothing Then Throw New System.Exception("'streamOrigen' es Nothing.")
            If clave Is Nothing Then Throw New System.Exception("'clave' es Nothing.")
            If IV Is Nothing Then Throw New System.Exception("'IV' es Nothing.")
            If streamDestino Is Nothing Then Throw New System.Exception("'streamDestino' es Nothing.")
            Dim aesAlg = New System.Security.Cryptography.AesCryptoServiceProvider()
            aesAlg.Padding = padding
            aesAlg.Mode = CipherMode.CBC
            ' The key must be 16, 24 or 32 bytes and the IV 16 bytes, otherwise these setters
            ' throw.
            aesAlg.Key = clave
            aesAlg.IV = IV
            Dim cryptoTransform As ICryptoTransform
            If encriptar Then cryptoTransform = aesAlg.CreateEncryptor() Else cryptoTransform = aesAlg.CreateDecryptor()
            ' The CryptoStream is not disposed here, so the destination stream is left open for
            ' the caller.
            Dim cryptoStream As New CryptoStream(streamDestino, cryptoTransform, CryptoStreamMode.Write)
            ' Rewinds the source, which therefore must be seekable, so the whole stream is
            ' processed whatever its current position.
            streamOrigen.Position = 0
            Dim buffer(4095) As Byte
            Dim bytesRead As Int32
            ' Recording the starting position makes the return value count only the bytes this
            ' call wrote, even when the destination already holds data.
            Dim PIni As Long = streamDestino.Position
            While True
                bytesRead = streamOrigen.Read(buffer, 0, 4096)
                If bytesRead = 0 Then Exit While
                cryptoStream.Write(buffer, 0, bytesRead)
            End While
            ' Writes the final padded block; without it the last partial block would be missing
            ' from the destination.
            cryptoStream.FlushFinalBlock()
            Dim PFin As Long = streamDestino.Position
            Return PFin - PIni
        Catch ex As System.Exception
            Throw New System.Exception("Calculando AES." & vbNewLine & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Wraps the stream overload with memory streams; with PKCS7, encrypting 20 bytes yields 32,
    ''' and decrypting those 32 returns the original 20.
    ''' </summary>
    Public Shared Function AES(ByVal bytesOrigen As Byte(), ByVal encriptar As Boolean, ByVal clave As Byte(), ByVal IV As Byte(), Optional ByVal padding As PaddingMode = PaddingMode.PKCS7) As Byte()
        If bytesOrigen Is Nothing Then Throw New System.Exception("Calculando AES: 'bytesOrigen' es Nothing.")
        Dim sOrigen As New System.IO.MemoryStream(bytesOrigen)
        Dim sDestino As New System.IO.MemoryStream()
        AES(sOrigen, encriptar, clave, IV, sDestino, padding)
        Return sDestino.ToArray()
    End Function
    ''' <summary>
    ''' Follows the same flow as the stream AES overload but with an 8-byte block, so the key must
    ''' be 16 or 24 bytes and the IV 8 bytes, and errors carry a "Calculando TripleDES." prefix.
    ''' </summary>
    Public Shared Function TripleDES(ByVal streamOrigen As System.IO.Stream, ByVal encriptar As Boolean, ByVal clave As Byte(), ByVal IV As Byte(), ByVal streamDestino As System.IO.Stream, Optional ByVal padding As PaddingMode = PaddingMode.PKCS7) As Long
        Try
            If streamOrigen Is Nothing Then Throw New System.Exception("'streamOrigen' es Nothing.")
            If clave Is Nothing Then Throw New System.Exception("'clave' es Nothing.")
            If IV Is Nothing Then Throw New System.Exception("'IV' es Nothing.")
            If streamDestino Is Nothing Then Throw New System.Exception("'streamDestino' es Nothing.")
            Dim tdes = New System.Security.Cryptography.TripleDESCryptoServiceProvider()
            tdes.Padding = padding
            tdes.Mode = CipherMode.CBC
            tdes.Key = clave
            tdes.IV = IV
            Dim cryptoTransform As ICryptoTransform
            If encriptar Then cryptoTransform = tdes.CreateEncryptor() Else cryptoTransform = tdes.CreateDecryptor()
            Dim cryptoStream As New CryptoStream(streamDestino, cryptoTransform, CryptoStreamMode.Write)
            streamOrigen.Position = 0
            Dim buffer(4095) As Byte
            Dim bytesRead As Int32
            Dim PIni As Long = streamDestino.Position
            While True
                bytesRead = streamOrigen.Read(buffer, 0, 4096)
                If bytesRead = 0 Then Exit While
                cryptoStream.Write(buffer, 0, bytesRead)
            End While
            cryptoStream.FlushFinalBlock()
            Dim PFin As Long = streamDestino.Position
            Return PFin - PIni
        Catch ex As System.Exception
            Throw New System.Exception("Calculando TripleDES." & vbNewLine & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' With PKCS7, 20 input bytes encrypt to 24.
    ''' </summary>
    Public Shared Function TripleDES(ByVal bytesOrigen As Byte(), ByVal encriptar As Boolean, ByVal clave As Byte(), ByVal IV As Byte(), Optional ByVal padding As PaddingMode = PaddingMode.PKCS7) As Byte()
        If bytesOrigen Is Nothing Then Throw New System.Exception("Calculando TripleDES: 'bytesOrigen' es Nothing.")
        Dim sOrigen As New System.IO.MemoryStream(bytesOrigen)
        Dim sDestino As New System.IO.MemoryStream()
        TripleDES(sOrigen, encriptar, clave, IV, sDestino, padding)
        Return sDestino.ToArray()
    End Function
    'funciones de utilidad

    Public Shared Function ArrayAleatorio(ByVal numBytes As Integer) As Byte()
        ' Fills the array from the cryptographic random generator, and numBytes 0 gives an empty
        ' array.
        Dim c As New System.Security.Cryptography.RNGCryptoServiceProvider()
        Dim b(numBytes - 1) As Byte
        c.GetBytes(b)
        Return b
    End Function
    Public Shared Function ArraysIguales(ByVal a1 As Byte(), ByVal a2 As Byte(), Optional longitudMin As Integer = -1) As Boolean
        If longitudMin < -1 Then Throw New System.Exception("ArraysIguales(): Parámetro longitudMin < -1")
        ' Two Nothing arrays count as equal only when no minimum length is requested, and a
        ' Nothing array is never equal to a real one.
        If a1 Is Nothing OrElse a2 Is Nothing Then Return (longitudMin = -1 And a1 Is Nothing And a2 Is Nothing)
        If a1.Length <> a2.Length Then Return False
        ' A positive longitudMin rejects even identical arrays that are shorter, for example two
        ' equal 4-byte arrays with longitudMin 8.
        If a1.Length < longitudMin Then Return False
        For i As Integer = 0 To a1.Length - 1
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Puts the separator only between bytes: {&amp;H0A, &amp;HFF} with "-" gives "0A-FF", and
    ''' Nothing or an empty array gives "".
    ''' </summary>
    Public Shared Function ArrayToHex(ByVal a As Byte(), Optional ByVal separador As String = "") As String
        Dim s As String = ""
        If (Not a Is Nothing AndAlso a.Length > 0) Then
            For i As Integer = 0 To a.Length - 2
                s &= String.Format("{0:X2}", a(i)) & separador
            Next
            s &= String.Format("{0:X2}", a(a.Length - 1))
        End If
        Return s
    End Function
    ''' <summary>
    ''' The SHA-256 digest of the UTF-8 password is a 32-byte key, so EncriptarTexto and
    ''' DesencriptarTexto use AES-256.
    ''' </summary>
    Private Shared Function GetKey(password As String) As Byte()
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(password))
        End Using
    End Function
    Public Shared Function EncriptarTexto(Texto As String, password As String) As String
        Dim key = GetKey(password)
        Dim aes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
        aes.Key = key
        aes.Mode = CipherMode.CBC
        aes.Padding = PaddingMode.PKCS7
        ' A fresh random IV on each call makes the same text and password give different output
        ' every time.
        aes.GenerateIV()
        Dim ivBytes = aes.IV
        Dim encryptor As ICryptoTransform = aes.CreateEncryptor()
        Dim plainBytes = Encoding.UTF8.GetBytes(Texto)
        Dim ms As New IO.MemoryStream()
        ' The IV goes first so DesencriptarTexto can read it back: "hola" becomes 16 IV bytes plus
        ' one 16-byte block, 32 bytes in all, which is 44 Base64 characters.
        ms.Write(ivBytes, 0, ivBytes.Length)
        Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
            cs.Write(plainBytes, 0, plainBytes.Length)
            cs.FlushFinalBlock()
        End Using
        Return Convert.ToBase64String(ms.ToArray())
    End Function
    Public Shared Function DesencriptarTexto(Texto As String, password As String) As String
        Dim cipherBytes = Convert.FromBase64String(Texto)
        Dim key = GetKey(password)
        Dim aes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
        aes.Key = key
        aes.Mode = CipherMode.CBC
        aes.Padding = PaddingMode.PKCS7
        ' Takes the first 16 bytes as the IV and decrypts the rest, matching the layout
        ' EncriptarTexto writes; input shorter than 16 bytes makes Array.Copy throw.
        Dim iv(15) As Byte
        Array.Copy(cipherBytes, iv, iv.Length)
        aes.IV = iv
        Dim decryptor As ICryptoTransform = aes.CreateDecryptor()
        Dim ms As New IO.MemoryStream()
        Using cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Write)
            cs.Write(cipherBytes, iv.Length, cipherBytes.Length - iv.Length)
            ' With a wrong password the key differs, so the padding check here usually fails with
            ' a CryptographicException.
            cs.FlushFinalBlock()
        End Using
        Return Encoding.UTF8.GetString(ms.ToArray())
    End Function
End Class
