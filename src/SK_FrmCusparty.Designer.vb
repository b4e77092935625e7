<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class SK_FrmCusparty
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'The tick pictures the grids show (Sk_ModCusparty): Image1/Image2 clear/ticked box, Image3/Image4 clear/picked option.
        Image1.Image = TickImage(False, ButtonState.Normal)
        Image2.Image = TickImage(False, ButtonState.Checked)
        Image3.Image = TickImage(True, ButtonState.Normal)
        Image4.Image = TickImage(True, ButtonState.Checked)
    End Sub
    Friend WithEvents MSHFlexGrid1 As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
    Friend WithEvents MSHFlexGrid2 As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
    Friend WithEvents MSHFlexGrid3 As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
    Friend WithEvents MSHFlexGrid4 As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblShowStatus As System.Windows.Forms.Label
    Friend WithEvents LblGrid1 As System.Windows.Forms.Label
    Friend WithEvents LblGrid2 As System.Windows.Forms.Label
    Friend WithEvents LblGrid3 As System.Windows.Forms.Label
    Friend WithEvents LblGrid4 As System.Windows.Forms.Label
    Friend WithEvents LblShowAction As System.Windows.Forms.Label
    Friend WithEvents Grid1Action As System.Windows.Forms.Label
    Friend WithEvents Grid1Col As System.Windows.Forms.Label
    Friend WithEvents Grid1Show As System.Windows.Forms.Label
    Friend WithEvents Grid2Action As System.Windows.Forms.Label
    Friend WithEvents Grid2Col As System.Windows.Forms.Label
    Friend WithEvents Grid2Show As System.Windows.Forms.Label
    Friend WithEvents Grid3Action As System.Windows.Forms.Label
    Friend WithEvents Grid3Col As System.Windows.Forms.Label
    Friend WithEvents Grid3Show As System.Windows.Forms.Label
    Friend WithEvents Grid4Action As System.Windows.Forms.Label
    Friend WithEvents Grid4Col As System.Windows.Forms.Label
    Friend WithEvents Grid4Show As System.Windows.Forms.Label
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents Check1 As System.Windows.Forms.CheckBox
    Friend WithEvents Check2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbCheckReject As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAccept As System.Windows.Forms.Button
    Friend WithEvents cmdReject As System.Windows.Forms.Button
    Friend WithEvents Image1 As System.Windows.Forms.PictureBox
    Friend WithEvents Image2 As System.Windows.Forms.PictureBox
    Friend WithEvents Image3 As System.Windows.Forms.PictureBox
    Friend WithEvents Image4 As System.Windows.Forms.PictureBox
    'Per grid (index 0..3), the settings Sk_LoadCusparty passes on: editable columns and validation.
    Friend lblEditableCol() As System.Windows.Forms.Label
    Friend lblValidationRequiredFlx() As System.Windows.Forms.Label
    Friend lblValidationCriteria() As System.Windows.Forms.Label
    Friend lblInputValidationCriteria() As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MSHFlexGrid1 = New AxMSHierarchicalFlexGridLib.AxMSHFlexGrid()
        Me.MSHFlexGrid2 = New AxMSHierarchicalFlexGridLib.AxMSHFlexGrid()
        Me.MSHFlexGrid3 = New AxMSHierarchicalFlexGridLib.AxMSHFlexGrid()
        Me.MSHFlexGrid4 = New AxMSHierarchicalFlexGridLib.AxMSHFlexGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblShowStatus = New System.Windows.Forms.Label()
        Me.LblGrid1 = New System.Windows.Forms.Label()
        Me.LblGrid2 = New System.Windows.Forms.Label()
        Me.LblGrid3 = New System.Windows.Forms.Label()
        Me.LblGrid4 = New System.Windows.Forms.Label()
        Me.LblShowAction = New System.Windows.Forms.Label()
        Me.Grid1Action = New System.Windows.Forms.Label()
        Me.Grid1Col = New System.Windows.Forms.Label()
        Me.Grid1Show = New System.Windows.Forms.Label()
        Me.Grid2Action = New System.Windows.Forms.Label()
        Me.Grid2Col = New System.Windows.Forms.Label()
        Me.Grid2Show = New System.Windows.Forms.Label()
        Me.Grid3Action = New System.Windows.Forms.Label()
        Me.Grid3Col = New System.Windows.Forms.Label()
        Me.Grid3Show = New System.Windows.Forms.Label()
        Me.Grid4Action = New System.Windows.Forms.Label()
        Me.Grid4Col = New System.Windows.Forms.Label()
        Me.Grid4Show = New System.Windows.Forms.Label()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.Check1 = New System.Windows.Forms.CheckBox()
        Me.Check2 = New System.Windows.Forms.CheckBox()
        Me.cbCheckReject = New System.Windows.Forms.CheckBox()
        Me.cmdAccept = New System.Windows.Forms.Button()
        Me.cmdReject = New System.Windows.Forms.Button()
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.Image2 = New System.Windows.Forms.PictureBox()
        Me.Image3 = New System.Windows.Forms.PictureBox()
        Me.Image4 = New System.Windows.Forms.PictureBox()
        Me.lblEditableCol = New System.Windows.Forms.Label() {New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label()}
        Me.lblValidationRequiredFlx = New System.Windows.Forms.Label() {New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label()}
        Me.lblValidationCriteria = New System.Windows.Forms.Label() {New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label()}
        Me.lblInputValidationCriteria = New System.Windows.Forms.Label() {New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label()}
        Me.SuspendLayout()
        '
        'MSHFlexGrid1
        '
        Me.MSHFlexGrid1.Location = New System.Drawing.Point(5, 26)
        Me.MSHFlexGrid1.Name = "MSHFlexGrid1"
        Me.MSHFlexGrid1.Size = New System.Drawing.Size(265, 193)
        Me.MSHFlexGrid1.TabIndex = 0
        Me.MSHFlexGrid1.Visible = False
        '
        'MSHFlexGrid2
        '
        Me.MSHFlexGrid2.Location = New System.Drawing.Point(273, 26)
        Me.MSHFlexGrid2.Name = "MSHFlexGrid2"
        Me.MSHFlexGrid2.Size = New System.Drawing.Size(265, 193)
        Me.MSHFlexGrid2.TabIndex = 1
        Me.MSHFlexGrid2.Visible = False
        '
        'MSHFlexGrid3
        '
        Me.MSHFlexGrid3.Location = New System.Drawing.Point(5, 222)
        Me.MSHFlexGrid3.Name = "MSHFlexGrid3"
        Me.MSHFlexGrid3.Size = New System.Drawing.Size(265, 117)
        Me.MSHFlexGrid3.TabIndex = 2
        Me.MSHFlexGrid3.Visible = False
        '
        'MSHFlexGrid4
        '
        Me.MSHFlexGrid4.Location = New System.Drawing.Point(273, 222)
        Me.MSHFlexGrid4.Name = "MSHFlexGrid4"
        Me.MSHFlexGrid4.Size = New System.Drawing.Size(265, 117)
        Me.MSHFlexGrid4.TabIndex = 3
        Me.MSHFlexGrid4.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(533, 18)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Select The Range"
        '
        'Label2
        '
        Me.Label2.Visible = False
        Me.Label2.Location = New System.Drawing.Point(5, 347)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = ""
        '
        'Text1
        '
        Me.Text1.Visible = False
        Me.Text1.Location = New System.Drawing.Point(110, 344)
        Me.Text1.Name = "Text1"
        Me.Text1.Size = New System.Drawing.Size(150, 20)
        Me.Text1.TabIndex = 6
        '
        'Check1
        '
        Me.Check1.Visible = False
        Me.Check1.Location = New System.Drawing.Point(270, 346)
        Me.Check1.Name = "Check1"
        Me.Check1.Size = New System.Drawing.Size(125, 17)
        Me.Check1.TabIndex = 7
        Me.Check1.Text = ""
        '
        'cmdAccept
        '
        Me.cmdAccept.Location = New System.Drawing.Point(400, 342)
        Me.cmdAccept.Name = "cmdAccept"
        Me.cmdAccept.Size = New System.Drawing.Size(66, 25)
        Me.cmdAccept.TabIndex = 8
        Me.cmdAccept.Text = "&Accept"
        '
        'cmdReject
        '
        Me.cmdReject.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdReject.Location = New System.Drawing.Point(472, 342)
        Me.cmdReject.Name = "cmdReject"
        Me.cmdReject.Size = New System.Drawing.Size(66, 25)
        Me.cmdReject.TabIndex = 9
        Me.cmdReject.Text = "&Reject"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(5, 370)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(533, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = ""
        '
        'lblShowStatus
        '
        Me.lblShowStatus.Location = New System.Drawing.Point(5, 392)
        Me.lblShowStatus.Name = "lblShowStatus"
        Me.lblShowStatus.Size = New System.Drawing.Size(533, 80)
        Me.lblShowStatus.TabIndex = 11
        Me.lblShowStatus.Text = ""
        '
        'Hidden: what Sk_LoadCusparty keeps for the grids (queries, actions, choices)
        '
        Me.LblGrid1.Name = "LblGrid1"
        Me.LblGrid1.Visible = False
        Me.LblGrid2.Name = "LblGrid2"
        Me.LblGrid2.Visible = False
        Me.LblGrid3.Name = "LblGrid3"
        Me.LblGrid3.Visible = False
        Me.LblGrid4.Name = "LblGrid4"
        Me.LblGrid4.Visible = False
        Me.LblShowAction.Name = "LblShowAction"
        Me.LblShowAction.Visible = False
        Me.Grid1Action.Name = "Grid1Action"
        Me.Grid1Action.Visible = False
        Me.Grid1Col.Name = "Grid1Col"
        Me.Grid1Col.Visible = False
        Me.Grid1Show.Name = "Grid1Show"
        Me.Grid1Show.Visible = False
        Me.Grid2Action.Name = "Grid2Action"
        Me.Grid2Action.Visible = False
        Me.Grid2Col.Name = "Grid2Col"
        Me.Grid2Col.Visible = False
        Me.Grid2Show.Name = "Grid2Show"
        Me.Grid2Show.Visible = False
        Me.Grid3Action.Name = "Grid3Action"
        Me.Grid3Action.Visible = False
        Me.Grid3Col.Name = "Grid3Col"
        Me.Grid3Col.Visible = False
        Me.Grid3Show.Name = "Grid3Show"
        Me.Grid3Show.Visible = False
        Me.Grid4Action.Name = "Grid4Action"
        Me.Grid4Action.Visible = False
        Me.Grid4Col.Name = "Grid4Col"
        Me.Grid4Col.Visible = False
        Me.Grid4Show.Name = "Grid4Show"
        Me.Grid4Show.Visible = False
        Me.Check2.Name = "Check2"
        Me.Check2.Visible = False
        Me.cbCheckReject.Name = "cbCheckReject"
        Me.cbCheckReject.Visible = False
        Me.Image1.Name = "Image1"
        Me.Image1.Visible = False
        Me.Image2.Name = "Image2"
        Me.Image2.Visible = False
        Me.Image3.Name = "Image3"
        Me.Image3.Visible = False
        Me.Image4.Name = "Image4"
        Me.Image4.Visible = False
        '
        'SK_FrmCusparty
        '
        Me.AcceptButton = Me.cmdAccept
        Me.CancelButton = Me.cmdReject
        Me.ClientSize = New System.Drawing.Size(544, 396)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.MSHFlexGrid1, Me.MSHFlexGrid2, Me.MSHFlexGrid3, Me.MSHFlexGrid4, Me.Label1, Me.Label2, Me.Text1, Me.Check1, Me.cmdAccept, Me.cmdReject, Me.Label5, Me.lblShowStatus, Me.LblGrid1, Me.LblGrid2, Me.LblGrid3, Me.LblGrid4, Me.LblShowAction, Me.Grid1Action, Me.Grid1Col, Me.Grid1Show, Me.Grid2Action, Me.Grid2Col, Me.Grid2Show, Me.Grid3Action, Me.Grid3Col, Me.Grid3Show, Me.Grid4Action, Me.Grid4Col, Me.Grid4Show, Me.Check2, Me.cbCheckReject, Me.Image1, Me.Image2, Me.Image3, Me.Image4})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SK_FrmCusparty"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
