Imports System.Net

Namespace SWRALBEDOR
''' <summary>
''' Drives CRalbedorConnector as PageMain and the pages call it, against the Ralbedor stand-in
''' started on a free loopback port for each test.
''' </summary>
Public Class ConnectorTests
    Implements IDisposable

    ' ann owns projects 1 and 2, bob owns 3.
    Private Const strData As String = "{'Users':[{'UserName':'ann','Password':'pw-ann'},{'UserName':'bob','Password':'pw-bob'}]," &
        "'Projects':[{'ID':1,'Name':'Gearbox','UserName':'ann','Valis':[" &
        "{'ID':101,'Name':'Length','reference':'','formula':''},{'ID':102,'Name':'Mass','reference':'','formula':''}]}," &
        "{'ID':2,'Name':'Bracket','UserName':'ann','Valis':[]}," &
        "{'ID':3,'Name':'Pump','UserName':'bob','Valis':[{'ID':301,'Name':'Diameter','reference':'','formula':''}]}]}"

    Private oServer As New RalbedorServer.CRalbedorServer
    ''' <summary>
    ''' Each test class instance gets its own temporary file, and the constructor fills it with
    ''' strData, so edits made by the UpdateAllValis tests never carry over into another test.
    ''' </summary>
    Private strDataPath As String = IO.Path.GetTempFileName()
    ''' <summary>
    ''' Kept without a trailing slash: the connector is given this form, while the server's Start
    ''' gets it with "/" appended.
    ''' </summary>
    Private strBaseURL As String = FreeLoopbackURL()

    Public Sub New()
        IO.File.WriteAllText(strDataPath, strData)
        oServer.Start(strBaseURL & "/", strDataPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the server before deleting the data file it was started with.
        oServer.Stop()
        IO.File.Delete(strDataPath)
    End Sub

    Private Shared Function FreeLoopbackURL() As String
        ' Port 0 lets the operating system pick a free port. The listener is stopped at once, so
        ' the port is left unused, and nothing answers on it unless a server is started there.
        Dim oPort As New Sockets.TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim iPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        Return "http://127.0.0.1:" & iPort
    End Function

    Private Sub Login()
        Dim strMessage As String = ""
        ' strMessage is passed as the assertion's message, so a failed login shows the connector's
        ' reason.
        Assert.True(CRalbedorConnector.GetInstance.Connect(strBaseURL, "ann", "pw-ann", strMessage), strMessage)
    End Sub

    <Fact>
    Public Sub Connect_RightPassword_KeepsUnexpiredResult()
        Dim strMessage As String = ""
        Assert.True(CRalbedorConnector.GetInstance.Connect(strBaseURL, "ann", "pw-ann", strMessage))
        Assert.Equal("", strMessage)
        Dim oResult As AuthenticationResult = CRalbedorConnector.GetInstance.GetAuthenticationResult
        Assert.NotNull(oResult)
        Assert.NotEqual("", oResult.access_token)
        Assert.Equal(3600, oResult.expires_in)
        Assert.False(oResult.IsExpired)
    End Sub

    ''' <summary>
    ''' Each refusal follows a good login: the earlier result must be dropped, and the message must say why.
    ''' </summary>
    <Theory>
    <InlineData("pw-wrong", False, "The user name or password is incorrect.")>
    <InlineData("", False, Nothing)>
    <InlineData("pw-ann", True, Nothing)>
    Public Sub Connect_Refused_ReturnsFalseWithReasonAndKeepsNothing(ByVal sPassword As String, ByVal bServerAway As Boolean, ByVal sReason As String)
        ' A good login first, so there is an earlier result for the refused Connect to discard.
        Login()
        Dim strURL As String = strBaseURL
        ' A fresh free port has no server behind it, so this case is refused for being
        ' unreachable, not for bad credentials.
        If bServerAway Then strURL = FreeLoopbackURL()
        Dim strMessage As String = ""

        Assert.False(CRalbedorConnector.GetInstance.Connect(strURL, "ann", sPassword, strMessage))
        ' For the empty password and the unreachable server, only a non-empty reason is required,
        ' not exact wording.
        If sReason Is Nothing Then
            Assert.False(String.IsNullOrEmpty(strMessage))
        Else
            Assert.Equal(sReason, strMessage)
        End If
        Assert.Null(CRalbedorConnector.GetInstance.GetAuthenticationResult)
        ' Nor may the next call on the panel still list the earlier user's projects.
        Dim oList As New List(Of CProject) From {New CProject(1, "Gearbox")}
        ' The list starts with a project from before, and the failing call must both return False
        ' and clear it.
        Assert.False(CRalbedorConnector.GetInstance.GetAllProjects(oList))
        Assert.Empty(oList)
    End Sub

    <Fact>
    Public Sub GetAllProjects_AfterLogin_ReplacesListWithTheUsersProjects()
        Login()
        Dim oList As New List(Of CProject) From {New CProject(9, "Stale")}
        Assert.True(CRalbedorConnector.GetInstance.GetAllProjects(oList))
        ' Project 9 is gone and bob's project 3 is not listed. DisplayName reads as "ID (Name)",
        ' e.g. 1 and Gearbox give "1 (Gearbox)".
        Assert.Equal({"1 (Gearbox)", "2 (Bracket)"}, oList.Select(Function(p) p.DisplayName))
    End Sub

    <Fact>
    Public Sub GetAllValis_OwnProjectListsItsValis_OthersGiveEmptyList()
        Login()
        Dim oValis As List(Of Dictionary(Of String, Object)) = CRalbedorConnector.GetInstance.GetAllValis(1)
        Assert.Equal(2, oValis.Count)
        ' The ID must come back as Integer, not as some other numeric type.
        Assert.IsType(Of Integer)(oValis(0)("ID"))
        Assert.Equal(101, oValis(0)("ID"))
        Assert.Equal("Length", oValis(0)("Name"))
        ' Project 3 belongs to bob, so ann gets an empty list, not Nothing.
        Assert.Empty(CRalbedorConnector.GetInstance.GetAllValis(3))
    End Sub

    <Fact>
    Public Sub UpdateAllValis_TwoValis_ServerThenListsTheNewValues()
        Login()
        Dim oModel As New Dictionary(Of String, Dictionary(Of String, Object))
        ' Keys are vali IDs as strings, and each value carries the new reference and formula.
        oModel("101") = New Dictionary(Of String, Object) From {{"reference", "D1@Sketch1"}, {"formula", "12.5 'mm'"}}
        oModel("102") = New Dictionary(Of String, Object) From {{"reference", "Mass"}, {"formula", "3"}}

        Assert.True(CRalbedorConnector.GetInstance.UpdateAllValis(oModel))
        Dim oValis As List(Of Dictionary(Of String, Object)) = CRalbedorConnector.GetInstance.GetAllValis(1)
        ' Checked by position: oValis(0) is vali 101 and oValis(1) is 102, in the order the data
        ' file lists them.
        Assert.Equal({"D1@Sketch1", "12.5 'mm'", "Mass", "3"}, {oValis(0)("reference"), oValis(0)("formula"), oValis(1)("reference"), oValis(1)("formula")})
    End Sub

    <Fact>
    Public Sub UpdateAllValis_UnknownVali_FalseButTheOthersAreStillSent()
        Login()
        Dim oModel As New Dictionary(Of String, Dictionary(Of String, Object))
        ' No project has a vali 999.
        oModel("999") = New Dictionary(Of String, Object) From {{"reference", "Gone"}, {"formula", "1"}}
        oModel("102") = New Dictionary(Of String, Object) From {{"reference", "Mass"}, {"formula", "3"}}

        Assert.False(CRalbedorConnector.GetInstance.UpdateAllValis(oModel))
        ' Index 1 of project 1 is vali 102, whose new formula was saved even though the call as a
        ' whole returned False.
        Assert.Equal("3", CRalbedorConnector.GetInstance.GetAllValis(1)(1)("formula"))
    End Sub

End Class
End Namespace
