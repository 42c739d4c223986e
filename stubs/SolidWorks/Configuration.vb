' Stand-in for SolidWorks (the CAD host), which cannot be had here: a document's configurations.

Namespace SolidWorks.Interop.sldworks

    Public Class Configuration
        Public Name As String
    End Class

    Public Class ConfigurationManager

        ''' <summary>
        ''' The document's configurations, in order.
        ''' </summary>
        Public ReadOnly Configurations As New List(Of Configuration)
        Public ActiveConfiguration As Configuration

        ''' <summary>
        ''' The configuration names, or Nothing when there are none.
        ''' </summary>
        Public Function GetConfigurationNames() As String()
            If Configurations.Count = 0 Then
                Return Nothing
            End If
            Return Configurations.Select(Function(oConfig) oConfig.Name).ToArray()
        End Function

        ''' <summary>
        ''' The configuration of that name, or Nothing.
        ''' </summary>
        Public Function GetConfigurationByName(Name As String) As Configuration
            Return Configurations.FirstOrDefault(Function(oConfig) oConfig.Name = Name)
        End Function

    End Class

End Namespace
