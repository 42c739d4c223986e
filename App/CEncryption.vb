Imports System.Security.Cryptography
Namespace SWRALBEDOR
Class CEncryption
    ''' <summary>
    ''' Passphrase from which the key and IV are derived; Encrypt and Decrypt must use the same one.
    ''' </summary>
    Private Const strEncryptionKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
    Private Shared myInstance As CEncryption

    Public Shared Function GetInstance() As CEncryption
        If myInstance Is Nothing Then
            myInstance = New CEncryption
        End If
        Return myInstance
    End Function


    Private Sub New()
    End Sub

    Public Function Encrypt(Password As String) As String
        Dim strEncryptedPwd As String = ""
        Dim clearBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(Password)

        Using encryptor As Aes = Aes.Create()
            ' The key and IV come from one PBKDF2 byte stream: the first 32 bytes become the
            ' 256-bit key and the next 16 bytes the IV, so Decrypt must request them in the same
            ' order and sizes.
            Dim pdb As New Rfc2898DeriveBytes(strEncryptionKey, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0})
            encryptor.Key = pdb.GetBytes(32)
            encryptor.IV = pdb.GetBytes(16)
            Using ms As New System.IO.MemoryStream()
                Using cs As New CryptoStream(ms, encryptor.CreateEncryptor(), CryptoStreamMode.Write)
                    cs.Write(clearBytes, 0, clearBytes.Length)
                    ' Closing the crypto stream flushes the final padded block into ms before
                    ' ToArray reads it.
                    cs.Close()
                End Using
                ' The AES output is wrapped again with Windows DPAPI under the current user's
                ' scope, then Base64-encoded, so Decrypt must run under the same Windows user.
                strEncryptedPwd = Convert.ToBase64String(ProtectedData.Protect(ms.ToArray(), Nothing, DataProtectionScope.CurrentUser))
            End Using
        End Using

        Return strEncryptedPwd
    End Function

    Public Function Decrypt(EncryptedPwd As String) As String
        Dim strPassword As String = ""
        ' Reverses Encrypt step by step: Base64 decode, DPAPI unprotect, AES decrypt, then UTF-16
        ' decode. Malformed input makes these calls throw, as nothing here catches errors.
        Dim cipherBytes As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(EncryptedPwd), Nothing, DataProtectionScope.CurrentUser)

        Using encryptor As Aes = Aes.Create()
            Dim pdb As New Rfc2898DeriveBytes(strEncryptionKey, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0})
            encryptor.Key = pdb.GetBytes(32)
            encryptor.IV = pdb.GetBytes(16)
            Using ms As New System.IO.MemoryStream()
                Using cs As New CryptoStream(ms, encryptor.CreateDecryptor(), CryptoStreamMode.Write)
                    cs.Write(cipherBytes, 0, cipherBytes.Length)
                    cs.Close()
                End Using
                ' Encoding.Unicode is UTF-16, matching the bytes Encrypt took from the password.
                strPassword = System.Text.Encoding.Unicode.GetString(ms.ToArray())
            End Using
        End Using

        Return strPassword
    End Function
End Class
End Namespace
