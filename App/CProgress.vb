Namespace SWRALBEDOR
''' <summary>
''' State of the panel's status line: the running step's message and the progress bar, to which
''' PageMain binds pbProcessStatus and lblProcessStatus.
''' </summary>
Public Class CProgress
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Shared myInstance As CProgress

    Private strMessage As String = ""
    Private iValue As Integer = 0
    Private bIndeterminate As Boolean = False

    Public Shared Function GetInstance() As CProgress
        If myInstance Is Nothing Then
            myInstance = New CProgress
        End If
        Return myInstance
    End Function

    Private Sub New()
    End Sub

    Public ReadOnly Property Message As String
        Get
            Return strMessage
        End Get
    End Property

    Public ReadOnly Property Value As Integer
        Get
            Return iValue
        End Get
    End Property

    ''' <summary>
    ''' True while a step runs, so the bar keeps moving without a known end.
    ''' </summary>
    Public ReadOnly Property IsIndeterminate As Boolean
        Get
            Return bIndeterminate
        End Get
    End Property

    Public Sub InitialiseProgress(ByVal sMessage As String, ByVal iStartValue As Integer, ByVal bIsIndeterminate As Boolean)
        strMessage = sMessage
        iValue = iStartValue
        bIndeterminate = bIsIndeterminate
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
    End Sub

    Public Sub UpdateProgress(ByVal sMessage As String)
        strMessage = sMessage
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
    End Sub

    ''' <summary>
    ''' Stops the bar; the last message stays on the status line.
    ''' </summary>
    Public Sub FinishProgress()
        iValue = 0
        bIndeterminate = False
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
    End Sub
End Class
End Namespace
