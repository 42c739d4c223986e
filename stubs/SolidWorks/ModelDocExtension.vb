' Stand-in for SolidWorks (the CAD host), which cannot be had here: the extension of a document,
' for undo records, selection by name and mass properties.

Namespace SolidWorks.Interop.sldworks

    Public Class ModelDocExtension

        Private ReadOnly oDocument As ModelDoc2
        Private bRecordingUndo As Boolean

        ''' <summary>
        ''' A swToolBoxPartType_e value; 0 for a part that is not a toolbox part.
        ''' </summary>
        Public ToolboxPartType As Integer

        Friend Sub New(Document As ModelDoc2)
            oDocument = Document
        End Sub

        Public Sub StartRecordingUndoObject()
            bRecordingUndo = True
        End Sub

        ''' <summary>
        ''' Ends the undo record; False when none was started.
        ''' </summary>
        Public Function FinishRecordingUndoObject(Name As String) As Boolean
            Dim bWasRecording As Boolean = bRecordingUndo
            bRecordingUndo = False
            Return bWasRecording
        End Function

        ''' <summary>
        ''' Adds the name to the document's selection, replacing it unless Append is True.
        ''' </summary>
        Public Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object, SelectOption As Integer) As Boolean
            If Not Append Then
                oDocument.SelectedNames.Clear()
            End If
            oDocument.SelectedNames.Add(Name)
            Return True
        End Function

        ''' <summary>
        ''' The document's MassValues.
        ''' </summary>
        Public Function CreateMassProperty() As MassProperty
            Return oDocument.MassValues
        End Function

    End Class

    Public Class ModelView
        Public EnableGraphicsUpdate As Boolean

        ''' <summary>
        ''' Nothing is drawn in memory.
        ''' </summary>
        Public Sub GraphicsRedraw(RectangleArea As Object)
        End Sub
    End Class

    Public Class FeatureManager
        Public EnableFeatureTree As Boolean
        Public EnableFeatureTreeWindow As Boolean
    End Class

End Namespace
