Namespace SWRALBEDOR
''' <summary>
''' Values shared by the panel and the add-in.
''' </summary>
Public Module mCommon

    ''' <summary>
    ''' Push sends a value of the model to Ralbedor (mass properties); Pull takes it from there
    ''' (dimensions).
    ''' </summary>
    Public Enum EnumValiTypes
        None
        Push
        Pull
    End Enum

    Public strProductVersion As String = ""

    ''' <summary>
    ''' Turns the address the user typed into the server's base address: surrounding blanks and
    ''' trailing slashes go, and https:// is put in front when no scheme is given. Example:
    ''' " ralbedor.example/ " gives "https://ralbedor.example".
    ''' </summary>
    Public Function GetBaseURL(ByVal sURL As String) As String
        Dim strURL As String = Trim(sURL)
        If String.IsNullOrEmpty(strURL) Then Return ""
        If Not strURL.Contains("://") Then strURL = "https://" & strURL
        Return strURL.TrimEnd("/"c)
    End Function

End Module
End Namespace
