<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutBox1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        LabelTitle = New Label()
        OKButton = New Button()
        SuspendLayout()
        ' 
        ' LabelTitle
        ' 
        LabelTitle.AutoSize = True
        LabelTitle.Location = New Point(12, 20)
        LabelTitle.Name = "LabelTitle"
        ' 
        ' OKButton
        ' 
        OKButton.DialogResult = DialogResult.OK
        OKButton.Location = New Point(187, 60)
        OKButton.Name = "OKButton"
        OKButton.Size = New Size(75, 23)
        OKButton.Text = "OK"
        ' 
        ' AboutBox1
        ' 
        AcceptButton = OKButton
        ClientSize = New Size(274, 95)
        Controls.Add(OKButton)
        Controls.Add(LabelTitle)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "AboutBox1"
        StartPosition = FormStartPosition.CenterParent
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents LabelTitle As Label
    Friend WithEvents OKButton As Button

End Class
