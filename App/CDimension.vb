Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst

Namespace SWRALBEDOR
''' <summary>
''' Generic class to create SolidWorks dimensions
''' </summary>
Friend Class CDimension
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Every setter raises this with an empty property name, which tells bound views that all
    ''' properties may have changed, so derived values such as SelectionName and DimensionValue
    ''' refresh too.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Live SolidWorks dimension; when Nothing, the object stands for a plain value such as a mass
    ''' property, and its name, value and unit come from the constructor arguments instead.
    ''' </summary>
    Private SWDimension As Dimension = Nothing
    Private bSelected As Boolean = False
    Private strConfigurationName As String = ""
    Private strComponentNameSuffix As String = ""
    Private strName As String = ""
    Private dValue As Double = 0
    Private strUnit As String = ""
    Private strUnitInRalbedor As String = ""
    ''' <summary>
    ''' Set for non-driving dimensions and for mass properties; while True, the DimensionValue
    ''' setter does nothing.
    ''' </summary>
    Private bReadOnly As Boolean = False
    Private bMassProperty As Boolean = False
    Private strToolTipText As String = ""

    ''' <summary>
    ''' Backing store for ReferenceValiParameter, the Vali ID; both Populate methods use it as the
    ''' dictionary key and add nothing while it is empty.
    ''' </summary>
    Private strValiParameter As String = ""

    ''' <summary>
    ''' Backing store for SelectedValiName, kept in step with strValiParameter by the two linked
    ''' setters.
    ''' </summary>
    Private strSelectedValiName As String = ""
    ''' <summary>
    ''' Push for mass properties and Pull otherwise, chosen in the constructor.
    ''' </summary>
    Private eValiType As mCommon.EnumValiTypes = mCommon.EnumValiTypes.None

    ''' <summary>
    ''' Flag used to detect if the property ReferenceValiParameter is being updated.
    ''' </summary>
    Private IsParamUpdated As Boolean = False

    ''' <summary>
    ''' Vali list filtered by the last name or ID lookup; while it is empty,
    ''' ReferenceValisCollection exposes the whole MObjects.oValisCollection instead.
    ''' </summary>
    Private oValis As List(Of CVali) = Nothing

    ''' <summary>
    ''' sName and dVal are used only when oDimension is Nothing; with a live dimension, the name and
    ''' value are read from it.
    ''' </summary>
    Public Sub New(ByRef oDimension As Dimension, sConfigurationName As String, sComponentNameSuffix As String, sName As String,
                   dVal As Double, sUnit As String, sUnitInRalbedor As String, bMass As Boolean, Optional sToolTip As String = "")

        ' Any failing SolidWorks call is skipped and the fields keep what they hold so far; Err is
        ' cleared at the end so the caller never sees the error.
        On Error Resume Next
        SWDimension = oDimension
        strComponentNameSuffix = sComponentNameSuffix
        strConfigurationName = sConfigurationName
        strToolTipText = sToolTip

        strUnitInRalbedor = sUnitInRalbedor

        If SWDimension IsNot Nothing Then
            strName = SWDimension.Name
            ' Reads the value in system units for the named configuration and takes the first
            ' element of the returned array.
            dValue = SWDimension.GetSystemValue3(swInConfigurationOpts_e.swSpecifyConfiguration, strConfigurationName)(0)
            strUnit = sUnit

            ' Any state other than driving cannot be set through the API, so the object becomes
            ' read-only.
            If SWDimension.DrivenState <> swDimensionDrivenState_e.swDimensionDriving Then
                bReadOnly = True
            End If
        Else
            strName = sName
            dValue = dVal
            strUnit = sUnit
        End If

        bMassProperty = bMass
        ' Mass properties are always read-only, even when oDimension is given.
        If bMassProperty = True Then
            'Mass - only allow Push Vali
            bReadOnly = True
            eValiType = mCommon.EnumValiTypes.Push
        Else
            'Not mass
            eValiType = mCommon.EnumValiTypes.Pull
        End If

        oValis = New List(Of CVali)

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    Public Property IsSelected() As Boolean
        Get
            Return bSelected
        End Get
        Set(value As Boolean)
            bSelected = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property Name() As String
        Get
            ' With a live dimension, the name is read back from SolidWorks on each get, so a
            ' rename made in the model shows here; strName serves only the Nothing case.
            If SWDimension IsNot Nothing Then
                Return SWDimension.Name
            Else
                Return strName
            End If
        End Get
        Set(ByVal value As String)
            ' Renames the model dimension as well as the cached name.
            If SWDimension IsNot Nothing Then
                SWDimension.Name = value
            End If
            strName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property SelectedValiName() As String
        Get
            Return strSelectedValiName
        End Get
        Set(sValue As String)
            strSelectedValiName = sValue

            ' The two setters call each other; the flag makes the inner call only store its value
            ' and skip its own lookup, which ends the exchange after one round trip.
            If Not IsParamUpdated Then
                IsParamUpdated = True
                If Not String.IsNullOrEmpty(SelectedValiName) Then
                    ' Keeps each Vali for which StartsNameWith is True for the given text, e.g.
                    ' "Wid" keeps every Vali whose name it matches; the first match supplies the
                    ' ID.
                    ReferenceValisCollection = (From x In MObjects.oValisCollection Where x.StartsNameWith(SelectedValiName)).ToList

                    If ReferenceValisCollection IsNot Nothing Then
                        ' oValis now holds the filtered list, so a count of 0 means no match and
                        ' the ID is cleared; otherwise the first match's ID is stored without
                        ' re-running the name lookup.
                        If oValis.Count > 0 Then
                            ReferenceValiParameter = ReferenceValisCollection(0).ID
                        Else
                            ReferenceValiParameter = ""
                        End If
                    Else
                        ReferenceValiParameter = ""
                    End If
                Else
                    ReferenceValiParameter = ""
                End If
                ' Reset so the next outside assignment performs its lookup again.
                IsParamUpdated = False
            End If

            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property ReferenceValiParameter() As String
        Get
            Return strValiParameter
        End Get
        Set(sValue As String)
            strValiParameter = sValue

            ' Mirror of SelectedValiName: it looks up Valis by parameter ID and copies the first
            ' match's name, and the guard stops the echo back.
            If Not IsParamUpdated Then
                IsParamUpdated = True
                If Not String.IsNullOrEmpty(ReferenceValiParameter) Then
                    ' Filters MObjects.oValisCollection to the Valis for which HasParameter is
                    ' True; with no match, oValis is empty and the name is cleared below.
                    ReferenceValisCollection = (From x In MObjects.oValisCollection Where x.HasParameter(ReferenceValiParameter)).ToList
                    If ReferenceValisCollection IsNot Nothing Then
                        If oValis.Count > 0 Then
                            SelectedValiName = ReferenceValisCollection(0).Name
                        Else
                            SelectedValiName = ""
                        End If
                    Else
                        SelectedValiName = ""
                    End If
                Else
                    SelectedValiName = ""
                End If
                IsParamUpdated = False
            End If

            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property ReferenceValisCollection() As List(Of CVali)
        Get
            ' An empty filtered list falls back to the full shared collection, so a new object or
            ' a lookup with no match still offers every Vali.
            If oValis.Count = 0 Then
                Return MObjects.oValisCollection
            Else
                Return oValis
            End If

        End Get
        Set(sValue As List(Of CVali))
            oValis = sValue
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            Return strToolTipText
        End Get
        Set(sValue As String)
            strToolTipText = sValue
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property DimensionValue() As Double
        Get
            ' Refreshes the cached value from the model on every read, in the user units of
            ' MObjects.CADModelObject; dValue alone matters only when there is no live dimension.
            If SWDimension IsNot Nothing Then
                dValue = SWDimension.GetUserValueIn(MObjects.CADModelObject)
            End If

            Return dValue
        End Get
        Set(value As Double)
            ' Writes are ignored silently when read-only or when no live dimension exists, and
            ' dValue is not updated then either.
            If bReadOnly = False Then
                If SWDimension IsNot Nothing Then
                    ' The flag is raised first; the edit, the rebuild and the commit then run in
                    ' this order inside one transaction named RALBEDOR_Update.
                    MObjects.IsDimensionUpdated = True
                    MObjects.StartTransaction()
                    ' Applies only to the active configuration, unlike the constructor, which read
                    ' a named one.
                    SWDimension.SetUserValueIn2(MObjects.CADModelObject, value, swSetValueInConfiguration_e.swSetValue_InThisConfiguration)
                    dValue = value
                    ' The rebuild makes the model follow the new value before the transaction
                    ' closes.
                    MObjects.CADModelObject.EditRebuild3()
                    MObjects.FinishTransaction("RALBEDOR_Update")
                    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Unit() As String
        Get
            Return strUnit
        End Get
    End Property

    Public ReadOnly Property UnitInRalbedor() As String
        Get
            Return strUnitInRalbedor
        End Get
    End Property

    Public Property IsReadonly() As Boolean
        Get
            Return bReadOnly
        End Get
        Set(ByVal value As Boolean)
            bReadOnly = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public ReadOnly Property FullName() As String
        Get
            Dim res As String = ""
            ' Empty string when there is no live dimension.
            If SWDimension IsNot Nothing Then
                res = SWDimension.FullName
            End If
            Return res
        End Get
    End Property

    Public ReadOnly Property SelectionName() As String
        Get
            Dim sSelectionName As String = ""
            If SWDimension IsNot Nothing Then
                ' A non-empty suffix is appended after "@", e.g. selection name X with suffix S
                ' gives "X@S"; with an empty suffix, the bare selection name is used.
                If Not String.IsNullOrEmpty(strComponentNameSuffix) Then
                    sSelectionName = SWDimension.GetNameForSelection() + "@" + strComponentNameSuffix
                Else
                    sSelectionName = SWDimension.GetNameForSelection()
                End If
            Else
                ' Without a live dimension, the display name is returned.
                sSelectionName = Name
            End If
            Return sSelectionName
        End Get
    End Property

    Public Property IsMassProperty() As Boolean
        Get
            Return bMassProperty
        End Get
        Set(value As Boolean)
            bMassProperty = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' Selects or deselects by SelectionName and type "DIMENSION" and returns the API's result;
    ''' IsAppend and iMark reach only the select path. It returns False when the dimension, model or
    ''' extension is missing or a call fails.
    ''' </summary>
    Public Function SelectDeselectDimension(Optional IsDeselect As Boolean = False, Optional IsAppend As Boolean = False, Optional iMark As Integer = 0) As Boolean
        ' This local hides the IsSelected property inside this function, so the property's flag is
        ' neither read nor changed here.
        Dim IsSelected As Boolean = False
        On Error Resume Next
        If (SWDimension IsNot Nothing) And (MObjects.CADModelObject IsNot Nothing) And (MObjects.CADModelExtension IsNot Nothing) Then
            ' Redraws the active view and turns graphics updates back on before any selection
            ' change.
            Dim swModelView As ModelView = MObjects.CADModelObject.ActiveView
            If swModelView IsNot Nothing Then
                swModelView.GraphicsRedraw(Nothing)
                swModelView.EnableGraphicsUpdate = True
            End If
            swModelView = Nothing

            MObjects.CADModelObject.GraphicsRedraw2()

            Dim sName As String = SelectionName
            If IsDeselect Then
                ' Coordinates 0,0,0 are passed because the object is found by name, not by
                ' position.
                IsSelected = MObjects.CADModelObject.DeSelectByID(sName, "DIMENSION", 0, 0, 0)
            Else
                IsSelected = MObjects.CADModelExtension.SelectByID2(sName, "DIMENSION", 0, 0, 0, IsAppend, iMark, Nothing, 0)
            End If
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return IsSelected
    End Function

    ''' <summary>
    ''' Populate all Valis, which refer to its parent component
    ''' </summary>
    ''' <param name="oValisInfo">OUT dictionary to return all Valis and their Parameters related to the parent component</param>
    Public Sub PopulateAllAssignedValis(ByRef oValisInfo As Dictionary(Of String, Dictionary(Of String, Object)), Optional isSelectedOnly As Boolean = False)
        On Error Resume Next

        If oValisInfo IsNot Nothing Then
            ' Adds nothing unless a Vali ID is assigned; when isSelectedOnly is True, only objects
            ' whose IsSelected is True are added.
            If Not String.IsNullOrEmpty(strValiParameter) Then
                If (isSelectedOnly And IsSelected) Or Not isSelectedOnly Then
                    Dim sCurrRef As String = ""
                    ' Mass properties and value-only objects are referenced by their stored name,
                    ' and live dimensions by their selection name.
                    If (Not (IsMassProperty)) And (SWDimension IsNot Nothing) Then
                        sCurrRef = SelectionName
                    Else
                        sCurrRef = strName
                    End If


                    Dim oParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                    oParams("reference") = sCurrRef

                    ' UnitInRalbedor takes precedence over Unit, and the unit is lower-cased and
                    ' quoted after the value, e.g. value 25 with unit "MM" gives "25 'mm'"; with
                    ' no unit at all, only "25" is written.
                    If String.IsNullOrEmpty(UnitInRalbedor) Then
                        If Not String.IsNullOrEmpty(Unit) Then
                            oParams("formula") = DimensionValue & " '" & LCase(Unit) & "'"
                        Else
                            oParams("formula") = CStr(DimensionValue)
                        End If
                    Else
                        oParams("formula") = DimensionValue & " '" & LCase(UnitInRalbedor) & "'"
                    End If


                    ' Dictionary.Add throws on a key already present; under On Error Resume Next,
                    ' that error is swallowed and the earlier entry stays.
                    oValisInfo.Add(strValiParameter, oParams)
                End If
            End If
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Collects the stored assignment itself (dimension reference, Vali ID and name, unit and mass
    ''' flag), keyed by the Vali ID, with no selection filter and no formula.
    ''' </summary>
    Public Sub PopulateAllAssignedValisForAttributes(ByRef oValisInfo As Dictionary(Of String, Dictionary(Of String, Object)))
        On Error Resume Next

        If oValisInfo IsNot Nothing Then
            If Not String.IsNullOrEmpty(strValiParameter) Then
                Dim oParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

                If (Not (IsMassProperty)) And (SWDimension IsNot Nothing) Then
                    oParams("Dimension_Name") = SelectionName
                Else
                    oParams("Dimension_Name") = strName
                End If

                oParams("Vali_ID") = ReferenceValiParameter
                oParams("Vali_Name") = SelectedValiName

                oParams("Unit") = Unit

                ' The mass flag is written as 1 or 0 rather than as a Boolean.
                If IsMassProperty Then
                    oParams("IsMassProperty") = 1
                Else
                    oParams("IsMassProperty") = 0
                End If

                ' As in PopulateAllAssignedValis, a duplicate Vali ID keeps the first entry and
                ' the error is cleared.
                oValisInfo.Add(strValiParameter, oParams)
            End If
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

  
End Class
End Namespace
