Imports System.IO

Module DeployReadmeHelper
    ' Embedded resource name (assembly-qualified with default namespace)
    Private Const ResourceName As String = "CCIIICompatibilityUpdater.CC3Updater_Readme.txt"

    ' Filename to write into the user's CC3 folder
    Private Const OutputFileName As String = "CC3Updater_Readme.txt"

    ''' <summary>
    ''' Throws when the resource is absent instead of returning an empty string, so callers never
    ''' deploy a blank readme.
    ''' </summary>
    Public Function LoadEmbeddedReadme() As String
        ' Loads the embedded readme as raw text.
        Dim asm = System.Reflection.Assembly.GetExecutingAssembly()
        ' The name must match exactly, including the default-namespace prefix, or this returns
        ' Nothing.
        Using stream = asm.GetManifestResourceStream(ResourceName)
            If stream Is Nothing Then
                Throw New FileNotFoundException("Embedded Readme resource not found: " & ResourceName)
            End If
            Using reader As New StreamReader(stream)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Public Sub DeployReadmeToFolder(targetFolder As String)
        ' Writes the embedded readme into the given folder as plain text.
        Dim content = LoadEmbeddedReadme()
        Dim outPath = Path.Combine(targetFolder, OutputFileName)
        ' Overwrites any readme already in the folder; the text is written as UTF-8 without a byte
        ' order mark.
        File.WriteAllText(outPath, content)
    End Sub
End Module
