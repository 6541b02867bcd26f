''' <summary>
''' Reports whether the OS version is 10.0, shared by Windows 10 and 11.
''' </summary>
Module SystemHelper

    Public Function IsWindows10Or11() As Boolean
        Dim v = Environment.OSVersion.Version

        ' Windows 10 -> 10.0
        ' Windows 11 -> 10.0.22000+
        Return v.Major = 10 AndAlso v.Minor = 0
    End Function

End Module
