' Stand-in for SolidWorks (the CAD host), which cannot be had here: a task pane view, holding the
' control the add-in shows in it.

Namespace SolidWorks.Interop.sldworks

    Public Class TaskpaneView

        Public ReadOnly Bitmap As String
        Public ReadOnly ToolTip As String
        ''' <summary>
        ''' True once ShowView was called.
        ''' </summary>
        Public Visible As Boolean
        Private ReadOnly oOwner As SldWorks
        Private oControl As Object

        Friend Sub New(Owner As SldWorks, Bitmap As String, ToolTip As String)
            oOwner = Owner
            Me.Bitmap = Bitmap
            Me.ToolTip = ToolTip
        End Sub

        ''' <summary>
        ''' Creates the class whose full name is the ProgID, searching the loaded assemblies, keeps
        ''' it as this view's control and returns it; Nothing when no such class is loaded.
        ''' </summary>
        Public Function AddControl(ProgId As String, LicenseKey As String) As Object
            For Each oAssembly As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim oType As Type = oAssembly.GetType(ProgId, False)
                If oType IsNot Nothing Then
                    oControl = Activator.CreateInstance(oType)
                    Return oControl
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The control added by AddControl, or Nothing.
        ''' </summary>
        Public Function GetControl() As Object
            Return oControl
        End Function

        Public Function ShowView() As Boolean
            Visible = True
            Return True
        End Function

        ''' <summary>
        ''' Drops the control and takes the view out of its host's TaskpaneViews.
        ''' </summary>
        Public Function DeleteView() As Boolean
            oControl = Nothing
            Visible = False
            Return oOwner.TaskpaneViews.Remove(Me)
        End Function

    End Class

End Namespace
