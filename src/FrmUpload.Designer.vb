<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUpload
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmUpload))
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnAccept = New System.Windows.Forms.Button()
        Me.pnlSettingGrid = New System.Windows.Forms.Panel()
        Me.txtSearchCompany = New System.Windows.Forms.TextBox()
        Me.dgvCompanyList = New System.Windows.Forms.DataGridView()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pnlSetting = New System.Windows.Forms.Panel()
        Me.lblSaleUrl = New System.Windows.Forms.Label()
        Me.lblPurchaseUrl = New System.Windows.Forms.Label()
        Me.txtSaleUrl = New System.Windows.Forms.TextBox()
        Me.txtPurchaseUrl = New System.Windows.Forms.TextBox()
        Me.lblStockUrl = New System.Windows.Forms.Label()
        Me.txtStockUrl = New System.Windows.Forms.TextBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.lblSettingName = New System.Windows.Forms.Label()
        Me.txtSettingName = New System.Windows.Forms.TextBox()
        Me.lnkSaveSettings = New System.Windows.Forms.LinkLabel()
        Me.Cb_AutoReport = New System.Windows.Forms.CheckBox()
        Me.clbDataAccordingVendor = New System.Windows.Forms.CheckedListBox()
        Me.cbVendorName = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rdbCompanyWise = New System.Windows.Forms.RadioButton()
        Me.rdbAll = New System.Windows.Forms.RadioButton()
        Me.optFortnightly = New System.Windows.Forms.RadioButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnuploadAccept = New System.Windows.Forms.Button()
        Me.txtIMSHostName = New System.Windows.Forms.TextBox()
        Me.optHalfYearly = New System.Windows.Forms.RadioButton()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.optQuarterly = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.optMonthly = New System.Windows.Forms.RadioButton()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.optWeekly = New System.Windows.Forms.RadioButton()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.optDaily = New System.Windows.Forms.RadioButton()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblAccepted = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.pnlSettingGrid.SuspendLayout()
        CType(Me.dgvCompanyList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSetting.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 29)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 18)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Manual Upload File"
        '
        'TextBox4
        '
        Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox4.Location = New System.Drawing.Point(9, 55)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(359, 24)
        Me.TextBox4.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Location = New System.Drawing.Point(374, 55)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(33, 24)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "..."
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Location = New System.Drawing.Point(9, 170)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(194, 26)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "&Upload File"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(463, 600)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 32)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "&Close"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'OFD
        '
        Me.OFD.Filter = "Zip File|*.zip"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 224)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 18)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "File"
        Me.Label5.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(11, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1274, 582)
        Me.TabControl1.TabIndex = 10
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.White
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TextBox4)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 30)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1266, 548)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Upload File"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label12.Font = New System.Drawing.Font("Arial Narrow", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 95)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(450, 20)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Note: If Upload Failed Any How, This Tool Can Be Used For Force Uplaod."
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.White
        Me.TabPage2.Controls.Add(Me.btnAccept)
        Me.TabPage2.Controls.Add(Me.pnlSettingGrid)
        Me.TabPage2.Controls.Add(Me.pnlSetting)
        Me.TabPage2.Location = New System.Drawing.Point(4, 30)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1266, 548)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Settings"
        '
        'btnAccept
        '
        Me.btnAccept.BackColor = System.Drawing.SystemColors.Control
        Me.btnAccept.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAccept.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAccept.Location = New System.Drawing.Point(404, 520)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(100, 25)
        Me.btnAccept.TabIndex = 18
        Me.btnAccept.Text = "&Accept"
        Me.btnAccept.UseVisualStyleBackColor = False
        Me.btnAccept.Visible = False
        '
        'pnlSettingGrid
        '
        Me.pnlSettingGrid.Controls.Add(Me.txtSearchCompany)
        Me.pnlSettingGrid.Controls.Add(Me.dgvCompanyList)
        Me.pnlSettingGrid.Controls.Add(Me.Label10)
        Me.pnlSettingGrid.Location = New System.Drawing.Point(1, 270)
        Me.pnlSettingGrid.Name = "pnlSettingGrid"
        Me.pnlSettingGrid.Size = New System.Drawing.Size(932, 246)
        Me.pnlSettingGrid.TabIndex = 16
        '
        'txtSearchCompany
        '
        Me.txtSearchCompany.Location = New System.Drawing.Point(406, 2)
        Me.txtSearchCompany.MaxLength = 200
        Me.txtSearchCompany.Name = "txtSearchCompany"
        Me.txtSearchCompany.Size = New System.Drawing.Size(219, 24)
        Me.txtSearchCompany.TabIndex = 16
        '
        'dgvCompanyList
        '
        Me.dgvCompanyList.AllowUserToAddRows = False
        Me.dgvCompanyList.AllowUserToDeleteRows = False
        Me.dgvCompanyList.BackgroundColor = System.Drawing.Color.White
        Me.dgvCompanyList.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvCompanyList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvCompanyList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvCompanyList.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvCompanyList.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnF2
        Me.dgvCompanyList.EnableHeadersVisualStyles = False
        Me.dgvCompanyList.GridColor = System.Drawing.Color.Black
        Me.dgvCompanyList.Location = New System.Drawing.Point(1, 28)
        Me.dgvCompanyList.Name = "dgvCompanyList"
        Me.dgvCompanyList.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvCompanyList.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvCompanyList.RowHeadersVisible = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Blue
        Me.dgvCompanyList.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvCompanyList.Size = New System.Drawing.Size(931, 214)
        Me.dgvCompanyList.TabIndex = 15
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(187, 2)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(212, 18)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Default Company List && Setting"
        '
        'pnlSetting
        '
        Me.pnlSetting.Controls.Add(Me.lblSaleUrl)
        Me.pnlSetting.Controls.Add(Me.lblPurchaseUrl)
        Me.pnlSetting.Controls.Add(Me.txtSaleUrl)
        Me.pnlSetting.Controls.Add(Me.txtPurchaseUrl)
        Me.pnlSetting.Controls.Add(Me.lblStockUrl)
        Me.pnlSetting.Controls.Add(Me.txtStockUrl)
        Me.pnlSetting.Controls.Add(Me.lblReportName)
        Me.pnlSetting.Controls.Add(Me.txtReportName)
        Me.pnlSetting.Controls.Add(Me.lblSettingName)
        Me.pnlSetting.Controls.Add(Me.txtSettingName)
        Me.pnlSetting.Controls.Add(Me.lnkSaveSettings)
        Me.pnlSetting.Controls.Add(Me.Cb_AutoReport)
        Me.pnlSetting.Controls.Add(Me.clbDataAccordingVendor)
        Me.pnlSetting.Controls.Add(Me.cbVendorName)
        Me.pnlSetting.Controls.Add(Me.Label15)
        Me.pnlSetting.Controls.Add(Me.Panel1)
        Me.pnlSetting.Controls.Add(Me.Panel2)
        Me.pnlSetting.Controls.Add(Me.optFortnightly)
        Me.pnlSetting.Controls.Add(Me.Label13)
        Me.pnlSetting.Controls.Add(Me.Label1)
        Me.pnlSetting.Controls.Add(Me.BtnuploadAccept)
        Me.pnlSetting.Controls.Add(Me.txtIMSHostName)
        Me.pnlSetting.Controls.Add(Me.optHalfYearly)
        Me.pnlSetting.Controls.Add(Me.TextBox1)
        Me.pnlSetting.Controls.Add(Me.optQuarterly)
        Me.pnlSetting.Controls.Add(Me.Label2)
        Me.pnlSetting.Controls.Add(Me.optMonthly)
        Me.pnlSetting.Controls.Add(Me.TextBox2)
        Me.pnlSetting.Controls.Add(Me.optWeekly)
        Me.pnlSetting.Controls.Add(Me.lblDate)
        Me.pnlSetting.Controls.Add(Me.Label9)
        Me.pnlSetting.Controls.Add(Me.Label8)
        Me.pnlSetting.Controls.Add(Me.Label3)
        Me.pnlSetting.Controls.Add(Me.optDaily)
        Me.pnlSetting.Controls.Add(Me.TextBox3)
        Me.pnlSetting.Controls.Add(Me.TextBox5)
        Me.pnlSetting.Controls.Add(Me.Label6)
        Me.pnlSetting.Controls.Add(Me.Label7)
        Me.pnlSetting.Location = New System.Drawing.Point(0, 3)
        Me.pnlSetting.Name = "pnlSetting"
        Me.pnlSetting.Size = New System.Drawing.Size(1267, 262)
        Me.pnlSetting.TabIndex = 15
        '
        'lblSaleUrl
        '
        Me.lblSaleUrl.AutoSize = True
        Me.lblSaleUrl.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSaleUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSaleUrl.Location = New System.Drawing.Point(713, 9)
        Me.lblSaleUrl.Name = "lblSaleUrl"
        Me.lblSaleUrl.Size = New System.Drawing.Size(60, 18)
        Me.lblSaleUrl.TabIndex = 47
        Me.lblSaleUrl.Text = "Sale Url"
        '
        'lblPurchaseUrl
        '
        Me.lblPurchaseUrl.AutoSize = True
        Me.lblPurchaseUrl.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblPurchaseUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPurchaseUrl.Location = New System.Drawing.Point(713, 37)
        Me.lblPurchaseUrl.Name = "lblPurchaseUrl"
        Me.lblPurchaseUrl.Size = New System.Drawing.Size(94, 18)
        Me.lblPurchaseUrl.TabIndex = 48
        Me.lblPurchaseUrl.Text = "Purchase Url"
        '
        'txtSaleUrl
        '
        Me.txtSaleUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSaleUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSaleUrl.Location = New System.Drawing.Point(807, 7)
        Me.txtSaleUrl.Name = "txtSaleUrl"
        Me.txtSaleUrl.Size = New System.Drawing.Size(456, 24)
        Me.txtSaleUrl.TabIndex = 49
        '
        'txtPurchaseUrl
        '
        Me.txtPurchaseUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPurchaseUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPurchaseUrl.Location = New System.Drawing.Point(807, 35)
        Me.txtPurchaseUrl.Name = "txtPurchaseUrl"
        Me.txtPurchaseUrl.Size = New System.Drawing.Size(456, 24)
        Me.txtPurchaseUrl.TabIndex = 50
        '
        'lblStockUrl
        '
        Me.lblStockUrl.AutoSize = True
        Me.lblStockUrl.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblStockUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStockUrl.Location = New System.Drawing.Point(713, 63)
        Me.lblStockUrl.Name = "lblStockUrl"
        Me.lblStockUrl.Size = New System.Drawing.Size(70, 18)
        Me.lblStockUrl.TabIndex = 51
        Me.lblStockUrl.Text = "Stock Url"
        '
        'txtStockUrl
        '
        Me.txtStockUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStockUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStockUrl.Location = New System.Drawing.Point(807, 61)
        Me.txtStockUrl.Name = "txtStockUrl"
        Me.txtStockUrl.Size = New System.Drawing.Size(456, 24)
        Me.txtStockUrl.TabIndex = 52
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.Location = New System.Drawing.Point(352, 156)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(97, 18)
        Me.lblReportName.TabIndex = 46
        Me.lblReportName.Text = "Report Name"
        '
        'txtReportName
        '
        Me.txtReportName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportName.Location = New System.Drawing.Point(461, 154)
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.Size = New System.Drawing.Size(248, 24)
        Me.txtReportName.TabIndex = 45
        '
        'lblSettingName
        '
        Me.lblSettingName.AutoSize = True
        Me.lblSettingName.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSettingName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSettingName.Location = New System.Drawing.Point(352, 130)
        Me.lblSettingName.Name = "lblSettingName"
        Me.lblSettingName.Size = New System.Drawing.Size(97, 18)
        Me.lblSettingName.TabIndex = 44
        Me.lblSettingName.Text = "Setting Name"
        '
        'txtSettingName
        '
        Me.txtSettingName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSettingName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSettingName.Location = New System.Drawing.Point(461, 128)
        Me.txtSettingName.Name = "txtSettingName"
        Me.txtSettingName.Size = New System.Drawing.Size(248, 24)
        Me.txtSettingName.TabIndex = 43
        '
        'lnkSaveSettings
        '
        Me.lnkSaveSettings.AutoSize = True
        Me.lnkSaveSettings.Location = New System.Drawing.Point(574, 184)
        Me.lnkSaveSettings.Name = "lnkSaveSettings"
        Me.lnkSaveSettings.Size = New System.Drawing.Size(90, 18)
        Me.lnkSaveSettings.TabIndex = 42
        Me.lnkSaveSettings.TabStop = True
        Me.lnkSaveSettings.Text = "Save Setting"
        '
        'Cb_AutoReport
        '
        Me.Cb_AutoReport.AutoSize = True
        Me.Cb_AutoReport.Location = New System.Drawing.Point(461, 181)
        Me.Cb_AutoReport.Name = "Cb_AutoReport"
        Me.Cb_AutoReport.Size = New System.Drawing.Size(106, 22)
        Me.Cb_AutoReport.TabIndex = 41
        Me.Cb_AutoReport.Text = "Auto Report"
        Me.Cb_AutoReport.UseVisualStyleBackColor = True
        '
        'clbDataAccordingVendor
        '
        Me.clbDataAccordingVendor.FormattingEnabled = True
        Me.clbDataAccordingVendor.Location = New System.Drawing.Point(462, 41)
        Me.clbDataAccordingVendor.Name = "clbDataAccordingVendor"
        Me.clbDataAccordingVendor.Size = New System.Drawing.Size(247, 80)
        Me.clbDataAccordingVendor.TabIndex = 40
        '
        'cbVendorName
        '
        Me.cbVendorName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbVendorName.FormattingEnabled = True
        Me.cbVendorName.Location = New System.Drawing.Point(461, 7)
        Me.cbVendorName.Name = "cbVendorName"
        Me.cbVendorName.Size = New System.Drawing.Size(248, 26)
        Me.cbVendorName.TabIndex = 39
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(352, 10)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(99, 18)
        Me.Label15.TabIndex = 38
        Me.Label15.Text = "Vendor Name"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Gray
        Me.Panel1.Location = New System.Drawing.Point(712, -5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1, 273)
        Me.Panel1.TabIndex = 16
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.rdbCompanyWise)
        Me.Panel2.Controls.Add(Me.rdbAll)
        Me.Panel2.Location = New System.Drawing.Point(504, 223)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(207, 36)
        Me.Panel2.TabIndex = 36
        '
        'rdbCompanyWise
        '
        Me.rdbCompanyWise.AutoSize = True
        Me.rdbCompanyWise.Location = New System.Drawing.Point(69, 6)
        Me.rdbCompanyWise.Name = "rdbCompanyWise"
        Me.rdbCompanyWise.Size = New System.Drawing.Size(128, 22)
        Me.rdbCompanyWise.TabIndex = 1
        Me.rdbCompanyWise.Text = "Company Wise"
        Me.rdbCompanyWise.UseVisualStyleBackColor = True
        '
        'rdbAll
        '
        Me.rdbAll.AutoSize = True
        Me.rdbAll.Checked = True
        Me.rdbAll.Location = New System.Drawing.Point(7, 6)
        Me.rdbAll.Name = "rdbAll"
        Me.rdbAll.Size = New System.Drawing.Size(41, 22)
        Me.rdbAll.TabIndex = 0
        Me.rdbAll.TabStop = True
        Me.rdbAll.Text = "All"
        Me.rdbAll.UseVisualStyleBackColor = True
        '
        'optFortnightly
        '
        Me.optFortnightly.AutoSize = True
        Me.optFortnightly.Cursor = System.Windows.Forms.Cursors.Hand
        Me.optFortnightly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optFortnightly.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFortnightly.Location = New System.Drawing.Point(173, 169)
        Me.optFortnightly.Name = "optFortnightly"
        Me.optFortnightly.Size = New System.Drawing.Size(79, 22)
        Me.optFortnightly.TabIndex = 35
        Me.optFortnightly.TabStop = True
        Me.optFortnightly.Text = "15 Days"
        Me.optFortnightly.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(5, 10)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(114, 18)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "IMS Host Name"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 18)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Devloper ID"
        '
        'BtnuploadAccept
        '
        Me.BtnuploadAccept.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BtnuploadAccept.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnuploadAccept.Location = New System.Drawing.Point(173, 224)
        Me.BtnuploadAccept.Name = "BtnuploadAccept"
        Me.BtnuploadAccept.Size = New System.Drawing.Size(178, 33)
        Me.BtnuploadAccept.TabIndex = 28
        Me.BtnuploadAccept.Text = "Update &Settings"
        Me.BtnuploadAccept.UseVisualStyleBackColor = False
        '
        'txtIMSHostName
        '
        Me.txtIMSHostName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtIMSHostName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIMSHostName.Location = New System.Drawing.Point(173, 8)
        Me.txtIMSHostName.Name = "txtIMSHostName"
        Me.txtIMSHostName.Size = New System.Drawing.Size(177, 24)
        Me.txtIMSHostName.TabIndex = 17
        '
        'optHalfYearly
        '
        Me.optHalfYearly.AutoSize = True
        Me.optHalfYearly.Cursor = System.Windows.Forms.Cursors.Hand
        Me.optHalfYearly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optHalfYearly.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optHalfYearly.Location = New System.Drawing.Point(254, 195)
        Me.optHalfYearly.Name = "optHalfYearly"
        Me.optHalfYearly.Size = New System.Drawing.Size(95, 22)
        Me.optHalfYearly.TabIndex = 33
        Me.optHalfYearly.TabStop = True
        Me.optHalfYearly.Text = "Half Yearly"
        Me.optHalfYearly.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(173, 36)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(177, 24)
        Me.TextBox1.TabIndex = 18
        '
        'optQuarterly
        '
        Me.optQuarterly.AutoSize = True
        Me.optQuarterly.Cursor = System.Windows.Forms.Cursors.Hand
        Me.optQuarterly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optQuarterly.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optQuarterly.Location = New System.Drawing.Point(173, 195)
        Me.optQuarterly.Name = "optQuarterly"
        Me.optQuarterly.Size = New System.Drawing.Size(85, 22)
        Me.optQuarterly.TabIndex = 32
        Me.optQuarterly.TabStop = True
        Me.optQuarterly.Text = "Quarterly"
        Me.optQuarterly.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 18)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "User ID"
        '
        'optMonthly
        '
        Me.optMonthly.AutoSize = True
        Me.optMonthly.Cursor = System.Windows.Forms.Cursors.Hand
        Me.optMonthly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optMonthly.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMonthly.Location = New System.Drawing.Point(254, 169)
        Me.optMonthly.Name = "optMonthly"
        Me.optMonthly.Size = New System.Drawing.Size(77, 22)
        Me.optMonthly.TabIndex = 31
        Me.optMonthly.TabStop = True
        Me.optMonthly.Text = "Monthly"
        Me.optMonthly.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(173, 62)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(177, 24)
        Me.TextBox2.TabIndex = 24
        '
        'optWeekly
        '
        Me.optWeekly.AutoSize = True
        Me.optWeekly.Cursor = System.Windows.Forms.Cursors.Hand
        Me.optWeekly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optWeekly.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optWeekly.Location = New System.Drawing.Point(254, 141)
        Me.optWeekly.Name = "optWeekly"
        Me.optWeekly.Size = New System.Drawing.Size(74, 22)
        Me.optWeekly.TabIndex = 34
        Me.optWeekly.TabStop = True
        Me.optWeekly.Text = "Weekly"
        Me.optWeekly.UseVisualStyleBackColor = True
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(1015, 222)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(87, 18)
        Me.lblDate.TabIndex = 21
        Me.lblDate.Text = "Not Found"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(1015, 173)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(160, 18)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Default Informations"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(1015, 202)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(138, 18)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Last Uploaded Date"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(5, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 18)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Password"
        '
        'optDaily
        '
        Me.optDaily.AutoSize = True
        Me.optDaily.Cursor = System.Windows.Forms.Cursors.Hand
        Me.optDaily.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optDaily.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDaily.Location = New System.Drawing.Point(173, 141)
        Me.optDaily.Name = "optDaily"
        Me.optDaily.Size = New System.Drawing.Size(57, 22)
        Me.optDaily.TabIndex = 30
        Me.optDaily.TabStop = True
        Me.optDaily.Text = "Daily"
        Me.optDaily.UseVisualStyleBackColor = True
        '
        'TextBox3
        '
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(173, 88)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(177, 24)
        Me.TextBox3.TabIndex = 25
        '
        'TextBox5
        '
        Me.TextBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox5.Location = New System.Drawing.Point(173, 115)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(178, 24)
        Me.TextBox5.TabIndex = 26
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(5, 117)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 18)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "Stokist Code"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(5, 141)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(162, 18)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Auto Upload Frequency"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label11.Font = New System.Drawing.Font("Arial Narrow", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(17, 600)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(365, 20)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Note: Setting Is Required For Conversion And Auto Upload"
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(590, 607)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(13, 13)
        Me.lblSource.TabIndex = 11
        Me.lblSource.Text = "0"
        Me.lblSource.Visible = False
        '
        'lblAccepted
        '
        Me.lblAccepted.AutoSize = True
        Me.lblAccepted.Location = New System.Drawing.Point(623, 607)
        Me.lblAccepted.Name = "lblAccepted"
        Me.lblAccepted.Size = New System.Drawing.Size(13, 13)
        Me.lblAccepted.TabIndex = 12
        Me.lblAccepted.Text = "0"
        Me.lblAccepted.Visible = False
        '
        'FrmUpload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1280, 638)
        Me.Controls.Add(Me.lblAccepted)
        Me.Controls.Add(Me.lblSource)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label11)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmUpload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Upload Files"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.pnlSettingGrid.ResumeLayout(False)
        Me.pnlSettingGrid.PerformLayout()
        CType(Me.dgvCompanyList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSetting.ResumeLayout(False)
        Me.pnlSetting.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents pnlSetting As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rdbCompanyWise As System.Windows.Forms.RadioButton
    Friend WithEvents rdbAll As System.Windows.Forms.RadioButton
    Friend WithEvents optFortnightly As System.Windows.Forms.RadioButton
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnuploadAccept As System.Windows.Forms.Button
    Friend WithEvents txtIMSHostName As System.Windows.Forms.TextBox
    Friend WithEvents optHalfYearly As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents optQuarterly As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents optMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents optWeekly As System.Windows.Forms.RadioButton
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents optDaily As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents pnlSettingGrid As System.Windows.Forms.Panel
    Friend WithEvents dgvCompanyList As System.Windows.Forms.DataGridView
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents lblAccepted As System.Windows.Forms.Label
    Friend WithEvents txtSearchCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cbVendorName As System.Windows.Forms.ComboBox
    Friend WithEvents clbDataAccordingVendor As System.Windows.Forms.CheckedListBox
    Friend WithEvents Cb_AutoReport As System.Windows.Forms.CheckBox
    Friend WithEvents lnkSaveSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents txtSettingName As System.Windows.Forms.TextBox
    Friend WithEvents lblSettingName As System.Windows.Forms.Label
    Friend WithEvents lblReportName As System.Windows.Forms.Label
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents lblSaleUrl As System.Windows.Forms.Label
    Friend WithEvents lblPurchaseUrl As System.Windows.Forms.Label
    Friend WithEvents txtSaleUrl As System.Windows.Forms.TextBox
    Friend WithEvents txtPurchaseUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblStockUrl As System.Windows.Forms.Label
    Friend WithEvents txtStockUrl As System.Windows.Forms.TextBox
End Class
