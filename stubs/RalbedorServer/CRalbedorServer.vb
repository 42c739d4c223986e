' Stands in for the Ralbedor server, which cannot be had here. It answers exactly the requests the
' panel's CRalbedorConnector makes: POST /token (OAuth2 password grant), GET /api/projects,
' GET /api/projects/{id}/valis and PUT /api/valis/{id}. Users, projects and Valis come from a JSON
' data file; updates are kept in memory only.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace RalbedorServer
''' <summary>
''' HttpListener on one prefix, answering on a background thread. Start and Stop can be called from
''' Main or from a test in the same process.
''' </summary>
Public Class CRalbedorServer
    Private Const iTokenLifetime As Integer = 3600

    Private oListener As HttpListener = Nothing
    Private oThread As Threading.Thread = Nothing
    Private oUsers As JArray = Nothing
    Private oProjects As JArray = Nothing
    ' Token -> user name and the moment it expires.
    Private oTokens As New Dictionary(Of String, KeyValuePair(Of String, DateTime))

    Public Sub Start(ByVal sPrefix As String, ByVal sDataPath As String)
        Dim oData As JObject = JObject.Parse(IO.File.ReadAllText(sDataPath))
        oUsers = oData("Users")
        oProjects = oData("Projects")

        oListener = New HttpListener
        oListener.Prefixes.Add(sPrefix)
        oListener.Start()
        oThread = New Threading.Thread(AddressOf Serve)
        oThread.IsBackground = True
        oThread.Start()
    End Sub

    Public Sub [Stop]()
        oListener.Close()
        oThread.Join(5000)
    End Sub

    Private Sub Serve()
        Do
            Dim oContext As HttpListenerContext
            Try
                oContext = oListener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                Handle(oContext)
            Catch ex As Exception
                Try
                    Answer(oContext, 500, New JObject(New JProperty("Message", ex.Message)))
                Catch
                End Try
            End Try
        Loop
    End Sub

    Private Sub Handle(ByVal oContext As HttpListenerContext)
        Dim oRequest As HttpListenerRequest = oContext.Request
        Dim strBody As String = ""
        Using oReader As New IO.StreamReader(oRequest.InputStream)
            strBody = oReader.ReadToEnd()
        End Using
        Dim strParts As String() = oRequest.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim strMethod As String = oRequest.HttpMethod

        If strMethod = "POST" AndAlso strParts.Length = 1 AndAlso strParts(0) = "token" Then
            IssueToken(oContext, strBody)
            Return
        End If

        Dim strUserName As String = GetUserName(oRequest)
        If strUserName Is Nothing Then
            oContext.Response.AddHeader("WWW-Authenticate", "Bearer")
            Answer(oContext, 401, New JObject(New JProperty("Message", "Authorization has been denied for this request.")))
            Return
        End If

        If strMethod = "GET" AndAlso strParts.Length = 2 AndAlso strParts(0) = "api" AndAlso strParts(1) = "projects" Then
            Dim oList As New JArray
            For Each oProject As JObject In UserProjects(strUserName)
                oList.Add(New JObject(New JProperty("ID", oProject("ID")), New JProperty("Name", oProject("Name"))))
            Next
            Answer(oContext, 200, oList)

        ElseIf strMethod = "GET" AndAlso strParts.Length = 4 AndAlso strParts(0) = "api" AndAlso strParts(1) = "projects" AndAlso strParts(3) = "valis" Then
            Dim oProject As JObject = UserProjects(strUserName).FirstOrDefault(Function(p) CStr(p("ID")) = strParts(2))
            If oProject Is Nothing Then
                Answer(oContext, 404, New JObject(New JProperty("Message", "No such project.")))
            Else
                Answer(oContext, 200, oProject("Valis"))
            End If

        ElseIf strMethod = "PUT" AndAlso strParts.Length = 3 AndAlso strParts(0) = "api" AndAlso strParts(1) = "valis" Then
            Dim oVali As JObject = UserProjects(strUserName).SelectMany(Function(p) p("Valis").Cast(Of JObject)()).FirstOrDefault(Function(v) CStr(v("ID")) = strParts(2))
            If oVali Is Nothing Then
                Answer(oContext, 404, New JObject(New JProperty("Message", "No such Vali.")))
            Else
                Dim oChange As JObject = JObject.Parse(strBody)
                oVali("reference") = oChange("reference")
                oVali("formula") = oChange("formula")
                Answer(oContext, 200, oVali)
            End If

        Else
            Answer(oContext, 404, New JObject(New JProperty("Message", "No such resource.")))
        End If
    End Sub

    Private Sub IssueToken(ByVal oContext As HttpListenerContext, ByVal sBody As String)
        Dim strUserName As String = FormValue(sBody, "username")
        Dim strPassword As String = FormValue(sBody, "password")

        If FormValue(sBody, "grant_type") <> "password" Then
            Answer(oContext, 400, New JObject(New JProperty("error", "unsupported_grant_type")))
            Return
        End If
        If strUserName = "" Or Not oUsers.Any(Function(u) CStr(u("UserName")) = strUserName And CStr(u("Password")) = strPassword) Then
            Answer(oContext, 400, New JObject(New JProperty("error", "invalid_grant"), New JProperty("error_description", "The user name or password is incorrect.")))
            Return
        End If

        Dim oBytes(31) As Byte
        System.Security.Cryptography.RandomNumberGenerator.Create().GetBytes(oBytes)
        Dim strToken As String = BitConverter.ToString(oBytes).Replace("-", "")
        oTokens(strToken) = New KeyValuePair(Of String, DateTime)(strUserName, DateTime.Now.AddSeconds(iTokenLifetime))

        Answer(oContext, 200, New JObject(New JProperty("access_token", strToken), New JProperty("token_type", "bearer"),
                                          New JProperty("expires_in", iTokenLifetime), New JProperty("userName", strUserName)))
    End Sub

    ''' <summary>
    ''' The user of a known, unexpired bearer token; Nothing otherwise.
    ''' </summary>
    Private Function GetUserName(ByVal oRequest As HttpListenerRequest) As String
        Dim strHeader As String = oRequest.Headers("Authorization")
        If strHeader Is Nothing OrElse Not strHeader.StartsWith("Bearer ") Then Return Nothing
        Dim oEntry As KeyValuePair(Of String, DateTime) = Nothing
        If Not oTokens.TryGetValue(strHeader.Substring(7), oEntry) Then Return Nothing
        If oEntry.Value <= DateTime.Now Then Return Nothing
        Return oEntry.Key
    End Function

    Private Function UserProjects(ByVal sUserName As String) As IEnumerable(Of JObject)
        Return oProjects.Cast(Of JObject)().Where(Function(p) CStr(p("UserName")) = sUserName)
    End Function

    Private Function FormValue(ByVal sBody As String, ByVal sName As String) As String
        For Each strPair As String In sBody.Split("&"c)
            Dim iPos As Integer = strPair.IndexOf("="c)
            If iPos > 0 AndAlso strPair.Substring(0, iPos) = sName Then
                Return Uri.UnescapeDataString(strPair.Substring(iPos + 1).Replace("+", " "))
            End If
        Next
        Return ""
    End Function

    Private Sub Answer(ByVal oContext As HttpListenerContext, ByVal iStatus As Integer, ByVal oBody As JToken)
        Dim oBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(oBody.ToString(Formatting.None))
        oContext.Response.StatusCode = iStatus
        oContext.Response.ContentType = "application/json; charset=utf-8"
        oContext.Response.ContentLength64 = oBytes.Length
        oContext.Response.OutputStream.Write(oBytes, 0, oBytes.Length)
        oContext.Response.Close()
    End Sub

End Class
End Namespace
