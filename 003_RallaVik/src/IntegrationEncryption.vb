Imports System.Security.Cryptography
Public Class IntegrationEncryption
    ''' <summary>
    ''' Eight bytes, matching the TripleDES block size; Encrypt and Decrypt share this IV, so
    ''' ciphertext from one round-trips through the other.
    ''' </summary>
    Private Shared _Vector() As Byte = {0, 0, 0, 0, 0, 0, 0, 0}
    ''' <summary>
    ''' Converted with ASCII into the key bytes, so its byte count must be a TripleDES key size (16
    ''' or 24), or setting Key throws.
    ''' </summary>
    Private Shared _CryptoKey As String = "PLACEHOLDER_KEY_"

#Region "Methods"

    ''' <summary>
    ''' Reverses Encrypt: Base64-decodes the input, decrypts with the shared key and IV in the
    ''' provider's default mode and padding, then reads the bytes as UTF-8.
    ''' </summary>
    Public Shared Function Decrypt(ByVal pQueryString As String) As String
        Dim bytBuffer() As Byte = Nothing
        Dim cspPrivKey As New TripleDESCryptoServiceProvider

        Try
            ' Bad Base64 throws FormatException here; a wrong key or altered data usually fails at
            ' TransformFinalBlock when the padding is checked.
            bytBuffer = Convert.FromBase64String(pQueryString)
            cspPrivKey.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(_CryptoKey)
            cspPrivKey.IV = _Vector

            Return System.Text.Encoding.UTF8.GetString(cspPrivKey.CreateDecryptor().TransformFinalBlock(bytBuffer, 0, bytBuffer.Length))
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the provider's key material is cleared either
            ' way.
            cspPrivKey.Clear()
            cspPrivKey = Nothing
        End Try

    End Function

    Public Shared Function Encrypt(ByVal pInputString As String) As String
        Dim Result As String = Nothing
        Dim csp As New TripleDESCryptoServiceProvider
        Dim bytBuffer() As Byte = Nothing

        Try
            bytBuffer = System.Text.Encoding.UTF8.GetBytes(pInputString)
            csp.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(_CryptoKey)
            csp.IV = _Vector

            ' Padding makes the ciphertext a multiple of 8 bytes; for example, 5 UTF-8 bytes pad
            ' to 8, which gives 12 Base64 characters.
            pInputString = Convert.ToBase64String(csp.CreateEncryptor().TransformFinalBlock(bytBuffer, 0, bytBuffer.Length))
            Result = pInputString
        Catch ex As CryptographicException
            Throw ex
        Catch ex As FormatException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            csp.Clear()
            csp = Nothing
        End Try
        Return Result
    End Function

#End Region

End Class
