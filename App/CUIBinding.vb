' Holds the state a WPF view binds to: the login and model-loaded flags, the login button caption,
' page visibilities, load counts, and the widths of DataGrid columns alongside matching GridLength
' values. One shared object is reached through GetInstance, since the constructor is private. Each
' setter stores its field and raises PropertyChanged, and some setters first assign other
' properties, so one assignment can raise several notifications. IsAnyModelLoaded and IsLoggedIn
' both recompute IsAnyThingEnabled. Each DataGrid width setter converts its value into the
' matching GL property, so those GridLength values track the DataGrid widths.
Namespace SWRALBEDOR
Public Class CUIBinding
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The single object, created on the first GetInstance call and returned unchanged on every
    ''' later call, so all callers read and write the same state.
    ''' </summary>
    Private Shared myInstance As CUIBinding
    Public Shared Function GetInstance() As CUIBinding
        If myInstance Is Nothing Then
            myInstance = New CUIBinding
        End If
        Return myInstance
    End Function


    ''' <summary>
    ''' Private so that GetInstance is the only way to get an object; the assignment repeats the
    ''' field initializer, which VB has already run before this body.
    ''' </summary>
    Private Sub New()
        bIsAnyModelLoaded = False
    End Sub

    ''' <summary>
    ''' Starts False, like bIsLoggedIn, so IsAnyThingEnabled is False until both flags have been set
    ''' True.
    ''' </summary>
    Private bIsAnyModelLoaded As Boolean = False
    Public Property IsAnyModelLoaded As Boolean
        Get
            Return bIsAnyModelLoaded
        End Get
        Set(value As Boolean)
            bIsAnyModelLoaded = value
            ' Reading IsLoggedIn here takes the current login state, so whichever of the two flags
            ' is set last decides the result: loaded True with logged-in False gives False, and a
            ' later IsLoggedIn = True turns it True. And on Booleans evaluates both sides.
            IsAnyThingEnabled = IsAnyModelLoaded And IsLoggedIn
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private bIsLoggedIn As Boolean = False
    Public Property IsLoggedIn As Boolean
        Get
            Return bIsLoggedIn
        End Get
        Set(value As Boolean)
            bIsLoggedIn = value
            ' Runs after the field is stored, so the caption and IsAnyThingEnabled see the new
            ' state; one IsLoggedIn assignment raises three PropertyChanged events: caption,
            ' enabled flag, then its own.
            If bIsLoggedIn Then
                LoginButtonCaption = "Logout"
            Else
                LoginButtonCaption = "Login"
            End If
            IsAnyThingEnabled = IsAnyModelLoaded And IsLoggedIn
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' The default matches bIsLoggedIn starting False, so the caption is right before IsLoggedIn is
    ''' first set.
    ''' </summary>
    Private strLoginButtonCaption As String = "Login"
    Public Property LoginButtonCaption As String
        Get
            Return strLoginButtonCaption
        End Get
        Set(value As String)
            strLoginButtonCaption = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property


    ''' <summary>
    ''' Derived flag kept in step by the IsAnyModelLoaded and IsLoggedIn setters; assigning it
    ''' directly leaves it out of step until one of those setters runs again.
    ''' </summary>
    Private bIsAnythingEnabled As Boolean = False
    Public Property IsAnyThingEnabled As Boolean
        Get
            Return bIsAnythingEnabled
        End Get
        Set(value As Boolean)
            bIsAnythingEnabled = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property


    ''' <summary>
    ''' Of the four page visibilities only the login page starts Visible; this class never switches
    ''' them together, so a caller changing pages sets each one it needs.
    ''' </summary>
    Private oVisibilityOfHomePage As Windows.Visibility = Windows.Visibility.Collapsed
    Public Property VisibilityOfHomePage As Windows.Visibility
        Get
            Return oVisibilityOfHomePage
        End Get
        Set(value As Windows.Visibility)
            oVisibilityOfHomePage = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property


    Private oVisibilityOfGrid As Windows.Visibility = Windows.Visibility.Collapsed
    Public Property VisibilityOfGrid As Windows.Visibility
        Get
            Return oVisibilityOfGrid
        End Get
        Set(value As Windows.Visibility)
            oVisibilityOfGrid = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oVisibilityOfLogin As Windows.Visibility = Windows.Visibility.Visible
    Public Property VisibilityOfLoginPage As Windows.Visibility
        Get
            Return oVisibilityOfLogin
        End Get
        Set(value As Windows.Visibility)
            oVisibilityOfLogin = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oVisibilityOfLoadProjects As Windows.Visibility = Windows.Visibility.Collapsed
    Public Property VisibilityOfLoadProjectsPage As Windows.Visibility
        Get
            Return oVisibilityOfLoadProjects
        End Get
        Set(value As Windows.Visibility)
            oVisibilityOfLoadProjects = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range check; each assignment raises one notification.
    ''' </summary>
    Private iNumberOfLoadedProjects As Integer = 0
    Public Property NumberOfLoadedProjects As Integer
        Get
            Return iNumberOfLoadedProjects
        End Get
        Set(value As Integer)
            iNumberOfLoadedProjects = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private iNumberOfLoadedValis As Integer = 0
    Public Property NumberOfLoadedValis As Integer
        Get
            Return iNumberOfLoadedValis
        End Get
        Set(value As Integer)
            iNumberOfLoadedValis = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property


    ''' <summary>
    ''' Sets the configuration column to the name, value, unit and Vali-name DataGrid widths summed,
    ''' less the component-name width, in pixels. The name width comes from ColumnWidthName itself,
    ''' not the reduced GLColumnWidthName. Example: 150, 100, 50 and 120 give 420; with
    ''' GLColumnWidthComponentName at 129 the result is 291 px.
    ''' </summary>
    Private Sub CalculateWidthOfConfigurationColumn()
        ' Each input passes through ConvertDataGridLengthToGridLength, so a Star or Auto column
        ' adds 1 to the sum rather than a pixel width.
        Dim oReference As System.Windows.GridLength = ConvertDataGridLengthToGridLength(Me.ColumnWidthName)
        Dim oValueWidth As System.Windows.GridLength = ConvertDataGridLengthToGridLength(Me.ColumnWidthValue)
        Dim oUnitWidth As System.Windows.GridLength = ConvertDataGridLengthToGridLength(Me.ColumnWidthUnit)
        Dim oValisWidth As System.Windows.GridLength = ConvertDataGridLengthToGridLength(Me.ColumnWidthValisName)
        Me.GLColumnWidthConfigurationName = New Windows.GridLength(oReference.Value + oValueWidth.Value + oUnitWidth.Value + oValisWidth.Value - Me.GLColumnWidthComponentName.Value, Windows.GridUnitType.Pixel)
    End Sub

    ''' <summary>
    ''' The five DataGrid widths start as SizeToHeader with value 1; that unit is neither Star nor
    ''' Auto, so converting it takes the DisplayValue branch.
    ''' </summary>
    Private oColumnWidthName As New System.Windows.Controls.DataGridLength(1, Windows.Controls.DataGridLengthUnitType.SizeToHeader)
    Public Property ColumnWidthName As System.Windows.Controls.DataGridLength
        Get
            Return oColumnWidthName
        End Get
        Set(value As System.Windows.Controls.DataGridLength)
            oColumnWidthName = value
            ' The first assignment holds the converted width; for a pixel width it is an interim
            ' value for the lines below and raises one extra PropertyChanged.
            Me.GLColumnWidthComponentName = ConvertDataGridLengthToGridLength(Me.ColumnWidthName)
            ' For a pixel width, GLColumnWidthName is the DataGrid name column width less 21 pixels,
            ' at least 0, and the next line copies it to GLColumnWidthComponentName. A 150 px column
            ' gives 129 px for both. A Star or Auto width leaves GLColumnWidthName as it was.
            If Me.GLColumnWidthComponentName.IsAbsolute Then
                Me.GLColumnWidthName = New Windows.GridLength(Math.Max(Me.GLColumnWidthComponentName.Value - 21, 0), Windows.GridUnitType.Pixel)
                Me.GLColumnWidthComponentName = New Windows.GridLength(Me.GLColumnWidthName.Value, Windows.GridUnitType.Pixel)
            End If
            ' A pixel width raises four notifications here in all (three GL assignments and this
            ' one); a Star or Auto width raises two.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oColumnWidthValue As New System.Windows.Controls.DataGridLength(1, Windows.Controls.DataGridLengthUnitType.SizeToHeader)
    Public Property ColumnWidthValue As System.Windows.Controls.DataGridLength
        Get
            Return oColumnWidthValue
        End Get
        Set(value As System.Windows.Controls.DataGridLength)
            oColumnWidthValue = value
            ' Unlike ColumnWidthName, this width is copied across unreduced: a 90 px column gives
            ' a 90 px GLColumnWidthValue. One assignment raises two notifications.
            Me.GLColumnWidthValue = ConvertDataGridLengthToGridLength(Me.ColumnWidthValue)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oColumnWidthUnit As New System.Windows.Controls.DataGridLength(1, Windows.Controls.DataGridLengthUnitType.SizeToHeader)
    Public Property ColumnWidthUnit As System.Windows.Controls.DataGridLength
        Get
            Return oColumnWidthUnit
        End Get
        Set(value As System.Windows.Controls.DataGridLength)
            oColumnWidthUnit = value
            Me.GLColumnWidthUnit = ConvertDataGridLengthToGridLength(Me.ColumnWidthUnit)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oColumnWidthValisID As New System.Windows.Controls.DataGridLength(1, Windows.Controls.DataGridLengthUnitType.SizeToHeader)
    Public Property ColumnWidthValisID As System.Windows.Controls.DataGridLength
        Get
            Return oColumnWidthValisID
        End Get
        Set(value As System.Windows.Controls.DataGridLength)
            oColumnWidthValisID = value
            ' Same pattern as the value and unit columns: store, convert into the GL mirror, then
            ' notify.
            Me.GLColumnWidthValisID = ConvertDataGridLengthToGridLength(Me.ColumnWidthValisID)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oColumnWidthValisName As New System.Windows.Controls.DataGridLength(1, Windows.Controls.DataGridLengthUnitType.SizeToHeader)
    Public Property ColumnWidthValisName As System.Windows.Controls.DataGridLength
        Get
            Return oColumnWidthValisName
        End Get
        Set(value As System.Windows.Controls.DataGridLength)
            oColumnWidthValisName = value
            Me.GLColumnWidthValisName = ConvertDataGridLengthToGridLength(Me.ColumnWidthValisName)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' The GL mirrors start as Auto for the component, configuration, name, value and unit columns
    ''' and as Star for the two Vali columns, until the matching DataGrid width is first set.
    ''' </summary>
    Private oGLColumnWidthComponentName As New System.Windows.GridLength(1, Windows.GridUnitType.Auto)
    Public Property GLColumnWidthComponentName As System.Windows.GridLength
        Get
            Return oGLColumnWidthComponentName
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthComponentName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' Within this class only CalculateWidthOfConfigurationColumn writes this value; no DataGrid
    ''' width setter touches it.
    ''' </summary>
    Private oGLColumnWidthConfigurationName As New System.Windows.GridLength(1, Windows.GridUnitType.Auto)
    Public Property GLColumnWidthConfigurationName As System.Windows.GridLength
        Get
            Return oGLColumnWidthConfigurationName
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthConfigurationName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oGLColumnWidthName As New System.Windows.GridLength(1, Windows.GridUnitType.Auto)
    Public Property GLColumnWidthName As System.Windows.GridLength
        Get
            Return oGLColumnWidthName
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oGLColumnWidthValue As New System.Windows.GridLength(1, Windows.GridUnitType.Auto)
    Public Property GLColumnWidthValue As System.Windows.GridLength
        Get
            Return oGLColumnWidthValue
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthValue = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oGLColumnWidthUnit As New System.Windows.GridLength(1, Windows.GridUnitType.Auto)
    Public Property GLColumnWidthUnit As System.Windows.GridLength
        Get
            Return oGLColumnWidthUnit
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthUnit = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oGLColumnWidthValisID As New System.Windows.GridLength(1, Windows.GridUnitType.Star)
    Public Property GLColumnWidthValisID As System.Windows.GridLength
        Get
            Return oGLColumnWidthValisID
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthValisID = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private oGLColumnWidthValisName As New System.Windows.GridLength(1, Windows.GridUnitType.Star)
    Public Property GLColumnWidthValisName As System.Windows.GridLength
        Get
            Return oGLColumnWidthValisName
        End Get
        Set(value As System.Windows.GridLength)
            oGLColumnWidthValisName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' Any star width becomes a single star, so a 3* column maps to 1*; Auto stays Auto. Every
    ''' other unit type, Pixel and the SizeTo kinds alike, takes the rendered DisplayValue as
    ''' pixels, so a SizeToHeader column drawn 80 wide gives 80 px.
    ''' </summary>
    Private Function ConvertDataGridLengthToGridLength(ByVal obj As System.Windows.Controls.DataGridLength) As System.Windows.GridLength
        On Error Resume Next
        If obj.IsStar Then
            Return New System.Windows.GridLength(1, Windows.GridUnitType.Star)
        ElseIf obj.IsAuto Then
            Return New System.Windows.GridLength(1, Windows.GridUnitType.Auto)
        Else
            Return New System.Windows.GridLength(obj.DisplayValue, Windows.GridUnitType.Pixel)
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Function

    ''' <summary>
    ''' Builds the DataGrid width from obj.Value in every branch; only the last branch names its
    ''' unit, so a 60 px GridLength gives a 60 px DataGridLength.
    ''' </summary>
    Private Function ConvertGridLengthToDataGridLength(ByVal obj As System.Windows.GridLength) As System.Windows.Controls.DataGridLength
        On Error Resume Next
        If obj.IsStar Then
            Return New System.Windows.Controls.DataGridLength(obj.Value)
        ElseIf obj.IsAuto Then
            Return New System.Windows.Controls.DataGridLength(obj.Value)
        Else
            Return New System.Windows.Controls.DataGridLength(obj.Value, Windows.Controls.DataGridLengthUnitType.Pixel)
        End If
        If Err.Number Then
            Err.Clear()
        End If
    End Function

    ''' <summary>
    ''' Only replacing the list raises PropertyChanged; adding to or removing from the same List(Of
    ''' CProject) sends nothing, as List(Of T) has no change notifications.
    ''' </summary>
    Public Property Projects As List(Of CProject)
        Get
            Return oProjects
        End Get
        Set(value As List(Of CProject))
            oProjects = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property
End Class
End Namespace
