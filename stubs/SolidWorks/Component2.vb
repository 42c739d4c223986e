' Stand-in for SolidWorks (the CAD host), which cannot be had here: a component of an assembly,
' holding its features and the document it refers to.

Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class Component2

        Public Name2 As String
        Public PathName As String
        Public ReferencedConfiguration As String
        ''' <summary>
        ''' A swComponentVisibilityState_e value.
        ''' </summary>
        Public Visible As Integer = swComponentVisibilityState_e.swComponentVisible
        ''' <summary>
        ''' A swComponentSuppressionState_e value, as set by SetSuppression2.
        ''' </summary>
        Public Suppression As Integer = swComponentSuppressionState_e.swComponentFullyResolved
        ''' <summary>
        ''' The document the component refers to.
        ''' </summary>
        Public ModelDoc As ModelDoc2
        ''' <summary>
        ''' The component's features, in tree order; a sub-component is a "Reference" feature whose
        ''' specific feature is its Component2.
        ''' </summary>
        Public ReadOnly Features As New List(Of Feature)
        Public Selected As Boolean

        Public Function GetPathName() As String
            Return PathName
        End Function

        Public Function GetModelDoc2() As ModelDoc2
            Return ModelDoc
        End Function

        Public Function FirstFeature() As Feature
            If Features.Count = 0 Then
                Return Nothing
            End If
            Return Features(0)
        End Function

        Public Function GetSuppression2() As Integer
            Return Suppression
        End Function

        Public Sub SetSuppression2(State As Integer)
            Suppression = State
        End Sub

        Public Function Select2(Append As Boolean, Mark As Integer) As Boolean
            Selected = True
            Return True
        End Function

        ''' <summary>
        ''' False when the component was not selected.
        ''' </summary>
        Public Function DeSelect() As Boolean
            Dim bWasSelected As Boolean = Selected
            Selected = False
            Return bWasSelected
        End Function

        ''' <summary>
        ''' The Instance-th attribute of that definition among the component's features, counting
        ''' from 0; Nothing when there are fewer.
        ''' </summary>
        Public Function FindAttribute(AttributeDef As AttributeDef, Instance As Integer) As Attribute
            Dim iNum As Integer = 0
            For Each oFeat As Feature In Features
                Dim oAttribute As Attribute = TryCast(oFeat, Attribute)
                If oAttribute IsNot Nothing AndAlso oAttribute.Definition Is AttributeDef Then
                    If iNum = Instance Then
                        Return oAttribute
                    End If
                    iNum += 1
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
