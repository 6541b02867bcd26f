' Extracts the patcher executable embedded in this assembly into a target folder. It returns True
' on success or when the file is already there, and False after showing a message on any failure.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO

Module PatchHelper
    Private Const ResourceName As String = "CCIIICompatibilityUpdater.cc30b.exe"

    Public Function ExtractOfficialPatch(ByVal targetFolder As String) As Boolean
        Try
            Dim patchPath As String = Path.Combine(targetFolder, "cc30b.exe")
            ' An existing cc30b.exe is kept as it is and is not compared with the embedded copy.
            If File.Exists(patchPath) Then Return True

            Dim asm As System.Reflection.Assembly = GetType(PatchHelper).Assembly
            Using stream As Stream = asm.GetManifestResourceStream(ResourceName)
                If stream Is Nothing Then
                    MessageBox.Show("The embedded patcher could not be found in the application resources.")
                    Return False
                End If

                ' Creates the file or truncates an existing one.
                Using fileStream As New FileStream(patchPath, FileMode.Create, FileAccess.Write)
                    stream.CopyTo(fileStream)
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("The updater was unable to extract the official patcher.")
            Return False
        End Try
    End Function
End Module
