' Asks whether to run the official patch cc30b.exe and, on Yes, extracts it into folder, sets
' Windows 98 compatibility on it, backs up the executable at cc3Path, runs the patch to completion
' and reads the resulting version. Each step reports to MainForm's status list and to LogHelper. A
' failure in extraction, backup or the patch run closes MainForm and returns before any later
' step. Whether or not patching ran, the uninstaller at uninstallPath then gets the same
' compatibility setting.
Imports System.IO
Imports System.Windows.Forms
Imports System.Diagnostics

Module PatchModule

    ' ===============================
    '   MICROSOFT OFFICIAL PATCH
    ' ===============================
    Public Sub DoPatch(folder As String, cc3Path As String, uninstallPath As String)

        ' Only a Yes answer enters the patch path; No drops to the Else branch and goes straight
        ' to the uninstaller step.
        If MessageBox.Show(
            "Would you like to apply the official Microsoft patch (cc30b.exe)?" & vbCrLf & vbCrLf &
            "If you are unsure, we recommend choosing Yes." & vbCrLf &
            "Re-applying the patch is safe and will not harm your installation.",
            "Apply Patch?",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question
        ) = DialogResult.Yes Then

            MainForm.AddStatus("Preparing to apply official Microsoft patch...")
            LogHelper.Write("User chose to apply the official patch.")

            ' Extract patch
            If Not PatchHelper.ExtractOfficialPatch(folder) Then

                ' ExtractOfficialPatch returning False stops everything here, before any backup or
                ' patch run, so the executable at cc3Path has not been touched by this routine.
                MainForm.AddStatus("Patch aborted: failed to extract cc30b.exe.")
                LogHelper.Write("Patch aborted: failed to extract cc30b.exe.")

                MainForm.Close()
                Exit Sub
            End If

            ' The patch is expected at folder\cc30b.exe, the same folder handed to the extractor.
            Dim patchExe As String = Path.Combine(folder, "cc30b.exe")
            MainForm.AddStatus("Extracted cc30b.exe successfully.")
            LogHelper.Write("Extracted cc30b.exe successfully.")

            ' Apply compatibility mode to cc30b.exe before running it
            MainForm.AddStatus("Applying Windows 98 compatibility mode to cc30b.exe...")
            LogHelper.Write("Applying Windows 98 compatibility mode to cc30b.exe...")
            ' The patch executable gets the same compatibility call that the uninstaller receives
            ' at the end of this routine.
            CompatibilityHelper.ApplyUninstallCompatibility(patchExe)
            MainForm.AddStatus("Compatibility mode applied to cc30b.exe.")
            LogHelper.Write("Compatibility mode applied to cc30b.exe.")

            ' ---------------------------------------------------------
            ' BACKUP CC3.EXE BEFORE PATCHING
            ' ---------------------------------------------------------
            Dim backupPath As String = Path.Combine(folder, "CC3.exe.bak")

            MainForm.AddStatus("Backing up CC3.exe > CC3.exe.bak")

            ' The backup is taken before the patch runs, so the unpatched executable survives a
            ' failed patch; a copy failure aborts rather than patching without a backup.
            Try
                ' An earlier backup is kept, so a rerun never replaces the original CC3.exe with an
                ' already patched one.
                If Not File.Exists(backupPath) Then File.Copy(cc3Path, backupPath)
                MainForm.AddStatus("Backup created: CC3.exe.bak")
                LogHelper.Write("Backup created: CC3.exe.bak")
            Catch ex As Exception
                MessageBox.Show("Unable to create a backup of CC3.exe. The updater will now exit.")
                LogHelper.Write("Backup creation failed. Updater aborted.")

                MainForm.Close()
                Exit Sub
            End Try
            ' ---------------------------------------------------------

            ' Run patch
            MainForm.AddStatus("Running official Microsoft patch...")
            LogHelper.Write("Running official Microsoft patch...")

            ' Any exception from starting the process, and the exception thrown for a non-zero
            ' exit code, land in the Catch, which logs ex.Message and closes the form.
            Try
                Using p As New Process()
                    p.StartInfo.FileName = patchExe
                    p.StartInfo.WorkingDirectory = folder

                    ' Start and WaitForExit block until the patch exits; an exit code other than 0
                    ' counts as a failed patch.
                    p.Start()
                    p.WaitForExit()
                    If p.ExitCode <> 0 Then Throw New Exception("cc30b.exe exited with code " & p.ExitCode & ".")
                End Using

                MainForm.AddStatus("Official patch completed successfully.")
                LogHelper.Write("Official patch completed successfully.")

            Catch ex As Exception
                MainForm.AddStatus("Patch failed.")
                LogHelper.Write("Official patch failed: " & ex.Message)

                MainForm.Close()
                Exit Sub
            End Try

            ' Recheck version after patch
            Dim postVersion As String = VersionHelper.GetCC3Version(cc3Path)
            MainForm.AddStatus($"Post‑patch version detected: {postVersion}")
            LogHelper.Write($"Post‑patch version detected: {postVersion}")

        Else
            MainForm.AddStatus("User skipped patching.")
            LogHelper.Write("User skipped patching.")
        End If

        ' ---------------------------------------------------------
        ' APPLY COMPATIBILITY MODE TO UNINSTALL
        ' ---------------------------------------------------------
        MessageBox.Show("Applying Windows 98 compatibility mode to uninstal.exe.")
        MainForm.AddStatus("Applying Windows 98 compatibility mode to uninstal.exe.")
        LogHelper.Write("Applying Windows 98 compatibility mode to uninstal.exe.")
        ' Runs on both branches, so the uninstaller gets compatibility mode even when patching was
        ' skipped.
        CompatibilityHelper.ApplyUninstallCompatibility(uninstallPath)
    End Sub

End Module
