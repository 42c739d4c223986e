' Plays SolidWorks' part for the add-in, with the SolidWorks stand-in (stubs/SolidWorks) as the
' host: loads SwAddin with one part open, opens and closes a second part, and unloads it.
' The panel is WPF, so this runs where WPF runs (Windows).

Module mHostExample

    <STAThread>
    Sub Main()
        Dim oHost As New SldWorks()
        oHost.OpenDocument(New PartDoc(oHost, "Plate", "C:\Models\Plate.SLDPRT"))

        Dim oAddin As New SWRALBEDOR.SwAddin()
        oAddin.ConnectToSW(oHost, 1)
        Console.WriteLine("Task pane control: {0}", oHost.TaskpaneViews.FirstOrDefault()?.GetControl())
        Console.WriteLine("Tracked documents: {0}", oAddin.OpenDocumentsTable.Count)

        Dim oShaft As New PartDoc(oHost, "Shaft", "C:\Models\Shaft.SLDPRT")
        oHost.OpenDocument(oShaft)
        Console.WriteLine("Tracked documents after opening Shaft: {0}", oAddin.OpenDocumentsTable.Count)
        oHost.CloseDocument(oShaft)
        Console.WriteLine("Tracked documents after closing Shaft: {0}", oAddin.OpenDocumentsTable.Count)

        oAddin.DisconnectFromSW()
    End Sub

End Module
