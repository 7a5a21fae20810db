Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' mEncrypt and mDecrypt apply RijndaelSimple with the fixed module parameters, so mDecrypt
''' reverses mEncrypt only while those values stay unchanged.
''' </summary>
Module Encryption

    Dim passPhrase As String = "<passphrase>" ' can be any string
    Dim saltValue As String = "<salt-value>" ' can be any string
    Dim hashAlgorithm As String = "SHA1"
    Dim passwordIterations As Int16 = 3 ' can be any number
    Dim initVector As String = "<INIT-VECTOR-16>" ' must be 16 bytes
    ''' <summary>
    ''' In bits; divided by 8 for a 16-byte key.
    ''' </summary>
    Dim keySize As Int16 = 128

    Public Function mEncrypt(mStr As String) As String
        Return RijndaelSimple.Encrypt(mStr, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
    End Function

    Public Function mDecrypt(mStr As String) As String
        Return RijndaelSimple.Decrypt(mStr, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
    End Function

    Public Class RijndaelSimple

            ''' <summary>
            ''' Encodes the text as UTF-8, derives the key from passphrase and salt with
            ''' PasswordDeriveBytes, encrypts in CBC mode with the default PKCS7 padding, and
            ''' returns Base64. Five bytes pad to one 16-byte block and give 24 Base64 characters,
            ''' while 16 bytes pad to 32 and give 44 characters.
            ''' </summary>
            Public Shared Function Encrypt(plainText As String, passPhrase As String, saltValue As String,
            hashAlgorithm As String, passwordIterations As Integer, initVector As String,
            keySize As Integer) As String

                Dim initVectorBytes As Byte()
                ' One byte per ASCII character; the length must equal the 16-byte block size or
                ' CreateEncryptor rejects it.
                initVectorBytes = Encoding.ASCII.GetBytes(initVector)

                Dim saltValueBytes As Byte()
                saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

                Dim plainTextBytes As Byte()
                plainTextBytes = Encoding.UTF8.GetBytes(plainText)

                Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)

                Dim keyBytes As Byte()
                keyBytes = password.GetBytes(CInt(keySize / 8))

                Dim symmetricKey As New RijndaelManaged()
                symmetricKey.Mode = CipherMode.CBC

                Dim encryptor As ICryptoTransform
                encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)

                Dim memoryStream As MemoryStream
                memoryStream = New MemoryStream()

                Dim cryptoStream As CryptoStream
                cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)

                cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
                ' Writes the final padded block; without it the last block would be missing from
                ' the memory stream.
                cryptoStream.FlushFinalBlock()

                Dim cipherTextBytes As Byte()
                cipherTextBytes = memoryStream.ToArray()

                memoryStream.Close()
                cryptoStream.Close()

                Dim cipherText As String
                cipherText = Convert.ToBase64String(cipherTextBytes)

                Return cipherText
            End Function

            ''' <summary>
            ''' Reverses Encrypt and needs the same passphrase, salt, hash name, iteration count,
            ''' vector and key size. Malformed Base64 raises FormatException, and a wrong key or
            ''' damaged data usually fails the padding check with an exception.
            ''' </summary>
            Public Shared Function Decrypt(cipherText As String, passPhrase As String, saltValue As String, hashAlgorithm As String, passwordIterations As Integer, initVector As String, keySize As Integer) As String

                Dim initVectorBytes As Byte()
                initVectorBytes = Encoding.ASCII.GetBytes(initVector)

                Dim saltValueBytes As Byte()
                saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

                Dim cipherTextBytes As Byte()
                cipherTextBytes = Convert.FromBase64String(cipherText)

                Dim password As PasswordDeriveBytes
                password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)

                Dim keyBytes As Byte()
                keyBytes = password.GetBytes(CInt(keySize / 8))

                Dim symmetricKey As RijndaelManaged
                symmetricKey = New RijndaelManaged()

                symmetricKey.Mode = CipherMode.CBC

                Dim decryptor As ICryptoTransform
                decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)

                Dim memoryStream As MemoryStream
                memoryStream = New MemoryStream(cipherTextBytes)

                Dim cryptoStream As CryptoStream
                cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)

                Dim plainTextBytes As Byte()
                ' ReDim sets the upper bound, so the buffer is one byte longer than the
                ' ciphertext, which is never shorter than the plaintext after padding is removed.
                ReDim plainTextBytes(cipherTextBytes.Length)

                Dim decryptedByteCount As Integer
                decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)

                memoryStream.Close()
                cryptoStream.Close()

                Dim plainText As String
                ' Only the bytes actually read are decoded, so the unused tail of the buffer is
                ' not turned into characters.
                plainText = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)

                Return plainText

            End Function

        End Class

End Module
