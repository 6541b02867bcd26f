' Stand-in for a Windows 10 host. Mono reports Unix and the kernel's version, so the updater
' refuses to run; this launcher runs the updater built beside it in a new application domain, with
' the updater's .exe.config, that reports Windows 10's version (10.0.19045, the platform kept Unix
' so that Mono's Windows Forms keeps its X11 driver).
' Usage, from inside the game folder: mono path/to/Win10Host.exe
Imports System.IO
Imports System.Reflection

Module Win10Host
    Sub Main(args As String())
        Dim updater As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CCIIICompatibilityUpdater.exe")
        Dim setup As New AppDomainSetup() With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .ConfigurationFile = updater & ".config"}
        Dim domain As AppDomain = AppDomain.CreateDomain("Windows 10", Nothing, setup)
        domain.DoCallBack(AddressOf ReportWindows10)
        domain.ExecuteAssembly(updater, args)
    End Sub

    Private Sub ReportWindows10()
        GetType(Environment).GetField("os", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(
            Nothing, New OperatingSystem(Environment.OSVersion.Platform, New Version(10, 0, 19045)))
    End Sub
End Module
