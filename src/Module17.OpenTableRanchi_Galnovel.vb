' Imports a FoxPro 2.5 folder of pharmacy data into the open database in three passes: companies
' with their products, then opening stock batches, then customer parties. Every company in cmp
' becomes a party, and each hdp item whose cpcd matches that company's ac_cd becomes a product in
' a group named after cpcd. Products added in this run are then matched back to hdp by name to
' copy their batch_fl rows into two stock tables. Party codes, product numbers and group numbers
' each continue from the current maximum in the target tables.
Imports DAO
Imports Ionic.Zip
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports PmsGuidSourceNet4v2
Imports System.ComponentModel
Imports System.IO
Imports System.Globalization

Partial Module Module17
    ''' <summary>
    ''' Each pass writes through the module's shared recordsets Mytable2, Mytable3, Mytable7,
    ''' Mytable8 and Mytable319, and through db with the FILE prefix, so these must already be open.
    ''' </summary>
    Sub OpenTableRanchi_Galnovel()
        ' Apart from opening the source folder, errors are skipped, so a failing row leaves its
        ' fields unset and the import continues.
        On Error Resume Next
        Dim cpk, mr, sb, sn, snew, grpno, cmpcode, pno As Object, ptno
        Dim m, j As Object
        Dim Dir, c, bs, ln, pack1, pack2, nam, flg, sn1, firstpno
        ' No is the default button, so pressing Enter cancels the import.
        m = MsgBox("Convert Data ? ", vbInformation + vbYesNo + vbDefaultButton2)
        If m = vbNo Then Exit Sub
        ' Group lookups below use Seek on the group name, so the group2 index must be active; both
        ' exits restore group1.
        Mytable7.Index = "group2"
        Dir = InputBox("Enter Directory Name")
        ' With the FoxPro driver the folder is the database, and each table file in it opens as a
        ' table.
        ' A directory that can't be opened, or none given, stops the import at err_.
        On Error GoTo err_
        Dim dbo As Database = DAODBEngine_definst.Workspaces(0).OpenDatabase(Dir, False, False, "foxpro 2.5;")
        ' Errors are ignored again for the rest of the import.
        On Error Resume Next
        ' These are the source table names inside the FoxPro folder; the stock pass also uses them
        ' to build Jet SQL.
        Dim TPRIMARY, TSINGLE, TSTK2, TSTK
        TPRIMARY = "hdp"
        TSINGLE = "batch_fl"
        TSTK2 = "hd_fl"
        TSTK = "cmp"
        'Open Table.........
        Dim Rs As Recordset = dbo.OpenRecordset(TPRIMARY, RecordsetTypeEnum.dbOpenDynaset)
        Dim Rs1 As Recordset = dbo.OpenRecordset("cmp", RecordsetTypeEnum.dbOpenDynaset)
        ' The next product number is the current maximum pno1 plus one, or 1 when the product
        ' table is empty; for example, a maximum of 250 gives 251.
        mytemp = db.OpenRecordset("select max(product.pno1) as sn from " + FILE + ".product ", RecordsetTypeEnum.dbOpenDynaset)
        If IsDBNull(mytemp.Fields("sn").Value) = True Then
            snew = 1
        Else
            snew = mytemp.Fields("sn").Value + 1
        End If
        ' firstpno marks the first number of this run, so the stock pass only picks up products
        ' added here.
        firstpno = snew
        j = 1
        Wait.Show()
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Maximum = 100
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."
        If Rs1.RecordCount > 0 Then
            Rs1.MoveFirst()
            '*****************Parties Coding**************
            'Add To Parties.....................................
            ptno = 11
            If Mytable3.RecordCount > 0 Then
                sn = db.OpenRecordset("select max(party.pcode) as ptot from " + FILE + ".party", RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(sn.Fields("ptot").Value) = False Then
                    ptno = sn.Fields("ptot").Value
                Else
                    ptno = 11
                End If
            End If
            While Rs1.EOF = False
                Wait.ProgressBar1.Value = CInt(Rs1.PercentPosition)
                ' Each company row becomes a party with accounttype 2, and its name is kept in cpk
                ' so it can be stored as each product's mfg.
                Mytable3.AddNew()
                ptno = ptno + 1
                Mytable3.Fields("pcode").Value = ptno
                Mytable3.Fields("accounttype").Value = 2
                Mytable3.Fields("pname").Value = Rs1.Fields("des").Value
                cpk = Rs1.Fields("des").Value
                Mytable3.Update(1)
                ' The whole hdp table is rescanned for every company, and items are matched by
                ' comparing cpcd with the company's ac_cd without regard to case.
                If Rs.RecordCount > 0 Then
                    Rs.MoveFirst()
                End If
                While Rs.EOF = False
                    If UCase(Rs.Fields("cpcd").Value) = UCase(Rs1.Fields("ac_cd").Value) Then
                        Mytable8.AddNew()
                        Mytable8.Fields("pno1").Value = snew
                        Mytable8.Fields("company").Value = ptno
                        ' Product names are trimmed and cut to 40 characters.
                        Mytable8.Fields("pname").Value = Mid(LTrim(RTrim(Rs.Fields("des").Value)), 1, 40)
                        Mytable8.Fields("groupname").Value = Rs.Fields("cpcd").Value
                        Mytable8.Fields("purchasetax").Value = "PTP"
                        Mytable8.Fields("saletax").Value = "STP"
                        ' A group is created only when no group with this cpcd exists yet,
                        ' numbered one above the current highest gno, or 1 if there is none.
                        Mytable7.Seek("=", Rs.Fields("cpcd").Value)
                        If Mytable7.NoMatch = True Then
                            grpno = db.OpenRecordset("select max(group.gno) as gno from " + FILE + ".group", RecordsetTypeEnum.dbOpenDynaset)
                            If IsDBNull(grpno.Fields("gno").Value) = True Then
                                sb = 1
                            Else
                                sb = grpno.Fields("gno").Value + 1
                            End If
                            Mytable7.AddNew()
                            Mytable7.Fields("gno").Value = sb
                            Mytable7.Fields("groupname").Value = Rs.Fields("cpcd").Value
                            Mytable7.Update(1)
                        End If
                        ' The product code joins the cpcd text with the new product number
                        ' formatted by the mask "0000".
                        pno = Rs.Fields("cpcd").Value + Format$(LTrim(Str(snew)), "0000")
                        Mytable8.Fields("pno").Value = pno
                        c = Rs.Fields("pck").Value
                        c = UCase(c)

                        ' The pck text is split at the first X, or at * if there is no X, into
                        ' pack1 and pack2: "10X15" gives 10 and 15, "1*10" gives 1 and 10, and
                        ' "15" with no separator gives 1 and 15.
                        bs = InStr(c, "X")
                        If bs = 0 Then
                            bs = InStr(c, "*")
                            If bs = 0 Then
                                pack1 = Val(1)
                                pack2 = Val(c)
                            Else
                                ln = Len(LTrim(RTrim(c)))
                                pack1 = Val(Mid(c, 1, bs - 1))
                                pack2 = Val(Mid(c, bs + 1, ln))
                            End If
                        Else
                            ln = Len(LTrim(RTrim(c)))
                            pack1 = Val(Mid(c, 1, bs - 1))
                            pack2 = Val(Mid(c, bs + 1, ln))
                        End If
                        Mytable8.Fields("pack1").Value = pack1
                        Mytable8.Fields("pack2").Value = pack2
                        Mytable8.Fields("mfg").Value = cpk
                        Mytable3.Seek("=", cmpcode)
                        Mytable8.Update(1)
                        ' Product numbers advance only for items that were actually added.
                        snew = snew + 1
                        j = j + 1
                    End If
                    Rs.MoveNext()
                End While
                Rs1.MoveNext()
            End While
        End If
        Wait.Hide()
        MsgBox("Product Completed")
        '************************************************************************************************
        '****************************** STOCK ***********************************************************
        Wait.Show()
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Maximum = 100
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."
        ' snew now holds the quoted folder path and the dBASE IV type, used in the Jet IN clauses
        ' that read the FoxPro tables from inside a query on db.
        snew = Chr(34) + Dir + Chr(34) + " " + Chr(34) + "dBASE IV;" + Chr(34)
        ' Only the products added above whose name matches an hdp entry that has rows in batch_fl
        ' are selected.
        Rs1.Close()
        Rs1 = db.OpenRecordset("select product.* from " + FILE & ".product where product.pno1 >= " & firstpno & " and pname in (select " + TPRIMARY + ".des  from " + TPRIMARY + " IN " + snew + " where ac_cd in (select " + TSINGLE + ".hd_cd from " + TSINGLE + " in " + snew + "))")
        Rs1.MoveFirst()
        While Rs1.EOF = False
            Wait.ProgressBar1.Value = CInt(Rs1.PercentPosition)
            Wait.Command1.Text = Rs1.Fields("pno1").Value & "   " & sn1 & "   " & Rs1.RecordCount
            nam = Rs1.Fields("pname").Value
            flg = 0
            ' The batches of a product are the batch_fl rows whose hd_cd is the ac_cd of any hdp
            ' entry with the same description; single quotes in the name are doubled to keep the
            ' SQL literal intact.
            mr = dbo.OpenRecordset("select " + TSINGLE + ".* from " + TSINGLE + " where hd_cd in (select " + TPRIMARY + ".ac_cd as pcode from " + TPRIMARY + " where des = '" + Replace(LTrim(nam), "'", "''") + "' order by ac_cd)", RecordsetTypeEnum.dbOpenDynaset)
            If mr.RecordCount > 0 Then
                mr.MoveFirst()
                ' sn1 numbers the batches of each product from 0 and is stored as pno2.
                sn1 = 0
                While mr.EOF = False
                    ' Rows with a blank batch number are reported and skipped.
                    If Len(LTrim(RTrim(mr.Fields("bno").Value))) = 0 Then
                        MsgBox("Zero")
                    Else
                        Mytable2.AddNew()
                        Mytable2.Fields("pno1").Value = Rs1.Fields("pno1").Value
                        Mytable2.Fields("pno2").Value = sn1
                        Mytable2.Fields("batchno").Value = mr.Fields("bno").Value
                        If IsDBNull(mr.Fields("exp").Value) = False Then
                            ' Expiry text is parsed as month/two-digit year, so "03/25" becomes 1
                            ' March 2025; text that fails to parse leaves expdate unset.
                            Mytable2.Fields("expdate").Value = DateTime.ParseExact(LTrim(RTrim(mr.Fields("exp").Value)), "MM/yy", CultureInfo.InvariantCulture)
                        End If
                        ' The stock table records paid and free quantities as a single total,
                        ' while the opening table below keeps them apart.
                        Mytable2.Fields("quantity").Value = Mytable2.Fields("quantity").Value + mr.Fields("qty").Value + mr.Fields("free").Value
                        Mytable2.Fields("Purchaserate").Value = mr.Fields("prate").Value
                        Mytable2.Fields("mrp").Value = mr.Fields("mrp").Value
                        Mytable2.Fields("salerate").Value = mr.Fields("rate").Value
                        Mytable2.Fields("netrate").Value = mr.Fields("rpu").Value
                        Mytable2.Update(1)
                        Mytable319.AddNew()
                        Mytable319.Fields("pno1").Value = Rs1.Fields("pno1").Value
                        Mytable319.Fields("batchno").Value = mr.Fields("bno").Value
                        If IsDBNull(mr.Fields("exp").Value) = False Then
                            Mytable319.Fields("expdate").Value = DateTime.ParseExact(LTrim(RTrim(mr.Fields("exp").Value)), "MM/yy", CultureInfo.InvariantCulture)
                        End If
                        Mytable319.Fields("quantity").Value = Mytable319.Fields("quantity").Value + mr.Fields("qty").Value
                        Mytable319.Fields("quantityfree").Value = Mytable319.Fields("quantityfree").Value + mr.Fields("free").Value
                        Mytable319.Fields("Purchaserate").Value = mr.Fields("prate").Value
                        Mytable319.Fields("mrp").Value = mr.Fields("mrp").Value
                        Mytable319.Fields("salerate").Value = mr.Fields("rate").Value
                        Mytable319.Fields("netrate").Value = mr.Fields("rpu").Value
                        ' Opening entries are dated at the start of the financial year held in
                        ' Mytable1000.
                        Mytable319.Fields("openingdate").Value = Mytable1000.Fields("yearfrom").Value
                        Mytable319.Update(1)
                        flg = 1
                        sn1 = sn1 + 1
                    End If
                    mr.MoveNext()
                End While
            End If
            mr.Close()
            ' A product is marked as having opening stock only when at least one batch was written
            ' for it.
            If flg = 1 Then
                Rs1.Edit()
                Rs1.Fields("opening").Value = True
                Rs1.Update(1)
            End If
            Mytable8.MoveNext()
            Rs1.MoveNext()
        End While
        MsgBox("Stock Completed")
        Wait.Hide()
        '************************************************************************************************
        '****************************** PARTIES *********************************************************
        ptno = 11
        If Mytable3.RecordCount > 0 Then
            sn = db.OpenRecordset("select max(party.pcode) as ptot from " + FILE + ".party", RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(sn.Fields("ptot").Value) = False Then
                ptno = sn.Fields("ptot").Value
            Else
                ptno = 11
            End If
        End If
        'Open Table.........
        Dim Rs2 As Recordset = dbo.OpenRecordset("select " + TSTK2 + ".* from " + TSTK2 + "  order by des", RecordsetTypeEnum.dbOpenDynaset)
        If Rs2.RecordCount > 0 Then
            Rs2.MoveFirst()
            While Rs2.EOF = False
                Mytable3.AddNew()
                ptno = ptno + 1
                Mytable3.Fields("pcode").Value = ptno
                ' These parties get accounttype 1, a Continue status and sale-rate billing, with
                ' names cut to 40 characters like product names.
                Mytable3.Fields("accounttype").Value = 1
                Mytable3.Fields("pname").Value = Mid(LTrim(RTrim(Rs2.Fields("des").Value)), 1, 40)
                Mytable3.Fields("status").Value = "Continue"
                ' The address is copied only when present, with trailing spaces removed.
                If IsDBNull(Rs2.Fields("addr").Value) <> True Then
                    Mytable3.Fields("address1").Value = RTrim(Rs2.Fields("addr").Value)
                End If
                Mytable3.Fields("city").Value = LTrim(RTrim(Rs2.Fields("city").Value))
                Mytable3.Fields("dlno").Value = Rs2.Fields("dlno").Value
                Mytable3.Fields("billingon").Value = "salerate"
                Mytable3.Update(1)
                Rs2.MoveNext()
            End While
        End If
        Rs2.Close()
        Rs.Close()
        dbo.Close()
        MsgBox("Party Completed")
        ' Restores the group index that the rest of the program expects.
        Mytable7.Index = "group1"
        Exit Sub
' This label is reached only when opening the source folder fails, since that is the only place
' where errors jump here.
err_:
        MsgBox(Err.Description)
        Mytable7.Index = "group1"
    End Sub
End Module
