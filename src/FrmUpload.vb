' Keeps the settings for an upload and export module in the single-row table ExportDetail_AI,
' reached through the shared connection clsConvert.G_DtoleCon, and copies that row into a second
' Access file. It also keeps per-company export flags in ExportDetail_AI_WithCompanyDetail, which
' dgvCompanyList edits, and an auto-report flag stored as the presence of Settings.txt. On load,
' BindVendor fills the vendor list, ReadData and ReadCompanyList fill the form from the database,
' and IsFileAvailable and loadReportName fill the auto-report fields. Saving goes through
' uploadInfoData, which writes the row, calls updateArAIExportDetail and
' UpdateCustomiseCompanySetting, and then reloads the form; AutoReportType runs after it. The
' fields DataListOfVendorValue and VendorType carry the stored vendor choices, so that rebinding
' the data list can check the saved items again.
Imports System.IO
Imports PmsPatch.com.caldatra.fileuploads
Imports System.Xml
Public Class FrmUpload
    ''' <summary>
    ''' Records exceptions caught in updateArAIExportDetail and BindFileCreateFor, so those errors
    ''' are logged rather than shown to the user.
    ''' </summary>
    Dim log As clsPmsErrorLog = New clsPmsErrorLog()
    ''' <summary>
    ''' Comma-separated values of the data items checked for the stored vendor, such as "1,3".
    ''' ReadData sets it, and it stays "" until a row is found.
    ''' </summary>
    Dim DataListOfVendorValue As String = ""
    ''' <summary>
    ''' Index of the vendor as it was last loaded from ExportDetail_AI; saved checks are restored
    ''' only while cbVendorName shows this index.
    ''' </summary>
    Dim VendorType As Integer = 0
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OFD.InitialDirectory = Application.StartupPath
        ' Clearing the name first means a cancelled dialog leaves "" in FileName, so TextBox4 is
        ' emptied rather than keeping an older path.
        OFD.FileName = ""
        OFD.ShowDialog()
        Dim loc As String = OFD.FileName
        TextBox4.Text = loc
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' A path that is empty or can't be read shows its error like a failed upload.
        Try
            'Turn first parameter into Byte() 
            Dim fileParamInfo As FileInfo = New System.IO.FileInfo(TextBox4.Text)
            ' The length comes from the file system. ReadBytes returns at most that many bytes,
            ' and Label5 shows the count it actually read. A length beyond the Integer range fails
            ' when it is converted for ReadBytes, and the Catch below reports it.
            Dim numBytes As Long = fileParamInfo.Length
            Dim fileStream As FileStream = New FileStream(TextBox4.Text, FileMode.Open, FileAccess.Read)
            Dim binaryReader As BinaryReader = New BinaryReader(fileStream)
            Dim fileParam As Byte() = binaryReader.ReadBytes(numBytes)
            Label5.Text = Convert.ToString(fileParam.Length)
            binaryReader.Close()
            fileStream.Close()

            ' Sends the DeveloperID, UserID and password text with the raw file bytes to the web
            ' service proxy; the success box appears only if this call returns without throwing.
            Dim i As New com.caldatra.fileuploads.MTDFileUploads()
            i.FileUploadDDP(TextBox1.Text, TextBox2.Text, TextBox3.Text, fileParam)
            Dim SB As String = "OK"
            MsgBox("File Uploaded Successfully.!", MsgBoxStyle.Information, "File Upload")
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Checks the entered values, writes them to ExportDetail_AI, saves the company grid and
    ''' reloads the form. Each failed check shows a message and leaves before anything is written.
    ''' </summary>
    Public Sub uploadInfoData()
        ' A Developer ID of "0" is refused just like an empty one.
        If TextBox1.Text = "" Or TextBox1.Text = "0" Then
            MsgBox("Please Enter The Devloper ID")
            Label1.Focus()
            Exit Sub
        ElseIf TextBox2.Text = "" Then
            MsgBox("Please Enter The User ID")
            Label2.Focus()
            Exit Sub
        ElseIf TextBox3.Text = "" Then
            MsgBox("Please Enter The Password ")
            Label3.Focus()
            Exit Sub
        ElseIf TextBox5.Text = "" Then
            MsgBox("Please Enter The stockistscode ")
            Label3.Focus()
            Exit Sub
        End If
        ' Saved codes are Daily 1, Weekly 2, Monthly 3 and Fortnightly 6. Quarterly and Half
        ' Yearly (4 and 5, which ReadData can still show) are refused here, and 0 is stored when
        ' no option is checked.
        Dim FrequencyOFupload As Integer = 0
        If (optDaily.Checked = True) Then
            FrequencyOFupload = 1
        ElseIf (optWeekly.Checked = True) Then
            FrequencyOFupload = 2
        ElseIf (optMonthly.Checked = True) Then
            FrequencyOFupload = 3
        ElseIf (optQuarterly.Checked = True) Then
            MsgBox("Not Available Quarterly and Half Yearly Please Select Other.")
            optDaily.Focus()
            Exit Sub
        ElseIf (optHalfYearly.Checked = True) Then
            MsgBox("Not Available Quarterly and Half Yearly Please Select Other.")
            optDaily.Focus()
            Exit Sub
        ElseIf (optFortnightly.Checked = True) Then
            FrequencyOFupload = 6
        End If


        Dim DBType As String = ""

        ' Collects the Value of each checked data item; String.Join later turns, for example,
        ' checked items 1 and 3 into "1,3", which selectclbDataAccordingVendor splits again on
        ' load.
        Dim list As List(Of String) = New List(Of String)
        For Each item As BindFileCreateType In clbDataAccordingVendor.CheckedItems
            list.Add(item.Value)
        Next
        DBType = clsConvert.G_DtoleCon.ConnectionString
        checkColumnNamePresent(DBType)

        Dim Dt As New DataTable
        Using da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter("Select * from ExportDetail_AI", clsConvert.G_DtoleCon)
            da.Fill(Dt)
        End Using
        ' No stored row yet, so the first insert has no CompanyCodes or LastUploadDateTime. The
        ' IMSAIOCDACTIVE flag is then deleted and inserted again, which leaves exactly one such
        ' row in parameter2 with value 1.
        If Dt.Rows.Count = 0 Then
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                ' The frequency and the vendor's SelectedValue ("0" to "3" from BindVendor) go
                ' into the SQL text. The other values fill the ? markers, which OleDb binds by
                ' position, so the AddWithValue calls must stay in column order. The "@" names do
                ' not take part in matching.
                MyCmd.CommandText = "Insert into ExportDetail_AI(DeveloperID,UserIDEX,PasswordEX,stockistscode,AutoUploadFrequency, " + _
                                    "IMSHostName,Vendor,DataListOfVendor,SaleUrl,PurchaseUrl,StockUrl) values(?, ?," +
                                    "?, ?," + FrequencyOFupload.ToString + ",?," & cbVendorName.SelectedValue &
                                    ",?,?,?,? )"
                MyCmd.Parameters.AddWithValue("@DeveloperID", TextBox1.Text.ToString)
                MyCmd.Parameters.AddWithValue("@UserIDEX", TextBox2.Text.ToString)
                MyCmd.Parameters.AddWithValue("@PasswordEX", TextBox3.Text.ToString)
                MyCmd.Parameters.AddWithValue("@stockistscode", TextBox5.Text.ToString)
                MyCmd.Parameters.AddWithValue("@IMSHostName", txtIMSHostName.Text.Trim)
                MyCmd.Parameters.AddWithValue("@DataListOfVendor", String.Join(",", list))
                MyCmd.Parameters.AddWithValue("@SaleUrl", txtSaleUrl.Text.Trim)
                MyCmd.Parameters.AddWithValue("@PurchaseUrl", txtPurchaseUrl.Text.Trim)
                MyCmd.Parameters.AddWithValue("@StockUrl", txtStockUrl.Text.Trim)
                MyCmd.CommandType = CommandType.Text
                ' G_DtoleCon must already be open here, because this branch does not open it.
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "Delete From parameter2 where fieldname1='IMSAIOCDACTIVE'"
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "INSERT INTO PARAMETER2(FIELDNAME1,FIELDVALUE1) VALUES('IMSAIOCDACTIVE',1)"
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
        Else
            ' An existing row is rebuilt, so its CompanyCodes and LastUploadDateTime are read
            ' first and carried into the new row.
            Dim CpyCode As String = Dt.Rows(0)("CompanyCodes").ToString()
            Dim strlDt As String

            ' strlDt becomes a SQL literal that is spliced into the text unquoted: either Null, or
            ' the date as MM/dd/yyyy between # signs, which Access reads month first. Any time
            ' part is dropped.
            If IsDBNull(Dt.Rows(0)("LastUploadDateTime")) Then
                strlDt = "Null"
            Else
                strlDt = "#" & Format(Dt.Rows(0)("LastUploadDateTime"), "MM/dd/yyyy") & "#"
            End If

            If clsConvert.G_DtoleCon.State = ConnectionState.Closed Then
                clsConvert.G_DtoleCon.Open()
            End If

            ' The second database is written before the local row is replaced. Its failures are
            ' only logged, so the local save still goes ahead.
            updateArAIExportDetail(FrequencyOFupload, CpyCode, strlDt, list, clsConvert.G_DtoleCon.ConnectionString)

            ' All rows are deleted before a single insert, which keeps one row for ReadData and
            ' UpdateCustomiseCompanySetting to read as row 0.
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "delete from ExportDetail_AI "
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "Delete From parameter2 where fieldname1='IMSAIOCDACTIVE'"
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                ' Uses the same positional binding as the first insert, with CompanyCodes bound as
                ' the fifth parameter and strlDt placed in the text between the frequency and
                ' IMSHostName.
                MyCmd.CommandText = "Insert into ExportDetail_AI(DeveloperID,UserIDEX,PasswordEX,stockistscode,AutoUploadFrequency,CompanyCodes,LastUploadDateTime,IMSHostName,Vendor,DataListOfVendor,SaleUrl,PurchaseUrl,StockUrl) values(?, ?," +
                                    "?, ?," + FrequencyOFupload.ToString + ",?," + strlDt + ",?,"
                MyCmd.CommandText = MyCmd.CommandText & cbVendorName.SelectedValue & ",?,?,?,?)"
                MyCmd.Parameters.AddWithValue("@DeveloperID", TextBox1.Text.ToString)
                MyCmd.Parameters.AddWithValue("@UserIDEX", TextBox2.Text.ToString)
                MyCmd.Parameters.AddWithValue("@PasswordEX", TextBox3.Text.ToString)
                MyCmd.Parameters.AddWithValue("@stockistscode", TextBox5.Text.ToString)
                MyCmd.Parameters.AddWithValue("@CompanyCodes", CpyCode)
                MyCmd.Parameters.AddWithValue("@IMSHostName", txtIMSHostName.Text.Trim)
                MyCmd.Parameters.AddWithValue("@DataListOfVendor", String.Join(",", list))
                MyCmd.Parameters.AddWithValue("@SaleUrl", txtSaleUrl.Text.Trim)
                MyCmd.Parameters.AddWithValue("@PurchaseUrl", txtPurchaseUrl.Text.Trim)
                MyCmd.Parameters.AddWithValue("@StockUrl", txtStockUrl.Text.Trim)

                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "INSERT INTO PARAMETER2(FIELDNAME1,FIELDVALUE1) VALUES('IMSAIOCDACTIVE',1)"
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
        End If
        ' UpdateCustomiseCompanySetting reads its values from the grid, so it has to run before
        ' ReadCompanyList clears and rebuilds the grid from the saved rows. ReadData then reloads
        ' the fields from the new row.
        UpdateCustomiseCompanySetting()
        ReadCompanyList()
        ReadData()
    End Sub

    ''' <summary>
    ''' Replaces the ExportDetail_AI row in a separate Access file with the same values as the local
    ''' row. Its file name comes from ModuleGlobalMain.FILE: the part after the last "\" is
    ''' lowercased and every "pms" is removed. For example, D:\Work\PmsAbc gives "abc" and the file
    ''' WArea\PmsArAiabc.accdb. If FILE has no "\", LastIndexOf returns -1 and the whole string is
    ''' used.
    ''' </summary>
    Public Sub updateArAIExportDetail(ByVal UploadFreq As String, ByVal companyCode As String, ByVal LastUploadedDate As String, ByVal selectedItems As List(Of String), ByVal con As String)
        Try
            Dim DBAddress As String = ""
            Dim DatabaseFlName As String = ModuleGlobalMain.FILE.Substring((ModuleGlobalMain.FILE.LastIndexOf("\")) + 1, ModuleGlobalMain.FILE.Length - ModuleGlobalMain.FILE.LastIndexOf("\") - 1).ToLower.Replace("pms", "")
            DBAddress = WArea + "\PmsArAi" + DatabaseFlName + ".accdb"
            Dim a As String
            ' Opens the file through the ACE OLE DB 12.0 provider, supplying the database password
            ' D_pwd.
            a = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + DBAddress + ";Persist Security Info=False;Jet OLEDB:Database Password=" + D_pwd
            Dim con2 As OleDb.OleDbConnection = New OleDb.OleDbConnection
            con2.ConnectionString = a
            ' The copy uses its own connection, so the state of G_DtoleCon is not touched here.
            con2.Open()
            ' Deleting before the insert keeps a single row in the copy, just as in the local
            ' table.
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "delete from ExportDetail_AI "
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = con2
                MyCmd.ExecuteNonQuery()
            End Using
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                ' LastUploadedDate has to arrive as a ready SQL literal (Null or #MM/dd/yyyy#) and
                ' UploadFreq as numeric text, because both are spliced into the SQL. The other
                ' values are bound by position.
                MyCmd.CommandText = "Insert into ExportDetail_AI(DeveloperID,UserIDEX,PasswordEX,stockistscode,AutoUploadFrequency,CompanyCodes,LastUploadDateTime,IMSHostName,Vendor,DataListOfVendor,SaleUrl,PurchaseUrl,StockUrl) values(?, ?," +
                                    "?, ?," + UploadFreq.ToString + ",?," + LastUploadedDate + ",?,"
                MyCmd.CommandText = MyCmd.CommandText & cbVendorName.SelectedValue & ",?,?,?,?)"
                MyCmd.Parameters.AddWithValue("@DeveloperID", TextBox1.Text.ToString)
                MyCmd.Parameters.AddWithValue("@UserIDEX", TextBox2.Text.ToString)
                MyCmd.Parameters.AddWithValue("@PasswordEX", TextBox3.Text.ToString)
                MyCmd.Parameters.AddWithValue("@stockistscode", TextBox5.Text.ToString)
                MyCmd.Parameters.AddWithValue("@CompanyCodes", companyCode)
                MyCmd.Parameters.AddWithValue("@IMSHostName", txtIMSHostName.Text.Trim)
                MyCmd.Parameters.AddWithValue("@DataListOfVendor", String.Join(",", selectedItems))
                MyCmd.Parameters.AddWithValue("@SaleUrl", txtSaleUrl.Text.Trim)
                MyCmd.Parameters.AddWithValue("@PurchaseUrl", txtPurchaseUrl.Text.Trim)
                MyCmd.Parameters.AddWithValue("@StockUrl", txtStockUrl.Text.Trim)
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = con2
                MyCmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Every exception in this method ends here and is logged with the flag True, so
            ' callers never see it fail.
            log.LogMessage("ERROR" & ex.Message, "updateArAIExportDetail", "FrmUpload", True, "pmspatch")

        End Try
    End Sub


    ''' <summary>
    ''' In company-wise mode, sets exportType=1 on the stored row and syncs each grid row into
    ''' ExportDetail_AI_WithCompanyDetail. Otherwise it empties that table.
    ''' </summary>
    Public Sub UpdateCustomiseCompanySetting()
        Dim Dt As New DataTable
        Dim exportType As Integer = 0

        If rdbCompanyWise.Checked = True Then exportType = 1

        If exportType = 1 Then
            ' The grid columns follow ReadCompanyList: 0 is selected, 1 is name, 2 is code, and 3
            ' to 6 are the pin code, customer, stock and sales flags.
            Dt.Clear()
            Dt = New DataTable
            Using da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter("Select * from ExportDetail_AI", clsConvert.G_DtoleCon)
                da.Fill(Dt)
            End Using
            If Dt.Rows.Count > 0 Then

                Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                    MyCmd.CommandText = "update ExportDetail_AI set exportType=" & exportType
                    MyCmd.CommandType = CommandType.Text
                    MyCmd.Connection = clsConvert.G_DtoleCon
                    ' Closing and then opening the shared connection leaves it open after this
                    ' point, whatever state it had before.
                    MyCmd.Connection.Close()
                    MyCmd.Connection.Open()
                    MyCmd.ExecuteNonQuery()
                End Using
            End If
            ' A checked row has its record deleted and inserted again, so each company keeps at
            ' most one record. An unchecked row only loses its record. For example, a checked row
            ' with only the pin code and sales boxes ticked stores (code,1,0,0,1).
            If dgvCompanyList.Rows.Count > 0 Then
                For i As Integer = 0 To dgvCompanyList.Rows.Count - 1
                    Dim status As Integer = 0
                    Dim cpyName As String = ""
                    Dim CpyCode As String = ""
                    If dgvCompanyList(0, i).Value = True Then status = 1
                    cpyName = dgvCompanyList(1, i).Value
                    CpyCode = dgvCompanyList(2, i).Value
                    If status = 1 Then
                        Dim PinCodeData As Integer
                        Dim CompanyData As Integer
                        Dim stockData As Integer
                        Dim salesData As Integer
                        If dgvCompanyList(3, i).Value = True Then
                            PinCodeData = 1
                        Else
                            PinCodeData = 0
                        End If
                        If dgvCompanyList(4, i).Value = True Then
                            CompanyData = 1
                        Else
                            CompanyData = 0
                        End If
                        If dgvCompanyList(5, i).Value = True Then
                            stockData = 1
                        Else
                            stockData = 0
                        End If
                        If dgvCompanyList(6, i).Value = True Then
                            salesData = 1
                        Else
                            salesData = 0
                        End If

                        Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                            ' The code from grid column 2 is spliced in unquoted, so CompanyCode
                            ' is compared as a number.
                            MyCmd.CommandText = "delete * from ExportDetail_AI_WithCompanyDetail where CompanyCode=" + CpyCode
                            MyCmd.CommandType = CommandType.Text
                            MyCmd.Connection = clsConvert.G_DtoleCon
                            MyCmd.ExecuteNonQuery()
                        End Using

                        Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                            Dim strSql As String = ""
                            strSql = "insert into ExportDetail_AI_WithCompanyDetail(CompanyCode,PinCodeData,CompanyData,StockData,SalesData) values(" & CpyCode & "," & PinCodeData & "," & CompanyData & "," & stockData & "," & salesData & ")"
                            MyCmd.CommandText = strSql
                            MyCmd.CommandType = CommandType.Text
                            MyCmd.Connection = clsConvert.G_DtoleCon
                            MyCmd.ExecuteNonQuery()
                        End Using

                    Else
                        clsConvert.G_DtoleCon.Close()
                        clsConvert.G_DtoleCon.Open()
                        Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                            MyCmd.CommandText = "delete * from ExportDetail_AI_WithCompanyDetail where CompanyCode=" + CpyCode
                            MyCmd.CommandType = CommandType.Text
                            MyCmd.Connection = clsConvert.G_DtoleCon
                            MyCmd.ExecuteNonQuery()
                        End Using
                    End If
                Next
            End If
        Else
            ' Not company-wise: every per-company record is removed.
            Using MyCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                MyCmd.CommandText = "delete * from ExportDetail_AI_WithCompanyDetail"
                MyCmd.CommandType = CommandType.Text
                MyCmd.Connection = clsConvert.G_DtoleCon
                MyCmd.ExecuteNonQuery()
            End Using
        End If

    End Sub
    Private Sub BtnuploadAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnuploadAccept.Click
        ' DoEvents lets the "Wait..." caption paint before the blocking save.
        BtnuploadAccept.Text = "Wait..."
        Application.DoEvents()
        uploadInfoData()
        BtnuploadAccept.Text = "Update &Settings"
        ' Runs even when uploadInfoData stopped on a failed check, so the auto-report file always
        ' follows the checkbox.
        AutoReportType()
    End Sub

    ''' <summary>
    ''' While Cb_AutoReport is checked, writes Settings.txt with the lines AutoReport=Weekly and
    ''' ReportDate=today in dd/MM/yyyy. Otherwise it deletes the file. IsFileAvailable later
    ''' restores the checkbox from whether this file exists.
    ''' </summary>
    Public Sub AutoReportType()
        Dim settingsFolder As String = Path.Combine(Application.StartupPath, "OPERATION\AutoReport")

        If Not Directory.Exists(settingsFolder) Then
            Directory.CreateDirectory(settingsFolder)
        End If

        ' Define the filename with extension
        Dim settingsFile As String = Path.Combine(settingsFolder, "Settings.txt")

        If Cb_AutoReport.Checked = True Then

            Dim settingsData As New Dictionary(Of String, String)
            settingsData("AutoReport") = "Weekly"
            settingsData("ReportDate") = DateTime.Now.Date.ToString("dd/MM/yyyy")

            ' Save the data to a text file (key=value format)
            Using writer As New StreamWriter(settingsFile)
                For Each kvp As KeyValuePair(Of String, String) In settingsData
                    writer.WriteLine($"{kvp.Key}={kvp.Value}")
                Next
            End Using
        Else
            ' File.Delete does not throw for a missing file, and the folder was created above, so
            ' unchecking works even when no file was written.
            System.IO.File.Delete(settingsFile)
        End If

    End Sub

    ''' <summary>
    ''' Reads the SettingName and ReportName child elements of the XML root, matching names without
    ''' regard to case; a later duplicate overwrites an earlier one. If the file is missing, both
    ''' ByRef arguments stay as they were passed in, and the function returns ReportName unchanged.
    ''' </summary>
    Public Function loadReportName(ByRef settingName As String, ByRef ReportName As String) As String
        Dim settingsFolder As String = Path.Combine(Application.StartupPath, "OPERATION\AutoReport")
        Dim filePath As String = Path.Combine(settingsFolder, "SaleReportBillCopyByProductDatewise_Weekly.xml")

        If System.IO.File.Exists(filePath) Then
            Dim doc As New XmlDocument()
            doc.Load(filePath)
            For Each node As XmlNode In doc.DocumentElement.ChildNodes
                Select Case node.Name.ToLower
                    Case "SettingName".ToLower()
                        settingName = node.InnerText
                    Case "ReportName".ToLower()
                        ReportName = node.InnerText
                End Select
            Next
        End If

        Return ReportName
    End Function


    ''' <summary>
    ''' Creates the AutoReport folder as a side effect and reports only whether Settings.txt exists
    ''' in it.
    ''' </summary>
    Public Function IsFileAvailable() As Boolean

        ' Define the folder path

        Dim settingsFolder As String = Path.Combine(Application.StartupPath, "OPERATION\AutoReport")

        If Not Directory.Exists(settingsFolder) Then
            Directory.CreateDirectory(settingsFolder)
        End If

        ' Define the filename with extension
        Dim settingsFile As String = Path.Combine(settingsFolder, "Settings.txt")
        If System.IO.File.Exists(settingsFile) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Fills the form from the first row of ExportDetail_AI and leaves the controls as they are
    ''' when the table is empty. On Error Resume Next skips any failing statement and runs the next
    ''' one, so one missing column leaves only its own control unchanged.
    ''' </summary>
    Public Sub ReadData()
        On Error Resume Next
        Dim st As String
        Dim SatInfo As Integer = 0
        Dim cmd As New OleDb.OleDbCommand
        Dim adp As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable

        st = "select * from ExportDetail_AI"
        adp = New OleDb.OleDbDataAdapter(st, clsConvert.G_DtoleCon)
        adp.Fill(dt)

        If dt.Rows.Count > 0 Then
            If Not IsDBNull(dt.Rows(0)("IMSHostName")) Then
                txtIMSHostName.Text = dt.Rows(0)("IMSHostName").ToString
            Else
                txtIMSHostName.Text = ""
            End If
            ' DBNull.ToString gives "", so a null in these columns clears the text box.
            TextBox1.Text = dt.Rows(0)("DeveloperID").ToString
            TextBox2.Text = dt.Rows(0)("UserIDEX").ToString
            TextBox3.Text = dt.Rows(0)("PasswordEX").ToString
            TextBox5.Text = dt.Rows(0)("stockistscode").ToString

            ' Codes 1 to 5 map to Daily through Half Yearly and 6 to 15 Days. Any other value leaves
            ' the options untouched.
            If Val(dt.Rows(0)("AutoUploadFrequency").ToString) = 1 Then
                optDaily.Checked = True
            ElseIf Val(dt.Rows(0)("AutoUploadFrequency").ToString) = 2 Then
                optWeekly.Checked = True
            ElseIf Val(dt.Rows(0)("AutoUploadFrequency").ToString) = 3 Then
                optMonthly.Checked = True
            ElseIf Val(dt.Rows(0)("AutoUploadFrequency").ToString) = 4 Then
                optQuarterly.Checked = True
            ElseIf Val(dt.Rows(0)("AutoUploadFrequency").ToString) = 5 Then
                optHalfYearly.Checked = True
            ElseIf Val(dt.Rows(0)("AutoUploadFrequency").ToString) = 6 Then
                optFortnightly.Checked = True
            End If

            If Not IsDBNull(dt.Rows(0)("SaleUrl")) Then
                txtSaleUrl.Text = dt.Rows(0)("SaleUrl").ToString
            Else
                txtSaleUrl.Text = ""
            End If

            If Not IsDBNull(dt.Rows(0)("PurchaseUrl")) Then
                txtPurchaseUrl.Text = dt.Rows(0)("PurchaseUrl").ToString
            Else
                txtPurchaseUrl.Text = ""
            End If
            If Not IsDBNull(dt.Rows(0)("StockUrl")) Then
                txtStockUrl.Text = dt.Rows(0)("StockUrl").ToString
            Else
                txtStockUrl.Text = ""
            End If

            Dim DBType As String = ""
            DBType = clsConvert.G_DtoleCon.ConnectionString
            checkColumnNamePresent(DBType)
            ' VendorType is set before SelectedIndex changes, because the SelectedIndexChanged
            ' handler calls BindFileCreateFor, which compares against it. A null Vendor means
            ' index 0.
            VendorType = If(IsDBNull(dt.Rows(0)("Vendor")), 0, CInt(dt.Rows(0)("Vendor")))
            cbVendorName.SelectedIndex = VendorType
            ' Called again because SelectedIndexChanged does not fire when the index is already
            ' VendorType. The call after it runs once DataListOfVendorValue holds the stored list.
            BindFileCreateFor()
            DataListOfVendorValue = IIf(IsDBNull(dt.Rows(0)("DataListOfVendor")), "", dt.Rows(0)("DataListOfVendor"))

            selectclbDataAccordingVendor(DataListOfVendorValue, VendorType)

            If IsDBNull(dt.Rows(0)("LastUploadDateTime")) Then
                lblDate.Text = "Not Seted"
            Else
                lblDate.Text = Format(dt.Rows(0)("LastUploadDateTime"), "dd/MM/yyyy")
            End If
            Dim companyCodes As String = dt.Rows(0)("CompanyCodes").ToString()
            If companyCodes.Trim <> "" Then
                Dim dt2 As New DataTable
                Using adp2 As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter("Select pname from party where pcode in (" + companyCodes + ") order by pname", clsConvert.G_DtoleCon)
                    adp2.Fill(dt2)
                End Using
                For Each dr2 As DataRow In dt2.Rows
                Next
            End If
            TextBox1.Focus()

            Dim status As Integer = 0
            ' Only ExportType 1 selects company-wise mode and reloads the grid; any other value
            ' leaves the radio buttons as they are.
            status = Val(dt.Rows(0)("ExportType"))
            If Val(status) = 1 Then
                rdbCompanyWise.Checked = True
                ReadCompanyList()
            End If
        Else

        End If

        adp.Dispose()
        dt.Dispose()
    End Sub

    Private Sub FrmUpload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When ProjectType is "AIOCD", the IMS host name box and its label are hidden; in both
        ' cases the box starts empty.
        If ProjectType = "AIOCD" Then
            txtIMSHostName.Text = ""
            txtIMSHostName.Visible = False
            Label13.Visible = False
        Else
            txtIMSHostName.Text = ""
            txtIMSHostName.Visible = True
            Label13.Visible = True
        End If
        ' The vendor items must exist before any SelectedIndex is set, and ReadData then moves the
        ' index to the stored vendor.
        BindVendor()
        cbVendorName.SelectedIndex = 0

        ReadData()
        ReadCompanyList()
        ' When lblSource is "1", the form shows only the company grid: btnAccept replaces the
        ' close button, the settings tab and panel are removed, and the grid gains 250 pixels of
        ' height.
        If lblSource.Text = "1" Then
            btnAccept.Visible = True
            Button3.Visible = False
            TabControl1.TabPages.Remove(Me.TabPage1)
            Me.pnlSetting.Visible = False
            pnlSettingGrid.Top = 0
            pnlSettingGrid.Height = pnlSettingGrid.Height + 250
            dgvCompanyList.Height = dgvCompanyList.Height + 250
        End If

        If IsFileAvailable() Then
            Cb_AutoReport.Checked = True
        Else
            Cb_AutoReport.Checked = False

        End If
        ' Both strings start as Nothing, so if the XML file is missing the two text boxes end up
        ' empty.
        Dim settingName As String, ReportName As String
        loadReportName(settingName, ReportName)

        txtSettingName.Text = settingName
        txtReportName.Text = ReportName

    End Sub

    ''' <summary>
    ''' Each vendor's index equals its Value ("0" to "3"). ReadData relies on this when it sets
    ''' SelectedIndex from the stored Vendor, which uploadInfoData saved from SelectedValue.
    ''' </summary>
    Public Sub BindVendor()
        Dim codes As New List(Of Vendor) From {
                    New Vendor() With {.Name = "Default", .Value = "0"},
                    New Vendor() With {.Name = "Selrevex", .Value = "1"},
                    New Vendor() With {.Name = "Alneren", .Value = "2"},
                    New Vendor() With {.Name = "AutoReportExport", .Value = "3"}
                                                }
        cbVendorName.DataSource = codes
        cbVendorName.DisplayMember = "Name"
        cbVendorName.ValueMember = "Value"

    End Sub
    ''' <summary>
    ''' Rebuilds the grid columns and rows. The query returns each stored company record as checked
    ''' with its flags, plus every party with accounttype 2 that has no record, unchecked with zero
    ''' flags, all sorted by pname. The column order set here is the one
    ''' UpdateCustomiseCompanySetting reads by index.
    ''' </summary>
    Public Sub ReadCompanyList()
        ' If the query fails, execution continues, leaving the new columns with no rows.
        On Error Resume Next

        Dim Pcode As Integer = 0
        Dim cmd As New OleDb.OleDbCommand
        Dim adp As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        dgvCompanyList.Rows.Clear()
        dgvCompanyList.Columns.Clear()
        Dim str1 As String = ""
        Dim cdt As New DataTable

        str1 = "select * from ("
        ' A LEFT JOIN keeps stored records whose pcode no longer matches a party, and their name
        ' is then null.
        str1 = str1 + " Select 1 as Checked,CompanyCode as pcode,p.pname,PinCodeData,CompanyData,StockData,SalesData  from ExportDetail_AI_WithCompanyDetail as ecd left join party as p on ecd.CompanyCode=p.pcode"
        str1 = str1 + " union all Select 0 as Checked,pcode,pname,0 as PinCodeData,0 as CompanyData,0 as StockData,0 as SalesData  from party where accounttype=2  and Pcode not in(Select CompanyCode as pcode from ExportDetail_AI_WithCompanyDetail as ecd)"
        str1 = str1 + ") as a order by pname"


        Using da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(str1, clsConvert.G_DtoleCon)
            da.Fill(cdt)
        End Using


        Dim chkStatus As DataGridViewCheckBoxColumn
        Dim txtName As DataGridViewTextBoxColumn
        Dim txtCode As DataGridViewTextBoxColumn
        Dim chkPinCode As DataGridViewCheckBoxColumn
        Dim chkCustomer As DataGridViewCheckBoxColumn
        Dim chkStockSale As DataGridViewCheckBoxColumn
        Dim chkPurchase As DataGridViewCheckBoxColumn

        chkStatus = New DataGridViewCheckBoxColumn()
        chkStatus.HeaderText = "Status"
        chkStatus.ToolTipText = "Check for Company"
        dgvCompanyList.Columns.Add(chkStatus)

        txtName = New DataGridViewTextBoxColumn()
        txtName.HeaderText = "Company Name"
        txtName.Width = "310"
        dgvCompanyList.Columns.Add(txtName)

        txtCode = New DataGridViewTextBoxColumn()
        txtCode.HeaderText = "No"
        dgvCompanyList.Columns.Add(txtCode)

        chkPinCode = New DataGridViewCheckBoxColumn()
        chkPinCode.HeaderText = "Pin Code Data(PC)"
        chkPinCode.ToolTipText = "Check for Set Pin Code Data Export"
        dgvCompanyList.Columns.Add(chkPinCode)

        chkCustomer = New DataGridViewCheckBoxColumn()
        chkCustomer.HeaderText = "Customer Data(C)"
        chkCustomer.ToolTipText = "Check for Set Company Data Export"
        dgvCompanyList.Columns.Add(chkCustomer)

        chkStockSale = New DataGridViewCheckBoxColumn()
        chkStockSale.HeaderText = "Sales & Stock Data(S)"
        chkStockSale.ToolTipText = "Check for Set Company Data Export"
        dgvCompanyList.Columns.Add(chkStockSale)

        chkPurchase = New DataGridViewCheckBoxColumn()
        chkPurchase.HeaderText = "Sales Data(P)"
        chkPurchase.ToolTipText = "Check for Set Sales Data Export"
        dgvCompanyList.Columns.Add(chkPurchase)

        ' A flag of 1 maps to a ticked box and any other value to an unticked one.
        For Each dr1 As DataRow In cdt.Rows
            dgvCompanyList.Rows.Add()
            Dim rowIndex As Integer = dgvCompanyList.Rows.Count - 1
            Dim statusCode As Integer = Val(dr1("checked"))
            If statusCode = 1 Then
                dgvCompanyList.Item(0, rowIndex).Value = True
            Else
                dgvCompanyList.Item(0, rowIndex).Value = False
            End If

            dgvCompanyList.Item(1, rowIndex).Value = dr1("pname").ToString()
            dgvCompanyList.Item(2, rowIndex).Value = dr1("pcode").ToString()

            Dim PinCodeData As Integer = Val(dr1("PinCodeData"))
            If PinCodeData = 1 Then
                dgvCompanyList.Item(3, rowIndex).Value = True
            Else
                dgvCompanyList.Item(3, rowIndex).Value = False
            End If
            Dim CompanyData As Integer = Val(dr1("CompanyData"))
            If CompanyData = 1 Then
                dgvCompanyList.Item(4, rowIndex).Value = True
            Else
                dgvCompanyList.Item(4, rowIndex).Value = False
            End If
            Dim stockData As Integer = Val(dr1("StockData"))
            If stockData = 1 Then
                dgvCompanyList.Item(5, rowIndex).Value = True
            Else
                dgvCompanyList.Item(5, rowIndex).Value = False
            End If
            Dim salesData As Integer = Val(dr1("SalesData"))
            If salesData = 1 Then
                dgvCompanyList.Item(6, rowIndex).Value = True
            Else
                dgvCompanyList.Item(6, rowIndex).Value = False
            End If
        Next
        ' Only the name and code are locked, so the selected box and the four flags stay editable.
        dgvCompanyList.Columns(1).ReadOnly = True
        dgvCompanyList.Columns(2).ReadOnly = True

        adp.Dispose()
        dt.Dispose()

    End Sub

    ''' <summary>
    ''' Fires on both checking and unchecking; leaving company-wise mode empties the grid, and
    ''' rdbAll's handler does the same.
    ''' </summary>
    Private Sub rdbCompanyWise_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbCompanyWise.CheckedChanged
        If rdbCompanyWise.Checked = True Then
            ReadCompanyList()
        Else
            dgvCompanyList.Rows.Clear()
            dgvCompanyList.Columns.Clear()
        End If
    End Sub

    Private Sub rdbAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbAll.CheckedChanged
        dgvCompanyList.Rows.Clear()
        dgvCompanyList.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Saves the grid and sets lblAccepted to "1". Me.Hide keeps the form object and its labels
    ''' alive instead of disposing them as Close would.
    ''' </summary>
    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        UpdateCustomiseCompanySetting()
        lblAccepted.Text = "1"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Shows rows whose trimmed company name starts with the typed text, ignoring case. An empty
    ''' search matches every row.
    ''' </summary>
    Private Sub txtSearchCompany_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearchCompany.TextChanged
        Dim search As String = ""
        search = txtSearchCompany.Text
        Dim cellValue As String = ""
        For Each dr As DataGridViewRow In dgvCompanyList.Rows
            cellValue = ""
            cellValue = dr.Cells(1).Value.ToString()
            If cellValue.ToUpper.Trim.StartsWith(search.ToUpper) = True Then
                dr.Visible = True
            Else
                dr.Visible = False
            End If

        Next
    End Sub

    ''' <summary>
    ''' A key press in the grid moves the focus to the search box.
    ''' </summary>
    Private Sub dgvCompanyList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgvCompanyList.KeyPress
        txtSearchCompany.Focus()
    End Sub

    Private Sub cbVendorName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbVendorName.SelectedIndexChanged
        BindFileCreateFor()
    End Sub
    ''' <summary>
    ''' Rebinds the data-item list for the selected vendor. Index 1 and index 2 each get three
    ''' items; any other index gets an empty, disabled list. Values are numbered 1, 2, 3 in list
    ''' order, so an item's Value minus one is its position. The saved checks are then applied
    ''' again.
    ''' </summary>
    Public Sub BindFileCreateFor()
        Try
            ' The old list is unbound first so that the new list replaces it.
            clbDataAccordingVendor.DataSource = Nothing

            Dim list As List(Of BindFileCreateType) = New List(Of BindFileCreateType)
            Dim item As BindFileCreateType = New BindFileCreateType

            Dim itemList As String() = New String() {}
            clbDataAccordingVendor.Enabled = True
            If cbVendorName.SelectedIndex = 1 Then
                itemList = {"Sale", "Purchase", "Stock"}
            ElseIf cbVendorName.SelectedIndex = 2 Then
                itemList = {"Customer Batch Inventory", "Secondary invoice - Pull", "Grn"}
            Else
                clbDataAccordingVendor.Enabled = False
            End If

            If itemList.Length > 0 Then
                For i As Integer = 0 To itemList.Length - 1
                    item = New BindFileCreateType()
                    item.Name = itemList(i)
                    item.Value = i + 1
                    list.Add(item)
                Next
            End If

            clbDataAccordingVendor.DataSource = list
            clbDataAccordingVendor.DisplayMember = "Name"
            clbDataAccordingVendor.ValueMember = "Value"

            selectclbDataAccordingVendor(DataListOfVendorValue, VendorType)
        Catch ex As Exception
            log.LogMessage("Exception:" & ex.Message, "BindFileCreateFor", "FrmUpload", False, "pmspatch")
        End Try
    End Sub
    ''' <summary>
    ''' The parameters hide the fields of the same names. The method leaves early unless the list is
    ''' non-empty, the vendor is above 0 and cbVendorName still shows that vendor, so switching to
    ''' another vendor shows no checks and switching back restores them. For "1,3", it checks the
    ''' items at positions 0 and 2.
    ''' </summary>
    Public Sub selectclbDataAccordingVendor(Optional DataListOfVendorValue As String = "", Optional VendorType As Integer = 0)

        If Not (DataListOfVendorValue.Length > 0 AndAlso VendorType > 0) Then Exit Sub


        If Not cbVendorName.SelectedIndex = VendorType Then Exit Sub

        If DataListOfVendorValue.Length > 0 Then
            ' A non-numeric entry makes CInt throw, which the callers absorb: BindFileCreateFor
            ' through its Try, and ReadData through On Error Resume Next.
            Dim strValue() As String = DataListOfVendorValue.Split(",")
            Dim i As Integer = 0
            While i < strValue.Length
                Dim val As String = strValue(i)
                Dim selectemtList = New BindFileCreateType()

                For Each item As BindFileCreateType In clbDataAccordingVendor.Items
                    selectemtList = item
                    ' Checks the item whose Value matches the entry and stops at the first match;
                    ' an entry with no matching item is skipped.
                    If CInt(selectemtList.Value) = CInt(val) Then
                        clbDataAccordingVendor.SetItemChecked(CInt(val) - 1, True)
                        Exit For
                    End If
                Next
                i = i + 1
            End While
        End If
    End Sub

    Private Sub lnkSaveSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSaveSettings.LinkClicked
        ' Passes the shared connection string and the trimmed setting and report names to
        ' AutoReportAccSetting.SaveSettings.
        Dim objAutoReport As New PmsEssReportNet.AutoReportAccSetting
        objAutoReport.SaveSettings(clsConvert.G_DtoleCon.ConnectionString, txtSettingName.Text.Trim, txtReportName.Text.Trim)
    End Sub

    Private Sub Cb_AutoReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cb_AutoReport.Click
        If Cb_AutoReport.Checked = True Then

        End If

    End Sub

    ''' <summary>
    ''' Item of the vendor combo box. ToString returns Name, so the item shows its name even where
    ''' DisplayMember is not applied.
    ''' </summary>
    Public Class Vendor

        Public Property Name As String
        Public Property Value As String
        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

End Class
