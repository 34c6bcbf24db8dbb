Imports System.Security.Cryptography
Imports System.IO

Public Class Encryptor
    Private Shared des As New TripleDESCryptoServiceProvider
    Private Shared ReadOnly Property Key() As Byte()
        Get
            ' Key for this project, padded to 24 bytes.
            Return System.Text.ASCIIEncoding.Default.GetBytes("KEY_PLACEHOLDER".PadRight(24, Chr(0)))
        End Get
    End Property
    Private Shared ReadOnly Property Vector() As Byte()
        Get
            ' Initialization vector for this project, padded to 8 bytes.
            Return System.Text.Encoding.Default.GetBytes("IVHOLDER".PadRight(8, Chr(0)))
        End Get
    End Property
    Public Shared Function Encrypt(ByVal Text As String) As String
        Dim sendText As String = Nothing
        Try
            sendText = Encryptor.Transform(Text, des.CreateEncryptor(Key, Vector))
        Catch ex As Exception
            sendText = Nothing
        End Try

        Return sendText
    End Function
    Public Shared Function Decrypt(ByVal encryptedText As String) As String


        Return Encryptor.Transform(encryptedText, des.CreateDecryptor(Key, Vector))
    End Function

    Private Shared Function Transform(ByVal Text As String, ByVal CryptoTransform As ICryptoTransform) As String

        Try
            Dim memoryStream As New MemoryStream
            Dim cryptoStream As New CryptoStream(memoryStream, CryptoTransform, CryptoStreamMode.Write)
            ' Create arrays of bytes to store text
            Dim textBytes As Byte() = System.Text.Encoding.Default.GetBytes(Text)
            ' Write the encrypted data to the memory stream using
            ' the
            ' transformation type provided
            cryptoStream.Write(textBytes, 0, textBytes.Length)
            ' End the encryption process
            Try
                cryptoStream.FlushFinalBlock() 'Can throw exception at logout
            Catch ex As Exception

            End Try

            ' Write the encoded information to a string and
            ' return that string
            Return System.Text.Encoding.Default.GetString(memoryStream.ToArray())
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
            Return Nothing
        End Try

    End Function
End Class
