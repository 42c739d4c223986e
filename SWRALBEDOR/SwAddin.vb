' Acts as a COM-registered add-in for the SolidWorks host: registration writes its registry keys,
' and ConnectToSW and DisconnectFromSW bracket one session. On connect it keeps the host object,
' builds openDocs, hooks the application events, gives each open part, assembly or drawing its own
' DocumentEventHandler, and shows a task pane that hosts a UCUI control. The host's new, open,
' active-document and idle events recompute CUIBinding's IsAnyModelLoaded flag from the document
' type. On disconnect it unhooks every handler, removes the pane, releases the host object and
' forces garbage collection.
Imports System
Imports System.Runtime.InteropServices

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools
Imports SolidWorksTools.File

<Guid("FAB9E79E-9B37-45A7-8823-CEB838FB2746"), ComVisible(True)>
<SwAddinAttribute(Description:="Ralbedor addin for SolidWorks", Title:="RALBEDOR", LoadAtStartup:=True)> _
Partial Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin

''' <summary>
''' Set in ConnectToSW and released in DisconnectFromSW; every AddHandler and RemoveHandler below
''' depends on it.
''' </summary>
Private WithEvents SWApp As SldWorks
Private addinID As Integer
''' <summary>
''' Maps each ModelDoc2 to its DocumentEventHandler. It is created only in ConnectToSW, so the
''' attach and detach routines need connection first.
''' </summary>
Private openDocs As Hashtable
Private SwEventPtr As SldWorks
Private oTaskPaneView As TaskpaneView
''' <summary>
''' Control hosted in the task pane. It is reused if the pane already holds one.
''' </summary>
Private otaskPaneObj As UCUI
'to create task pane view on connection of addin
Private strProductNameForUITop As String

Public Sub New()
    MyBase.New()
    strProductNameForUITop = "RALBEDOR (" & String.Format("Version {0}", "0." & My.Application.Info.Version.ToString) & ")"
End Sub

Public ReadOnly Property SWApplication() As SldWorks
    Get
        Return SWApp
    End Get
End Property

Public ReadOnly Property OpenDocumentsTable() As Hashtable
    Get
        Return openDocs
    End Get
End Property

<ComRegisterFunction()>
Public Shared Sub RegisterFunction(ByVal t As Type)
    Dim SWattr As SwAddinAttribute = Nothing

    ' If the class lacks SwAddinAttribute, SWattr stays Nothing, and the first SetValue that reads
    ' it raises NullReferenceException, which the first Catch reports.
    Dim SWattrs() As Object = System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SwAddinAttribute))

    If (SWattrs.Length > 0) Then
        SWattr = CType(SWattrs(0), SwAddinAttribute)
    End If

    Try

        Dim hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
        Dim addinkey As Microsoft.Win32.RegistryKey = hklm.CreateSubKey(keyname)
        addinkey.SetValue(Nothing, 0)
        addinkey.SetValue("Description", SWattr.Description)
        addinkey.SetValue("Title", SWattr.Title)

        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim bmphandler As New BitmapHandler
        ' Writes the embedded bitmap resource to a file, then copies it beside the assembly,
        ' overwriting any existing copy, so the registry can point to a fixed path.
        Dim iconImag As String = bmphandler.CreateFileFromResourceBitmap("SWRALBEDOR.AddinIcon.bmp", asm)
        Dim iconpath As String = IO.Path.Combine(IO.Path.GetDirectoryName(asm.Location), "AddinIcon.bmp")
        IO.File.Copy(iconImag, iconpath, True)
        addinkey.SetValue("Icon Path", iconpath)

        Dim hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
        keyname = "Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}"
        Dim addinstartupkey As Microsoft.Win32.RegistryKey = hkcu.CreateSubKey(keyname)
        ' Written per user under the startup key, so the host's load-at-startup setting follows
        ' the attribute's LoadAtStartup value.
        addinstartupkey.SetValue(Nothing, SWattr.LoadAtStartup, Microsoft.Win32.RegistryValueKind.DWord)
        asm = Nothing
    Catch ex As NullReferenceException
        Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & ex.Message)
        System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & ex.Message)
    Catch ex As Exception
        Console.WriteLine("There was a problem registering this dll: " & ex.Message)
        System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " & ex.Message)
    End Try
End Sub

<ComUnregisterFunction()>
Public Shared Sub UnregisterFunction(ByVal t As Type)
    Try
        Dim hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

        Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
        ' DeleteSubKey throws if the key is absent, so unregistering twice ends in the general
        ' Catch and a message box.
        hklm.DeleteSubKey(keyname)

        keyname = "Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}"
        hkcu.DeleteSubKey(keyname)

    Catch ex As NullReferenceException
        Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & ex.Message)
        System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & ex.Message)
    Catch ex As Exception
        Console.WriteLine("There was a problem unregistering this dll: " & ex.Message)
        System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " & ex.Message)
    End Try
End Sub

Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW
    ' Any failing step is skipped and the next one runs, so the function still returns True. The
    ' pending error is cleared at the end.
    On Error Resume Next
    SWApp = CType(ThisSW, SldWorks)
    addinID = Cookie

    'Setup callback info
    SWApp.SetAddinCallbackInfo(0, Me, addinID)

    SwEventPtr = SWApp

    ' Must exist before AttachEventHandlers, because AttachEventsToAllDocuments looks documents up
    ' in it.
    openDocs = New Hashtable()

    AttachEventHandlers()
    ' Drops a pane left over from an earlier connection, so only one view exists.
    If oTaskPaneView IsNot Nothing Then
        oTaskPaneView.DeleteView()
        oTaskPaneView = Nothing
    End If
    Dim asm As System.Reflection.Assembly
    asm = System.Reflection.Assembly.GetAssembly(Me.GetType())
    Dim bmphandler As New BitmapHandler
    ' The large toolbar bitmap is extracted from resources as the pane icon, and the title comes
    ' from the constructor.
    oTaskPaneView = SWApp.CreateTaskpaneView2(bmphandler.CreateFileFromResourceBitmap("SWRALBEDOR.ToolbarLarge.bmp", asm), strProductNameForUITop)
    bmphandler = Nothing

    If Not oTaskPaneView Is Nothing Then
        If oTaskPaneView.GetControl Is Nothing Then
            ' Creates the control by its ProgID when the pane is empty; otherwise the existing
            ' control is cast and reused.
            otaskPaneObj = CType(oTaskPaneView.AddControl("SWRALBEDOR.UCUI", ""), UCUI)
        Else
            otaskPaneObj = CType(oTaskPaneView.GetControl, UCUI)
        End If

        ''To set the SolidWorks application object to UC
        If Not otaskPaneObj Is Nothing Then
            ' Passes the host object to the control, which forwards it to its WPF page.
            otaskPaneObj.SetSWAddinObject(SWApplication)
        End If

        oTaskPaneView.ShowView()
    End If

    ConnectToSW = True

    If Err.Number Then
        Err.Clear()
    End If
End Function

Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW
    On Error Resume Next

    ' Runs first, because RemoveHandler needs SWApp before it is released and set to Nothing.
    DetachEventHandlers()
    If oTaskPaneView IsNot Nothing Then
        oTaskPaneView.DeleteView()
        oTaskPaneView = Nothing
    End If
    If otaskPaneObj IsNot Nothing Then
        otaskPaneObj = Nothing
    End If
    ' Releasing the runtime callable wrapper, then collecting twice with finalizers between, drops
    ' managed references to host COM objects before unload.
    Runtime.InteropServices.Marshal.ReleaseComObject(SWApp)
    SWApp = Nothing
    'The addin _must_ call GC.Collect() here in order to retrieve all managed code pointers 
    GC.Collect()
    GC.WaitForPendingFinalizers()

    GC.Collect()
    GC.WaitForPendingFinalizers()

    DisconnectFromSW = True

    If Err.Number Then
        Err.Clear()

    End If
End Function

Public Sub AttachEventHandlers()
    AttachSWEvents()

    'Listen for events on all currently open docs
    AttachEventsToAllDocuments()
End Sub

Public Sub DetachEventHandlers()
    DetachSWEvents()

    'Close events on all currently open docs
    Dim numKeys As Integer = openDocs.Count
    Dim modDoc As ModelDoc2
    If numKeys > 0 Then
        ' The upper bound is numKeys - 1, so three documents give keys(0) to keys(2). Looping over
        ' this snapshot lets openDocs change during the loop without breaking enumeration.
        Dim keys(numKeys - 1) As Object

        'Remove all document event handlers
        openDocs.Keys.CopyTo(keys, 0)
        For Each key As Object In keys
            modDoc = CType(key, ModelDoc2)
            CType(openDocs(modDoc), DocumentEventHandler).DetachEventHandlers()
            modDoc = Nothing
        Next
    End If

End Sub

''' <summary>
''' Joins the host's events to this add-in's SldWorks_* functions; DetachSWEvents takes them off.
''' </summary>
Sub AttachSWEvents()
    AddHandler SWApp.ActiveDocChangeNotify, AddressOf SldWorks_ActiveDocChangeNotify
    AddHandler SWApp.DocumentLoadNotify2, AddressOf SldWorks_DocumentLoadNotify2
    AddHandler SWApp.FileNewNotify2, AddressOf SldWorks_FileNewNotify2
    AddHandler SWApp.ActiveModelDocChangeNotify, AddressOf SldWorks_ActiveModelDocChangeNotify
    AddHandler SWApp.FileOpenPostNotify, AddressOf SldWorks_FileOpenPostNotify
    AddHandler SWApp.OnIdleNotify, AddressOf Sldworks_OnIdle
End Sub

Sub DetachSWEvents()
    RemoveHandler SWApp.ActiveDocChangeNotify, AddressOf SldWorks_ActiveDocChangeNotify
    RemoveHandler SWApp.DocumentLoadNotify2, AddressOf SldWorks_DocumentLoadNotify2
    RemoveHandler SWApp.FileNewNotify2, AddressOf SldWorks_FileNewNotify2
    RemoveHandler SWApp.ActiveModelDocChangeNotify, AddressOf SldWorks_ActiveModelDocChangeNotify
    RemoveHandler SWApp.FileOpenPostNotify, AddressOf SldWorks_FileOpenPostNotify
    RemoveHandler SWApp.OnIdleNotify, AddressOf Sldworks_OnIdle
End Sub

''' <summary>
''' Walks the host's document chain from GetFirstDocument through GetNext. Unknown documents get a
''' new handler; already tracked ones only reconnect their model views.
''' </summary>
Public Sub AttachEventsToAllDocuments()
    Dim modDoc As ModelDoc2
    modDoc = CType(SWApp.GetFirstDocument(), ModelDoc2)
    While (Not modDoc Is Nothing)
        If Not openDocs.Contains(modDoc) Then
            AttachModelDocEventHandler(modDoc)
        Else
            Dim modHandler As DocumentEventHandler = CType(openDocs(modDoc), DocumentEventHandler)
            If Not modHandler Is Nothing Then
                modHandler.ConnectModelViews()
            End If
        End If
        modDoc = CType(modDoc.GetNext(), ModelDoc2)
    End While
End Sub

''' <summary>
''' Returns False for Nothing or for a document type other than part, assembly or drawing, before
''' anything is stored. A document already in openDocs is left untouched.
''' </summary>
Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean
    If modDoc Is Nothing Then Return False
    Dim modHandler As DocumentEventHandler = Nothing
    If Not openDocs.Contains(modDoc) Then
        ' GetType here is the ModelDoc2 document-type query, compared with swDocumentTypes_e
        ' values.
        Select Case modDoc.GetType
            Case swDocumentTypes_e.swDocPART
                modHandler = New PartEventHandler()
            Case swDocumentTypes_e.swDocASSEMBLY
                modHandler = New AssemblyEventHandler()
            Case swDocumentTypes_e.swDocDRAWING
                modHandler = New DrawingEventHandler()
            Case Else
                'Unsupported document type
                Return False
        End Select

        ' Init must precede AttachEventHandlers so the handler knows the host, this add-in and its
        ' document. It is added to openDocs only after both succeed.
        modHandler.Init(SWApp, Me, modDoc)
        modHandler.AttachEventHandlers()
        openDocs.Add(modDoc, modHandler)
    End If
End Function

Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)
    ' Only removes the table entry; the handler's own event detaching is not done here.
    openDocs.Remove(modDoc)
    modDoc = Nothing
End Sub

''' <summary>
''' Empty handler that returns 0 to the host.
''' </summary>
Function SldWorks_ActiveDocChangeNotify() As Integer

End Function

Function SldWorks_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer

End Function

''' <summary>
''' Rescans all documents so the new one gets a handler. A part or assembly sets the flag True, any
''' other type sets it False, and a Nothing document leaves it unchanged.
''' </summary>
Function SldWorks_FileNewNotify2(ByVal newDoc As Object, ByVal doctype As Integer, ByVal templateName As String) As Integer
    On Error Resume Next
    AttachEventsToAllDocuments()

    If newDoc IsNot Nothing Then
        If doctype = swDocumentTypes_e.swDocASSEMBLY Or doctype = swDocumentTypes_e.swDocPART Then
            CUIBinding.GetInstance().IsAnyModelLoaded = True
        Else
            CUIBinding.GetInstance().IsAnyModelLoaded = False
        End If
    End If

    If Err.Number Then
        Err.Clear()
    End If
End Function

Public Function SldWorks_ActiveModelDocChangeNotify() As Integer
    On Error Resume Next

    ' Judges by the currently active document; with no active document the flag keeps its previous
    ' value.
    Dim docs As ModelDoc2 = CType(SWApp.ActiveDoc, ModelDoc2)
    If (docs Is Nothing = False) Then

        Dim docType As swDocumentTypes_e = CType(docs.GetType, swDocumentTypes_e)
        If docType = swDocumentTypes_e.swDocPART Or docType = swDocumentTypes_e.swDocASSEMBLY Then
            CUIBinding.GetInstance().IsAnyModelLoaded = True
        Else
            CUIBinding.GetInstance().IsAnyModelLoaded = False
        End If
    End If
    docs = Nothing

    If Err.Number Then
        Err.Clear()
    End If
End Function

Function SldWorks_FileOpenPostNotify(ByVal FileName As String) As Integer
    On Error Resume Next

    AttachEventsToAllDocuments()

    ' Finds the just-opened document by file name after the rescan has attached its handler.
    Dim docs As ModelDoc2 = CType(SWApp.GetOpenDocumentByName(FileName), ModelDoc2)
    If (docs Is Nothing = False) Then

        Dim docType As swDocumentTypes_e = CType(docs.GetType, swDocumentTypes_e)
        If docType = swDocumentTypes_e.swDocPART Or docType = swDocumentTypes_e.swDocASSEMBLY Then
            CUIBinding.GetInstance().IsAnyModelLoaded = True
        Else
            CUIBinding.GetInstance().IsAnyModelLoaded = False
        End If
    End If
    docs = Nothing

    If Err.Number Then
        Err.Clear()
    End If
End Function

Public Function Sldworks_OnIdle() As Integer
    On Error Resume Next

    ' GetDocuments returning Nothing means no documents are open, so the flag is cleared.
    ' Otherwise it is left unchanged.
    If (SWApp.GetDocuments() Is Nothing) Then
        CUIBinding.GetInstance().IsAnyModelLoaded = False
    End If

    If Err.Number Then
        Err.Clear()
    End If
End Function

End Class
