Namespace SWRALBEDOR
''' <summary>
''' The rules the saved login settings go through: the password as the login page saves it and
''' PageMain_Loaded reads it, the token's lifetime, and the server address the user typed.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SavedPassword_EncryptThenDecrypt_GivesItBack()
        Dim strSaved As String = CEncryption.GetInstance.Encrypt("pw änn 1!")
        Assert.NotEqual("pw änn 1!", strSaved)
        Assert.Equal("pw änn 1!", CEncryption.GetInstance.Decrypt(strSaved))
    End Sub

    <Fact>
    Public Sub IsExpired_TurnsTrueOnceExpiresInHasPassed()
        Dim oResult As New AuthenticationResult With {.expires_in = 3600, .Created = DateTime.Now.AddSeconds(-3590)}
        Assert.False(oResult.IsExpired)
        oResult.Created = DateTime.Now.AddSeconds(-3600)
        Assert.True(oResult.IsExpired)
    End Sub

    <Theory>
    <InlineData(" ralbedor.example/ ", "https://ralbedor.example")>
    <InlineData("http://127.0.0.1:5080//", "http://127.0.0.1:5080")>
    <InlineData("  ", "")>
    Public Sub GetBaseURL_TrimsAndAddsAMissingScheme(ByVal sURL As String, ByVal sExpected As String)
        Assert.Equal(sExpected, mCommon.GetBaseURL(sURL))
    End Sub

End Class
End Namespace
