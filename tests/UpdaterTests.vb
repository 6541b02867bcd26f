Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports CCIIICompatibilityUpdater

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the updater's default MainForm as a user would, each test on a UI thread of its own, in
''' a temporary game folder that is the current directory. Message boxes and dialogs are answered
''' by the test.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Handle on Environment's private static "os" field; SetWindows10 writes through it to change
    ''' the version Environment.OSVersion reports inside this process.
    ''' </summary>
    Private Shared ReadOnly OsField As FieldInfo = GetType(Environment).GetField("os", BindingFlags.NonPublic Or BindingFlags.Static)
    ''' <summary>
    ''' Read when the shared fields are initialised, before any test has written the field, so it
    ''' holds the real platform and version that Dispose puts back.
    ''' </summary>
    Private Shared ReadOnly MonoOs As OperatingSystem = Environment.OSVersion
    ''' <summary>
    ''' A single folder shared by every test, so the log keeps growing across tests; logStart and
    ''' NewLog isolate each test's part of it.
    ''' </summary>
    Private Shared ReadOnly DataHome As String = Path.Combine(Path.GetTempPath(), "updater-tests-data")
    ''' <summary>
    ''' Compatibility layers are values under this key, each named by an executable's full path; the
    ''' tests expect the value "WIN98" for files the updater marks.
    ''' </summary>
    Private Const LayersKey As String = "Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers"

    ''' <summary>
    ''' Field initialisers run before the constructor body, so this captures the directory from
    ''' before the constructor switches into the game folder.
    ''' </summary>
    Private ReadOnly startDirectory As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A fresh folder per test instance ("N" gives 32 hex digits without hyphens); Dispose matches
    ''' registry value names by this path as a prefix.
    ''' </summary>
    Private ReadOnly game As String = Path.Combine(Path.GetTempPath(), "cc3-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly logStart As Integer
    ' Captions of the message boxes and dialogs that opened, in order.
    Private ReadOnly shown As New List(Of String)

    ''' <summary>
    ''' Runs once, before the first test instance is built, so the variable is already set when
    ''' updater code first resolves the log folder.
    ''' </summary>
    Shared Sub New()
        ' The log lives under LocalApplicationData, which Mono takes from XDG_DATA_HOME.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", DataHome)
    End Sub

    ''' <summary>
    ''' The steps run in order: create the folder, make it current, report Windows 10, then measure
    ''' the log, so the log length excludes anything this test writes.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(game)
        Environment.CurrentDirectory = game
        SetWindows10(True)
        ' When no log exists yet, LogText returns an empty string and logStart is 0.
        logStart = LogText().Length
    End Sub

    ''' <summary>
    ''' Undoes the constructor and removes the layer entries the updater wrote for files in this
    ''' test's folder, leaving other registry values alone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SetWindows10(False)
        Environment.CurrentDirectory = startDirectory
        ' Recursive, so it also removes the folders some tests create where a file is expected.
        Directory.Delete(game, True)
        Using key = Registry.CurrentUser.OpenSubKey(LayersKey, True)
            ' If the Layers key is missing, the empty array stands in for the names, so
            ' DeleteValue is only reached when key is not Nothing.
            For Each name In If(key?.GetValueNames(), {}).Where(Function(n) n.StartsWith(game))
                key.DeleteValue(name)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Only the version changes, to 10.0.19045; the platform stays as Mono reports it. Passing
    ''' False restores the captured original object.
    ''' </summary>
    Private Shared Sub SetWindows10(win10 As Boolean)
        OsField.SetValue(Nothing, If(win10, New OperatingSystem(MonoOs.Platform, New Version(10, 0, 19045)), MonoOs))
    End Sub

    Private Shared Function LogText() As String
        Dim logPath = Path.Combine(DataHome, "CCIIICompatibilityUpdater", "update.log")
        ' A missing log reads as an empty string rather than throwing.
        Return If(File.Exists(logPath), File.ReadAllText(logPath), "")
    End Function

    ' What the log gained during this test.
    Private Function NewLog() As String
        ' Relies on the log only growing during a test; if it were shorter than logStart,
        ' Substring would throw.
        Return LogText().Substring(logStart)
    End Function

    Private Sub MakeGame(ParamArray files As String())
        ' File.Copy does not overwrite, so naming the same file twice throws.
        For Each name In files
            ' A copy of the updater stands in for CC3.exe: it carries a version resource.
            File.Copy(GetType(MainForm).Assembly.Location, Path.Combine(game, name))
        Next
    End Sub

    ''' <summary>
    ''' Runs work on a new UI thread; every modal form that opens meanwhile is recorded and handed to
    ''' answer, which closes it. answer must not throw: it runs inside the form's message loop.
    ''' </summary>
    Private Sub OnUiThread(work As Action, answer As Action(Of Form))
        ' Set on the UI thread and rethrown on the test thread after Join, so an exception in work
        ' fails the test instead of being lost; the original becomes InnerException.
        Dim failure As Exception = Nothing
        Dim ui As New Thread(
            Sub()
                ' A Windows Forms timer ticks through the UI thread's message loop, so it keeps
                ' firing while a modal dialog's own loop blocks work; that is how dialogs get
                ' answered.
                Using timer As New Windows.Forms.Timer() With {.Interval = 50}
                    AddHandler timer.Tick,
                        Sub()
                            ' ToList takes a snapshot because answer closes forms, which changes
                            ' OpenForms. Forms opened with Show are not modal and are never
                            ' answered; a dialog still open at the next tick is recorded again.
                            For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                                shown.Add(dialog.Text)
                                answer(dialog)
                            Next
                        End Sub
                    ' Started before work so ticks arrive as soon as work opens its first dialog;
                    ' the Using disposes the timer once work returns.
                    timer.Start()
                    Try
                        work()
                    Catch ex As Exception
                        failure = ex
                    End Try
                End Using
            End Sub)
        ' Windows Forms dialogs need a single-threaded apartment, and the state must be set before
        ' Start.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ' Blocks until work and every dialog it opened have finished.
        ui.Join()
        If failure IsNot Nothing Then Throw New TargetInvocationException(failure)
    End Sub

    ''' <summary>
    ''' Shows the default MainForm, clicks Begin Update and answers the patch and wrapper questions;
    ''' every other message box gets OK. Returns the status box text and whether the form closed.
    ''' </summary>
    Private Function BeginUpdate(patch As DialogResult, wrapper As DialogResult) As (Status As String, Closed As Boolean)
        ' Assigned on the UI thread and read only after OnUiThread has joined it.
        Dim result As (Status As String, Closed As Boolean) = Nothing
        OnUiThread(
            Sub()
                Dim form = ShowMainForm()
                ' The whole update, including its dialogs, runs synchronously inside this click.
                form.btnBegin.PerformClick()
                ' IsDisposed is read before the test's own Close; it is true only when the updater
                ' closed the form itself.
                result = (form.txtStatus.Text, form.IsDisposed)
                form.Close()
            End Sub,
            Sub(dialog)
                ' Setting DialogResult on a modal form closes it and makes ShowDialog return that
                ' value. Anything else, including boxes with an empty caption, gets OK.
                Select Case dialog.Text
                    Case "Apply Patch?" : dialog.DialogResult = patch
                    Case "Install DirectDraw Wrapper?" : dialog.DialogResult = wrapper
                    Case Else : dialog.DialogResult = DialogResult.OK
                End Select
            End Sub)
        Return result
    End Function

    Private Shared Function ShowMainForm() As MainForm
        ' The My.Forms default instance is kept per thread and recreated after disposal, so each
        ' test thread gets a fresh MainForm.
        Dim form = CCIIICompatibilityUpdater.My.MyProject.Forms.MainForm
        form.Show()
        Return form
    End Function

    Private Function Win98(file As String) As Object
        Using key = Registry.CurrentUser.OpenSubKey(LayersKey)
            ' Returns Nothing when either the key or the value is absent, which the Null
            ' assertions rely on.
            Return key?.GetValue(Path.Combine(game, file))
        End Using
    End Function

    <Fact>
    Public Sub DiscInstall_PatchesInstallsWrapperAndDropsReadmeAndLicence()
        ' uninstal.exe is the file that makes the updater treat the folder as a disc install and
        ' offer the patch.
        MakeGame("CC3.exe", "uninstal.exe")

        Dim run = BeginUpdate(DialogResult.Yes, DialogResult.Yes)

        For Each name In {"cc30b.exe", "CC3.exe.bak", "ddraw.dll", "ddraw.ini", "CC3Updater_Readme.txt", "DDRAW MIT License.txt"}
            Assert.True(File.Exists(Path.Combine(game, name)), name)
        Next
        Assert.Equal("WIN98", Win98("uninstal.exe"))
        Assert.Equal("WIN98", Win98("cc30b.exe"))
        Assert.Contains("Detected CC3.exe version: 1.0.0.0", run.Status)
        Assert.Contains("Official patch completed successfully.", run.Status)
        Assert.EndsWith("Update completed." & Environment.NewLine, run.Status)
        ' The empty caption is the message box shown between the patch question and the wrapper
        ' question.
        Assert.Equal({"Apply Patch?", "", "Install DirectDraw Wrapper?", "Update Complete"}, shown)
        Assert.False(run.Closed)
    End Sub

    <Fact>
    Public Sub Start_OpensTheDefaultMainForm_AndFileExitOrExitButtonClosesIt()
        Dim started As MainForm = Nothing
        Dim windows As Form() = Nothing
        Dim images As Size() = Nothing
        Dim startedIsDefault, exitButtonClosed As Boolean
        OnUiThread(
            Sub()
                ' The program's own start: the application framework creates the main form.
                Dim app As New CCIIICompatibilityUpdater.My.MyApplication()
                ' app.Run blocks in its message loop, so the inspection has to run from a tick
                ' inside it; Stop on the first tick makes it run once.
                Dim look As New Windows.Forms.Timer() With {.Interval = 100}
                AddHandler look.Tick,
                    Sub()
                        look.Stop()
                        windows = Application.OpenForms.Cast(Of Form)().ToArray()
                        started = CType(windows(0), MainForm)
                        startedIsDefault = started Is CCIIICompatibilityUpdater.My.MyProject.Forms.MainForm
                        images = {started.PictureBox2.Image.Size, started.PictureBox1.Image.Size}
                        ' Closing through the menu ends the message loop, so app.Run returns.
                        started.ExitToolStripMenuItem.PerformClick()
                    End Sub
                look.Start()
                app.Run(New String() {})

                ' The default instance was disposed when Run ended, so this is a new form.
                Dim again = ShowMainForm()
                again.btnExit.PerformClick()
                exitButtonClosed = again.IsDisposed
            End Sub, Nothing)

        Assert.Single(windows)
        Assert.True(startedIsDefault)
        Assert.Equal({New Size(852, 44), New Size(358, 424)}, images)
        Assert.True(started.IsDisposed)
        Assert.True(exitButtonClosed)
        Dim log = NewLog()
        Assert.Contains("----- New Update Session Started -----", log)
        ' Each of the two forms logs one closing marker; splitting on the marker and subtracting
        ' one counts its occurrences, here 2.
        Assert.Equal(2, log.Split({"----- Update Session Closed -----"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub HelpReadme_ShowsTheReadme()
        Dim text As String = Nothing
        OnUiThread(
            Sub()
                Dim form = ShowMainForm()
                form.ReadmeToolStripMenuItem.PerformClick()
                form.Close()
            End Sub,
            Sub(dialog)
                ' Takes the first text box's text, or Nothing if the dialog has none.
                text = dialog.Controls.OfType(Of TextBox)().FirstOrDefault()?.Text
                dialog.Close()
            End Sub)

        Assert.Equal({"CC3 Updater Readme"}, shown)
        Assert.Contains("Begin Update", text)
    End Sub

    <Fact>
    Public Sub HelpAbout_OpensAndClosesWithOK()
        OnUiThread(
            Sub()
                Dim form = ShowMainForm()
                form.AboutToolStripMenuItem.PerformClick()
                form.Close()
            End Sub,
            Sub(dialog) CType(dialog, AboutBox1).OKButton.PerformClick())

        Assert.Single(shown)
        Assert.StartsWith("About ", shown(0))
    End Sub

    <Fact>
    Public Sub GogInstall_SkipsPatching()
        MakeGame("CC3.exe", "unins000.exe")

        Dim run = BeginUpdate(DialogResult.Yes, DialogResult.Yes)

        Assert.DoesNotContain("Apply Patch?", shown)
        Assert.False(File.Exists(Path.Combine(game, "cc30b.exe")))
        Assert.False(File.Exists(Path.Combine(game, "CC3.exe.bak")))
        Assert.Null(Win98("unins000.exe"))
        For Each name In {"ddraw.dll", "ddraw.ini", "CC3Updater_Readme.txt", "DDRAW MIT License.txt"}
            Assert.True(File.Exists(Path.Combine(game, name)), name)
        Next
        Assert.Contains("GOG release detected", run.Status)
        Assert.EndsWith("Update completed." & Environment.NewLine, run.Status)
    End Sub

    <Theory>
    <InlineData(False, "CC3.exe uninstal.exe", "OS validation failed. Unsupported Windows version.")>
    <InlineData(True, "uninstal.exe", "CC3.exe missing. Updater aborted.")>
    <InlineData(True, "CC3.exe", "No valid uninstaller found. Updater aborted.")>
    Public Sub Refusals_ShowTheirMessageAndCloseTheWindow(win10 As Boolean, files As String, logged As String)
        MakeGame(files.Split(" "c))
        ' The constructor already reported Windows 10; False brings back Mono's real version, so
        ' the first row fails the OS check.
        SetWindows10(win10)

        Dim run = BeginUpdate(DialogResult.Yes, DialogResult.Yes)

        Assert.True(run.Closed)
        ' One message box with an empty caption and no question dialog: each refusal stops before
        ' anything is offered.
        Assert.Equal({""}, shown)
        Assert.Contains(logged, NewLog())
        ' Refusals write nothing, so the folder holds only the files MakeGame created.
        Assert.Equal(files.Split(" "c).Length, Directory.GetFiles(game).Length)
    End Sub

    <Fact>
    Public Sub PatchAbort_ClosesTheWindowAndEndsTheUpdate()
        MakeGame("CC3.exe", "uninstal.exe")
        ' A folder in cc30b.exe's place makes the extraction fail.
        Directory.CreateDirectory(Path.Combine(game, "cc30b.exe"))

        Dim run = BeginUpdate(DialogResult.Yes, DialogResult.Yes)

        Assert.True(run.Closed)
        Assert.Equal({"Apply Patch?", ""}, shown)
        Assert.Contains("Patch aborted: failed to extract cc30b.exe.", NewLog())
        Assert.False(File.Exists(Path.Combine(game, "CC3.exe.bak")))
        Assert.False(File.Exists(Path.Combine(game, "CC3Updater_Readme.txt")))
        Assert.Null(Win98("uninstal.exe"))
    End Sub

    <Fact>
    Public Sub WriteFailure_IsReported_AndTheWindowStaysOpen()
        MakeGame("CC3.exe", "unins000.exe")
        ' A folder in the readme's place makes writing it fail, as in a write-protected folder.
        Directory.CreateDirectory(Path.Combine(game, "CC3Updater_Readme.txt"))

        ' unins000.exe means patching is skipped, so only the wrapper question is asked and
        ' declined; the readme write fails afterwards.
        Dim run = BeginUpdate(DialogResult.Yes, DialogResult.No)

        Assert.False(run.Closed)
        Assert.Equal({"Install DirectDraw Wrapper?", ""}, shown)
        Assert.Contains("Update failed: ", NewLog())
        Assert.DoesNotContain("Update completed.", run.Status)
    End Sub

    <Fact>
    Public Sub PatchAndWrapperDeclined_AreSkipped_TheRestStillRuns()
        MakeGame("CC3.exe", "uninstal.exe")

        Dim run = BeginUpdate(DialogResult.No, DialogResult.No)

        For Each name In {"cc30b.exe", "CC3.exe.bak", "ddraw.dll", "ddraw.ini"}
            Assert.False(File.Exists(Path.Combine(game, name)), name)
        Next
        Assert.Equal("WIN98", Win98("uninstal.exe"))
        Assert.True(File.Exists(Path.Combine(game, "CC3Updater_Readme.txt")))
        Assert.True(File.Exists(Path.Combine(game, "DDRAW MIT License.txt")))
        Assert.Contains("User skipped patching.", run.Status)
        Assert.Contains("User skipped DirectDraw wrapper installation.", run.Status)
        Assert.EndsWith("Update completed." & Environment.NewLine, run.Status)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Wrapper_IsOfferedAndWrittenUnlessBothFilesArePresent(iniPresent As Boolean)
        ' The dll already exists with known content. With the ini present as well, the wrapper is
        ' not offered and the dll stays "mine"; without it, the wrapper is offered, accepted and
        ' the dll is overwritten.
        MakeGame("CC3.exe", "unins000.exe")
        Dim dll = Path.Combine(game, "ddraw.dll")
        File.WriteAllText(dll, "mine")
        If iniPresent Then File.WriteAllText(Path.Combine(game, "ddraw.ini"), "mine")

        Dim run = BeginUpdate(DialogResult.Yes, DialogResult.Yes)

        Assert.Equal(Not iniPresent, shown.Contains("Install DirectDraw Wrapper?"))
        Assert.Equal(iniPresent, File.ReadAllText(dll) = "mine")
        Assert.True(File.Exists(Path.Combine(game, "ddraw.ini")))
        Assert.Equal(iniPresent, run.Status.Contains("DirectDraw wrapper already present."))
    End Sub
End Class
