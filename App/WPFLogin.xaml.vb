Imports System.Windows

Namespace SWRALBEDOR
''' <summary>
''' Login page shown in PageMain's frameLoginPageUI.
''' </summary>
Public Class WPFLogin

    ''' <summary>
    ''' On success the login is saved, the password encrypted, so that PageMain_Loaded logs in by
    ''' itself next time, and the load projects page is shown. On failure the reason is shown.
    ''' </summary>
    Private Sub CMDLogin_Click(sender As Object, e As RoutedEventArgs)
        If String.IsNullOrEmpty(Trim(txtURL.Text)) Or String.IsNullOrEmpty(Trim(txtUserName.Text)) Or String.IsNullOrEmpty(txtPassword.Password) Then
            lblMessage.Text = "Please enter the URL, user name and password."
            Exit Sub
        End If

        CProgress.GetInstance.InitialiseProgress("Authenticating license..", 0, True)
        Dim strMessage As String = ""
        If CRalbedorConnector.GetInstance.Connect(GetBaseURL(txtURL.Text), txtUserName.Text, txtPassword.Password, strMessage) Then
            lblMessage.Text = ""
            My.Settings.URL = txtURL.Text
            My.Settings.USER_NAME = txtUserName.Text
            My.Settings.PASSWORD = CEncryption.GetInstance.Encrypt(txtPassword.Password)
            My.Settings.Save()

            CRalbedorConnector.GetInstance().GetAllProjects(CUIBinding.GetInstance().Projects)
            CProgress.GetInstance.UpdateProgress("Authentication succesful..")
            CUIBinding.GetInstance().IsLoggedIn = True
            CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
            CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
            CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Collapsed
            CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Visible
        Else
            lblMessage.Text = strMessage
            CProgress.GetInstance.UpdateProgress("Authentication failed!!!")
        End If
        CProgress.GetInstance.FinishProgress()
    End Sub

End Class
End Namespace
