' Exports a stockist's product list and its stock transactions for a date range into FoxPro
' tables, then zips them. The range comes from Mytable1000 and the stockist code from the user,
' and both are stored as the single row of Mytable307. Copies of the D and T template tables
' receive the rows. The D copy takes every product sold in the range. The T copy takes purchases,
' debit returns and purchase returns. Each copy starts with a count row. The D and T files are
' then passed to pkzip, and any error jumps to Alpha.
Imports DAO
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.ControlChars


Partial Module Module17
    Public Sub OpenTableIMSEDC()
        On Error GoTo Alpha
        Dim reply
        reply = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If reply = vbNo Then Exit Sub
        ' cdt1 and cdt2 are the yearfrom and yearto values moved one day outward, and every later
        ' query and file name uses them.
        cdt1 = System.DateTime.FromOADate(Mytable1000.Fields("yearfrom").Value - 1)
        cdt2 = System.DateTime.FromOADate(Mytable1000.Fields("yearto").Value + 1)
        ShowForm(Dialog, 1)
        Dim stkinput
        ' The stockist code stored in Mytable307 from the previous run is offered as the input
        ' default.
        If Mytable307.RecordCount > 0 Then Mytable307.MoveFirst() : stkinput = Mytable307.Fields("batchno").Value
        stkinput = InputBox("Enter Stockist Code", , stkinput)
        If stkinput = "" Then Exit Sub
        Dim stscode
        stscode = stkinput
        If cdt2 > CDate("30/06/2013") Then
            Exit Sub
        End If
        ' A code made only of spaces is rejected here, after the empty-input check above.
        If Len(LTrim(RTrim(stscode))) > 0 Then
            MsgBox(stscode)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        Dim ParentPath
        ParentPath = WArea
        ' Mytable307 is emptied so it holds exactly one row afterwards: the code and range of this
        ' run.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            Do While Not Mytable307.EOF
                Mytable307.Delete()
                Mytable307.MoveNext()
            Loop
        End If
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = stscode
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update()
        Dim c0Path, cPath
        ' The name is a prefix letter, the code, the two-digit month of cdt1 and the last digit of
        ' its year. For code AB, month 3 and year 2012, Str gives " 2012", LTrim gives "2012" and
        ' Mid(...,4,1) gives "2", so c0Path is DAB032.
        c0Path = "D" & stscode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        cPath = "T" & stscode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        ' Copying the empty templates gives the new tables their field layout, and any earlier
        ' file with the same name is overwritten.
        FileCopy(WArea & "\D.dbf", WArea & "\" & c0Path & ".dbf")
        FileCopy(WArea & "\T.dbf", WArea & "\" & cPath & ".dbf")
        Dim cdb As Database, Strsql, Strsql2, Strsql3, tcost, Strsql4, X
        Dim jrecs
        ' The work area folder is opened as a FoxPro 2.5 database, so each .dbf in it is a table
        ' named by its file name.
        cdb = DAODBEngine_definst.Workspaces(0).OpenDatabase(ParentPath, False, False, "foxpro 2.5;")
        Dim rs, rs1, rs2, rs3 As Recordset
        rs = cdb.OpenRecordset(c0Path, RecordsetTypeEnum.dbOpenDynaset)
        rs1 = cdb.OpenRecordset(cPath, RecordsetTypeEnum.dbOpenDynaset)
        ' The dates are written month-day-year, the order Jet reads inside #...# literals.
        rs2 = db.OpenRecordset("select product.* from " + FILE + ".product where pno1 in (select saledetail.pno1 from " + FILE + ".saledetail where invno in (select sale.invno from " + FILE + ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#))", RecordsetTypeEnum.dbOpenDynaset)
        ' Purchases are tagged P, and debit returns and purchase returns are both tagged R. All
        ' three selects alias their columns the same way so the UNION lines up.
        Strsql = "select 'P' as Ttype,purchase.pcode as Custcode,party.pname as Pname,purchase.invdate as Invdate,purchase.invno as Invno,purchase.Sdate as Sdate,purchasedetail.pno1 as pno1,purchasedetail.batchno as batchno,purchasedetail.qtybilled as Qty,purchasedetail.qtyfree as Free,purchasedetail.discountper as Dis,purchasedetail.Purchaserate as Rate,purchasedetail.taxper as taxper,purchasedetail.expdate from (((purchasedetail left join purchase on purchasedetail.sno=purchase.sno)left join party on purchase.pcode = party.pcode) ) where purchase.invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "# order by invdate,invno"
        Strsql2 = "select 'R' as Ttype,debit.pcode as Custcode,party.pname as Pname,debit.creditdate as Invdate,debit.creditno as Invno,debit.creditdate as Sdate, debitdetail.pno1 as pno1,debitdetail.batchno as batchno,debitdetail.quantity as Qty,debitdetail.quantityfree as Free,debitdetail.discountper as Dis,debitdetail.Rate1 as Rate,debitdetail.taxtype as taxper,debitdetail.expdate from (((debitdetail left join debit on debitdetail.creditno=debit.creditno)left join party on debit.pcode = party.pcode) ) where debit.creditdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "# order by Invdate,Invno"
        Strsql3 = "select 'R' as Ttype,purchase.pcode as Custcode,party.pname as Pname,purchase.invdate as Invdate,purchase.invno as Invno,purchase.Sdate as Sdate,purreturndetail.pno1 as pno1,purreturndetail.batchno as batchno,purreturndetail.quantity as Qty,purreturndetail.quantityfree as Free,purreturndetail.discountper as Dis,purreturndetail.Rate1 as Rate,purreturndetail.taxtype as taxper,purreturndetail.expdate from (((purreturndetail left join purchase on purreturndetail.creditno=purchase.sno)left join party on purchase.pcode = party.pcode) ) where purchase.invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "# order by invdate,invno"
        ' A plain UNION drops rows that are identical in every column.
        Strsql4 = Strsql & " Union " & Strsql2 & " " & " union " & Strsql3
        rs3 = db.OpenRecordset(Strsql4, RecordsetTypeEnum.dbOpenDynaset)
        ' A DAO dynaset reports an accurate RecordCount only after it has been traversed. This
        ' walk counts the rows and also makes RecordCount usable for the progress bar.
        If rs2.RecordCount > 0 Then rs2.MoveFirst() : tcost = 0
        Do While Not rs2.EOF
            tcost = tcost + 1
            rs2.MoveNext()
        Loop
        If rs2.RecordCount > 0 Then rs2.MoveFirst()
        If rs3.RecordCount > 0 Then
            rs3.MoveFirst()
            jrecs = 0
            Do While Not rs3.EOF
                jrecs = jrecs + 1
                rs3.MoveNext()
            Loop
            rs3.MoveFirst()
        End If
        Wait.Show()
        Wait.ProgressBar1.Maximum = rs2.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        ' The first row of the product table is a count row: STK_CODE 9999, with tcost as text in
        ' prod_code.
        rs.AddNew()
        rs.Fields("STK_CODE").Value = 9999
        rs.Fields("prod_code").Value = LTrim(Str(tcost))
        rs.Update()
        ' The Party1 index must be active before Seek below can look up the company code.
        Mytable3.Index = "Party1"
        Do While Not rs2.EOF
            Wait.ProgressBar1.Value = rs2.AbsolutePosition
            rs.AddNew()
            rs.Fields("STK_CODE").Value = stscode
            rs.Fields("comp_CODE").Value = LTrim(Str(rs2.Fields("company").Value))
            Mytable3.Seek("=", rs2.Fields("company").Value)
            ' If no party matches the company, comp_NAME is left blank.
            If Not Mytable3.NoMatch Then
                rs.Fields("comp_NAME").Value = Mid(LTrim(Mytable3.Fields("pname").Value), 1, 50)
            End If
            rs.Fields("prod_code").Value = LTrim(Str(rs2.Fields("pno1").Value))
            rs.Fields("prod_name").Value = Mid(LTrim(rs2.Fields("pname").Value), 1, 50)
            ' The pack is written as pack1 x pack2, for example 10x15.
            rs.Fields("pack_name").Value = LTrim(Str(rs2.Fields("pack1").Value)) & "x" & LTrim(Str(rs2.Fields("pack2").Value))
            Dim rs8 As DAO.Recordset
            ' The stock row with the highest pno2 supplies the price, and the product's own mrp is
            ' used when the item has no stock row.
            rs8 = db.OpenRecordset("select stock.mrp from  " + FILE + ".stock where pno1 = " & LTrim(Str(rs2.Fields("pno1").Value)) & " order by pno2 desc", RecordsetTypeEnum.dbOpenDynaset)
            If rs8.RecordCount > 0 Then
                rs8.MoveFirst()
                rs.Fields("price").Value = rs8.Fields("mrp").Value
            Else
                rs.Fields("price").Value = rs2.Fields("mrp").Value
            End If
            rs8.Close()
            rs.Update()
            rs2.MoveNext()
        Loop
        Wait.ProgressBar1.Maximum = rs3.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Transcations..."
        ' The transaction table also starts with a count row, holding the jrecs row count of rs3.
        rs1.AddNew()
        rs1.Fields("STK_CODE").Value = 9999
        rs1.Fields("prod_code").Value = LTrim(Str(jrecs))
        rs1.Update()
        Do While Not rs3.EOF
            Wait.ProgressBar1.Value = rs3.AbsolutePosition
            rs1.AddNew()
            rs1.Fields("STK_CODE").Value = stscode
            rs1.Fields("source").Value = Mid(LTrim(rs3.Fields("pname").Value), 1, 50)
            rs1.Fields("prod_CODE").Value = LTrim(Str(rs3.Fields("pNO1").Value))
            ' The transaction date uses sdate with a two-digit year, and the expiry below keeps
            ' only the month and year.
            rs1.Fields("tran_date").Value = Format((rs3.Fields("sdate").Value), "dd/MM/yy")
            ' Text fields are cut with Mid to 50, 10 and 15 characters, the widths used in these
            ' copies.
            rs1.Fields("Inv_Num").Value = Mid(LTrim(rs3.Fields("invno").Value), 1, 10)
            rs1.Fields("Batch_Num").Value = Mid(LTrim(rs3.Fields("batchno").Value), 1, 15)
            rs1.Fields("exp_date").Value = Format((rs3.Fields("expdate").Value), "MM/yyyy")
            rs1.Fields("Qty").Value = rs3.Fields("qty").Value
            rs1.Fields("Free_units").Value = rs3.Fields("free").Value
            rs1.Fields("Tran_Type").Value = rs3.Fields("TType").Value
            rs1.Fields("Pur_price").Value = rs3.Fields("rate").Value
            rs1.Update()
            rs3.MoveNext()
        Loop
        ' Everything that was written went through cdb, so the new tables are complete on disk
        ' once it closes.
        cdb.Close()
        rs2.Close()
        rs3.Close()
        Dim tgt, TargetPath
        tgt = InputBox("Enter Target ")
        ' An empty answer puts the archive in the work area.
        If tgt = "" Then TargetPath = WArea Else TargetPath = tgt
        Dim sfname, dfname, cfname
        dfname = TargetPath & "\" & stscode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        c0Path = "D" & stscode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        cfname = "c" & stscode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        ' The arguments are the quoted archive path and then a quoted file pattern. The ? wildcard
        ' matches any single prefix letter, so both the D and the T table of this code and month
        ' go into the archive.
        sfname = Chr(34) & dfname & Chr(34) & "  " & Chr(34) & WArea & "\" & "?" & LTrim(stscode) & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1) & ".dbf" & Chr(34)
        X = RunWAreaProgram("pkzip", sfname)
        ' The zip tool is run to completion, and its exit code of zero means the archive was
        ' written.
        If X = 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If
        ' This message is shown whatever result the backup had.
        MsgBox("Import Completed", MsgBoxStyle.Information)
        Wait.Close()
        Exit Sub
' Any runtime error anywhere above lands here. The error text is shown and the wait form is
' closed, and rows already written remain.
Alpha:
        MsgBox(Err.Description)
        Wait.Close()
        Exit Sub
    End Sub
End Module
