' Stand-in for SolidWorks (the CAD host), which cannot be had here: the host application object,
' holding the open documents and the task pane views, with the events the add-in handles.

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks

        ''' <summary>
        ''' The open documents, in opening order; NewDocument and OpenDocument add them, CloseDocument
        ''' takes them out.
        ''' </summary>
        Public ReadOnly Documents As New List(Of ModelDoc2)

        ''' <summary>
        ''' The document that has the focus; Nothing when none is open.
        ''' </summary>
        Public ActiveDoc As ModelDoc2

        ''' <summary>
        ''' The task pane views made by CreateTaskpaneView2 and not yet deleted.
        ''' </summary>
        Public ReadOnly TaskpaneViews As New List(Of TaskpaneView)

        Private iAddinModuleHandle As Integer
        Private oAddinCallbacks As Object
        Private iAddinCookie As Integer

        Public Delegate Sub FileNewNotify2EventHandler(newDoc As Object, doctype As Integer, templateName As String)
        Public Delegate Sub FileOpenPostNotifyEventHandler(FileName As String)
        Public Delegate Sub ActiveModelDocChangeNotifyEventHandler()
        Public Delegate Sub ActiveDocChangeNotifyEventHandler()
        Public Delegate Sub DocumentLoadNotify2EventHandler(docTitle As String, docPath As String)
        Public Delegate Sub OnIdleNotifyEventHandler()

        Private ReadOnly oFileNewNotify2Handlers As New List(Of FileNewNotify2EventHandler)
        Private ReadOnly oFileOpenPostNotifyHandlers As New List(Of FileOpenPostNotifyEventHandler)
        Private ReadOnly oActiveModelDocChangeNotifyHandlers As New List(Of ActiveModelDocChangeNotifyEventHandler)
        Private ReadOnly oActiveDocChangeNotifyHandlers As New List(Of ActiveDocChangeNotifyEventHandler)
        Private ReadOnly oDocumentLoadNotify2Handlers As New List(Of DocumentLoadNotify2EventHandler)
        Private ReadOnly oOnIdleNotifyHandlers As New List(Of OnIdleNotifyEventHandler)

        Public Event FileCloseNotify(FileName As String, reason As Integer)

        ' The add-in attaches Functions returning Integer to the events below with AddHandler and
        ' AddressOf. Each such relaxed AddressOf makes a new wrapper delegate, so a plain event
        ' would never find it again on RemoveHandler. These events therefore keep their handlers in
        ' a list, and RemoveHandler takes off every handler bound to the same target object.

        Public Custom Event FileNewNotify2 As FileNewNotify2EventHandler
            AddHandler(value As FileNewNotify2EventHandler)
                oFileNewNotify2Handlers.Add(value)
            End AddHandler
            RemoveHandler(value As FileNewNotify2EventHandler)
                RemoveBoundHandlers(oFileNewNotify2Handlers, value)
            End RemoveHandler
            RaiseEvent(newDoc As Object, doctype As Integer, templateName As String)
                For Each oHandler As FileNewNotify2EventHandler In oFileNewNotify2Handlers.ToArray()
                    oHandler(newDoc, doctype, templateName)
                Next
            End RaiseEvent
        End Event

        Public Custom Event FileOpenPostNotify As FileOpenPostNotifyEventHandler
            AddHandler(value As FileOpenPostNotifyEventHandler)
                oFileOpenPostNotifyHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As FileOpenPostNotifyEventHandler)
                RemoveBoundHandlers(oFileOpenPostNotifyHandlers, value)
            End RemoveHandler
            RaiseEvent(FileName As String)
                For Each oHandler As FileOpenPostNotifyEventHandler In oFileOpenPostNotifyHandlers.ToArray()
                    oHandler(FileName)
                Next
            End RaiseEvent
        End Event

        Public Custom Event ActiveModelDocChangeNotify As ActiveModelDocChangeNotifyEventHandler
            AddHandler(value As ActiveModelDocChangeNotifyEventHandler)
                oActiveModelDocChangeNotifyHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As ActiveModelDocChangeNotifyEventHandler)
                RemoveBoundHandlers(oActiveModelDocChangeNotifyHandlers, value)
            End RemoveHandler
            RaiseEvent()
                For Each oHandler As ActiveModelDocChangeNotifyEventHandler In oActiveModelDocChangeNotifyHandlers.ToArray()
                    oHandler()
                Next
            End RaiseEvent
        End Event

        Public Custom Event ActiveDocChangeNotify As ActiveDocChangeNotifyEventHandler
            AddHandler(value As ActiveDocChangeNotifyEventHandler)
                oActiveDocChangeNotifyHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As ActiveDocChangeNotifyEventHandler)
                RemoveBoundHandlers(oActiveDocChangeNotifyHandlers, value)
            End RemoveHandler
            RaiseEvent()
                For Each oHandler As ActiveDocChangeNotifyEventHandler In oActiveDocChangeNotifyHandlers.ToArray()
                    oHandler()
                Next
            End RaiseEvent
        End Event

        Public Custom Event DocumentLoadNotify2 As DocumentLoadNotify2EventHandler
            AddHandler(value As DocumentLoadNotify2EventHandler)
                oDocumentLoadNotify2Handlers.Add(value)
            End AddHandler
            RemoveHandler(value As DocumentLoadNotify2EventHandler)
                RemoveBoundHandlers(oDocumentLoadNotify2Handlers, value)
            End RemoveHandler
            RaiseEvent(docTitle As String, docPath As String)
                For Each oHandler As DocumentLoadNotify2EventHandler In oDocumentLoadNotify2Handlers.ToArray()
                    oHandler(docTitle, docPath)
                Next
            End RaiseEvent
        End Event

        Public Custom Event OnIdleNotify As OnIdleNotifyEventHandler
            AddHandler(value As OnIdleNotifyEventHandler)
                oOnIdleNotifyHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As OnIdleNotifyEventHandler)
                RemoveBoundHandlers(oOnIdleNotifyHandlers, value)
            End RemoveHandler
            RaiseEvent()
                For Each oHandler As OnIdleNotifyEventHandler In oOnIdleNotifyHandlers.ToArray()
                    oHandler()
                Next
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Takes off the handlers equal to value and those bound to the same target object.
        ''' </summary>
        Private Shared Sub RemoveBoundHandlers(Of T)(oHandlers As List(Of T), value As [Delegate])
            If value Is Nothing Then
                Return
            End If
            oHandlers.RemoveAll(Function(oItem As T)
                                    Dim oHandler As [Delegate] = DirectCast(CObj(oItem), [Delegate])
                                    Return oHandler.Equals(value) OrElse (value.Target IsNot Nothing AndAlso oHandler.Target Is value.Target)
                                End Function)
        End Sub

        ''' <summary>
        ''' The user makes a new document, made with this host as its owner: it joins the open
        ''' documents, FileNewNotify2 tells of it and it becomes the active document.
        ''' </summary>
        Public Sub NewDocument(Document As ModelDoc2, TemplateName As String)
            Documents.Add(Document)
            RaiseEvent FileNewNotify2(Document, Document.GetType(), TemplateName)
            ActivateDocument(Document)
        End Sub

        ''' <summary>
        ''' The user opens a document, made with this host as its owner: it joins the open documents,
        ''' DocumentLoadNotify2 and FileOpenPostNotify tell of it and it becomes the active document.
        ''' </summary>
        Public Sub OpenDocument(Document As ModelDoc2)
            Documents.Add(Document)
            RaiseEvent DocumentLoadNotify2(Document.Title, Document.PathName)
            RaiseEvent FileOpenPostNotify(Document.PathName)
            ActivateDocument(Document)
        End Sub

        ''' <summary>
        ''' The user makes a document (or none) the active one.
        ''' </summary>
        Public Sub ActivateDocument(Document As ModelDoc2)
            ActiveDoc = Document
            RaiseEvent ActiveDocChangeNotify()
            RaiseEvent ActiveModelDocChangeNotify()
        End Sub

        ''' <summary>
        ''' The user closes a document: its DestroyNotify2 (type 0, destroyed), it leaves the open
        ''' documents, FileCloseNotify tells its path (reason 0, closed) and, when it was the active
        ''' one, the last open document (or none) becomes active.
        ''' </summary>
        Public Sub CloseDocument(Document As ModelDoc2)
            Document.RaiseDestroyNotify2(0)
            Documents.Remove(Document)
            RaiseEvent FileCloseNotify(Document.PathName, 0)
            If ActiveDoc Is Document Then
                ActivateDocument(Documents.LastOrDefault())
            End If
        End Sub

        ''' <summary>
        ''' The host has nothing to do.
        ''' </summary>
        Public Sub Idle()
            RaiseEvent OnIdleNotify()
        End Sub

        ''' <summary>
        ''' Keeps the add-in's callback object and cookie.
        ''' </summary>
        Public Function SetAddinCallbackInfo(ModuleHandle As Integer, AddinCallbacks As Object, Cookie As Integer) As Boolean
            iAddinModuleHandle = ModuleHandle
            oAddinCallbacks = AddinCallbacks
            iAddinCookie = Cookie
            Return True
        End Function

        ''' <summary>
        ''' The first open document, or Nothing when none is open; ModelDoc2.GetNext gives the next.
        ''' </summary>
        Public Function GetFirstDocument() As ModelDoc2
            If Documents.Count = 0 Then
                Return Nothing
            End If
            Return Documents(0)
        End Function

        ''' <summary>
        ''' The open document whose path or title equals the name, ignoring case; Nothing if none.
        ''' </summary>
        Public Function GetOpenDocumentByName(DocumentName As String) As ModelDoc2
            For Each oDoc As ModelDoc2 In Documents
                If String.Equals(oDoc.PathName, DocumentName, StringComparison.OrdinalIgnoreCase) Or
                   String.Equals(oDoc.Title, DocumentName, StringComparison.OrdinalIgnoreCase) Then
                    Return oDoc
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The open documents as an array, or Nothing when none is open.
        ''' </summary>
        Public Function GetDocuments() As ModelDoc2()
            If Documents.Count = 0 Then
                Return Nothing
            End If
            Return Documents.ToArray()
        End Function

        ''' <summary>
        ''' Makes a task pane view with that bitmap and tip and keeps it in TaskpaneViews.
        ''' </summary>
        Public Function CreateTaskpaneView2(Bitmap As String, ToolTip As String) As TaskpaneView
            Dim oView As New TaskpaneView(Me, Bitmap, ToolTip)
            TaskpaneViews.Add(oView)
            Return oView
        End Function

        ''' <summary>
        ''' Makes a new, empty attribute definition of that name.
        ''' </summary>
        Public Function DefineAttribute(Name As String) As AttributeDef
            Return New AttributeDef(Name)
        End Function

    End Class

End Namespace
