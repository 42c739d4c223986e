Namespace SWRALBEDOR
''' <summary>
''' Generic class for project
''' </summary>
Public Class CProject
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Setters raise this with an empty name, which asks bindings to refresh every property,
    ''' including DisplayName, which has no setter of its own.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private strName As String = ""
    Private iID As Integer = -1
    Private bSelected As Boolean = False

    ''' <summary>
    ''' Both values are stored as given, without checks.
    ''' </summary>
    Sub New(intID As Integer, sName As String)
        strName = sName
        iID = intID
    End Sub

    Public Property IsSelected() As Boolean
        Get
            Return bSelected
        End Get
        Set(sValue As Boolean)
            bSelected = sValue
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(sValue As String)
            strName = sValue
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return iID
        End Get
        Set(iVal As Integer)
            iID = iVal
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            ' Combines ID and Name, e.g. ID 12 and name "Bridge" gives "12 (Bridge)".
            Return ID & " (" & Name & ")"
        End Get
    End Property

End Class
End Namespace
