' Builds a set of pipe-delimited report files for a date window and packs them into one zip
' archive. The window comes from the year record in Mytable1000_, and the user confirms the run
' and types a code that is stamped into the rows. Sale details, credit notes, parties, products
' and stock movements are read through G_DtoleCon into DataTables. Header rows are looked up in
' the shared recordsets Mytable5_ (sales), Mytable18_ (credits), Mytable3_ (parties) and
' Mytable70_ (tax rates). Four text files are written in WArea, in order: P (sales lines), PC
' (pin-code sales), C (customers) and S (stock, batch and invoice sections with footers). Each
' file is first written with overwrite and then appended to, so the sections must keep this order.
Imports System.Data.OleDb
Imports ADODB
Imports System.IO.Compression
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Ionic.Zip
Partial Module clsConvert
    ''' <summary>
    ''' Runs the whole export in one pass on the UI thread. It reads and changes the module-level
    ''' cdt1 and cdt2, clears Mytable307_, and moves the cursors and filters of the shared
    ''' recordsets it uses. Each file section is built in its own StringBuilder and flushed to disk
    ''' before the next one starts, so a later section can fail without undoing the files already
    ''' written.
    ''' </summary>
    Public Sub OpenTableAIOCD_DtOleDbAll_g09082019()

        ' With Resume Next, a statement that raises is skipped and the next one runs. A Find with
        ' no match or a null field therefore leaves the row's variable holding whatever the
        ' previous row put there, and the run carries on.
        On Error Resume Next
        Dim strdbf As String
        Dim objdaocomp As DAO.Database
        ' Opened once below on G_con to read the company name, then closed. It works apart from
        ' the OLE DB DataTables, which use G_DtoleCon.
        Dim Mydb As New Recordset
        Dim Mydb1 As New Recordset

        Dim fld As Field
        Dim index As Integer
        Dim n As Boolean
        Dim findKey As String
        Dim completetab As Boolean
        Dim myrow As Integer
        Dim cmd1, cmd9, sqlcd As String
        Dim dataobj As IDataObject
        Dim conv As Boolean
        Dim Yn As MsgBoxResult
        Dim dtstock As New DataTable
        Dim dtsale As New DataTable
        Dim dtsalereturn As New DataTable
        Dim dtcustomer As New DataTable
        Dim dtsalesmast As New DataTable
        Dim dtdebitcredit As New DataTable
        Dim dtstockcomp As New DataTable
        Dim dtproduct As New DataTable
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim dt2 As New DataTable
        Dim dt3 As New DataTable
        Dim dt4 As New DataTable
        Dim dt5 As New DataTable
        Dim dt6 As New DataTable
        Dim dt7 As New DataTable
        Dim dt8 As New DataTable
        Dim dt9 As New DataTable
        Dim dt10 As New DataTable
        ' Holds the numeric product key of the current T1 row. It goes into every per-product
        ' quantity query in the stock section.
        Dim nopno1 As Integer = 0
        Dim AIO_CODE As String = String.Empty
        Dim dc2 As String = String.Empty
        Dim FileNoS As String = String.Empty
        Dim FileNoP As String = String.Empty
        Dim FileNoPC As String = String.Empty
        Dim FileNoC As String = String.Empty
        Dim DRUG_KEY As String = String.Empty
        Dim sbdta As String = String.Empty
        Dim sbdta1 As String = String.Empty
        Dim suppcode As String = String.Empty
        Dim sucppname As String = String.Empty
        Dim headertype As String = String.Empty
        Dim formatversion As String = String.Empty
        Dim vendorcode As String = String.Empty
        Dim fromdt As String = String.Empty
        Dim todt As String = String.Empty
        Dim closingqty As String = String.Empty
        Dim cls1 As String = String.Empty
        Dim cls2 As String = String.Empty

        Dim curvr, ty1, cdt11s, cdt12s As String
        ' DefaultButton2 makes No the default choice, so pressing Enter cancels before any data is
        ' touched.
        Yn = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Information)
        If Yn = vbNo Then Exit Sub
        ' The start of the window is moved one day earlier. The queries use ">= cdt1", so the day
        ' before the year's first day is included.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        ' The end of the window is moved one day later. The queries use "< cdt2", so every record
        ' dated on the year's last day is still included.
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' Reads the stored batchno of the first Mytable307_ row when one exists. The value is
        ' replaced by an empty string on the next line before it reaches the prompt.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            cdt12s = IIf(IsDBNull(Mytable307_.Fields("batchno").Value) = True, "", Mytable307_.Fields("batchno").Value)
        End If
        cdt12s = ""
        ' The text entered here becomes curvr. It is written as the user or stockist code in the C
        ' and S files, and its last four characters start the zip name.
        cdt11s = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", "", cdt12s)
        ' The code is trimmed on both sides before its length is checked, so an empty or all-space
        ' entry ends the run with a message. Nothing has been deleted at that point.
        If Len(LTrim(RTrim(cdt11s))) > 0 Then
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If

        ' Ends quietly, with no message, when the moved end date is later than the fixed date.
        ' This happens before Mytable307_ is cleared and before old files are deleted, so both are
        ' left untouched.
        If cdt2 > CDate("16/06/2020") Then Exit Sub
        curvr = cdt11s

        ty1 = WArea
        ' Deletes every row in Mytable307_ by stepping through it from the first row, calling
        ' Delete then MoveNext until EOF.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            Do While Mytable307_.EOF <> True
                Mytable307_.Delete()
                Mytable307_.MoveNext()
            Loop
        End If
        Dim FileNoSday As String = ""
        Dim FileNoPday As String = ""
        Dim FileNoPCday As String = ""
        Dim FileNoCday As String = ""

        Dim FileNoSday1 As String = ""
        Dim FileNoPday1 As String = ""
        Dim FileNoPCday1 As String = ""
        Dim FileNoCday1 As String = ""

        Dim cdt2Day As String = ""
        Dim cdt2Month As String = ""
        Dim cdt2Year As String = ""
        ' The file stamp uses the day of cdt1, then the day, month and two-digit year of cdt2. The
        ' checks pad any single-character result to two characters.
        FileNoSday1 = Format(cdt1, "dd")
        If FileNoSday1.Trim.Length < 2 Then
            FileNoSday1 = "0" & FileNoSday1
        End If
        cdt2Day = Format(cdt2, "dd")
        If cdt2Day.Trim.Length < 2 Then
            cdt2Day = "0" & cdt2Day
        End If
        cdt2Month = Format(cdt2, "MM")
        If cdt2Month.Trim.Length < 2 Then
            cdt2Month = "0" & cdt2Month
        End If
        cdt2Year = Format(cdt2, "yy")
        If cdt2Year.Trim.Length < 2 Then
            cdt2Year = "0" & cdt2Year
        End If
        ' The four names share that stamp and differ only by prefix. For example, a cdt1 day of 31
        ' with a cdt2 of day 01, month 04, two-digit year 25 gives S31010425.txt, P31010425.txt,
        ' C31010425.txt and PC31010425.txt.
        FileNoS = "S" & FileNoSday1 & cdt2Day & cdt2Month & cdt2Year & ".txt"
        FileNoP = "P" & FileNoSday1 & cdt2Day & cdt2Month & cdt2Year & ".txt"
        FileNoC = "C" & FileNoSday1 & cdt2Day & cdt2Month & cdt2Year & ".txt"
        FileNoPC = "PC" & FileNoSday1 & cdt2Day & cdt2Month & cdt2Year & ".txt"
        ' Removes any file left by an earlier run with the same stamp. This runs before the first
        ' write of each file.
        If System.IO.File.Exists((WArea & "\" & FileNoS)) = True Then
            System.IO.File.Delete(WArea & "\" & FileNoS)
        End If
        If System.IO.File.Exists((WArea & "\" & FileNoP)) = True Then
            System.IO.File.Delete(WArea & "\" & FileNoP)
        End If
        If System.IO.File.Exists((WArea & "\" & FileNoC)) = True Then
            System.IO.File.Delete(WArea & "\" & FileNoC)
        End If
        If System.IO.File.Exists((WArea & "\" & FileNoPC)) = True Then
            System.IO.File.Delete(WArea & "\" & FileNoPC)
        End If
        ' Reads only the name of the first company row into DRUG_KEY. That name is the search key
        ' for the party-name loop below.
        cmd1 = "select company.* from company"
        Mydb.Open(cmd1, G_con, ADODB.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
        DRUG_KEY = Mydb.Fields("name").Value
        Mydb.Close()
        ' The array is sized for indexes 0 to 200. The loop below reads indexes 1 to 85.
        Dim partyNames(200) As Object
        partyNames(1) = "CLIENT 01"
        partyNames(2) = "CLIENT 02"
        partyNames(3) = "CLIENT 03"
        partyNames(4) = "CLIENT 04"
        partyNames(5) = "CLIENT 05"
        partyNames(6) = "CLIENT 06"
        partyNames(7) = "CLIENT 07"
        partyNames(8) = "CLIENT 08"
        partyNames(9) = "CLIENT 09"
        partyNames(10) = "CLIENT 10"
        partyNames(11) = "CLIENT 11"
        partyNames(12) = "CLIENT 12"
        partyNames(13) = "CLIENT 13"
        partyNames(14) = "CLIENT 14"
        partyNames(15) = "CLIENT 15"
        partyNames(16) = "CLIENT 16"
        partyNames(17) = "CLIENT 17"
        partyNames(18) = "CLIENT 18"
        partyNames(19) = "CLIENT 19"
        partyNames(20) = "CLIENT 20"
        partyNames(21) = "CLIENT 21"
        partyNames(22) = "CLIENT 22"
        partyNames(23) = "CLIENT 23"
        partyNames(24) = "CLIENT 24"
        partyNames(25) = "CLIENT 25"
        partyNames(26) = "CLIENT 26"
        partyNames(27) = "CLIENT 27"
        partyNames(28) = "CLIENT 28"
        partyNames(29) = "CLIENT 29"
        partyNames(30) = "CLIENT 30"
        partyNames(31) = "CLIENT 31"
        partyNames(32) = "CLIENT 32"
        partyNames(33) = "CLIENT 33"
        partyNames(34) = "CLIENT 34"
        partyNames(35) = "CLIENT 35"
        partyNames(36) = "CLIENT 36"
        partyNames(37) = "CLIENT 37"
        partyNames(38) = "CLIENT 38"
        partyNames(39) = "CLIENT 39"
        partyNames(40) = "CLIENT 40"
        partyNames(41) = "CLIENT 41"
        partyNames(42) = "CLIENT 42"
        partyNames(43) = "CLIENT 43"
        partyNames(44) = "CLIENT 44"
        partyNames(45) = "CLIENT 45"
        partyNames(46) = "CLIENT 46"
        partyNames(47) = "CLIENT 47"
        partyNames(48) = "CLIENT 48"
        partyNames(49) = "CLIENT 49"
        partyNames(50) = "CLIENT 50"
        partyNames(51) = "CLIENT 51"
        partyNames(52) = "CLIENT 52"
        partyNames(53) = "CLIENT 53"
        partyNames(54) = "CLIENT 54"
        partyNames(55) = "CLIENT 55"
        partyNames(56) = "CLIENT 56"
        partyNames(57) = "CLIENT 57"
        partyNames(58) = "CLIENT 58"
        partyNames(59) = "CLIENT 59"
        partyNames(60) = "CLIENT 60"
        partyNames(61) = "CLIENT 61"
        partyNames(62) = "CLIENT 62"
        partyNames(63) = "CLIENT 63"
        partyNames(64) = "CLIENT 64"
        partyNames(65) = "CLIENT 65"
        partyNames(66) = "CLIENT 66"
        partyNames(67) = "CLIENT 67"
        partyNames(68) = "CLIENT 68"
        partyNames(69) = "CLIENT 69"
        partyNames(70) = "CLIENT 70"
        partyNames(71) = "CLIENT 71"
        partyNames(72) = "CLIENT 72"
        partyNames(73) = "CLIENT 73"
        partyNames(74) = "CLIENT 74"
        partyNames(75) = "CLIENT 75"
        partyNames(76) = "CLIENT 76"
        partyNames(77) = "CLIENT 77"
        partyNames(78) = "CLIENT 78"
        partyNames(79) = "CLIENT 79"
        partyNames(80) = "CLIENT 80"
        partyNames(81) = "CLIENT 81"
        partyNames(82) = "CLIENT 82"
        partyNames(83) = "CLIENT 83"
        partyNames(84) = "CLIENT 84"
        partyNames(84) = "CLIENT 85"
        partyNames(85) = "CLIENT 86"
        findKey = DRUG_KEY
        ' Calls Module17.SK_FindString with each entry and DRUG_KEY. The loop stops at the first
        ' entry for which it returns True, and n is left holding the last result.
        For index = 1 To 85
            n = Module17.SK_FindString(partyNames(index), findKey)
            If n = True Then Exit For
        Next
        If n = False Then
        End If
        Dim cmd2, cmd3, cmd4, sqlt1, sqlt2 As String
        cmd2 = ""
        cmd3 = ""
        ' Builds an Access date literal "#MM-dd-yyyy#" from cdt1 with a fixed format, the
        ' month-first form Jet reads inside # signs, whatever the machine's short date format.
        cmd2 = "#" & VB.Format(cdt1, "MM-dd-yyyy") & "#"
        cmd3 = "#" & VB.Format(cdt2, "MM-dd-yyyy") & "#"
        Dim dateword11, iffld11 As String

        cmd4 = ""
        ' Lists every product sold in the window, left-joined to all of its stock rows. A product
        ' with three batches gives three rows, and a product with no stock gives one row with null
        ' batch fields. The sales and returns loops search it by pno1 and batchno to get the
        ' expiry date.
        cmd4 = "Select product.*,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from" &
                 "  (product  left join stock As s On product.pno1=s.pno1) where product.pno1 In " &
                 " (Select saledetail.pno1 from saledetail where invno In " &
                 " (select sale.invno from sale where (invdate >= " & cmd2 & " And  sale.invdate<" & cmd3 & ")))"
        ' mpReturnDatatable runs the query on G_DtoleCon and returns the rows as a DataTable. All
        ' later queries in this export go through it.
        dtstock = mpReturnDatatable(cmd4, G_DtoleCon)
        sqlt1 = ""
        ' Gets every sale detail line whose invoice falls in the window. This table drives the P
        ' sales rows, the PC sales rows and the H3 invoice section, so all three have one output
        ' row per detail line.
        sqlt1 = "Select saledetail.* from saledetail where invno In (Select sale.invno from sale where invdate >= " & cmd2 & " And  sale.invdate<" & cmd3 & ")"
        dt = mpReturnDatatable(sqlt1, G_DtoleCon)

        ' Wait is the progress form. Each section resets its bar's range to the row count of the
        ' table it walks and updates the caption.
        Wait.Show()
        Dim irow As Integer
        irow = 0
        Wait.ProgressBar1.Maximum = dt.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data..."
        Dim bsdta, buyercode, productcode, billnumber, billdate, qty, frqty, rt, amt, batch, exprdt, gstt, trantyp As String

        bsdta = ""
        buyercode = ""
        productcode = ""
        billnumber = ""
        billdate = ""
        qty = ""
        frqty = ""
        rt = ""
        amt = ""
        batch = ""
        exprdt = ""
        gstt = ""
        trantyp = ""
        Dim sb As New System.Text.StringBuilder
        ' The column header line is written once at the top of the P file. The credit-note rows
        ' appended later follow it with no second header.
        trantyp = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"
        ' Lets the form repaint and handle messages before the long loop starts.
        Application.DoEvents()
        sb.AppendLine(trantyp)
        irow = 0
        ' One P line per sale detail line, in the order the query returned them.
        Do While irow < dt.Rows.Count
            Wait.ProgressBar1.Value = irow

            billnumber = dt.Rows(irow).Item("invno").ToString
            ' MoveFirst is needed because Find searches forward from the current row only. Without
            ' it, an invoice that lies before the cursor left by the previous row would not be
            ' found.
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & billnumber & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
            buyercode = Mytable5_.Fields("pcode").Value.ToString
            productcode = dt.Rows(irow).Item("pno1").ToString
            ' A null invoice date gives an empty BillDate. Otherwise the date is written as eight
            ' digits, day first, as ddMMyyyy.
            billdate = If(IsDBNull(Mytable5_.Fields("invdate").Value) = True, "", Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy"))
            qty = dt.Rows(irow).Item("quantity").ToString
            frqty = dt.Rows(irow).Item("freequantity").ToString
            rt = dt.Rows(irow).Item("rate").ToString
            amt = dt.Rows(irow).Item("amount").ToString
            batch = dt.Rows(irow).Item("batchno").ToString
            exprdt = ""
            Dim dr1 As DataRow()
            ' Matches the detail line to its stock batch by product number and batch text. Only
            ' the first match is used, and a batch with no stock row leaves the expiry empty.
            dr1 = dtstock.Select("pno1=" & productcode.ToString & " and batchno='" & batch & "'")
            If dr1.Length > 0 Then
                If IsDBNull(dr1(0).Item("expdate")) = True Then
                    exprdt = ""
                Else

                    Dim ddt1, ddt2 As Date
                    ddt1 = Nothing
                    ddt2 = Nothing
                    ddt2 = dr1(0).Item("expdate")
                    ' Expiry is always written as the last day of the expiry month. For an expiry
                    ' in month 6, DaysInMonth returns 30, so the field starts with 3006 and ends
                    ' with the four-digit year.
                    ddt1 = New Date(ddt2.Year, ddt2.Month, DateTime.DaysInMonth(ddt2.Year, ddt2.Month))
                    exprdt = Format(ddt1, "ddMMyyyy")
                End If

            End If
            Dim taxty As String = ""
            taxty = dt.Rows(irow).Item("taxper").ToString
            ' An empty tax name gives a GST of 0. Otherwise GST is the sum of the percent column
            ' over every tax row with that name; two rows of 9 and 9 give 18.
            If taxty = "" Then
                gstt = 0
            Else
                Mytable70_.MoveFirst()
                ' Mytable70_ is shared with the other sections. The filter narrows it to one tax
                ' name while the percentages are summed.
                Mytable70_.Filter = "taxname='" & taxty & "'"
                Dim tax1 As Double
                tax1 = 0
                Do While Mytable70_.EOF <> True
                    tax1 = tax1 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                ' Clears the filter so the next MoveFirst and Filter on Mytable70_ start from the
                ' whole recordset.
                Mytable70_.Filter = ""
                gstt = tax1.ToString
            End If

            trantyp = "S"
            ' PadRight only widens a value to the given length and never cuts a longer value, so a
            ' 60-character product code still takes 60 characters. BillDate, expiry and GST are
            ' written unpadded. The type is fixed to S for sales.
            bsdta = buyercode.PadRight(15) & "|" & productcode.PadRight(50) & "|" & billnumber.PadRight(20) & "|" & billdate & "|" & qty.PadRight(100) & "|" & frqty.PadRight(100) & "|" & rt.PadRight(8) & "|" & amt.PadRight(50) & "|" & batch.PadRight(50) & "|" & exprdt & "|" & gstt & "|" & trantyp.PadRight(1)
            sb.AppendLine(bsdta)

            bsdta = ""
            irow = irow + 1
        Loop
        ' Passing False overwrites the P file with the header and sales rows. The credit rows are
        ' appended to the same file after this.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoP), sb.ToString, False)
        sb.Clear()
        bsdta = ""
        Dim dtcredit As New DataTable
        Dim sqlt8 As String = ""

        ' Credit detail lines for notes in the window, leaving out status P. The same table feeds
        ' the returns part of both the P and PC files.
        sqlt8 = "select creditdetail.* from creditdetail where status not in('P') and creditno in (select credit.creditno from credit" & vbCrLf &
    "            where creditdate >= " & cmd2 & " And  credit.creditdate<" & cmd3 & ")"
        dtcredit = mpReturnDatatable(sqlt8, G_DtoleCon)

        Wait.ProgressBar1.Maximum = dtcredit.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data(Sales Return)..."

        irow = 0
        suppcode = ""

        Do While irow < dtcredit.Rows.Count
            Wait.ProgressBar1.Value = irow

            billnumber = dtcredit.Rows(irow).Item("creditno").ToString
            Mytable18_.MoveFirst()
            ' Credit-note headers live in Mytable18_. They are located the same way as the sales
            ' headers: MoveFirst, then a forward Find on creditno.
            Mytable18_.Find("creditno='" & billnumber & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
            buyercode = Mytable18_.Fields("pcode").Value.ToString
            productcode = dtcredit.Rows(irow).Item("pno1").ToString
            billdate = If(IsDBNull(Mytable18_.Fields("creditdate").Value) = True, "", Format(Mytable18_.Fields("creditdate").Value, "ddMMyyyy"))
            qty = dtcredit.Rows(irow).Item("quantity").ToString
            frqty = dtcredit.Rows(irow).Item("quantityfree").ToString
            rt = dtcredit.Rows(irow).Item("rate1").ToString
            amt = dtcredit.Rows(irow).Item("amount").ToString
            batch = dtcredit.Rows(irow).Item("batchno").ToString
            exprdt = ""

            Dim dr1 As DataRow()
            dr1 = dtstock.Select("pno1=" & productcode.ToString & " and batchno='" & batch & "'")
            If dr1.Length > 0 Then
                If IsDBNull(dr1(0).Item("expdate")) = True Then
                    exprdt = ""
                Else

                    Dim ddt1, ddt2 As Date
                    ddt1 = Nothing
                    ddt2 = Nothing
                    ddt2 = dr1(0).Item("expdate")
                    ddt1 = New Date(ddt2.Year, ddt2.Month, DateTime.DaysInMonth(ddt2.Year, ddt2.Month))
                    exprdt = Format(ddt1, "ddMMyyyy")
                End If

            End If
            Dim taxty As String = ""
            taxty = dtcredit.Rows(irow).Item("taxtype").ToString
            If taxty = "" Then
                gstt = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & taxty & "'"
                Dim tax1 As Double
                tax1 = 0
                Do While Mytable70_.EOF <> True
                    tax1 = tax1 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                gstt = tax1.ToString
            End If

            suppcode = dtcredit.Rows(irow).Item("status").ToString

            ' A status of F in either case is written as N. Any other status, including an empty
            ' one, is copied into the type column unchanged.
            If suppcode.ToUpper = "F" Then
                trantyp = "N"
            Else
                trantyp = suppcode
            End If
            ' Same layout as the sales rows, but the free quantity comes from quantityfree and the
            ' rate from rate1. The type value is not padded here.
            bsdta = buyercode.PadRight(15) & "|" & productcode.PadRight(50) & "|" & billnumber.PadRight(20) & "|" & billdate & "|" & qty.PadRight(100) & "|" & frqty.PadRight(100) & "|" & rt.PadRight(8) & "|" & amt.PadRight(50) & "|" & batch.PadRight(50) & "|" & exprdt & "|" & gstt & "|" & trantyp
            sb.AppendLine(bsdta)

            bsdta = ""
            irow = irow + 1
        Loop
        ' Passing True appends the return rows under the sales rows already in the P file.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoP), sb.ToString, True)


        ' The PC file reuses the sale detail table and swaps the buyer for the buyer's pin code.
        ' The bar is reset to that table's row count.
        Wait.ProgressBar1.Maximum = dt.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Pin Code Wise Sales Data..."
        Dim bsdta1, Pincode, pcode, qty1, frqty1, rt1, amt1, batch1, exprdt1, gstt1, trantyp1 As String

        bsdta1 = ""
        Pincode = ""
        pcode = ""
        billnumber = ""     'billnumber
        billdate = ""
        qty1 = ""           'qty
        frqty1 = ""          'frqty
        rt1 = ""               'rt
        amt1 = ""              'amt
        batch1 = ""            'batch
        exprdt1 = ""
        gstt1 = ""
        trantyp1 = ""
        Dim sb2 As New System.Text.StringBuilder
        trantyp1 = "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType"

        Application.DoEvents()
        sb2.AppendLine(trantyp1)
        irow = 0
        Do While irow < dt.Rows.Count
            Wait.ProgressBar1.Value = irow

            billnumber = dt.Rows(irow).Item("invno").ToString
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & billnumber & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
            pcode = Mytable5_.Fields("pcode").Value.ToString
            Mytable3_.MoveFirst()
            ' pcode is put into the criteria without quotes, so Mytable3_ is searched with a
            ' numeric comparison on its pcode column.
            Mytable3_.Find("pcode=" & pcode, 0, ADODB.SearchDirectionEnum.adSearchForward)
            Pincode = Mytable3_.Fields("pincode").Value.ToString
            productcode = dt.Rows(irow).Item("pno1").ToString
            qty1 = dt.Rows(irow).Item("quantity").ToString
            frqty1 = dt.Rows(irow).Item("freequantity").ToString
            rt1 = dt.Rows(irow).Item("rate").ToString
            amt1 = dt.Rows(irow).Item("amount").ToString
            batch1 = dt.Rows(irow).Item("batchno").ToString
            exprdt1 = ""
            Dim dr1 As DataRow()
            dr1 = dtstock.Select("pno1=" & productcode.ToString & " and batchno='" & batch1 & "'")
            If dr1.Length > 0 Then
                If IsDBNull(dr1(0).Item("expdate")) = True Then
                    exprdt1 = ""
                Else

                    Dim ddt1, ddt2 As Date
                    ddt1 = Nothing
                    ddt2 = Nothing
                    ddt2 = dr1(0).Item("expdate")
                    ddt1 = New Date(ddt2.Year, ddt2.Month, DateTime.DaysInMonth(ddt2.Year, ddt2.Month))
                    exprdt1 = Format(ddt1, "ddMMyyyy")
                End If

            End If
            Dim taxty1 As String = ""
            taxty1 = dt.Rows(irow).Item("taxper").ToString
            If taxty1 = "" Then
                gstt1 = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & taxty1 & "'"
                Dim tax2 As Double
                tax2 = 0
                Do While Mytable70_.EOF <> True
                    tax2 = tax2 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                gstt1 = tax2.ToString
            End If

            trantyp1 = "S"
            ' The pin code is padded to 6 characters. The PC lines have no buyer, bill number,
            ' rate or amount columns.
            bsdta1 = Pincode.PadRight(6) & "|" & productcode.PadRight(50) & "|" & qty1.PadRight(100) & "|" & frqty1.PadRight(100) & "|" & batch1.PadRight(50) & "|" & exprdt1 & "|" & gstt1 & "|" & trantyp1.PadRight(1)
            sb2.AppendLine(bsdta1)

            bsdta1 = ""
            irow = irow + 1
        Loop
        ' Overwrites the PC file with its header and sales rows before the return rows are
        ' appended.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoPC), sb2.ToString, False)
        sb2.Clear()
        bsdta1 = ""
        irow = 0
        Wait.ProgressBar1.Maximum = dtcredit.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Pin Code Wise Sales Data(Sales Return)..."
        Dim suppcode1 As String = ""

        ' Return rows for the PC file use the same credit table, the same F-to-N status mapping
        ' and the same pin-code lookup through the credit header's pcode.
        Do While irow < dtcredit.Rows.Count
            Wait.ProgressBar1.Value = irow

            billnumber = dtcredit.Rows(irow).Item("creditno").ToString
            Mytable18_.MoveFirst()
            Mytable18_.Find("creditno='" & billnumber & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
            pcode = Mytable18_.Fields("pcode").Value.ToString
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & pcode, 0, ADODB.SearchDirectionEnum.adSearchForward)
            Pincode = Mytable3_.Fields("pincode").Value.ToString
            productcode = dtcredit.Rows(irow).Item("pno1").ToString
            qty1 = dtcredit.Rows(irow).Item("quantity").ToString
            frqty1 = dtcredit.Rows(irow).Item("quantityfree").ToString
            rt1 = dtcredit.Rows(irow).Item("rate1").ToString
            amt1 = dtcredit.Rows(irow).Item("amount").ToString
            batch1 = dtcredit.Rows(irow).Item("batchno").ToString
            exprdt1 = ""

            Dim dr1 As DataRow()
            dr1 = dtstock.Select("pno1=" & productcode.ToString & " and batchno='" & batch1 & "'")
            If dr1.Length > 0 Then
                If IsDBNull(dr1(0).Item("expdate")) = True Then
                    exprdt1 = ""
                Else

                    Dim ddt1, ddt2 As Date
                    ddt1 = Nothing
                    ddt2 = Nothing
                    ddt2 = dr1(0).Item("expdate")
                    ddt1 = New Date(ddt2.Year, ddt2.Month, DateTime.DaysInMonth(ddt2.Year, ddt2.Month))
                    exprdt1 = Format(ddt1, "ddMMyyyy")
                End If

            End If
            Dim taxty1 As String = ""
            taxty1 = dtcredit.Rows(irow).Item("taxtype").ToString
            If taxty1 = "" Then
                gstt1 = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & taxty1 & "'"
                Dim tax2 As Double
                tax2 = 0
                Do While Mytable70_.EOF <> True
                    tax2 = tax2 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                gstt1 = tax2.ToString
            End If

            suppcode1 = dtcredit.Rows(irow).Item("status").ToString
            If suppcode1.ToUpper = "F" Then
                trantyp1 = "N"
            Else
                trantyp1 = suppcode1
            End If
            bsdta1 = Pincode.PadRight(6) & "|" & productcode.PadRight(50) & "|" & qty1.PadRight(100) & "|" & frqty1.PadRight(100) & "|" & batch1.PadRight(50) & "|" & exprdt1 & "|" & gstt1 & "|" & trantyp1.PadRight(1)
            sb2.AppendLine(bsdta1)

            bsdta1 = ""
            irow = irow + 1
        Loop
        ' Appends the return rows to the PC file.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoPC), sb2.ToString, True)

        sqlt1 = ""
        ' Each party with at least one sale in the window appears once, however many invoices it
        ' has.
        sqlt1 = "select party.* from party where pcode in (select sale.pcode from sale where (invdate >= " & cmd2 & " And  sale.invdate<" & cmd3 & "))"
        dtcustomer = mpReturnDatatable(sqlt1, G_DtoleCon)
        Wait.Show()
        Dim irow1t As Integer
        irow1t = 0
        Wait.ProgressBar1.Maximum = dtcustomer.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Customer Master Data..."
        Dim dt1str, dt1str1, dt1str2, dt1str3, dt1str4, dt1str5 As String
        Dim dt2str, dt2str1, dt2str2, dt2str3, dt2str4, dt2str5 As String
        Dim dt3str, dt3str1, dt3str2, dt3str3, dt3str4, dt3str5 As String
        Dim dt4str, dt4str1, dt4str2, dt4str3, dt4str4, dt4str5 As String

        dt1str = ""
        dt1str1 = ""
        dt1str2 = ""
        dt1str3 = ""
        dt1str4 = ""
        dt1str5 = ""
        dt2str = ""
        dt2str1 = ""
        dt2str2 = ""
        dt2str3 = ""
        dt2str4 = ""
        dt2str5 = ""
        dt3str = ""
        dt3str1 = ""
        dt3str2 = ""
        dt3str3 = ""
        dt3str4 = ""
        dt3str5 = ""
        dt4str = ""
        dt4str1 = ""
        dt4str2 = ""
        dt4str3 = ""
        dt4str4 = ""
        dt4str5 = ""
        Dim sb4 As New System.Text.StringBuilder
        ' The header line is written once as the first line of the C file.
        dt4str5 = "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN"
        Application.DoEvents()
        sb4.AppendLine(dt4str5)
        irow1t = 0
        Do While irow1t < dtcustomer.Rows.Count
            Wait.ProgressBar1.Value = irow1t

            dt1str = curvr                     ' USERID
            ' UserId is the code typed at the prompt, so every customer row carries the same
            ' value.
            dt1str1 = dtcustomer.Rows(irow1t).Item("pcode")    ' CUSTOMER CODE
            dt1str2 = dtcustomer.Rows(irow1t).Item("pname").ToString   ' CUSTOMERNAME
            ' Each address line is cut to its first 50 characters and later padded to 100. The
            ' written field is always exactly 100 characters wide.
            dt1str3 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("address1")) = True, "", dtcustomer.Rows(irow1t).Item("address1").ToString) ' address1
            If dt1str3.Length > 50 Then
                dt1str3 = dt1str3.Substring(0, 50)
            End If
            dt1str4 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("address2")) = True, "", dtcustomer.Rows(irow1t).Item("address2").ToString)
            If dt1str4.Length > 50 Then
                dt1str4 = dt1str4.Substring(0, 50)
            End If
            dt1str5 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("address3")) = True, "", dtcustomer.Rows(irow1t).Item("address3").ToString)
            If dt1str5.Length > 50 Then
                dt1str5 = dt1str5.Substring(0, 50)
            End If
            dt2str = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("city")) = True, "", dtcustomer.Rows(irow1t).Item("city").ToString)  ' City
            dt2str1 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("state")) = True, "", dtcustomer.Rows(irow1t).Item("state").ToString)  ' State
            ' The party's city is written twice, once in the City column and again in the Area
            ' column.
            dt2str2 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("city")) = True, "", dtcustomer.Rows(irow1t).Item("city").ToString)
            dt2str3 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("pincode")) = True, "", dtcustomer.Rows(irow1t).Item("pincode").ToString) ' PINCODE
            dt2str4 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("contactperson")) = True, "", dtcustomer.Rows(irow1t).Item("contactperson").ToString & "") 'KEYPERSON
            dt2str5 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("phone1")) = True, "", dtcustomer.Rows(irow1t).Item("phone1").ToString) 'CELL
            dt3str = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("phone2")) = True, "", dtcustomer.Rows(irow1t).Item("phone2").ToString)  ' PHONE
            dt3str1 = IIf(IsDBNull(dtcustomer.Rows(irow1t).Item("email")) = True, "", dtcustomer.Rows(irow1t).Item("email").ToString)  'EMAIL
            ' Only two licence numbers are read; the DrugLic3 to DrugLic6 columns are written as
            ' blank padded fields. PAN and GSTN come from pancardno and bstno.
            dt3str2 = dtcustomer.Rows(irow1t).Item("dlno").ToString 'DRUGLIC1
            dt3str3 = dtcustomer.Rows(irow1t).Item("dlno2").ToString   ' DRUGLIC2
            dt3str4 = ""  'DRUGLIC3
            dt3str5 = ""   'DRUGLIC4
            dt4str = ""  'DRUGLIC5
            dt4str1 = ""    'DRUGLIC6
            dt4str2 = dtcustomer.Rows(irow1t).Item("pancardno").ToString 'PAN
            dt4str3 = dtcustomer.Rows(irow1t).Item("bstno").ToString 'GSTN

            ' Fields are in the same order as the header above. Unlike the address lines, the name
            ' and contact fields are padded but not cut, so a long value pushes the later columns
            ' to the right.
            dt4str4 = dt1str.PadRight(10) & "|" & dt1str1.PadRight(20) & "|" & dt1str2.PadRight(50) & "|" & dt1str3.PadRight(100) & "|" & dt1str4.PadRight(100) _
            & "|" & dt1str5.PadRight(100) & "|" & dt2str.PadRight(50) & "|" & dt2str1.PadRight(50) & "|" & dt2str2.PadRight(50) & "|" & dt2str3.PadRight(10) _
            & "|" & dt2str4.PadRight(50) & "|" & dt2str5.PadRight(100) & "|" & dt3str.PadRight(100) & "|" & dt3str1.PadRight(100) & "|" & dt3str2.PadRight(20) _
            & "|" & dt3str3.PadRight(20) & "|" & dt3str4.PadRight(20) & "|" & dt3str5.PadRight(20) & "|" & dt4str.PadRight(20) & "|" & dt4str1.PadRight(20) _
            & "|" & dt4str2.PadRight(20) & "|" & dt4str3.PadRight(20)
            sb4.AppendLine(dt4str4)
            bsdta = ""
            irow1t = irow1t + 1
        Loop
        ' Overwrites the C file with the header and all customer rows in one write.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoC), sb4.ToString, False)

        sqlt1 = ""
        sqlt2 = ""
        ' The query is the same as the one behind dtstock. It gives one row per product and stock
        ' batch for every product sold in the window, and it drives the H2 batch section.
        sqlt1 = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from" &
                "  (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in " &
                " (select saledetail.pno1 from saledetail where invno in " &
                " (select sale.invno from sale where (invdate  >= " & cmd2 & " And  sale.invdate<" & cmd3 & ")))"
        dtstockcomp = mpReturnDatatable(sqlt1, G_DtoleCon)
        dtproduct = New DataTable
        Dim sqlt6 As String = ""
        sqlt6 = ""
        ' One row per product and stock batch sold in the range, however many detail lines carried
        ' it. Detail lines whose batch has no stock row are not included.
        sqlt6 = "select distinct product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname as CompanyName,product.company, " & _
                " stock.batchno,stock.salerate as pts, stock.traderate as ptr,stock.mrp as smrp,stock.expdate from ((((sale inner join saledetail on sale.invno=saledetail.invno) " & _
                " inner join stock on saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno) " & _
                " inner join product on saledetail.pno1=product.pno1) " & _
                " left join party on product.company=party.pcode) where (sale.invdate >= " & cmd2 & " And  sale.invdate<" & cmd3 & ")"

        ' This table drives the T1 rows of the stock section. A product sold from two batches has
        ' two rows here.
        dtproduct = mpReturnDatatable(sqlt6, G_DtoleCon)
        Wait.Show()
        Dim irow1 As Integer
        irow1 = 0
        Wait.ProgressBar1.Maximum = dtproduct.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER1..."
        Dim H1str, H1str1, H1str2, H1str3, H1str4, H1str5, H1str6, H1str7, H1str8, H1str9 As String
        Dim H1str10, H1str11, H1str12, H1str13, H1str14, H1str15, H1str16, H1str17, H1str18, H1str19 As String
        Dim H1str20, H1str21, H1str22, H1str23, H1str24, H1str25, H1str26, H1str27 As String
        Dim H1Data, H1Data1, P1str, P1str1 As String

        H1str = ""
        H1str1 = ""
        H1str2 = ""
        H1str3 = ""
        H1str4 = ""
        H1str5 = ""
        H1str6 = ""
        H1str7 = ""
        H1str8 = ""
        H1str9 = ""
        H1str10 = ""
        H1str11 = ""
        H1str12 = ""
        H1str13 = ""
        H1str14 = ""
        H1str15 = ""
        H1str16 = ""
        H1str17 = ""
        H1str18 = ""
        H1str19 = ""
        H1str20 = ""
        H1str21 = ""
        H1str22 = ""
        H1str23 = ""
        H1str24 = ""
        H1str25 = ""
        H1str26 = ""
        H1str27 = ""
        H1Data = ""
        H1Data1 = ""
        P1str = ""
        P1str1 = ""

        Dim sb3 As New System.Text.StringBuilder
        H1Data = "Header1|FormatVersion|StockistCode|FromDate|ToDate"

        ' The window dates are written as ddMMyyyy in the H1 line and repeated in every H2 line.
        H1str20 = Format(cdt1, "ddMMyyyy")    ' From date
        H1str21 = Format(cdt2, "ddMMyyyy")    ' todate

        ' The single H1 line opens the S file. Its version is fixed at 1, and it carries the code
        ' padded to 10 characters.
        H1Data1 = "H1|1|" & curvr.PadRight(10) & "|" & H1str20.PadRight(8) & "|" & H1str21.PadRight(8)
        sb3.AppendLine(H1Data1)
        P1str = "Transactionrow|SrNo|Companycode|Companyname|Itemcode|Itemname|PACK|UPC|PTS|PTR|MRP|Openingstock|SalesQty|Bonusqty|SalesReturn|ExpiryIn|GST|HSNCode|PurchasesorReciepts|Purchasereturn|Expiryout|Adjustments|ClosingStock|InstitutionalSales"
        Application.DoEvents()

        irow1 = 0
        nopno1 = 0

        ' One candidate T1 row per dtproduct row. A row is written only when typ1 becomes 1 below.
        Do While irow1 < dtproduct.Rows.Count
            Wait.ProgressBar1.Value = irow1

            H1str = "T"                         'HEADER
            H1str1 = "1"
            H1str20 = Format(cdt1, "ddMMyyyy")    ' From date
            H1str21 = Format(cdt2, "ddMMyyyy")    ' todate
            H1str2 = "T1"
            ' SrNo is the position in dtproduct, not a count of written rows. Rows that are
            ' skipped leave gaps in the numbering.
            H1str3 = irow1 + 1
            H1str4 = dtproduct.Rows(irow1).Item("companyname").ToString
            H1str5 = dtproduct.Rows(irow1).Item("company").ToString
            H1str6 = dtproduct.Rows(irow1).Item("PNO1").ToString
            ' The product key is turned into an integer for the per-product queries below.
            ' LTrim(Str(...)) strips the leading space that Str adds.
            nopno1 = CInt(dtproduct.Rows(irow1).Item("PNO1").ToString)
            H1str7 = dtproduct.Rows(irow1).Item("pname").ToString
            ' Str turns each numeric text into a number and back into text with a leading space
            ' for positive values, and LTrim removes that space. For example, pack1 10 and pack2
            ' 15 give 10x15.
            H1str8 = "" & LTrim(Str(dtproduct.Rows(irow1).Item("pack1").ToString)) & "x" & LTrim(Str(dtproduct.Rows(irow1).Item("pack2").ToString)) & ""
            H1str9 = dtproduct.Rows(irow1).Item("pno").ToString
            H1str10 = "" & LTrim(Str(dtproduct.Rows(irow1).Item("pts").ToString)) & ""
            H1str11 = dtproduct.Rows(irow1).Item("ptr").ToString
            H1str12 = "" & LTrim(Str(dtproduct.Rows(irow1).Item("smrp").ToString)) & ""
            ' ReturnOpeningStock_Oledb is called with the product number and the start of the
            ' window. Its result fills the Openingstock column.
            H1str13 = ReturnOpeningStock_Oledb(Val(dtproduct.Rows(irow1).Item("pNO1").ToString), cdt1, G_con.ConnectionString, "", "") 'Openingstock
            Dim dtsal As New DataTable
            Dim sqt2, fr, pur, prq, tc, op As String
            Dim typ1 As Integer = 0
            sqt2 = String.Empty
            ' Total billed quantity of this product on all sale lines in the window. The sum
            ' covers every batch, so each of the product's batch rows repeats the same total. A
            ' null sum, when there are no lines, becomes 0.
            sqt2 =
             "SELECT sum(saledetail.quantity) as qt1 from sale inner join saledetail on sale.invno=saledetail.invno where (invdate >= " & cmd2 & " And  sale.invdate<" & cmd3 & ") and saledetail.pno1 = " & LTrim(Str(nopno1))
            dtsale = mpReturnDatatable(sqt2, G_DtoleCon)
            H1str14 = "0"   'SalesQty
            If dtsale.Rows.Count > 0 Then
                If IsDBNull(dtsale.Rows(0).Item("qt1")) = False Then
                    H1str14 = dtsale.Rows(0).Item("qt1").ToString  'SalesQty
                Else
                    H1str14 = "0"
                End If
            Else
                H1str14 = "0"
            End If
            ' typ1 becomes 1 as soon as any movement total is above zero. The text is converted to
            ' a number for the comparison.
            If typ1 = 0 Then
                If H1str14 > 0 Then
                    typ1 = 1
                End If
            End If
            Dim dtsale1 As New DataTable
            Dim sqt3 As String = String.Empty
            sqt3 =
             "SELECT sum(freequantity) as qt1 from sale inner join saledetail on sale.invno=saledetail.invno where (invdate >= " & cmd2 & " And  sale.invdate<" & cmd3 & ") and saledetail.pno1 = " & LTrim(Str(nopno1))
            dtsale1 = mpReturnDatatable(sqt3, G_DtoleCon)
            If dtsale1.Rows.Count > 0 Then
                If IsDBNull(dtsale1.Rows(0).Item("qt1")) = False Then
                    H1str15 = dtsale1.Rows(0).Item("qt1").ToString  'Bonusqty
                Else
                    H1str15 = "0"
                End If
            Else
                H1str15 = "0"
            End If
            If typ1 = 0 Then
                If H1str15 > 0 Then
                    typ1 = 1
                End If
            End If
            Dim dtsale2 As DataTable
            Dim sqt4 As String = String.Empty
            ' Returned quantity plus free quantity on all credit lines for the product in the
            ' window. No status is excluded here, unlike the P file's credit query.
            sqt4 =
            "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In " &
             " (Select credit.creditno from credit where  (credit.creditdate >= " & cmd2 & " And  credit.creditdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1))
            dtsale2 = mpReturnDatatable(sqt4, G_DtoleCon)
            H1str16 = "0"   'SalesReturn
            If dtsale2.Rows.Count > 0 Then
                If IsDBNull(dtsale2.Rows(0).Item("qt1")) = False Then
                    H1str16 = (Val(H1str16) + dtsale2.Rows(0).Item("qt1")).ToString 'SalesReturn
                Else
                    H1str16 = "0"
                End If
            Else
                H1str16 = "0"
            End If
            If typ1 = 0 Then
                If H1str16 > 0 Then
                    typ1 = 1
                End If
            End If

            H1str17 = ""  'ExpiryIn

            Dim dtsale3 As DataTable
            Dim sqt5 As String = String.Empty
            ' ExpiryIn counts only credit lines with status E. Concatenating onto the empty string
            ' leaves the summed value as plain text.
            sqt5 =
            "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In" &
              " (Select credit.creditno from credit where (credit.creditdate >= " & cmd2 & " And  credit.creditdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1)) & " And status='E'"
            dtsale3 = mpReturnDatatable(sqt5, G_DtoleCon)
            If dtsale3.Rows.Count > 0 Then
                If IsDBNull(dtsale3.Rows(0).Item("qt1")) = False Then
                    H1str17 = H1str17 + dtsale3.Rows(0).Item("qt1").ToString  'ExpiryIn
                Else
                    H1str17 = "0"
                End If
            Else
                H1str17 = "0"
            End If
            If typ1 = 0 Then
                If H1str17 > 0 Then
                    typ1 = 1
                End If
            End If
            Dim vattyp As String = ""
            vattyp = dtproduct.Rows(irow1).Item("SALETAX").ToString
            ' The product's GST is worked out from its SALETAX name using the same filtered sum
            ' over Mytable70_ as the sales rows.
            If vattyp = "" Then
                H1str18 = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & vattyp & "'"
                Dim tax3 As Double
                tax3 = 0
                Do While Mytable70_.EOF <> True
                    tax3 = tax3 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                H1str18 = tax3.ToString
            End If
            ' The HSNCode column is filled from the product's ProdPack field.
            H1str19 = "" & dtproduct.Rows(irow1).Item("ProdPack").ToString & ""  'HSNCODE
            Dim dtsale5 As New DataTable
            Dim sqt7, pur1 As String
            sqt7 = String.Empty
            ' Purchases or receipts is billed plus free quantity on purchase detail lines whose
            ' purchase sno has an sdate in the window.
            sqt7 =
             "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where (sdate >= " & cmd2 & " And  purchase.sdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1))
            dtsale5 = mpReturnDatatable(sqt7, G_DtoleCon)
            If dtsale5.Rows.Count > 0 Then
                If IsDBNull(dtsale5.Rows(0).Item("qt1")) = False Then
                    H1str22 = dtsale5.Rows(0).Item("qt1").ToString  'Purchasequantity
                Else
                    H1str22 = "0"
                End If
            Else
                H1str22 = "0"
            End If
            If typ1 = 0 Then
                If H1str22 > 0 Then
                    typ1 = 1
                End If
            End If

            Dim dtsale54 As New DataTable
            Dim sqt54, pur541 As String
            sqt54 = String.Empty
            ' Purchase return is quantity plus free quantity on debit detail lines joined to debit
            ' notes dated in the window.
            sqt54 =
             "Select sum(quantity+quantityfree) As qt1 from debitdetail inner join debit On debitdetail.creditno = debit.creditno where debit.creditno In (Select debit.creditno from debit where (creditdate >= " & cmd2 & " And  creditdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1))
            dtsale54 = mpReturnDatatable(sqt54, G_DtoleCon)
            If dtsale5.Rows.Count > 0 Then
                If IsDBNull(dtsale54.Rows(0).Item("qt1")) = False Then
                    H1str23 = dtsale54.Rows(0).Item("qt1").ToString  'Purchasereturn
                Else
                    H1str23 = "0"
                End If
            Else
                H1str23 = "0"
            End If
            If typ1 = 0 Then
                If H1str23 > 0 Then
                    typ1 = 1
                End If
            End If
            Dim dtsale6 As New DataTable
            Dim sqt8 As String = ""
            ' Breakage quantity in the window goes into the Expiryout column.
            sqt8 =
             "Select sum(quantity+freequantity) As qt1 from breakagedetail inner join breakage On breakagedetail.invno = breakage.invno " &
             " where breakage.invno In (Select breakage.invno from breakage  where (invdate >=" & cmd2 & " And  invdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1))
            dtsale6 = mpReturnDatatable(sqt8, G_DtoleCon)
            If dtsale6.Rows.Count > 0 Then
                If IsDBNull(dtsale6.Rows(0).Item("qt1")) = False Then
                    H1str24 = dtsale6.Rows(0).Item("qt1").ToString
                Else
                    H1str24 = "0"
                End If
            Else
                H1str24 = "0"
            End If
            If typ1 = 0 Then
                If H1str24 > 0 Then
                    typ1 = 1
                End If
            End If

            H1str25 = ""
            Dim dtsale7 As New DataTable
            Dim sqt9, gv1 As String
            gv1 = "0"
            sqt9 = String.Empty
            ' Shortage total is kept in gv1. It is not written as a column of its own and only
            ' feeds the Adjustments figure.
            sqt9 =
             "Select sum(quantity+freequantity) As qt1 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno  " &
             " where shortage.invno In (Select shortage.invno from shortage    where (invdate >= " & cmd2 & " And  invdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1))
            dtsale7 = mpReturnDatatable(sqt9, G_DtoleCon)
            If dtsale7.Rows.Count > 0 Then
                If IsDBNull(dtsale7.Rows(0).Item("qt1")) = False Then
                    gv1 = dtsale7.Rows(0).Item("qt1").ToString
                Else
                    gv1 = "0"
                End If
            Else
                gv1 = "0"
            End If

            If typ1 = 0 Then
                If gv1 > 0 Then
                    typ1 = 1
                End If
            End If

            Dim dtsale8 As New DataTable
            Dim sqt10 As String
            Dim gv2 As String = "0"
            ' Surplus total is kept in gv2 for the Adjustments figure.
            sqt10 =
             "Select sum(quantity+freequantity) As qt1 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno " &
            " where surplus.invno In (Select surplus.invno from surplus  where (invdate >= " & cmd2 & " And  invdate<" & cmd3 & ")) And pno1 = " & LTrim(Str(nopno1))
            dtsale8 = mpReturnDatatable(sqt10, G_DtoleCon)
            If dtsale8.Rows.Count > 0 Then
                If IsDBNull(dtsale8.Rows(0).Item("qt1")) = False Then
                    gv2 = dtsale8.Rows(0).Item("qt1").ToString
                Else
                    gv2 = "0"
                End If
            Else
                gv2 = "0"
            End If
            If typ1 = 0 Then
                If gv2 > 0 Then
                    typ1 = 1
                End If
            End If
            ' Adjustments is surplus minus shortage, with both texts converted to numbers. A
            ' surplus of 5 and a shortage of 2 give 3, and 0 and 4 give -4.
            H1str25 = gv2 - gv1     'Adjustments

            ' Closing stock is the same opening-stock call made one day after cdt2. The day
            ' counted as the window's last is included.
            H1str26 = ReturnOpeningStock_Oledb(Val(dtproduct.Rows(irow1).Item("pNO1").ToString), cdt2.AddDays(1), G_con.ConnectionString, "", "") 'ClosingStock
            H1str27 = "0"   'InstitutionalSales
            ' A product whose sales, bonus, returns, expiry, purchases, purchase returns,
            ' breakage, shortage and surplus are all zero gets no T1 row.
            If typ1 = 1 Then
                ' Column widths follow the T1 layout: company code 10, company name 30, item code
                ' 10, name 40, pack 10, UPC 16, prices 9, quantities 6, GST 5 and HSN 8. Longer
                ' values are not cut.
                H1Data = H1str2.PadRight(2) & "|" & H1str3.PadRight(5) & "|" & H1str5.PadRight(10) & "|" & H1str4.PadRight(30) & "|" & H1str6.PadRight(10) & "|" & H1str7.PadRight(40) & "|" & H1str8.PadRight(10) & "|" & H1str9.PadRight(16) & "|" & H1str10.PadRight(9) & "|" & H1str11.PadRight(9) & "|" & H1str12.PadRight(9) & "|" & H1str13.PadRight(6) & "|" & H1str14.PadRight(6) & "|" & H1str15.PadRight(6) & "|" & H1str16.PadRight(6) & "|" & H1str17.PadRight(6) & "|" & H1str18.PadRight(5) & "|" & H1str19.PadRight(8) & "|" & H1str22.PadRight(6) & "|" & H1str23.PadRight(6) & "|" & H1str24.PadRight(6) & "|" & H1str25.PadRight(6) & "|" & H1str26.PadRight(6) & "|" & H1str27.PadRight(6)
                sb3.AppendLine(H1Data)
            End If

            H1Data1 = ""
            irow1 = irow1 + 1
        Loop
        ' Overwrites the S file with H1 and the T1 rows. Every later section is appended to it in
        ' order.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb3.ToString, False)

        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER1..."
        Dim F1str, F1str1 As String

        F1str = ""
        F1str1 = ""
        Dim sb9 As New System.Text.StringBuilder
        F1str = "Footer1|COMPLETED"
        Application.DoEvents()
        irow1 = 0
        Wait.ProgressBar1.Value = 10
        Dim fservice, fdata As String
        fservice = "F1"
        fdata = ""
        ' The F1 footer is the marker F1, a pipe and nine spaces. It closes the first section.
        F1str1 = "F1" & "|" & fdata.PadRight(9)
        sb9.AppendLine(F1str1)
        F1str1 = ""
        ' Appends the F1 footer after the T1 rows.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb9.ToString, True)
        Wait.ProgressBar1.Maximum = dtstockcomp.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER2..."
        Dim H2str, H2str1, H2str2, H2str3, H2str4, H2str5, H2str6, H2str7, H2str8, H2str9 As String
        Dim H2str10, H2str11, H2str12, H2str13, H2str14 As String
        Dim H2Data, H2Data1, P2str, P2str1 As String

        H2str = ""
        H2str1 = ""
        H2str2 = ""
        H2str3 = ""
        H2str4 = ""
        H2str5 = ""
        H2str6 = ""
        H2str7 = ""
        H2str8 = ""
        H2str9 = ""
        H2str10 = ""
        H2str11 = ""
        H2str12 = ""
        H2str13 = ""
        H2str14 = ""
        H2Data = ""
        H2Data1 = ""
        P2str = ""
        P2str1 = ""
        Dim sb5 As New System.Text.StringBuilder
        P2str = "Header2|FormatVersion|StockistCode|FromDate|ToDate|Transactionrow|SrNo|Itemname|PACK|UPC|Batchnumber|Expirydate|Closingqty"

        Application.DoEvents()
        irow1 = 0
        ' One H2 line per product-and-batch row of dtstockcomp, including products that have no
        ' stock row.
        Do While irow1 < dtstockcomp.Rows.Count
            Wait.ProgressBar1.Value = irow1

            H2str = "H2"      'HEADER
            H2str1 = "1"
            H2str2 = curvr                                                                           ' StockistCode
            H2str3 = Format(cdt1, "ddMMyyyy")  ' From DATE
            H2str4 = Format(cdt2, "ddMMyyyy")  ' To Date
            H2str5 = "T2"
            H2str6 = irow1 + 1

            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & Val(dtstockcomp.Rows(irow1).Item("company").ToString) & "", 0, ADODB.SearchDirectionEnum.adSearchForward)
            H2str7 = dtstockcomp.Rows(irow1).Item("pname").ToString & ""
            H2str8 = "" & LTrim(Str(dtstockcomp.Rows(irow1).Item("pack1").ToString)) & "x" & LTrim(Str(dtstockcomp.Rows(irow1).Item("pack2").ToString)) & "" ' PACK
            H2str9 = dtstockcomp.Rows(irow1).Item("pno").ToString & ""   ' UPC
            H2str10 = dtstockcomp.Rows(irow1).Item("batchno").ToString & ""   ' BATCH NO
            H2str11 = ""
            Dim dr1 As DataRow()
            ' Searches dtstockcomp for its own row by product and batch and takes the first
            ' match's expiry. It is written as the last day of that month.
            dr1 = dtstockcomp.Select("pno1=" & dtstockcomp.Rows(irow1).Item("pno1").ToString & " and batchno='" & H2str10 & "'")
            If dr1.Length > 0 Then
                If IsDBNull(dr1(0).Item("expdate")) = True Then
                    H2str11 = ""
                Else

                    Dim ddt1, ddt2 As Date
                    ddt1 = Nothing
                    ddt2 = Nothing
                    ddt2 = dr1(0).Item("expdate")
                    ddt1 = New Date(ddt2.Year, ddt2.Month, DateTime.DaysInMonth(ddt2.Year, ddt2.Month))
                    H2str11 = Format(ddt1, "ddMMyyyy")
                End If

            End If
            ' Closing quantity per batch uses the day after cdt2, with the batch number passed in
            ' single quotes as the last argument.
            H2str12 = ReturnOpeningStock_Oledb(Val(dtstockcomp.Rows(irow1).Item("pNO1").ToString), cdt2.AddDays(1), G_con.ConnectionString, "", "'" & H2str10 & "'") ' Closingqty

            ' Each H2 line repeats the version, code and both window dates before its T2 fields.
            ' SrNo is the row position plus one.
            H2Data1 = "H2" & "|" & H2str1.PadRight(3) & "|" & H2str2.PadRight(10) & "|" & H2str3.PadRight(8) & "|" & H2str4.PadRight(8) & "|" & H2str5.PadRight(2) & "|" & H2str6.PadRight(6) & "|" & H2str7.PadRight(40) & "|" & H2str8.PadRight(10) & "|" & H2str9.PadRight(16) & "|" & H2str10.PadRight(10) & "|" & H2str11.PadRight(8) & "|" & H2str12.PadRight(6)
            sb5.AppendLine(H2Data1)
            H2Data1 = ""
            irow1 = irow1 + 1
        Loop
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb5.ToString, True)
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER2..."
        Dim F2str, F2str1 As String

        F2str = ""
        F2str1 = ""
        Dim sb99 As New System.Text.StringBuilder
        F2str = "Footer2|COMPLETED"
        Application.DoEvents()
        irow1 = 0
        Wait.ProgressBar1.Value = 10
        Dim fservice1, fdata1 As String
        fservice1 = "F2"
        fdata1 = ""
        F2str1 = "F2" & "|" & fdata1.PadRight(9)
        sb99.AppendLine(F2str1)
        F2str1 = ""
        ' Appends the F2 footer, in the same layout as F1, after the batch lines.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb99.ToString, True)

        Wait.ProgressBar1.Maximum = dtstockcomp.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER3..."
        Dim H3str, H3str1, H3str2, H3str3, H3str4, H3str5, H3str6, H3str7, H3str8, H3str9 As String
        Dim H3str10, H3str11, H3str12, H3str13, H3str14 As String
        Dim H3Data, H3Data1, P3str, P3str1 As String

        H3str = ""
        H3str1 = ""
        H3str2 = ""
        H3str3 = ""
        H3str4 = ""
        H3str5 = ""
        H3str6 = ""
        H3str7 = ""
        H3str8 = ""
        H3str9 = ""
        H3str10 = ""
        H3str11 = ""
        H3str12 = ""
        H3str13 = ""
        H3str14 = ""
        H3Data = ""
        H3Data1 = ""
        P3str = ""
        P3str1 = ""
        Dim sb6 As New System.Text.StringBuilder
        P3str = "Header3|FormatVersion|StockistCode|FromDate|ToDate|Transactionrow|SrNo|Companycode|Companyname|InvoiceNumber|InvoiceDate|Invoiceamount"
        Application.DoEvents()
        irow1 = 0
        ' Walks the sale detail lines, not the invoices. An invoice with three detail lines gives
        ' three H3 lines with the same number, date and amount.
        Do While irow1 < dt.Rows.Count
            Wait.ProgressBar1.Value = irow1

            H3str = "H3"      'HEADER
            H3str1 = "1"
            H3str2 = curvr    ' StockistCode
            H3str3 = Format(cdt1, "ddMMyyyy")  ' From DATE
            H3str4 = Format(cdt2, "ddMMyyyy")  ' To Date
            H3str5 = "T3"
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & dt.Rows(irow1).Item("invno").ToString & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
            H3str7 = dt.Rows(irow1).Item("invno").ToString     'invoicenumber
            H3str8 = irow1 + 1                                 'serialno
            ' The Companycode column holds the buyer's pcode from the sale header, and the name is
            ' looked up in Mytable3_ by that numeric code.
            H3str9 = Mytable5_.Fields("pcode").Value      'companycode
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & Val(H3str9) & "", 0, ADODB.SearchDirectionEnum.adSearchForward)
            H3str10 = Mytable3_.Fields("pname").Value   ' companyname
            H3str12 = If(IsDBNull(Mytable5_.Fields("invdate").Value) = True, "", Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy")) ' invoicedate
            ' The invoice amount is the gross field of the sale header, written at width 9.
            H3str13 = Mytable5_.Fields("gross").Value      ' invoice amount

            ' This section's line starts with H3 followed by a space before the first pipe. The
            ' invoice number comes after the buyer name.
            H3Data1 = "H3" & " " & "|" & H3str1.PadRight(3) & "|" & H3str2.PadRight(10) & "|" & H3str3.PadRight(8) & "|" & H3str4.PadRight(8) & "|" & H3str5.PadRight(2) & "|" & H3str8.PadRight(6) & "|" & H3str9.PadRight(10) & "|" & H3str10.PadRight(30) & "|" & H3str7.PadRight(15) & "|" & H3str12.PadRight(8) & "|" & H3str13.PadRight(9)
            sb6.AppendLine(H3Data1)
            H3Data1 = ""
            irow1 = irow1 + 1
        Loop

        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb6.ToString, True)

        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER3..."
        Dim F3str, F3str1 As String

        F3str = ""
        F3str1 = ""
        Dim sb7 As New System.Text.StringBuilder
        F3str = "Footer3|COMPLETED"
        Application.DoEvents()
        irow1 = 0
        Wait.ProgressBar1.Value = 10
        Dim fservicet, fdatat As String
        fservicet = "F3"
        fdatat = ""
        ' F3 closes the invoice section in the same layout as F1 and F2.
        F3str1 = "F3" & "|" & fdatat.PadRight(9)
        sb7.AppendLine(F3str1)
        F3str1 = ""
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb7.ToString, True)

        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FINAL FOOTER..."

        Dim FINALF_str, FINALF_str1, FINALF_str2, FINALF_str3, FINALF_str4 As String
        Dim F1Data1, P1str21, P1str11 As String

        FINALF_str = ""
        FINALF_str1 = ""
        FINALF_str2 = ""
        FINALF_str3 = ""
        FINALF_str4 = ""
        F1Data1 = ""
        P1str21 = ""
        P1str11 = ""
        Dim sb8 As New System.Text.StringBuilder
        P1str21 = "Footer final|Vendor code|UplSchDate|SoftwareVersion"
        Application.DoEvents()
        irow1 = 0
        Wait.ProgressBar1.Value = 10

        FINALF_str = "FF"
        FINALF_str1 = curvr
        ' The schedule date is the machine's current date at the moment of export, not the window
        ' end.
        FINALF_str2 = Format(Now, "ddMMyyyy")
        FINALF_str3 = "DDP"

        ' The final footer has a space after its first pipe. The code is padded to 5 characters
        ' and the fixed text to 10.
        F1Data1 = "FF" & "| " & FINALF_str1.PadRight(5) & "|" & FINALF_str2.PadRight(8) & "|" & FINALF_str3.PadRight(10)
        sb8.AppendLine(F1Data1)
        F1Data1 = ""
        My.Computer.FileSystem.WriteAllText((WArea & "\" & FileNoS), sb8.ToString, True)

        ' The message is shown once all four text files are written, before the archive is built.
        MsgBox("Import Completed", MsgBoxStyle.Information)

        Dim clmk As String = ""
        ' The zip stamp is the day of cdt1, the day of cdt2, then the month and two-digit year of
        ' cdt1. A cdt1 of day 31, month 03, year 24 and a cdt2 day of 01 give 31010324.
        clmk = VB.Format(cdt1, "dd") & VB.Format(cdt2, "dd") & VB.Format(cdt1, "MM") & VB.Format(cdt1, "yy")
        ' The archive name starts with the last four characters of the entered code. For example,
        ' code AB12345 with the stamp above gives 234531010324.
        strdbf = (cdt11s.Substring(cdt11s.Length - 4, 4)) & clmk
        ' Ionic.Zip collects the four text files from WArea into one archive.
        Dim fz As New Ionic.Zip.ZipFile
        fz.AddFile((WArea & "\" & FileNoS))
        fz.AddFile((WArea & "\" & FileNoP))
        fz.AddFile((WArea & "\" & FileNoC))
        fz.AddFile((WArea & "\" & FileNoPC))
        ' The .zip extension is added only when the name does not already contain it, compared
        ' without regard to case.
        If strdbf.ToUpper.Contains(".ZIP") = False Then
            strdbf = strdbf & ".zip"
        End If
        ' The name has no folder, so the archive is saved relative to the process's current
        ' directory, not WArea.
        fz.Save(strdbf)
        fz.Dispose()
        ' The success message depends only on the archive file existing after Save.
        If System.IO.File.Exists(strdbf) = True Then
            conv = True
        End If
        If conv = True Then
            MsgBox("!! Back Up Completed !!", MsgBoxStyle.OkOnly)
        Else
            MsgBox("!! Back Up Not Completed !!", MsgBoxStyle.OkOnly)
        End If
        ' Closes the progress form once the result message has been dismissed.
        Wait.Close()


        Exit Sub

        MsgBox(Err.Description)
        Resume Next

    End Sub

End Module
