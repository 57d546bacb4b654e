Imports System.Security.Cryptography
Imports System.Text

Namespace Global.EncryptDecrypt

    ''' <summary>
    ''' Encrypts text with a pass phrase (AES, key drawn from the phrase) and writes it as hex, the
    ''' random IV first. Decrypting with another phrase gives back an empty string, never the text;
    ''' text that is not hex raises an error.
    ''' </summary>
    Public Class cEncryptDecrypt

        Private Shared ReadOnly _aSalt As Byte() = Encoding.ASCII.GetBytes("GaldaRio.cEncryptDecrypt")

        Public Function EncryptStringToHex(ByVal sText As String, ByVal sPhrase As String) As String
            Using oAes As Aes = CreateAes(sPhrase)
                oAes.GenerateIV()
                Dim aPlain As Byte() = Encoding.UTF8.GetBytes(sText)
                Dim aCipher As Byte() = oAes.CreateEncryptor().TransformFinalBlock(aPlain, 0, aPlain.Length)
                Return ToHex(oAes.IV) & ToHex(aCipher)
            End Using
        End Function

        Public Function DecryptStringFromHex(ByVal sHex As String, ByVal sPhrase As String) As String
            Dim aData(sHex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To aData.Length - 1
                aData(i) = Convert.ToByte(sHex.Substring(i * 2, 2), 16)
            Next
            Using oAes As Aes = CreateAes(sPhrase)
                oAes.IV = aData.Take(16).ToArray()
                Try
                    Return Encoding.UTF8.GetString(oAes.CreateDecryptor().TransformFinalBlock(aData, 16, aData.Length - 16))
                Catch ex As CryptographicException
                    Return ""
                End Try
            End Using
        End Function

        Private Shared Function CreateAes(ByVal sPhrase As String) As Aes
            Dim oAes As Aes = Aes.Create()
            oAes.Key = New Rfc2898DeriveBytes(sPhrase, _aSalt, 1000).GetBytes(32)
            Return oAes
        End Function

        Private Shared Function ToHex(ByVal aBytes As Byte()) As String
            Return BitConverter.ToString(aBytes).Replace("-", "")
        End Function

    End Class

End Namespace
