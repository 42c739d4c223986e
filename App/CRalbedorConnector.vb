Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace SWRALBEDOR
''' <summary>
''' The panel's only link to the Ralbedor server. Connect logs in and keeps the token and the base
''' address; every later call is sent to that address with that token. No field here has a WPF type,
''' so the class also loads where WPF does not.
''' </summary>
Friend Class CRalbedorConnector
    Private Shared myInstance As CRalbedorConnector

    Public Shared Function GetInstance() As CRalbedorConnector
        If myInstance Is Nothing Then
            myInstance = New CRalbedorConnector
        End If
        Return myInstance
    End Function


    Private Sub New()
    End Sub

    Private strBaseURL As String = ""
    Private oAuthenticationResult As AuthenticationResult = Nothing

    ''' <summary>
    ''' OAuth2 password grant on {base}/token. Any earlier result is dropped first, so after a failed
    ''' login GetAuthenticationResult is Nothing and later calls go out without a token. On a failure
    ''' sMessage is the server's error_description (or error), else the message of the failure.
    ''' </summary>
    Public Function Connect(ByVal sBaseURL As String, ByVal sUserName As String, ByVal sPassword As String, ByRef sMessage As String) As Boolean
        oAuthenticationResult = Nothing
        strBaseURL = sBaseURL
        sMessage = ""

        If String.IsNullOrEmpty(sBaseURL) Or String.IsNullOrEmpty(sUserName) Or String.IsNullOrEmpty(sPassword) Then
            sMessage = "URL, user name and password are all needed."
            Return False
        End If

        Try
            Dim strBody As String = "grant_type=password&username=" & Uri.EscapeDataString(sUserName) & "&password=" & Uri.EscapeDataString(sPassword)
            Dim oResult As AuthenticationResult = JsonConvert.DeserializeObject(Of AuthenticationResult)(SendRequest("POST", "/token", strBody, "application/x-www-form-urlencoded"))
            If oResult Is Nothing OrElse String.IsNullOrEmpty(oResult.access_token) Then
                sMessage = "The server sent no token."
                Return False
            End If
            oResult.Created = DateTime.Now
            oAuthenticationResult = oResult
            Return True
        Catch ex As Exception
            sMessage = ex.Message
            Return False
        End Try
    End Function

    Public Function GetAuthenticationResult() As AuthenticationResult
        Return oAuthenticationResult
    End Function

    ''' <summary>
    ''' The list is cleared even when the server then fails, so it never shows another user's
    ''' projects.
    ''' </summary>
    Public Function GetAllProjects(ByVal oList As List(Of CProject)) As Boolean
        If oList Is Nothing Then Return False
        oList.Clear()
        Try
            For Each oProject As JObject In JArray.Parse(SendRequest("GET", "/api/projects", Nothing, Nothing))
                oList.Add(New CProject(CInt(oProject("ID")), CStr(oProject("Name"))))
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each Vali keeps all the fields the server sent; "ID" is turned into an Integer.
    ''' </summary>
    Public Function GetAllValis(ByVal iProjectID As Integer) As List(Of Dictionary(Of String, Object))
        Dim oValis As New List(Of Dictionary(Of String, Object))
        Try
            For Each oVali As JObject In JArray.Parse(SendRequest("GET", "/api/projects/" & iProjectID & "/valis", Nothing, Nothing))
                Dim oFields As Dictionary(Of String, Object) = oVali.ToObject(Of Dictionary(Of String, Object))()
                oFields("ID") = CInt(oVali("ID"))
                oValis.Add(oFields)
            Next
        Catch ex As Exception
            oValis.Clear()
        End Try
        Return oValis
    End Function

    ''' <summary>
    ''' Every entry is sent, even after one was refused; the result is True only when all were
    ''' accepted.
    ''' </summary>
    Public Function UpdateAllValis(ByVal oModel As Dictionary(Of String, Dictionary(Of String, Object))) As Boolean
        If oModel Is Nothing Then Return False
        Dim bResult As Boolean = True
        For Each oEntry As KeyValuePair(Of String, Dictionary(Of String, Object)) In oModel
            Try
                SendRequest("PUT", "/api/valis/" & Uri.EscapeDataString(oEntry.Key), JsonConvert.SerializeObject(oEntry.Value), "application/json")
            Catch ex As Exception
                bResult = False
            End Try
        Next
        Return bResult
    End Function

    ''' <summary>
    ''' Sends one request to the kept base address, with the kept token when there is one, and
    ''' returns the answer's body. A refusal or no answer raises a WebException.
    ''' </summary>
    Private Function SendRequest(ByVal sMethod As String, ByVal sPath As String, ByVal sBody As String, ByVal sContentType As String) As String
        Dim oRequest As HttpWebRequest = CType(WebRequest.Create(strBaseURL & sPath), HttpWebRequest)
        oRequest.Method = sMethod
        oRequest.Accept = "application/json"
        If oAuthenticationResult IsNot Nothing Then
            oRequest.Headers(HttpRequestHeader.Authorization) = "Bearer " & oAuthenticationResult.access_token
        End If
        If sBody IsNot Nothing Then
            Dim oBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(sBody)
            oRequest.ContentType = sContentType
            oRequest.ContentLength = oBytes.Length
            Using oStream As System.IO.Stream = oRequest.GetRequestStream()
                oStream.Write(oBytes, 0, oBytes.Length)
            End Using
        End If
        Try
            Using oResponse As WebResponse = oRequest.GetResponse()
                Using oReader As New System.IO.StreamReader(oResponse.GetResponseStream())
                    Return oReader.ReadToEnd()
                End Using
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            ' A refusal: its response is closed here, so its connection is freed for the next call,
            ' and the server's reason (error_description, else error) becomes the message.
            Dim strReason As String = ex.Message
            Using oResponse As WebResponse = ex.Response
                Using oReader As New System.IO.StreamReader(oResponse.GetResponseStream())
                    Try
                        Dim oAnswer As JObject = JObject.Parse(oReader.ReadToEnd())
                        If oAnswer("error_description") IsNot Nothing Then
                            strReason = CStr(oAnswer("error_description"))
                        ElseIf oAnswer("error") IsNot Nothing Then
                            strReason = CStr(oAnswer("error"))
                        End If
                    Catch
                    End Try
                End Using
            End Using
            Throw New WebException(strReason, ex, ex.Status, Nothing)
        End Try
    End Function

End Class
End Namespace
