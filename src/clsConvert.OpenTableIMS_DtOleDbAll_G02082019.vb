' Exports one period of a stockist's sales data into five pipe-delimited text files and then zips
' them, with the user prompted at several steps. The period comes from the year bounds in
' Mytable1000_, widened by one day at each end and held in cdt1 and cdt2, which every query and
' file name reads. Detail rows come from Jet SQL run through mpReturnDatatable on G_DtoleCon.
' Company, product, sale header and tax values come from the shared ADODB recordsets Mytable3_,
' Mytable8_, Mytable5_ and Mytable70_, each repositioned with MoveFirst and then Find or Filter.
' Each stage writes its file before the next starts, and the S and Sas files are written fresh and
' then appended to, so that order must hold.
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.Reflection
Imports Ionic.Zip
Imports System.IO.Path
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Module clsConvert
    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are prompts, module-level recordsets and
    ''' connections, and its results are text files under WArea and a zip in the chosen target
    ''' folder.
    ''' </summary>
    Public Sub OpenTableIMS_DtOleDbAll_G02082019()
        ' Every runtime error jumps to ErrHandler, which logs it and resumes at the statement
        ' after the one that failed, so one bad lookup does not stop the export.
        On Error GoTo ErrHandler
        Dim cpath As String
        Dim strpath As String
        ' Progress and error log in the operation folder of the work area; every stage and every
        ' row adds a line here.
        strpath = ModuleGlobalMain.WArea & "/operation/" & "ImsError.txt"

        ' The run opens the log with mode 0, and every later entry passes 1, the value the error
        ' handler uses once the log already exists.
        mpWriteToTextFile(strpath, "IMS Started", 0)

        Dim ssfilename, newpath, SSreport As String
        Dim datatable1_ As New DataTable
        Dim dtCredit As New DataTable
        Dim found As Boolean
        Dim k As Integer
        Dim msg, vbfile1, vbfile2, vbfile3, vbfile4, batno As String
        Dim ans As MsgBoxResult
        Dim dtInv As New DataTable
        Dim dtPROD As New DataTable
        Dim dtComInv As New DataTable
        Dim dtBatchAll As New DataTable
        Dim dtProd1 As New DataTable
        Dim dtCheckStock As New DataTable
        Dim strsqlINV As String = String.Empty
        Dim strsqlPROD As String = String.Empty
        Dim strsubinvsales As String = String.Empty
        Dim strsubinvcreditdetail As String = String.Empty
        Dim strcheckstock As String = String.Empty
        Dim strsubinvstockrecord As String = String.Empty
        Dim i, chk As Integer
        Dim comp As String
        Dim strdbffile As String
        Dim pyFiles() As String

        ' No is the default button, so pressing Enter leaves before any table or file is touched.
        ans = MsgBox("Insert  Data", MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2)
        If ans = MsgBoxResult.No Then
            Exit Sub
        End If

        ' cdt1 is moved one day before yearfrom and cdt2 one day after yearto, and the inclusive
        ' BETWEEN in the queries below also takes in those two extra days.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        ' The dialog is shown modally, so the export waits until it is closed.
        Dialog.ShowDialog()

        cpath = ModuleGlobalMain.WArea
        batno = ""
        ' The first stored batchno, if there is one, becomes the default answer of the prompt, so
        ' a repeat run can just confirm the previous code.
        If (Mytable307_.RecordCount > 0) Then
            Mytable307_.MoveFirst()
            batno = Mytable307_.Fields("batchno").Value
        End If
        batno = InputBox("Enter Stockist Code", "", batno)

        ' InputBox returns an empty string on Cancel or on a cleared box, and both cases stop the
        ' run here before any record or file is changed.
        If (batno = "") Then
            MessageBox.Show("stockist code can't be blank")
            Exit Sub
        End If
        ' A new Mytable307_ row stores the stockist code with the period bounds as dd/MM/yyyy
        ' text. Update saves it before any export work, so the row stays even if the company check
        ' below ends the run.
        If (Mytable307_.RecordCount > 0) Then
            Mytable307_.MoveLast()
        End If
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = batno
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")

        Mytable307_.Update()

        ' Each base name is a one-letter prefix, the stockist code, the two-digit month of cdt1
        ' and the fourth character of its four-digit year. Code AB12 with cdt1 in March of a year
        ' ending in 9 gives pAB12039.
        vbfile1 = "p" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        vbfile2 = "s" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        vbfile3 = "c" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        vbfile4 = "m" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        ' A .dbf left by an earlier run under the same name is removed; the four checks differ
        ' only in prefix.
        If System.IO.File.Exists(WArea & "\" & vbfile1 & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & vbfile1 & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & vbfile2 & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & vbfile2 & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & vbfile3 & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & vbfile3 & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & vbfile4 & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & vbfile4 & ".dbf")
        End If

        ' The text outputs use the same base with uppercase prefixes P, S, C and M, plus Sas for
        ' the stock file; these are the five files zipped at the end.
        Dim tmptxt1 As String = "P" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim tmptxt2 As String = "S" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim tmptxt3 As String = "C" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim tmptxt4 As String = "M" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim tmptxtsalestk As String = "Sas" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"

        ' Old copies are deleted so the later writes, including the appends onto the S and Sas
        ' files, start from fresh files.
        If System.IO.File.Exists(WArea & "\" & tmptxt1) = True Then
            System.IO.File.Delete(WArea & "\" & tmptxt1)
        End If
        If System.IO.File.Exists(WArea & "\" & tmptxt2) = True Then
            System.IO.File.Delete(WArea & "\" & tmptxt2)
        End If
        If System.IO.File.Exists(WArea & "\" & tmptxt3) = True Then
            System.IO.File.Delete(WArea & "\" & tmptxt3)
        End If
        If System.IO.File.Exists(WArea & "\" & tmptxt4) = True Then
            System.IO.File.Delete(WArea & "\" & tmptxt4)
        End If

        If System.IO.File.Exists(WArea & "\" & tmptxtsalestk) = True Then
            System.IO.File.Delete(WArea & "\" & tmptxtsalestk)
        End If

        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim cmdP As OleDbCommand = New OleDbCommand()
        Dim cmdS As OleDbCommand = New OleDbCommand()
        Dim cmdMS As OleDbCommand = New OleDbCommand()
        Dim strinsertSRT As String = ""
        Dim strinsertP As String = ""
        Dim strinsertS As String = ""
        Dim strinsertMS As String = ""

        cmd = New OleDbCommand
        cmdP = New OleDbCommand
        cmdS = New OleDbCommand
        cmdMS = New OleDbCommand

        ' comp takes the name field of the first Mytable1000_ row and stays unassigned when the
        ' table has no rows.
        If (Mytable1000_.RecordCount > 0) Then
            Mytable1000_.MoveFirst()
            comp = Mytable1000_.Fields("name").Value
        End If

        ' Lookup list of stockist names for the company check. Slots 1 to 91 are filled, and slot
        ' 0 and every slot above 91 stay empty.
        Dim strarry(200) As Object
        strarry(1) = "STOCKIST 01"
        strarry(2) = "STOCKIST 02"
        strarry(3) = "STOCKIST 03"
        strarry(4) = "STOCKIST 04"
        strarry(5) = "STOCKIST 05"
        strarry(6) = "STOCKIST 06"
        strarry(7) = "STOCKIST 07"
        strarry(8) = "STOCKIST 08"
        strarry(9) = "STOCKIST 09"
        strarry(10) = "STOCKIST 10"
        strarry(11) = "STOCKIST 11"
        strarry(12) = "STOCKIST 12"
        strarry(13) = "STOCKIST 13"
        strarry(14) = "STOCKIST 14"
        strarry(15) = "STOCKIST 15"
        strarry(16) = "STOCKIST 16"
        strarry(17) = "STOCKIST 17"
        strarry(18) = "STOCKIST 18"
        strarry(19) = "STOCKIST 19"
        strarry(20) = "STOCKIST 20"
        strarry(21) = "STOCKIST 21"
        strarry(22) = "STOCKIST 22"
        strarry(23) = "STOCKIST 23"
        strarry(24) = "STOCKIST 24"
        strarry(25) = "STOCKIST 25"
        strarry(26) = "STOCKIST 26"
        strarry(27) = "STOCKIST 27"
        strarry(28) = "STOCKIST 28"
        strarry(29) = "STOCKIST 29"
        strarry(30) = "STOCKIST 30"
        strarry(31) = "STOCKIST 31"
        strarry(32) = "STOCKIST 32"
        strarry(33) = "STOCKIST 33"
        strarry(34) = "STOCKIST 34"
        strarry(35) = "STOCKIST 35"
        strarry(36) = "STOCKIST 36"
        strarry(37) = "STOCKIST 37"
        strarry(38) = "STOCKIST 38"
        strarry(39) = "STOCKIST 39"
        strarry(40) = "STOCKIST 40"
        strarry(41) = "STOCKIST 41"
        strarry(42) = "STOCKIST 42"
        strarry(43) = "STOCKIST 43"
        strarry(44) = "STOCKIST 44"
        strarry(45) = "STOCKIST 45"
        strarry(46) = "STOCKIST 46"
        strarry(47) = "STOCKIST 47"
        strarry(48) = "STOCKIST 48"
        strarry(49) = "STOCKIST 49"
        strarry(50) = "STOCKIST 50"
        strarry(51) = "STOCKIST 51"
        strarry(52) = "STOCKIST 52"
        strarry(53) = "STOCKIST 53"
        strarry(54) = "STOCKIST 54"
        strarry(55) = "STOCKIST 55"
        strarry(56) = "STOCKIST 56"
        strarry(57) = "STOCKIST 57"
        strarry(58) = "STOCKIST 58"
        strarry(59) = "STOCKIST 59"
        strarry(60) = "STOCKIST 60"
        strarry(61) = "STOCKIST 61"
        strarry(62) = "STOCKIST 62"
        strarry(63) = "STOCKIST 63"
        strarry(64) = "STOCKIST 64"
        strarry(65) = "STOCKIST 65"
        strarry(66) = "STOCKIST 66"
        strarry(67) = "STOCKIST 67"
        strarry(68) = "STOCKIST 68"
        strarry(69) = "STOCKIST 69"
        strarry(70) = "STOCKIST 70"
        strarry(71) = "STOCKIST 71"
        strarry(72) = "STOCKIST 72"
        strarry(73) = "STOCKIST 73"
        strarry(74) = "STOCKIST 74"
        strarry(75) = "STOCKIST 75"
        strarry(76) = "STOCKIST 76"
        strarry(77) = "STOCKIST 77"
        strarry(78) = "STOCKIST 78"
        strarry(79) = "STOCKIST 79"
        strarry(80) = "ACME ENTERPRISES"
        strarry(81) = "STOCKIST 81"
        strarry(82) = "STOCKIST 82"
        strarry(83) = "STOCKIST 83"
        strarry(84) = "STOCKIST 84"
        strarry(85) = "STOCKIST 85"
        strarry(86) = "STOCKIST 86"
        strarry(87) = "STOCKIST 87"
        strarry(88) = "STOCKIST 88"
        strarry(89) = "STOCKIST 89"
        strarry(90) = "STOCKIST 90"
        strarry(91) = "STOCKIST 91"

        msg = comp
        ' Entries 1 through 90 are tried in order with SK_FindString against the company name, and
        ' the loop stops at the first entry that returns True.
        For k = 1 To 90
            found = SK_FindString(strarry(k), msg)
            If (found = True) Then
                Exit For
            End If
        Next
        ' found holds the last result, so it is False only when no tried entry matched. The run
        ' then stops after the Mytable307_ row was saved and the old output files were deleted.
        If (found = False) Then
            MessageBox.Show("company not found")
            Exit Sub
        End If

        ' cdt1 and cdt2 are formatted as month-first Jet date literals: 31/03/2019 becomes
        ' #03-31-2019#. BETWEEN includes both bounds.
        strsqlINV = "select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# " & "and #" & Format(cdt2, "MM-dd-yyyy") & "#" & ")"
        ' dtInv holds every party with at least one sale in the period and drives the customer
        ' file.
        dtInv = mpReturnDatatable(strsqlINV, G_DtoleCon)
        ' dtPROD holds each product that appears on a sale line of an invoice in the period and
        ' drives the product file.
        strsqlPROD = "select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# " & "and #" & Format(cdt2, "MM-dd-yyyy") & "#" & "))"
        dtPROD = mpReturnDatatable(strsqlPROD, G_DtoleCon)
        ' dtComInv holds all sale detail lines of invoices in the period; both the S file loop and
        ' the M file loop walk it.
        strsubinvsales = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# " & "and #" & Format(cdt2, "MM-dd-yyyy") & "#" & ")"
        dtComInv = mpReturnDatatable(strsubinvsales, G_DtoleCon)

        ' dtCredit holds the credit note lines whose credit falls in the period, selected by
        ' creditdate rather than invdate.
        strsubinvcreditdetail = "select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM-dd-yyyy") & "# " & "and #" & Format(cdt2, "MM-dd-yyyy") & "#" & ")"
        dtCredit = mpReturnDatatable(strsubinvcreditdetail, G_DtoleCon)
        ' dtBatchAll holds the opening stock rows for products sold in the period, and each row
        ' becomes one T record in the Sas file.
        strsubinvstockrecord = "select prodstockopening.* from prodstockopening where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# " & "and #" & Format(cdt2, "MM-dd-yyyy") & "#" & "))"
        dtBatchAll = mpReturnDatatable(strsubinvstockrecord, G_DtoleCon)

        ' The Wait form stays open through every stage and closes only after the zip step.
        Wait.Show()

        ' Each stage sets the bar maximum to its row count plus one, so i, which runs from 0 to
        ' count minus 1, stays within range even when a table has no rows.
        Wait.ProgressBar1.Maximum = dtInv.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Parties..."
        ' DoEvents lets the form repaint the new caption before the long loop starts; the loops
        ' themselves never call it.
        Application.DoEvents()
        i = 0

        mpWriteToTextFile(strpath, "Party Insert", 1)

        Dim dtBody1 As New DataTable
        dtBody1.Columns.Add("STK_CODE")
        dtBody1.Columns.Add("CUST_CODE")
        dtBody1.Columns.Add("CUST_NAME")
        dtBody1.Columns.Add("CUST_ADD")
        dtBody1.Columns.Add("cust_add1")
        dtBody1.Columns.Add("cust_add2")
        dtBody1.Columns.Add("city")
        dtBody1.Columns.Add("state")
        dtBody1.Columns.Add("zip")
        dtBody1.Columns.Add("tel")
        dtBody1.Columns.Add("DL_Number")
        dtBody1.Columns.Add("GSTIN")

        Dim strHead1 As String = ""
        Dim strBody1 As String = ""
        Dim partyWrite = New StringBuilder
        partyWrite.Clear()

        ' Customer file header with twelve columns; every body line must keep this order.
        strHead1 = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_NUMBER|GSTIN"
        partyWrite.AppendLine(strHead1)

        Dim comp1 As String = ""
        Dim custcode1 As String = ""
        Dim custnam1 As String = ""
        Dim add1 As String = ""
        Dim add2 As String = ""
        Dim add3 As String = ""
        Dim badd3 As String = ""
        Dim city As String = ""
        Dim state1 As String = ""
        Dim tel As String = ""
        Dim dlno As String = ""
        Dim CSTNO1 As String = ""
        Dim tin1 As String = ""
        Dim gstno As String = ""
        Dim zip1 As String = ""

        ' Writes one line per party row; with no rows, only the header is written.
        Do While i < dtInv.Rows.Count

            mpWriteToTextFile(strpath, "Party Row:" & i + 1, 1)

            Wait.ProgressBar1.Value = i

            Using cmd
                comp1 = batno
                ' Str gives the number with a leading space for a non-negative value and LTrim
                ' removes it, so a pcode of 15 is written as 15.
                custcode1 = LTrim(Str(dtInv.Rows(i)("pcode").ToString))
                ' Names are cut to their first 30 characters, and shorter names pass through
                ' unchanged.
                custnam1 = Mid(dtInv.Rows(i)("pname").ToString, 1, 30)
                ' A null address part becomes an empty string, and each part is cut to at most 50
                ' characters, so a 60-character address1 keeps its first 50.
                add1 = IIf(IsDBNull(dtInv.Rows(i)("address1")), "", dtInv.Rows(i)("address1").ToString)
                If add1.Length > 50 Then
                    add1 = add1.Substring(0, 50)
                End If
                add2 = IIf(IsDBNull(dtInv.Rows(i)("address2")), "", dtInv.Rows(i)("address2").ToString)
                If add2.Length > 50 Then
                    add2 = add2.Substring(0, 50)
                End If

                add3 = IIf(IsDBNull(dtInv.Rows(i)("address3")), "", dtInv.Rows(i)("address3").ToString)
                If add3.Length > 50 Then
                    add3 = add3.Substring(0, 50)
                End If
                city = IIf(IsDBNull(dtInv.Rows(i)("city")), "", dtInv.Rows(i)("city").ToString)
                state1 = IIf(IsDBNull(dtInv.Rows(i)("state")), "", dtInv.Rows(i)("state").ToString)
                zip1 = IIf(IsDBNull(dtInv.Rows(i)("pincode")), "", dtInv.Rows(i)("pincode").ToString)
                tel = IIf(IsDBNull(dtInv.Rows(i)("phone1")), "", dtInv.Rows(i)("phone1").ToString)
                ' dlno and bstno are copied with no null check; ToString of a DBNull is empty, so
                ' a missing value leaves the field blank.
                dlno = dtInv.Rows(i)("dlno").ToString
                gstno = dtInv.Rows(i)("bstno").ToString

                cmd = New OleDbCommand(strinsertSRT, dbfcon)

                cmd.Parameters.AddWithValue("@STK_CODE", batno)
                cmd.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(dtInv.Rows(i)("pcode").ToString)))
                cmd.Parameters.AddWithValue("@CUST_NAME", Mid(dtInv.Rows(i)("pname").ToString, 1, 30))
                cmd.Parameters.AddWithValue("@CUST_ADD", add2)
                cmd.Parameters.AddWithValue("@cust_add1", add3)

                ' Field order follows the header: address1 fills CUST_ADD, address2 fills
                ' CUST_ADD1, address3 fills CUST_ADD2, pincode fills ZIP, phone1 fills TEL and
                ' bstno fills GSTIN.
                strBody1 = batno & "|" & custcode1 & "|" & custnam1 & "|" & add1 & "|" & add2 & "|" & add3 & "|" & city & "|" & state1 & "|" & zip1 & "|" & tel & "|" & dlno & "|" & gstno
                partyWrite.AppendLine(strBody1)

                Dim dRow As DataRow = dtBody1.NewRow()
                dRow("STK_CODE") = batno
                dRow("CUST_CODE") = LTrim(Str(dtInv.Rows(i)("pcode").ToString))
                dRow("CUST_NAME") = Mid(dtInv.Rows(i)("pname").ToString, 1, 30)
                dRow("CUST_ADD") = add3
                dRow("cust_add1") = add3
                dtBody1.Rows.Add(dRow)

            End Using
            i = i + 1
        Loop

        ' The customer lines become the C file, written in one call with append off.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxt3, partyWrite.ToString, False)

        strdbffile = ""
        ' dtProd1 repeats each sold product once per stock row through the left join, with the
        ' stock sale rate as pts, the trade rate as ptr and the mrp as smrp. A product with no
        ' stock row still appears, with those columns null.
        strdbffile = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from  (product " & _
            " left join stock as s on product.pno1=s.pno1) where product.pno1 in " & _
            " (select saledetail.pno1 from saledetail where invno in " & _
            " (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# And #" & Format(cdt2, "MM-dd-yyyy") & "#" & "))"
        dtProd1 = mpReturnDatatable(strdbffile, G_DtoleCon)

        Wait.ProgressBar1.Maximum = dtPROD.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        i = 0
        mpWriteToTextFile(strpath, "Product Insert", 1)

        Dim dtBody2 As New DataTable
        dtBody2.Columns.Add("STK_CODE")
        dtBody2.Columns.Add("COMP_CODE")
        dtBody2.Columns.Add("COMP_NAME")
        dtBody2.Columns.Add("PROD_CODE")
        dtBody2.Columns.Add("PROD_NAME")
        dtBody2.Columns.Add("PACK_NAME")
        dtBody2.Columns.Add("PTS")
        dtBody2.Columns.Add("PTR")
        dtBody2.Columns.Add("MRP")
        dtBody2.Columns.Add("HSNCODE")
        dtBody2.Columns.Add("GST")
        dtBody2.Columns.Add("PRODUCT_IUC")

        Dim strHead2 As String = ""
        Dim strBody2 As String = ""
        Dim prodWrite = New StringBuilder
        prodWrite.Clear()

        ' Product file header with eleven columns; PACK_NAME receives the pack string and
        ' PRODUCT_IUC the product's iuc value.
        strHead2 = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
        prodWrite.AppendLine(strHead2)

        Dim stkcode1 As String = ""
        Dim comcode1 As String = ""
        Dim comnam1 As String = ""
        Dim pcode1 As String = ""
        Dim pnam1 As String = ""
        Dim PTS1 As String = ""
        Dim PTR1 As String = ""
        Dim MRP1 As String = ""
        Dim HSNCODE1 As String = ""
        Dim gstper As String = ""
        Dim PRODUCT_IUC1 As String = ""

        While i < dtPROD.Rows.Count
            ' The product's GST is the sum of percent over every Mytable70_ row whose taxname
            ' equals its saletax. Two matching rows of 9 and 9 give 18, and no match leaves 0.
            Mytable70_.MoveFirst()
            Dim Mytable70r1_ As New ADODB.Recordset
            gstper = 0
            Mytable70_.Filter = "taxname='" & dtPROD.Rows(i)("saletax").ToString & "'"
            Do While (Mytable70_.EOF = False)
                gstper = gstper + Mytable70_.Fields("percent").Value
                Mytable70_.MoveNext()
            Loop
            ' The filter is cleared so that later Find calls on Mytable70_ search all rows again.
            Mytable70_.Filter = ""

            mpWriteToTextFile(strpath, "Product Row:" & i + 1, 1)

            stkcode1 = batno

            Mytable3_.MoveFirst()

            ' Takes the first dtProd1 row for this product number, so with several stock rows the
            ' text line uses the prices of whichever row Select returns first. Val reduces the
            ' value to a number for the filter expression.
            Dim prodRow As DataRow = dtProd1.Select("pno1=" & Val(dtPROD.Rows(i)("pno1").ToString))(0)
            ' Company code and name come from the Mytable3_ row whose pcode equals the product's
            ' company. MoveFirst comes first because Find searches forward from the current
            ' record.
            Mytable3_.Find("pcode=" & Val(prodRow("company").ToString))
            comcode1 = Mytable3_.Fields("pcode").Value.ToString
            comnam1 = Mytable3_.Fields("pname").Value.ToString

            pcode1 = prodRow("PNO1").ToString
            ' The pack text joins pack1 and pack2 with a lowercase x, so 10 and 15 give 10x15.
            pnam1 = LTrim(Str(prodRow("pack1").ToString)) & "x" & LTrim(Str(prodRow("pack2").ToString))
            PTS1 = LTrim(Str(prodRow("pts").ToString))
            PTR1 = prodRow("ptr").ToString
            MRP1 = LTrim(Str(prodRow("smrp").ToString))
            ' The HSNCODE column is filled from the ProdPack field.
            HSNCODE1 = prodRow("ProdPack").ToString
            PRODUCT_IUC1 = dtPROD.Rows(i)("iuc").ToString

            Wait.ProgressBar1.Value = i

            strinsertP = "insert into " & vbfile1 & _
                    ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,PTS,PTR,MRP,HSNCODE,GST,PRODUCT_IUC) " & _
                    "values(?,?,?,?,?,?,?,?,?,?,?,?)"

            Using cmdP
                cmdP = New OleDbCommand(strinsertP, dbfcon)
                cmdP.Parameters.AddWithValue("@STK_CODE", batno)
                cmdP.Parameters.AddWithValue("@comp_CODE", LTrim(Str(dtPROD.Rows(i)("company").ToString)))
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(dtPROD.Rows(i)("company").ToString))
                cmdP.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)

                cmdP.Parameters.AddWithValue("@prod_code", LTrim(Str(dtPROD.Rows(i)("pno1").ToString)))
                cmdP.Parameters.AddWithValue("@prod_name", dtPROD.Rows(i)("pname").ToString)
                cmdP.Parameters.AddWithValue("@pack_name", LTrim(Str(dtPROD.Rows(i)("pack1").ToString)) & "x" & LTrim(Str(dtPROD.Rows(i)("pack2").ToString)))
                cmdP.Parameters.AddWithValue("@PTS", PTS1)
                cmdP.Parameters.AddWithValue("@PTR", PTR1)
                cmdP.Parameters.AddWithValue("@MRP", MRP1)
                cmdP.Parameters.AddWithValue("@HSNCODE", HSNCODE1)
                cmdP.Parameters.AddWithValue("@GST", gstper.ToString)
                cmdP.Parameters.AddWithValue("@PRODUCT_IUC", PRODUCT_IUC1)

                strcheckstock = "select stock.mrp from " & _
                " stock" & _
                " where pno1 = " & LTrim(Str(dtPROD.Rows(i)("pno1").ToString)) & " order by pno2 desc"

                dtCheckStock = mpReturnDatatable(strcheckstock, G_DtoleCon)
                If dtCheckStock.Rows.Count > 0 Then
                    cmdP.Parameters.AddWithValue("@price", dtCheckStock.Rows(0)("mrp").ToString)
                Else
                    cmdP.Parameters.AddWithValue("@price", dtPROD.Rows(i)("mrp").ToString)
                End If

                ' Line order follows the product header; the prices are the stock values from
                ' dtProd1, and gstper is the summed tax percentage from above.
                strBody2 = stkcode1 & "|" & comcode1 & "|" & comnam1 & "|" & pcode1 & "|" & pnam1 & "|" & PTS1 & "|" & PTR1 & "|" & MRP1 & "|" & HSNCODE1 & "|" & gstper.ToString & "|" & PRODUCT_IUC1
                prodWrite.AppendLine(strBody2)

                Dim dRow As DataRow = dtBody2.NewRow()
                dRow("STK_CODE") = batno
                dRow("COMP_CODE") = LTrim(Str(dtPROD.Rows(i)("company").ToString))
                dRow("COMP_NAME") = Mytable3_.Fields("pname").Value

                dRow("PROD_CODE") = LTrim(Str(dtPROD.Rows(i)("pno1").ToString))
                dRow("PROD_NAME") = dtPROD.Rows(i)("pname").ToString
                dRow("PACK_NAME") = LTrim(Str(dtPROD.Rows(i)("pack1").ToString)) & "x" & LTrim(Str(dtPROD.Rows(i)("pack2").ToString))
                dRow("PTS") = PTS1
                dRow("PTR") = PTR1
                dRow("MRP") = MRP1
                dRow("HSNCODE") = HSNCODE1
                dRow("GST") = gstper
                dRow("PRODUCT_IUC") = PRODUCT_IUC1

                dtBody2.Rows.Add(dRow)
            End Using
            i = i + 1

        End While

        ' Product lines become the P file, overwriting any copy.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxt1, prodWrite.ToString, False)

        Wait.ProgressBar1.Maximum = dtComInv.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Sales..."
        Application.DoEvents()
        i = 0

        mpWriteToTextFile(strpath, "Sale Insert", 1)

        Dim invnum1 As String = ""
        Dim invttype1 As String = ""

        Dim dtBody3 As New DataTable
        dtBody3.Columns.Add("COMP_CODE")
        dtBody3.Columns.Add("PROD_CODE")
        dtBody3.Columns.Add("TRAN_DATE")
        dtBody3.Columns.Add("INV_NUM")
        dtBody3.Columns.Add("BATCH_NUM")
        dtBody3.Columns.Add("EXP_DATE")
        dtBody3.Columns.Add("QTY")
        dtBody3.Columns.Add("FREE_UNITS")
        dtBody3.Columns.Add("DISCOUNTS")
        dtBody3.Columns.Add("SALE_PRICE")
        dtBody3.Columns.Add("GST")
        dtBody3.Columns.Add("TRAN_TYPE")

        Dim strHead3 As String = ""
        Dim strBody3 As String = ""
        Dim strWrite = New StringBuilder
        strWrite.Clear()

        ' Sales header with thirteen columns; the returns stage reuses the same column list.
        strHead3 = "COMP_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        strWrite.Append(strHead3)
        strWrite.Append(vbNewLine)

        Dim comcode2 As String = ""
        Dim custcode2 As String = ""
        Dim pcode2 As String = ""
        Dim trn_date2 As String = ""
        Dim invnum2 As String = ""
        Dim batchnum2 As String = ""
        Dim expdate2 As String = ""
        Dim qty2 As String = ""
        Dim freeqty2 As String = ""
        Dim disc2 As String = ""
        Dim pts2 As String = ""
        Dim gst2 As String = ""
        Dim trntyp2 As String = ""

        While i < dtComInv.Rows.Count

            mpWriteToTextFile(strpath, "Sale Row:" & i + 1, 1)
            Wait.ProgressBar1.Value = i

            strinsertS = "insert into " & vbfile2 & _
                    ".dbf(COMP_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,GST,Tran_type) " & _
                    "values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Mytable5_.MoveFirst()
            ' The sale header is found by invoice number as a quoted text match. It supplies the
            ' customer code and the invoice date, written as dd/MM/yy, or left empty when null.
            Mytable5_.Find("invno='" & dtComInv.Rows(i)("invno").ToString & "'")
            custcode2 = LTrim(Str(Mytable5_.Fields("pcode").Value))
            pcode2 = LTrim(Str(dtComInv.Rows(i)("pNO1").ToString))
            trn_date2 = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
            invnum2 = dtComInv.Rows(i)("invno").ToString
            batchnum2 = dtComInv.Rows(i)("batchno").ToString
            ' Expiry becomes the month and four-digit year with no separator, so a July expiry
            ' gives 07 followed by the year; a null or empty expiry gives an empty field.
            If IsDBNull(dtComInv.Rows(i)("expdate")) = False Then
                If dtComInv.Rows(i)("expdate").ToString <> "" Then
                    expdate2 = Format(dtComInv.Rows(i)("expdate"), "MMyyyy")
                Else
                    expdate2 = ""
                End If
            Else
                expdate2 = ""
            End If
            Mytable70_.MoveFirst()
            ' Unlike the product stage, the tax rate here is the percent of the first Mytable70_
            ' row whose taxname equals the line's taxper, not a sum.
            Mytable70_.Find("taxname='" & dtComInv.Rows(i)("taxper").ToString & "'")
            gst2 = Mytable70_.Fields("percent").Value.ToString
            qty2 = dtComInv.Rows(i)("quantity").ToString
            freeqty2 = dtComInv.Rows(i)("freequantity").ToString
            disc2 = dtComInv.Rows(i)("discountper").ToString
            pts2 = dtComInv.Rows(i)("rate").ToString

            ' Every line from this loop is tagged SO, and return lines added later carry SR.
            trntyp2 = "SO"

            If IsDBNull(dtComInv.Rows(i)("expdate")) = False Then
                expdate2 = Format(dtComInv.Rows(i)("expdate"), "MMyyyy")

            End If

            ' The company code comes from the product recordset Mytable8_, found by product number
            ' starting from its first record.
            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(dtComInv.Rows(i)("pNO1").ToString))
            comcode2 = Mytable8_.Fields("company").Value.ToString

            Using cmdS
                cmdS = New OleDbCommand(strinsertS, dbfcon)
                cmdS.Parameters.AddWithValue("@cust_CODE", custcode2)
                cmdS.Parameters.AddWithValue("@prod_CODE", pcode2)
                cmdS.Parameters.AddWithValue("@tran_date", trn_date2)
                cmdS.Parameters.AddWithValue("@Inv_Num", invnum2)
                cmdS.Parameters.AddWithValue("@Batch_Num", batchnum2)
                cmdS.Parameters.AddWithValue("@exp_date", expdate2)
                cmdS.Parameters.AddWithValue("@Qty", qty2)
                cmdS.Parameters.AddWithValue("@Free_units", freeqty2)
                cmdS.Parameters.AddWithValue("@Discounts", disc2)
                cmdS.Parameters.AddWithValue("@Sale_price", pts2)
                cmdS.Parameters.AddWithValue("@GST", gst2)
                cmdS.Parameters.AddWithValue("@Tran_type", "SO")

                cmdS.Parameters.AddWithValue("@COMP_CODE", comcode2)

                ' Line order matches the sales header: company, customer, product, date, invoice,
                ' batch, expiry, quantity, free quantity, discount percent, rate, GST and type.
                strBody3 = comcode2 & "|" & custcode2 & "|" & pcode2 & "|" & trn_date2 & "|" & invnum2 & "|" & batchnum2 & "|" & expdate2 & "|" & qty2 & "|" & freeqty2 & "|" & disc2 & "|" & pts2 & "|" & gst2 & "|" & trntyp2

                strWrite.Append(strBody3)
                strWrite.Append(vbNewLine)

                Dim dRow As DataRow = dtBody3.NewRow()
                dRow("COMP_CODE") = comcode2
                dRow("PROD_CODE") = pcode2
                dRow("TRAN_DATE") = trn_date2
                dRow("INV_NUM") = invnum2
                dRow("BATCH_NUM") = batchnum2
                dRow("EXP_DATE") = expdate2
                dRow("QTY") = qty2

                dRow("FREE_UNITS") = freeqty2
                dRow("DISCOUNTS") = disc2
                dRow("SALE_PRICE") = disc2
                dRow("GST") = gst2
                dRow("TRAN_TYPE") = trntyp2
                dtBody3.Rows.Add(dRow)

            End Using

            i = i + 1
        End While

        ' The S file is recreated here and the returns stage then appends to it, so these two
        ' stages must stay in this order.
        If System.IO.File.Exists(WArea & "\" & tmptxt2) = True Then
            System.IO.File.Delete(WArea & "\" & tmptxt2)
        End If

        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxt2, strWrite.ToString, False)

        Application.DoEvents()
        'Sales Returns---------------------

        Wait.ProgressBar1.Maximum = dtCredit.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Sales Return..."
        Application.DoEvents()
        i = 0

        mpWriteToTextFile(strpath, "Sales Return Insert", 1)

        Dim strHeadSR As String = ""
        Dim strSR As String = ""
        Dim strSRWrite = New StringBuilder
        strSRWrite.Clear()

        ' The returns block starts with its own copy of the header, so after the append the S file
        ' holds a second header line between the last SO line and the first SR line.
        strHeadSR = "COMP_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        strSRWrite.AppendLine(strHeadSR)

        Dim comcodeSR As String = ""
        Dim custcodeSR As String = ""
        Dim pcodeSR As String = ""
        Dim trn_dateSR As String = ""
        Dim invnumSR As String = ""
        Dim batchnumSR As String = ""
        Dim expdateSR As String = ""
        Dim qtySR As String = ""
        Dim freeqtySR As String = ""
        Dim discSR As String = ""
        Dim ptsSR As String = ""
        Dim gstSR As String = ""
        Dim trntypSR As String = ""
        Dim strsrch2 As String

        While i < dtCredit.Rows.Count

            mpWriteToTextFile(strpath, "Sales Return Row: " & i + 1, 1)
            Wait.ProgressBar1.Value = i

            ' Company code again comes from Mytable8_ by product number.
            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(dtCredit.Rows(i)("pNO1").ToString))
            comcodeSR = Mytable8_.Fields("company").Value.ToString

            ' RetInvno links the credit line to its original sale. It is uppercased and any SALE-
            ' text is removed, so sale-1234 looks up invoice 1234 in Mytable5_ for the customer
            ' code and date. With no RetInvno, both fields stay empty.
            Dim retinvSR As String = dtCredit.Rows(i)("RetInvno").ToString
            custcodeSR = ""
            trn_dateSR = ""
            If retinvSR <> "" Then
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & Replace(retinvSR.ToUpper, "SALE-", "") & "'")
                custcodeSR = LTrim(Str(Mytable5_.Fields("pcode").Value))
                trn_dateSR = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")
            End If

            pcodeSR = LTrim(Str(dtCredit.Rows(i)("pNO1").ToString))
            ' For returns, the credit number fills INV_NUM rather than a sale invoice number.
            invnumSR = dtCredit.Rows(i)("creditno").ToString
            batchnumSR = dtCredit.Rows(i)("batchno").ToString

            If IsDBNull(dtCredit.Rows(i)("expdate")) = False Then
                If dtCredit.Rows(i)("expdate").ToString <> "" Then
                    expdateSR = Format(dtCredit.Rows(i)("expdate"), "MMyyyy")
                Else
                    expdateSR = ""
                End If
            Else
                expdateSR = ""
            End If

            ' Free quantity and price come from quantityfree and rate1, whose column names differ
            ' from those in the sale detail table.
            qtySR = dtCredit.Rows(i)("quantity").ToString
            freeqtySR = dtCredit.Rows(i)("quantityfree").ToString
            discSR = dtCredit.Rows(i)("discountper").ToString
            ptsSR = dtCredit.Rows(i)("rate1").ToString

            ' The tax rate is the first Mytable70_ match on the line's taxtype.
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & dtCredit.Rows(i)("taxtype").ToString & "'")
            gstSR = Mytable70_.Fields("percent").Value.ToString

            trntypSR = "SR"

            Using cmdS
                strsrch2 = ""
                strinsertS = "insert into " & vbfile2 & _
                   ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) " & _
                   "values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmdS = New OleDbCommand(strinsertS, dbfcon)

                cmdS.Parameters.AddWithValue("@COMP_CODE", comcodeSR)
                cmdS.Parameters.AddWithValue("@cust_CODE", custcodeSR)
                cmdS.Parameters.AddWithValue("@prod_CODE", pcodeSR)
                cmdS.Parameters.AddWithValue("@tran_date", trn_dateSR)
                cmdS.Parameters.AddWithValue("@Inv_Num", invnumSR)
                cmdS.Parameters.AddWithValue("@Batch_Num", batchnumSR)
                cmdS.Parameters.AddWithValue("@exp_date", expdateSR)
                cmdS.Parameters.AddWithValue("@Qty", qtySR)
                cmdS.Parameters.AddWithValue("@Free_units", freeqtySR)
                cmdS.Parameters.AddWithValue("@Discounts", discSR)
                cmdS.Parameters.AddWithValue("@Sale_price", ptsSR)
                cmdS.Parameters.AddWithValue("@GST", gstSR)
                cmdS.Parameters.AddWithValue("@Tran_type", trntypSR)
                ' Uses the same thirteen-field order as the SO lines.
                strSR = comcodeSR & "|" & custcodeSR & "|" & pcodeSR & "|" & trn_dateSR & "|" & invnumSR & "|" & batchnumSR & "|" & expdateSR & "|" & qtySR & "|" & freeqtySR & "|" & discSR & "|" & ptsSR & "|" & gstSR & "|" & trntypSR
                strSRWrite.AppendLine(strSR)

            End Using

            i = i + 1
        End While
        ' Appends the returns block to the S file written above; this is one of the two writes
        ' that has append turned on.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxt2, strSRWrite.ToString, True)

        ' The M file walks dtComInv again, writing one line per sale detail row.
        Wait.ProgressBar1.Maximum = dtComInv.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting M Sales..."
        Application.DoEvents()
        i = 0

        mpWriteToTextFile(strpath, "M Sales Insert", 1)

        Dim stkcode3 As String = ""
        Dim invdate3 As String = ""
        Dim prodcode3 As String = ""
        Dim prodname3 As String = ""
        Dim packsize3 As String = ""
        Dim compname3 As String = ""
        Dim compcode3 As String = ""
        Dim batchnum3 As String = ""
        Dim expdate3 As String = ""
        Dim pts3 As String = ""
        Dim ptr3 As String = ""
        Dim mrp3 As String = ""
        Dim hsncode3 As String = ""
        Dim gst3 As String = ""

        Dim dtBody4 As New DataTable
        dtBody4.Columns.Add("STK_CODE")
        dtBody4.Columns.Add("inv_date")
        dtBody4.Columns.Add("prod_CODE")
        dtBody4.Columns.Add("prod_name")
        dtBody4.Columns.Add("pack_size")
        dtBody4.Columns.Add("comp_name")
        dtBody4.Columns.Add("comp_code")
        dtBody4.Columns.Add("BatchNum")
        dtBody4.Columns.Add("exp_date")
        dtBody4.Columns.Add("pts")
        dtBody4.Columns.Add("ptr")
        dtBody4.Columns.Add("mrp")
        dtBody4.Columns.Add("HSNCODE")
        dtBody4.Columns.Add("GST")

        Dim strHead4 As String = ""
        Dim strBody4 As String = ""
        Dim stkWrite = New StringBuilder
        stkWrite.Clear()

        strHead4 = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
        stkWrite.AppendLine(strHead4)

        While i < dtComInv.Rows.Count

            mpWriteToTextFile(strpath, "M Sales Row:" & i + 1, 1)
            Wait.ProgressBar1.Value = i

            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & dtComInv.Rows(i)("invno").ToString & "'")

            stkcode3 = batno
            ' The invoice date here has a four-digit year, dd/MM/yyyy, while the S file uses
            ' dd/MM/yy.
            invdate3 = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy")
            prodcode3 = LTrim(Str(dtComInv.Rows(i)("pNO1").ToString))

            Mytable8_.MoveFirst()
            ' Product name, pack and HSN code come from Mytable8_; this pack text uses an
            ' uppercase X, so 10 and 15 give 10X15.
            Mytable8_.Find("pno1=" & Val(dtComInv.Rows(i)("pNO1").ToString))

            prodname3 = Mytable8_.Fields("pname").Value
            packsize3 = LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value))

            Mytable3_.MoveFirst()
            ' The company is found in Mytable3_ through the product's company field, and both its
            ' name and its pcode are written.
            Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))
            compname3 = Mytable3_.Fields("pname").Value
            compcode3 = Mytable3_.Fields("pcode").Value
            batchnum3 = dtComInv.Rows(i)("batchno").ToString
            If IsDBNull(dtComInv.Rows(i)("expdate")) = False Then
                ' Expiry here is MM/yyyy with a slash, unlike the MMyyyy used in the S file.
                expdate3 = Format(dtComInv.Rows(i)("expdate"), "MM/yyyy")
            Else
                expdate3 = ""
            End If

            ' The purchase rate comes from the stock row with the same product and batch.
            ' Apostrophes in the batch are doubled for the Jet literal, so O'1 becomes 'O''1'.
            ' With no such row, Rows(0) fails and the handler logs the error.
            datatable1_ = mpReturnDatatable("select stock.purchaserate from" & _
                 " stock where pno1=" & LTrim(Str(dtComInv.Rows(i)("pNO1").ToString)) & " and batchno='" & Replace(dtComInv.Rows(i)("batchno").ToString, "'", "''") & "'", G_DtoleCon)
            ' In this file PTS holds the stock purchase rate, PTR the sale line rate and MRP the
            ' sale line mrp, which differ from the sources used for the P file.
            pts3 = datatable1_.Rows(0)("purchaserate").ToString
            ptr3 = dtComInv.Rows(i)("rate").ToString
            mrp3 = dtComInv.Rows(i)("mrp").ToString

            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & dtComInv.Rows(i)("taxper").ToString & "'")
            ' GST is the first Mytable70_ match on taxper, as in the S file, and HSNCODE is the
            ' product's prodpack.
            gst3 = Mytable70_.Fields("percent").Value.ToString
            hsncode3 = Mytable8_.Fields("prodpack").Value.ToString

            Using cmdMS
                strinsertMS = "insert into " & vbfile4 & _
                        ".dbf(STK_CODE,INV_DATE,prod_CODE,PROD_NAME,PACK_SIZE,PACK_SIZE,COMP_NAME,COMP_CODE,BATCHNUM,EXP_DATE,PTS,PTR,MRP,HSNCODE,GST) " & _
                        "values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmdMS = New OleDbCommand(strinsertMS, dbfcon)
                cmdMS.Parameters.AddWithValue("@STK_CODE", stkcode3)
                cmdMS.Parameters.AddWithValue("@INV_DATE", invdate3)
                cmdMS.Parameters.AddWithValue("@prod_CODE", prodcode3)
                cmdMS.Parameters.AddWithValue("@prod_name", prodname3)
                cmdMS.Parameters.AddWithValue("@pack_size", packsize3)
                cmdMS.Parameters.AddWithValue("@comp_name", compname3)
                cmdMS.Parameters.AddWithValue("@comp_code", compcode3)

                cmdMS.Parameters.AddWithValue("@BatchNum", batchnum3)
                cmdMS.Parameters.AddWithValue("@EXP_DATE", expdate3)

                cmdMS.Parameters.AddWithValue("@pts", pts3)
                cmdMS.Parameters.AddWithValue("@ptr", ptr3)
                cmdMS.Parameters.AddWithValue("@mrp", mrp3)
                cmdMS.Parameters.AddWithValue("@HSNCODE", hsncode3)
                cmdMS.Parameters.AddWithValue("@GST", gst3)

                ' Fourteen fields in the order of the M header.
                strBody4 = stkcode3 & "|" & invdate3 & "|" & prodcode3 & "|" & prodname3 & "|" & packsize3 & "|" & compname3 & "|" & compcode3 & "|" & batchnum3 & "|" & expdate3 & "|" & pts3 & "|" & ptr3 & "|" & mrp3 & "|" & hsncode3 & "|" & gst3
                stkWrite.AppendLine(strBody4)

                Dim dRow As DataRow = dtBody4.NewRow()
                dRow("STK_CODE") = stkcode3
                dRow("inv_date") = invdate3
                dRow("prod_CODE") = prodcode3
                dRow("prod_name") = prodname3
                dRow("pack_size") = packsize3
                dRow("comp_name") = compname3
                dRow("comp_code") = compcode3
                dRow("BatchNum") = batchnum3
                dRow("exp_date") = expdate3
                dRow("pts") = pts3
                dRow("PTR") = ptr3
                dRow("MRP") = mrp3
                dRow("HSNCODE") = hsncode3
                dRow("GST") = gst3

                dtBody4.Rows.Add(dRow)

            End Using

            i = i + 1
        End While

        ' M lines become the M file, overwriting any copy.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxt4, stkWrite.ToString, False)

        Wait.ProgressBar1.Maximum = dtComInv.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Sales And Stock..."
        Application.DoEvents()
        i = 0

        mpWriteToTextFile(strpath, "Sales And Stock Insert", 1)

        Dim strHeadSASTRN As String = ""
        Dim h As String = ""
        Dim strHeadSS As String = ""
        Dim stkji As String = ""
        Dim strstkstock As String = ""
        Dim stkrecordWriteSAS = New StringBuilder

        stkrecordWriteSAS.Clear()

        ' Column header for the H record, with nine columns.
        strHeadSASTRN = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"

        Dim h_rectype As String = ""
        Dim h_docver As String = ""
        Dim h_suppcode As String = ""
        Dim h_ssgendt As String = ""
        Dim h_ptStartDt As String = ""
        Dim h_ptEndDt As String = ""
        Dim h_srcid As String = ""
        Dim h_crtdt As String = ""
        Dim h_crttm As String = ""

        ' This is the single header record of the Sas file. The supplier code is the stockist code.
        h_rectype = "H"
        h_docver = "1.1"
        h_suppcode = batno
        ' Generation and created dates are the current date as ddMMyyyy, the period bounds are the
        ' widened cdt1 and cdt2, and the created time is HHmmss on a 24-hour clock.
        h_ssgendt = Format(Now(), "ddMMyyyy")
        h_ptStartDt = Format(cdt1, "ddMMyyyy")
        h_ptEndDt = Format(cdt2, "ddMMyyyy")
        h_srcid = ""
        h_crtdt = Format(Now(), "ddMMyyyy")
        h_crttm = Format(Now(), "HHmmss")

        stkrecordWriteSAS.AppendLine(strHeadSASTRN)
        ' A sample record is "H|1.1|AB12|05042020|31032019|01042020||05042020|143000".
        h = "H|1.1|" & h_suppcode & "|" & h_ssgendt & "|" & h_ptStartDt & "|" & h_ptEndDt & "|" & h_srcid & "|" & h_crtdt & "|" & h_crttm
        stkrecordWriteSAS.AppendLine(h)

        ' Creates the Sas file with the column header and the H record; the T section is appended
        ' to it later, so this write must come first.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxtsalestk, stkrecordWriteSAS.ToString, False)

        Wait.ProgressBar1.Maximum = dtBatchAll.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Stock & sales Transaction..."
        Application.DoEvents()

        Dim stkssWrite = New StringBuilder
        stkssWrite.Clear()
        ' Header for the T records, with eighteen columns. It follows the H record, so the Sas
        ' file carries one header line per record type.
        strHeadSS = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"
        stkssWrite.AppendLine(strHeadSS)

        Dim recordtypess As String = ""
        Dim prdcode As String = ""
        Dim productiuc As String = ""
        Dim imscom As String = ""
        Dim productnm As String = ""
        Dim batchno As String = ""
        Dim expdateSS As String = ""
        Dim opendstk As String = ""
        Dim goods_recss As String = ""
        Dim goods_recssfree As String = ""
        Dim puchs_retn As String = ""
        Dim puchs_retnfree As String = ""
        Dim sec_sls As String = ""
        Dim sec_sls_fre As String = ""
        Dim salesRet As String = ""
        Dim salesRetFre As String = ""
        Dim adjust As String = ""
        Dim closingstk As String = ""

        i = 0

        mpWriteToTextFile(strpath, "Stock & sales Transaction", 1)
        ' Writes one T record per opening stock row.
        Do While i < dtBatchAll.Rows.Count

            mpWriteToTextFile(strpath, "Stock & sales Transaction Row:" & i + 1, 1)

            Wait.ProgressBar1.Value = i

            recordtypess = "T"
            prdcode = LTrim(Str(dtBatchAll.Rows(i)("pno1").ToString))

            Mytable8_.MoveFirst()
            ' The product number is matched in Mytable8_ as a number, to get the company and the
            ' product name.
            Mytable8_.Find("pno1=" & prdcode)

            imscom = LTrim(Str(Mytable8_.Fields("company").Value))

            productnm = Mytable8_.Fields("pname").Value
            batchno = dtBatchAll.Rows(i)("batchno").ToString
            ' Expiry is MM/yyyy, or empty when null.
            If IsDBNull(dtBatchAll.Rows(i)("expdate")) Then
                expdateSS = ""
            Else
                expdateSS = Format(dtBatchAll.Rows(i)("expdate"), "MM/yyyy")
            End If

            ' Opening stock is the quantity field of the opening stock row, turned into text on
            ' assignment.
            opendstk = dtBatchAll.Rows(i)("quantity")
            goods_recss = ""
            goods_recssfree = ""
            puchs_retn = ""
            puchs_retnfree = ""

            ' Only the record type, product code, company, name, batch, expiry and opening stock
            ' carry data. PRODUCT_IUC and the ten movement and closing columns are empty strings
            ' in every T record, which keeps eighteen fields per line.
            stkji = "T|" & prdcode & "|" & productiuc & "|" & imscom & "|" & productnm & "|" & batchno & "|" & expdateSS & "|" & opendstk & "|" & goods_recss & "|" & goods_recssfree & "|" & puchs_retn & "|" & puchs_retnfree & "|" & sec_sls & "|" & sec_sls_fre & "|" & salesRet & "|" & salesRetFre & "|" & adjust & "|" & closingstk

            stkssWrite.AppendLine(stkji)

            i = i + 1
        Loop
        ' Appends the T block after the H record.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & tmptxtsalestk, stkssWrite.ToString, True)

        ' An empty answer or Cancel puts the zip in the work area; any other text is used as the
        ' target folder exactly as typed.
        SSreport = InputBox("Enter Target ", "", "")
        If SSreport = "" Then
            newpath = ModuleGlobalMain.WArea
        Else
            newpath = SSreport
        End If

        ' The zip takes the base name with no prefix, so AB12039 becomes AB12039.zip in the target
        ' folder.
        ssfilename = newpath & "\" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        vbfile1 = "p" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        vbfile2 = "s" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        vbfile3 = "c" & batno & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        ' The archive is assembled from the listed files and written to disk only when Save is
        ' called; Dispose then releases it.
        Dim ZipToUnzip As New Ionic.Zip.ZipFile
        ' The five files written above are taken. Passing "" to AddFile stores each file at the
        ' zip root with no folders.
        pyFiles = {WArea & "\" & tmptxt1, WArea & "\" & tmptxt2, WArea & "\" & tmptxt3, WArea & "\" & tmptxt4, WArea & "\" & tmptxtsalestk}
        For Each FileName As String In pyFiles
            ZipToUnzip.AddFile(FileName, "")
        Next
        ' The extension test ignores case and looks at the whole path, target folder included.
        If Not ssfilename.ToUpper.Contains(".ZIP") Then
            ssfilename = ssfilename & ".zip"
        End If
        ZipToUnzip.Save(ssfilename)

        ZipToUnzip.Dispose()
        ' chk starts at 0 and becomes 1 only when the zip exists after Save, which decides which
        ' message is shown.
        If System.IO.File.Exists(ssfilename) Then
            chk = 1
        End If
        If (chk <> 0) Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If

        ' This message follows either backup message, and the wait form closes only after it.
        MsgBox("Import Completed", MsgBoxStyle.Information)
        Wait.Close()

        Exit Sub
ErrHandler:
        ' Logs the error text and number, with mode 1 when the log exists and 0 when it does not.
        If System.IO.File.Exists(strpath) Then
            mpWriteToTextFile(strpath, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(strpath, Err.Description & " " & Err.Number, 0)
        End If

        ' Resume Next returns to the statement after the one that failed, so the current stage and
        ' all later ones keep running.
        Resume Next

    End Sub

End Module
