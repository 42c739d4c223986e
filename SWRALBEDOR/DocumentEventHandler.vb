Imports SolidWorks.Interop.sldworks

''' <summary>
''' Follows one open document for the add-in. SwAddin makes one per document, of the class for its
''' type, and keeps it in its table of open documents until the document closes.
''' </summary>
Public Class DocumentEventHandler
    Protected SWApp As SldWorks
    Protected userAddin As SwAddin
    Protected document As ModelDoc2

    Public Sub Init(ByVal oSWApp As SldWorks, ByVal oAddin As SwAddin, ByVal oModel As ModelDoc2)
        SWApp = oSWApp
        userAddin = oAddin
        document = oModel
    End Sub

    Public Overridable Sub AttachEventHandlers()
    End Sub

    ''' <summary>
    ''' Takes the document out of the add-in's table; each document class first takes off its own
    ''' events.
    ''' </summary>
    Public Overridable Sub DetachEventHandlers()
        userAddin.DetachModelEventHandler(document)
    End Sub

    ''' <summary>
    ''' The add-in follows no model view events, so a tracked document has no views to connect.
    ''' </summary>
    Public Sub ConnectModelViews()
    End Sub
End Class

Public Class PartEventHandler
    Inherits DocumentEventHandler
    Private WithEvents SWPartDoc As PartDoc

    Public Overrides Sub AttachEventHandlers()
        SWPartDoc = document
    End Sub

    Public Overrides Sub DetachEventHandlers()
        SWPartDoc = Nothing
        MyBase.DetachEventHandlers()
    End Sub

    Private Function SWPartDoc_DestroyNotify2(ByVal DestroyType As Integer) As Integer Handles SWPartDoc.DestroyNotify2
        DetachEventHandlers()
        Return 0
    End Function
End Class

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler
    Private WithEvents SWAssyDoc As AssemblyDoc

    Public Overrides Sub AttachEventHandlers()
        SWAssyDoc = document
    End Sub

    Public Overrides Sub DetachEventHandlers()
        SWAssyDoc = Nothing
        MyBase.DetachEventHandlers()
    End Sub

    Private Function SWAssyDoc_DestroyNotify2(ByVal DestroyType As Integer) As Integer Handles SWAssyDoc.DestroyNotify2
        DetachEventHandlers()
        Return 0
    End Function
End Class

Public Class DrawingEventHandler
    Inherits DocumentEventHandler
    Private WithEvents SWDrawingDoc As DrawingDoc

    Public Overrides Sub AttachEventHandlers()
        SWDrawingDoc = document
    End Sub

    Public Overrides Sub DetachEventHandlers()
        SWDrawingDoc = Nothing
        MyBase.DetachEventHandlers()
    End Sub

    Private Function SWDrawingDoc_DestroyNotify2(ByVal DestroyType As Integer) As Integer Handles SWDrawingDoc.DestroyNotify2
        DetachEventHandlers()
        Return 0
    End Function
End Class
