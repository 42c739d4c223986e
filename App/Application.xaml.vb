' Defines the WPF application class, adding nothing to the base class.
Namespace SWRALBEDOR
Public Class Application
    Inherits System.Windows.Application

End Class
End Namespace
