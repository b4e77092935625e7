' Imports items, stock batches and accounts from a folder of dBASE IV tables into the
' application's own tables through DAO. One routine runs three passes in order. First, items
' become product rows, and each new manufacturer name becomes a party row. Second, stock batches
' become batch and opening-stock rows for the products just added. Last, accounts of a chosen type
' become party rows. New codes continue from the current highest pno1 and pcode, mytable7 uses the
' group2 index during the run, and every exit after that switch sets group1 back.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module Module17
	
	Public Sub OpenTableGP()
		
		' Failing statements are skipped silently, so a bad field or type mismatch leaves a row
		' partly filled instead of stopping the import.
		On Error Resume Next
		Dim accity As Object
		Dim dd As Object
		Dim qnty As Object
		Dim vdate As Object
		Dim ff As Object
		Dim firm As Object
		Dim bcnt As Object
		Dim REC As Object
		Dim PCODE As Object
		Dim CCNT As Object
		Dim pack1 As Object
		Dim pack2 As Object
		Dim barray As Object
		Dim d As Object
		Dim dt As Object
		Dim ds As Object
		Dim dp As Object
		Dim dpx As Object
		Dim bno As Object
		Dim bname As String
		Dim lastb As String
		Dim firstpno As Object
		Dim db As DAO.Database
		Dim rs1 As DAO.Recordset
		Dim rs2 As DAO.Recordset
		Dim rs3 As DAO.Recordset
		Dim rs4 As DAO.Recordset
		Dim cumpany As Object
		Dim head As Object
		Dim stock99 As Object
		Dim item As Object
		Dim ACT As Object
		Dim MSG9 As Object
		Dim DIR As New VB6.FixedLengthString(10)
		' The default button is No, so pressing Enter cancels before anything changes.
		MSG9 = MsgBox("  Convert Data From  " & Chr(13) & " Old Application ? ", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
		If MSG9 = MsgBoxResult.No Then Exit Sub
		mytable7.Index = "group2"
		ACT = InputBox("Enter Directory Name", "", "")
		If ACT = "" Then
			mytable7.Index = "group1"
			Exit Sub
		End If
		' A folder opened with the dBASE IV connect string acts as a database whose tables are the
		' .dbf files in it.
		' A folder that can't be opened stops the import at Err1.
		On Error GoTo Err1
		' The folder is opened shared and writable, which the UPDATE on the source item table
		' below needs.
		db = DAODBEngine_definst.Workspaces(0).OpenDatabase(ACT, False, False, "dbase IV;")
		On Error Resume Next
		item = "item"
		stock99 = "stock99"
		head = "head"
		cumpany = "company"
		' Blank manufacturer names in the source are set to GENERAL first, so the grouping loop
		' never starts a party with an empty name.
		firm = "update item set mfgby = 'GENERAL' WHERE len(ltrim(rtrim(mfgby))) = 0 "
		db.Execute(firm)
		' Sorting by mfgby keeps each manufacturer's items together, so the name-change test in
		' the loop creates one party per run of equal names.
		rs1 = db.OpenRecordset("select item.* from item order by mfgby", DAO.RecordsetTypeEnum.dbOpenDynaset)
		' For a dynaset this count may cover only the rows read so far rather than the whole
		' table.
		MsgBox(rs1.RecordCount)
		' PCODE starts one past the highest existing pno1, or at 1 on an empty table; with a
		' maximum of 250 the first new product is 251. firstpno keeps that value so the stock pass
		' selects only the products added here.
		mytemp = Module1.db.OpenRecordset("select max(product.pno1) as sn from " & FILE & ".product ", DAO.RecordsetTypeEnum.dbOpenDynaset)
        If IsDBNull(mytemp.Fields("sn").Value) Then
            PCODE = 1
        Else
            PCODE = mytemp.Fields("sn").Value + 1
        End If
        firstpno = PCODE
        CCNT = 1

        ' accity holds the last party code used and is incremented before each insert, so the
        ' first new party gets the highest pcode plus one, or 12 when no party exists.
        REC = Module1.db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)
        If IsDBNull(REC.Fields("ptot").Value) = False Then
            accity = REC.Fields("ptot").Value
        Else
            accity = 11
        End If
        ' Moving to the end and back makes RecordCount the full count used as the progress
        ' maximum.
        If rs1.RecordCount > 0 Then rs1.MoveLast()
        If rs1.RecordCount > 0 Then rs1.MoveFirst()
        Wait.Show()
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Maximum = rs1.RecordCount
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."
        ' dd is the previous manufacturer name; the names compared with it are trimmed, so a
        ' single space never matches and the first item always opens a party.
        dd = " "
        Do While rs1.EOF = False
            Wait.Command1.Text = rs1.AbsolutePosition & "  of  " & rs1.RecordCount
            Wait.ProgressBar1.Value = Wait.ProgressBar1.Value + 1
            ' A new trimmed, uppercased name adds a party of account type 2, and ff keeps that
            ' name for the mfg field of this and following products.
            If UCase(LTrim(RTrim(rs1.Fields("mfgby").Value))) <> dd Then
                MYTABLE3.AddNew()
                accity = accity + 1
                MYTABLE3.Fields("pcode").Value = accity
                MYTABLE3.Fields("accounttype").Value = 2
                MYTABLE3.Fields("pname").Value = UCase(LTrim(RTrim(rs1.Fields("mfgby").Value)))
                ff = UCase(LTrim(RTrim(rs1.Fields("mfgby").Value)))
                MYTABLE3.Update()
                dd = UCase(LTrim(RTrim(rs1.Fields("mfgby").Value)))
            End If
            MYTABLE8.AddNew()
            MYTABLE8.Fields("pno1").Value = PCODE
            ' company links the product to the party code of its manufacturer, which is the
            ' current accity.
            MYTABLE8.Fields("company").Value = accity
            MYTABLE8.Fields("pname").Value = rs1.Fields("iname").Value
            MYTABLE8.Fields("saletax").Value = "STP"
            MYTABLE8.Fields("purchasetax").Value = "PTP"
            MYTABLE8.Fields("groupname").Value = "GENERAL"
            ' pno keeps the old item code, which the stock pass matches against stock99.icode.
            MYTABLE8.Fields("pno").Value = rs1.Fields("icode").Value
            MYTABLE8.Fields("noofcase").Value = rs1.Fields("case_qnty").Value
            ' The unit text splits into pack1 and pack2 at the first X, otherwise at the first *,
            ' otherwise pack1 is 1. Val reads only leading digits, so "10x15" gives 10 and 15,
            ' "1*100" gives 1 and 100, and "200ML" gives 1 and 200.
            dt = rs1.Fields("unit").Value
            dt = UCase(dt)
            ds = InStr(dt, "X")
            If ds = 0 Then
                d = InStr(dt, "*")
                If d = 0 Then
                    pack1 = Val(1)
                    pack2 = Val(dt)
                Else
                    dp = Len(LTrim(RTrim(dt)))
                    pack1 = Val(Mid(dt, 1, d - 1))
                    pack2 = Val(Mid(dt, d + 1, dp))
                End If
            Else
                dpx = Len(LTrim(RTrim(dt)))
                pack1 = Val(Mid(dt, 1, ds - 1))
                pack2 = Val(Mid(dt, ds + 1, dpx))
            End If
            MYTABLE8.Fields("pack1").Value = pack1
            MYTABLE8.Fields("pack2").Value = pack2
            MYTABLE8.Fields("mfg").Value = ff
            MYTABLE8.Update()
            PCODE = PCODE + 1
            CCNT = CCNT + 1
            rs1.MoveNext()
        Loop
        MsgBox("Product Completed")
        Wait.Close()
        Wait.Show()
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Maximum = 100


        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."


        PCODE = Chr(34) & ACT & Chr(34) & " " & Chr(34) & "dBASE IV;" & Chr(34)
        rs2 = Nothing
        ' Only rows numbered from firstpno upward are read, which are the products inserted above;
        ' with none, EOF ends the loop at once.
        rs2 = Module1.db.OpenRecordset("select product.* from " & FILE & ".product where product.pno1 >= " & firstpno, DAO.RecordsetTypeEnum.dbOpenDynaset)
        rs2.MoveFirst()
        Do While rs2.EOF = False
            ' The bar's range was reset to 0 to 100 to match PercentPosition.
            Wait.ProgressBar1.Value = rs2.PercentPosition
            Wait.Command1.Text = rs2.Fields("pno1").Value & "   " & bcnt & "   " & rs2.RecordCount
            ' The fixed-length string pads or cuts the item code to exactly 10 characters before
            ' it goes into the query, where single quotes are doubled.
            DIR.Value = rs2.Fields("pno").Value
            barray = 0
            rs3 = Nothing
            ' Ordering by batchno puts repeated batch numbers next to each other, which the
            ' dot-suffix naming below depends on.
            rs3 = db.OpenRecordset("select " & stock99 & ".* from " & stock99 & " where icode = '" & Replace(DIR.Value, "'", "''") & "' order by batchno", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If rs3.RecordCount > 0 Then rs3.MoveFirst()
            bcnt = 0
            bname = ""
            lastb = ""
            Do While rs3.EOF = False
                ' The balance is opening plus rp and received minus ip and tr; for example 50 + 0
                ' + 20 - (30 + 5) = 35. Only a positive balance is copied in this pass.
                qnty = (rs3.Fields("op_qnty").Value + rs3.Fields("rp_qnty").Value + rs3.Fields("rcv_qnty").Value) - (rs3.Fields("ip_qnty").Value + rs3.Fields("tr_qnty").Value)
                If qnty > 0 Then
                    MYTABLE2.AddNew()
                    MYTABLE2.Fields("pno1").Value = rs2.Fields("pno1").Value
                    ' pno2 numbers a product's copied batches from 0 in the order they are
                    ' written.
                    MYTABLE2.Fields("pno2").Value = bcnt
                    ' A batch number equal to the previous copied one gets a dot added to the name
                    ' built so far, so three B1 rows become B1, B1. and B1.., which keeps the
                    ' names distinct.
                    If lastb = rs3.Fields("batchno").Value Then
                        bname = bname & "."
                    Else
                        bname = rs3.Fields("batchno").Value
                    End If
                    lastb = rs3.Fields("batchno").Value
                    ' A blank batch name jumps past Update, so the row started by AddNew is not
                    ' saved and bcnt does not advance.
                    If Len(LTrim(RTrim(bname))) = 0 Then GoTo DAO1
                    MYTABLE2.Fields("expdate").Value = rs3.Fields("exp_date").Value
                    MYTABLE2.Fields("batchno").Value = bname
                    ' qnty is added to whatever the new row's quantity field already holds.
                    MYTABLE2.Fields("quantity").Value = MYTABLE2.Fields("quantity").Value + qnty
                    MYTABLE2.Fields("traderate").Value = rs3.Fields("d_price").Value
                    MYTABLE2.Fields("mrp").Value = rs3.Fields("mr_price").Value
                    MYTABLE2.Fields("salerate").Value = rs3.Fields("trad_price").Value
                    MYTABLE2.Fields("instrate").Value = rs3.Fields("spl_price").Value
                    MYTABLE2.Fields("Purchaserate").Value = rs3.Fields("d_price").Value
                    MYTABLE2.Fields("netrate").Value = rs3.Fields("gp_rate").Value
                    MYTABLE2.Fields("Scheme").Value = rs3.Fields("dealslab").Value
                    MYTABLE2.Update()
                    ' The same batch is written again with an opening date taken from yearfrom on
                    ' MYTABLE1000's current record.
                    MYTABLE319.AddNew()
                    MYTABLE319.Fields("pno1").Value = rs2.Fields("pno1").Value
                    MYTABLE319.Fields("batchno").Value = bname
                    MYTABLE319.Fields("expdate").Value = rs3.Fields("exp_date").Value
                    MYTABLE319.Fields("quantity").Value = MYTABLE319.Fields("quantity").Value + qnty
                    MYTABLE319.Fields("traderate").Value = rs3.Fields("d_price").Value
                    MYTABLE319.Fields("mrp").Value = rs3.Fields("mr_price").Value
                    MYTABLE319.Fields("salerate").Value = rs3.Fields("trad_price").Value
                    MYTABLE319.Fields("instrate").Value = rs3.Fields("spl_price").Value
                    MYTABLE319.Fields("netrate").Value = rs3.Fields("gp_rate").Value
                    MYTABLE319.Fields("Purchaserate").Value = rs3.Fields("d_price").Value
                    MYTABLE319.Fields("openingdate").Value = MYTABLE1000.Fields("yearfrom").Value
                    MYTABLE319.Fields("Scheme").Value = rs3.Fields("dealslab").Value
                    MYTABLE319.Update()
                    ' barray marks that this product received at least one batch, so it is flagged
                    ' as opening below.
                    barray = 1
                    bcnt = bcnt + 1
                End If
DAO1:
                rs3.MoveNext()
            Loop
            ' When no batch had a positive balance, the loop starts at the last batch in batchno
            ' order and MoveNext then reaches EOF, so only that one batch is written, whatever its
            ' balance. This happens unless its batch name is blank or the item has no stock rows.
            If bcnt = 0 Then
                If rs3.RecordCount > 0 Then rs3.MoveLast(0)
                bcnt = 0
                bname = " "
                Do While rs3.EOF = False
                    qnty = (rs3.Fields("op_qnty").Value + rs3.Fields("rp_qnty").Value + rs3.Fields("rcv_qnty").Value) - (rs3.Fields("ip_qnty").Value + rs3.Fields("tr_qnty").Value)
                    bname = rs3.Fields("batchno").Value
                    ' Here the blank-name test comes before AddNew, so no row is left pending.
                    If Len(LTrim(RTrim(bname))) = 0 Then GoTo DAO2
                    MYTABLE2.AddNew()
                    MYTABLE2.Fields("pno1").Value = rs2.Fields("pno1").Value
                    MYTABLE2.Fields("pno2").Value = bcnt
                    MYTABLE2.Fields("batchno").Value = bname
                    MYTABLE2.Fields("expdate").Value = rs3.Fields("exp_date").Value
                    MYTABLE2.Fields("quantity").Value = MYTABLE2.Fields("quantity").Value + qnty
                    MYTABLE2.Fields("traderate").Value = rs3.Fields("d_price").Value
                    MYTABLE2.Fields("mrp").Value = rs3.Fields("mr_price").Value
                    MYTABLE2.Fields("salerate").Value = rs3.Fields("trad_price").Value
                    MYTABLE2.Fields("instrate").Value = rs3.Fields("spl_price").Value
                    MYTABLE2.Fields("Purchaserate").Value = rs3.Fields("d_price").Value
                    MYTABLE2.Fields("netrate").Value = rs3.Fields("gp_rate").Value
                    MYTABLE2.Fields("Scheme").Value = rs3.Fields("dealslab").Value
                    MYTABLE2.Update()

                    MYTABLE319.AddNew()
                    MYTABLE319.Fields("pno1").Value = rs2.Fields("pno1").Value
                    MYTABLE319.Fields("batchno").Value = bname
                    MYTABLE319.Fields("expdate").Value = rs3.Fields("exp_date").Value
                    MYTABLE319.Fields("quantity").Value = MYTABLE319.Fields("quantity").Value + qnty
                    MYTABLE319.Fields("traderate").Value = rs3.Fields("d_price").Value
                    MYTABLE319.Fields("mrp").Value = rs3.Fields("mr_price").Value
                    MYTABLE319.Fields("salerate").Value = rs3.Fields("trad_price").Value
                    MYTABLE319.Fields("instrate").Value = rs3.Fields("spl_price").Value
                    MYTABLE319.Fields("netrate").Value = rs3.Fields("gp_rate").Value
                    MYTABLE319.Fields("Purchaserate").Value = rs3.Fields("d_price").Value
                    MYTABLE319.Fields("openingdate").Value = MYTABLE1000.Fields("yearfrom").Value
                    MYTABLE319.Fields("Scheme").Value = rs3.Fields("dealslab").Value
                    MYTABLE319.Update()
                    barray = 1
                    bcnt = bcnt + 1
DAO2:
                    rs3.MoveNext()
                Loop
            End If
            ' Products that received batches have their opening flag set in the product table.
            If barray = 1 Then
                rs2.Edit()
                rs2.Fields("opening").Value = True
                rs2.Update()
            End If
            rs2.MoveNext()
        Loop

        MsgBox("Stock Completed")
        Wait.Hide()
        ' The party counter is read again from the highest pcode, because manufacturer parties
        ' were added in the first pass. It stays 11 when MYTABLE3 reports no records.
        accity = 11
        If MYTABLE3.RecordCount > 0 Then
            REC = Module1.db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(REC.Fields("ptot").Value) = False Then
                accity = REC.Fields("ptot").Value
            Else
                accity = 11
            End If
        End If
        ' The entered code selects head rows whose actype equals it, after trimming and doubling
        ' quotes; a blank entry skips the party import.
        vdate = InputBox("Enter Customer Code", "", "")
        If vdate <> "" Then
            rs4 = db.OpenRecordset("select " & head & ".* from " & head & " where actype = '" & Replace(LTrim(RTrim(CStr(vdate))), "'", "''") & "' order by acname", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If rs4.RecordCount > 0 Then
                rs4.MoveFirst()
                Do While rs4.EOF = False
                    MYTABLE3.AddNew()
                    accity = accity + 1
                    MYTABLE3.Fields("pcode").Value = accity
                    ' Accounts imported here get account type 1, apart from the type-2
                    ' manufacturer parties created earlier.
                    MYTABLE3.Fields("accounttype").Value = 1
                    MYTABLE3.Fields("pname").Value = rs4.Fields("acname").Value
                    MYTABLE3.Fields("status").Value = "Continue"
                    MYTABLE3.Fields("address1").Value = rs4.Fields("add1").Value
                    MYTABLE3.Fields("address2").Value = rs4.Fields("add2").Value
                    MYTABLE3.Fields("city").Value = rs4.Fields("accty").Value
                    MYTABLE3.Fields("phone1").Value = rs4.Fields("phoneo").Value
                    MYTABLE3.Fields("phone2").Value = rs4.Fields("phoner").Value
                    ' Two licence numbers are joined with a slash when the second is not blank;
                    ' "A123" and "B45" give "A123/B45".
                    bno = LTrim(RTrim(CStr(rs4.Fields("dlno1").Value)))
                    If Len(LTrim(RTrim(CStr(rs4.Fields("dlno2").Value)))) > 0 Then
                        bno = bno & "/" & LTrim(RTrim(rs4.Fields("dlno2").Value))
                    End If
                    MYTABLE3.Fields("dlno").Value = bno
                    MYTABLE3.Fields("cstno").Value = rs4.Fields("cstno").Value
                    MYTABLE3.Fields("bstno").Value = rs4.Fields("lstno").Value
                    MYTABLE3.Fields("creditdays").Value = rs4.Fields("crdays").Value
                    MYTABLE3.Fields("creditlimit").Value = rs4.Fields("cramt").Value
                    MYTABLE3.Fields("billingon").Value = "salerate"
                    MYTABLE3.Update()
                    rs4.MoveNext()
                Loop
            End If
            MsgBox("Party Completed")
        End If
        ' The source folder is closed and the default index is restored before a normal return.
        db.Close()
        mytable7.Index = "group1"
        Exit Sub
' This label is reached only when opening the folder fails, because errors are skipped again right
' after that call; nothing has been imported at that point.
Err1:
        MsgBox(Err.Description)
        mytable7.Index = "group1"
    End Sub
End Module
