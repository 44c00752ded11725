Imports System.IO
Imports System.Security.Cryptography
Imports System.Convert
''' <summary>
''' One cipher instance is configured once by the constructor and reused by every Decrypt call.
''' </summary>
Public Class DecodeClass
    Private aes As RijndaelManaged = New RijndaelManaged

    Public Sub New()
        Init()
    End Sub

    Private Sub Init()
        With aes
            ' A 32-byte array gives a 256-bit key.
            .Key = New Byte(31) {}

            ' The IV must be 16 bytes to match the block size.
            .IV = New Byte(15) {}

            .Mode = CipherMode.CBC
            ' The text must have been encrypted with CBC and PKCS7 using the same key and IV.
            .Padding = PaddingMode.PKCS7
        End With
    End Sub

    Public Function Decrypt(ByVal encodedText As String) As String
        Dim text As String = String.Empty
        Try
            ' Non-Base64 input throws here, so Decrypt returns an empty string.
            Dim cipherText As Byte() = Convert.FromBase64String(encodedText)
            Dim decryptor = aes.CreateDecryptor
            Using msDecrypt As New MemoryStream(cipherText)
                Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                    Using srDecrypt As New StreamReader(csDecrypt)
                        text = srDecrypt.ReadToEnd()
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return text
    End Function
End Class
