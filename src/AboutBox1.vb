Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Title and version come from the assembly attributes set in the project file.
        Me.Text = "About " & My.Application.Info.Title
        LabelTitle.Text = My.Application.Info.Title & "  Version " & My.Application.Info.Version.ToString()
    End Sub

End Class
