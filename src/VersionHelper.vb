''' <summary>
''' Reads the file version string from a file's version resource.
''' </summary>
Module VersionHelper
    Function GetCC3Version(ByVal cc3Path As String) As String
        Dim ccinfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(cc3Path)
        Return ccinfo.FileVersion
    End Function
End Module
