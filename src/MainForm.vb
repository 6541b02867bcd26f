' Runs a Windows Forms updater for a Close Combat III install on Windows 10 or 11: it checks the
' system and the game folder, patches non-GOG installs, offers a DirectDraw wrapper, and writes a
' readme and license file next to the game. btnBegin_Click disables the form and calls DoUpdate,
' which runs its steps in a fixed order and ends on the first failed check by closing the window.
' Each step reports through AddStatus into txtStatus and through LogHelper. The final summary is
' built by filtering txtStatus lines, so the wording of status messages decides what it lists and
' whether it reports errors.
Imports System.Reflection
Imports System.IO

Public Class MainForm


    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Pairs with the closing marker written in MainForm_FormClosing, so each session is
        ' bracketed in the log.
        LogHelper.Write("----- New Update Session Started -----")
        txtStatus.Clear()
    End Sub

    ''' <summary>
    ''' Called only from btnBegin_Click, whose Try reports any exception thrown here; an early
    ''' Return after Me.Close skips every later step, including the summary.
    ''' </summary>
    Private Sub DoUpdate()
        ' OS Validation
        If Not SystemHelper.IsWindows10Or11() Then
            MessageBox.Show("This updater is only required for Windows 10 or Windows 11 systems. The application will now close.")
            LogHelper.Write("OS validation failed. Unsupported Windows version.")
            Me.Close()
            Return
        End If

        AddStatus("OS validation passed: Windows 10/11 detected.")
        LogHelper.Write("OS validation passed: Windows 10/11 detected.")

        ' CC3.exe detection
        AddStatus("Checking valid Updater location")
        ' The process's working directory is used, so all checks and all written files target
        ' wherever the updater was started from.
        Dim folder As String = Environment.CurrentDirectory
        Dim cc3Path As String = IO.Path.Combine(folder, "CC3.exe")
        Dim uninstPath As String = IO.Path.Combine(folder, "uninstal.exe")
        Dim uninstPathGOG As String = IO.Path.Combine(folder, "unins000.exe")
        ' A folder holding both uninstallers counts as GOG, so patching is skipped even though a
        ' CD uninstaller exists.
        Dim isGOG As Boolean = IO.File.Exists(uninstPathGOG)
        Dim isCDinstall As Boolean = IO.File.Exists(uninstPath)

        If Not IO.File.Exists(cc3Path) Then
            MessageBox.Show("CC3.exe was not found in this folder. Please place the updater in your Close Combat III installation folder.")
            LogHelper.Write("CC3.exe missing. Updater aborted.")
            Me.Close()
            Return
        End If

        If Not isGOG AndAlso Not isCDinstall Then
            MessageBox.Show("No valid Close Combat III uninstaller was found. This does not appear to be a valid installation.")
            LogHelper.Write("No valid uninstaller found. Updater aborted.")
            Me.Close()
            Return
        End If

        ' When DoPatch runs, isGOG is False, so the check above means isCDinstall is True and this
        ' is always uninstal.exe.
        Dim uninstPathToUse As String = If(isCDinstall, uninstPath, uninstPathGOG)

        AddStatus("CC3.exe found in installation folder.")
        LogHelper.Write("CC3.exe found in installation folder.")

        ' CC3.exe version detection
        AddStatus("Checking CC3.exe version...")
        ' The version is only shown and logged; no step below branches on it, and "Detected" lines
        ' are dropped from the summary.
        Dim cc3Version As String = VersionHelper.GetCC3Version(cc3Path)
        AddStatus($"Detected CC3.exe version: {cc3Version}")
        LogHelper.Write($"Detected CC3.exe version: {cc3Version}")

        ' PatchModule execution only if not a GOG version
        If Not isGOG Then
        PatchModule.DoPatch(folder, cc3Path, uninstPathToUse)
        ' An abort in DoPatch closes the form; the update ends there.
        If IsDisposed Then Return
    Else
        AddStatus("GOG release detected — skipping patching and compatibility steps.")
        LogHelper.Write("GOG release detected. PatchModule skipped.")
    End If

    AddStatus("Checking for DirectDraw wrapper...")
    LogHelper.Write("Checking for DirectDraw wrapper...")

        Dim ddrawPath As String = Path.Combine(folder, "ddraw.dll")
        Dim ddrawIniPath As String = Path.Combine(folder, "ddraw.ini")

        ' The prompt appears if either file is missing; only both together count as an installed
        ' wrapper.
        If Not File.Exists(ddrawPath) OrElse Not File.Exists(ddrawIniPath) Then
            Dim result = MessageBox.Show("Would you like to install the DirectDraw Compatibility Wrapper (ddraw.dll)?" & vbCrLf & vbCrLf & "CCIII is unlikely to run on Windows 10/11 without a DirectDraw Wrapper.", "Install DirectDraw Wrapper?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If result = DialogResult.Yes Then
            Dim success = DirectDrawHelper.InstallWrapper(folder)
                If success Then
                AddStatus("DirectDraw wrapper installed successfully.")
                    LogHelper.Write("DirectDraw wrapper installed successfully.")
                Else
                    ' Ending in "failed." makes ShowFinalSummaryFromStatus report that the update
                    ' completed with errors.
                    AddStatus("DirectDraw wrapper installation failed.")
                    LogHelper.Write("DirectDraw wrapper installation failed.")
                End If
            Else
            AddStatus("User skipped DirectDraw wrapper installation.")
            LogHelper.Write("User skipped DirectDraw wrapper installation.")
        End If
    Else
        AddStatus("DirectDraw wrapper already present.")
        LogHelper.Write("DirectDraw wrapper already present.")
    End If

    ' Deploy Readme
    LogHelper.Write("Deploying Readme to CCIII folder...")
    ' cc3Path was combined from folder, so this directory is the same folder; an exception here
    ' skips the license and summary steps.
    DeployReadmeHelper.DeployReadmeToFolder(Path.GetDirectoryName(cc3Path))
    LogHelper.Write("Readme deployed successfully.")

    ' Final step - Deploy DirectDraw MIT License
    DeployDdrawLicense(folder)
    AddStatus("DirectDraw MIT License deployed.")
    LogHelper.Write("DirectDraw MIT License deployed.")


    ' Runs before "Update completed." is added, so that line never appears in the summary.
    ShowFinalSummaryFromStatus() ' Display the final summary

    AddStatus("Update completed.")
        LogHelper.Write("Update completed.")

    End Sub

   

    ''' <summary>
    ''' FileMode.Create overwrites an existing license file. If the resource name doesn't match,
    ''' GetManifestResourceStream returns Nothing and CopyTo throws, which btnBegin_Click reports.
    ''' </summary>
    Public Sub DeployDdrawLicense(targetFolder As String)
        Dim destPath As String = Path.Combine(targetFolder, "DDRAW MIT License.txt")

        Using resourceStream As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("CCIIICompatibilityUpdater.DDRAW MIT License.txt")

            Using fileStream As New FileStream(destPath, FileMode.Create, FileAccess.Write)
                resourceStream.CopyTo(fileStream)
            End Using
        End Using
    End Sub

    Private Sub ShowFinalSummaryFromStatus()
        ' Reads back everything AddStatus wrote this session, starting with "Starting update...".
        Dim allLines = txtStatus.Lines.ToList()

        ' 1. Keep only the meaningful status lines
        Dim summaryLines = allLines.Where(Function(line) Not String.IsNullOrWhiteSpace(line)) _
                                   .Where(Function(line) Not line.StartsWith("Checking") _
                                                       AndAlso Not line.StartsWith("Detected") _
                                                       AndAlso Not line.StartsWith("Preparing") _
                                                       AndAlso Not line.StartsWith("Running") _
                                                       AndAlso Not line.StartsWith("Post‑patch") _
                                                       AndAlso Not line.StartsWith("Applying Windows 98 compatibility mode to cc30b.exe")) _
                                   .ToList()

        ' 2. Build the summary message
        Dim summary As New System.Text.StringBuilder()
        ' Any kept line ending in "failed." switches the headline; for example "DirectDraw wrapper
        ' installation failed." gives "completed with errors", while "DirectDraw wrapper installed
        ' successfully." leaves it successful.
        summary.AppendLine(If(summaryLines.Any(Function(line) line.EndsWith("failed.")), "The update completed with errors.", "The update completed successfully."))
        summary.AppendLine()

        ' Progress lines such as "Checking for DirectDraw wrapper..." were filtered out above, so
        ' only outcome lines get bullets.
        For Each line In summaryLines
            summary.AppendLine("• " & line)
        Next

        summary.AppendLine()
        summary.AppendLine("You may now close this updater or launch the game normally.")

        ' 3. Show the summary
        MessageBox.Show(summary.ToString(), "Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Function LoadEmbeddedReadme() As String
        ' The name must match the manifest resource exactly; a mismatch gives Nothing and the
        ' StreamReader constructor throws.
        Using stream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(
        "CCIIICompatibilityUpdater.CC3Updater_Readme.txt")
            Using reader As New IO.StreamReader(stream)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Private Sub ShowReadme()
        Dim readmeText As String = LoadEmbeddedReadme()
        ' Built fresh on each call and shown modally, so the main form waits until it is closed.
        Dim readmeForm As New Form() With {.Text = "CC3 Updater Readme"}
        readmeForm.Width = 700
        readmeForm.Height = 800

        Dim txtReadme As New TextBox() With {
           .Multiline = True,
           .ReadOnly = True,
           .ScrollBars = ScrollBars.Vertical,
           .Dock = DockStyle.Fill,
           .Font = New Font("Consolas", 10)
       }

        txtReadme.Text = readmeText

        ' Together with clearing ActiveControl, this opens the text unselected with the caret at
        ' the top.
        txtReadme.SelectionStart = 0
        txtReadme.SelectionLength = 0
        readmeForm.Controls.Add(txtReadme)
        readmeForm.ActiveControl = Nothing
        readmeForm.ShowDialog()
    End Sub

    ' Mono ignores Close on a disabled form, and btnBegin_Click disables it while the update runs;
    ' enabling it first lets a refusal or an abort close the window there as on Windows.
    Public Shadows Sub Close()
        ' Shadows hides rather than overrides, so only calls made through a MainForm reference,
        ' such as Me.Close in this class, take this path.
        Me.Enabled = True
        MyBase.Close()
    End Sub

    Sub AddStatus(message As String)
        ' Each message becomes one line of txtStatus.Lines, which ShowFinalSummaryFromStatus
        ' filters later.
        txtStatus.AppendText(message & Environment.NewLine)
        ' Moving the caret to the end and scrolling keeps the newest message visible.
        txtStatus.SelectionStart = txtStatus.TextLength
        txtStatus.ScrollToCaret()
    End Sub

    Private Sub btnBegin_Click(sender As Object, e As EventArgs) Handles btnBegin.Click
        ' Blocks a second click while DoUpdate runs on the UI thread.
        Me.Enabled = False
        AddStatus("Starting update...")
        LogHelper.Write("Updater launched.")

        ' A step that throws, such as writing into a write-protected game folder, is reported and
        ' the form is enabled again.
        Try
            ' Message boxes inside DoUpdate still open while the form is disabled, because they
            ' are separate modal windows.
            DoUpdate()
        Catch ex As Exception
            MessageBox.Show("The update could not be completed: " & ex.Message)
            LogHelper.Write("Update failed: " & ex.Message)
        End Try

        ' Reached after success, a caught exception, or an early return from DoUpdate.
        Me.Enabled = True
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ReadmeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReadmeToolStripMenuItem.Click
        ShowReadme()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Raised for every close route: Exit menu, Exit button, and the Close calls in DoUpdate.
        LogHelper.Write("----- Update Session Closed -----")
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ' Shown modally; AboutBox1 is used through its default instance.
        AboutBox1.ShowDialog()
    End Sub
End Class
