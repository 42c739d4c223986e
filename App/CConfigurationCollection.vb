' Builds a list of CConfiguration wrappers, one for each name the document's configuration manager
' reports. It then answers lookups against that list. Lookup by wrapper uses IsSame, which ignores
' case, and lookup by name uses plain string equality. RemoveThisConfiguration and
' GetConfigurationWithThisName depend on the index set by the matching existence check. Every
' method runs under On Error Resume Next and reports failure as False or Nothing rather than
' throwing.
Imports System.ComponentModel
Imports SolidWorks.Interop.sldworks

Namespace SWRALBEDOR
Friend Class CConfigurationCollection
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private oList As List(Of CConfiguration)

    Public Sub New(ByRef oDocument As ModelDoc2)
        On Error Resume Next
        Me.oList = New List(Of CConfiguration)
        If oDocument IsNot Nothing Then
            ' Held as Object, so calls on the manager are bound late, at run time.
            Dim oConfigurationManager As Object = oDocument.ConfigurationManager
            If oConfigurationManager IsNot Nothing Then
                Dim vNames = oConfigurationManager.GetConfigurationNames()
                If vNames IsNot Nothing Then
                    Dim i = 0
                    ' The bounds are read from the returned array rather than assumed to start at
                    ' zero.
                    For i = LBound(vNames) To UBound(vNames)
                        ' A name that yields no configuration still adds an entry, but that
                        ' wrapper is empty.
                        Me.oList.Add(New CConfiguration(oConfigurationManager.GetConfigurationByName(vNames(i))))
                    Next
                End If
                vNames = Nothing
            End If
            oConfigurationManager = Nothing
        End If
        ' Because errors skip single statements, a failing call can leave the list with fewer
        ' entries than names.
        If Err.Number Then Err.Clear()
    End Sub

    Public Property ListOfConfigurations As List(Of CConfiguration)
        Get
            Return Me.oList
        End Get
        Set(value As List(Of CConfiguration))
            Me.oList = value
            ' Only replacing the whole list raises this; RemoveThisConfiguration changes the list
            ' without notifying.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
        End Set
    End Property

    ''' <summary>
    ''' Returns the first match and writes index only on a match; for example, searching "b" in [A,
    ''' B, C] sets index to 1.
    ''' </summary>
    Public Function DoesThisConfigurationExist(ByRef oConfiguration As CConfiguration, ByRef index As Integer) As Boolean
        On Error Resume Next
        Dim bReturnValue = False
        If oConfiguration IsNot Nothing And Me.oList IsNot Nothing Then
            If Me.oList.Count > 0 Then
                Dim i = 0
                While i < Me.oList.Count And Not bReturnValue
                    If Me.oList(i).IsSame(oConfiguration) Then
                        bReturnValue = True
                        index = i
                    End If
                    i += 1
                End While
            End If
        End If
        If Err.Number Then Err.Clear()
        Return bReturnValue
    End Function

    Public Function RemoveThisConfiguration(ByRef oConfiguration As CConfiguration) As Boolean
        On Error Resume Next
        Dim bReturnvalue = False
        If Me.oList IsNot Nothing And oConfiguration IsNot Nothing Then
            ' The -1 is never used as an index, since RemoveAt runs only after a match overwrites
            ' it.
            Dim iIndex = -1
            If Me.DoesThisConfigurationExist(oConfiguration, iIndex) Then
                Me.oList.RemoveAt(iIndex)
                bReturnvalue = True
            End If
        End If
        If Err.Number Then Err.Clear()
        Return bReturnvalue
    End Function

    Public Function GetDefaultConfiguration() As CConfiguration
        On Error Resume Next
        ' Starting at 0 makes the first entry the fallback, and since every CConfiguration reports
        ' IsDefault True, the first entry is what is returned.
        Dim iIndex = 0
        If Me.oList IsNot Nothing Then
            Dim i = 0
            Dim blFound = False
            While i < Me.oList.Count And Not blFound
                If Me.oList(i).IsDefault Then
                    blFound = True
                    iIndex = i
                End If
                i += 1
            End While
        End If
        If Err.Number Then Err.Clear()
        Return Me.oList(iIndex)
    End Function

    ''' <summary>
    ''' Unlike IsSame, this compares names with plain =, and index stays at the caller's value when
    ''' there is no match.
    ''' </summary>
    Public Function DoesConfigurationWithThisNameExist(ByVal sConfigurationName As String, Optional ByRef index As Integer = -1) As Boolean
        On Error Resume Next
        Dim bReturnValue = False
        If Me.oList IsNot Nothing Then
            Dim i = 0
            While i < Me.oList.Count And Not bReturnValue
                If Me.oList(i).Name = sConfigurationName Then
                    bReturnValue = True
                    index = i
                End If
                i += 1
            End While
        End If
        If Err.Number Then Err.Clear()
        Return bReturnValue
    End Function

    Public Function GetConfigurationWithThisName(ByVal sConfigurationName As String) As CConfiguration
        On Error Resume Next
        Dim iIndex = -1
        If Me.oList IsNot Nothing Then
            ' For example, if "Default" sits at position 2, iIndex becomes 2 and that wrapper is
            ' returned; otherwise the result is Nothing.
            If DoesConfigurationWithThisNameExist(sConfigurationName, iIndex) Then
                Return Me.oList(iIndex)
            End If
        End If
        If Err.Number Then Err.Clear()
        Return Nothing
    End Function
End Class
End Namespace
