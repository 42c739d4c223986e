' Hosts the add-in's main WPF page inside SolidWorks. Its controls bind to shared singletons:
' CUIBinding holds login state and page visibility, CProgress drives the status bar, and
' CDocumentsCollection feeds the document tree. Handlers switch between the login, load-projects
' and main grid views by setting visibility properties on CUIBinding. On load the page tries an
' automatic login with the saved settings, and SetCADApplicationObject must supply the SolidWorks
' application before the populate and save buttons do anything. Populate builds one root
' CComponent from the active part or assembly, the two update buttons send its assigned values
' through CRalbedorConnector, and save writes attribute info back into the model.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SWRALBEDOR
Public Class PageMain
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        ' Under Resume Next a failing step is skipped and the following bindings are still
        ' applied.
        On Error Resume Next
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        pbProcessStatus.DataContext = CProgress.GetInstance
        lblProcessStatus.DataContext = CProgress.GetInstance

        ' These start empty, and logging out clears them again.
        oValisCollection = New List(Of CVali)
        oValisDictionary = New Dictionary(Of String, List(Of Dictionary(Of String, Object)))
        oProjects = New List(Of CProject)

        ' Every control below is given the same CUIBinding instance, so setting one of its
        ' properties in any handler is seen by all of these controls at once.
        GRDUI.DataContext = CUIBinding.GetInstance()

        frameLoginPageUI.DataContext = CUIBinding.GetInstance()
        frameLoadProjectsUI.DataContext = CUIBinding.GetInstance()
        BorderHome.DataContext = CUIBinding.GetInstance()
        CMDPopulate.DataContext = CUIBinding.GetInstance()
        CMDUpdateAllToRalbedor.DataContext = CUIBinding.GetInstance()
        CMDUpdateSelectedToRalbedor.DataContext = CUIBinding.GetInstance()
        CMDSaveToSolidWorks.DataContext = CUIBinding.GetInstance()
        CMDLogin.DataContext = CUIBinding.GetInstance()
        LoadProjectsButton.DataContext = CUIBinding.GetInstance()
        lblProjectsLoaded.DataContext = CUIBinding.GetInstance()
        lblValisLoaded.DataContext = CUIBinding.GetInstance()

        ' Clears any error left by the skipped steps so it does not carry over to the caller.
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    ''' <summary>
    ''' A Nothing application is ignored and the previously stored object is kept, while the version
    ''' string is always overwritten.
    ''' </summary>
    Public Sub SetCADApplicationObject(ByRef oCADApplication As SldWorks, sProductVersion As String)
        On Error Resume Next
        If oCADApplication IsNot Nothing Then
            CADApplicationObject = oCADApplication
        End If
        strProductVersion = sProductVersion

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub CMDPopulate_Click(sender As Object, e As RoutedEventArgs)
        On Error Resume Next
        ' The handler exits quietly unless an application is set and its active document is a part
        ' or assembly. A drawing, for example, fails both equality tests, so the combined
        ' condition is true and the sub returns before any work starts.
        If CADApplicationObject Is Nothing Then Exit Sub
        If CADApplicationObject.ActiveDoc Is Nothing Then Exit Sub
        CADModelObject = CADApplicationObject.ActiveDoc
        If CADModelObject Is Nothing Then Exit Sub
        Dim swModelDocType As swDocumentTypes_e = CADModelObject.GetType
        If Not swModelDocType = swDocumentTypes_e.swDocASSEMBLY And Not swModelDocType = swDocumentTypes_e.swDocPART Then Exit Sub
        ' Because errors resume at the next line, the page is re-enabled and the progress finished
        ' at the end even if a step in between fails.
        IsEnabled = False
        CProgress.GetInstance.InitialiseProgress("Populating model parameters..", 0, True)

        'Get a reference to models extension
        CADModelExtension = CADModelObject.Extension
        ' StartTransaction and FinishTransaction("RALBEDOR") bracket the reads of the title, units
        ' and component, so they must stay paired around these steps.
        StartTransaction()

        'Get the name 
        strActiveModelName = CADModelObject.GetTitle

        'Populate the units of the model
        PopulateUnitsOfActiveModel()

        ' After populate the collection holds exactly one root component for the active document.
        ' Both update handlers read Item(0), so they depend on this step having run.
        CDocumentsCollection.GetInstance().DocumentsCollection.Clear()
        CDocumentsCollection.GetInstance().DocumentsCollection.Add(New CComponent(CADApplicationObject.ActiveDoc, Nothing, "", 0))

        FinishTransaction("RALBEDOR")
        CProgress.GetInstance.FinishProgress()
        IsEnabled = True
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub CMDUpdateSelectedToRalbedor_Click(sender As Object, e As RoutedEventArgs)
        On Error Resume Next
        CProgress.GetInstance.InitialiseProgress("Updating to RALBEDOR...", 0, True)
        ' Differs from the update-all handler only in passing True to PopulateAllAssignedValis. If
        ' populate has not run, Item(0) fails, and under Resume Next the still-empty dictionary is
        ' passed to UpdateAllValis.
        Dim model As New Dictionary(Of String, Dictionary(Of String, Object))

        CDocumentsCollection.GetInstance.DocumentsCollection.Item(0).PopulateAllAssignedValis(model, True)
        CRalbedorConnector.GetInstance().UpdateAllValis(model)
        CProgress.GetInstance.FinishProgress()
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub CMDUpdateAllToRalbedor_Click(sender As Object, e As RoutedEventArgs)
        On Error Resume Next
        CProgress.GetInstance.InitialiseProgress("Updating to RALBEDOR...", 0, True)
        ' The root component fills this dictionary, and the whole model is then sent in a single
        ' UpdateAllValis call.
        Dim model As New Dictionary(Of String, Dictionary(Of String, Object))
        CDocumentsCollection.GetInstance.DocumentsCollection.Item(0).PopulateAllAssignedValis(model, False)
        CRalbedorConnector.GetInstance().UpdateAllValis(model)
        CProgress.GetInstance.FinishProgress()
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub PageMain_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Each load creates both child pages from scratch and then decides which view is visible.
        ' Failures here are not swallowed but rethrown with the event source in the message.
        HideOverFlowOfThisToolBar(TBCommands)

        '-----------------------------------------------

        'Load the home page
        Try
            If oLoginPage IsNot Nothing Then
                oLoginPage = Nothing
            End If
            oLoginPage = New WPFLogin()
            frameLoginPageUI.Navigate(oLoginPage)
        Catch ex As Exception
            Throw New Exception("Failed to load home page UI " & e.OriginalSource.ToString())
        End Try

        '-----------------------------------------------
        'Load the load projects page
        Try
            If oLoadProjectsPage IsNot Nothing Then
                oLoadProjectsPage = Nothing
            End If
            oLoadProjectsPage = New PLoadProjects()
            frameLoadProjectsUI.Navigate(oLoadProjectsPage)
        Catch ex As Exception
            Throw New Exception("Failed to load projects UI " & e.OriginalSource.ToString())
        End Try

        '--------------------------------- 

        If Not String.IsNullOrEmpty(My.Settings.URL) And Not String.IsNullOrEmpty(My.Settings.USER_NAME) And Not String.IsNullOrEmpty(My.Settings.PASSWORD) Then
            CProgress.GetInstance.InitialiseProgress("Authenticating license..", 0, True)
            Dim bResult As Boolean = False
            Try
                Dim strMessage As String = ""
                ' The stored password is decrypted before being sent, and the base URL is derived
                ' from the saved URL. An exception from Connect leaves bResult False, so it takes
                ' the failure branch.
                bResult = CRalbedorConnector.GetInstance.Connect(GetBaseURL(My.Settings.URL), My.Settings.USER_NAME, CEncryption.GetInstance.Decrypt(My.Settings.PASSWORD), strMessage)
            Catch ex As Exception
                Err.Clear()
            End Try

            ' Success needs both a True result from Connect and a non-Nothing authentication
            ' result. Projects are fetched into CUIBinding.Projects before the projects page is
            ' made visible.
            If bResult = True Then
                If CRalbedorConnector.GetInstance.GetAuthenticationResult IsNot Nothing Then
                    CRalbedorConnector.GetInstance().GetAllProjects(CUIBinding.GetInstance().Projects)
                    CProgress.GetInstance.UpdateProgress("Authentication succesful..")
                    CUIBinding.GetInstance().IsLoggedIn = True
                    'The user is logged in, so the load projects page should be visible...
                    CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
                    CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
                    CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Collapsed
                    CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Visible

                Else
                    CProgress.GetInstance.UpdateProgress("Authentication failed!!!")
                    'The user is logged out, so the login page should be visible...
                    CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
                    CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
                    CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Visible
                    CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Collapsed
                End If
            Else
                CProgress.GetInstance.UpdateProgress("Authentication failed!!!")
                CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
                CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
                CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Visible
                CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Collapsed
            End If
            ' Progress is finished on every auto-login path, whether it succeeded or failed.
            CProgress.GetInstance.FinishProgress()

        Else
            CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
            CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
            CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Visible
            CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Collapsed
        End If


        ' The tree shows the same collection object that populate and logout clear and refill.
        TVDocumentsAndParams.ItemsSource = CDocumentsCollection.GetInstance().DocumentsCollection
    End Sub

    Private Sub Grid_MouseEnter(sender As Object, e As Input.MouseEventArgs)
    End Sub

    Private Sub Grid_MouseLeave(sender As Object, e As Input.MouseEventArgs)
    End Sub

    Private Sub dgvNameColumn_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        On Error Resume Next
        ' Entering a dimension row calls SelectDeselectDimension with False and leaving calls it
        ' with True. Keep the two handlers symmetric, so every enter has a matching leave.
        Dim row As DataGridRow = TryCast(sender, DataGridRow)
        If row IsNot Nothing Then
            Dim oDimension As CDimension = row.DataContext
            If oDimension IsNot Nothing Then oDimension.SelectDeselectDimension(False, False, 0)
            oDimension = Nothing
        End If
        row = Nothing
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub dgvNameColumn_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        On Error Resume Next
        Dim row As DataGridRow = TryCast(sender, DataGridRow)
        If row IsNot Nothing Then
            Dim oDimension As CDimension = row.DataContext
            If oDimension IsNot Nothing Then oDimension.SelectDeselectDimension(True, False, 0)
            oDimension = Nothing
        End If
        row = Nothing
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub Treeview_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        On Error Resume Next
        ' Uses the same enter/leave pairing for component tree items, via SelectDeselectComponent.
        Dim treeViewItem As TreeViewItem = TryCast(sender, TreeViewItem)

        If treeViewItem IsNot Nothing Then
            Dim oComponent As CComponent = treeViewItem.DataContext
            If oComponent IsNot Nothing Then oComponent.SelectDeselectComponent(False, False, 0)
            oComponent = Nothing
        End If
        treeViewItem = Nothing

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub Treeview_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        On Error Resume Next
        Dim treeViewItem As TreeViewItem = TryCast(sender, TreeViewItem)

        If treeViewItem IsNot Nothing Then
            Dim oComponent As CComponent = treeViewItem.DataContext
            If oComponent IsNot Nothing Then oComponent.SelectDeselectComponent(True, False, 0)
            oComponent = Nothing
        End If
        treeViewItem = Nothing

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub CMDLogin_Click(sender As Object, e As RoutedEventArgs)
        ' When already logged in, this button acts as log out. It clears cached valis, projects,
        ' counters and documents, and blanks and saves the credentials so the next load does not
        ' auto-login.
        If CUIBinding.GetInstance().IsLoggedIn Then 'Log out..

            'Log out and clear all User sensitive data!!
            oValisDictionary.Clear()
            oValisCollection.Clear()
            CUIBinding.GetInstance().NumberOfLoadedProjects = 0
            CUIBinding.GetInstance().NumberOfLoadedValis = 0

            oProjects = Nothing
            oProjects = New List(Of CProject)

            CDocumentsCollection.GetInstance().DocumentsCollection.Clear()

            CUIBinding.GetInstance().IsLoggedIn = False

            My.Settings.URL = ""
            My.Settings.USER_NAME = ""
            My.Settings.PASSWORD = ""
            My.Settings.Save()

            'Load the load projects page
            Try
                If oLoadProjectsPage IsNot Nothing Then
                    oLoadProjectsPage = Nothing
                End If
                ' The projects page is rebuilt so nothing from the previous session stays on it.
                oLoadProjectsPage = New PLoadProjects()
                frameLoadProjectsUI.Navigate(oLoadProjectsPage)
            Catch ex As Exception
                Throw New Exception("Failed to load projects UI " & e.OriginalSource.ToString())
            End Try
        End If
        '------------------------------------------

        CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Visible

        'Load the home page
        Try
            If oLoginPage IsNot Nothing Then
                oLoginPage = Nothing
            End If
            oLoginPage = New WPFLogin()
            frameLoginPageUI.Navigate(oLoginPage)
        Catch ex As Exception
            Throw New Exception("Failed to load home page UI " & e.OriginalSource.ToString())
        End Try

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub CMDSaveToSolidWorks_Click(sender As Object, e As RoutedEventArgs)
        On Error Resume Next
        ' Runs only with an application set and at least one collected document.
        ' CreateOrUpdateAttributeInfo is called on each document in order while the page is
        ' disabled.
        If CADApplicationObject IsNot Nothing And CDocumentsCollection.GetInstance().DocumentsCollection.Count > 0 Then
            Me.IsEnabled = False
            CProgress.GetInstance.InitialiseProgress("Updating to SW model...", 0, True)
            For i As Integer = 0 To CDocumentsCollection.GetInstance().DocumentsCollection.Count - 1
                CDocumentsCollection.GetInstance().DocumentsCollection.Item(i).CreateOrUpdateAttributeInfo()
            Next
            CProgress.GetInstance.FinishProgress()
            Me.IsEnabled = True
        End If
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Sub LoadProjectsButton_Click(sender As Object, e As RoutedEventArgs)
        On Error Resume Next
        ' Only switches the visible view to the projects page. No data is reloaded here.
        CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Visible
        CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Collapsed

        If Err.Number <> 0 Then Err.Clear()
    End Sub


End Class
End Namespace
