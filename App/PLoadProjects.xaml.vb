Imports System.Windows

Namespace SWRALBEDOR
''' <summary>
''' Page shown in PageMain's frameLoadProjectsUI: the user ticks projects and loads their Valis.
''' </summary>
Public Class PLoadProjects

    ''' <summary>
    ''' The projects are a List(Of CProject), which raises no change when it is filled, so the list
    ''' is bound again each time the page comes into view.
    ''' </summary>
    Private Sub PLoadProjects_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible Then
            LBProjects.ItemsSource = Nothing
            LBProjects.ItemsSource = CUIBinding.GetInstance().Projects
        End If
    End Sub

    ''' <summary>
    ''' Replaces the loaded Valis with those of the ticked projects, then shows the work area.
    ''' </summary>
    Private Sub CMDLoad_Click(sender As Object, e As RoutedEventArgs)
        On Error Resume Next
        CProgress.GetInstance.InitialiseProgress("Loading Valis..", 0, True)
        oValisDictionary.Clear()
        oValisCollection.Clear()
        For Each oProject As CProject In CUIBinding.GetInstance().Projects
            If oProject.IsSelected Then
                Dim oValis As List(Of Dictionary(Of String, Object)) = CRalbedorConnector.GetInstance().GetAllValis(oProject.ID)
                oValisDictionary(CStr(oProject.ID)) = oValis
                For Each oVali As Dictionary(Of String, Object) In oValis
                    oValisCollection.Add(New CVali(oVali("ID"), oVali("Name")))
                Next
            End If
        Next
        CUIBinding.GetInstance().NumberOfLoadedProjects = oValisDictionary.Count
        CUIBinding.GetInstance().NumberOfLoadedValis = oValisCollection.Count

        CUIBinding.GetInstance().VisibilityOfHomePage = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfLoginPage = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfLoadProjectsPage = Visibility.Collapsed
        CUIBinding.GetInstance().VisibilityOfGrid = Visibility.Visible
        CProgress.GetInstance.FinishProgress()
        If Err.Number <> 0 Then Err.Clear()
    End Sub

End Class
End Namespace
