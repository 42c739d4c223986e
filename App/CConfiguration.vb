' Wraps a SolidWorks Configuration so a WPF view can bind to its name, and compares configurations
' by name without regard to case. Renaming goes straight through to the SolidWorks object and then
' raises PropertyChanged. An instance made from Nothing stays empty: its Name reads as "" and its
' IsSame methods return False.
Imports System.ComponentModel
Imports SolidWorks.Interop.sldworks

Namespace SWRALBEDOR
Friend Class CConfiguration
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private SWConfiguration As Configuration = Nothing

    ''' <summary>
    ''' Nothing in this class assigns this after it is set here, so IsDefault is True for every
    ''' instance.
    ''' </summary>
    Private _IsDefault As Boolean = True

    ''' <summary>
    ''' ByRef here does not change the caller's reference, because the code only reads the argument.
    ''' </summary>
    Public Sub New(ByRef oConfiguration As Configuration)
        On Error Resume Next
        If oConfiguration IsNot Nothing Then
            Me.SWConfiguration = oConfiguration
        End If
        If Err.Number Then Err.Clear()
    End Sub

    Public ReadOnly Property IsDefault As Boolean
        Get
            Return Me._IsDefault
        End Get
    End Property

    ''' <summary>
    ''' Compares through the other wrapper's Name property, which gives "" when that wrapper holds
    ''' no configuration.
    ''' </summary>
    Public Function IsSame(ByRef oConfiguration As CConfiguration) As Boolean
        On Error Resume Next
        Dim bReturnValue = False
        If oConfiguration IsNot Nothing And Me.SWConfiguration IsNot Nothing Then
            ' Both names are upper-cased first, so "Default" and "DEFAULT" count as the same
            ' configuration.
            If UCase(Me.SWConfiguration.Name) = UCase(oConfiguration.Name) Then
                bReturnValue = True
            End If
        End If
        If Err.Number Then Err.Clear()
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Same comparison as the overload above, but against a raw SolidWorks Configuration.
    ''' </summary>
    Public Function IsSame(ByRef oConfiguration As Configuration) As Boolean
        On Error Resume Next
        Dim bReturnValue = False
        If oConfiguration IsNot Nothing And Me.SWConfiguration IsNot Nothing Then
            If UCase(Me.SWConfiguration.Name) = UCase(oConfiguration.Name) Then
                bReturnValue = True
            End If
        End If
        If Err.Number Then Err.Clear()
        Return bReturnValue
    End Function

    Public Property Name As String
        Get
            If Me.SWConfiguration IsNot Nothing Then
                Return Me.SWConfiguration.Name
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            If Me.SWConfiguration IsNot Nothing Then
                Me.SWConfiguration.Name = value
                ' An empty property name tells bindings that every property may have changed; it
                ' is raised only when a wrapped configuration exists to rename.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
            End If
        End Set
    End Property

End Class
End Namespace
