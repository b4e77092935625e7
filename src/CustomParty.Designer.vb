<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CustomParty
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents List2 As System.Windows.Forms.ListBox
    Friend WithEvents List3 As System.Windows.Forms.ListBox
    Friend WithEvents List4 As System.Windows.Forms.ListBox
    Friend WithEvents Command1 As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.List2 = New System.Windows.Forms.ListBox()
        Me.List3 = New System.Windows.Forms.ListBox()
        Me.List4 = New System.Windows.Forms.ListBox()
        Me.Command1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'List1
        '
        Me.List1.Location = New System.Drawing.Point(8, 8)
        Me.List1.Name = "List1"
        Me.List1.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.List1.Size = New System.Drawing.Size(200, 173)
        Me.List1.TabIndex = 0
        '
        'List2
        '
        Me.List2.Location = New System.Drawing.Point(214, 8)
        Me.List2.Name = "List2"
        Me.List2.Size = New System.Drawing.Size(200, 173)
        Me.List2.TabIndex = 1
        '
        'List3
        '
        Me.List3.Location = New System.Drawing.Point(8, 187)
        Me.List3.Name = "List3"
        Me.List3.Size = New System.Drawing.Size(200, 173)
        Me.List3.TabIndex = 2
        '
        'List4
        '
        Me.List4.Location = New System.Drawing.Point(214, 187)
        Me.List4.Name = "List4"
        Me.List4.Size = New System.Drawing.Size(200, 173)
        Me.List4.TabIndex = 3
        '
        'Command1
        '
        Me.Command1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Command1.Location = New System.Drawing.Point(166, 370)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(90, 27)
        Me.Command1.TabIndex = 4
        Me.Command1.Text = "&OK"
        '
        'CustomParty
        '
        Me.AcceptButton = Me.Command1
        Me.ClientSize = New System.Drawing.Size(422, 405)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.List2)
        Me.Controls.Add(Me.List3)
        Me.Controls.Add(Me.List4)
        Me.Controls.Add(Me.Command1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CustomParty"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Company"
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
