' Copies a DirectDraw wrapper DLL and its INI file, both embedded in this assembly as manifest
' resources, into a target folder, and reports each outcome through a message box and
' LogHelper.Write. The DLL is extracted before the INI, and the main form's status line is updated
' only after the DLL resource has been found.
Imports System.IO
Imports System.Reflection

Module DirectDrawHelper
    Private Const DllResource As String = "CCIIICompatibilityUpdater.ddraw.dll"
    Private Const IniResource As String = "CCIIICompatibilityUpdater.ddraw.ini"

    Public Function InstallWrapper(ByVal targetFolder As String) As Boolean
        Try
            Dim dllPath As String = Path.Combine(targetFolder, "ddraw.dll")
            Dim iniPath As String = Path.Combine(targetFolder, "ddraw.ini")

            ' The skip happens only when both files already exist; if just one is present,
            ' extraction continues and FileMode.Create overwrites it.
            If File.Exists(dllPath) AndAlso File.Exists(iniPath) Then
                MessageBox.Show(
                "A DirectDraw wrapper (ddraw.dll) is already present in this folder." & vbCrLf &
                "To avoid overwriting your existing setup, installation has been skipped.",
                "DirectDraw Wrapper", MessageBoxButtons.OK, MessageBoxIcon.Information)
                LogHelper.Write("DirectDraw wrapper skipped (existing wrapper detected).")
                ' Returns True so the caller treats a skipped install as a success.
                Return True
            End If

            ' Resources are read from the assembly that defines this module, so the resource name
            ' constants must match its embedded names exactly.
            Dim asm As Assembly = GetType(DirectDrawHelper).Assembly

            ' Extract ddraw.dll
            Using stream = asm.GetManifestResourceStream(DllResource)
                If stream Is Nothing Then
                    MessageBox.Show("The embedded DirectDraw DLL could not be found.")
                    LogHelper.Write("The embedded DirectDraw DLL could not be found.")
                    Return False
                End If

                My.Forms.MainForm.AddStatus("Installing DirectDraw wrapper...")

                ' FileMode.Create truncates any existing file at this path before the copy.
                Using fs As New FileStream(dllPath, FileMode.Create, FileAccess.Write)
                    stream.CopyTo(fs)
                End Using
            End Using

            ' Extract ddraw.ini
            Using stream = asm.GetManifestResourceStream(IniResource)
                If stream Is Nothing Then
                    MessageBox.Show("The embedded DirectDraw INI could not be found.")
                    LogHelper.Write("The embedded DirectDraw INI could not be found.")
                    Return False
                End If

                Using fs As New FileStream(iniPath, FileMode.Create, FileAccess.Write)
                    stream.CopyTo(fs)
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("The updater was unable to install the DirectDraw wrapper.")
            LogHelper.Write("The updater was unable to install the DirectDraw wrapper.")
            Return False
        End Try
    End Function
End Module
