' Encrypts and decrypts strings with AES under the module's single key, carrying the result as
' Base64. EncryptString draws a random IV on each call and prepends it to the ciphertext.
' DecryptString reads the first 16 bytes back as that IV, so both must agree on this layout and on
' the key. Encrypting the same text twice gives different output.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


Module CryptoFunctions

    Private ReadOnly key As String = "YOUR-32-CHARACTER-AES-KEY-HERE!!"

    Public Function EncryptString(ByVal input As String) As String
        Dim encryptor As Aes = Aes.Create()
        Dim IV As String

        ' AES accepts only 16, 24 or 32 key bytes, so the key string's UTF-8 length must be one of
        ' these or this assignment throws.
        encryptor.Key = Encoding.UTF8.GetBytes(key)
        encryptor.GenerateIV()
        Dim IVs = encryptor.IV
        Dim encryptTransformer As ICryptoTransform = encryptor.CreateEncryptor(encryptor.Key, IVs)


        Using msEnc As MemoryStream = New MemoryStream()

            Using csEnc As CryptoStream = New CryptoStream(msEnc, encryptTransformer, CryptoStreamMode.Write)

                Using swEnc As StreamWriter = New StreamWriter(csEnc)

                    swEnc.Write(input)

                End Using
            End Using

            ' Read only after the inner Using blocks close, because disposing the CryptoStream
            ' writes the final padded block. Example: 5 ASCII characters pad to 16 bytes, and
            ' adding the 16-byte IV gives 32 bytes, or 44 Base64 characters.
            Dim encryptedText As Byte() = msEnc.ToArray()

            Dim fullCipher As Byte() = New Byte(IVs.Length + encryptedText.Length - 1) {}

            Buffer.BlockCopy(IVs, 0, fullCipher, 0, IVs.Length)
            Buffer.BlockCopy(encryptedText, 0, fullCipher, IVs.Length, encryptedText.Length)
            'current code currently appends IV to the beginning of the encrypted text, so no need to store seperately.
            IV = Convert.ToBase64String(fullCipher)

            Return IV
        End Using
    End Function

    Public Function DecryptString(ByVal input As String) As String
        Dim inputArray As Byte() = Convert.FromBase64String(input)
        ' 16 is the AES block size, which is the length of the IV that EncryptString prepends.
        ' Decoded input shorter than 16 bytes cannot be split this way and throws.
        Dim iv As Byte() = New Byte(15) {}
        Dim cipher As Byte() = New Byte(inputArray.Length - iv.Length - 1) {}
        Buffer.BlockCopy(inputArray, 0, iv, 0, iv.Length)
        Buffer.BlockCopy(inputArray, iv.Length, cipher, 0, cipher.Length)

        Dim decryptor As Aes = Aes.Create()
        decryptor.Key = Encoding.UTF8.GetBytes(key)
        decryptor.IV = iv
        Dim decryptTransformer As ICryptoTransform = decryptor.CreateDecryptor(decryptor.Key, decryptor.IV)

        Using msDec As MemoryStream = New MemoryStream(cipher)

            Using csDec As CryptoStream = New CryptoStream(msDec, decryptTransformer, CryptoStreamMode.Read)

                Using srDec As StreamReader = New StreamReader(csDec)

                    Return srDec.ReadToEnd()

                End Using
            End Using
        End Using
    End Function
End Module
