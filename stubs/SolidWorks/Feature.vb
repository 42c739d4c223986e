' Stand-in for SolidWorks (the CAD host), which cannot be had here: a feature of a document or a
' component, with its sub-features and display dimensions.

Namespace SolidWorks.Interop.sldworks

    Public Class Feature

        Public Name As String
        Public TypeName As String
        ''' <summary>
        ''' What GetSpecificFeature2 gives: for a "Reference" feature the Component2, for an
        ''' attribute the attribute itself.
        ''' </summary>
        Public SpecificFeature As Object
        ''' <summary>
        ''' The sub-features, in order; a Feature made with this list as its owner adds itself.
        ''' </summary>
        Public ReadOnly SubFeatures As New List(Of Feature)
        Public ReadOnly DisplayDimensions As New List(Of DisplayDimension)
        Private ReadOnly oOwner As List(Of Feature)
        Private ReadOnly oUIStates As New Dictionary(Of Integer, Boolean)

        ''' <summary>
        ''' Adds the new feature at the end of Owner (a document's or component's Features, or a
        ''' feature's SubFeatures), unless Owner is Nothing.
        ''' </summary>
        Public Sub New(Owner As List(Of Feature), Name As String, TypeName As String)
            oOwner = Owner
            Me.Name = Name
            Me.TypeName = TypeName
            If oOwner IsNot Nothing Then
                oOwner.Add(Me)
            End If
        End Sub

        Public Function GetTypeName2() As String
            Return TypeName
        End Function

        Public Function GetSpecificFeature2() As Object
            Return SpecificFeature
        End Function

        ''' <summary>
        ''' The feature after this one in its owner's list, or Nothing.
        ''' </summary>
        Public Function GetNextFeature() As Feature
            Return NextInOwner()
        End Function

        Public Function GetFirstSubFeature() As Feature
            If SubFeatures.Count = 0 Then
                Return Nothing
            End If
            Return SubFeatures(0)
        End Function

        ''' <summary>
        ''' The sub-feature after this one under the same parent, or Nothing.
        ''' </summary>
        Public Function GetNextSubFeature() As Feature
            Return NextInOwner()
        End Function

        Private Function NextInOwner() As Feature
            If oOwner Is Nothing Then
                Return Nothing
            End If
            Dim iIndex As Integer = oOwner.IndexOf(Me)
            If iIndex < 0 Or iIndex + 1 >= oOwner.Count Then
                Return Nothing
            End If
            Return oOwner(iIndex + 1)
        End Function

        Public Function GetFirstDisplayDimension() As DisplayDimension
            If DisplayDimensions.Count = 0 Then
                Return Nothing
            End If
            Return DisplayDimensions(0)
        End Function

        ''' <summary>
        ''' The display dimension after the given one, or Nothing.
        ''' </summary>
        Public Function GetNextDisplayDimension(DisplayDimension As DisplayDimension) As DisplayDimension
            Dim iIndex As Integer = DisplayDimensions.IndexOf(DisplayDimension)
            If iIndex < 0 Or iIndex + 1 >= DisplayDimensions.Count Then
                Return Nothing
            End If
            Return DisplayDimensions(iIndex + 1)
        End Function

        ''' <summary>
        ''' Keeps the state (a swUIStates_e value) as set.
        ''' </summary>
        Public Sub SetUIState(StateType As Integer, Flag As Boolean)
            oUIStates(StateType) = Flag
        End Sub

        ''' <summary>
        ''' The state as last set; False when never set.
        ''' </summary>
        Public Function GetUIState(StateType As Integer) As Boolean
            Dim bFlag As Boolean = False
            oUIStates.TryGetValue(StateType, bFlag)
            Return bFlag
        End Function

    End Class

End Namespace
