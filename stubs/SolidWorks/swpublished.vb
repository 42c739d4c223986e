' Stand-in for SolidWorks (the CAD host), which cannot be had here: the add-in interface that the
' host calls, and the attribute that describes an add-in.

Namespace SolidWorks.Interop.swpublished

    ''' <summary>
    ''' Implemented by the add-in; the host calls ConnectToSW when it loads the add-in and
    ''' DisconnectFromSW when it unloads it.
    ''' </summary>
    Public Interface SwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

    ''' <summary>
    ''' Describes an add-in class; read back with Attribute.GetCustomAttributes.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits System.Attribute

        Public Property Description As String = ""
        Public Property Title As String = ""
        Public Property LoadAtStartup As Boolean
    End Class

End Namespace
