Imports ADODB
Imports System.Text

Partial Module clsConvert

    ''' <summary>
    ''' Exports the period from cdt1 to cdt2 into four text files under WArea, zips them and
    ''' uploads the zip. With wM = 0 it asks the user and takes its dates from the year table
    ''' and Dialog. With wM = 1 it runs without the prompt and uses aFromDate and aToDate.
    ''' </summary>
    Sub OpenTableAIOCD_DtOleDbAll_backup30082019(Optional ByVal aFromDate As Date = #12:00:00 AM#, Optional ByVal aToDate As Date = #12:00:00 AM#, Optional ByVal wM As Integer = 0)
        ' Every runtime error is skipped and the next statement runs. A failed step leaves its
        ' variables as they were, and the later sections still execute and write their files.
        On Error Resume Next

        ' lErr starts at 0 and is set only by the check on the zip file at the end, so it alone
        ' decides which of the two backup messages appears.
        Dim lErr As Integer
        Dim f As Boolean
        Dim i As Integer
        Dim pass As String
        Dim TradName As String
        ' RsMyYear is opened once on the company table to read the trading name and is closed
        ' straight away. No later section reads it again.
        Dim RsMyYear As New ADODB.Recordset
        Dim stockistcode As String
        Dim LocalCompName As String
        Dim msgresult As MsgBoxResult
        ' dt holds the sale detail lines of the period. It feeds the P, PC and T3 sections.
        Dim dt As New Global.System.Data.DataTable
        ' ip is filled twice from the same product and stock query. The first fill serves the
        ' expiry lookups in the P and PC sections, and the second fill, just before the T1 query,
        ' serves the T2 section.
        Dim ip As New Global.System.Data.DataTable
        ' Mpno1 holds the current T1 row's product number as an integer, and the per-product
        ' quantity query is built from it.
        Dim Mpno1 As Integer = 0
        Dim Qry As String = String.Empty

        stockistcode = ""
        ' Only the first row of ExportDetail_AI is read. If the table is empty or its
        ' stockistscode is blank, stockistcode stays empty and the export branch below is skipped.
        Dim dtStockist As New Global.System.Data.DataTable
        Dim oDA As New System.Data.OleDb.OleDbDataAdapter
        oDA = New System.Data.OleDb.OleDbDataAdapter("select * from ExportDetail_AI", G_DtoleCon)
        ' The data adapter opens and closes G_DtoleCon itself if it is closed. Any failure here is
        ' skipped, which leaves dtStockist empty.
        oDA.Fill(dtStockist)
        oDA.Dispose()
        If dtStockist.Rows.Count > 0 Then
            stockistcode = dtStockist.Rows(0).Item("stockistscode").ToString
        End If
        dtStockist.Dispose()
        oDA.Dispose()

        ' Without a stockist code, nothing is exported. With wM = 1, both connections are
        ' closed here.
        If stockistcode = "" Then
            MsgBox("Stockist Code Not Found. Please Fill The Stockist Code Then Try To Run.")
            If wM = 1 Then
                ModuleGlobalMain.G_con.Close()
                G_DtoleCon.Close()
            End If
            MsgBox("stokist code filled sucessfully")
        Else
            ' Any wM other than 0 takes the unattended branch, not only 1. If aFromDate and
            ' aToDate are both left at their default, d1 and d2 are equal, so no row can be both
            ' >= d1 and < d2 and every section writes only its fixed lines.
            If wM = 0 Then
                ' Defaulting to No means pressing Enter cancels the export.
                msgresult = MsgBox("Insert  Data", MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2)
                If msgresult = MsgBoxResult.No Then
                    Exit Sub
                End If
                ' The defaults are the day before yearfrom and the day after yearto, because
                ' the queries compare with >= cdt1 and < cdt2. Dialog is shown afterwards and
                ' may change them.
                ModuleGlobalMain.cdt1 = CDate(ModuleGlobalMain.Mytable1000_.Fields("yearfrom").Value)
                ModuleGlobalMain.cdt1 = ModuleGlobalMain.cdt1.AddDays(-1)
                ModuleGlobalMain.cdt2 = CDate(ModuleGlobalMain.Mytable1000_.Fields("yearto").Value)
                ModuleGlobalMain.cdt2 = ModuleGlobalMain.cdt2.AddDays(1)
                Dialog.ShowDialog()
            Else
                ModuleGlobalMain.cdt1 = aFromDate
                ModuleGlobalMain.cdt2 = aToDate
                ' MsgBox is modal, so this branch also stops at a click before it goes on.
                MsgBox("AutoBackup date Filled sucessfully")
            End If

            ' StockistCodeA keeps the code read from ExportDetail_AI. stockistcode is set back
            ' from it after the trade-name search, so the H1, H2 and H3 rows and the customer
            ' UserId column carry that code.
            Dim StockistCodeA As String = stockistcode
            If ModuleGlobalMain.Mytable307_.RecordCount > 0 Then
                ModuleGlobalMain.Mytable307_.MoveFirst()
                stockistcode = IIf(IsDBNull(ModuleGlobalMain.Mytable307_.Fields("batchno").Value), "", ModuleGlobalMain.Mytable307_.Fields("batchno").Value)
            End If
            stockistcode = ""
            ' When cdt2 is after the cutoff in this comparison, the routine returns before
            ' Mytable307_ is emptied and before any file is deleted or written.
            If ModuleGlobalMain.cdt2 > CDate("16/06/2020") Then
                Exit Sub
            End If

            LocalCompName = ModuleGlobalMain.WArea
            ' RecordCount is checked first because ADO raises an error on MoveFirst over an empty
            ' recordset.
            If ModuleGlobalMain.Mytable307_.RecordCount > 0 Then
                ModuleGlobalMain.Mytable307_.MoveFirst()
                ' Deletes every row of Mytable307_, one current row at a time.
                Do Until ModuleGlobalMain.Mytable307_.EOF
                    ModuleGlobalMain.Mytable307_.Delete(AffectEnum.adAffectCurrent)
                    ModuleGlobalMain.Mytable307_.MoveNext()
                Loop
            End If

            'txt file
            Dim Fname7 As String = ""
            Dim fname8 As String = ""
            Dim fname9 As String = ""
            Dim fname10 As String = ""
            Dim fname_1 As String = ""
            Dim fname_2 As String = ""
            Dim fname_3 As String = ""
            Dim fname_4 As String = ""
            ' The day in the name comes from cdt1, but the month and year come from cdt2. With the
            ' wM = 0 defaults, yearfrom 01/04/2019 and yearto 31/03/2020 give cdt1 31/03/2019 and
            ' cdt2 01/04/2020, so the files are named with 31010420.
            fname_1 = Format(ModuleGlobalMain.cdt1, "dd")
            If fname_1.Trim.Length < 2 Then
                fname_1 = "0" & fname_1
            End If
            fname_2 = Format(ModuleGlobalMain.cdt2, "dd")
            If fname_2.Trim.Length < 2 Then
                fname_2 = "0" & fname_2
            End If
            fname_3 = Format(ModuleGlobalMain.cdt2, "MM")
            If fname_3.Trim.Length < 2 Then
                fname_3 = "0" & fname_3
            End If
            fname_4 = Format(ModuleGlobalMain.cdt2, "yy")
            If fname_4.Trim.Length < 2 Then
                fname_4 = "0" & fname_4
            End If

            ' The names are a prefix plus from-day, to-day, to-month and to-year. For example,
            ' 01/04/2019 to 30/04/2019 gives S01300419.txt, P01300419.txt, C01300419.txt and
            ' PC01300419.txt.
            Fname7 = "S" & fname_1 & fname_2 & fname_3 & fname_4 & ".txt"
            fname8 = "P" & fname_1 & fname_2 & fname_3 & fname_4 & ".txt"
            fname9 = "C" & fname_1 & fname_2 & fname_3 & fname_4 & ".txt"
            fname10 = "PC" & fname_1 & fname_2 & fname_3 & fname_4 & ".txt"

            ' Files from an earlier run for the same period are removed first, so the zip
            ' cannot pick up a stale file if a section does not write.
            If System.IO.File.Exists(ModuleGlobalMain.WArea & "\" & Fname7) Then
                System.IO.File.Delete(ModuleGlobalMain.WArea & "\" & Fname7)
            End If

            If System.IO.File.Exists(ModuleGlobalMain.WArea & "\" & fname8) Then
                System.IO.File.Delete(ModuleGlobalMain.WArea & "\" & fname8)
            End If

            If System.IO.File.Exists(ModuleGlobalMain.WArea & "\" & fname9) Then
                System.IO.File.Delete(ModuleGlobalMain.WArea & "\" & fname9)
            End If

            If System.IO.File.Exists(ModuleGlobalMain.WArea & "\" & fname10) Then
                System.IO.File.Delete(ModuleGlobalMain.WArea & "\" & fname10)
            End If

            'Company
            Qry = "select company.* from company"
            ' Only the first company row is read. If the table has no rows, the field read fails
            ' and is skipped, TradName stays empty, and the search below runs with an empty
            ' string.
            RsMyYear.Open(Qry, ModuleGlobalMain.G_con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
            TradName = RsMyYear.Fields("name").Value
            RsMyYear.Close()
            ' The array bound is an upper index, so there are 201 slots, 0 to 200. The search loop
            ' reads only slots 1 to 85.
            Dim Arrayppw As Object() = New Object(200) {}

            Arrayppw(1) = "SAMPLE STOCKIST 01"
            Arrayppw(2) = "SAMPLE STOCKIST 02"
            Arrayppw(3) = "SAMPLE STOCKIST 03"
            Arrayppw(4) = "SAMPLE STOCKIST 04"
            Arrayppw(5) = "SAMPLE STOCKIST 05"
            Arrayppw(6) = "SAMPLE STOCKIST 06"
            Arrayppw(7) = "SAMPLE STOCKIST 07"
            Arrayppw(8) = "SAMPLE STOCKIST 08"
            Arrayppw(9) = "SAMPLE STOCKIST 09"
            Arrayppw(10) = "SAMPLE STOCKIST 10"
            Arrayppw(11) = "SAMPLE STOCKIST 11"
            Arrayppw(12) = "SAMPLE STOCKIST 12"
            Arrayppw(13) = "SAMPLE STOCKIST 13"
            Arrayppw(14) = "SAMPLE STOCKIST 14"
            Arrayppw(15) = "SAMPLE STOCKIST 15"
            Arrayppw(16) = "SAMPLE STOCKIST 16"
            Arrayppw(17) = "SAMPLE STOCKIST 17"
            Arrayppw(18) = "SAMPLE STOCKIST 18"
            Arrayppw(19) = "SAMPLE STOCKIST 19"
            Arrayppw(20) = "SAMPLE STOCKIST 20"
            Arrayppw(21) = "SAMPLE STOCKIST 21"
            Arrayppw(22) = "SAMPLE STOCKIST 22"
            Arrayppw(23) = "SAMPLE STOCKIST 23"
            Arrayppw(24) = "SAMPLE STOCKIST 24"
            Arrayppw(25) = "SAMPLE STOCKIST 25"
            Arrayppw(26) = "SAMPLE STOCKIST 26"
            Arrayppw(27) = "SAMPLE STOCKIST 27"
            Arrayppw(28) = "SAMPLE STOCKIST 28"
            Arrayppw(29) = "SAMPLE STOCKIST 29"
            Arrayppw(30) = "SAMPLE STOCKIST 30"
            Arrayppw(31) = "SAMPLE STOCKIST 31"
            Arrayppw(32) = "SAMPLE STOCKIST 32"
            Arrayppw(33) = "SAMPLE STOCKIST 33"
            Arrayppw(34) = "SAMPLE STOCKIST 34"
            Arrayppw(35) = "SAMPLE STOCKIST 35"
            Arrayppw(36) = "SAMPLE STOCKIST 36"
            Arrayppw(37) = "SAMPLE STOCKIST 37"
            Arrayppw(38) = "SAMPLE STOCKIST 38"
            Arrayppw(39) = "SAMPLE STOCKIST 39"
            Arrayppw(40) = "SAMPLE STOCKIST 40"
            Arrayppw(41) = "SAMPLE STOCKIST 41"
            Arrayppw(42) = "SAMPLE STOCKIST 42"
            Arrayppw(43) = "SAMPLE STOCKIST 43"
            Arrayppw(44) = "SAMPLE STOCKIST 44"
            Arrayppw(45) = "SAMPLE STOCKIST 45"
            Arrayppw(46) = "SAMPLE STOCKIST 46"
            Arrayppw(47) = "SAMPLE STOCKIST 47"
            Arrayppw(48) = "SAMPLE STOCKIST 48"
            Arrayppw(49) = "SAMPLE STOCKIST 49"
            Arrayppw(50) = "SAMPLE STOCKIST 50"
            Arrayppw(51) = "SAMPLE STOCKIST 51"
            Arrayppw(52) = "SAMPLE STOCKIST 52"
            Arrayppw(53) = "SAMPLE STOCKIST 53"
            Arrayppw(54) = "SAMPLE STOCKIST 54"
            Arrayppw(55) = "SAMPLE STOCKIST 55"
            Arrayppw(56) = "SAMPLE STOCKIST 56"
            Arrayppw(57) = "SAMPLE STOCKIST 57"
            Arrayppw(58) = "SAMPLE STOCKIST 58"
            Arrayppw(59) = "SAMPLE STOCKIST 59"
            Arrayppw(60) = "SAMPLE STOCKIST 60"
            Arrayppw(61) = "SAMPLE STOCKIST 61"
            Arrayppw(62) = "SAMPLE STOCKIST 62"
            Arrayppw(63) = "SAMPLE STOCKIST 63"
            Arrayppw(64) = "SAMPLE STOCKIST 64"
            Arrayppw(65) = "SAMPLE STOCKIST 65"
            Arrayppw(66) = "SAMPLE STOCKIST 66"
            Arrayppw(67) = "SAMPLE STOCKIST 67"
            Arrayppw(68) = "SAMPLE STOCKIST 68"
            Arrayppw(69) = "SAMPLE STOCKIST 69"
            Arrayppw(70) = "SAMPLE STOCKIST 70"
            Arrayppw(71) = "SAMPLE STOCKIST 71"
            Arrayppw(72) = "SAMPLE STOCKIST 72"
            Arrayppw(73) = "SAMPLE STOCKIST 73"
            Arrayppw(74) = "SAMPLE STOCKIST 74"
            Arrayppw(75) = "SAMPLE STOCKIST 75"
            Arrayppw(76) = "SAMPLE STOCKIST 76"
            Arrayppw(77) = "SAMPLE STOCKIST 77"
            Arrayppw(78) = "SAMPLE STOCKIST 78"
            Arrayppw(79) = "SAMPLE STOCKIST 79"
            Arrayppw(80) = "SAMPLE STOCKIST 80"
            Arrayppw(81) = "SAMPLE STOCKIST 81"
            Arrayppw(82) = "SAMPLE STOCKIST 82"
            Arrayppw(83) = "SAMPLE STOCKIST 83"
            Arrayppw(84) = "SAMPLE STOCKIST 84"
            Arrayppw(84) = "SAMPLE STOCKIST 85"
            Arrayppw(85) = "SAMPLE STOCKIST 86"

            pass = TradName
            i = 1

            ' Each filled slot is passed with the trading name to SK_FindString. The loop stops at
            ' the first slot for which it returns True, and otherwise runs through slot 85.
            Do While i <= 85
                f = SK_FindString(Arrayppw(i), pass)
                If f Then
                    Exit Do
                End If
                If stockistcode <> "" Then
                    MsgBox("Database found  sucessfully")
                End If
                i = i + 1
            Loop
            stockistcode = StockistCodeA

            Dim d1, d2 As String
            'txt file
            d1 = ""
            d2 = ""

            ' The date is written as a #MM-dd-yyyy# literal for the OLE DB queries. For
            ' example, 5 April 2019 becomes #04-05-2019#, whatever the machine's short-date
            ' layout.
            d1 = "#" & ModuleGlobalMain.cdt1.ToString("MM-dd-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
            d2 = "#" & ModuleGlobalMain.cdt2.ToString("MM-dd-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"

            Dim strsql As String = ""
            ' ip lists every stock batch of every product sold in the period, not only the
            ' batches that were sold. A product with no stock row still appears, with a null
            ' batchno and expdate. Later expiry lookups and the T2 section read from this
            ' table.
            strsql = "Select product.*,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from  (product  left join stock As s On product.pno1=s.pno1) where product.pno1 In  (Select saledetail.pno1 from saledetail where invno In  (select sale.invno from sale where (invdate >= " & d1 & " And  sale.invdate<" & d2 & ")))"
            ' mpReturnDatatable runs these queries on G_DtoleCon, the OLE DB connection. The
            ' company read and the stock helper calls use G_con or its connection string instead.
            ip = mpReturnDatatable(strsql, G_DtoleCon)

            Dim ssql As String = ""
            ' Every query uses invdate >= d1 and < d2, so cdt2 itself is excluded. With the wM
            ' = 0 defaults, cdt2 is the day after yearto, so yearto is still included.
            ssql = "Select saledetail.* from saledetail where invno In (Select sale.invno from sale where invdate >= " & d1 & " And  sale.invdate<" & d2 & ")"

            ' Neither query has an ORDER BY, so the P, PC and T3 rows follow whatever order the
            ' provider returns for saledetail.
            dt = mpReturnDatatable(ssql, G_DtoleCon)

            ' The Wait form shows progress. Each section sets Maximum to its own row count
            ' before its loop.
            Wait.Show()
            ' rowindex is shared by every section and reset to 0 before each loop. The progress
            ' bar Value is always below Maximum, because the loop stops at the row count.
            Dim rowindex As Integer
            rowindex = 0
            Wait.ProgressBar1.Maximum = dt.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Data..."

            Dim pcode As String = ""
            Dim ItemNumber As String = ""
            Dim Mchallan As String = ""
            Dim MInvDate As String = ""
            Dim Totalqty As String = ""
            Dim bfrqty As String = ""
            Dim rate As String = ""
            Dim Taxamt As String = ""
            Dim batchnoss As String = ""
            Dim DEV3_Expiry As String = ""
            Dim gstPercentageCharge As String = ""
            Dim stocktype As String = ""
            Dim strLine As String = ""
            ' sb first gathers the sales rows of the P file, is cleared for the return rows, and
            ' is then replaced by a new builder for the customer file.
            Dim sb As StringBuilder

            sb = New System.Text.StringBuilder
            strLine = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"

            ' DoEvents lets the Wait form repaint before the long loops.
            Application.DoEvents()

            ' The column header is the first line of the P file. Because the returns are appended
            ' without a header, the single header covers both kinds of rows.
            sb.AppendLine(strLine)
            rowindex = 0

            While rowindex < dt.Rows.Count
                Wait.ProgressBar1.Value = rowindex
                ' If no sale header has this invno, Find leaves Mytable5_ at EOF. The field reads
                ' then fail and are skipped, so pcode and MInvDate keep their values from the
                ' previous line.
                Mchallan = dt.Rows(rowindex).Item("invno").ToString
                ' ADO Find searches forward from the current row, so MoveFirst makes each
                ' lookup scan the whole recordset.
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & Mchallan & "'")

                ' BuyerCode is the party code from the sale header, not from the detail line.
                pcode = Mytable5_.Fields("pcode").Value.ToString

                ItemNumber = dt.Rows(rowindex).Item("pno1").ToString

                If IsDBNull(Mytable5_.Fields("invdate").Value) Then
                    MInvDate = ""
                Else
                    ' The bill date is written as ddMMyyyy. For example, 5 April 2019 becomes
                    ' 05042019.
                    MInvDate = Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy")
                End If

                ' DataRow values go through ToString, so a null quantity, rate or amount is
                ' written as an empty field padded with spaces, and numbers keep the provider's
                ' own text form.
                Totalqty = dt.Rows(rowindex).Item("quantity").ToString
                bfrqty = dt.Rows(rowindex).Item("freequantity").ToString
                rate = dt.Rows(rowindex).Item("rate").ToString
                Taxamt = dt.Rows(rowindex).Item("amount").ToString
                ' The batch number is placed inside single quotes in the ip filter below, so it is
                ' compared as text against the batchno column.
                batchnoss = dt.Rows(rowindex).Item("batchno").ToString
                DEV3_Expiry = ""
                ' The expiry comes from the ip row matching both product and batch. If no row
                ' matches, the expiry is written blank.
                Dim rdm_New As System.Data.DataRow() = ip.Select("pno1=" & ItemNumber.ToString & " and batchno='" & batchnoss & "'")
                If rdm_New.Length > 0 Then
                    If IsDBNull(rdm_New(0)("expdate")) Then
                        DEV3_Expiry = ""
                    Else
                        Dim expiryDate As DateTime
                        Dim myDate As DateTime
                        myDate = Date.MinValue
                        expiryDate = CDate(rdm_New(0)("expdate"))
                        ' The expiry is moved to the last day of its month. For example, 10
                        ' Feb 2021 becomes 28022021, and Feb 2024 gives 29022024.
                        myDate = New DateTime(expiryDate.Year, expiryDate.Month, DateTime.DaysInMonth(expiryDate.Year, expiryDate.Month))
                        DEV3_Expiry = Format(myDate, "ddMMyyyy")
                    End If
                End If

                Dim taxper As String = ""
                taxper = dt.Rows(rowindex).Item("taxper").ToString

                ' An empty tax name writes 0 as the GST percentage, with no lookup.
                If taxper = "" Then
                    ' Assigning 0 to this String variable stores the text 0, which is what the GST
                    ' column receives.
                    gstPercentageCharge = 0
                Else
                    ' All tax rows sharing the tax name are summed. For example, two rows of 6
                    ' and 6 give 12. MoveFirst is needed because the previous loop left the
                    ' recordset at EOF.
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxper & "'"
                    Dim percent As Double = 0
                    Do While Not Mytable70_.EOF
                        percent = percent + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    ' The filter is cleared so that later MoveFirst and Find calls on
                    ' Mytable70_ see every row again.
                    Mytable70_.Filter = ""
                    gstPercentageCharge = percent.ToString
                End If

                ' Every row of the sales loop gets type S, while the returns loop sets the type
                ' from the credit line status.
                stocktype = "S"

                ' This is a pipe-delimited line with fixed pads per field. The dates, GST and
                ' type are not padded, so the line length varies only with those fields. A
                ' value longer than its pad is written in full, not cut.
                strLine = pcode.PadRight(15) & "|" & ItemNumber.PadRight(50) & "|" & Mchallan.PadRight(20) & "|" & MInvDate & "|" & _
                          Totalqty.PadRight(100) & "|" & bfrqty.PadRight(100) & "|" & rate.PadRight(8) & "|" & _
                            Taxamt.PadRight(50) & "|" & batchnoss.PadRight(50) & "|" & DEV3_Expiry & "|" & gstPercentageCharge & "|" & stocktype.PadRight(1)
                ' AppendLine ends each row with Environment.NewLine, which is CR LF on Windows.
                ' The file therefore has one record per line, with no trailing delimiter.
                sb.AppendLine(strLine)
                strLine = ""
                rowindex = rowindex + 1
            End While

            ' The first write to the P file overwrites it. The sales-return section below
            ' appends to the same file without a second header row.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & fname8, sb.ToString, False)

            ' Each completion message is modal, so the export pauses after every section until the
            ' user clicks OK, in both wM modes.
            MsgBox("Sale Txt File Completed sucessfully")
            ' Clearing the builder lets the returns loop collect only return rows. Those rows are
            ' then appended after the sales rows already on disk.
            sb.Clear()
            strLine = ""
            Dim ds As New Global.System.Data.DataTable

            Dim strds As String
            strds = ""
            ' Credit lines with status P are left out. All other statuses go into the sales
            ' file as returns.
            strds = "select creditdetail.* from creditdetail where status not in('P') and creditno in (select credit.creditno from credit
            where creditdate >= " & d1 & " And  creditdate<" & d2 & ")"
            ' ds first holds the credit lines, then is reloaded with the party rows for the
            ' customer file.
            ds = mpReturnDatatable(strds, G_DtoleCon)
            ' The bar is rescaled to the credit line count because ds, not dt, drives this loop.
            Wait.ProgressBar1.Maximum = ds.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Data(Sales Return)..."

            rowindex = 0
            Dim statuscreditsalesreturn As String = ""

            While rowindex < ds.Rows.Count
                Wait.ProgressBar1.Value = rowindex
                ' Here Mchallan holds a credit number. It is looked up in Mytable18_, the credit
                ' headers, with a quoted criterion, just as invno is looked up in the sales loop.
                Mchallan = ds.Rows(rowindex).Item("creditno").ToString
                Mytable18_.MoveFirst()
                Mytable18_.Find("creditno='" & Mchallan & "'")

                pcode = Mytable18_.Fields("pcode").Value.ToString

                ItemNumber = ds.Rows(rowindex).Item("pno1").ToString

                If IsDBNull(Mytable18_.Fields("creditdate").Value) Then
                    MInvDate = ""
                Else
                    MInvDate = Format(Mytable18_.Fields("creditdate").Value, "ddMMyyyy")
                End If

                Totalqty = ds.Rows(rowindex).Item("quantity").ToString
                ' Return lines take their free quantity from quantityfree and their rate from
                ' rate1. The sales lines use freequantity and rate for the same columns.
                bfrqty = ds.Rows(rowindex).Item("quantityfree").ToString
                rate = ds.Rows(rowindex).Item("rate1").ToString
                Taxamt = ds.Rows(rowindex).Item("amount").ToString
                batchnoss = ds.Rows(rowindex).Item("batchno").ToString
                DEV3_Expiry = ""
                Dim rdm_New As System.Data.DataRow() = ip.Select("pno1=" & ItemNumber.ToString & " and batchno='" & batchnoss & "'")
                If rdm_New.Length > 0 Then
                    If IsDBNull(rdm_New(0)("expdate")) Then
                        DEV3_Expiry = ""
                    Else
                        Dim expiryDate As DateTime
                        Dim myDate As DateTime
                        myDate = Date.MinValue
                        expiryDate = CDate(rdm_New(0)("expdate"))
                        myDate = New DateTime(expiryDate.Year, expiryDate.Month, DateTime.DaysInMonth(expiryDate.Year, expiryDate.Month))
                        DEV3_Expiry = Format(myDate, "ddMMyyyy")
                    End If
                End If

                ' For returns the tax name comes from the taxtype column of creditdetail. The
                ' summing over Mytable70_ is the same as for sales.
                Dim ttaxpertype As String = ""
                ttaxpertype = ds.Rows(rowindex).Item("taxtype").ToString

                If ttaxpertype = "" Then
                    gstPercentageCharge = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & ttaxpertype & "'"
                    Dim percent As Double = 0
                    Do While Not Mytable70_.EOF
                        percent = percent + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    gstPercentageCharge = percent.ToString
                End If

                ' For example, a credit line with status E is written with type E, because only F
                ' is remapped.
                statuscreditsalesreturn = ds.Rows(rowindex).Item("status").ToString

                ' Return status F (any case) is written as transaction type N. Any other
                ' status is written unchanged as the type.
                If statuscreditsalesreturn.ToUpper = "F" Then
                    stocktype = "N"
                Else
                    stocktype = statuscreditsalesreturn
                End If

                ' This line does not pad the type to one character as the sales line does. A
                ' status longer than one character is therefore written in full.
                strLine = pcode.PadRight(15) & "|" & ItemNumber.PadRight(50) & "|" & Mchallan.PadRight(20) & "|" & MInvDate & "|" & _
                          Totalqty.PadRight(100) & "|" & bfrqty.PadRight(100) & "|" & rate.PadRight(8) & "|" & _
                            Taxamt.PadRight(50) & "|" & batchnoss.PadRight(50) & "|" & DEV3_Expiry & "|" & gstPercentageCharge & "|" & stocktype

                sb.AppendLine(strLine)
                strLine = ""

                rowindex = rowindex + 1
            End While

            ' This appends to the P file that the sales section created.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & fname8, sb.ToString, True)
            MsgBox("Sale return Txt File sucessfully")

            ' This section walks dt again, so the PC file gets exactly one sales row for each
            ' sales row in the P file, in the same order.
            Wait.ProgressBar1.Maximum = dt.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Pin Code Wise Sales Data..."

            Dim PcpinExcel As String = ""
            Dim MItemNumber As String = ""
            Dim MsaleQty As String = ""
            Dim MshschemeFreeQty As String = ""
            Dim MsarateExcel As String = ""
            Dim MsAmtExcel As String = ""
            Dim MBatchNoExcel As String = ""
            Dim MBatchExpiryExcel As String = ""
            Dim MgstExcel As String = ""
            Dim SalesTypeExcel As String = ""
            Dim pcodesm As String = ""
            Dim strLine1 As String = ""
            Dim sc As StringBuilder

            sc = New System.Text.StringBuilder
            ' The PC layout has no bill number, bill date, rate or amount column. A row is
            ' identified only by pin code, product, quantities, batch, expiry, GST and type.
            strLine1 = "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType"

            Application.DoEvents()

            sc.AppendLine(strLine1)

            rowindex = 0

            While rowindex < dt.Rows.Count
                Wait.ProgressBar1.Value = rowindex

                Mchallan = dt.Rows(rowindex).Item("invno").ToString

                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & Mchallan & "'")

                ' pcodesm is the buyer's party code from the sale header. It is used below as an
                ' unquoted numeric criterion on Mytable3_.
                pcodesm = Mytable5_.Fields("pcode").Value.ToString

                Mytable3_.MoveFirst()
                ' The customer's pin code is looked up through the sale header's pcode.
                ' MoveFirst lets Find scan from the start.
                Mytable3_.Find("pcode=" & pcodesm)

                ' If the party is not found, the pincode read fails and PcpinExcel keeps the
                ' previous row's value. A null pin code turns into an empty field.
                PcpinExcel = Mytable3_.Fields("pincode").Value.ToString

                MItemNumber = dt.Rows(rowindex).Item("pno1").ToString

                MsaleQty = dt.Rows(rowindex).Item("quantity").ToString
                MshschemeFreeQty = dt.Rows(rowindex).Item("freequantity").ToString
                MsarateExcel = dt.Rows(rowindex).Item("rate").ToString
                MsAmtExcel = dt.Rows(rowindex).Item("amount").ToString
                MBatchNoExcel = dt.Rows(rowindex).Item("batchno").ToString

                MBatchExpiryExcel = ""
                ' The expiry lookup is the same as in the P file. A line whose product and batch
                ' have no ip row gets a blank expiry.
                Dim rdm_New1 As System.Data.DataRow() = ip.Select("pno1=" & MItemNumber.ToString & " and batchno='" & MBatchNoExcel & "'")
                If rdm_New1.Length > 0 Then
                    If IsDBNull(rdm_New1(0)("expdate")) Then
                        MBatchExpiryExcel = ""
                    Else
                        Dim expiryDate As DateTime
                        Dim myDate As DateTime
                        myDate = Date.MinValue
                        expiryDate = CDate(rdm_New1(0)("expdate"))
                        myDate = New DateTime(expiryDate.Year, expiryDate.Month, DateTime.DaysInMonth(expiryDate.Year, expiryDate.Month))
                        MBatchExpiryExcel = Format(myDate, "ddMMyyyy")
                    End If
                End If

                Dim taxper As String = ""
                taxper = dt.Rows(rowindex).Item("taxper").ToString

                If taxper = "" Then
                    ' As in the P file, an empty tax name writes the text 0 with no lookup.
                    MgstExcel = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxper & "'"
                    Dim percent As Double = 0
                    Do While Not Mytable70_.EOF
                        percent = percent + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    MgstExcel = percent.ToString
                End If

                SalesTypeExcel = "S"

                ' The pin code is padded to 6 characters. Sales rows always carry type S.
                strLine1 = PcpinExcel.PadRight(6) & "|" & MItemNumber.PadRight(50) & "|" & _
                       MsaleQty.PadRight(100) & "|" & MshschemeFreeQty.PadRight(100) & "|" & _
                        MBatchNoExcel.PadRight(50) & "|" & _
                         MBatchExpiryExcel & "|" & _
                            MgstExcel & "|" & _
                                SalesTypeExcel.PadRight(1)

                sc.AppendLine(strLine1)

                strLine1 = ""

                rowindex = rowindex + 1
            End While

            ' The PC file is overwritten here, and the return rows below are appended to it.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & fname10, sc.ToString, False)
            ' Clearing sc keeps the sales rows, already written to disk, from being appended again
            ' with the returns.
            sc.Clear()
            strLine1 = ""

            'sales return pin code
            rowindex = 0
            ' The return rows come from the same ds credit lines as the P file returns, so both
            ' files list the same returns in the same order.
            Wait.ProgressBar1.Maximum = ds.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Pin Code Wise Sales Data(Sales Return)..."

            Dim MsnoCrcd As String = ""

            While rowindex < ds.Rows.Count
                Wait.ProgressBar1.Value = rowindex
                Mchallan = ds.Rows(rowindex).Item("creditno").ToString
                Mytable18_.MoveFirst()
                Mytable18_.Find("creditno='" & Mchallan & "'")
                ' The pin code of a return comes from the party on the credit header, found the
                ' same way as for sales.
                pcodesm = Mytable18_.Fields("pcode").Value.ToString
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & pcodesm)

                PcpinExcel = Mytable3_.Fields("pincode").Value.ToString

                MItemNumber = ds.Rows(rowindex).Item("pno1").ToString

                MsaleQty = ds.Rows(rowindex).Item("quantity").ToString
                MshschemeFreeQty = ds.Rows(rowindex).Item("quantityfree").ToString
                MsarateExcel = ds.Rows(rowindex).Item("rate1").ToString
                MsAmtExcel = ds.Rows(rowindex).Item("amount").ToString
                MBatchNoExcel = ds.Rows(rowindex).Item("batchno").ToString
                MBatchExpiryExcel = ""

                Dim rdm_New As System.Data.DataRow() = ip.Select("pno1=" & MItemNumber.ToString & " and batchno='" & MBatchNoExcel & "'")
                If rdm_New.Length > 0 Then
                    If IsDBNull(rdm_New(0)("expdate")) Then
                        MBatchExpiryExcel = ""
                    Else
                        Dim expiryDate As DateTime
                        Dim myDate As DateTime
                        myDate = Date.MinValue
                        expiryDate = CDate(rdm_New(0)("expdate"))
                        myDate = New DateTime(expiryDate.Year, expiryDate.Month, DateTime.DaysInMonth(expiryDate.Year, expiryDate.Month))
                        MBatchExpiryExcel = Format(myDate, "ddMMyyyy")
                    End If
                End If

                Dim taxtype As String = ""
                taxtype = ds.Rows(rowindex).Item("taxtype").ToString

                If taxtype = "" Then
                    MgstExcel = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxtype & "'"
                    Dim percent As Double = 0
                    Do While Not Mytable70_.EOF
                        percent = percent + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    MgstExcel = percent.ToString
                End If

                MsnoCrcd = ds.Rows(rowindex).Item("status").ToString

                ' This is the same F to N mapping as in the return rows of the P file.
                If MsnoCrcd.ToUpper = "F" Then
                    SalesTypeExcel = "N"
                Else
                    SalesTypeExcel = MsnoCrcd
                End If

                strLine1 = PcpinExcel.PadRight(6) & "|" & MItemNumber.PadRight(50) & "|" & _
                      MsaleQty.PadRight(100) & "|" & MshschemeFreeQty.PadRight(100) & "|" & _
                       MBatchNoExcel.PadRight(50) & "|" & _
                        MBatchExpiryExcel & "|" & _
                           MgstExcel & "|" & _
                               SalesTypeExcel.PadRight(1)

                sc.AppendLine(strLine1)

                strLine1 = ""
                rowindex = rowindex + 1
            End While

            ' This appends the return rows after the sales rows. The PC file has one header line,
            ' followed by sales, then returns.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & fname10, sc.ToString, True)
            MsgBox("Pin Code Wise Txt sucessfully")

            'Customer table
            Dim strdate As String
            strdate = ""
            ' Only parties with at least one sale in the period are exported. Each party
            ' appears once, because party is filtered with IN rather than joined.
            strdate = "select party.* from party where pcode in (select sale.pcode from sale where (invdate >= " & d1 & " And  sale.invdate<" & d2 & "))"

            ' ds is reloaded here with party rows, so the credit lines are no longer available.
            ' Both return sections have to run before this point.
            ds = mpReturnDatatable(strdate, G_DtoleCon)

            Wait.Show()

            Dim i11 As Integer
            i11 = 0
            Wait.ProgressBar1.Maximum = ds.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Customer Master Data..."

            Dim mName As String = ""
            Dim Mrcpdate As String = ""
            Dim Mrcpbatchno As String = ""
            Dim Mexpdatedate As String = ""
            Dim Mrcpbatchno1 As String = ""
            Dim MCity As String = ""
            Dim mstate As String = ""
            Dim mpincode As String = ""

            sb = New System.Text.StringBuilder
            Dim strLinecust As String
            strLinecust = ""

            ' The header names 22 columns, and each data row below writes 22 fields in the same
            ' order.
            strLinecust = "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN"

            Application.DoEvents()

            sb.AppendLine(strLinecust)
            i11 = 0

            While i11 < ds.Rows.Count
                Wait.ProgressBar1.Value = i11
                ' The UserId column carries stockistcode for every customer row.
                mName = stockistcode
                ' A null pcode cannot satisfy the IN filter, so every party row has a code here.
                Mrcpdate = ds.Rows(i11).Item("pcode")
                Mrcpbatchno = ds.Rows(i11).Item("pname").ToString
                Mexpdatedate = IIf(IsDBNull(ds.Rows(i11).Item("address1")), "", ds.Rows(i11).Item("address1").ToString)
                ' Address lines are cut to 50 characters before being padded to 100. For
                ' example, a 70-character address keeps its first 50 characters plus 50
                ' spaces.
                If Mexpdatedate.Length > 50 Then
                    Mexpdatedate = Mexpdatedate.Substring(0, 50)
                End If
                'LocAdd2
                Mrcpbatchno1 = IIf(IsDBNull(ds.Rows(i11).Item("address2")), "", ds.Rows(i11).Item("address2").ToString)
                If Mrcpbatchno1.Length > 50 Then
                    Mrcpbatchno1 = Mrcpbatchno1.Substring(0, 50)
                End If
                'LocAdd3
                Dim Mrcpbatchno2 As String = IIf(IsDBNull(ds.Rows(i11).Item("address3")), "", ds.Rows(i11).Item("address3").ToString)
                If Mrcpbatchno2.Length > 50 Then
                    Mrcpbatchno2 = Mrcpbatchno2.Substring(0, 50)
                End If
                'LocCity
                MCity = IIf(IsDBNull(ds.Rows(i11).Item("city")), "", ds.Rows(i11).Item("city").ToString)
                'LocState
                mstate = IIf(IsDBNull(ds.Rows(i11).Item("state")), "", ds.Rows(i11).Item("state").ToString)
                'LocArea
                Dim marea As String = IIf(IsDBNull(ds.Rows(i11).Item("city")), "", ds.Rows(i11).Item("city").ToString)
                'LocPincode
                mpincode = IIf(IsDBNull(ds.Rows(i11).Item("pincode")), "", ds.Rows(i11).Item("pincode").ToString)
                'Keyperson
                Dim mKeyPersonExcel As String = IIf(IsDBNull(ds.Rows(i11).Item("contactperson")), "", ds.Rows(i11).Item("contactperson").ToString)
                'Cell
                Dim mCellExcel As String = IIf(IsDBNull(ds.Rows(i11).Item("phone1")), "", ds.Rows(i11).Item("phone1").ToString)
                'Phone
                Dim mPhoneExcel As String = IIf(IsDBNull(ds.Rows(i11).Item("phone2")), "", ds.Rows(i11).Item("phone2").ToString)
                Dim mEmailExcel As String = IIf(IsDBNull(ds.Rows(i11).Item("email")), "", ds.Rows(i11).Item("email").ToString)
                'Drug Lic1
                Dim mDrugmLic1Excel As String = ds.Rows(i11).Item("dlno").ToString
                'Drug Lic2
                Dim mDrugmLic2Excel As String = ds.Rows(i11).Item("dlno2").ToString
                'Drug Lic3
                Dim mDrugmLic3Excel As String = ""
                'Drug Lic4
                Dim mDrugmLic4Excel As String = ""
                'Drug Lic5
                Dim mDrugmLic5Excel As String = ""
                'Drug Lic6
                Dim mDrugmLic6Excel As String = ""
                'PAN
                Dim mPANExcel As String = ds.Rows(i11).Item("pancardno").ToString
                'GSTIN
                Dim mGSTINExcel As String = ds.Rows(i11).Item("bstno").ToString

                ' When no field exceeds its pad, a customer line is 1050 characters of fields plus
                ' 21 pipes, 1071 in all. The three address lines can never exceed their pads
                ' because they are cut to 50 above.
                strLinecust = mName.PadRight(10) & "|" & Mrcpdate.PadRight(20) & "|" & Mrcpbatchno.PadRight(50) & "|" & Mexpdatedate.PadRight(100) & "|" & _
                             Mrcpbatchno1.PadRight(100) & "|" & Mrcpbatchno2.PadRight(100) & "|" & MCity.PadRight(50) & "|" & _
                           mstate.PadRight(50) & "|" & marea.PadRight(50) & "|" & mpincode.PadRight(10) & "|" & _
                               mKeyPersonExcel.PadRight(50) & "|" & mCellExcel.PadRight(100) & "|" & _
                           mPhoneExcel.PadRight(100) & "|" & mEmailExcel.PadRight(100) & "|" & mDrugmLic1Excel.PadRight(20) & _
                              "|" & mDrugmLic2Excel.PadRight(20) & "|" & mDrugmLic3Excel.PadRight(20) & "|" & mDrugmLic4Excel.PadRight(20) & "|" & mDrugmLic5Excel.PadRight(20) & _
                              "|" & mDrugmLic6Excel.PadRight(20) & "|" & mPANExcel.PadRight(20) & "|" & mGSTINExcel.PadRight(20)

                sb.AppendLine(strLinecust)
                strLine = ""

                i11 = i11 + 1
            End While

            ' The C file is written in one piece and overwrites any earlier file, so it holds
            ' exactly the header plus one line per party.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & fname9, sb.ToString, False)

            MsgBox("CustomerDataTxt File Created sucessfully")

            Dim strinvh As String = ""
            ' ip is reloaded with the same query before the T2 section reads it.
            strinvh = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from  (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in  (select saledetail.pno1 from saledetail where invno in  (select sale.invno from sale where (invdate  >= " & d1 & " And  sale.invdate<" & d2 & ")))"
            ip = mpReturnDatatable(strinvh, G_DtoleCon)

            'Invoice Header
            Dim qryinvoiceh1 As String = ""
            Dim Dtinvoiceh As New Global.System.Data.DataTable

            ' This returns one row per sale line that matches a stock row on product and
            ' batch. A product sold on several lines therefore gets several T1 rows, and sale
            ' lines without a matching stock batch are dropped.
            qryinvoiceh1 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname as CompanyName,product.company,  stock.batchno,stock.salerate as pts, stock.traderate as ptr,stock.mrp as smrp,stock.expdate from ((((sale inner join saledetail on sale.invno=saledetail.invno)  inner join stock on saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno)  inner join product on saledetail.pno1=product.pno1)  left join party on product.company=party.pcode) where (sale.invdate >= " & d1 & " And  sale.invdate<" & d2 & ")"

            ' Dtinvoiceh drives the T1 loop. Each of its rows triggers one quantity query and two
            ' stock helper calls, so the time grows with the number of matching sale lines.
            Dtinvoiceh = mpReturnDatatable(qryinvoiceh1, G_DtoleCon)

            Wait.Show()
            rowindex = 0
            Wait.ProgressBar1.Maximum = Dtinvoiceh.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data HEADER1..."

            Dim lnrapr As String = ""
            Dim lnrmae As String = ""
            Dim RowNo As String = ""
            Dim srnoP As String = ""
            Dim company As String = ""
            Dim CompanyName As String = ""
            Dim itemcodeP As String = ""
            Dim Pname1 As String = ""
            Dim pack As String = ""
            Dim pno As String = ""
            Dim ptsP As String = ""
            Dim ptrP As String = ""
            Dim mrpP As String = ""
            Dim openstockP As String = ""
            Dim SaleQtyP As String = ""
            Dim bonusqtyP As String = ""
            Dim sureturnqty As String = ""
            Dim exprcptqty As String = ""
            Dim gsttaxper As String = ""
            Dim hsnP As String = ""
            Dim PurchQtyP As String = ""
            Dim Purretur As String = ""
            Dim ExpiratQty As String = ""
            Dim Adjustqty As String = ""
            Dim Clsionstockqty As String = ""
            Dim instsaleqty As String = ""
            Dim Header1 As String = ""
            Dim strTranRow1 As String = ""
            Dim strLineT1 As String = ""
            Dim sc0 As StringBuilder

            sc0 = New System.Text.StringBuilder
            Header1 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
            ' ToDate in the header is cdt2 itself, which the queries exclude. For example, a run
            ' with cdt1 01/04/2019 and cdt2 01/05/2019 writes 01042019 and 01052019, while the
            ' data ends on 30/04/2019.
            lnrapr = Format(ModuleGlobalMain.cdt1, "ddMMyyyy")
            lnrmae = Format(ModuleGlobalMain.cdt2, "ddMMyyyy")
            ' The H1 header carries format version 1, the stockist code padded to 10, and both
            ' period dates as ddMMyyyy.
            strLine = "H1|1|" & stockistcode.PadRight(10) & "|" & lnrapr.PadRight(8) & "|" & lnrmae.PadRight(8)
            sc0.AppendLine(strLine)
            strTranRow1 = "Transactionrow|SrNo|Companycode|Companyname|Itemcode|Itemname|PACK|UPC|PTS|PTR|MRP|Openingstock|SalesQty|Bonusqty|SalesReturn|ExpiryIn|GST|HSNCode|PurchasesorReciepts|Purchasereturn|Expiryout|Adjustments|ClosingStock|InstitutionalSales"
            Application.DoEvents()
            rowindex = 0
            Mpno1 = 0

            While rowindex < Dtinvoiceh.Rows.Count
                Wait.ProgressBar1.Value = rowindex
                RowNo = "T1"
                ' The serial number follows the source row, so rows skipped because they have
                ' no movement leave gaps in the numbering.
                srnoP = rowindex + 1
                CompanyName = Dtinvoiceh.Rows(rowindex).Item("companyname").ToString
                company = Dtinvoiceh.Rows(rowindex).Item("company").ToString
                itemcodeP = Dtinvoiceh.Rows(rowindex).Item("PNO1").ToString
                ' Mpno1 feeds the quantity query through LTrim(Str(...)). For example, 42 becomes
                ' " 42" and then 42.
                Mpno1 = CInt(Dtinvoiceh.Rows(rowindex).Item("PNO1").ToString)
                Pname1 = Dtinvoiceh.Rows(rowindex).Item("pname").ToString
                ' Str puts a leading space before a positive number and LTrim removes it. For
                ' example, pack1 10 and pack2 1 give 10x1.
                pack = LTrim(Str(Dtinvoiceh.Rows(rowindex).Item("pack1").ToString)) & "x" & LTrim(Str(Dtinvoiceh.Rows(rowindex).Item("pack2").ToString))
                pno = Dtinvoiceh.Rows(rowindex).Item("pno").ToString
                ptsP = LTrim(Str(Dtinvoiceh.Rows(rowindex).Item("pts").ToString))
                ptrP = Dtinvoiceh.Rows(rowindex).Item("ptr").ToString
                mrpP = LTrim(Str(Dtinvoiceh.Rows(rowindex).Item("smrp").ToString))
                ' Opening stock is taken as of cdt1 for this product, over all its batches.
                openstockP = ReturnOpeningStock_Oledb(CLng(Val(Dtinvoiceh.Rows(rowindex).Item("pNO1").ToString)), ModuleGlobalMain.cdt1, ModuleGlobalMain.G_con.ConnectionString, "", "")

                Dim tbqty As System.Data.DataTable
                ' Each UNION branch returns a single row tagged by tp, so the branches never
                ' merge. A branch with no matching rows returns a null sum, which is read as 0
                ' below.
                Dim qryqty As String = "SELECT 'sale' as tp,sum(saledetail.quantity) as qt1, sum(freequantity) As Fqt1 from sale inner join saledetail on sale.invno=saledetail.invno where (invdate >=" & d1 & " And  sale.invdate<" & d2 & ") and saledetail.pno1 = " & LTrim(Str(Mpno1)) & _
                    " union  Select 'credit' as tp, sum(quantity+quantityfree) As qt1, 0 As Fqt1 from credit inner join creditdetail on credit.creditno=creditdetail.creditno where (credit.creditdate >=" & d1 & " And  credit.creditdate<" & d2 & ") And pno1 = " & LTrim(Str(Mpno1)) & _
                    " union  Select 'ExiparyIn' as tp, sum(quantity+quantityfree) As qt1, 0 As Fqt1 from creditdetail where creditno In (Select credit.creditno from credit where (credit.creditdate >=" & d1 & " And  credit.creditdate<" & d2 & ")) And pno1 = " & LTrim(Str(Mpno1)) & " And status='E'" & _
                    " union  Select 'PurchaseQty' as tp, sum(qtybilled+qtyfree) As qt1, 0 As Fqt1 from purchasedetail where sno In (Select purchase.sno from purchase where (sdate >=" & d1 & " And  purchase.sdate<" & d2 & ")) And pno1 = " & LTrim(Str(Mpno1)) & _
                    " union  Select 'dbnoteorPurReturn' as tp, sum(quantity+quantityfree) As qt1, 0 As Fqt1 from debitdetail inner join debit On debitdetail.creditno = debit.creditno where debit.creditno In (Select debit.creditno from debit where (creditdate >=" & d1 & " And  creditdate<" & d2 & ")) And pno1 = " & LTrim(Str(Mpno1)) & _
                    " union  Select 'ExiparyOut' as tp, sum(quantity+freequantity) As qt1, 0 As Fqt1 from breakagedetail inner join breakage On breakagedetail.invno = breakage.invno  where breakage.invno In (Select breakage.invno from breakage  where (invdate >=" & d1 & " And  invdate<" & d2 & ")) And pno1 = " & LTrim(Str(Mpno1)) & _
                    " union  Select 'ShortageQty' as tp, sum(quantity+freequantity) As qt1, 0 As Fqt1 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno   where shortage.invno In (Select shortage.invno from shortage    where (invdate >=" & d1 & " And invdate <" & d2 & ")) And pno1 = " & LTrim(Str(Mpno1)) & _
                    " union  Select 'SurplsQty' as tp, sum(quantity+freequantity) As qt1, 0 As Fqt1 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno  where surplus.invno In (Select surplus.invno from surplus  where (invdate >=" & d1 & " And  invdate<" & d2 & ")) And pno1 = " & LTrim(Str(Mpno1))
                ' The totals are for the product over the whole period, not for the batch of this
                ' row. Every T1 row of the same product therefore carries the same movement
                ' quantities.
                tbqty = mpReturnDatatable(qryqty, G_DtoleCon)
                ' mflag is reset for each row, so whether a row is written depends only on that
                ' product's own totals.
                Dim mflag As Integer = 0

                ' In the sale branch, qt1 is the billed quantity and Fqt1 the free quantity. Every
                ' other branch folds free goods into qt1 and returns 0 as Fqt1.
                Dim rowq As System.Data.DataRow() = tbqty.Select("tp='sale'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        SaleQtyP = rowq(0)("qt1").ToString
                    Else
                        SaleQtyP = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    ' mflag becomes 1 when any of the movement quantities below is positive.
                    ' Only then is the T1 row written.
                    If mflag = 0 Then
                        If CDbl(SaleQtyP) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                ' The credit branch has no status filter, so lines with status E are counted here
                ' as sales return and again in the ExpiryIn total.
                rowq = tbqty.Select("tp='credit'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        sureturnqty = rowq(0)("qt1").ToString
                    Else
                        sureturnqty = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(sureturnqty) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                rowq = tbqty.Select("tp='ExiparyIn'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        exprcptqty = rowq(0)("qt1").ToString
                    Else
                        exprcptqty = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(exprcptqty) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                ' Purchases are matched by purchase.sno and dated by sdate, and their quantity is
                ' qtybilled plus qtyfree.
                rowq = tbqty.Select("tp='PurchaseQty'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        PurchQtyP = rowq(0)("qt1").ToString
                    Else
                        PurchQtyP = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(PurchQtyP) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                ' Debit notes are read as purchase returns. Their detail rows are joined to the
                ' header on creditno, and the header is dated by creditdate.
                rowq = tbqty.Select("tp='dbnoteorPurReturn'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        Purretur = rowq(0)("qt1").ToString
                    Else
                        Purretur = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(Purretur) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                rowq = tbqty.Select("tp='ExiparyOut'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        ExpiratQty = rowq(0)("qt1").ToString
                    Else
                        ExpiratQty = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(ExpiratQty) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                ' Because shortqty and surplusqty start at "0" on every row, the adjustment below
                ' never carries a value over from an earlier product.
                Dim shortqty As String = "0"
                rowq = tbqty.Select("tp='ShortageQty'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        shortqty = rowq(0)("qt1").ToString
                    Else
                        shortqty = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(shortqty) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                Dim surplusqty As String = "0"
                rowq = tbqty.Select("tp='SurplsQty'")
                If rowq.Length > 0 Then
                    If Not IsDBNull(rowq(0)("qt1")) Then
                        surplusqty = rowq(0)("qt1").ToString
                    Else
                        surplusqty = "0"
                    End If
                    If Not IsDBNull(rowq(0)("Fqt1")) Then
                        bonusqtyP = rowq(0)("Fqt1").ToString
                    Else
                        bonusqtyP = "0"
                    End If
                    If mflag = 0 Then
                        If CDbl(surplusqty) > 0 Then
                            mflag = 1
                        End If
                    End If
                End If

                ' Every branch above overwrites bonusqtyP, so the sale row is read again here. For
                ' example, a sale Fqt1 of 4 is written as 4, even though the last branch had set
                ' it to 0.
                rowq = tbqty.Select("tp='sale'")
                If rowq.Length > 0 AndAlso Not IsDBNull(rowq(0)("Fqt1")) Then
                    bonusqtyP = rowq(0)("Fqt1").ToString
                Else
                    bonusqtyP = "0"
                End If

                Dim taxsale As String = ""
                ' The GST percentage of a T1 row comes from the product's SALETAX tax name, not
                ' from the sale lines.
                taxsale = Dtinvoiceh.Rows(rowindex).Item("SALETAX").ToString
                If taxsale = "" Then
                    gsttaxper = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxsale & "'"
                    Dim percent As Double = 0
                    Do While Not Mytable70_.EOF
                        percent = percent + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    gsttaxper = percent.ToString
                End If

                ' The HSN column is filled from the product's ProdPack field.
                hsnP = Dtinvoiceh.Rows(rowindex).Item("ProdPack").ToString
                Adjustqty = ""
                ' Adjustments are surplus minus shortage. For example, a surplus of 5 and a
                ' shortage of 2 give 3, and the result can be negative.
                Adjustqty = CDbl(surplusqty) - CDbl(shortqty)
                ' Closing stock is requested as the opening stock of the day after cdt2, which
                ' matches the < d2 bound of the period.
                Clsionstockqty = ReturnOpeningStock_Oledb(CLng(Val(Dtinvoiceh.Rows(rowindex).Item("pNO1").ToString)), ModuleGlobalMain.cdt2.AddDays(1), ModuleGlobalMain.G_con.ConnectionString, "", "")
                ' Institutional sales are always written as 0.
                instsaleqty = "0"

                If mflag = 1 Then
                    ' When no value exceeds its pad, a T1 line is 229 characters of fields plus 23
                    ' pipes, 252 in all. Quantities are padded to 6, and longer values push the
                    ' later columns right.
                    strLineT1 = RowNo.PadRight(2) & "|" & srnoP.PadRight(5) & "|" & company.PadRight(10) & "|" & CompanyName.PadRight(30) & "|" & _
                                itemcodeP.PadRight(10) & "|" & Pname1.PadRight(40) & "|" & pack.PadRight(10) & "|" & pno.PadRight(16) & "|" & _
                                ptsP.PadRight(9) & "|" & ptrP.PadRight(9) & "|" & mrpP.PadRight(9) & "|" & openstockP.PadRight(6) & "|" & _
                                SaleQtyP.PadRight(6) & "|" & bonusqtyP.PadRight(6) & "|" & sureturnqty.PadRight(6) & "|" & exprcptqty.PadRight(6) & "|" & _
                                gsttaxper.PadRight(5) & "|" & hsnP.PadRight(8) & "|" & PurchQtyP.PadRight(6) & "|" & Purretur.PadRight(6) & "|" & _
                                ExpiratQty.PadRight(6) & "|" & Adjustqty.PadRight(6) & "|" & Clsionstockqty.PadRight(6) & "|" & instsaleqty.PadRight(6)
                    sc0.AppendLine(strLineT1)
                End If
                strLine = ""
                rowindex = rowindex + 1
            End While

            ' The S file holds, in order: H1, the T1 rows, F1, H2, the T2 rows, F2, H3, the T3
            ' rows, F3 and FF. This first write overwrites it, and every later section
            ' appends.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc0.ToString, False)
            MsgBox("Sales And Stock Header1 File Created sucessfully")

            ' For the footer steps, Maximum and Value are both 10, so the bar shows full.
            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FOOTER1..."

            Dim Footer1 As String = ""
            Dim sc1 As StringBuilder

            strLine = ""
            sc1 = New System.Text.StringBuilder

            Footer1 = "Footer1|COMPLETED"

            Application.DoEvents()
            Dim Ocs As String
            Dim dcs As String
            rowindex = 0
            Wait.ProgressBar1.Value = 10
            Ocs = "F1"
            dcs = "COMPLETED"

            ' Each section footer is the tag followed by COMPLETED padded to 9 characters.
            strLine = "F1|" & dcs.PadRight(9)
            sc1.AppendLine(strLine)

            strLine = ""

            ' F1 is appended right after the T1 rows, closing the first section of the S file.
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc1.ToString, True)

            'Header2
            Wait.ProgressBar1.Maximum = ip.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data HEADER2..."

            Dim RowNo1 As String = ""
            Dim SrNo1 As String = ""
            Dim Itemname As String = ""
            Dim Pack1 As String = ""
            Dim UPC As String = ""
            Dim Batchno As String = ""
            Dim Expirydt2 As String = ""
            Dim Closingqty2 As String = ""
            Dim strLine11 As String = ""
            Dim sc2 As StringBuilder

            sc2 = New System.Text.StringBuilder
            strLine11 = "Header2|FormatVersion|StockistCode|FromDate|ToDate"

            lnrapr = Format(ModuleGlobalMain.cdt1, "ddMMyyyy")
            lnrmae = Format(ModuleGlobalMain.cdt2, "ddMMyyyy")

            ' H2 is built exactly like H1, with the same version, stockist code and period dates,
            ' and only the tag differs.
            strLine = "H2|1|" & stockistcode.PadRight(10) & "|" & lnrapr.PadRight(8) & "|" & lnrmae.PadRight(8)
            sc2.AppendLine(strLine)
            ' This message appears before any H2 or T2 text reaches the file. Both are appended
            ' together after the loop.
            MsgBox("Sales And Stock Header2 File Created sucessfully")

            strLine11 = "Transactionrow|SrNo|Itemname|PACK|UPC|Batchnumber|Expirydate|Closingqty"

            Application.DoEvents()

            rowindex = 0
            ' There is one T2 row per product and batch in ip, including products with no
            ' stock row. For those, the batch and expiry are blank.
            While rowindex < ip.Rows.Count
                Wait.ProgressBar1.Value = rowindex

                RowNo1 = "T2"
                SrNo1 = rowindex + 1

                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(ip.Rows(rowindex).Item("company").ToString))

                Itemname = ip.Rows(rowindex).Item("pname").ToString
                Pack1 = LTrim(Str(ip.Rows(rowindex).Item("pack1").ToString)) & "x" & LTrim(Str(ip.Rows(rowindex).Item("pack2").ToString))
                UPC = ip.Rows(rowindex).Item("pno").ToString
                Batchno = ip.Rows(rowindex).Item("batchno").ToString
                Expirydt2 = ""

                ' The filter uses the row's own product and batch, so a row with a batch always
                ' finds at least itself. A null batchno never equals the empty quoted value, so
                ' such rows get a blank expiry.
                Dim rdm_New As System.Data.DataRow() = ip.Select("pno1=" & ip.Rows(rowindex).Item("pno1").ToString & " And batchno='" & Batchno & "'")
                If rdm_New.Length > 0 Then
                    If IsDBNull(rdm_New(0)("expdate")) Then
                        Expirydt2 = ""
                    Else
                        Dim expiryDate As DateTime
                        Dim myDate As DateTime
                        myDate = Date.MinValue
                        expiryDate = CDate(rdm_New(0)("expdate"))
                        myDate = New DateTime(expiryDate.Year, expiryDate.Month, DateTime.DaysInMonth(expiryDate.Year, expiryDate.Month))
                        Expirydt2 = Format(myDate, "ddMMyyyy")
                    End If
                End If

                ' Closing quantity is asked per batch as the stock on the day after cdt2, with
                ' the batch number passed in quotes.
                Closingqty2 = ReturnOpeningStock_Oledb(CLng(Val(ip.Rows(rowindex).Item("pNO1").ToString)), ModuleGlobalMain.cdt2.AddDays(1), ModuleGlobalMain.G_con.ConnectionString, "", "'" & Batchno & "'")

                ' When no value exceeds its pad, a T2 line is 98 characters of fields plus 7
                ' pipes, 105 in all.
                strLine = RowNo1.PadRight(2) & "|" & _
                            SrNo1.PadRight(6) & "|" & _
                              Itemname.PadRight(40) & "|" & _
                               Pack1.PadRight(10) & "|" & _
                                 UPC.PadRight(16) & "|" & _
                                  Batchno.PadRight(10) & "|" & _
                                    Expirydt2.PadRight(8) & "|" & _
                                     Closingqty2.PadRight(6)

                sc2.AppendLine(strLine)
                strLine = ""

                rowindex = rowindex + 1
            End While
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc2.ToString, True)

            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FOOTER2..."
            Dim Footer2 As String = ""
            Dim strLine2 As String = ""
            ' A fresh builder is needed here, because appending the footer to the old sc2 would
            ' write H2 and every T2 row a second time.
            sc2 = New System.Text.StringBuilder

            Footer2 = "Footer2|COMPLETED"

            Application.DoEvents()
            rowindex = 0
            Wait.ProgressBar1.Value = 10
            Dim Oc As String
            Dim dc As String
            Oc = "F2"

            dc = "COMPLETED"

            strLine2 = "F2|" & dc.PadRight(9)

            sc2.AppendLine(strLine2)

            strLine2 = ""

            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc2.ToString, True)

            'Header3
            Wait.ProgressBar1.Maximum = ip.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data HEADER3..."

            Dim recpt2 As String = ""
            Dim recpt3 As String = ""
            Dim recpt4 As String = ""
            Dim recpt5 As String = ""
            Dim recpt6 As String = ""
            Dim recpt7 As String = ""
            Dim recpt9 As String = ""
            Dim recpt12 As String = ""
            Dim MStockInvNo As String = ""
            Dim strLine22 As String = ""
            Dim sc3 As StringBuilder

            sc3 = New System.Text.StringBuilder
            strLine22 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
            lnrapr = Format(ModuleGlobalMain.cdt1, "ddMMyyyy")
            lnrmae = Format(ModuleGlobalMain.cdt2, "ddMMyyyy")

            ' H3 repeats the H1 layout with its own tag, so all three section headers carry the
            ' same stockist code and period dates.
            recpt12 = "H3|1|" & stockistcode.PadRight(10) & "|" & lnrapr.PadRight(8) & "|" & lnrmae.PadRight(8)
            sc3.AppendLine(recpt12)
            Application.DoEvents()

            strLine22 = "Transactionrow|SrNo|Companycode|Companyname|InvoiceNumber|InvoiceDate|Invoiceamount"
            Application.DoEvents()
            rowindex = 0
            ' There is one T3 row per sale detail line, so an invoice with several lines is
            ' listed once per line. Each row carries the header's gross amount.
            While rowindex < dt.Rows.Count
                Wait.ProgressBar1.Value = rowindex

                recpt2 = "T3"
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & dt.Rows(rowindex).Item("invno").ToString & "'")

                MStockInvNo = dt.Rows(rowindex).Item("invno").ToString
                recpt3 = rowindex + 1
                ' The company code column of T3 carries the sale header's party code, and the
                ' company name comes from the matching party row.
                recpt4 = Mytable5_.Fields("pcode").Value
                Mytable3_.MoveFirst()
                ' Val turns the party code into a number for the unquoted pcode criterion.
                Mytable3_.Find("pcode=" & Val(recpt4))
                recpt5 = Mytable3_.Fields("pname").Value
                recpt6 = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy"))
                ' Invoice amount is the header's gross value, so it is repeated unchanged on every
                ' T3 row of the same invoice.
                recpt7 = Mytable5_.Fields("gross").Value
                ' When no value exceeds its pad, a T3 line is 80 characters of fields plus 6
                ' pipes, 86 in all.
                recpt9 = recpt2.PadRight(2) & "|" & _
                  recpt3.PadRight(6) & "|" & _
                    recpt4.PadRight(10) & "|" & _
                      recpt5.PadRight(30) & "|" & _
                        MStockInvNo.PadRight(15) & "|" & _
                          recpt6.PadRight(8) & "|" & _
                            recpt7.PadRight(9)
                sc3.AppendLine(recpt9)
                recpt9 = ""
                rowindex = rowindex + 1
            End While
            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc3.ToString, True)
            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FOOTER3..."

            Dim sc4 As StringBuilder
            Dim strLine4 As String
            sc4 = New System.Text.StringBuilder
            Dim recpt13 As String
            Dim recpt14 As String
            recpt13 = "Footer3|COMPLETED"

            Application.DoEvents()

            rowindex = 0
            Wait.ProgressBar1.Value = 10
            Dim rc As String
            rc = "F3"
            Dim rc1 As String
            rc1 = "COMPLETED"
            ' F3 closes the third section, with the same layout as F1 and F2.
            recpt14 = "F3|" & rc1.PadRight(9)

            strLine4 = recpt14

            sc4.AppendLine(strLine4)

            strLine4 = ""

            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc4.ToString, True)

            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FINAL FOOTER..."

            Dim sc5 As StringBuilder
            Dim strLine5 As String
            sc5 = New System.Text.StringBuilder
            Dim recptfinal1 As String

            Dim recptfinal2 As String

            recptfinal1 = "Footer final|Vendor code|UplSchDate"

            Application.DoEvents()
            rowindex = 0
            Wait.ProgressBar1.Value = 10
            Dim sc511 As String
            Dim sc512 As String
            Dim dt7 As String
            Dim sc513 As String
            sc511 = "FF"
            sc512 = "PMS01"
            ' The final footer's date comes from Now, so running the same period on two days
            ' produces different FF lines.
            dt7 = Format(Now(), "ddMMyyyy")

            sc513 = "DDP"

            ' PadRight followed by Trim leaves the vendor code and the run date unpadded. The
            ' date is the day the export runs, not a period date.
            recptfinal2 = "FF" & "|" & sc512.PadRight(5).Trim & "|" & dt7.PadRight(8).Trim

            strLine5 = recptfinal2

            sc5.AppendLine(strLine5)

            strLine5 = ""

            My.Computer.FileSystem.WriteAllText(ModuleGlobalMain.WArea & "\" & Fname7, sc5.ToString, True)

            MsgBox("Import Completed", MsgBoxStyle.Information)

            Dim zip As Ionic.Zip.ZipFile

            ' The zip takes the name of the S file without its extension. For example,
            ' S01300419 becomes S01300419.zip in WArea.
            Dim newfile1 As String = "S" & fname_1 & fname_2 & fname_3 & fname_4

            zip = New Ionic.Zip.ZipFile

            ' The empty directory argument stores each file at the root of the zip.
            zip.AddFile(ModuleGlobalMain.WArea & "\" & Fname7, "")

            zip.AddFile(ModuleGlobalMain.WArea & "\" & fname8, "")

            zip.AddFile(ModuleGlobalMain.WArea & "\" & fname9, "")

            zip.AddFile(ModuleGlobalMain.WArea & "\" & fname10, "")

            ' newfile1 is S followed by eight digits, so the check always adds the .zip extension.
            If newfile1.ToUpper.Contains(".ZIP") = False Then
                newfile1 += ".zip"
            End If
            newfile1 = ModuleGlobalMain.WArea & "\" & newfile1

            ' The zip holds the four text files as they stand on disk after all sections have run,
            ' with no folder paths.
            zip.Save(newfile1)

            zip.Dispose()

            Dim sd As String = ""
            ' The upload counts as successful only when uploadFile returns exactly OK. Any
            ' other text is shown to the user as the failure reason.
            sd = uploadFile(newfile1, G_DtoleCon)

            ' The result is reported either way. The local zip is not deleted.
            If sd = "OK" Then
                MsgBox("AIOCD Conversion And Upload Completed Successfully." & vbNewLine & "File Name: " & newfile1)
            Else
                MsgBox("AIOCD Conversion And Upload Failed." & vbNewLine & "File Name: " & newfile1 & vbNewLine & vbNewLine & "Reason For Fail Upload: " & sd)
            End If

            ' lErr depends only on whether the zip exists on disk. A saved zip with a failed
            ' upload still ends with the Back Up Completed message.
            If System.IO.File.Exists(newfile1) = True Then
                lErr = 1
            End If
            If lErr <> 0 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If
            ' The Wait form is closed only on this path. The early exits above return before it is
            ' shown.
            Wait.Close()
            ' Exit Sub ends the routine here, so the lines under the Err label do not run on this
            ' path.
            Exit Sub

Err:
            MsgBox(Err.Description)
            Resume Next
        End If
    End Sub

End Module
