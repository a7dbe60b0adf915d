Imports System
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

Namespace VScodePrint2015

    Public Class clsEandD

        Public Shared Function Decrypt(ByVal cipherText As String, ByVal KeyBytes As Byte(), ByVal saltValue As String, ByVal initVector As String) As String

            ' Convert strings into byte arrays.
            Dim bytIv As Byte() = Encoding.ASCII.GetBytes(initVector)
            Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)

            ' Convert base64-encoded string to 
            ' byte array.
            Dim cipherTextBytes As Byte() = Convert.FromBase64String(cipherText)

            Dim transform As ICryptoTransform

            ' Make new Rijndael decryptor object.
            Dim symmetricKey As New RijndaelManaged()

            ' Set mode.
            symmetricKey.Mode = CipherMode.CBC

            ' Make the decrypter object.
            transform = symmetricKey.CreateDecryptor(KeyBytes, bytIv)


            ' Define memory stream to be used for decryption process.
            Dim memoryStream As MemoryStream = New MemoryStream(cipherTextBytes)

            ' Define crypto stream which will be used to read
            ' the decrypted data.
            Dim cryptoStream As CryptoStream = New CryptoStream(memoryStream,
                                                             transform,
                                                             CryptoStreamMode.Read)

            ' Start decrypting.
            Dim PlainTextBytes(cipherTextBytes.Length) As Byte, intNumOfBytes As Integer

            intNumOfBytes = cryptoStream.Read(PlainTextBytes, 0, PlainTextBytes.Length)

            ' Close both streams.
            memoryStream.Close()
            cryptoStream.Close()

            ' Convert decrypted data into a string. 
            ' Let us assume that the original plaintext string was UTF8-encoded.
            Dim plainText As String = Encoding.UTF8.GetString(PlainTextBytes, 0, intNumOfBytes)

            ' Return decrypted string.
            Decrypt = plainText
        End Function

    End Class

End Namespace
