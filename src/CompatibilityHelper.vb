Imports Microsoft.Win32

Module CompatibilityHelper
    ''' <summary>
    ''' The value name is uninstallPath, so it must be the executable's full path; this applies only
    ''' to the current user.
    ''' </summary>
    Public Function ApplyUninstallCompatibility(ByVal uninstallPath As String) As Boolean
        Try
            ' Open the registry key for compatibility flags
            Dim keyPath As String = "Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers"
            ' Opened writable because SetValue below needs write access.
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(keyPath, True)

            ' If the key doesn't exist, create it
            If regKey Is Nothing Then
                ' CreateSubKey returns a writable key and also succeeds if the key already exists.
                regKey = Registry.CurrentUser.CreateSubKey(keyPath)
            End If

            ' Set the compatibility mode to Windows 98
            regKey.SetValue(uninstallPath, "WIN98", RegistryValueKind.String)
            regKey.Close()
            LogHelper.Write("Compatibility mode applied successfully.")
            Return True
        Catch ex As Exception
            MessageBox.Show("Unable to apply compatibility settings to uninstal.exe.")
            LogHelper.Write("Failed to apply compatibility mode to uninstal.exe.")
            Return False
        End Try
    End Function
End Module
