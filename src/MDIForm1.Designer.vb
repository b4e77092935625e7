<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class MDIForm1
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents mnusaleinsertims As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusaleexporttotxt As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusaleexportinvoice As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusaleimportinvoice As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnupurexit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusale As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDIForm1))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnusale = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnusaleinsertims = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewPatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnusaleexporttotxt = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnusaleexportinvoice = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnusaleimportinvoice = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnupurexit = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssUser = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssRegNo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssPrj = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainMenu1.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnusale})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(1261, 24)
        Me.MainMenu1.TabIndex = 1
        '
        'mnusale
        '
        Me.mnusale.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnusaleinsertims, Me.NewPatchToolStripMenuItem, Me.mnusaleexporttotxt, Me.mnusaleexportinvoice, Me.mnusaleimportinvoice, Me.ToolStripMenuItem1, Me.mnupurexit})
        Me.mnusale.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnusale.Name = "mnusale"
        Me.mnusale.Size = New System.Drawing.Size(55, 20)
        Me.mnusale.Text = "&Import"
        '
        'mnusaleinsertims
        '
        Me.mnusaleinsertims.Name = "mnusaleinsertims"
        Me.mnusaleinsertims.Size = New System.Drawing.Size(216, 22)
        Me.mnusaleinsertims.Text = "Insert Data (DBF File)"
        '
        'NewPatchToolStripMenuItem
        '
        Me.NewPatchToolStripMenuItem.Name = "NewPatchToolStripMenuItem"
        Me.NewPatchToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.NewPatchToolStripMenuItem.Text = "New Patch"
        '
        'mnusaleexporttotxt
        '
        Me.mnusaleexporttotxt.Name = "mnusaleexporttotxt"
        Me.mnusaleexporttotxt.Size = New System.Drawing.Size(216, 22)
        Me.mnusaleexporttotxt.Text = "Export Data to Txt File"
        Me.mnusaleexporttotxt.Visible = False
        '
        'mnusaleexportinvoice
        '
        Me.mnusaleexportinvoice.Name = "mnusaleexportinvoice"
        Me.mnusaleexportinvoice.Size = New System.Drawing.Size(216, 22)
        Me.mnusaleexportinvoice.Text = "Export Invoice"
        Me.mnusaleexportinvoice.Visible = False
        '
        'mnusaleimportinvoice
        '
        Me.mnusaleimportinvoice.Name = "mnusaleimportinvoice"
        Me.mnusaleimportinvoice.Size = New System.Drawing.Size(216, 22)
        Me.mnusaleimportinvoice.Text = "Import Invoice to Purchase"
        Me.mnusaleimportinvoice.Visible = False
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(216, 22)
        Me.ToolStripMenuItem1.Text = "Upload File And Settings"
        '
        'mnupurexit
        '
        Me.mnupurexit.Name = "mnupurexit"
        Me.mnupurexit.Size = New System.Drawing.Size(216, 22)
        Me.mnupurexit.Text = "&Exit"
        '
        'StatusStrip
        '
        Me.StatusStrip.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel6, Me.tssUser, Me.ToolStripStatusLabel1, Me.tssRegNo, Me.ToolStripStatusLabel3, Me.tssPrj})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 565)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(1261, 22)
        Me.StatusStrip.TabIndex = 8
        Me.StatusStrip.Text = "StatusStrip"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(0, 17)
        '
        'tssUser
        '
        Me.tssUser.ForeColor = System.Drawing.Color.Black
        Me.tssUser.Name = "tssUser"
        Me.tssUser.Size = New System.Drawing.Size(39, 17)
        Me.tssUser.Text = "Status"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel1.Text = "|"
        '
        'tssRegNo
        '
        Me.tssRegNo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tssRegNo.ForeColor = System.Drawing.Color.Black
        Me.tssRegNo.Name = "tssRegNo"
        Me.tssRegNo.Size = New System.Drawing.Size(151, 17)
        Me.tssRegNo.Text = "Reg No: Not Registered"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel3.Text = "|"
        '
        'tssPrj
        '
        Me.tssPrj.Name = "tssPrj"
        Me.tssPrj.Size = New System.Drawing.Size(13, 17)
        Me.tssPrj.Text = ".."
        '
        'MDIForm1
        '
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.BackgroundImage = Global.PmsPatch.My.Resources.Resources.pms_logo3
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1261, 587)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, -3)
        Me.Name = "MDIForm1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PMS"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NewPatchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents StatusStrip As StatusStrip
    Friend WithEvents ToolStripStatusLabel2 As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel6 As ToolStripStatusLabel
    Friend WithEvents tssUser As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents tssRegNo As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As ToolStripStatusLabel
    Friend WithEvents tssPrj As ToolStripStatusLabel
#End Region
End Class
