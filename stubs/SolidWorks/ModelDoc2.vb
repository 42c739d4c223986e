' Stand-in for SolidWorks (the CAD host), which cannot be had here: an open document, holding its
' features, configurations, units and mass values. PartDoc, AssemblyDoc and DrawingDoc derive from
' it, so a ModelDoc2 converts to the one of its type.

Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public MustInherit Class ModelDoc2

        Private ReadOnly iDocumentType As Integer
        Private ReadOnly oOwner As SldWorks
        Private bAddToDB As Boolean
        Private bDisplayWhenAdded As Boolean
        ''' <summary>
        ''' The names selected by SelectByID2 and not yet deselected.
        ''' </summary>
        Friend ReadOnly SelectedNames As New List(Of String)

        Public Title As String
        Public PathName As String
        ''' <summary>
        ''' Top-level features, in tree order; a Feature made with this list as its owner adds itself.
        ''' </summary>
        Public ReadOnly Features As New List(Of Feature)
        Public ReadOnly Extension As ModelDocExtension
        Public ReadOnly ConfigurationManager As New ConfigurationManager()
        Public ReadOnly FeatureManager As New FeatureManager()
        Public ActiveView As ModelView = New ModelView()
        ''' <summary>
        ''' A swLengthUnit_e value, given back as element 0 of GetUnits.
        ''' </summary>
        Public LengthUnit As Integer
        ''' <summary>
        ''' A swAngleUnit_e value, given back as element 0 of GetAngularUnits.
        ''' </summary>
        Public AngleUnit As Integer
        ''' <summary>
        ''' The values that Extension.CreateMassProperty gives.
        ''' </summary>
        Public MassValues As MassProperty

        ''' <summary>
        ''' A document with an owner joins the owner's Documents when the owner's NewDocument or
        ''' OpenDocument is called with it.
        ''' </summary>
        Protected Sub New(Owner As SldWorks, DocumentType As swDocumentTypes_e, Title As String, PathName As String)
            iDocumentType = DocumentType
            oOwner = Owner
            Me.Title = Title
            Me.PathName = PathName
            Extension = New ModelDocExtension(Me)
        End Sub

        ''' <summary>
        ''' Declared here for PartDoc, AssemblyDoc and DrawingDoc alike; the owner raises it when
        ''' closing the document.
        ''' </summary>
        Public Event DestroyNotify2(DestroyType As Integer)

        Friend Sub RaiseDestroyNotify2(DestroyType As Integer)
            RaiseEvent DestroyNotify2(DestroyType)
        End Sub

        ''' <summary>
        ''' The document type, a swDocumentTypes_e value.
        ''' </summary>
        Public Shadows Function [GetType]() As Integer
            Return iDocumentType
        End Function

        Public Function GetTitle() As String
            Return Title
        End Function

        ''' <summary>
        ''' The next document of the owner, or Nothing after the last one or without an owner.
        ''' </summary>
        Public Function GetNext() As ModelDoc2
            If oOwner Is Nothing Then
                Return Nothing
            End If
            Dim iIndex As Integer = oOwner.Documents.IndexOf(Me)
            If iIndex < 0 Or iIndex + 1 >= oOwner.Documents.Count Then
                Return Nothing
            End If
            Return oOwner.Documents(iIndex + 1)
        End Function

        Public Function FirstFeature() As Feature
            If Features.Count = 0 Then
                Return Nothing
            End If
            Return Features(0)
        End Function

        ''' <summary>
        ''' Searches the features and their sub-features at any depth by name.
        ''' </summary>
        Friend Function FindFeature(oList As List(Of Feature), Name As String) As Feature
            For Each oFeat As Feature In oList
                If oFeat.Name = Name Then
                    Return oFeat
                End If
                Dim oSub As Feature = FindFeature(oFeat.SubFeatures, Name)
                If oSub IsNot Nothing Then
                    Return oSub
                End If
            Next
            Return Nothing
        End Function

        Public Function GetConfigurationNames() As String()
            Return ConfigurationManager.GetConfigurationNames()
        End Function

        ''' <summary>
        ''' Makes the configuration of that name the active one; False when there is none.
        ''' </summary>
        Public Function ShowConfiguration2(ConfigurationName As String) As Boolean
            Dim oConfig As Configuration = ConfigurationManager.GetConfigurationByName(ConfigurationName)
            If oConfig Is Nothing Then
                Return False
            End If
            ConfigurationManager.ActiveConfiguration = oConfig
            Return True
        End Function

        Public Function GetUnits() As Integer()
            Return New Integer() {LengthUnit}
        End Function

        Public Function GetAngularUnits() As Integer()
            Return New Integer() {AngleUnit}
        End Function

        Public Sub SetAddToDB(State As Boolean)
            bAddToDB = State
        End Sub

        Public Sub SetDisplayWhenAdded(State As Boolean)
            bDisplayWhenAdded = State
        End Sub

        ''' <summary>
        ''' Nothing is drawn in memory.
        ''' </summary>
        Public Sub GraphicsRedraw2()
        End Sub

        ''' <summary>
        ''' Empties the selection.
        ''' </summary>
        Public Overridable Function ClearSelection2(All As Boolean) As Boolean
            SelectedNames.Clear()
            Return True
        End Function

        ''' <summary>
        ''' Takes the name out of the selection; False when it was not selected.
        ''' </summary>
        Public Function DeSelectByID(Name As String, Type As String, X As Double, Y As Double, Z As Double) As Boolean
            Return SelectedNames.Remove(Name)
        End Function

        ''' <summary>
        ''' Nothing needs rebuilding in memory; PartDoc and AssemblyDoc raise RegenPostNotify2.
        ''' </summary>
        Public Overridable Function EditRebuild3() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Nothing is written in memory, so saving always succeeds without errors or warnings.
        ''' </summary>
        Public Function Save3(Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
            Errors = 0
            Warnings = 0
            Return True
        End Function

    End Class

    Public Class PartDoc
        Inherits ModelDoc2

        ''' <summary>
        ''' The solid bodies of the part.
        ''' </summary>
        Public ReadOnly Bodies As New List(Of Body2)

        Public Event RegenPostNotify2(stopFeature As Object)

        Public Sub New(Owner As SldWorks, Title As String, PathName As String)
            MyBase.New(Owner, swDocumentTypes_e.swDocPART, Title, PathName)
        End Sub

        Public Function FeatureByName(Name As String) As Feature
            Return FindFeature(Features, Name)
        End Function

        ''' <summary>
        ''' All bodies, or Nothing when the part has none; the add-in asks for all bodies, hidden ones
        ''' included, so the arguments select nothing out.
        ''' </summary>
        Public Function GetBodies2(BodyType As Integer, BVisibleOnly As Boolean) As Body2()
            If Bodies.Count = 0 Then
                Return Nothing
            End If
            Return Bodies.ToArray()
        End Function

        Public Overrides Function ClearSelection2(All As Boolean) As Boolean
            For Each oBody As Body2 In Bodies
                oBody.Selected = False
            Next
            Return MyBase.ClearSelection2(All)
        End Function

        Public Overrides Function EditRebuild3() As Boolean
            RaiseEvent RegenPostNotify2(Nothing)
            Return True
        End Function
    End Class

    Public Class AssemblyDoc
        Inherits ModelDoc2

        ''' <summary>
        ''' The top-level components; sub-components are reached through "Reference" features of
        ''' their parent, whose specific feature is the Component2.
        ''' </summary>
        Public ReadOnly Components As New List(Of Component2)

        Public Event RegenPostNotify2(stopFeature As Object)

        Public Sub New(Owner As SldWorks, Title As String, PathName As String)
            MyBase.New(Owner, swDocumentTypes_e.swDocASSEMBLY, Title, PathName)
        End Sub

        Public Function FeatureByName(Name As String) As Feature
            Return FindFeature(Features, Name)
        End Function

        ''' <summary>
        ''' The top-level components, or with ToplevelOnly False also those below them; Nothing when
        ''' there are none.
        ''' </summary>
        Public Function GetComponents(ToplevelOnly As Boolean) As Component2()
            Dim oAll As New List(Of Component2)
            For Each oComp As Component2 In Components
                AddComponent(oAll, oComp, ToplevelOnly)
            Next
            If oAll.Count = 0 Then
                Return Nothing
            End If
            Return oAll.ToArray()
        End Function

        Private Sub AddComponent(oAll As List(Of Component2), oComp As Component2, ToplevelOnly As Boolean)
            oAll.Add(oComp)
            If Not ToplevelOnly Then
                For Each oFeat As Feature In oComp.Features
                    Dim oChild As Component2 = TryCast(oFeat.GetSpecificFeature2(), Component2)
                    If oChild IsNot Nothing Then
                        AddComponent(oAll, oChild, ToplevelOnly)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Components in memory are always resolved, so there is nothing to do.
        ''' </summary>
        Public Sub ResolveAllLightWeightComponents(WarnUser As Boolean)
        End Sub

        Public Overrides Function ClearSelection2(All As Boolean) As Boolean
            Dim oAll As Component2() = GetComponents(False)
            If oAll IsNot Nothing Then
                For Each oComp As Component2 In oAll
                    oComp.Selected = False
                Next
            End If
            Return MyBase.ClearSelection2(All)
        End Function

        Public Overrides Function EditRebuild3() As Boolean
            RaiseEvent RegenPostNotify2(Nothing)
            Return True
        End Function
    End Class

    Public Class DrawingDoc
        Inherits ModelDoc2

        Public Sub New(Owner As SldWorks, Title As String, PathName As String)
            MyBase.New(Owner, swDocumentTypes_e.swDocDRAWING, Title, PathName)
        End Sub
    End Class

End Namespace
