Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Public Class clsEncryptDecrypt
    ''' <summary>
    ''' Encrypt and Decrypt derive the same key and IV from these shared fields; changing any of
    ''' them makes earlier ciphertexts undecryptable.
    ''' </summary>
    Private Shared passPhrase As String = "PASSPHRASE_PLACEHOLDER"

    Private Shared saltValue As String = "SALT_PLACEHOLDER"
    Private Shared hashAlgorithm As String = "SHA1"
    Private Shared passwordIterations As Integer = 6
    ''' <summary>
    ''' Sixteen ASCII characters give a 16-byte IV, matching Rijndael's default 128-bit block size.
    ''' </summary>
    Private Shared initVector As String = "A1B2C3D4E5F6G7H8"
    ''' <summary>
    ''' In bits; keySize / 8 yields a 16-byte key.
    ''' </summary>
    Private Shared keySize As Integer = 128

    ''' <summary>
    ''' Returns the Rijndael-CBC ciphertext as Base64 with trailing '=' removed, or an empty string
    ''' if anything throws.
    ''' </summary>
    Public Shared Function Encrypt(ByVal plainText As String) As String
        Dim Value As String
        Try
            Dim initVectorBytes As Byte()
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)
            Dim saltValueBytes As Byte()
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
            Dim plainTextBytes As Byte()
            plainTextBytes = Encoding.UTF8.GetBytes(plainText)
            Dim password As PasswordDeriveBytes
            password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
            Dim keyBytes As Byte()
            ' 128 / 8 = 16, so GetBytes returns a 16-byte key; the / operator yields a Double that
            ' VB converts to Integer.
            keyBytes = password.GetBytes(keySize / 8)
            Dim symmetricKey As RijndaelManaged
            symmetricKey = New RijndaelManaged
            symmetricKey.Mode = CipherMode.CBC
            Dim encryptor As ICryptoTransform
            encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
            Dim memoryStream As MemoryStream
            memoryStream = New MemoryStream
            Dim cryptoStream As CryptoStream
            cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
            ' FlushFinalBlock pads and writes the final block; reading the memory stream before
            ' this call would miss that block.
            cryptoStream.FlushFinalBlock()
            Dim cipherTextBytes As Byte()
            cipherTextBytes = memoryStream.ToArray
            memoryStream.Close()
            cryptoStream.Close()
            Dim cipherText As String
            cipherText = Convert.ToBase64String(cipherTextBytes)
            ' Padding '=' is stripped here and restored in Decrypt.
            Value = cipherText.TrimEnd("="c)
        Catch ex As Exception
            Value = ""
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Returns "-1" for empty input, "" if decoding or decryption fails, and otherwise the UTF-8
    ''' plaintext.
    ''' </summary>
    Public Shared Function Decrypt(ByVal cipherText As String) As String
        Dim Value As String
        Try
            If cipherText = "" Then
                Value = "-1"
                Return Value
            End If
            ' Restores Base64 padding: a 22-character input gets (4 - 2) Mod 4 = 2 '=' signs,
            ' while a length that is a multiple of 4 gets none.
            cipherText = cipherText & New String("="c, (4 - cipherText.Length Mod 4) Mod 4)
            Dim initVectorBytes As Byte()
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

            Dim cipherTextBytes As Byte()
            cipherTextBytes = Convert.FromBase64String(cipherText)

            Dim password As PasswordDeriveBytes
            password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)

            Dim keyBytes As Byte()
            keyBytes = password.GetBytes(keySize / 8)

            Dim symmetricKey As RijndaelManaged
            symmetricKey = New RijndaelManaged

            symmetricKey.Mode = CipherMode.CBC
            Dim decryptor As ICryptoTransform

            decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)

            Dim memoryStream As MemoryStream
            memoryStream = New MemoryStream(cipherTextBytes)

            Dim cryptoStream As CryptoStream
            cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)

            Dim plainTextBytes As Byte()
            ' ReDim sets the upper bound, giving Length + 1 bytes; the padded plaintext is never
            ' longer than the ciphertext, so the buffer is large enough.
            ReDim plainTextBytes(cipherTextBytes.Length)

            Dim decryptedByteCount As Integer
            decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)

            memoryStream.Close()
            cryptoStream.Close()

            Dim plainText As String
            ' Only decryptedByteCount bytes are decoded, so unused buffer bytes never reach the
            ' string.
            plainText = Encoding.UTF8.GetString(plainTextBytes, _
                                                0, _
                                                decryptedByteCount)
            Value = plainText
        Catch ex As Exception
            Value = ""
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Returns the MD5 of the string's ASCII bytes as 32 lowercase hex characters; Encoding.ASCII
    ''' turns non-ASCII characters into '?' before hashing.
    ''' </summary>
    Public Shared Function CreateHash(ByVal strString As String)
        Dim strHash As Byte()
        Dim CrypMD5 As MD5 = MD5.Create()
        Dim strData As Byte()

        strData = Encoding.ASCII.GetBytes(strString)
        strHash = CrypMD5.ComputeHash(strData)

        Dim sbCadenaHash As New StringBuilder()

        For intCounter As Integer = 0 To strHash.Length - 1
            ' The "x2" format writes each byte as two lowercase hex digits, for example 10 becomes
            ' "0a".
            sbCadenaHash.Append(strHash(intCounter).ToString("x2"))
        Next

        Return sbCadenaHash.ToString
    End Function

End Class
