' Builds a tree of nodes over an open SolidWorks part or assembly for a WPF view. Each node
' gathers its configurations, the dimensions of its own features and a block of mass-property
' entries, and an assembly node gets one child node per component. The root wraps the whole
' document; children are built with only a Component2, reach their geometry through it, and build
' their own children in turn until the tree is complete. Links between dimension entries and Vali
' entries are kept as semicolon-joined strings in an attribute on the document or component: every
' Populate reads them back at its end, and CreateOrUpdateAttributeInfo writes them and then saves
' the root. Document events on the root clear shared state when the document closes, and refresh
' the mass entries after a rebuild that follows a dimension change.
Imports System.ComponentModel
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SWRALBEDOR
''' <summary>
''' One node of the tree. It implements INotifyPropertyChanged so WPF bindings refresh. Every setter
''' below raises PropertyChanged with an empty name, which tells the binding engine that all
''' properties may have changed.
''' </summary>
Friend Class CComponent
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Set only on a node built from a whole open document. Child nodes created in Populate pass
    ''' Nothing here and work through SWComponent instead, so most members test this field first to
    ''' choose between the two cases.
    ''' </summary>
    Protected SWModelDoc As ModelDoc2 = Nothing
    ''' <summary>
    ''' Declared WithEvents so the DestroyNotify2 and RegenPostNotify2 handlers below fire. The
    ''' constructor fills this field or SWAssyDoc from SWModelDoc by document type, so only nodes
    ''' built with a model subscribe to these events.
    ''' </summary>
    Public WithEvents SWPartDoc As PartDoc = Nothing
    Public WithEvents SWAssyDoc As AssemblyDoc = Nothing
    ''' <summary>
    ''' The component this node stands for. It is Nothing on a node built from a whole document.
    ''' </summary>
    Protected SWComponent As Component2 = Nothing
    ''' <summary>
    ''' Cached attribute that stores this node's Vali links. Once it has been found or created, it
    ''' is not looked up again; see PopulateRALBEDORAttributeFromModel.
    ''' </summary>
    Protected SWAttribute As Attribute = Nothing
    ''' <summary>
    ''' Last configuration name read or set. The ActiveConfiguration getter refreshes it from the
    ''' model on each read.
    ''' </summary>
    Protected strActiveConfigurationName As String = ""
    Protected oForeColorBasedOnStatus As System.Windows.Media.Brush = System.Windows.Media.Brushes.Black
    Protected oBorderColorBasedOnStatus As System.Windows.Media.Brush = System.Windows.Media.Brushes.Transparent
    Protected bToolBoxPart As Boolean = False
    ''' <summary>
    ''' Backing field of IsModelPopulated; the shown code changes it only through that property.
    ''' </summary>
    Protected bPopulated As Boolean = False
    ''' <summary>
    ''' Backing field of IsDirty; the shown code changes it only through that property.
    ''' </summary>
    Protected bDirty As Boolean = False
    ''' <summary>
    ''' Depth in the tree: each child gets its parent's level plus one. The margin properties scale
    ''' it by 19.
    ''' </summary>
    Protected iLevel As Integer = 0
    Protected strComponentNameSuffix As String = ""
    ''' <summary>
    ''' Prefix of attribute feature names. AttributeName appends the first free number to it.
    ''' </summary>
    Protected Const strAttributeNamePrefix As String = "RALBEDOR_Att_"
    Protected bHidden As Boolean = False
    Protected bSuppressed As Boolean = False
    ''' <summary>
    ''' Child nodes, one per component. Every Populate call rebuilds this list from scratch.
    ''' </summary>
    Protected oDependentFilesCollection As System.Collections.ObjectModel.ObservableCollection(Of CComponent) = Nothing
    ''' <summary>
    ''' Configuration names of the node's document, refilled by PopulateConfigurations.
    ''' </summary>
    Protected oConfigurations As System.Collections.ObjectModel.ObservableCollection(Of String) = Nothing
    ''' <summary>
    ''' Dimension entries of this node followed by its mass entries. The IsMassProperty flag of an
    ''' entry tells the two kinds apart.
    ''' </summary>
    Protected oDimensions As System.Collections.ObjectModel.ObservableCollection(Of CDimension) = Nothing

    ''' <summary>
    ''' Stores the document or component, prepares the three collections and builds the whole
    ''' subtree through Populate. Pass a model for the root; for a child, pass Nothing plus a
    ''' component, as Populate does. Level sets the indentation depth.
    ''' </summary>
    Public Sub New(ByRef oModel As ModelDoc2, ByRef oComponent As Component2, ByVal sComponentNameSuffix As String, ByVal Level As Integer)
        ' Any error in the steps below is passed over so that construction completes. Populate has
        ' no handler of its own, so an error raised inside it also returns here, and the node may
        ' then hold partial data.
        On Error Resume Next

        SWModelDoc = oModel
        If SWModelDoc IsNot Nothing Then
            ' The document is kept in the typed field that matches its kind, which also wires up
            ' the event handlers for that kind. Drawings get neither field.
            If SWModelDoc.GetType() = swDocumentTypes_e.swDocPART Then
                SWPartDoc = SWModelDoc
            ElseIf SWModelDoc.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
                SWAssyDoc = SWModelDoc
                ' Lightweight components are resolved before Populate, so the feature walks and
                ' the mass calculation below can reach each component's model.
                SWAssyDoc.ResolveAllLightWeightComponents(False)
            End If
        End If
        SWComponent = oComponent
        iLevel = Level
        ' The collections are created before Populate, which fills them. Populate also recreates
        ' any of them that is Nothing.
        oDependentFilesCollection = New System.Collections.ObjectModel.ObservableCollection(Of CComponent)
        oConfigurations = New System.Collections.ObjectModel.ObservableCollection(Of String)
        oDimensions = New System.Collections.ObjectModel.ObservableCollection(Of CDimension)
        ' Populate runs here, so creating a node already walks its whole subtree and computes the
        ' dimension and mass entries of every node in it.
        Populate(sComponentNameSuffix)
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the node's data and its children. The argument is used only on component nodes,
    ''' where it is the parent's suffix; a root derives its suffix from its own title.
    ''' </summary>
    Public Sub Populate(ByVal sComponentNameSuffix As String)
        CProgress.GetInstance.UpdateProgress("Populating model parameters..")

        If oDependentFilesCollection Is Nothing Then
            oDependentFilesCollection = New System.Collections.ObjectModel.ObservableCollection(Of CComponent)
        End If
        ' Old child nodes are dropped and fresh ones are built. A repopulate therefore recreates
        ' the whole tree below this node.
        oDependentFilesCollection.Clear()
        If SWModelDoc IsNot Nothing Then
            ' A part root gets no children. For an assembly root, the suffix becomes the document
            ' title and each component found becomes a child at the next level.
            If DocumentType = swDocumentTypes_e.swDocASSEMBLY Then
                strComponentNameSuffix = SWModelDoc.GetTitle()
                ' With True, GetComponents returns only the top-level components. Deeper ones are
                ' reached when each child walks its own features.
                Dim oAllComps As Object = (TryCast(SWModelDoc, AssemblyDoc)).GetComponents(True)
                If oAllComps IsNot Nothing Then
                    ' The result is a COM array read by its bounds. An empty assembly gives
                    ' Nothing and no children.
                    For i As Integer = LBound(oAllComps) To UBound(oAllComps)
                        oDependentFilesCollection.Add(New CComponent(Nothing, oAllComps(i), strComponentNameSuffix, iLevel + 1))
                    Next i
                End If
                oAllComps = Nothing
            End If
        ElseIf SWComponent IsNot Nothing Then
            strComponentNameSuffix = SWComponent.Name2 + "@" + sComponentNameSuffix
            Dim oFeat As Feature = SWComponent.FirstFeature
            While oFeat IsNot Nothing
                ' Features with these two type names stand for sub-components in a component's
                ' feature tree. GetSpecificFeature2 on them yields the component that is passed to
                ' the child node.
                If oFeat.GetTypeName2 = "Reference" Or oFeat.GetTypeName2 = "ReferencePattern" Then
                    oDependentFilesCollection.Add(New CComponent(Nothing, oFeat.GetSpecificFeature2(), strComponentNameSuffix, iLevel + 1))
                End If
                oFeat = oFeat.GetNextFeature()
            End While
        End If
        ' The order matters. Children exist before PopulateMassProperties, whose assembly branch
        ' selects them. Dimension and mass entries must exist before AssignValiFromAttribute can
        ' match the stored names to them.
        PopulateConfigurations()
        PopulateDimensions()
        PopulateMassProperties()
        AssignValiFromAttribute()
    End Sub

    ''' <summary>
    ''' Returns the first unused feature name made of the prefix and a number, counting from 1.
    ''' Example: if RALBEDOR_Att_1 and RALBEDOR_Att_2 exist, the result is RALBEDOR_Att_3. Names are
    ''' probed in the top-level document held by MObjects, not in this node's own model. Returns ""
    ''' when no document is held.
    ''' </summary>
    Private ReadOnly Property AttributeName() As String
        Get
            Dim strAttName As String = ""
            If MObjects.CADModelObject IsNot Nothing Then
                Dim oFeat As Feature = Nothing
                Dim iNum As Integer = 1
                ' The two branches differ only in the interface cast needed for FeatureByName.
                ' Probing stops at the first number with no feature, so if only 1 and 3 exist the
                ' result uses 2.
                If MObjects.CADModelObject.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
                    oFeat = TryCast(MObjects.CADModelObject, AssemblyDoc).FeatureByName(strAttributeNamePrefix & iNum)
                    While oFeat IsNot Nothing
                        iNum = iNum + 1
                        oFeat = TryCast(MObjects.CADModelObject, AssemblyDoc).FeatureByName(strAttributeNamePrefix & iNum)
                    End While
                Else
                    oFeat = TryCast(MObjects.CADModelObject, PartDoc).FeatureByName(strAttributeNamePrefix & iNum)
                    While oFeat IsNot Nothing
                        iNum = iNum + 1
                        oFeat = TryCast(MObjects.CADModelObject, PartDoc).FeatureByName(strAttributeNamePrefix & iNum)
                    End While
                End If
                strAttName = strAttributeNamePrefix & iNum
            End If
            Return strAttName
        End Get
    End Property

    ''' <summary>
    ''' Reads the stored links and applies them to the matching entries in oDimensions. Each stored
    ''' name is matched against SelectionName, so a link whose dimension no longer exists is
    ''' skipped.
    ''' </summary>
    Private Sub AssignValiFromAttribute()
        On Error Resume Next

        ' Called on every Populate, but the lookup inside does nothing once SWAttribute is cached.
        PopulateRALBEDORAttributeFromModel()
        If SWAttribute IsNot Nothing Then
            Dim strAssignedDimensionName As String = ""
            Dim strAssignedValiID As String = ""
            Dim strAssignedValiName As String = ""
            ' A missing parameter leaves its string empty, and an empty string stops the
            ' assignment below.
            Dim oParam As Parameter = SWAttribute.GetParameter("Dimension_Name")
            If oParam IsNot Nothing Then
                strAssignedDimensionName = oParam.GetStringValue()
            End If
            oParam = SWAttribute.GetParameter("Vali_ID")
            If oParam IsNot Nothing Then
                strAssignedValiID = oParam.GetStringValue()
            End If
            oParam = SWAttribute.GetParameter("Vali_Name")
            If oParam IsNot Nothing Then
                strAssignedValiName = oParam.GetStringValue()
            End If
            oParam = SWAttribute.GetParameter("Unit")
            If oParam IsNot Nothing Then
                Dim AssignedUnit As String = oParam.GetStringValue()
            End If
            oParam = SWAttribute.GetParameter("IsMassProperty")
            If oParam IsNot Nothing Then
                Dim strIsMassProperty As String = oParam.GetStringValue()
            End If

            ' All three strings must be non-empty; otherwise no link is applied.
            If Not String.IsNullOrEmpty(strAssignedDimensionName) And Not String.IsNullOrEmpty(strAssignedValiID) And Not String.IsNullOrEmpty(strAssignedValiName) Then
                ' A list is recognised by a ';' in all three strings.
                ' GetParameterStringFromValisInformation puts a separator only between entries, so
                ' a single stored link has none and takes the Else branch.
                If strAssignedDimensionName.Contains(";") And strAssignedValiID.Contains(";") And strAssignedValiName.Contains(";") Then
                    Dim oDimensionParamList As Object = strAssignedDimensionName.Split(";")
                    Dim oValiParamList As Object = strAssignedValiID.Split(";")
                    Dim oValiParamNameList As Object = strAssignedValiName.Split(";")
                    If oDimensionParamList IsNot Nothing And oValiParamList IsNot Nothing And oValiParamNameList IsNot Nothing Then
                        Dim iIndex As Integer = -1
                        ' Entries are paired by position. Example: names 'D1@Sketch1;Mass', IDs
                        ' '12;34' and Vali names 'A;B' give D1@Sketch1 the link 12/A and Mass the
                        ' link 34/B. This pairing relies on all three strings being joined in one
                        ' order, as CreateOrUpdateAttributeInfo does.
                        For i As Integer = LBound(oDimensionParamList) To UBound(oDimensionParamList)
                            If DoesDimensionWithThisSelectionNameExist(oDimensionParamList(i), iIndex) Then
                                oDimensions(iIndex).ReferenceValiParameter = oValiParamList(i)
                                oDimensions(iIndex).SelectedValiName = oValiParamNameList(i)
                            End If
                        Next i
                    End If
                    oDimensionParamList = Nothing
                    oValiParamList = Nothing
                    oValiParamNameList = Nothing
                Else
                    ' A single link is applied to the one entry whose selection name equals the
                    ' whole stored name.
                    Dim iIndex As Integer = -1
                    If DoesDimensionWithThisSelectionNameExist(strAssignedDimensionName, iIndex) Then
                        oDimensions(iIndex).ReferenceValiParameter = strAssignedValiID
                        oDimensions(iIndex).SelectedValiName = strAssignedValiName
                    End If
                End If
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Tells the attributes written by this tool apart from others by comparing the parameter named
    ''' GUID with a fixed marker string. A missing parameter or any error gives False.
    ''' </summary>
    Private Function IsThisRalbedorAttribute(ByRef swAttribute As Attribute) As Boolean
        On Error Resume Next

        Dim bVal As Boolean = False
        If swAttribute IsNot Nothing Then
            Dim oParam As Parameter = swAttribute.GetParameter("GUID")
            If oParam IsNot Nothing Then
                If oParam.GetStringValue = "7DF30AD3-2339-496C-A20F-28374586432D" Then
                    bVal = True
                End If
            End If
            oParam = Nothing
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bVal
    End Function

    ''' <summary>
    ''' Looks up the attribute once and caches it in SWAttribute; later calls do nothing while it is
    ''' set. On the root document it scans top-level features and their direct sub-features for an
    ''' Attribute carrying the marker value that is not hidden, since the attributes created on
    ''' components are hidden. On a component it takes instance 0 of the definition
    ''' without checking the marker.
    ''' </summary>
    Private Sub PopulateRALBEDORAttributeFromModel()
        On Error Resume Next

        If SWAttribute Is Nothing Then
            ' Nothing is looked up while no attribute definition is available. SWAttribute then
            ' stays Nothing, and a later call tries again.
            If MObjects.GetAttributeDefinition() IsNot Nothing Then
                If SWModelDoc IsNot Nothing Then
                    Dim oFeat As Feature = SWModelDoc.FirstFeature()
                    Dim bFound As Boolean = False
                    ' The loop ends at the first match or after the last top-level feature. Within
                    ' each feature, its direct sub-features are checked before the feature itself.
                    While Not bFound And oFeat IsNot Nothing
                        Dim oSubFeat As Feature = oFeat.GetFirstSubFeature()
                        While oSubFeat IsNot Nothing And Not bFound
                            If oSubFeat.GetTypeName2() = "Attribute" Then
                                Dim oAttribute As Attribute = oSubFeat.GetSpecificFeature2()
                                If IsThisRalbedorAttribute(oAttribute) And Not oSubFeat.GetUIState(swUIStates_e.swIsHiddenInFeatureMgr) Then
                                    bFound = True
                                    SWAttribute = oSubFeat.GetSpecificFeature2()
                                End If
                            End If
                            oSubFeat = oSubFeat.GetNextSubFeature()
                        End While

                        If oFeat.GetTypeName2() = "Attribute" Then
                            Dim oAttribute As Attribute = oFeat.GetSpecificFeature2()
                            If IsThisRalbedorAttribute(oAttribute) And Not oFeat.GetUIState(swUIStates_e.swIsHiddenInFeatureMgr) Then
                                bFound = True
                                SWAttribute = oFeat.GetSpecificFeature2()
                            End If
                        End If
                        oFeat = oFeat.GetNextFeature()
                    End While
                ElseIf SWComponent IsNot Nothing Then
                    SWAttribute = SWComponent.FindAttribute(MObjects.GetAttributeDefinition(), 0)
                End If
            End If
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Linear search for the first entry whose SelectionName equals the given name exactly. On a
    ''' match, index receives its position. Otherwise index keeps the caller's value, so callers
    ''' read it only when True is returned. An empty name gives False.
    ''' </summary>
    Public Function DoesDimensionWithThisSelectionNameExist(ByVal strSelectionName As String, Optional ByRef index As Integer = -1) As Boolean
        On Error Resume Next

        Dim bVal As Boolean = False
        If Not String.IsNullOrEmpty(strSelectionName) And oDimensions IsNot Nothing Then
            Dim iNum As Integer = 0
            While iNum < oDimensions.Count And Not bVal
                If oDimensions(iNum).SelectionName = strSelectionName Then
                    bVal = True
                    index = iNum
                End If
                iNum = iNum + 1
            End While
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bVal
    End Function

    ''' <summary>
    ''' Refills the configuration list from the document, or, for a component, from the document it
    ''' references. The list is cleared first, so it stays empty when the names cannot be read.
    ''' </summary>
    Public Sub PopulateConfigurations()
        CProgress.GetInstance.UpdateProgress("Populating model parameters..")
        On Error Resume Next

        If oConfigurations Is Nothing Then
            oConfigurations = New System.Collections.ObjectModel.ObservableCollection(Of String)
        End If
        oConfigurations.Clear()
        Dim oAllConfigs As Object = Nothing
        If SWModelDoc IsNot Nothing Then
            oAllConfigs = SWModelDoc.GetConfigurationNames()
        ElseIf SWComponent IsNot Nothing Then
            ' A component whose model is not loaded gives Nothing from GetModelDoc2. The error
            ' this causes is passed over, oAllConfigs stays Nothing, and the list stays empty.
            oAllConfigs = SWComponent.GetModelDoc2().GetConfigurationNames()
        End If
        If oAllConfigs IsNot Nothing Then
            oConfigurations.Clear()
            For Each oConfigName As String In oAllConfigs
                oConfigurations.Add(oConfigName)
            Next
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Selects or deselects this node's component in the top-level document and returns the result
    ''' of that call. Root nodes, and calls made while no top-level document extension is held,
    ''' return False. IsAppend adds to the current selection instead of replacing it, and iMark is
    ''' passed through as the selection mark.
    ''' </summary>
    Public Function SelectDeselectComponent(Optional ByVal IsDeselect As Boolean = False, Optional ByVal IsAppend As Boolean = False, Optional ByVal iMark As Integer = 0) As Boolean
        On Error Resume Next

        Dim bVal As Boolean = False
        If SWComponent IsNot Nothing And MObjects.CADModelExtension IsNot Nothing Then
            ' The active view of the top-level document is redrawn, when it has one, before the
            ' selection changes.
            Dim oView As ModelView = MObjects.CADModelObject.ActiveView
            If oView IsNot Nothing Then
                oView.GraphicsRedraw(Nothing)
            End If
            oView = Nothing
            If IsDeselect Then
                bVal = SWComponent.DeSelect()
            Else
                bVal = SWComponent.Select2(IsAppend, iMark)
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bVal
    End Function

    ''' <summary>
    ''' Collects the dimensions of this node's own features three levels deep: each feature, its
    ''' sub-features and theirs. The deepest level is visited first, then its parent. The list is
    ''' cleared first, which also drops the mass entries until PopulateMassProperties adds them
    ''' again.
    ''' </summary>
    Public Sub PopulateDimensions()
        On Error Resume Next

        CProgress.GetInstance.UpdateProgress("Populating dimension parameters..")
        If oDimensions Is Nothing Then
            oDimensions = New System.Collections.ObjectModel.ObservableCollection(Of CDimension)
        End If
        oDimensions.Clear()
        Dim oFeat As Feature = Nothing
        Dim oSubFeat As Feature = Nothing
        Dim oSubSubFeat As Feature = Nothing
        ' The root walks its document's feature tree and a component walks its own; otherwise the
        ' two loops are the same. Reference features met here add nothing, because
        ' AddAllDimensionsOfThisFeature skips them and their dimensions belong to the child nodes.
        If SWModelDoc IsNot Nothing Then
            oFeat = SWModelDoc.FirstFeature()
            While oFeat IsNot Nothing
                oSubFeat = oFeat.GetFirstSubFeature()
                While oSubFeat IsNot Nothing
                    oSubSubFeat = oSubFeat.GetFirstSubFeature()
                    While oSubSubFeat IsNot Nothing
                        AddAllDimensionsOfThisFeature(oSubSubFeat)
                        oSubSubFeat = oSubSubFeat.GetNextSubFeature()
                    End While
                    AddAllDimensionsOfThisFeature(oSubFeat)
                    oSubFeat = oSubFeat.GetNextSubFeature()
                End While
                AddAllDimensionsOfThisFeature(oFeat)
                oFeat = oFeat.GetNextFeature()
            End While
        ElseIf SWComponent IsNot Nothing Then
            oFeat = SWComponent.FirstFeature()
            While oFeat IsNot Nothing
                oSubFeat = oFeat.GetFirstSubFeature()
                While oSubFeat IsNot Nothing
                    oSubSubFeat = oSubFeat.GetFirstSubFeature()
                    While oSubSubFeat IsNot Nothing
                        AddAllDimensionsOfThisFeature(oSubSubFeat)
                        oSubSubFeat = oSubSubFeat.GetNextSubFeature()
                    End While
                    AddAllDimensionsOfThisFeature(oSubFeat)
                    oSubFeat = oSubFeat.GetNextSubFeature()
                End While
                AddAllDimensionsOfThisFeature(oFeat)
                oFeat = oFeat.GetNextFeature()
            End While
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the mass entries in oDimensions with fresh values from a mass-property object for
    ''' this node's model, and appends them after the dimension entries. The selection is made
    ''' before the object is created and cleared afterwards on the top-level document. No entry
    ''' changes when no mass-property object can be made.
    ''' </summary>
    Public Sub PopulateMassProperties()
        On Error Resume Next

        CProgress.GetInstance.UpdateProgress("Populating mass properties..")
        Dim oMassProp As MassProperty = Nothing
        ' Clears the top-level selection, then selects this node's components or bodies so that
        ' the calculation covers this node's geometry.
        SelectAllComponentsOrBodies()
        If SWModelDoc IsNot Nothing Then
            oMassProp = SWModelDoc.Extension.CreateMassProperty()
        ElseIf SWComponent IsNot Nothing Then
            If SWComponent.GetModelDoc2() IsNot Nothing Then
                oMassProp = SWComponent.GetModelDoc2().Extension.CreateMassProperty
            End If
        End If
        ' Earlier mass entries are removed first so that a rerun after a rebuild replaces them
        ' instead of adding duplicates; dimension entries are kept, and the links of the removed
        ' entries are given to the new entries of the same name at the end.
        If oMassProp IsNot Nothing Then
            ' ToList copies the matching entries at this point. A deferred query would only be
            ' evaluated after RemoveAllMassProperties and would find nothing.
            Dim oOldMassEntries As List(Of CDimension) = (From x In oDimensions Where x.IsMassProperty).ToList
            'Remove all existing mass properties
            RemoveAllMassProperties()

            'Now add mass properties
            oMassProp.IncludeHiddenBodiesOrComponents = True
            ' System units give SI values, which is why the entries below are labelled kg, m, m³
            ' and m².
            oMassProp.UseSystemUnits = True
            oMassProp.Recalculate()
            'Always assign mass property to active configuration
            oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Mass", oMassProp.Mass, "Kg", "kg", True, "Mass in Kg"))
            ' Entries are added in a fixed order: the scalar properties, then the centre of mass,
            ' the inertia tensor, the principal moments and the three principal axes.
            oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Density", oMassProp.Density, "Kg/m³", "kg/m^3", True, "Density in Kg/m³"))
            oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Volume", oMassProp.Volume, "m³", "m^3", True, "Volume in m³"))
            oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "S. Area", oMassProp.SurfaceArea, "m²", "m^2", True, "Surface area in m²"))
            ' CenterOfMass gives x, y and z at indices 0 to 2. The block is skipped when the
            ' result is Nothing.
            Dim oCoM As Object = oMassProp.CenterOfMass
            If oCoM IsNot Nothing Then
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "CoMx", oCoM(0), "m", "m", True, "X-coordinate of center of mass in meter"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "CoMy", oCoM(1), "m", "m", True, "Y-coordinate of center of mass in meter"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "CoMz", oCoM(2), "m", "m", True, "Z-coordinate of center of mass in meter"))
            End If
            oCoM = Nothing
            ' The nine tensor values are taken in row order, so index 1 is Ixy and index 3 is Iyx,
            ' as the labels show.
            Dim oMoI As Object = oMassProp.GetMomentOfInertia(1)
            If oMoI IsNot Nothing Then
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Ixx", oMoI(0), "kg-m²", "kg*m^2", True, "X-component of Moment of Inertia about X Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Ixy", oMoI(1), "kg-m²", "kg*m^2", True, "Y-component of Moment of Inertia about X Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Ixz", oMoI(2), "kg-m²", "kg*m^2", True, "Z-component of Moment of Inertia about X Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Iyx", oMoI(3), "kg-m²", "kg*m^2", True, "X-component of Moment of Inertia about Y Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Iyy", oMoI(4), "kg-m²", "kg*m^2", True, "Y-component of Moment of Inertia about Y Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Iyz", oMoI(5), "kg-m²", "kg*m^2", True, "Z-component of Moment of Inertia about Y Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Izx", oMoI(6), "kg-m²", "kg*m^2", True, "X-component of Moment of Inertia about Z Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Izy", oMoI(7), "kg-m²", "kg*m^2", True, "Y-component of Moment of Inertia about Z Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Izz", oMoI(8), "kg-m²", "kg*m^2", True, "Z-component of Moment of Inertia about Z Axis in kg-m²"))
            End If
            oMoI = Nothing
            ' The three principal moments sit at indices 0 to 2.
            Dim oPMoI As Object = oMassProp.PrincipalMomentsOfInertia
            If oPMoI IsNot Nothing Then
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Px", oPMoI(0), "kg-m²", "kg*m^2", True, "X-coordinate of Principal moment of Inertia in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Py", oPMoI(1), "kg-m²", "kg*m^2", True, "Y-coordinate of Principal moment of Inertia in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Pz", oPMoI(2), "kg-m²", "kg*m^2", True, "Z-coordinate of Principal moment of Inertia in kg-m²"))
            End If
            oPMoI = Nothing
            ' PrincipalAxesOfInertia is asked for axis 0, 1 and 2 in turn. Each call gives the
            ' three components of one axis, labelled X-, Y- and Z- with the axis suffix Ix, Iy or
            ' Iz.
            Dim oPAI As Object = oMassProp.PrincipalAxesOfInertia(0)
            If oPAI IsNot Nothing Then
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "X-Ix", oPAI(0), "kg-m²", "kg*m^2", True, "X-component of Principal axis of Inertia about X-Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Y-Ix", oPAI(1), "kg-m²", "kg*m^2", True, "Y-component of Principal axis of Inertia about X-Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Z-Ix", oPAI(2), "kg-m²", "kg*m^2", True, "Z-component of Principal axis of Inertia about X-Axis in kg-m²"))
            End If
            oPAI = Nothing
            oPAI = oMassProp.PrincipalAxesOfInertia(1)
            If oPAI IsNot Nothing Then
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "X-Iy", oPAI(0), "kg-m²", "kg*m^2", True, "X-component of Principal axis of Inertia about Y-Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Y-Iy", oPAI(1), "kg-m²", "kg*m^2", True, "Y-component of Principal axis of Inertia about Y-Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Z-Iy", oPAI(2), "kg-m²", "kg*m^2", True, "Z-component of Principal axis of Inertia about Y-Axis in kg-m²"))
            End If
            oPAI = Nothing
            oPAI = oMassProp.PrincipalAxesOfInertia(2)
            If oPAI IsNot Nothing Then
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "X-Iz", oPAI(0), "kg-m²", "kg*m^2", True, "X-component of Principal axis of Inertia about Z-Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Y-Iz", oPAI(1), "kg-m²", "kg*m^2", True, "Y-component of Principal axis of Inertia about Z-Axis in kg-m²"))
                oDimensions.Add(New CDimension(Nothing, ActiveConfiguration, "", "Z-Iz", oPAI(2), "kg-m²", "kg*m^2", True, "Z-component of Principal axis of Inertia about Z-Axis in kg-m²"))
            End If
            oPAI = Nothing
            ' The ID is set last, so it stays as linked even where the name picks another Vali.
            For Each oOldEntry As CDimension In oOldMassEntries
                Dim iIndex As Integer = -1
                ' Only old entries that carried a link are copied. Each is copied onto the new
                ' entry found by the same selection name; unlinked entries have nothing to keep.
                If Not String.IsNullOrEmpty(oOldEntry.ReferenceValiParameter) And DoesDimensionWithThisSelectionNameExist(oOldEntry.SelectionName, iIndex) Then
                    oDimensions(iIndex).SelectedValiName = oOldEntry.SelectedValiName
                    oDimensions(iIndex).ReferenceValiParameter = oOldEntry.ReferenceValiParameter
                End If
            Next
        End If
        oMassProp = Nothing
        ' Clears the selection made by SelectAllComponentsOrBodies. This also runs when no
        ' mass-property object was made.
        MObjects.CADModelObject.ClearSelection2(True)

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first. Each dimension entry of this node, and then each child subtree,
    ''' adds to the one dictionary passed in; CDimension decides what is added. isSelectedOnly is
    ''' passed down unchanged.
    ''' </summary>
    Public Sub PopulateAllAssignedValis(ByRef oValisInfo As Dictionary(Of String, Dictionary(Of String, Object)), Optional ByVal isSelectedOnly As Boolean = False)
        On Error Resume Next

        If oValisInfo IsNot Nothing Then
            If oDimensions IsNot Nothing Then
                For iNum As Integer = 0 To oDimensions.Count - 1 Step 1
                    CProgress.GetInstance.UpdateProgress("Updating to RALBEDOR...")
                    oDimensions(iNum).PopulateAllAssignedValis(oValisInfo, isSelectedOnly)
                Next
            End If
            If oDependentFilesCollection IsNot Nothing Then
                For iNum As Integer = 0 To oDependentFilesCollection.Count - 1 Step 1
                    CProgress.GetInstance.UpdateProgress("Updating to RALBEDOR...")
                    oDependentFilesCollection(iNum).PopulateAllAssignedValis(oValisInfo, isSelectedOnly)
                Next
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Unlike PopulateAllAssignedValis, this does not recurse into children. Each node writes only
    ''' its own entries into its own attribute in CreateOrUpdateAttributeInfo.
    ''' </summary>
    Public Sub PopulateAllAssignedValisForAttributes(ByRef oValisInfo As Dictionary(Of String, Dictionary(Of String, Object)))
        On Error Resume Next

        If oValisInfo IsNot Nothing Then
            If oDimensions IsNot Nothing Then
                For iNum As Integer = 0 To oDimensions.Count - 1 Step 1
                    CProgress.GetInstance.UpdateProgress("Updating to SW model...")
                    oDimensions(iNum).PopulateAllAssignedValisForAttributes(oValisInfo)
                Next
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Writes this node's links to its attribute, creating the attribute if needed, then does the
    ''' same for every child and finally saves. Run it on the root to cover the whole tree. On a
    ''' child it updates only that subtree and saves nothing, because a child holds no SWModelDoc.
    ''' </summary>
    Public Sub CreateOrUpdateAttributeInfo()
        On Error Resume Next

        ' The name is taken before any attribute is created. Children run after this node's
        ' attribute exists, so their probes see it and pick the next number.
        Dim strAttName As String = AttributeName
        PopulateRALBEDORAttributeFromModel()
        Dim oValisInfo As Dictionary(Of String, Dictionary(Of String, Object)) = New Dictionary(Of String, Dictionary(Of String, Object))
        ' The dictionary is filled only from this node's own entries. An empty result means
        ' nothing is written, and any existing attribute keeps its values.
        PopulateAllAssignedValisForAttributes(oValisInfo)
        If oValisInfo IsNot Nothing Then
            If oValisInfo.Count > 0 Then
                ' An attribute found by the lookup is reused, so writing again overwrites its
                ' parameters instead of adding a second instance.
                If SWAttribute Is Nothing Then
                    'Create new attribute
                    If SWModelDoc IsNot Nothing Then
                        ' The attribute is created in the top-level document. It is attached to
                        ' the model itself for the root, or to the component for a child.
                        SWAttribute = MObjects.CADAttributeDefinition.CreateInstance5(MObjects.CADModelObject, SWModelDoc, strAttName, 1, swInConfigurationOpts_e.swAllConfiguration)
                    ElseIf SWComponent IsNot Nothing Then
                        SWAttribute = MObjects.CADAttributeDefinition.CreateInstance5(MObjects.CADModelObject, SWComponent, strAttName, 1, swInConfigurationOpts_e.swAllConfiguration)
                        If SWAttribute IsNot Nothing Then
                            Dim oFeat As Feature = TryCast(SWAttribute, Feature)
                            If oFeat IsNot Nothing Then
                                ' The attribute is hidden in the FeatureManager tree. The root
                                ' lookup ignores hidden attributes, which is how it tells its own
                                ' attribute apart from those of components.
                                oFeat.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)
                            End If
                            oFeat = Nothing
                        End If
                    End If
                End If
                ' Parameters are written only when an attribute exists after the lookup or the
                ' creation. If creation fails, nothing is written for this node.
                If SWAttribute IsNot Nothing Then
                    Dim oParam As Parameter = SWAttribute.GetParameter("GUID")
                    If oParam IsNot Nothing Then
                        ' IsThisRalbedorAttribute looks for exactly this value. Both places must
                        ' use the same literal, or saved links are no longer found.
                        oParam.SetStringValue2("7DF30AD3-2339-496C-A20F-28374586432D", 1, ActiveConfiguration)
                    End If
                    ' Each value is the joined string for one parameter across all entries, so the
                    ' five parameters line up entry by entry.
                    oParam = SWAttribute.GetParameter("Dimension_Name")
                    If oParam IsNot Nothing Then
                        oParam.SetStringValue2(GetParameterStringFromValisInformation(oValisInfo, "Dimension_Name"), 1, ActiveConfiguration)
                    End If
                    oParam = SWAttribute.GetParameter("Vali_ID")
                    If oParam IsNot Nothing Then
                        oParam.SetStringValue2(GetParameterStringFromValisInformation(oValisInfo, "Vali_ID"), 1, ActiveConfiguration)
                    End If
                    oParam = SWAttribute.GetParameter("Vali_Name")
                    If oParam IsNot Nothing Then
                        oParam.SetStringValue2(GetParameterStringFromValisInformation(oValisInfo, "Vali_Name"), 1, ActiveConfiguration)
                    End If
                    oParam = SWAttribute.GetParameter("Unit")
                    If oParam IsNot Nothing Then
                        oParam.SetStringValue2(GetParameterStringFromValisInformation(oValisInfo, "Unit"), 1, ActiveConfiguration)
                    End If
                    oParam = SWAttribute.GetParameter("IsMassProperty")
                    If oParam IsNot Nothing Then
                        oParam.SetStringValue2(GetParameterStringFromValisInformation(oValisInfo, "IsMassProperty"), 1, ActiveConfiguration)
                    End If
                End If
            End If
        End If
        oValisInfo = Nothing
        If oDependentFilesCollection IsNot Nothing Then
            ' Children are processed after this node, and each one writes its own attribute.
            For iNum As Integer = 0 To oDependentFilesCollection.Count - 1 Step 1
                CProgress.GetInstance.UpdateProgress("Updating to SW model...")
                oDependentFilesCollection(iNum).CreateOrUpdateAttributeInfo()
            Next
        End If
        ' Saving runs after all children have written their attributes. Only the root holds
        ' SWModelDoc, so only its save does anything, and SaveReferenced makes it write the
        ' changed referenced documents too. A failed save of the root is shown on the status line.
        If Not Save() And SWModelDoc IsNot Nothing Then
            CProgress.GetInstance.UpdateProgress("Saving the model failed!!!")
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Joins the value stored under strParamName in each inner dictionary, with ';' between values,
    ''' in the dictionary's enumeration order. Example: two entries with Vali_ID 12 and 34 give
    ''' '12;34', one entry gives '12' with no separator, and an empty dictionary gives ''.
    ''' </summary>
    Private Function GetParameterStringFromValisInformation(ByRef oValisInfo As Dictionary(Of String, Dictionary(Of String, Object)), ByVal strParamName As String) As String
        On Error Resume Next

        Dim strVal As String = ""
        Dim bFirst As Boolean = True
        If oValisInfo IsNot Nothing And Not String.IsNullOrEmpty(strParamName) Then
            For Each oKeyValuePair As KeyValuePair(Of String, Dictionary(Of String, Object)) In oValisInfo
                If bFirst Then
                    bFirst = False
                    strVal = oKeyValuePair.Value.Item(strParamName)
                Else
                    strVal = strVal & ";" & oKeyValuePair.Value.Item(strParamName)
                End If
            Next
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return strVal
    End Function

    ''' <summary>
    ''' Removes every mass entry and keeps the dimension entries. The loop walks from the end so
    ''' that RemoveAt does not shift entries still to be checked. With mass entries at 2 and 3,
    ''' removing 3 and then 2 leaves entries 0 and 1 as they were.
    ''' </summary>
    Private Sub RemoveAllMassProperties()
        On Error Resume Next

        If oDimensions IsNot Nothing Then
            For iNum As Integer = oDimensions.Count - 1 To 0 Step -1
                If oDimensions(iNum).IsMassProperty Then
                    oDimensions.RemoveAt(iNum)
                End If
            Next
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the selection for the mass calculation. It clears the top-level selection, then
    ''' appends every child component for an assembly or every body for a part. A part node without
    ''' SWPartDoc, as every child is, selects nothing.
    ''' </summary>
    Private Sub SelectAllComponentsOrBodies()
        On Error Resume Next

        MObjects.CADModelObject.ClearSelection2(True)
        If DocumentType = swDocumentTypes_e.swDocASSEMBLY Then
            If oDependentFilesCollection.Count > 0 Then
                For iNum As Integer = 0 To oDependentFilesCollection.Count - 1 Step 1
                    oDependentFilesCollection(iNum).SelectDeselectComponent(False, True, 0)
                Next
            End If
        ElseIf DocumentType = swDocumentTypes_e.swDocPART Then
            If SWPartDoc IsNot Nothing Then
                'Select all bodies of the part
                Dim oBodies As Object = SWPartDoc.GetBodies2(-1, False)
                If oBodies IsNot Nothing Then
                    ' Each body is selected with append set, so all bodies end up selected
                    ' together.
                    For Each oBody As Body2 In oBodies
                        If oBody IsNot Nothing Then
                            oBody.Select(True, 0)
                        End If
                    Next
                End If
                oBodies = Nothing
            End If
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Compares by FullName, unlike DoesDimensionWithThisSelectionNameExist, which compares
    ''' SelectionName.
    ''' </summary>
    Public Function DoesThisDimensionExistInThisCollection(ByRef oDimension As Dimension) As Boolean
        On Error Resume Next

        Dim bVal As Boolean = False
        If oDimensions IsNot Nothing And oDimension IsNot Nothing Then
            Dim iNum As Integer = 0
            While iNum < oDimensions.Count And Not bVal
                ' The search stops at the first entry with the same full name. Only True or False
                ' is returned, not the position.
                If oDimensions(iNum).FullName = oDimension.FullName Then
                    bVal = True
                Else
                    iNum += 1
                End If
            End While
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bVal
    End Function

    ''' <summary>
    ''' Adds each dimension shown on the feature, with a unit string chosen by display type, unless
    ''' an entry with the same full name is already held. PopulateDimensions visits both parent and
    ''' child features, and this check keeps a dimension reached twice from being listed twice.
    ''' </summary>
    Public Sub AddAllDimensionsOfThisFeature(ByRef swFeature As Feature)
        On Error Resume Next

        If oDimensions IsNot Nothing And swFeature IsNot Nothing Then
            ' Reference features are components. Their dimensions are gathered by the child node
            ' for that component.
            If swFeature.GetTypeName2() <> "Reference" And swFeature.GetTypeName2 <> "ReferencePattern" Then
                Dim oDispDim As DisplayDimension = swFeature.GetFirstDisplayDimension()
                While oDispDim IsNot Nothing
                    ' Index 0 is taken here. Index 1 is added below as well whenever the display
                    ' dimension returns one.
                    Dim oDim As Dimension = oDispDim.GetDimension2(0)

                    Dim strUnitString As String = ""
                    ' Angular dimensions get the angle unit and scalar ones get none. The listed
                    ' linear, radial, diameter, ordinate, arc-length, chamfer and Z-axis kinds get
                    ' the length unit. Any other type keeps ''.
                    Select Case oDispDim.Type2
                        Case swDimensionType_e.swAngularDimension
                            strUnitString = strAngleUnitString
                        Case swDimensionType_e.swArcLengthDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swChamferDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swDiameterDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swHorLinearDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swHorOrdinateDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swLinearDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swOrdinateDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swRadialDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swVertLinearDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swVertOrdinateDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swZAxisDimension
                            strUnitString = strLengthUnitString
                        Case swDimensionType_e.swScalarDimension
                            strUnitString = ""
                    End Select
                    If oDim IsNot Nothing Then
                        If Not DoesThisDimensionExistInThisCollection(oDim) Then
                            ' Each entry is stamped with this node's suffix and the active
                            ' configuration, which ties the dimension to the component path it
                            ' came from.
                            oDimensions.Add(New CDimension(oDim, ActiveConfiguration, strComponentNameSuffix, "", 0.0, strUnitString, "", False, ""))
                        End If
                    End If
                    oDim = oDispDim.GetDimension2(1)
                    If oDim IsNot Nothing Then
                        If Not DoesThisDimensionExistInThisCollection(oDim) Then
                            oDimensions.Add(New CDimension(oDim, ActiveConfiguration, strComponentNameSuffix, "", 0.0, strUnitString, "", False, ""))
                        End If
                    End If
                    ' Moves to the next display dimension of the same feature. The loop ends when
                    ' Nothing is returned.
                    oDispDim = swFeature.GetNextDisplayDimension(oDispDim)
                End While
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The getter reads the live value on each call: the active configuration of the document for a
    ''' root, the referenced configuration for a component, or the last stored name for a node with
    ''' neither.
    ''' </summary>
    Public Property ActiveConfiguration() As String
        Get
            If SWModelDoc IsNot Nothing Then
                strActiveConfigurationName = SWModelDoc.ConfigurationManager.ActiveConfiguration.Name
            ElseIf SWComponent IsNot Nothing Then
                strActiveConfigurationName = SWComponent.ReferencedConfiguration
            End If
            Return strActiveConfigurationName
        End Get
        Set(value As String)
            ' An empty value is ignored. A successful change rebuilds and repopulates the node,
            ' then raises a change for all properties so the whole view refreshes. The links shown
            ' afterwards are read back from the stored attribute.
            If Not String.IsNullOrEmpty(value) Then
                If SWModelDoc IsNot Nothing Then
                    ' ShowConfiguration2 reports whether the switch worked. When it fails, nothing
                    ' else happens.
                    If SWModelDoc.ShowConfiguration2(value) Then
                        strActiveConfigurationName = value
                        SWModelDoc.EditRebuild3()
                        CProgress.GetInstance.InitialiseProgress("Populating model parameters..", 0, True)
                        ' Populate on a root ignores its argument and derives the suffix from the
                        ' title again.
                        Populate(SWModelDoc.GetTitle())
                        CProgress.GetInstance.FinishProgress()
                        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
                    End If
                ElseIf SWComponent IsNot Nothing Then
                    ' A component change is applied without a success check. The top-level
                    ' document is rebuilt, because that is where the component's configuration is
                    ' referenced.
                    SWComponent.ReferencedConfiguration = value
                    strActiveConfigurationName = value
                    MObjects.CADModelObject.EditRebuild3()
                    CProgress.GetInstance.InitialiseProgress("Populating model parameters..", 0, True)
                    Populate(Right(strComponentNameSuffix, Len(strComponentNameSuffix) - (Len(SWComponent.Name2) + 1)))
                    CProgress.GetInstance.FinishProgress()
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visible for parts, assemblies and nodes of unknown type; Hidden only for drawings. In WPF,
    ''' Hidden keeps the element's layout space.
    ''' </summary>
    Public ReadOnly Property VisibilityOfModelData() As System.Windows.Visibility
        Get
            If IsModel() Then
                Return System.Windows.Visibility.Visible
            Else
                Return System.Windows.Visibility.Hidden
            End If
        End Get
    End Property

    ''' <summary>
    ''' Root nodes show the document title and component nodes the component name. The result is ''
    ''' when the node holds neither.
    ''' </summary>
    Public ReadOnly Property ComponentName() As String
        Get
            If SWModelDoc IsNot Nothing Then
                Return SWModelDoc.GetTitle()
            ElseIf SWComponent IsNot Nothing Then
                Return SWComponent.Name2
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Compares names without regard to case; a Nothing argument gives False.
    ''' </summary>
    Public Function IsSame(ByRef oDocument As CComponent) As Boolean
        On Error Resume Next
        Dim bVal As Boolean = False
        If oDocument IsNot Nothing AndAlso UCase(ComponentName) = UCase(oDocument.ComponentName) Then
            bVal = True
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bVal
    End Function

    ''' <summary>
    ''' Setting the flag raises a change for all properties, as do the other setters below.
    ''' </summary>
    Public Property IsDirty() As Boolean
        Get
            Return bDirty
        End Get
        Set(ByVal value As Boolean)
            bDirty = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property IsModelPopulated() As Boolean
        Get
            Return bPopulated
        End Get
        Set(ByVal value As Boolean)
            bPopulated = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property Configurations() As System.Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return oConfigurations
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of String))
            oConfigurations = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property DependentFiles() As System.Collections.ObjectModel.ObservableCollection(Of CComponent)
        Get
            Return oDependentFilesCollection
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of CComponent))
            oDependentFilesCollection = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' Replacing the collection raises a change notification. Adding or removing items inside the
    ''' collection is reported by ObservableCollection itself.
    ''' </summary>
    Public Property Dimensions() As System.Collections.ObjectModel.ObservableCollection(Of CDimension)
        Get
            Return oDimensions
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of CDimension))
            oDimensions = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property ColorBasedOnStatus() As System.Windows.Media.Brush
        Get
            Return oForeColorBasedOnStatus
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            oForeColorBasedOnStatus = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property BorderColorBasedOnStatus() As System.Windows.Media.Brush
        Get
            Return oBorderColorBasedOnStatus
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            oBorderColorBasedOnStatus = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' A component node holds no document, so its type is taken from the file extension of its
    ''' path.
    ''' </summary>
    Public ReadOnly Property DocumentType() As swDocumentTypes_e
        Get
            If SWModelDoc IsNot Nothing Then
                Return SWModelDoc.GetType()
            ElseIf SWComponent IsNot Nothing Then
                Return GetDocumentType(SWComponent.GetPathName())
            End If
            Return swDocumentTypes_e.swDocNONE
        End Get
    End Property

    ''' <summary>
    ''' Takes the text after the last dot and compares it without regard to case. Example:
    ''' 'Plate.v2.sldprt' splits into three parts, and the last one, 'sldprt', gives a part. Names
    ''' without a dot, or with any other extension, give swDocNONE.
    ''' </summary>
    Private Function GetDocumentType(ByVal sFileName As String) As swDocumentTypes_e
        On Error Resume Next
        If Not String.IsNullOrEmpty(sFileName) Then
            If sFileName.Contains(".") Then
                Dim astrSplit As Object = sFileName.Split(".")
                If astrSplit IsNot Nothing Then
                    Dim strExt As String = astrSplit(UBound(astrSplit))
                    Select Case UCase(strExt)
                        Case "SLDPRT"
                            Return swDocumentTypes_e.swDocPART
                        Case "SLDDRW"
                            Return swDocumentTypes_e.swDocDRAWING
                        Case "SLDASM"
                            Return swDocumentTypes_e.swDocASSEMBLY
                        Case Else
                            Exit Select
                    End Select
                End If
                astrSplit = Nothing
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return swDocumentTypes_e.swDocNONE
    End Function

    Public ReadOnly Property IsDrawing() As Boolean
        Get
            If DocumentType = swDocumentTypes_e.swDocDRAWING Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True for every node that is not a drawing, including a node of unknown type.
    ''' </summary>
    Public ReadOnly Property IsModel() As Boolean
        Get
            Return Not IsDrawing()
        End Get
    End Property

    ''' <summary>
    ''' A toolbox part gets its own icon whatever its state. For parts and assemblies, hidden is
    ''' tested before suppressed, so a component that is both shows the hidden icon. Any other type
    ''' returns ''.
    ''' </summary>
    Public Overridable ReadOnly Property IconPath() As String
        Get
            If IsToolBoxPart() Then
                Return "Images/toolbox.gif"
            Else
                Select Case DocumentType()
                    Case swDocumentTypes_e.swDocASSEMBLY
                        If IsComponentHidden Then
                            Return "Images/hiddenAssembly.gif"
                        ElseIf IsComponentSuppressed Then
                            Return "Images/suppressedAssembly.gif"
                        End If
                        Return "Images/assem.gif"
                    Case swDocumentTypes_e.swDocDRAWING
                        Return "Images/drawing.gif"
                    Case swDocumentTypes_e.swDocPART
                        If IsComponentHidden Then
                            Return "Images/hiddenPart.gif"
                        ElseIf IsComponentSuppressed Then
                            Return "Images/suppressedPart.gif"
                        End If
                        Return "Images/part.gif"
                    Case Else
                End Select
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The getter sets the flag when the component reports the suppressed state. The setter applies
    ''' the state to the component, using fully resolved for False. Nodes without a component ignore
    ''' the setter and raise no event.
    ''' </summary>
    Public Property IsComponentSuppressed() As Boolean
        Get
            If SWComponent IsNot Nothing Then
                Dim oSup As Object = SWComponent.GetSuppression2()
                If oSup IsNot Nothing Then
                    If oSup = swComponentSuppressionState_e.swComponentSuppressed Then
                        bSuppressed = True
                    End If
                End If
                oSup = Nothing
            End If
            Return bSuppressed
        End Get
        Set(ByVal value As Boolean)
            If SWComponent IsNot Nothing Then
                bSuppressed = value
                If bSuppressed Then
                    SWComponent.SetSuppression2(swComponentSuppressionState_e.swComponentSuppressed)
                Else
                    SWComponent.SetSuppression2(swComponentSuppressionState_e.swComponentFullyResolved)
                End If
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visibility follows the same pattern: the getter reads Visible, and the setter writes the
    ''' visible or hidden state to the component.
    ''' </summary>
    Public Property IsComponentHidden() As Boolean
        Get
            If SWComponent IsNot Nothing Then
                If SWComponent.Visible = False Then
                    bHidden = True
                End If
            End If
            Return bHidden
        End Get
        Set(ByVal value As Boolean)
            If SWComponent IsNot Nothing Then
                bHidden = value
                If bHidden = False Then
                    SWComponent.Visible = swComponentVisibilityState_e.swComponentVisible
                Else
                    SWComponent.Visible = swComponentVisibilityState_e.swComponentHidden
                End If
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only parts are checked. The root asks its own document. A component asks its referenced
    ''' model, and the check is skipped when GetModelDoc2 gives Nothing.
    ''' </summary>
    Public ReadOnly Property IsToolBoxPart() As Boolean
        Get
            If DocumentType() = swDocumentTypes_e.swDocPART Then
                If SWModelDoc IsNot Nothing Then
                    If SWModelDoc.Extension.ToolboxPartType <> swToolBoxPartType_e.swNotAToolboxPart Then
                        bToolBoxPart = True
                    End If
                ElseIf SWComponent IsNot Nothing AndAlso SWComponent.GetModelDoc2() IsNot Nothing Then
                    If SWComponent.GetModelDoc2().Extension.ToolboxPartType <> swToolBoxPartType_e.swNotAToolboxPart Then
                        bToolBoxPart = True
                    End If
                End If
            End If
            Return bToolBoxPart
        End Get
    End Property

    ''' <summary>
    ''' Three margins are derived from the depth at 19 units per level. At level 2 they are a left
    ''' margin of -38, a left margin of 38 and a right margin of -38.
    ''' </summary>
    Public ReadOnly Property MarginOfControl() As System.Windows.Thickness
        Get
            Return New System.Windows.Thickness((-19 * iLevel), 0, 0, 0)
        End Get
    End Property

    Public ReadOnly Property MarginOfControlForward() As System.Windows.Thickness
        Get
            Return New System.Windows.Thickness((19 * iLevel), 0, 0, 0)
        End Get
    End Property

    Public ReadOnly Property MarginOfTextbox() As System.Windows.Thickness
        Get
            Return New System.Windows.Thickness(0, 0, (-19 * iLevel), 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the collection is Nothing.
    ''' </summary>
    Public ReadOnly Property NumberOfDependents() As Integer
        Get
            If oDependentFilesCollection IsNot Nothing Then
                Return oDependentFilesCollection.Count
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Default property, so node(i) returns the i-th child. An index outside 0 to Count-1 gives
    ''' Nothing instead of raising an error. Example: with three children, node(3) is Nothing.
    ''' </summary>
    Default Public ReadOnly Property DependentAtIndex(ByVal index As Integer) As CComponent
        Get
            If oDependentFilesCollection IsNot Nothing Then
                If index >= 0 And index < oDependentFilesCollection.Count Then
                    Return oDependentFilesCollection(index)
                End If
            End If
            Return Nothing
        End Get
    End Property

    Private Function DoesThisDocumentExistInThisList(ByRef strDocumentName As String, ByRef oList As List(Of String)) As Boolean
        On Error Resume Next
        Dim bVal As Boolean = False
        If Not String.IsNullOrEmpty(strDocumentName) And oList IsNot Nothing Then
            Dim iNum As Integer = 0
            While iNum < oList.Count And Not bVal
                If oList(iNum) = strDocumentName Then
                    bVal = True
                End If
                iNum = iNum + 1
            End While
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bVal
    End Function

    ''' <summary>
    ''' Saves the held document without prompts, together with changed referenced documents.
    ''' Component nodes hold no document and return False. The status and warning outputs are not
    ''' examined.
    ''' </summary>
    Public Function Save() As Boolean
        On Error Resume Next
        Dim longstatus As Long
        Dim longwarnings As Long
        Dim bSuccess As Boolean = False
        If SWModelDoc IsNot Nothing Then
            bSuccess = SWModelDoc.Save3(swSaveAsOptions_e.swSaveAsOptions_Silent Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced, longstatus, longwarnings)
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return bSuccess
    End Function

    ''' <summary>
    ''' Runs when the held assembly is destroyed. It empties the shared documents collection and
    ''' clears the top-level document references, which the checks in SelectDeselectComponent and
    ''' AttributeName then treat as no document being open. Only nodes built with a model are
    ''' subscribed.
    ''' </summary>
    Private Function SWAssyDoc_DestroyNotify2(ByVal DestroyType As Integer) As Integer Handles SWAssyDoc.DestroyNotify2
        On Error Resume Next
        CDocumentsCollection.GetInstance.DocumentsCollection.Clear()
        MObjects.CADModelObject = Nothing
        MObjects.CADModelExtension = Nothing
        If Err.Number Then
            Err.Clear()
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Does the same clean-up when the held part document is destroyed.
    ''' </summary>
    Private Function SWPartDoc_DestroyNotify2(ByVal DestroyType As Integer) As Integer Handles SWPartDoc.DestroyNotify2
        On Error Resume Next
        CDocumentsCollection.GetInstance.DocumentsCollection.Clear()
        MObjects.CADModelObject = Nothing
        MObjects.CADModelExtension = Nothing
        If Err.Number Then
            Err.Clear()
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Mass entries are refreshed only after a rebuild caused by a dimension change. The flag is
    ''' reset before the work, so a rebuild started inside it does not run it again. The refresh
    ''' runs in one transaction named "RALBEDOR".
    ''' </summary>
    Private Function SWAssyDoc_RegenPostNotify2(ByVal stopFeature As Object) As Integer Handles SWAssyDoc.RegenPostNotify2
        On Error Resume Next

        If MObjects.IsDimensionUpdated Then
            MObjects.IsDimensionUpdated = False

            CProgress.GetInstance.InitialiseProgress("Populating mass properties..", 0, True)
            MObjects.StartTransaction()
            ' Only this root node's mass entries are refreshed here; child nodes keep the values
            ' from their last Populate.
            PopulateMassProperties()
            MObjects.FinishTransaction("RALBEDOR")
            CProgress.GetInstance.FinishProgress()
        End If

        If Err.Number Then
            Err.Clear()
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Gives a part root the same refresh, with the same flag guard and transaction.
    ''' </summary>
    Private Function SWPartDoc_RegenPostNotify2(ByVal stopFeature As Object) As Integer Handles SWPartDoc.RegenPostNotify2
        On Error Resume Next

        If MObjects.IsDimensionUpdated Then
            MObjects.IsDimensionUpdated = False

            CProgress.GetInstance.InitialiseProgress("Populating mass properties..", 0, True)
            MObjects.StartTransaction()
            PopulateMassProperties()
            MObjects.FinishTransaction("RALBEDOR")
            CProgress.GetInstance.FinishProgress()
        End If

        If Err.Number Then
            Err.Clear()
        End If
        Return 0
    End Function
End Class
End Namespace
