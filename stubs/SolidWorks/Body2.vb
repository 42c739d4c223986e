' Stand-in for SolidWorks (the CAD host), which cannot be had here: a solid body of a part.

Namespace SolidWorks.Interop.sldworks

    Public Class Body2
        Public Selected As Boolean

        Public Function [Select](Append As Boolean, Mark As Integer) As Boolean
            Selected = True
            Return True
        End Function
    End Class

End Namespace
