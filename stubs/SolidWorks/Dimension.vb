' Stand-in for SolidWorks (the CAD host), which cannot be had here: display dimensions and the
' dimensions they show, with one value per configuration of the document that holds them.

Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class DisplayDimension

        ''' <summary>
        ''' A swDimensionType_e value.
        ''' </summary>
        Public Type2 As Integer
        Public ReadOnly Dimensions As New List(Of Dimension)

        ''' <summary>
        ''' The dimension at that index, or Nothing.
        ''' </summary>
        Public Function GetDimension2(Index As Integer) As Dimension
            If Index < 0 Or Index >= Dimensions.Count Then
                Return Nothing
            End If
            Return Dimensions(Index)
        End Function

    End Class

    Public Class Dimension

        Public Name As String
        Public FullName As String
        ''' <summary>
        ''' What GetNameForSelection gives.
        ''' </summary>
        Public NameForSelection As String
        ''' <summary>
        ''' A swDimensionDrivenState_e value.
        ''' </summary>
        Public DrivenState As Integer = swDimensionDrivenState_e.swDimensionDriving
        ''' <summary>
        ''' The value in each configuration, by configuration name; values are kept as given, in the
        ''' same unit for system and user values.
        ''' </summary>
        Public ReadOnly Values As New Dictionary(Of String, Double)
        ''' <summary>
        ''' The component the dimension is reached through, whose referenced configuration then
        ''' holds the user value; Nothing for a dimension of the document itself.
        ''' </summary>
        Public Component As Component2

        Public Function GetNameForSelection() As String
            Return NameForSelection
        End Function

        ''' <summary>
        ''' The values in the named configurations (one name or an array of names), 0 where none is
        ''' kept.
        ''' </summary>
        Public Function GetSystemValue3(WhichConfigurations As Integer, ConfigNames As Object) As Double()
            Dim oNames As New List(Of String)
            If TypeOf ConfigNames Is String Then
                oNames.Add(ConfigNames)
            ElseIf ConfigNames IsNot Nothing Then
                For Each strName As String In ConfigNames
                    oNames.Add(strName)
                Next
            End If
            Return oNames.Select(Function(strName) ValueIn(strName)).ToArray()
        End Function

        ''' <summary>
        ''' The value in the configuration that applies in the document (see UserConfigurationName).
        ''' </summary>
        Public Function GetUserValueIn(Document As Object) As Double
            Return ValueIn(UserConfigurationName(Document))
        End Function

        ''' <summary>
        ''' Sets the value in the configuration that applies in the document, the only option the
        ''' add-in uses.
        ''' </summary>
        Public Sub SetUserValueIn2(Document As Object, NewValue As Double, WhichConfigurations As Integer)
            Values(UserConfigurationName(Document)) = NewValue
        End Sub

        ''' <summary>
        ''' The configuration the component references, or for a dimension of the document itself
        ''' the document's active configuration.
        ''' </summary>
        Private Function UserConfigurationName(Document As Object) As String
            If Component IsNot Nothing Then
                Return Component.ReferencedConfiguration
            End If
            Return ActiveConfigurationName(Document)
        End Function

        Private Function ValueIn(ConfigName As String) As Double
            Dim dValue As Double = 0
            Values.TryGetValue(If(ConfigName, ""), dValue)
            Return dValue
        End Function

        Private Shared Function ActiveConfigurationName(Document As Object) As String
            Dim oConfig As Configuration = DirectCast(Document, ModelDoc2).ConfigurationManager.ActiveConfiguration
            If oConfig Is Nothing Then
                Return ""
            End If
            Return oConfig.Name
        End Function

    End Class

End Namespace
