' Holds the fields of an OAuth-style token response plus the user, domain and key, and works out
' expiry from the Created time plus expires_in seconds.
Imports Newtonsoft

Namespace SWRALBEDOR
Friend Class AuthenticationResult
    Public access_token As String = ""
    Public token_type As String = ""
    Public expires_in As Integer = 0
    Public refresh_token As String = ""
    Public scope As String = ""
    Public UserName As String = ""
    Public Domain As String = ""
    Public Key As String = ""
    Public Created As DateTime

    Public ReadOnly Property IsExpired As Boolean
        Get
            ' For example, Created 10:00:00 with expires_in 3600 expires at 11:00:00; with
            ' expires_in left at 0 the token counts as expired once the clock reaches Created.
            Return Me.Created.AddSeconds(Me.expires_in) <= DateTime.Now
        End Get
    End Property

    Public Sub New()


    End Sub

End Class
End Namespace
