' Represents one Vali as an ID and a name with change notification, and offers prefix tests that
' match it against typed text while rejecting text found among IDs or names listed as already
' used, plus an exact ID test.
Namespace SWRALBEDOR
Friend Class CVali
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Writes the fields directly, so building the object raises no PropertyChanged.
    ''' </summary>
    Public Sub New(ByVal intID As Integer, ByVal sName As String)
        strName = sName
        iID = intID
    End Sub

    Private strName As String = ""
    Public Property Name As String
        Get
            Return strName
        End Get
        Set(value As String)
            strName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property

    Private iID As Integer = -1
    Public Property ID As Integer
        Get
            Return iID
        End Get
        Set(value As Integer)
            iID = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(""))
        End Set
    End Property
    Public ReadOnly Property DisplayName As String
        Get
            ' ID 42 and name Pump give "42 (Pump)"; & turns the Integer into text.
            Return ID & " (" & Name & ")"
        End Get
    End Property

    ''' <summary>
    ''' Default property, so vali(sID) reads it. Contains is a substring test: with used-IDs text
    ''' "12;45" and sID "4" the result is False even for ID 41; otherwise ID 123 with sID "12" gives
    ''' True.
    ''' </summary>
    Default Public ReadOnly Property StartsIDWith(ByVal sID As String) As Boolean
        Get
            If Not String.IsNullOrEmpty(strValiIDsAlreadyUsed) AndAlso strValiIDsAlreadyUsed.Contains(sID) Then
                Return False
            Else
                Return iID.ToString().StartsWith(sID)
            End If
        End Get
    End Property

    Public ReadOnly Property StartsNameWith(ByVal sName As String) As Boolean
        Get
            If Not String.IsNullOrEmpty(strValiNamesAlreadyUsed) AndAlso strValiNamesAlreadyUsed.Contains(sName) Then
                Return False
            Else
                ' String.StartsWith compares case-sensitively by the current culture, so "pump"
                ' does not match the name "Pump".
                Return strName.StartsWith(sName)
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when sID is this Vali's ID, as a saved link holds it.
    ''' </summary>
    Public Function HasParameter(ByVal sID As String) As Boolean
        ' The ID text is compared exactly, so ID 7 matches "7" but not "07" or " 7".
        Return iID.ToString() = sID
    End Function
End Class
End Namespace
