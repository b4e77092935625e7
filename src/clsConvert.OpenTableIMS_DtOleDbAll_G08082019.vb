' Exports one stockist's activity for a date period into five pipe-separated text files and their
' JSON counterparts, then zips the text files. The period comes from the first record of
' Mytable1000_, widened by one day on each side. Most queries go through mpReturnDatatable on
' G_DtoleCon. Sections run in a fixed order: parties (C file), products (P file), sale lines and
' then sales returns sharing the S file, one M row per sale line, and a header plus per-batch
' stock file (Sas). The ADO recordsets Mytable3_, Mytable5_, Mytable8_ and Mytable70_ act as
' lookups and are rewound with MoveFirst before every Find or Filter, while the DataTable dbtb,
' built once, supplies batch expiry dates to the sale, return, M and Sas sections.
Imports Ionic.Zip
Imports System.IO
Imports System.Text
Imports System.Data.OleDb

Partial Module clsConvert
    ''' <summary>
    ''' Relies on module-level state set up elsewhere: WArea as the working folder, the recordsets
    ''' Mytable1000_, Mytable307_, Mytable3_, Mytable5_, Mytable8_ and Mytable70_, the Wait and
    ''' Dialog forms, and the connections G_DtoleCon, G_con and dbfcon. Each section logs its name
    ''' and every row number to the log before work on that row starts. After a failure, the last
    ''' "Row:" line in the log therefore names the row that was being processed.
    ''' </summary>
    Public Sub OpenTableIMS_DtOleDbAll_G08082019()
        ' With this handler, a failure anywhere below is logged, shown, and stops the run.
        ' ImsError.txt records each error and the last row number reached in each section.
        On Error GoTo readerror
        ' The log lives in the operation folder under WArea. The first write passes 0 and every
        ' later write passes 1, and the error handler picks between the two by whether the file
        ' already exists.
        Dim FilePath As String = WArea & "/operation/ImsError.txt"
        mpWriteToTextFile(FilePath, "IMS Started", 0)
        Dim zfile, Target, r2 As String
        Dim Response As MsgBoxResult
        Dim myfile As Integer
        Dim firmName As String
        Dim Mytable5 As New DataTable
        Dim Mytable1 As New DataTable
        Dim mytable6 As New DataTable
        Dim mytableSas As New DataTable
        Dim MyTable3 As New DataTable
        Dim MyTable4 As New DataTable
        Dim MyTable70 As New DataTable

        Dim SqlStr1 As String = String.Empty
        Dim SqlStr2 As String = String.Empty
        Dim sqlstr3 As String = String.Empty
        Dim sqlstr4 As String = String.Empty
        Dim sqlstr6 As String = String.Empty
        Dim sqlstr8 As String = String.Empty


        ' vbDefaultButton2 makes No the default button, so pressing Enter at this prompt ends the
        ' run before anything is read or written.
        Response = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + vbDefaultButton2)
        If Response = MsgBoxResult.No Then Exit Sub

        ' cdt1 is one day before yearfrom and cdt2 is one day after yearto. The queries below use
        ' BETWEEN, which includes both ends, so every date filter covers one extra day on each
        ' side. For example, a yearfrom on the 1st of a month makes cdt1 the last day of the
        ' previous month.
        cdt1 = Mytable1000_.Fields!yearfrom.Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields!yearto.Value
        cdt2 = cdt2.AddDays(+1)

        Dialog.ShowDialog()
        ' This test runs after the dialog closes and uses cdt2 after the one-day widening. Any
        ' cdt2 later than the fixed cutoff date ends the run before the stockist code prompt.
        If cdt2 > CDate("31/07/2020") Then Exit Sub

        Dim CodeDesc As String = WArea
        Dim stCode As String = ""
        ' The prompt is pre-filled with batchno from the first Mytable307_ record. An empty table
        ' leaves the default empty.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            stCode = Mytable307_.Fields!batchno.Value
        End If
        stCode = InputBox("Enter Stockist Code", , stCode)
        ' InputBox returns an empty string on Cancel as well, so cancelling and clearing the box
        ' both end the run here.
        If stCode = "" Then
            MessageBox.Show("stockist code can't be blank")
            Exit Sub
        End If

        ' A record holding the stockist code and both period bounds, as dd/MM/yyyy text, is
        ' appended to Mytable307_ before any export work. A run that fails later still leaves this
        ' record behind.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveLast()
        End If
        Mytable307_.AddNew()
        Mytable307_.Fields!batchno.Value = stCode
        Mytable307_.Fields!mfgdate.Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields!expdate.Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        Dim sDay, sMonth, sYear, dd_P, dd_S, dd_C, dd_M As String
        sDay = ""
        sMonth = ""
        sYear = ""
        ' Format with "dd", "MM" and "yy" already yields two digits, so sDay, sMonth and sYear are
        ' each exactly two characters when they reach the file names below.
        sDay = Format(cdt2, "dd")
        If sDay.Length < 2 Then sDay = "0" & sDay
        sMonth = Format(cdt2, "MM")
        If sMonth.Length < 2 Then sMonth = "0" & sMonth

        sYear = Format(cdt2, "yy")
        If sYear.Length < 2 Then sYear = "0" & sYear

        ' These .dbf names are built from the code, the day and then sMonth twice. For example,
        ' code K1 with day 05 and month 03 gives pK1050303. Any .dbf with that name is deleted
        ' just below.
        dd_P = "p" & stCode & sDay & sMonth & sMonth
        dd_S = "s" & stCode & sDay & sMonth & sMonth
        dd_C = "c" & stCode & sDay & sMonth & sMonth
        dd_M = "m" & stCode & sDay & sMonth & sMonth


        'if file exists then delete it 
        If System.IO.File.Exists(WArea & "\" & dd_P & ".dbf") Then System.IO.File.Delete(WArea & "\" & dd_P & ".dbf")
        If System.IO.File.Exists(WArea & "\" & dd_S & ".dbf") Then System.IO.File.Delete(WArea & "\" & dd_S & ".dbf")
        If System.IO.File.Exists(WArea & "\" & dd_C & ".dbf") Then System.IO.File.Delete(WArea & "\" & dd_C & ".dbf")
        If System.IO.File.Exists(WArea & "\" & dd_M & ".dbf") Then System.IO.File.Delete(WArea & "\" & dd_M & ".dbf")

        Dim p_file1, s_file1, c_file1, m_file1, sas_file1 As String
        p_file1 = ""
        s_file1 = ""
        c_file1 = ""
        m_file1 = ""
        sas_file1 = True
        ' The text file names use day, month and two-digit year after an upper-case letter. For
        ' example, code K1 with day 05 and month 03 gives PK10503 followed by the year digits and
        ' .txt. Deleting any file with the same name keeps output from an earlier run with the
        ' same code and period end out of this one.
        p_file1 = "P" & stCode & sDay & sMonth & sYear & ".txt"
        s_file1 = "S" & stCode & sDay & sMonth & sYear & ".txt"
        c_file1 = "C" & stCode & sDay & sMonth & sYear & ".txt"
        m_file1 = "M" & stCode & sDay & sMonth & sYear & ".txt"
        sas_file1 = "Sas" & stCode & sDay & sMonth & sYear & ".txt"
        If System.IO.File.Exists(WArea & "\" & p_file1) Then System.IO.File.Delete(WArea & "\" & p_file1)
        If System.IO.File.Exists(WArea & "\" & s_file1) Then System.IO.File.Delete(WArea & "\" & s_file1)
        If System.IO.File.Exists(WArea & "\" & c_file1) Then System.IO.File.Delete(WArea & "\" & c_file1)
        If System.IO.File.Exists(WArea & "\" & m_file1) Then System.IO.File.Delete(WArea & "\" & m_file1)
        If System.IO.File.Exists(WArea & "\" & sas_file1) Then System.IO.File.Delete(WArea & "\" & sas_file1)

        Dim p_file_json, s_file_json, c_file_json, m_file_json, sas_file_json As String
        p_file_json = ""
        s_file_json = ""
        c_file_json = ""
        m_file_json = ""
        sas_file_json = True
        ' The JSON names match the text names with a .json extension, and the same earlier-run
        ' files are removed.
        p_file_json = "P" & stCode & sDay & sMonth & sYear & ".json"
        s_file_json = "S" & stCode & sDay & sMonth & sYear & ".json"
        c_file_json = "C" & stCode & sDay & sMonth & sYear & ".json"
        m_file_json = "M" & stCode & sDay & sMonth & sYear & ".json"
        sas_file_json = "Sas" & stCode & sDay & sMonth & sYear & ".json"
        If System.IO.File.Exists(WArea & "\" & p_file_json) Then System.IO.File.Delete(WArea & "\" & p_file_json)
        If System.IO.File.Exists(WArea & "\" & s_file_json) Then System.IO.File.Delete(WArea & "\" & s_file_json)
        If System.IO.File.Exists(WArea & "\" & c_file_json) Then System.IO.File.Delete(WArea & "\" & c_file_json)
        If System.IO.File.Exists(WArea & "\" & m_file_json) Then System.IO.File.Delete(WArea & "\" & m_file_json)
        If System.IO.File.Exists(WArea & "\" & sas_file_json) Then System.IO.File.Delete(WArea & "\" & sas_file_json)

        ' llctr is reset in each section to that section's last row index, and every JSON writer
        ' uses it to spot its final object. The builders are declared here because the S JSON file
        ' is assembled from two of them, across two sections.
        Dim llctr As Integer = 0
        Dim PartysbDataHoleRow_json2 As New System.Text.StringBuilder
        Dim Prod_sbDataHoleRow_json2 As New System.Text.StringBuilder
        Dim sbDataHoleRow_json2 As New System.Text.StringBuilder
        Dim SaleRtn_json As New System.Text.StringBuilder
        Dim msbDataHoleRow_json As New System.Text.StringBuilder
        Dim sbDataHoleRow_json5 As New System.Text.StringBuilder

        Dim fccheck0 As String = ""
        Dim fccheck1 As String = ""

        ' Both bounds become Access date literals in #MM-dd-yyyy# form. The month comes first no
        ' matter what the machine's regional settings are, so the BETWEEN clauses below read the
        ' dates the same way everywhere.
        fccheck0 = "#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#"
        fccheck1 = "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#"

        Dim cmdp As New OleDbCommand
        Dim cmds As New OleDbCommand
        Dim cmdc As New OleDbCommand
        Dim cmdm As New OleDbCommand
        Dim sqlstr9 As String = ""
        Dim sqlstr11 As String = ""
        Dim sqlstr12 As String = ""
        Dim sqlstr13 As String = ""
        cmdp = New OleDbCommand
        cmds = New OleDbCommand
        cmdc = New OleDbCommand
        cmdm = New OleDbCommand
        ' firmName is taken from the first Mytable1000_ record. It is matched against the company
        ' list below, and an empty table leaves it unset.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            firmName = Mytable1000_.Fields!name.Value
        End If
        Dim companyname As String = firmName
        Dim companycode As Integer
        Dim bFound As Boolean
        ' The array has slots 0 to 200. Only slots 1 to 112 are filled, and slot 0 is never read
        ' by the search loop.
        Dim Companylist As Object() = New Object(200) {}

        Companylist(1) = "SAMPLE FIRM 001"
        Companylist(2) = "SAMPLE FIRM 002"
        Companylist(3) = "SAMPLE FIRM 003"
        Companylist(4) = "SAMPLE FIRM 004"
        Companylist(5) = "SAMPLE FIRM 005"
        Companylist(6) = "SAMPLE FIRM 006"
        Companylist(7) = "SAMPLE FIRM 007"
        Companylist(8) = "SAMPLE FIRM 008"
        Companylist(9) = "SAMPLE FIRM 009"
        Companylist(10) = "SAMPLE FIRM 010"
        Companylist(11) = "SAMPLE FIRM 011"
        Companylist(12) = "SAMPLE FIRM 012"
        Companylist(13) = "SAMPLE FIRM 013"
        Companylist(14) = "SAMPLE FIRM 014"
        Companylist(15) = "SAMPLE FIRM 015"
        Companylist(16) = "SAMPLE FIRM 016"
        Companylist(17) = "SAMPLE FIRM 017"
        Companylist(18) = "SAMPLE FIRM 018"
        Companylist(19) = "SAMPLE FIRM 019"
        Companylist(20) = "SAMPLE FIRM 020"
        Companylist(21) = "SAMPLE FIRM 021"
        Companylist(22) = "SAMPLE FIRM 022"
        Companylist(23) = "SAMPLE FIRM 023"
        Companylist(24) = "SAMPLE FIRM 024"
        Companylist(25) = "SAMPLE FIRM 025"
        Companylist(26) = "SAMPLE FIRM 026"
        Companylist(27) = "SAMPLE FIRM 027"
        Companylist(28) = "SAMPLE FIRM 028"
        Companylist(29) = "SAMPLE FIRM 029"
        Companylist(30) = "SAMPLE FIRM 030"
        Companylist(31) = "SAMPLE FIRM 031"
        Companylist(32) = "SAMPLE FIRM 032"
        Companylist(33) = "SAMPLE FIRM 033"
        Companylist(34) = "SAMPLE FIRM 034"
        Companylist(35) = "SAMPLE FIRM 035"
        Companylist(36) = "SAMPLE FIRM 036"
        Companylist(37) = "SAMPLE FIRM 037"
        Companylist(38) = "SAMPLE FIRM 038"
        Companylist(39) = "SAMPLE FIRM 039"
        Companylist(40) = "SAMPLE FIRM 040"
        Companylist(41) = "SAMPLE FIRM 041"
        Companylist(42) = "SAMPLE FIRM 042"
        Companylist(43) = "SAMPLE FIRM 043"
        Companylist(44) = "SAMPLE FIRM 044"
        Companylist(45) = "SAMPLE FIRM 045"
        Companylist(46) = "SAMPLE FIRM 046"
        Companylist(47) = "SAMPLE FIRM 047"
        Companylist(48) = "SAMPLE FIRM 048"
        Companylist(49) = "SAMPLE FIRM 049"
        Companylist(50) = "SAMPLE FIRM 050"
        Companylist(51) = "SAMPLE FIRM 051"
        Companylist(52) = "SAMPLE FIRM 052"
        Companylist(53) = "SAMPLE FIRM 053"
        Companylist(54) = "SAMPLE FIRM 054"
        Companylist(55) = "SAMPLE FIRM 055"
        Companylist(56) = "SAMPLE FIRM 056"
        Companylist(57) = "SAMPLE FIRM 057"
        Companylist(58) = "SAMPLE FIRM 058"
        Companylist(59) = "SAMPLE FIRM 059"
        Companylist(60) = "SAMPLE FIRM 060"
        Companylist(61) = "SAMPLE FIRM 061"
        Companylist(62) = "SAMPLE FIRM 062"
        Companylist(63) = "SAMPLE FIRM 063"
        Companylist(64) = "SAMPLE FIRM 064"
        Companylist(65) = "SAMPLE FIRM 065"
        Companylist(66) = "SAMPLE FIRM 066"
        Companylist(67) = "SAMPLE FIRM 067"
        Companylist(68) = "SAMPLE FIRM 068"
        Companylist(69) = "SAMPLE FIRM 069"
        Companylist(70) = "SAMPLE FIRM 070"
        Companylist(71) = "SAMPLE FIRM 071"
        Companylist(72) = "SAMPLE FIRM 072"
        Companylist(73) = "SAMPLE FIRM 073"
        Companylist(74) = "SAMPLE FIRM 074"
        Companylist(75) = "SAMPLE FIRM 075"
        Companylist(76) = "SAMPLE FIRM 076"
        Companylist(77) = "SAMPLE FIRM 077"
        Companylist(78) = "SAMPLE FIRM 078"
        Companylist(79) = "SAMPLE FIRM 079"
        Companylist(80) = "SAMPLE FIRM 080"
        Companylist(81) = "SAMPLE FIRM 081"
        Companylist(82) = "SAMPLE FIRM 082"
        Companylist(83) = "SAMPLE FIRM 083"
        Companylist(84) = "SAMPLE FIRM 084"
        Companylist(85) = "SAMPLE FIRM 085"
        Companylist(86) = "SAMPLE FIRM 086"
        Companylist(87) = "SAMPLE FIRM 087"
        Companylist(88) = "SAMPLE FIRM 088"
        Companylist(89) = "SAMPLE FIRM 089"
        Companylist(90) = "SAMPLE FIRM 090"
        Companylist(91) = "SAMPLE FIRM 091"
        Companylist(92) = "SAMPLE FIRM 092"
        Companylist(93) = "SAMPLE FIRM 093"
        Companylist(94) = "SAMPLE FIRM 094"
        Companylist(95) = "SAMPLE FIRM 095"
        Companylist(96) = "SAMPLE FIRM 096"
        Companylist(97) = "SAMPLE FIRM 097"
        Companylist(98) = "SAMPLE FIRM 098"
        Companylist(99) = "SAMPLE FIRM 099"
        Companylist(100) = "SAMPLE FIRM 100"
        Companylist(101) = "SAMPLE FIRM 101"
        Companylist(102) = "SAMPLE FIRM 102"
        Companylist(103) = "SAMPLE FIRM 103"
        Companylist(104) = "SAMPLE FIRM 104"
        Companylist(105) = "SAMPLE FIRM 105"
        Companylist(106) = "SAMPLE FIRM 106"
        Companylist(107) = "SAMPLE FIRM 107"
        Companylist(108) = "SAMPLE FIRM 108"
        Companylist(109) = "SAMPLE FIRM 109"
        Companylist(110) = "SAMPLE FIRM 110"
        Companylist(111) = "SAMPLE FIRM 111"
        Companylist(112) = "SAMPLE FIRM 112"


        ' The search walks slots 1 to 112 and stops at the first one for which
        ' Module17.SK_FindString returns True. If no slot returns True, bFound stays False and the
        ' run ends with a message before any file is written.
        For companycode = 1 To 112
            bFound = Module17.SK_FindString(Companylist(companycode), companyname)
            If bFound Then Exit For
        Next
        If Not bFound Then
            MessageBox.Show("company not found")
            Exit Sub
        End If


        ' Mytable5 holds every party with at least one sale invoice dated inside the widened
        ' window, ordered by name. It drives the C file.
        SqlStr1 = "select party.*" _
        + " from party where pcode in (select sale.pcode from sale where invdate between " & fccheck0 _
        + " and " & fccheck1 _
        + ") order by party.pname"
        Mytable5 = mpReturnDatatable(SqlStr1, G_DtoleCon)

        ' Mytable1 holds each product that appears on at least one in-window sale line, listed
        ' once per product by the IN test, and it drives the P file. mytable6 holds the in-window
        ' sale lines themselves and drives both the S and M files.
        SqlStr2 = "select product.*" _
        + " from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between " & fccheck0 & " and " & fccheck1 _
        + ")) order by product.pname"
        Mytable1 = mpReturnDatatable(SqlStr2, G_DtoleCon)

        sqlstr3 = "select saledetail.*" _
        + " from saledetail where invno in (select sale.invno from sale where invdate between " & fccheck0 & " and " & fccheck1 _
        + ")"
        mytable6 = mpReturnDatatable(sqlstr3, G_DtoleCon)

        ' MyTable3 holds the credit-note lines whose credit date falls in the window. Each one
        ' becomes an SR row in the S file.
        sqlstr4 = "select creditdetail.*" _
         + " from creditdetail where creditno in (select credit.creditno from credit where creditdate between " & fccheck0 & " and " & fccheck1 _
         + ")"
        MyTable3 = mpReturnDatatable(sqlstr4, G_DtoleCon)

        sqlstr8 = "select prodstockopening.*" _
        + " from prodstockopening where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" _
        + Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#" _
        + "))"

        '****************     party     ********************
        Dim dbtb As New DataTable
        Dim dbstring As String = ""
        Dim bchnumber1 As String = ""
        Dim SpBatch As String = ""
        Dim bchnumber As String = ""
        Dim DebitBatch As String = ""

        ' The four SELECTs share one column list and differ only in the document they start from:
        ' sales, purchases, credits with status F and debits with status F. Each joins through
        ' stock on both pno1 and batchno, so only batches that have a stock row appear.
        bchnumber1 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate" _
        + " from ((((sale inner join saledetail On sale.invno=saledetail.invno) " _
        + " inner join stock as s On saledetail.pno1=s.pno1 And saledetail.batchno=s.batchno) " _
        + " inner join product On saledetail.pno1=product.pno1) " _
        + " left join party On product.company=party.pcode)" _
        + " where (sale.invdate between " & fccheck0 & " and " & fccheck1 & ")"
        SpBatch = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate" _
        + " from ((((purchase inner join purchasedetail On purchase.sno=purchasedetail.sno) " _
        + " inner join stock as s On purchasedetail.pno1=s.pno1 And purchasedetail.batchno=s.batchno) " _
        + " inner join product On purchasedetail.pno1=product.pno1) " _
        + " left join party On product.company=party.pcode)" _
        + " where (purchase.sdate between " & fccheck0 & " and " & fccheck1 & ")"

        bchnumber = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate" _
        + " from ((((credit inner join creditdetail On credit.creditno=creditdetail.creditno) " _
        + " inner join stock as s On creditdetail.pno1=s.pno1 And creditdetail.batchno=s.batchno) " _
        + " inner join product On creditdetail.pno1=product.pno1) " _
        + " left join party On product.company=party.pcode)" _
        + " where (credit.creditdate between " & fccheck0 & " and " & fccheck1 & ") and creditdetail.status='F'"

        DebitBatch = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate" _
       + " from ((((debit inner join debitdetail On debit.creditno=debitdetail.creditno) " _
       + " inner join stock as s On debitdetail.pno1=s.pno1 And debitdetail.batchno=s.batchno) " _
       + " inner join product On debitdetail.pno1=product.pno1) " _
       + " left join party On product.company=party.pcode)" _
       + " where (debit.creditdate between " & fccheck0 & " and " & fccheck1 & ") and debitdetail.status='F'"
        ' UNION ALL keeps every row from the four sources, and the outer DISTINCT then folds rows
        ' that match on all seven chosen columns. A batch that was both bought and sold with
        ' unchanged stock values therefore appears once. The later expiry lookups read the first
        ' dbtb row that matches pno1 and batchno.
        dbstring = bchnumber1 & " union all " & SpBatch & " union all " & bchnumber & " union all " & DebitBatch
        dbstring = " select distinct temptbl.pname,temptbl.pno1,temptbl.batchno,temptbl.pts,temptbl.ptr,temptbl.smrp,temptbl.expdate from (" & dbstring & ") as temptbl order by temptbl.pname"
        dbtb = mpReturnDatatable(dbstring, G_DtoleCon)

        ' The progress maximum is one more than the row count, and Value is set to each zero-based
        ' row index, so Value stays below Maximum throughout the loop. DoEvents lets the form
        ' repaint the new label before the loop starts.
        Wait.Show()
        Wait.ProgressBar1.Maximum = Mytable5.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Parties..."
        Application.DoEvents()
        Dim rowindex As Integer = 0

        mpWriteToTextFile(FilePath, "Party Insert", 1)
        Dim PartyTable As New DataTable
        PartyTable.Columns.Add("STK_CODE")
        PartyTable.Columns.Add("CUST_CODE")
        PartyTable.Columns.Add("CUST_NAME")
        PartyTable.Columns.Add("CUST_ADD")
        PartyTable.Columns.Add("cust_add1")
        PartyTable.Columns.Add("cust_add2")
        PartyTable.Columns.Add("city")
        PartyTable.Columns.Add("state")
        PartyTable.Columns.Add("zip")
        PartyTable.Columns.Add("tel")
        PartyTable.Columns.Add("DL_Number")
        PartyTable.Columns.Add("GSTIN")
        Dim PartyholeRow As String = ""
        Dim PartysingleRow As String = ""
        Dim PartysbDataHoleRow As New StringBuilder
        PartysbDataHoleRow.Clear()
        ' The first line of the C text file holds the column names. Each data line that follows
        ' has the same twelve fields in the same order, separated by pipes.
        PartyholeRow = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_NUMBER|GSTIN"
        PartysbDataHoleRow.AppendLine(PartyholeRow)

        Dim Stk_Code As String = ""
        Dim CUST_CODE As String = ""
        Dim CUST_NAME As String = ""
        Dim CUST_ADD As String = ""
        Dim CUST_ADD1 As String = ""
        Dim CUST_ADD2 As String = ""
        Dim CITY As String = ""
        Dim STATE As String = ""
        Dim ZIP As String = ""
        Dim TEL As String = ""
        Dim DL_Number As String = ""
        Dim GSTIN As String = ""
        llctr = 0
        ' With an empty Mytable5, llctr is -1 and the loop body never runs. The JSON builder then
        ' stays empty, and the C JSON file is written as an empty file.
        llctr = Mytable5.Rows.Count - 1

        While rowindex < Mytable5.Rows.Count
            mpWriteToTextFile(FilePath, "Party Row:" & rowindex + 1, 1)
            Wait.ProgressBar1.Value = rowindex
            Using cmdp
                Stk_Code = stCode
                ' Str formats the pcode value as a number with a leading space for non-negative
                ' values, and LTrim removes that space. A pcode of 15 therefore becomes "15".
                CUST_CODE = LTrim(Str(Mytable5.Rows(rowindex)("pcode").ToString))
                ' The customer name is cut to its first 30 characters. The three address fields
                ' below are cut to 50, while city, state, zip and telephone keep their full
                ' length.
                CUST_NAME = Mid(Mytable5.Rows(rowindex)("pname").ToString, 1, 30)
                ' IIf evaluates both of its branches, but calling ToString on a DBNull returns an
                ' empty string rather than failing. A null address therefore also yields "".
                CUST_ADD = IIf(IsDBNull(Mytable5.Rows(rowindex)("address1")), "", Mytable5.Rows(rowindex)("address1").ToString)
                If CUST_ADD.Length > 50 Then CUST_ADD = CUST_ADD.Substring(0, 50)
                CUST_ADD1 = IIf(IsDBNull(Mytable5.Rows(rowindex)("address2")), "", Mytable5.Rows(rowindex)("address2").ToString)
                If CUST_ADD1.Length > 50 Then CUST_ADD1 = CUST_ADD1.Substring(0, 50)
                CUST_ADD2 = IIf(IsDBNull(Mytable5.Rows(rowindex)("address3")), "", Mytable5.Rows(rowindex)("address3").ToString)
                If CUST_ADD2.Length > 50 Then CUST_ADD2 = CUST_ADD2.Substring(0, 50)
                CITY = IIf(IsDBNull(Mytable5.Rows(rowindex)("city")), "", Mytable5.Rows(rowindex)("city").ToString)
                STATE = IIf(IsDBNull(Mytable5.Rows(rowindex)("state")), "", Mytable5.Rows(rowindex)("state").ToString)
                ZIP = IIf(IsDBNull(Mytable5.Rows(rowindex)("pincode")), "", Mytable5.Rows(rowindex)("pincode").ToString)
                TEL = IIf(IsDBNull(Mytable5.Rows(rowindex)("phone1")), "", Mytable5.Rows(rowindex)("phone1").ToString)
                DL_Number = Mytable5.Rows(rowindex)("dlno").ToString
                GSTIN = Mytable5.Rows(rowindex)("bstno").ToString
                cmdp = New OleDbCommand(sqlstr9, dbfcon)
                cmdp.Parameters.AddWithValue("@STK_CODE", stCode)
                cmdp.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(Mytable5.Rows(rowindex)("pcode").ToString)))
                cmdp.Parameters.AddWithValue("@CUST_NAME", Mid(Mytable5.Rows(rowindex)("pname").ToString, 1, 30))
                cmdp.Parameters.AddWithValue("@CUST_ADD", CUST_ADD1)
                cmdp.Parameters.AddWithValue("@cust_add1", CUST_ADD2)
                cmdp.Parameters.AddWithValue("@city", CITY)
                cmdp.Parameters.AddWithValue("@state", STATE)
                cmdp.Parameters.AddWithValue("@zip", ZIP)
                cmdp.Parameters.AddWithValue("@tel", TEL)
                cmdp.Parameters.AddWithValue("@dl_number", DL_Number)
                cmdp.Parameters.AddWithValue("@gstin", GSTIN)

                ' PadRight adds spaces up to the width but never shortens a value. A value longer
                ' than its width, such as a city over 30 characters, makes its own field wider and
                ' shifts everything after it on that line. A 30-character name becomes 50
                ' characters wide.
                PartysingleRow = stCode.PadRight(5) & "|" & CUST_CODE.PadRight(20) & "|" & CUST_NAME.PadRight(50) & "|" & CUST_ADD.PadRight(50) & "|" & CUST_ADD1.PadRight(50) & "|" & CUST_ADD2.PadRight(50) & "|" & CITY.PadRight(30) & "|" & STATE.PadRight(30) & "|" & ZIP.PadRight(10) & "|" & TEL.PadRight(15) & "|" & DL_Number.PadRight(25) & "|" & GSTIN.PadRight(18)
                PartysbDataHoleRow.AppendLine(PartysingleRow)
                Dim newRow As DataRow = PartyTable.NewRow()
                newRow("STK_CODE") = stCode
                newRow("CUST_CODE") = LTrim(Str(Mytable5.Rows(rowindex)("pcode").ToString))
                newRow("CUST_NAME") = Mid(Mytable5.Rows(rowindex)("pname").ToString, 1, 30)
                newRow("CUST_ADD") = CUST_ADD2
                newRow("cust_add1") = CUST_ADD2
                newRow("city") = CITY
                newRow("state") = STATE
                newRow("zip") = ZIP
                newRow("tel") = TEL
                newRow("DL_Number") = DL_Number
                newRow("GSTIN") = GSTIN
                PartyTable.Rows.Add(newRow)

                ' The opening bracket is written only before the first object. The closing bracket
                ' is written only after the object whose index equals llctr, so the array stays
                ' open until the last row.
                If rowindex = 0 Then PartysbDataHoleRow_json2.Append("[")
                PartysbDataHoleRow_json2.Append("{")
                PartysbDataHoleRow_json2.Append("""STK_CODE"":""" & JsonText(stCode) & """,")
                PartysbDataHoleRow_json2.Append("""CUST_CODE"":""" & CUST_CODE & """,")
                PartysbDataHoleRow_json2.Append("""CUST_NAME"":""" & JsonText(CUST_NAME) & """,")
                PartysbDataHoleRow_json2.Append("""CUST_ADD"":""" & JsonText(CUST_ADD) & """,")
                PartysbDataHoleRow_json2.Append("""CUST_ADD1"":""" & JsonText(CUST_ADD1) & """,")
                PartysbDataHoleRow_json2.Append("""CUST_ADD2"":""" & JsonText(CUST_ADD2) & """,")
                PartysbDataHoleRow_json2.Append("""CITY"":""" & JsonText(CITY) & """,")
                PartysbDataHoleRow_json2.Append("""STATE"":""" & JsonText(STATE) & """,")
                ' ZIP is written as a bare JSON number through Val, which reads leading digits and
                ' ignores spaces and stops at the first other character. "560 001" becomes 560001,
                ' "12AB" becomes 12 and an empty zip becomes 0.
                PartysbDataHoleRow_json2.Append("""ZIP"":" & Val(ZIP) & ",")
                PartysbDataHoleRow_json2.Append("""TEL"":""" & JsonText(TEL) & """,")
                PartysbDataHoleRow_json2.Append("""DL_Number"":""" & JsonText(DL_Number) & """,")
                PartysbDataHoleRow_json2.Append("""GSTIN"":""" & JsonText(GSTIN) & """")
                If rowindex = llctr Then
                    PartysbDataHoleRow_json2.Append("}")
                    PartysbDataHoleRow_json2.Append("]")
                Else
                    PartysbDataHoleRow_json2.Append("},")
                End If

            End Using

            rowindex += 1
        End While

        ' Both C files are overwritten in full. The text file holds the header plus one line per
        ' party, and the JSON file holds the array built in the loop.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & c_file1, PartysbDataHoleRow.ToString, False)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & c_file_json, PartysbDataHoleRow_json2.ToString, False)
        '************   party file complete          *********


        '****************    product    ********************
        Dim sqlstr10 As String
        sqlstr10 = ""
        sqlstr10 = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate" _
          + " from  (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in " _
          + " (select saledetail.pno1 from saledetail where invno in  (select sale.invno from sale where invdate between #" _
          + Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#" _
          + "))"
        ' The product section repeats the same progress setup, sized to Mytable1.
        Wait.ProgressBar1.Maximum = Mytable1.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        rowindex = 0
        mpWriteToTextFile(FilePath, "Product Insert", 1)
        Dim ProductTable As New DataTable
        ProductTable.Columns.Add("STK_CODE")
        ProductTable.Columns.Add("COMP_CODE")
        ProductTable.Columns.Add("COMP_NAME")
        ProductTable.Columns.Add("PROD_CODE")
        ProductTable.Columns.Add("PROD_NAME")
        ProductTable.Columns.Add("PACK_NAME")
        ProductTable.Columns.Add("PTS")
        ProductTable.Columns.Add("PTR")
        ProductTable.Columns.Add("MRP")
        ProductTable.Columns.Add("HSNCODE")
        ProductTable.Columns.Add("GST")
        ProductTable.Columns.Add("PRODUCT_IUC")

        Dim Prod_holeRow As String = ""
        Dim Prod_singleRow As String = ""
        Dim Prod_sbDataHoleRow As New StringBuilder
        Prod_sbDataHoleRow.Clear()
        Prod_holeRow = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PROD_NAME|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
        Prod_sbDataHoleRow.AppendLine(Prod_holeRow)

        Dim P_Stk_Code As String = ""
        Dim COMP_CODE As String = ""
        Dim COMP_NAME As String = ""
        Dim PROD_CODE As String = ""
        Dim PROD_NAME As String = ""
        Dim PACK_NAME As String = ""
        Dim PTS As String = ""
        Dim PTR As String = ""
        Dim MRP As String = ""
        Dim HSNCODE As String = ""
        Dim GST As String = ""
        Dim PRODUCT_IUC As String = ""

        llctr = 0
        ' llctr marks the last product index so the JSON array is closed after that row.
        llctr = Mytable1.Rows.Count - 1
        While rowindex < Mytable1.Rows.Count

            ' GST is the sum of percent over every Mytable70_ row whose taxname equals the
            ' product's saletax. With two matching rows of 9 and 9, GST is 18, and with no match
            ' it stays "0". Clearing the filter afterwards lets the later Finds see the whole
            ' recordset again.
            Mytable70_.MoveFirst()
            Dim ptstable As New ADODB.Recordset
            GST = 0
            Mytable70_.Filter = "taxname='" & Mytable1.Rows(rowindex)("saletax").ToString & "'"
            While Mytable70_.EOF = False
                GST = Val(GST) + Mytable70_.Fields!percent.Value
                Mytable70_.MoveNext()
            End While
            Mytable70_.Filter = ""

            mpWriteToTextFile(FilePath, "Product Row:" & rowindex + 1, 1)
            P_Stk_Code = stCode
            ' An ADO Find searches forward from the current record, so MoveFirst makes it search
            ' the whole recordset. If no company matches, the recordset is at EOF, and reading
            ' pcode then raises an error that jumps to readerror.
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & Val(Mytable1.Rows(rowindex)("company").ToString))
            COMP_CODE = Mytable3_.Fields!pcode.Value.ToString
            COMP_NAME = Mytable3_.Fields!pname.Value.ToString
            PROD_CODE = Mytable1.Rows(rowindex)("PNO1").ToString
            PROD_NAME = Mytable1.Rows(rowindex)("pname").ToString
            ' The pack name joins the two pack numbers with a lower-case x. For example, 10 and 1
            ' give "10x1". The M file later builds the same value with an upper-case X.
            PACK_NAME = LTrim(Str(Mytable1.Rows(rowindex)("pack1").ToString)) & "x" & LTrim(Str(Mytable1.Rows(rowindex)("pack2").ToString))

            Dim rateSql As String = ""
            ' TOP 1 with ORDER BY entdate DESC picks the most recently entered stock row for the
            ' product, and its sale, trade and MRP rates fill PTS, PTR and MRP. PROD_CODE is
            ' placed in the SQL unquoted, so it is compared as a number.
            rateSql = "select top 1 pno1,batchno,salerate as pts,traderate as ptr ,mrp as smrp from stock where pno1=" & PROD_CODE & " order by entdate desc"
            Dim Mytable90 As New DataTable
            Mytable90 = mpReturnDatatable(rateSql, G_DtoleCon)
            If Mytable90.Rows.Count > 0 Then
                PTS = LTrim(Str(Mytable90.Rows(0)("pts").ToString))
                PTR = Mytable90.Rows(0)("ptr").ToString
                MRP = LTrim(Str(Mytable90.Rows(0)("smrp").ToString))
            End If

            ' HSNCODE is read from the product's ProdPack column, and PRODUCT_IUC is read from its
            ' iuc column.
            HSNCODE = Mytable1.Rows(rowindex)("ProdPack").ToString
            PRODUCT_IUC = Mytable1.Rows(rowindex)("iuc").ToString

            Wait.ProgressBar1.Value = rowindex
            sqlstr11 = "insert into " & dd_P & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,PTS,PTR,MRP,HSNCODE,GST,PRODUCT_IUC) values(?,?,?,?,?,?,?,?,?,?,?,?)"
            Using cmds
                cmds = New OleDbCommand(sqlstr11, dbfcon)
                cmds.Parameters.AddWithValue("@STK_CODE", stCode)
                ' Mytable3_ is searched again here so that the company-name parameter and the
                ' later DataTable row read from a freshly positioned record.
                cmds.Parameters.AddWithValue("@comp_CODE", LTrim(Str(Mytable1.Rows(rowindex)("company").ToString)))
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(Mytable1.Rows(rowindex)("company").ToString))
                cmds.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields!pname.Value)
                cmds.Parameters.AddWithValue("@prod_code", LTrim(Str(Mytable1.Rows(rowindex)("pno1").ToString)))
                cmds.Parameters.AddWithValue("@prod_name", Mytable1.Rows(rowindex)("pname").ToString)
                cmds.Parameters.AddWithValue("@pack_name", LTrim(Str(Mytable1.Rows(rowindex)("pack1").ToString)) & "x" & LTrim(Str(Mytable1.Rows(rowindex)("pack2").ToString)))
                cmds.Parameters.AddWithValue("@PTS", PTS)
                cmds.Parameters.AddWithValue("@PTR", PTR)
                cmds.Parameters.AddWithValue("@MRP", MRP)
                cmds.Parameters.AddWithValue("@HSNCODE", HSNCODE)
                cmds.Parameters.AddWithValue("@GST", GST.ToString)
                cmds.Parameters.AddWithValue("@PRODUCT_IUC", PRODUCT_IUC)
                ' The @price parameter takes the mrp of the stock row with the highest pno2 for
                ' this product. When the product has no stock row, it falls back to the mrp stored
                ' on the product itself.
                sqlstr6 = "select stock.mrp from  stock where pno1 = " & LTrim(Str(Mytable1.Rows(rowindex)("pno1").ToString)) & " order by pno2 desc"

                MyTable4 = mpReturnDatatable(sqlstr6, G_DtoleCon)
                If MyTable4.Rows.Count > 0 Then
                    cmds.Parameters.AddWithValue("@price", MyTable4.Rows(0)("mrp").ToString)
                Else
                    cmds.Parameters.AddWithValue("@price", Mytable1.Rows(rowindex)("mrp").ToString)
                End If
                ' The widths are 5, 20, 50, 20, 50, 50, 8, 8, 8, 10, 3 and 9, in header order. As
                ' in the party file, longer values are not cut.
                Prod_singleRow = P_Stk_Code.PadRight(5) & "|" & COMP_CODE.PadRight(20) & "|" & COMP_NAME.PadRight(50) & "|" _
                    & PROD_CODE.PadRight(20) & "|" & PROD_NAME.PadRight(50) & "|" & PACK_NAME.PadRight(50) & "|" _
                    & PTS.PadRight(8) & "|" & PTR.PadRight(8) & "|" & MRP.PadRight(8) & "|" & HSNCODE.PadRight(10) & "|" & GST.ToString.PadRight(3) & "|" & PRODUCT_IUC.PadRight(9)

                Prod_sbDataHoleRow.AppendLine(Prod_singleRow)

                Dim productRow As DataRow = ProductTable.NewRow()
                productRow("STK_CODE") = stCode
                productRow("COMP_CODE") = LTrim(Str(Mytable1.Rows(rowindex)("company").ToString))
                productRow("COMP_NAME") = Mytable3_.Fields!pname.Value
                productRow("PROD_CODE") = LTrim(Str(Mytable1.Rows(rowindex)("pno1").ToString))
                productRow("PROD_NAME") = Mytable1.Rows(rowindex)("pname").ToString
                productRow("PACK_NAME") = LTrim(Str(Mytable1.Rows(rowindex)("pack1").ToString)) & "x" & LTrim(Str(Mytable1.Rows(rowindex)("pack2").ToString))
                productRow("PTS") = PTS
                productRow("PTR") = PTR
                productRow("MRP") = MRP
                productRow("HSNCODE") = HSNCODE
                productRow("GST") = GST
                productRow("PRODUCT_IUC") = PRODUCT_IUC
                ProductTable.Rows.Add(productRow)

                If rowindex = 0 Then Prod_sbDataHoleRow_json2.Append("[")
                Prod_sbDataHoleRow_json2.Append("{")
                Prod_sbDataHoleRow_json2.Append("""STK_CODE"":""" & P_Stk_Code & """,")
                Prod_sbDataHoleRow_json2.Append("""COMP_CODE"":""" & COMP_CODE & """,")
                Prod_sbDataHoleRow_json2.Append("""COMP_NAME"":""" & JsonText(COMP_NAME) & """,")
                Prod_sbDataHoleRow_json2.Append("""PROD_CODE"":""" & PROD_CODE & """,")
                Prod_sbDataHoleRow_json2.Append("""PROD_NAME"":""" & JsonText(PROD_NAME) & """,")
                Prod_sbDataHoleRow_json2.Append("""PACK_NAME"":""" & PACK_NAME & """,")
                ' The rates, HSNCODE and GST are written as bare JSON numbers through Val, so any
                ' leading zeros are lost. For example, an HSNCODE of "0401" is written as 401. The
                ' codes, names and pack name stay quoted strings.
                Prod_sbDataHoleRow_json2.Append("""PTS"":" & Val(PTS) & ",")
                Prod_sbDataHoleRow_json2.Append("""PTR"":" & Val(PTR) & ",")
                Prod_sbDataHoleRow_json2.Append("""MRP"":" & Val(MRP) & ",")
                Prod_sbDataHoleRow_json2.Append("""HSNCODE"":" & Val(HSNCODE) & ",")
                Prod_sbDataHoleRow_json2.Append("""GST"":" & Val(GST) & ",")
                Prod_sbDataHoleRow_json2.Append("""PRODUCT_IUC"":""" & PRODUCT_IUC & """")
                If rowindex = llctr Then
                    Prod_sbDataHoleRow_json2.Append("}")
                    Prod_sbDataHoleRow_json2.Append("]")
                Else
                    Prod_sbDataHoleRow_json2.Append("},")
                End If
            End Using


            rowindex += 1
        End While
        ' Both P files are overwritten, giving a header line plus one line per product, and the
        ' JSON array.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & p_file1, Prod_sbDataHoleRow.ToString, False)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & p_file_json, Prod_sbDataHoleRow_json2.ToString, False)
        '********** product file complete
        '
        '*********************   Sale  table  *******************
        Wait.ProgressBar1.Maximum = mytable6.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."
        Application.DoEvents()
        rowindex = 0

        mpWriteToTextFile(FilePath, "Sale Insert", 1)
        Dim cc As String = ""
        Dim bb As String = ""
        Dim SaleTable As New DataTable
        SaleTable.Columns.Add("STK_CODE")
        SaleTable.Columns.Add("CUST_CODE")
        SaleTable.Columns.Add("PROD_CODE")
        SaleTable.Columns.Add("TRAN_DATE")
        SaleTable.Columns.Add("INV_NUM")
        SaleTable.Columns.Add("BATCH_NUM")
        SaleTable.Columns.Add("EXP_DATE")
        SaleTable.Columns.Add("QTY")
        SaleTable.Columns.Add("FREE_UNITS")
        SaleTable.Columns.Add("DISCOUNTS")
        SaleTable.Columns.Add("SALE_PRICE")
        SaleTable.Columns.Add("GST")
        SaleTable.Columns.Add("TRAN_TYPE")

        Dim holeRow As String = ""
        Dim singleRow As String = ""
        Dim sbDataHoleRow As New StringBuilder
        sbDataHoleRow.Clear()
        holeRow = "STK_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        ' The header is followed by vbNewLine, which gives the same line break that AppendLine
        ' adds in the other sections.
        sbDataHoleRow.Append(holeRow)
        sbDataHoleRow.Append(vbNewLine)

        Dim S_Stk_Code As String = ""
        Dim S_CUST_CODE As String = ""
        Dim S_PROD_CODE As String = ""
        Dim S_TRAN_DATE As String = ""
        Dim INV_NUM As String = ""
        Dim BATCH_NUM As String = ""
        Dim S_EXP_DATE As String = ""
        Dim S_QTY As String = ""
        Dim S_FREE_UNITS As String = ""
        Dim DISCOUNTS As String = ""
        Dim SALE_PRICE As String = ""
        Dim S_GST As String = ""
        Dim TRAN_TYPE As String = ""
        Dim duedate As DateTime
        Dim enddate As DateTime
        llctr = 0

        llctr = mytable6.Rows.Count - 1

        ' Each sale line from mytable6 produces one SO row. Returns are appended to the same text
        ' file and JSON array in the next section.
        While rowindex < mytable6.Rows.Count
            mpWriteToTextFile(FilePath, "Sale Row:" & rowindex + 1, 1)

            Wait.ProgressBar1.Value = rowindex
            sqlstr12 = "insert into " & dd_S & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,GST,Tran_type)" _
                   & " values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            S_Stk_Code = stCode

            ' The sale line's invno is matched as text against Mytable5_ to find the invoice,
            ' which supplies the customer code and invoice date. An invoice that is not found
            ' leaves the recordset at EOF, and reading pcode then jumps to readerror.
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & mytable6.Rows(rowindex)("invno").ToString & "'")
            S_CUST_CODE = LTrim(Str(Mytable5_.Fields!pcode.Value))

            S_PROD_CODE = LTrim(Str(mytable6.Rows(rowindex)("pNO1").ToString))
            ' The transaction date uses a two-digit year, dd/MM/yy, which is exactly the 8
            ' characters its text column allows. A null invoice date gives an empty string.
            S_TRAN_DATE = If(IsDBNull(Mytable5_.Fields!invdate.Value), "", Format(Mytable5_.Fields!invdate.Value, "dd/MM/yy"))
            INV_NUM = mytable6.Rows(rowindex)("invno").ToString

            BATCH_NUM = mytable6.Rows(rowindex)("batchno").ToString
            Dim dr12() As DataRow
            S_EXP_DATE = ""
            ' dbtb.Select compares pno1 as a number and batchno as quoted text, and single quotes
            ' in the batch number are doubled so the filter expression stays valid. The same
            ' lookup appears in the return, M and Sas sections.
            dr12 = dbtb.Select("pno1=" & S_PROD_CODE.ToString & " and batchno='" & BATCH_NUM.Replace("'", "''") & "'")
            ' The expiry is moved to the last day of its month, but only the month and year are
            ' written. An expiry on any day of month 10 gives 10/ followed by its four-digit year.
            ' When no dbtb row matches, S_EXP_DATE stays empty.
            If dr12.Length > 0 Then
                If IsDBNull(dr12(0)("expdate")) Then
                    S_EXP_DATE = ""
                Else
                    duedate = Nothing
                    enddate = Nothing
                    enddate = dr12(0)("expdate")
                    duedate = New Date(enddate.Year, enddate.Month, Date.DaysInMonth(enddate.Year, enddate.Month))

                    S_EXP_DATE = Format(duedate, "MM/yyyy")
                End If

            End If
            ' After the Find, the filter narrows Mytable70_ to every row for this tax name, and
            ' the loop adds up their percents into S_GST. The filter is cleared again before the
            ' next lookup.
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & mytable6.Rows(rowindex)("taxper").ToString & "'")
            Mytable70_.Filter = "taxname='" & mytable6.Rows(rowindex)("taxper").ToString & "'"

            S_GST = 0
            While Mytable70_.EOF = False
                S_GST = Val(S_GST) + Mytable70_.Fields!percent.Value
                Mytable70_.MoveNext()
            End While
            Mytable70_.Filter = ""
            S_QTY = mytable6.Rows(rowindex)("quantity").ToString
            S_FREE_UNITS = mytable6.Rows(rowindex)("freequantity").ToString
            DISCOUNTS = mytable6.Rows(rowindex)("discountper").ToString
            SALE_PRICE = mytable6.Rows(rowindex)("rate").ToString
            ' SO marks sale rows, and the return rows that follow in the same file carry SR.
            TRAN_TYPE = "SO"

            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(mytable6.Rows(rowindex)("pNO1").ToString))

            Using cmdc
                cmdc = New OleDbCommand(sqlstr12, dbfcon)
                cmdc.Parameters.AddWithValue("@STK_CODE", S_CUST_CODE)
                cmdc.Parameters.AddWithValue("@cust_CODE", S_CUST_CODE)
                cmdc.Parameters.AddWithValue("@prod_CODE", S_PROD_CODE)
                cmdc.Parameters.AddWithValue("@tran_date", S_TRAN_DATE)
                cmdc.Parameters.AddWithValue("@Inv_Num", INV_NUM)
                cmdc.Parameters.AddWithValue("@Batch_Num", BATCH_NUM)
                cmdc.Parameters.AddWithValue("@exp_date", S_EXP_DATE)
                cmdc.Parameters.AddWithValue("@Qty", S_QTY)
                cmdc.Parameters.AddWithValue("@Free_units", S_FREE_UNITS)
                cmdc.Parameters.AddWithValue("@Discounts", DISCOUNTS)
                cmdc.Parameters.AddWithValue("@Sale_price", SALE_PRICE)
                cmdc.Parameters.AddWithValue("@GST", S_GST)
                cmdc.Parameters.AddWithValue("@Tran_type", TRAN_TYPE)


                ' The widths are 5, 20, 20, 8, 20, 20, 8, 10, 10, 6, 8, 5 and 2. The expiry text,
                ' MM/yyyy, is 7 characters and gets one trailing space.
                singleRow = S_Stk_Code.PadRight(5) & "|" & S_CUST_CODE.PadRight(20) & "|" & S_PROD_CODE.PadRight(20) & "|" _
                    & S_TRAN_DATE.PadRight(8) & "|" & INV_NUM.PadRight(20) & "|" & BATCH_NUM.PadRight(20) & "|" & S_EXP_DATE.PadRight(8) & "|" & S_QTY.PadRight(10) & "|" _
                     & S_FREE_UNITS.PadRight(10) & "|" & DISCOUNTS.PadRight(6) & "|" & SALE_PRICE.PadRight(8) & "|" & S_GST.PadRight(5) & "|" & TRAN_TYPE.PadRight(2)

                sbDataHoleRow.AppendLine(singleRow)

                Dim newRow2 As DataRow = SaleTable.NewRow()
                newRow2("STK_CODE") = stCode
                newRow2("STK_CODE") = S_CUST_CODE
                newRow2("PROD_CODE") = S_PROD_CODE
                newRow2("TRAN_DATE") = S_TRAN_DATE
                newRow2("INV_NUM") = INV_NUM
                newRow2("BATCH_NUM") = BATCH_NUM
                newRow2("EXP_DATE") = S_EXP_DATE
                newRow2("QTY") = S_QTY
                newRow2("FREE_UNITS") = S_FREE_UNITS
                newRow2("DISCOUNTS") = DISCOUNTS
                newRow2("SALE_PRICE") = SALE_PRICE
                newRow2("GST") = S_GST
                newRow2("TRAN_TYPE") = TRAN_TYPE
                SaleTable.Rows.Add(newRow2)

                ' The sale array is opened before the first object but never closed in this
                ' section. Even after the last sale line, the object is closed without a bracket,
                ' and the returns section and the write step that follows it finish the array.
                If rowindex = 0 Then sbDataHoleRow_json2.Append("[")
                sbDataHoleRow_json2.Append("{")
                sbDataHoleRow_json2.Append("""STK_CODE"":""" & S_Stk_Code & """,")
                sbDataHoleRow_json2.Append("""CUST_CODE"":""" & S_CUST_CODE & """,")
                sbDataHoleRow_json2.Append("""PROD_CODE"":""" & S_PROD_CODE & """,")
                sbDataHoleRow_json2.Append("""TRAN_DATE"":""" & S_TRAN_DATE & """,")
                sbDataHoleRow_json2.Append("""INV_NUM"":""" & INV_NUM & """,")
                sbDataHoleRow_json2.Append("""BATCH_NUM"":""" & BATCH_NUM & """,")
                sbDataHoleRow_json2.Append("""EXP_DATE"":""" & S_EXP_DATE & """,")
                sbDataHoleRow_json2.Append("""QTY"":" & Val(S_QTY) & ",")
                sbDataHoleRow_json2.Append("""FREE_UNITS"":" & Val(S_FREE_UNITS) & ",")
                sbDataHoleRow_json2.Append("""DISCOUNTS"":" & Val(DISCOUNTS) & ",")
                sbDataHoleRow_json2.Append("""SALE_PRICE"":" & Val(SALE_PRICE) & ",")
                sbDataHoleRow_json2.Append("""GST"":" & Val(S_GST) & ",")
                sbDataHoleRow_json2.Append("""TRAN_TYPE"":""" & TRAN_TYPE & """")

                If rowindex = llctr Then
                    sbDataHoleRow_json2.Append("}")
                Else
                    sbDataHoleRow_json2.Append("},")
                End If

            End Using
            rowindex += 1
        End While
        ' The S text file is rewritten here with the header and the SO lines only. The return
        ' lines are appended to it after the next loop.
        If System.IO.File.Exists(WArea & "\" & s_file1) Then System.IO.File.Delete(WArea & "\" & s_file1)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & s_file1, sbDataHoleRow.ToString, False)
        Application.DoEvents()


        '*************  sale table complete   **************

        '*********************   Sales Return table  *******************
        Wait.ProgressBar1.Maximum = MyTable3.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."
        Application.DoEvents()
        rowindex = 0

        mpWriteToTextFile(FilePath, "Sales Return Insert", 1)


        Dim cc1 As String = ""
        Dim SaleRtnRows As String = ""
        Dim SaleReturnHoleRow As New StringBuilder
        SaleReturnHoleRow.Clear()
        Dim SR_Stk_Code As String = ""
        Dim SR_CUST_CODE As String = ""
        Dim R_PROD_CODE As String = ""
        Dim R_TRAN_DATE As String = ""
        Dim RINV_NUM As String = ""
        Dim RBATCH_NUM As String = ""
        Dim R_EXP_DATE As String = ""
        Dim R_QTY As String = ""
        Dim R_FREE_UNITS As String = ""
        Dim R_DISCOUNTS As String = ""
        Dim R_SALE_PRICE As String = ""
        Dim R_GST As String = ""
        Dim R_TRAN_TYPE As String = ""
        llctr = 0

        llctr = MyTable3.Rows.Count - 1

        While rowindex < MyTable3.Rows.Count
            mpWriteToTextFile(FilePath, "Sales Return Row: " & rowindex + 1, 1)
            Wait.ProgressBar1.Value = rowindex
            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(MyTable3.Rows(rowindex)("pNO1").ToString))
            SR_Stk_Code = stCode
            ' The return's source invoice is upper-cased, and every "SALE-" is removed from it.
            ' For example, "sale-123" becomes "123". The result is then looked up as an invno,
            ' with quotes doubled.
            Dim Retinvno As String = Replace(MyTable3.Rows(rowindex)("RetInvno").ToString.ToUpper, "SALE-", "")
            ' Customer and date come from the sale invoice named by RetInvno, less a "SALE-"
            ' prefix; empty when there is none or it is not in the sale table.
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & Retinvno.Replace("'", "''") & "'")
            ' And in VB evaluates both operands, but both are plain checks, so the order does not
            ' matter. A blank Retinvno or an invoice that is not found gives an empty customer
            ' code instead of an error.
            If Retinvno <> "" And Not Mytable5_.EOF Then
                SR_CUST_CODE = LTrim(Str(Mytable5_.Fields!pcode.Value))
            Else
                SR_CUST_CODE = ""
            End If

            R_PROD_CODE = LTrim(Str(MyTable3.Rows(rowindex)("pNO1").ToString))
            ' When Find ends at EOF, the date is empty, which avoids reading fields from a record
            ' that does not exist. Otherwise the return carries the original sale's invoice date
            ' in dd/MM/yy form, not the credit date.
            R_TRAN_DATE = If(Mytable5_.EOF OrElse IsDBNull(Mytable5_.Fields!invdate.Value), "", Format(Mytable5_.Fields!invdate.Value, "dd/MM/yy"))
            ' The return's invoice number is its credit note number. The quantity, free quantity,
            ' discount and rate1 price come from the credit line itself.
            RINV_NUM = MyTable3.Rows(rowindex)("creditno").ToString
            RBATCH_NUM = MyTable3.Rows(rowindex)("batchno").ToString
            Dim dr1223() As DataRow
            R_EXP_DATE = ""
            dr1223 = dbtb.Select("pno1=" & R_PROD_CODE.ToString & " and batchno='" & RBATCH_NUM.Replace("'", "''") & "'")
            If dr1223.Length > 0 Then
                If IsDBNull(dr1223(0)("expdate")) Then
                    R_EXP_DATE = ""
                Else
                    duedate = Nothing
                    enddate = Nothing
                    enddate = dr1223(0)("expdate")
                    duedate = New Date(enddate.Year, enddate.Month, Date.DaysInMonth(enddate.Year, enddate.Month))
                    R_EXP_DATE = Format(duedate, "MM/yyyy")
                End If
            End If

            R_QTY = MyTable3.Rows(rowindex)("quantity").ToString
            R_FREE_UNITS = MyTable3.Rows(rowindex)("quantityfree").ToString
            R_DISCOUNTS = MyTable3.Rows(rowindex)("discountper").ToString
            R_SALE_PRICE = MyTable3.Rows(rowindex)("rate1").ToString
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & MyTable3.Rows(rowindex)("taxtype").ToString & "'")
            Mytable70_.Filter = "taxname='" & MyTable3.Rows(rowindex)("taxtype").ToString & "'"
            ' Here each percent goes through Val of its text form before being added. Rows with
            ' the same taxname, for example 6 and 6, give an R_GST of 12.
            R_GST = 0
            While Mytable70_.EOF = False
                R_GST = Val(R_GST) + Val(Mytable70_.Fields!percent.Value.ToString)
                Mytable70_.MoveNext()
            End While
            Mytable70_.Filter = ""
            R_TRAN_TYPE = "SR"
            Using cmdc
                Dim SaleTaxCode As String = ""
                sqlstr12 = "insert into " & dd_S & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type)" _
                   & " values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmdc = New OleDbCommand(sqlstr12, dbfcon)
                cmdc.Parameters.AddWithValue("@STK_CODE", SR_Stk_Code)
                cmdc.Parameters.AddWithValue("@cust_CODE", SR_CUST_CODE)
                cmdc.Parameters.AddWithValue("@prod_CODE", R_PROD_CODE)
                cmdc.Parameters.AddWithValue("@tran_date", R_TRAN_DATE)
                cmdc.Parameters.AddWithValue("@Inv_Num", RINV_NUM)
                cmdc.Parameters.AddWithValue("@Batch_Num", RBATCH_NUM)
                cmdc.Parameters.AddWithValue("@exp_date", R_EXP_DATE)
                cmdc.Parameters.AddWithValue("@Qty", R_QTY)
                cmdc.Parameters.AddWithValue("@Free_units", R_FREE_UNITS)
                cmdc.Parameters.AddWithValue("@Discounts", R_DISCOUNTS)
                cmdc.Parameters.AddWithValue("@Sale_price", R_SALE_PRICE)
                cmdc.Parameters.AddWithValue("@GST", R_GST)
                cmdc.Parameters.AddWithValue("@Tran_type", R_TRAN_TYPE)

                SaleRtnRows = SR_Stk_Code.PadRight(5) & "|" & SR_CUST_CODE.PadRight(20) & "|" & R_PROD_CODE.PadRight(20) & "|" _
                    & R_TRAN_DATE.PadRight(8) & "|" & RINV_NUM.PadRight(20) & "|" & RBATCH_NUM.PadRight(20) & "|" & R_EXP_DATE.PadRight(8) & "|" & R_QTY.PadRight(10) & "|" _
                     & R_FREE_UNITS.PadRight(10) & "|" & R_DISCOUNTS.PadRight(6) & "|" & R_SALE_PRICE.PadRight(8) & "|" & R_GST.PadRight(5) & "|" & R_TRAN_TYPE.PadRight(2)

                SaleReturnHoleRow.AppendLine(SaleRtnRows)

                ' The first return decides how the JSON continues. If sale objects already exist,
                ' it starts with a comma so the returns join the sale array, and otherwise it
                ' opens a new array. The closing bracket is added after the loop.
                If rowindex = 0 Then
                    If sbDataHoleRow_json2.Length > 0 Then
                        SaleRtn_json.Append(",")
                    Else
                        SaleRtn_json.Append("[")
                    End If
                End If

                SaleRtn_json.Append("{")
                SaleRtn_json.Append("""STK_CODE"":""" & SR_Stk_Code & """,")
                SaleRtn_json.Append("""CUST_CODE"":""" & SR_CUST_CODE & """,")
                SaleRtn_json.Append("""PROD_CODE"":""" & R_PROD_CODE & """,")
                SaleRtn_json.Append("""TRAN_DATE"":""" & R_TRAN_DATE & """,")
                SaleRtn_json.Append("""INV_NUM"":""" & RINV_NUM & """,")
                SaleRtn_json.Append("""BATCH_NUM"":""" & RBATCH_NUM & """,")
                SaleRtn_json.Append("""EXP_DATE"":""" & R_EXP_DATE & """,")
                SaleRtn_json.Append("""QTY"":" & Val(R_QTY) & ",")
                SaleRtn_json.Append("""FREE_UNITS"":" & Val(R_FREE_UNITS) & ",")
                SaleRtn_json.Append("""DISCOUNTS"":" & Val(R_DISCOUNTS) & ",")
                SaleRtn_json.Append("""SALE_PRICE"":" & Val(R_SALE_PRICE) & ",")
                SaleRtn_json.Append("""GST"":" & Val(R_GST) & ",")
                SaleRtn_json.Append("""TRAN_TYPE"":""" & R_TRAN_TYPE & """")
                If rowindex = llctr Then
                    SaleRtn_json.Append("}")
                Else
                    SaleRtn_json.Append("},")
                End If

            End Using
            rowindex += 1
        End While

        ' The return lines are appended, so the S text file holds the single header, the SO lines
        ' and then the SR lines. With no returns, the builder is empty and the file is unchanged.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & s_file1, SaleReturnHoleRow.ToString, True)

        ' There are four outcomes for the S JSON file. Sales and returns together give one array
        ' of sale objects followed by return objects. Sales alone get their array closed here.
        ' Returns alone give one array opened by the returns. With neither, the file holds "[]".
        If SaleRtn_json.Length > 0 Then

            ' The sale builder is written first, overwriting the file, and the return builder is
            ' appended. Together they form a single array that the return builder closes.
            SaleRtn_json.Append("]")
            My.Computer.FileSystem.WriteAllText(WArea & "\" & s_file_json, sbDataHoleRow_json2.ToString, False)

            My.Computer.FileSystem.WriteAllText(WArea & "\" & s_file_json, SaleRtn_json.ToString, True)
        Else

            ' With no returns, the sale array is closed here. If there were also no sales, a
            ' bracket is added first so the file holds an empty array.
            If sbDataHoleRow_json2.Length = 0 Then sbDataHoleRow_json2.Append("[")
            sbDataHoleRow_json2.Append("]")
            My.Computer.FileSystem.WriteAllText(WArea & "\" & s_file_json, sbDataHoleRow_json2.ToString, False)
        End If

        '*************  Sales Return table complete   **************

        '*********************   M  table  *******************
        Wait.ProgressBar1.Maximum = mytable6.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."
        Application.DoEvents()
        rowindex = 0
        mpWriteToTextFile(FilePath, "M Sales Insert", 1)
        Dim mStk_Code As String = ""
        Dim mInv_Date As String = ""
        Dim mProd_Code As String = ""
        Dim mprod_Name As String = ""
        Dim mPack_Zise As String = ""
        Dim mcompany As String = ""
        Dim mcompCode As String = ""
        Dim mBatchNo As String = ""
        Dim mExpDate As String = ""
        Dim mPts As String = ""
        Dim mPRICE As String = ""
        Dim mSalePrice As String = ""
        Dim mHsnCode As String = ""
        Dim mGST As String = ""
        Dim MtableTable As New DataTable
        MtableTable.Columns.Add("STK_CODE")
        MtableTable.Columns.Add("inv_date")
        MtableTable.Columns.Add("prod_CODE")
        MtableTable.Columns.Add("prod_name")
        MtableTable.Columns.Add("pack_size")
        MtableTable.Columns.Add("comp_name")
        MtableTable.Columns.Add("comp_code")
        MtableTable.Columns.Add("BatchNum")
        MtableTable.Columns.Add("exp_date")
        MtableTable.Columns.Add("pts")
        MtableTable.Columns.Add("ptr")
        MtableTable.Columns.Add("mrp")
        MtableTable.Columns.Add("HSNCODE")
        MtableTable.Columns.Add("GST")

        Dim mholeRow As String = ""
        Dim msingleRow As String = ""
        Dim msbDataHoleRow As New StringBuilder

        msbDataHoleRow.Clear()
        mholeRow = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
        msbDataHoleRow.AppendLine(mholeRow)

        llctr = 0

        llctr = mytable6.Rows.Count - 1

        While rowindex < mytable6.Rows.Count
            mpWriteToTextFile(FilePath, "M Sales Row:" & rowindex + 1, 1)

            Wait.ProgressBar1.Value = rowindex
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & mytable6.Rows(rowindex)("invno").ToString & "'")
            mStk_Code = stCode
            ' The M file writes the invoice date with a four-digit year, dd/MM/yyyy, unlike the
            ' two-digit year in the S file. The 10-character value overflows its 8-character text
            ' field.
            mInv_Date = Format(Mytable5_.Fields!invdate.Value, "dd/MM/yyyy")
            mProd_Code = LTrim(Str(mytable6.Rows(rowindex)("pNO1").ToString))
            Mytable8_.MoveFirst()
            ' Mytable8_ is matched on the numeric pno1 and supplies the name, pack sizes, company
            ' and prodpack. A product that is missing leaves the recordset at EOF, and the
            ' following field reads jump to readerror.
            Mytable8_.Find("pno1=" & Val(mytable6.Rows(rowindex)("pNO1").ToString))

            mprod_Name = Mytable8_.Fields!pname.Value
            mPack_Zise = LTrim(Str(Mytable8_.Fields!pack1.Value)) & "X" & LTrim(Str(Mytable8_.Fields!pack2.Value))
            Mytable3_.MoveFirst()
            ' The company is looked up through the product's company field, so COMP_CODE here is
            ' Mytable3_'s pcode.
            Mytable3_.Find("pcode=" & Val(Mytable8_.Fields!company.Value))
            mcompany = Mytable3_.Fields!pname.Value
            mcompCode = Mytable3_.Fields!pcode.Value
            mBatchNo = mytable6.Rows(rowindex)("batchno").ToString
            Dim dr4() As DataRow
            mExpDate = ""
            dr4 = dbtb.Select("pno1=" & mProd_Code.ToString & " and batchno='" & mBatchNo.Replace("'", "''") & "'")
            If dr4.Length > 0 Then
                If IsDBNull(dr4(0)("expdate")) Then
                    mExpDate = ""
                Else
                    duedate = Nothing
                    enddate = Nothing
                    enddate = dr4(0)("expdate")
                    duedate = New Date(enddate.Year, enddate.Month, Date.DaysInMonth(enddate.Year, enddate.Month))

                    mExpDate = Format(duedate, "MM/yyyy")
                End If

            End If

            ' mPts is the purchase rate from the stock row that matches both product and batch. If
            ' no stock row exists, Rows(0) raises an error and the run stops at readerror.
            MyTable70 = mpReturnDatatable("select stock.purchaserate from stock where pno1=" & LTrim(Str(mytable6.Rows(rowindex)("pNO1").ToString)) & " and batchno='" & mytable6.Rows(rowindex)("batchno").ToString.Replace("'", "''") & "'", G_DtoleCon)
            mPts = MyTable70.Rows(0)("purchaserate").ToString
            ' Under the PTR heading the M file carries the sale line's rate, and under MRP it
            ' carries the line's mrp.
            mPRICE = mytable6.Rows(rowindex)("rate").ToString
            mSalePrice = mytable6.Rows(rowindex)("mrp").ToString
            Mytable70_.MoveFirst()
            mGST = 0
            ' The tax sum follows the same filter, sum and clear steps as the sale section, keyed
            ' by the sale line's taxper.
            Mytable70_.Filter = "taxname='" & mytable6.Rows(rowindex)("taxper").ToString & "'"
            While Mytable70_.EOF = False
                mGST = Val(mGST) + Val(Mytable70_.Fields!percent.Value.ToString)
                Mytable70_.MoveNext()
            End While
            Mytable70_.Filter = ""
            mHsnCode = Mytable8_.Fields!prodpack.Value.ToString

            Using cmdm
                sqlstr13 = "insert into " & dd_M & ".dbf(STK_CODE,INV_DATE,prod_CODE,PROD_NAME,PACK_SIZE,PACK_SIZE,COMP_NAME,COMP_CODE,BATCHNUM,EXP_DATE,PTS,PTR,MRP,HSNCODE,GST)" _
                    & " values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmdm = New OleDbCommand(sqlstr13, dbfcon)
                cmdm.Parameters.AddWithValue("@STK_CODE", mStk_Code)

                cmdm.Parameters.AddWithValue("@INV_DATE", mInv_Date)
                cmdm.Parameters.AddWithValue("@prod_CODE", mProd_Code)
                cmdm.Parameters.AddWithValue("@prod_name", mprod_Name)
                cmdm.Parameters.AddWithValue("@pack_size", mPack_Zise)
                cmdm.Parameters.AddWithValue("@comp_name", mcompany)
                cmdm.Parameters.AddWithValue("@comp_code", mcompCode)
                cmdm.Parameters.AddWithValue("@BatchNum", mBatchNo)
                cmdm.Parameters.AddWithValue("@EXP_DATE", mExpDate)
                cmdm.Parameters.AddWithValue("@pts", mPts)
                cmdm.Parameters.AddWithValue("@ptr", mPRICE)
                cmdm.Parameters.AddWithValue("@mrp", mSalePrice)
                cmdm.Parameters.AddWithValue("@HSNCODE", mHsnCode)
                cmdm.Parameters.AddWithValue("@GST", mGST)

                ' The widths are 5, 8, 10, 50, 50, 50, 10, 20, 8, 8, 8, 8, 10 and 3. Because
                ' PadRight never cuts, the 10-character date pushes every later field two columns
                ' to the right.
                msingleRow = mStk_Code.PadRight(5) & "|" & mInv_Date.PadRight(8) & "|" & mProd_Code.PadRight(10) & "|" & mprod_Name.PadRight(50) & "|" & mPack_Zise.PadRight(50) & "|" & mcompany.PadRight(50) & "|" & mcompCode.PadRight(10) & "|" & mBatchNo.PadRight(20) & "|" & mExpDate.PadRight(8) & "|" & mPts.PadRight(8) & "|" & mPRICE.PadRight(8) & "|" & mSalePrice.PadRight(8) & "|" & mHsnCode.PadRight(10) & "|" & mGST.PadRight(3)

                msbDataHoleRow.AppendLine(msingleRow)

                Dim newRow3 As DataRow = MtableTable.NewRow()
                newRow3("STK_CODE") = mStk_Code
                newRow3("inv_date") = mInv_Date
                newRow3("prod_CODE") = mProd_Code
                newRow3("prod_name") = mprod_Name
                newRow3("pack_size") = mPack_Zise
                newRow3("comp_name") = mcompany
                newRow3("comp_code") = mcompCode
                newRow3("BatchNum") = mBatchNo
                newRow3("exp_date") = mExpDate
                newRow3("pts") = mPts
                newRow3("PTR") = mPRICE
                newRow3("MRP") = mSalePrice
                newRow3("HSNCODE") = mHsnCode
                newRow3("GST") = mGST
                MtableTable.Rows.Add(newRow3)

                ' The array handling is the same as in the party and product files: open before
                ' the first object, close after the object at llctr, and leave an empty file when
                ' there are no sale lines.
                If rowindex = 0 Then
                    msbDataHoleRow_json.Append("[")
                End If
                msbDataHoleRow_json.Append("{")
                msbDataHoleRow_json.Append("""STK_CODE"":""" & mStk_Code & """,")
                msbDataHoleRow_json.Append("""inv_date"":""" & mInv_Date & """,")
                msbDataHoleRow_json.Append("""prod_CODE"":""" & mProd_Code & """,")
                msbDataHoleRow_json.Append("""prod_name"":""" & JsonText(mprod_Name) & """,")
                msbDataHoleRow_json.Append("""pack_size"":""" & mPack_Zise & """,")
                msbDataHoleRow_json.Append("""comp_name"":""" & JsonText(mcompany) & """,")
                msbDataHoleRow_json.Append("""comp_code"":""" & mcompCode & """,")
                msbDataHoleRow_json.Append("""BatchNum"":""" & mBatchNo & """,")
                msbDataHoleRow_json.Append("""EXP_DATE"":""" & mExpDate & """,")
                msbDataHoleRow_json.Append("""pts"":" & Val(mPts) & ",")
                msbDataHoleRow_json.Append("""PTR"":" & Val(mPRICE) & ",")
                msbDataHoleRow_json.Append("""MRP"":" & Val(mSalePrice) & ",")
                msbDataHoleRow_json.Append("""HSNCODE"":" & Val(mHsnCode) & ",")
                msbDataHoleRow_json.Append("""GST"":" & Val(mGST))

                If rowindex = llctr Then
                    msbDataHoleRow_json.Append("}")
                    msbDataHoleRow_json.Append("]")
                Else
                    msbDataHoleRow_json.Append("},")
                End If

            End Using

            rowindex += 1
        End While

        ' Both M files are overwritten once the loop ends.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & m_file1, msbDataHoleRow.ToString, False)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & m_file_json, msbDataHoleRow_json.ToString, False)
        '*************  M table complete   **************

        Dim sqls3 As String = ""
        Dim sas_Q1 As String = ""
        Dim sas_Q11 As String = ""
        Dim sas_Q12 As String = ""
        Dim sas_Q13 As String = ""
        ' The four SELECTs mirror the dbtb sources (sales, purchases, credits with status F and
        ' debits with status F), but each returns full product and stock columns for every batch
        ' touched in the window.
        sas_Q1 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,product.iuc as product_iuc, " _
                   & " stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate" _
                   + " from ((((sale inner join saledetail On sale.invno=saledetail.invno) " _
                   + " inner join stock On saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno) " _
                   + " inner join product On saledetail.pno1=product.pno1) " _
                   + " left join party On product.company=party.pcode)" _
                   + " where (sale.invdate between " & fccheck0 & " and " & fccheck1 & ")"


        sas_Q11 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,product.iuc as product_iuc, " _
                   & " stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate" _
                   + " from ((((purchase inner join purchasedetail On purchase.sno=purchasedetail.sno) " _
                   + " inner join stock On purchasedetail.pno1=stock.pno1 And purchasedetail.batchno=stock.batchno) " _
                   + " inner join product On purchasedetail.pno1=product.pno1) " _
                   + " left join party On product.company=party.pcode)" _
                   + " where (purchase.sdate between " & fccheck0 & " and " & fccheck1 & ")"


        sas_Q12 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,product.iuc as product_iuc, " _
                   & " stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate" _
                   + " from ((((credit inner join creditdetail On credit.creditno=creditdetail.creditno) " _
                   + " inner join stock On creditdetail.pno1=stock.pno1 And creditdetail.batchno=stock.batchno) " _
                   + " inner join product On creditdetail.pno1=product.pno1) " _
                   + " left join party On product.company=party.pcode)" _
                   + " where (credit.creditdate between " & fccheck0 & " and " & fccheck1 & ") and creditdetail.status='F'"
        sas_Q13 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,product.iuc as product_iuc, " _
                 & " stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate" _
                + " from ((((debit inner join debitdetail On debit.creditno=debitdetail.creditno) " _
                + " inner join stock On debitdetail.pno1=stock.pno1 And debitdetail.batchno=stock.batchno) " _
                + " inner join product On debitdetail.pno1=product.pno1) " _
                + " left join party On product.company=party.pcode)" _
                + " where (debit.creditdate between " & fccheck0 & " and " & fccheck1 & ") and debitdetail.status='F'"

        ' DISTINCT * keeps a product-batch once only when every selected column matches. Each
        ' remaining row becomes one T record, in product-name order.
        sqls3 = sas_Q1 & " union all " & sas_Q11 & " union all " & sas_Q12 & " union all " & sas_Q13
        sqls3 = " select distinct * from (" & sqls3 & ") as dd order by dd.pname"

        mytableSas = mpReturnDatatable(sqls3, G_DtoleCon)
        Wait.Command1.Text = "Inserting Sales And Stock..."

        Wait.Command1.Text = "Inserting Sales And Stock Header..."
        Application.DoEvents()
        rowindex = 0


        mpWriteToTextFile(FilePath, "Sales And Stock Insert", 1)
        Dim SasStkHolderRow As String = ""
        Dim SasStkRows As String = ""
        Dim ST_Stk_Code, HRECORD_TYPE, DOCUMENT_VERSION, SS_GEN_DATE, PERIOD_START_DATE, PERIOD_END_DATE, SOURCE_ID, CREATED_DATE, CREATED_TIME As String
        Dim sbSasStkHoleRow As New StringBuilder
        sbSasStkHoleRow.Clear()
        SasStkHolderRow = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"
        ' The header marks the record as type H, version 1.1 and source PMS. The generation and
        ' creation dates are today in ddMMyyyy form, the time is HHmmss, and the period bounds are
        ' the widened cdt1 and cdt2.
        HRECORD_TYPE = "H"
        DOCUMENT_VERSION = "1.1"
        ST_Stk_Code = stCode
        SS_GEN_DATE = Format(Now, "ddMMyyyy")

        PERIOD_START_DATE = Format(cdt1, "ddMMyyyy")
        PERIOD_END_DATE = Format(cdt2, "ddMMyyyy")
        SOURCE_ID = "PMS"
        CREATED_DATE = Format(Now, "ddMMyyyy")
        CREATED_TIME = Format(Now, "HHmmss")

        Wait.ProgressBar1.Maximum = mytableSas.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Value = mytableSas.Rows.Count + 1

        ' The H record is a single pipe-separated line, with padding widths of 5, 8, 8, 8, 5, 8
        ' and 8 after the two fixed fields.
        SasStkRows = "H" & "|" & "1.1" & "|" & ST_Stk_Code.PadRight(5) & "|" & SS_GEN_DATE.PadRight(8) & "|" & PERIOD_START_DATE.PadRight(8) & "|" & PERIOD_END_DATE.PadRight(8) & "|" & SOURCE_ID.PadRight(5) & "|" & CREATED_DATE.PadRight(8) & "|" & CREATED_TIME.PadRight(8)

        sbSasStkHoleRow.AppendLine(SasStkRows)

        ' The Sas text file is overwritten with just the H line. The T lines are appended after
        ' the loop.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sas_file1, sbSasStkHoleRow.ToString, False)

        ' The Sas JSON is a single object. Its "header" key holds a one-element array with the H
        ' fields, and a "transaction" key with the T records is added only when there is at least
        ' one row.
        sbDataHoleRow_json5.Append("{")

        sbDataHoleRow_json5.Append("""header"":")
        sbDataHoleRow_json5.Append("[{")
        sbDataHoleRow_json5.Append("""RECORD_TYPE"":" & """H"",")
        sbDataHoleRow_json5.Append("""DOCUMENT_VERSION"":" & """1.1"",")
        sbDataHoleRow_json5.Append("""SUPPLIEER_CODE"":""" & ST_Stk_Code & """,")
        sbDataHoleRow_json5.Append("""SS_GEN_DATE"":""" & SS_GEN_DATE & """,")
        sbDataHoleRow_json5.Append("""PERIOD_START_DATE"":""" & PERIOD_START_DATE & """,")
        sbDataHoleRow_json5.Append("""PERIOD_END_DATE"":""" & PERIOD_END_DATE & """,")
        sbDataHoleRow_json5.Append("""SOURCE_ID"":""" & SOURCE_ID & """,")
        sbDataHoleRow_json5.Append("""CREATED_DATE"":""" & CREATED_DATE & """,")
        sbDataHoleRow_json5.Append("""CREATED_TIME"":""" & CREATED_TIME & """")
        sbDataHoleRow_json5.Append("}]")

        Wait.ProgressBar1.Maximum = mytableSas.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Stock & sales Transaction..."
        Application.DoEvents()

        Dim sbSasStkHoleRow_header As New StringBuilder

        sbSasStkHoleRow_header.Clear()
        SasStkHolderRow = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"

        Dim TRECORD_TYPE, PRODUCT_CODE, T_PRODUCT_IUC, IMS_COMPANY_CODE, PRODUCT_NAME, BATCH_NUMBER, EXPIRY_DATE, OPENING_STOCK, GOODS_RECEIVED, GOODS_RECEIVED_FREE, PURCHASE_RETURN, PURCHASE_RETURN_FREE, SECONDARY_SALES, SECONDARY_SALES_FREE, SALES_RETURN As String
        Dim SALES_RETURN_FREE, ADJUSTMENTS, CLOSING_STOCK As String

        TRECORD_TYPE = ""
        PRODUCT_CODE = ""
        T_PRODUCT_IUC = ""
        IMS_COMPANY_CODE = ""
        PRODUCT_NAME = ""
        BATCH_NUMBER = ""
        EXPIRY_DATE = ""
        OPENING_STOCK = ""
        GOODS_RECEIVED = ""
        GOODS_RECEIVED_FREE = ""
        PURCHASE_RETURN = ""
        PURCHASE_RETURN_FREE = ""
        SECONDARY_SALES = ""
        SECONDARY_SALES_FREE = ""
        SALES_RETURN = ""
        SALES_RETURN_FREE = ""
        ADJUSTMENTS = ""
        CLOSING_STOCK = ""

        rowindex = 0

        mpWriteToTextFile(FilePath, "Stock & sales Transaction", 1)
        llctr = 0

        llctr = mytableSas.Rows.Count - 1
        ' Each row issues five aggregate queries and two opening-stock calls, all limited to this
        ' product and batch.
        While rowindex < mytableSas.Rows.Count
            mpWriteToTextFile(FilePath, "Stock & sales Transaction Row:" & rowindex + 1, 1)
            Wait.ProgressBar1.Value = rowindex
            TRECORD_TYPE = "T"
            PRODUCT_CODE = LTrim(Str(mytableSas.Rows(rowindex)("pno1").ToString))
            T_PRODUCT_IUC = mytableSas.Rows(rowindex)("product_iuc").ToString
            Dim codx As String = PRODUCT_CODE
            Mytable8_.MoveFirst()
            ' PRODUCT_CODE is used unquoted in the Find, so the match is numeric. The company code
            ' and product name come from the product record, not from the union row.
            Mytable8_.Find("pno1=" & PRODUCT_CODE)
            IMS_COMPANY_CODE = LTrim(Str(Mytable8_.Fields!company.Value))
            PRODUCT_NAME = Mytable8_.Fields!pname.Value
            BATCH_NUMBER = mytableSas.Rows(rowindex)("batchno").ToString
            Dim dr2() As DataRow
            EXPIRY_DATE = ""
            dr2 = dbtb.Select("pno1=" & PRODUCT_CODE.ToString & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "'")
            If dr2.Length > 0 Then
                If IsDBNull(dr2(0)("expdate")) Then
                    EXPIRY_DATE = ""
                Else
                    duedate = Nothing
                    enddate = Nothing
                    enddate = dr2(0)("expdate")
                    duedate = New Date(enddate.Year, enddate.Month, Date.DaysInMonth(enddate.Year, enddate.Month))
                    EXPIRY_DATE = Format(duedate, "MM/yyyy")
                End If
            End If

            ' OPENING_STOCK is whatever ReturnOpeningStock_Oledb returns for this product and
            ' batch as of cdt1, called on the G_con connection string with the batch number
            ' wrapped in single quotes.
            OPENING_STOCK = ReturnOpeningStock_Oledb(Val(codx), cdt1, G_con.ConnectionString, "", "'" & BATCH_NUMBER & "'")
            GOODS_RECEIVED = "0"

            Dim dtb1 As New DataTable
            Dim sqlb As String = String.Empty
            ' An aggregate query without GROUP BY always returns exactly one row, and its sums are
            ' NULL when nothing matches. The IsDBNull checks turn those NULLs into "0", so a batch
            ' with no purchases in the window reports zero received.
            sqlb = "Select sum(qtybilled) As qt1,sum(qtyfree) as qtyfree from purchasedetail where sno In (Select purchase.sno from purchase where (sdate between " & fccheck0 & " and " & fccheck1 & ")) And pno1 = " & LTrim(Str(codx)) & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "'"
            dtb1 = mpReturnDatatable(sqlb, G_DtoleCon)
            If dtb1.Rows.Count > 0 Then

                If Not IsDBNull(dtb1.Rows(0)("qt1")) Then
                    GOODS_RECEIVED = dtb1.Rows(0)("qt1").ToString
                Else
                    GOODS_RECEIVED = "0"
                End If
                If Not IsDBNull(dtb1.Rows(0)("qtyfree")) Then
                    GOODS_RECEIVED_FREE = dtb1.Rows(0)("qtyfree").ToString
                Else
                    GOODS_RECEIVED_FREE = "0"
                End If
            Else
                GOODS_RECEIVED = "0"
                GOODS_RECEIVED_FREE = "0"
            End If
            PURCHASE_RETURN = "0"
            PURCHASE_RETURN_FREE = "0"
            Dim dtb2 As New DataTable
            Dim sqlb2 As String = String.Empty
            ' Purchase returns are the debit lines with status F, dated inside the window, for
            ' this product and batch. The billed and free quantities are summed separately.
            sqlb2 = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty from debitdetail inner join debit On debitdetail.creditno = debit.creditno where debit.creditno In (Select debit.creditno from debit where (creditdate  between " & fccheck0 & " and " & fccheck1 & ")) And pno1 = " & LTrim(Str(codx)) & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "' and debitdetail.status='F'"
            dtb2 = mpReturnDatatable(sqlb2, G_DtoleCon)
            If dtb2.Rows.Count > 0 Then

                If Not IsDBNull(dtb2.Rows(0)("qt1")) Then
                    PURCHASE_RETURN = dtb2.Rows(0)("qt1").ToString
                Else
                    PURCHASE_RETURN = "0"
                End If
                If Not IsDBNull(dtb2.Rows(0)("freeqty")) Then
                    PURCHASE_RETURN_FREE = dtb2.Rows(0)("freeqty").ToString
                Else
                    PURCHASE_RETURN_FREE = "0"
                End If
            Else
                PURCHASE_RETURN = "0"
                PURCHASE_RETURN_FREE = "0"
            End If

            Dim dtb3 As DataTable
            Dim sqlb3 As String
            ' Sales returns are the credit lines with status F inside the window. The same
            ' NULL-to-"0" handling applies.
            sqlb3 = "Select sum(quantity) As qt1,sum(quantityfree) as qtyfree from creditdetail where creditno In  (Select credit.creditno from credit where  (credit.creditdate  between " & fccheck0 & " and " & fccheck1 & ")) And pno1 = " & LTrim(Str(codx)) & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "' and creditdetail.status='F'"
            dtb3 = mpReturnDatatable(sqlb3, G_DtoleCon)
            If dtb3.Rows.Count > 0 Then

                If Not IsDBNull(dtb3.Rows(0)("qt1")) Then
                    SALES_RETURN = dtb3.Rows(0)("qt1").ToString
                Else
                    SALES_RETURN = "0"
                End If
                If Not IsDBNull(dtb3.Rows(0)("qtyfree")) Then
                    SALES_RETURN_FREE = dtb3.Rows(0)("qtyfree").ToString
                Else
                    SALES_RETURN_FREE = "0"
                End If
            Else
                SALES_RETURN = "0"
                SALES_RETURN_FREE = "0"
            End If

            Dim dtb4 As New DataTable
            Dim sqlb4 As String = String.Empty
            ' Secondary sales add up the quantity and free quantity from in-window sale lines for
            ' this batch.
            sqlb4 = "Select sum(quantity) As qt1,sum(freequantity) As freeqty from saledetail inner join sale On saledetail.invno = sale.invno " _
                & "  where sale.invno In (Select sale.invno from sale  " _
                & "  where (invdate  between " & fccheck0 & " and " & fccheck1 & ")) " _
                & "And pno1 = " & LTrim(Str(codx)) & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "'"

            dtb4 = mpReturnDatatable(sqlb4, G_DtoleCon)
            If dtb4.Rows.Count > 0 Then

                If Not IsDBNull(dtb4.Rows(0)("qt1")) Then
                    SECONDARY_SALES = dtb4.Rows(0)("qt1").ToString
                Else
                    SECONDARY_SALES = "0"
                End If
                If Not IsDBNull(dtb4.Rows(0)("freeqty")) Then
                    SECONDARY_SALES_FREE = dtb4.Rows(0)("freeqty").ToString
                Else
                    SECONDARY_SALES_FREE = "0"
                End If
            Else
                SECONDARY_SALES = "0"
                SECONDARY_SALES_FREE = "0"
            End If


            Dim dtb7 As New DataTable
            Dim sqlb7 As String = String.Empty
            Dim shortqty As String = "0"

            ' Shortages and surpluses each add up quantity plus freequantity per line. A line
            ' where either value is NULL adds NULL, which SUM skips.
            sqlb7 = "Select sum(quantity+freequantity) As qt1 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno " _
                & "  where shortage.invno In (Select shortage.invno from shortage  " _
                & "  where (invdate  between " & fccheck0 & " and " & fccheck1 & ")) " _
                & "And pno1 = " & LTrim(Str(codx)) & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "'"
            dtb7 = mpReturnDatatable(sqlb7, G_DtoleCon)
            If dtb7.Rows.Count > 0 Then

                If Not IsDBNull(dtb7.Rows(0)("qt1")) Then
                    shortqty = dtb7.Rows(0)("qt1").ToString
                Else
                    shortqty = "0"
                End If
            Else
                shortqty = "0"
            End If

            Dim dtb8 As New DataTable
            Dim sqlb8 As String = String.Empty
            Dim qty2 As String
            qty2 = "0"
            sqlb8 = "Select sum(quantity+freequantity) As qt1 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno " _
                & " where surplus.invno In (Select surplus.invno from surplus " _
                & " where (invdate  between " & fccheck0 & " and " & fccheck1 & ")) " _
                & "And pno1 = " & LTrim(Str(codx)) & " and batchno='" & BATCH_NUMBER.Replace("'", "''") & "'"

            dtb8 = mpReturnDatatable(sqlb8, G_DtoleCon)
            If dtb8.Rows.Count > 0 Then

                If Not IsDBNull(dtb8.Rows(0)("qt1")) Then
                    qty2 = dtb8.Rows(0)("qt1").ToString
                Else
                    qty2 = "0"
                End If

            Else

                qty2 = "0"

            End If
            ' Both operands are strings, so VB converts them to numbers, subtracts, and stores the
            ' result back as text. For example, a surplus of 5 and a shortage of 8 give "-3".
            ADJUSTMENTS = qty2 - shortqty
            ' CLOSING_STOCK comes from the same function as the opening stock, evaluated at cdt2
            ' plus one day, which is two days after yearto.
            CLOSING_STOCK = ReturnOpeningStock_Oledb(Val(PRODUCT_CODE), cdt2.AddDays(1), G_con.ConnectionString, "", "'" & BATCH_NUMBER & "'")

            ' After the T marker, the widths are 10, 9, 5, 50, 30 and 8, followed by 7 for each of
            ' the eleven quantities. Values longer than their width are not cut.
            SasStkRows = "T" _
                & "|" & PRODUCT_CODE.PadRight(10) _
                & "|" & T_PRODUCT_IUC.PadRight(9) _
                & "|" & IMS_COMPANY_CODE.PadRight(5) _
                & "|" & PRODUCT_NAME.PadRight(50) _
                & "|" & BATCH_NUMBER.PadRight(30) _
                & "|" & EXPIRY_DATE.PadRight(8) _
                & "|" & OPENING_STOCK.PadRight(7) _
                & "|" & GOODS_RECEIVED.PadRight(7) _
                & "|" & GOODS_RECEIVED_FREE.PadRight(7) _
                & "|" & PURCHASE_RETURN.PadRight(7) _
                & "|" & PURCHASE_RETURN_FREE.PadRight(7) _
                & "|" & SECONDARY_SALES.PadRight(7) _
                & "|" & SECONDARY_SALES_FREE.PadRight(7) _
                & "|" & SALES_RETURN.PadRight(7) _
                & "|" & SALES_RETURN_FREE.PadRight(7) _
                & "|" & ADJUSTMENTS.PadRight(7) _
                & "|" & CLOSING_STOCK.PadRight(7)

            sbSasStkHoleRow_header.AppendLine(SasStkRows)

            ' The "transaction" key and its opening bracket are written only before the first row,
            ' and the bracket is closed after the row at llctr. With no rows, the JSON contains
            ' just the header.
            If rowindex = 0 Then
                sbDataHoleRow_json5.Append(",")
                sbDataHoleRow_json5.Append("""transaction"":")
                sbDataHoleRow_json5.Append("[")
            End If
            sbDataHoleRow_json5.Append("{")
            sbDataHoleRow_json5.Append("""RECORD_TYPE"":" & """T"",")
            sbDataHoleRow_json5.Append("""Prod_Code"":""" & PRODUCT_CODE & """,")
            sbDataHoleRow_json5.Append("""PRODUCT_IUC"":""" & T_PRODUCT_IUC & """,")
            sbDataHoleRow_json5.Append("""IMS_COMPANY_CODE"":""" & IMS_COMPANY_CODE & """,")
            sbDataHoleRow_json5.Append("""PRODUCT_NAME"":""" & JsonText(PRODUCT_NAME) & """,")
            sbDataHoleRow_json5.Append("""BATCH_NUMBER"":""" & BATCH_NUMBER & """,")
            sbDataHoleRow_json5.Append("""EXPIRY_DATE"":""" & EXPIRY_DATE & """,")
            sbDataHoleRow_json5.Append("""OPENING_STOCK"":" & Val(OPENING_STOCK) & ",")
            sbDataHoleRow_json5.Append("""GOODS_RECEIVED"":" & Val(GOODS_RECEIVED) & ",")
            sbDataHoleRow_json5.Append("""GOODS_RECEIVED_FREE"":" & Val(GOODS_RECEIVED_FREE) & ",")
            sbDataHoleRow_json5.Append("""PURCHASE_RETURN"":" & Val(PURCHASE_RETURN) & ",")
            sbDataHoleRow_json5.Append("""PURCHASE_RETURN_FREE"":" & Val(PURCHASE_RETURN_FREE) & ",")
            ' SECONDARY_SALES is the only quantity written as a quoted string. Every other count
            ' in the transaction object is a bare number produced by Val.
            sbDataHoleRow_json5.Append("""SECONDARY_SALES"":""" & Val(SECONDARY_SALES) & """,")
            sbDataHoleRow_json5.Append("""SECONDARY_SALES_FREE"":" & Val(SECONDARY_SALES_FREE) & ",")
            sbDataHoleRow_json5.Append("""SALES_RETURN"":" & Val(SALES_RETURN) & ",")
            sbDataHoleRow_json5.Append("""SALES_RETURN_FREE"":" & Val(SALES_RETURN_FREE) & ",")
            sbDataHoleRow_json5.Append("""ADJUSTMENTS"":" & Val(ADJUSTMENTS) & ",")

            sbDataHoleRow_json5.Append("""CLOSING_STOCK"":" & Val(CLOSING_STOCK))
            If rowindex = llctr Then
                sbDataHoleRow_json5.Append("}")
                sbDataHoleRow_json5.Append("]")
            Else
                sbDataHoleRow_json5.Append("},")
            End If
            rowindex += 1
        End While
        ' The T lines are appended after the H line. The JSON object's outer brace is closed
        ' before that file is overwritten.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sas_file1, sbSasStkHoleRow_header.ToString, True)
        sbDataHoleRow_json5.Append("}")
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sas_file_json, sbDataHoleRow_json5.ToString, False)

        Wait.ProgressBar1.Value = mytableSas.Rows.Count + 1

        Wait.Hide()
        ' An empty answer, or Cancel, puts the archive in WArea.
        r2 = InputBox("Enter Target ", , "")
        If r2 = "" Then
            Target = WArea
        Else
            Target = r2
        End If

        Dim imsZip As New ZipFile()
        ' The archive name is IMS_, the code, the day of cdt1, the day of cdt2, the month of cdt1
        ' and the two-digit year of cdt1. For example, code K1 with days 28 and 01 and month 02
        ' gives IMS_K1280102 followed by the year digits.
        Dim z1 As String = "IMS" & "_" & stCode & "_" & Format(cdt1, "dd") & Format(cdt2, "dd") & Format(cdt1, "MM") & Format(cdt1, "yy")
        zfile = Target & "\" & z1
        ' This picks the five text files written above. The .json files are never added to the
        ' zip.
        Dim filesToZip As String() = {WArea & "\" & c_file1, WArea & "\" & p_file1, WArea & "\" & s_file1, WArea & "\" & m_file1, WArea & "\" & sas_file1}

        For Each FileToZIp As String In filesToZip
            ' The empty directory argument places each file at the root of the archive, without
            ' its WArea folder path.
            imsZip.AddFile(FileToZIp, "")
        Next
        ' The test is case-insensitive and looks anywhere in the path. A target folder name that
        ' contains ".zip" therefore stops the extension from being added.
        If Not zfile.ToUpper().Contains(".ZIP") Then zfile = zfile + ".zip"
        imsZip.Save(zfile)
        imsZip.Dispose()


        ' Success is judged only by whether the archive file exists after Save. myfile is 1 in
        ' that case and 0 otherwise, and a nonzero value counts as True.
        If System.IO.File.Exists(zfile) Then myfile = 1
        If myfile Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If
        MsgBox("Import Completed", MsgBoxStyle.Information)

        Wait.Close()
        Exit Sub

' Every runtime error in this method lands here. The description and number are logged to
' ImsError.txt and shown, and the export stops, so no row is written with a value left over from
' the previous row.
readerror:
        ' When the log already exists the message is written with 1, the same flag the sections
        ' use. Otherwise it is written with 0, as at the first write.
        If System.IO.File.Exists(FilePath) Then
            mpWriteToTextFile(FilePath, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(FilePath, Err.Description & " " & Err.Number, 0)
        End If
        MsgBox(Err.Description)
        ' Closing Wait here removes the progress form, which may still be showing if the error
        ' occurred inside one of the row loops.
        Wait.Close()
    End Sub

End Module
