Imports System.Collections.ObjectModel
Imports System.ComponentModel
Namespace SWRALBEDOR
Friend Class CDocumentsCollection
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Private oFilesCollection As ObservableCollection(Of CComponent) = Nothing

    ''' <summary>
    ''' Single shared instance, created on the first GetInstance call; the private constructor keeps
    ''' other code from creating a second one.
    ''' </summary>
    Private Shared myInstance As CDocumentsCollection

    Private Sub New()
        On Error Resume Next
        ' Starts with an empty collection rather than Nothing.
        oFilesCollection = New ObservableCollection(Of CComponent)
        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    Public Shared Function GetInstance() As CDocumentsCollection
        On Error Resume Next
        If myInstance Is Nothing Then
            myInstance = New CDocumentsCollection()
        End If
        If Err.Number Then
            Err.Clear()
        End If
        Return myInstance
    End Function

    Public Property DocumentsCollection() As ObservableCollection(Of CComponent)
        Get
            Return oFilesCollection
        End Get
        Set(sValue As ObservableCollection(Of CComponent))
            oFilesCollection = sValue
            ' Only replacing the whole collection raises this; adding or removing items is
            ' reported by ObservableCollection through its own change event.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set

    End Property

End Class
End Namespace
