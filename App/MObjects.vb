' Holds the shared state of a SolidWorks add-in: the application object, the active model and its
' extension, a cached attribute definition, UI pages and loaded data lists.
' PopulateUnitsOfActiveModel reads the active model's units into enums and short labels.
' StartTransaction and FinishTransaction bracket a batch of model edits so they form one undo
' step, with graphics and feature-tree updates paused in between. GetAttributeDefinition builds
' and registers the attribute definition once and then returns the cached one. A close handler on
' the application clears the shared documents collection when the active model closes, and every
' routine clears any error it meets rather than raising it.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices

Namespace SWRALBEDOR
Module MObjects

    ''' <summary>
    ''' Declared WithEvents so the FileCloseNotify handler below is attached to whatever application
    ''' object this field holds.
    ''' </summary>
    Public WithEvents CADApplicationObject As SldWorks = Nothing

    Public CADModelObject As ModelDoc2 = Nothing 'The active 3D model document/part
    Public CADModelExtension As ModelDocExtension = Nothing

    Public CADAttributeDefinition As AttributeDef = Nothing
    Public oLoginPage As WPFLogin = Nothing
    Public oLoadProjectsPage As PLoadProjects = Nothing

    Public oValisCollection As List(Of CVali) = Nothing
    Public oValisDictionary As Dictionary(Of String, List(Of Dictionary(Of String, Object))) = Nothing
    Public oProjects As List(Of CProject) = Nothing

    Public strActiveModelName As String = ""

    Public IsDimensionUpdated As Boolean = False

    Public strValiNamesAlreadyUsed As String = ""
    Public strValiIDsAlreadyUsed As String = ""

    ''' <summary>
    ''' These defaults stay in effect when there is no active model or a unit query returns nothing.
    ''' </summary>
    Public AngleUnit As swAngleUnit_e = swAngleUnit_e.swRADIANS
    Public LengthUnit As swLengthUnit_e = swLengthUnit_e.swMETER
    Public strAngleUnitString As String = ""
    Public strLengthUnitString As String = ""

    Public Sub HideOverFlowOfThisToolBar(ByRef thistoolbar As Windows.Controls.ToolBar)

        On Error Resume Next

        If thistoolbar IsNot Nothing Then

            ' Setting every item's overflow mode to Never keeps all items on the main panel, so
            ' the overflow area can be hidden below.
            For Each item As Windows.FrameworkElement In thistoolbar.Items
                Windows.Controls.ToolBar.SetOverflowMode(item, Windows.Controls.OverflowMode.Never)
            Next

            ' FindName returns Nothing when the template has no part with this name, which the
            ' checks allow for.
            Dim Overflowgrid As Windows.FrameworkElement = thistoolbar.Template.FindName("OverflowGrid", thistoolbar)
            If Overflowgrid IsNot Nothing Then Overflowgrid.Visibility = Windows.Visibility.Hidden

            Dim MainPanelBorder As Windows.FrameworkElement = thistoolbar.Template.FindName("MainPanelBorder", thistoolbar)
            ' A zero margin removes the gap the main panel kept beside the hidden overflow area.
            If MainPanelBorder IsNot Nothing Then MainPanelBorder.Margin = New Windows.Thickness(0)
        End If

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    Public Sub PopulateUnitsOfActiveModel()
        On Error Resume Next

        If CADModelObject IsNot Nothing Then
            ' Only element 0 of the returned array, the length unit, is used here.
            Dim CustomUnits = CADModelObject.GetUnits()
            If CustomUnits IsNot Nothing Then LengthUnit = CType(CustomUnits(0), swLengthUnit_e)
            CustomUnits = Nothing

            Dim AngleUnits = CADModelObject.GetAngularUnits
            If AngleUnits IsNot Nothing Then AngleUnit = CType(AngleUnits(0), swAngleUnit_e)
            AngleUnits = Nothing

        End If

        ' Maps the enum to a short label. For example, swMM gives "MM", and a value not listed
        ' leaves the previous label unchanged.
        Select Case LengthUnit
            Case swLengthUnit_e.swANGSTROM
                strLengthUnitString = "ANG"
            Case swLengthUnit_e.swCM
                strLengthUnitString = "CM"
            Case swLengthUnit_e.swFEET
                strLengthUnitString = "FT"
            Case swLengthUnit_e.swFEETINCHES
                strLengthUnitString = "FT-IN"
            Case swLengthUnit_e.swINCHES
                strLengthUnitString = "IN"
            Case swLengthUnit_e.swMETER
                strLengthUnitString = "M"
            Case swLengthUnit_e.swMICRON
                strLengthUnitString = "MICRON"
            Case swLengthUnit_e.swMIL
                strLengthUnitString = "MIL"
            Case swLengthUnit_e.swMM
                strLengthUnitString = "MM"
            Case swLengthUnit_e.swNANOMETER
                strLengthUnitString = "NM"
            Case swLengthUnit_e.swUIN
                strLengthUnitString = "UIN"
        End Select

        ' Angle labels follow the same rule: swDEGREES gives "DEG", and an unlisted value keeps
        ' the old label.
        Select Case AngleUnit
            Case swAngleUnit_e.swDEGREES
                strAngleUnitString = "DEG"
            Case swAngleUnit_e.swDEG_MIN
                strAngleUnitString = "DEG_MIN"
            Case swAngleUnit_e.swDEG_MIN_SEC
                strAngleUnitString = "DEG_MIN_SEC"
            Case swAngleUnit_e.swRADIANS
                strAngleUnitString = "RAD"
        End Select

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    Private Function CADApplicationObject_FileCloseNotify(FileName As String, reason As Integer) As Integer Handles CADApplicationObject.FileCloseNotify
        On Error Resume Next

        ' The names are trimmed and upper-cased before comparing, so " Part1.SLDPRT" matches
        ' "part1.sldprt". No value is assigned, so the function returns 0.
        If UCase(Trim(FileName)) = UCase(Trim(strActiveModelName)) Then
            Call CDocumentsCollection.GetInstance.DocumentsCollection.Clear()
        End If

        If Err.Number <> 0 Then Err.Clear()
    End Function

    Public Sub StartTransaction()

        On Error Resume Next

        If CADModelObject IsNot Nothing And CADModelExtension IsNot Nothing Then

            'Make it run in an undoable transaction
            CADModelExtension.StartRecordingUndoObject()

            ' These settings hold until FinishTransaction reverses them, so each StartTransaction
            ' call must be paired with one.
            CADModelObject.SetAddToDB(True)
            CADModelObject.SetDisplayWhenAdded(False)

            ' With graphics and the feature tree paused, a missing FinishTransaction would leave
            ' the model view frozen.
            CADModelObject.ActiveView.EnableGraphicsUpdate = False
            CADModelObject.FeatureManager.EnableFeatureTree = False
            CADModelObject.FeatureManager.EnableFeatureTreeWindow = False

        End If

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    Public Sub FinishTransaction(Optional strProcessName As String = "RALBEDOR")

        On Error Resume Next

        If CADModelObject IsNot Nothing And CADModelExtension IsNot Nothing Then

            ' The settings are restored before the undo record is closed. strProcessName becomes
            ' the label of that undo step.
            CADModelObject.SetDisplayWhenAdded(True)
            CADModelObject.SetAddToDB(False)
            CADModelObject.ActiveView.EnableGraphicsUpdate = True
            CADModelObject.FeatureManager.EnableFeatureTree = True
            CADModelObject.FeatureManager.EnableFeatureTreeWindow = True

            'Make process undoable
            CADModelExtension.FinishRecordingUndoObject(strProcessName)
            ' Redraws once, so all edits made while graphics were paused appear together.
            CADModelObject.GraphicsRedraw2()

        End If

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    Public Function GetAttributeDefinition() As AttributeDef
        On Error Resume Next

        ' The definition is made only on the first successful call. If DefineAttribute yields
        ' Nothing, a later call tries again.
        If CADAttributeDefinition Is Nothing And CADApplicationObject IsNot Nothing Then

            CADAttributeDefinition = DirectCast(CADApplicationObject.DefineAttribute("AttDef_RALBEDOR_CADConnector"), AttributeDef)

            If CADAttributeDefinition IsNot Nothing Then
                ' All six string parameters are added before Register, which fixes the
                ' definition's layout.
                CADAttributeDefinition.AddParameter("GUID", CInt(swParamType_e.swParamTypeString), 0, 0)
                CADAttributeDefinition.AddParameter("Dimension_Name", CInt(swParamType_e.swParamTypeString), 0, 0)
                CADAttributeDefinition.AddParameter("Vali_ID", CInt(swParamType_e.swParamTypeString), 0, 0)
                CADAttributeDefinition.AddParameter("Vali_Name", CInt(swParamType_e.swParamTypeString), 0, 0)
                CADAttributeDefinition.AddParameter("Unit", CInt(swParamType_e.swParamTypeString), 0, 0)
                CADAttributeDefinition.AddParameter("IsMassProperty", CInt(swParamType_e.swParamTypeString), 0, 0)
                CADAttributeDefinition.Register()
            End If

        End If

        If Err.Number <> 0 Then Err.Clear()

        ' Returns Nothing when there is no application object or the definition could not be
        ' created.
        Return CADAttributeDefinition
    End Function

End Module
End Namespace
