' Stand-in for SolidWorks (the CAD host), which cannot be had here: attribute definitions, the
' attributes made from them (which are features of the document or component they are added to)
' and their parameters.

Namespace SolidWorks.Interop.sldworks

    Public Class AttributeDef

        Public ReadOnly Name As String
        Public Registered As Boolean
        Private ReadOnly oParameterNames As New List(Of String)
        Private ReadOnly oParameterTypes As New List(Of Integer)

        Friend Sub New(Name As String)
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' Adds a parameter (type a swParamType_e value) that each new attribute gets; False when one
        ''' of that name is there already.
        ''' </summary>
        Public Function AddParameter(Name As String, ParamType As Integer, DefaultValue As Double, Options As Integer) As Boolean
            If oParameterNames.Contains(Name) Then
                Return False
            End If
            oParameterNames.Add(Name)
            oParameterTypes.Add(ParamType)
            Return True
        End Function

        Public Function Register() As Boolean
            Registered = True
            Return True
        End Function

        ''' <summary>
        ''' Adds a new attribute of this definition, with one empty parameter per AddParameter, to the
        ''' features of OwnerEntity (a ModelDoc2 or a Component2) and returns it; Nothing for another
        ''' owner.
        ''' </summary>
        Public Function CreateInstance5(OwnerDoc As Object, OwnerEntity As Object, Name As String, Options As Integer, ConfigurationOption As Integer) As Attribute
            Dim oFeatures As List(Of Feature) = Nothing
            If TypeOf OwnerEntity Is ModelDoc2 Then
                oFeatures = DirectCast(OwnerEntity, ModelDoc2).Features
            ElseIf TypeOf OwnerEntity Is Component2 Then
                oFeatures = DirectCast(OwnerEntity, Component2).Features
            End If
            If oFeatures Is Nothing Then
                Return Nothing
            End If
            Dim oAttribute As New Attribute(oFeatures, Name, Me)
            For iNum As Integer = 0 To oParameterNames.Count - 1
                oAttribute.Parameters.Add(New Parameter(oParameterNames(iNum), oParameterTypes(iNum)))
            Next
            Return oAttribute
        End Function

    End Class

    ''' <summary>
    ''' A feature of type "Attribute" whose specific feature is itself.
    ''' </summary>
    Public Class Attribute
        Inherits Feature

        Public ReadOnly Definition As AttributeDef
        Friend ReadOnly Parameters As New List(Of Parameter)

        Friend Sub New(Owner As List(Of Feature), Name As String, Definition As AttributeDef)
            MyBase.New(Owner, Name, "Attribute")
            Me.Definition = Definition
            SpecificFeature = Me
        End Sub

        ''' <summary>
        ''' The parameter of that name, or Nothing.
        ''' </summary>
        Public Function GetParameter(Name As String) As Parameter
            Return Parameters.FirstOrDefault(Function(oParam) oParam.Name = Name)
        End Function

    End Class

    Public Class Parameter

        Public ReadOnly Name As String
        ''' <summary>
        ''' A swParamType_e value.
        ''' </summary>
        Public ReadOnly ParamType As Integer
        Private strValue As String = ""

        Friend Sub New(Name As String, ParamType As Integer)
            Me.Name = Name
            Me.ParamType = ParamType
        End Sub

        Public Function GetStringValue() As String
            Return strValue
        End Function

        ''' <summary>
        ''' Keeps one value for all configurations.
        ''' </summary>
        Public Function SetStringValue2(Value As String, ConfigurationOption As Integer, ConfigurationName As String) As Boolean
            strValue = Value
            Return True
        End Function

    End Class

End Namespace
