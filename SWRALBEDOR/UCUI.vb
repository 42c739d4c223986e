Imports RALBEDOR_UI
Imports SolidWorks.Interop.sldworks

Partial Public Class UCUI
    Private oUC As PageMain

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        oUC = New PageMain

        ' The WPF page fills the control through the ElementHost.
        ElementHost1.Child = oUC
    End Sub
    Public Sub SetSWAddinObject(ByRef oSWApp As SldWorks)
        On Error Resume Next

        ' Nothing is passed unless both the host and the page exist. Errors from the page are
        ' cleared.
        If (oSWApp IsNot Nothing And oUC IsNot Nothing) Then
            oUC.SetCADApplicationObject(oSWApp, mCommon.strProductVersion)
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

End Class
