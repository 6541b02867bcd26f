<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        MenuStrip1 = New MenuStrip()
        FileToolStripMenuItem = New ToolStripMenuItem()
        ExitToolStripMenuItem = New ToolStripMenuItem()
        HelpToolStripMenuItem = New ToolStripMenuItem()
        AboutToolStripMenuItem = New ToolStripMenuItem()
        ReadmeToolStripMenuItem = New ToolStripMenuItem()
        PictureBox1 = New PictureBox()
        PictureBox2 = New PictureBox()
        btnBegin = New Button()
        txtStatus = New TextBox()
        Label1 = New Label()
        btnExit = New Button()
        MenuStrip1.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        CType(PictureBox2, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Items.AddRange(New ToolStripItem() {FileToolStripMenuItem, HelpToolStripMenuItem})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New Size(852, 24)
        MenuStrip1.TabIndex = 0
        MenuStrip1.Text = "MenuStrip1"
        ' 
        ' FileToolStripMenuItem
        ' 
        FileToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ExitToolStripMenuItem})
        FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        FileToolStripMenuItem.Size = New Size(37, 20)
        FileToolStripMenuItem.Text = "File"
        ' 
        ' ExitToolStripMenuItem
        ' 
        ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        ExitToolStripMenuItem.Size = New Size(92, 22)
        ExitToolStripMenuItem.Text = "Exit"
        ' 
        ' HelpToolStripMenuItem
        ' 
        HelpToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {AboutToolStripMenuItem, ReadmeToolStripMenuItem})
        HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        HelpToolStripMenuItem.Size = New Size(44, 20)
        HelpToolStripMenuItem.Text = "Help"
        ' 
        ' AboutToolStripMenuItem
        ' 
        AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        AboutToolStripMenuItem.Size = New Size(117, 22)
        AboutToolStripMenuItem.Text = "About"
        ' 
        ' ReadmeToolStripMenuItem
        ' 
        ReadmeToolStripMenuItem.Name = "ReadmeToolStripMenuItem"
        ReadmeToolStripMenuItem.Size = New Size(117, 22)
        ReadmeToolStripMenuItem.Text = "Readme"
        ' 
        ' PictureBox1
        ' 
        PictureBox1.BackgroundImageLayout = ImageLayout.None
        PictureBox1.Image = My.Resources.Resources.CC3
        PictureBox1.Location = New Point(0, 68)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(358, 424)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 1
        PictureBox1.TabStop = False
        ' 
        ' PictureBox2
        ' 
        PictureBox2.BorderStyle = BorderStyle.FixedSingle
        PictureBox2.Image = My.Resources.Resources.Bar2
        PictureBox2.Location = New Point(0, 27)
        PictureBox2.Name = "PictureBox2"
        PictureBox2.Size = New Size(852, 44)
        PictureBox2.TabIndex = 2
        PictureBox2.TabStop = False
        ' 
        ' btnBegin
        ' 
        btnBegin.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        btnBegin.Location = New Point(380, 108)
        btnBegin.Name = "btnBegin"
        btnBegin.Size = New Size(349, 23)
        btnBegin.TabIndex = 3
        btnBegin.Text = "Begin Update"
        btnBegin.UseVisualStyleBackColor = True
        ' 
        ' txtStatus
        ' 
        txtStatus.BackColor = Color.FromArgb(CByte(78), CByte(26), CByte(26))
        txtStatus.BorderStyle = BorderStyle.None
        txtStatus.Font = New Font("Segoe UI", 11F)
        txtStatus.ForeColor = Color.White
        txtStatus.Location = New Point(380, 147)
        txtStatus.Multiline = True
        txtStatus.Name = "txtStatus"
        txtStatus.ReadOnly = True
        txtStatus.ScrollBars = ScrollBars.Vertical
        txtStatus.Size = New Size(453, 332)
        txtStatus.TabIndex = 4
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        Label1.ForeColor = Color.PeachPuff
        Label1.Location = New Point(380, 81)
        Label1.Name = "Label1"
        Label1.Size = New Size(457, 15)
        Label1.TabIndex = 5
        Label1.Text = "If you're unsure what this updater does, open Help → Readme before continuing."
        ' 
        ' btnExit
        ' 
        btnExit.Location = New Point(745, 108)
        btnExit.Name = "btnExit"
        btnExit.Size = New Size(88, 23)
        btnExit.TabIndex = 6
        btnExit.Text = "Exit"
        btnExit.UseVisualStyleBackColor = True
        ' 
        ' MainForm
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(78), CByte(26), CByte(26))
        ClientSize = New Size(852, 491)
        Controls.Add(btnExit)
        Controls.Add(Label1)
        Controls.Add(txtStatus)
        Controls.Add(btnBegin)
        Controls.Add(PictureBox2)
        Controls.Add(PictureBox1)
        Controls.Add(MenuStrip1)
        FormBorderStyle = FormBorderStyle.None
        MainMenuStrip = MenuStrip1
        Name = "MainForm"
        StartPosition = FormStartPosition.CenterScreen
        Text = "CCIII Compatibility Updater"
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox2, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReadmeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents btnBegin As Button
    Friend WithEvents txtStatus As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnExit As Button
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem

End Class
