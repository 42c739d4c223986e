' Stands in for the Ralbedor server: starts CRalbedorServer from the command line.
' Usage: RalbedorServer.exe [prefix, default http://127.0.0.1:5080/] [data file, default the
' ralbedor-data.json beside the exe]
Namespace RalbedorServer
Module mProgram

    Sub Main(ByVal args As String())
        Dim strPrefix As String = "http://127.0.0.1:5080/"
        Dim strDataPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ralbedor-data.json")
        If args.Length > 0 Then strPrefix = args(0)
        If args.Length > 1 Then strDataPath = args(1)

        Dim oServer As New CRalbedorServer
        oServer.Start(strPrefix, strDataPath)
        Console.WriteLine("Ralbedor stand-in listening on " & strPrefix & " with " & strDataPath & " (Ctrl+C stops it)")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
End Namespace
