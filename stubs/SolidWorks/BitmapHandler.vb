' Stand-in for SolidWorks (the CAD host), which cannot be had here: the helper that turns an
' embedded bitmap into a file the host can load.

Imports System.IO
Imports System.Reflection

Namespace SolidWorksTools.File

    Public Class BitmapHandler

        ''' <summary>
        ''' Writes the embedded resource of that name in the given assembly to a file of the same name
        ''' in the temp folder and returns the file's path; Nothing when the assembly has no such
        ''' resource.
        ''' </summary>
        Public Function CreateFileFromResourceBitmap(resourceName As String, asm As Assembly) As String
            Using oStream As Stream = asm.GetManifestResourceStream(resourceName)
                If oStream Is Nothing Then
                    Return Nothing
                End If
                Dim strPath As String = Path.Combine(Path.GetTempPath(), resourceName)
                Using oFile As FileStream = System.IO.File.Create(strPath)
                    oStream.CopyTo(oFile)
                End Using
                Return strPath
            End Using
        End Function

    End Class

End Namespace
