Imports System.IO

Module LogHelper
    ''' <summary>
    ''' A per-user location fixed when the module is first used, independent of the program folder.
    ''' </summary>
    Private ReadOnly logDirectory As String =
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                     "CCIIICompatibilityUpdater")
    Private ReadOnly logPath As String =
        Path.Combine(logDirectory, "update.log")

    ''' <summary>
    ''' Writes a message to the updater log file.
    ''' </summary>
    Public Sub Write(message As String)
        Try
            ' CreateDirectory does nothing if the folder already exists.
            Directory.CreateDirectory(logDirectory) ' Ensure folder exists
            ' Local time with a 24-hour clock; each entry is one line.
            Dim entry As String = $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {message}{Environment.NewLine}"
            ' Creates the file if needed; entries from every run accumulate.
            File.AppendAllText(logPath, entry)
        Catch ex As Exception
            ' Fail silently - logging should never crash the updater
        End Try
    End Sub
End Module
