' Converts a folder of FoxPro/dBASE tables into the program's tables in three passes inside one
' procedure. Each pgroup row becomes a Mytable3 record with account type 2, and that group's imast
' items become Mytable8 products. The products are numbered on from the current highest
' product.pno1 and linked to the group's record through its pcode. Products added in this run that
' have stock rows then get one batch row per stock row in Mytable2 and Mytable319, and are flagged
' as opening stock. Finally, famas rows matching a typed customer code become account type 1
' records.
Imports VB = Microsoft.VisualBasic
Imports DAO.DBEngine
Partial Module Module17
    Public Sub OpenTableAlvitor()
        ' Errors during the prompts are skipped so that a cancelled or empty answer just ends the
        ' procedure.
        On Error Resume Next
        Dim bas As DAO.Database
        Dim ms, rsmast, grp, rsitem, item As DAO.Recordset
        Dim ms1, sn, sn1, sn2, sn3, name, firstpno As Object
        Dim place, a2, a3, big, d2, item1, package1, rsname As Object
        Dim rsimast, rsstock, rsfamas, rspgroup As Object
        Dim ans, Opening, esale, pq, mq, sq As Object
        ' A fixed-length string of 4 cuts a longer group code, or pads a shorter one with spaces,
        ' before it is matched against imast.igroup.
        Dim pno As New VB.Compatibility.VB6.FixedLengthString(4)
        ' vbDefaultButton2 makes No the default, so pressing Enter cancels the conversion.
        ans = MsgBox("Convert Data ? ", vbYesNo + vbDefaultButton2 + vbInformation)
        If ans = vbNo Then Exit Sub
        rsname = InputBox("Enter Directory Name", "")
        If rsname = "" Then Exit Sub

        ' The folder is opened as a FoxPro 2.5 database, and each .dbf file in it reads as a table
        ' of the same name.
        ' A folder that can't be opened, or that lacks imast or pgroup, stops the conversion at
        ' Err_Handler.
        On Error GoTo Err_Handler
        bas = DAODBEngine_definst.Workspaces(0).OpenDatabase(rsname, False, False, "foxpro 2.5;")
        rsimast = "imast"
        rsstock = "stock"
        rsfamas = "famas"
        rspgroup = "pgroup"
        rsmast = bas.OpenRecordset(rsimast, DAO.RecordsetTypeEnum.dbOpenDynaset)
        grp = bas.OpenRecordset("pgroup", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' From here on, any failing statement is skipped and execution moves to the next one, so
        ' errors in the later passes never reach Err_Handler.
        On Error Resume Next
        ' sn1 is the next free product number; firstpno keeps the first one so the stock pass can
        ' pick out only the products added in this run.
        mytemp = db.OpenRecordset("select max(product.pno1) as sn from " & FILE & ".product ", DAO.RecordsetTypeEnum.dbOpenDynaset)
        If IsDBNull(mytemp.Fields("sn").Value) Then
            sn1 = 1
        Else
            sn1 = mytemp.Fields("sn").Value + 1
        End If
        firstpno = sn1
        sn = 1
        ms = db.OpenRecordset("Select max(group.gno) As sn from " & FILE & ".group ", DAO.RecordsetTypeEnum.dbOpenDynaset)
        If IsDBNull(ms.Fields("sn").Value) Then
            sn3 = 1
        Else
            sn3 = ms.Fields("sn").Value + 1
        End If
        ' Every converted product is given the group name GENERAL, so that group is added first
        ' under the next free gno.
        Mytable7.AddNew()
        Mytable7.Fields("gno").Value = sn3
        Mytable7.Fields("groupname").Value = "GENERAL"
        Mytable7.Update()
        Wait.Show()
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Maximum = 100
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."
        If grp.RecordCount > 0 Then
            grp.MoveFirst()
            ' Record codes for groups start after 11 when Mytable3 is empty; otherwise they
            ' continue from the highest party.pcode, so a maximum of 40 makes the first group 41.
            sn2 = 11
            If Mytable3.RecordCount > 0 Then
                ms1 = db.OpenRecordset("Select max(party.pcode) As ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(ms1.Fields("ptot").Value) Then
                    sn2 = ms1.Fields("ptot").Value
                Else
                    sn2 = 11
                End If
            End If
            Do While grp.EOF = False
                Wait.ProgressBar1.Value = grp.PercentPosition
                Mytable3.AddNew()
                sn2 = sn2 + 1
                Mytable3.Fields("pcode").Value = sn2
                Mytable3.Fields("accounttype").Value = 2
                Mytable3.Fields("pname").Value = grp.Fields("p_name").Value
                name = grp.Fields("p_name").Value
                pno.Value = grp.Fields("p_group").Value
                Mytable3.Update()
                ' The quote doubling lets codes containing an apostrophe be matched without
                ' breaking the SQL literal.
                rsitem = bas.OpenRecordset("Select " + rsimast + ".* from " + rsimast + "  where  igroup = '" + Replace(pno.Value, "'", "''") + "'", DAO.RecordsetTypeEnum.dbOpenDynaset)
                If rsitem.RecordCount > 0 Then rsitem.MoveFirst()
                Do While rsitem.EOF = False
                    Mytable8.AddNew()
                    Mytable8.Fields("pno1").Value = sn1
                    Mytable8.Fields("pno").Value = rsitem.Fields("item").Value
                    ' company takes the pcode just given to this group's record, which ties each
                    ' product to its group.
                    Mytable8.Fields("company").Value = sn2
                    Mytable8.Fields("pname").Value = rsitem.Fields("iname").Value
                    Mytable8.Fields("saletax").Value = "STP"
                    Mytable8.Fields("purchasetax").Value = "PTP"
                    Mytable8.Fields("groupname").Value = "GENERAL"
                    ' Packing is split at the first X (case-insensitive through UCase), or else at
                    ' the first *. For example, "10X15" gives pack1 10 and pack2 15. Text with
                    ' neither sign gives pack1 1 and pack2 Val of the whole text. Because Val
                    ' reads only leading digits, a non-numeric part becomes 0.
                    package1 = rsitem.Fields("packing").Value
                    package1 = UCase(package1)
                    big = InStr(package1, "X")
                    If big = 0 Then
                        big = InStr(package1, "*")
                        If big = 0 Then
                            a2 = Val(1)
                            a3 = Val(package1)
                        Else
                            d2 = Len(LTrim(RTrim(package1)))
                            a2 = Val(Mid(package1, 1, big - 1))
                            a3 = Val(Mid(package1, big + 1, d2))
                        End If
                    Else
                        d2 = Len(LTrim(RTrim(package1)))
                        a2 = Val(Mid(package1, 1, big - 1))
                        a3 = Val(Mid(package1, big + 1, d2))
                    End If
                    Mytable8.Fields("pack1").Value = a2
                    Mytable8.Fields("pack2").Value = a3
                    Mytable8.Fields("mfg").Value = name
                    Mytable8.Update()
                    sn1 = sn1 + 1
                    sn = sn + 1
                    rsitem.MoveNext()
                Loop
                rsitem.Close()
                grp.MoveNext()
            Loop
        End If
        Wait.Hide()
        MsgBox("Product Completed")


        Wait.Show()
        Wait.ProgressBar1.Minimum = 0
        Wait.ProgressBar1.Maximum = 100
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."

        ' sn1 is reused here as the quoted dBASE IV connect string. Through IN, it lets a query
        ' run on db read imast and stock straight from the source folder. From this point it no
        ' longer holds a product number.
        sn1 = Chr(34) + rsname + Chr(34) + " " + Chr(34) + "dBASE IV;" + Chr(34)
        Dim itemno As New VB.Compatibility.VB6.FixedLengthString(5)
        ' This selects only the products added above whose name matches a source item that has at
        ' least one stock row.
        item = db.OpenRecordset("select product.* from " & FILE & ".product where product.pno1 >= " & firstpno & " and pname in (select " + rsimast + ".iname  from " + rsimast + " IN " + sn1 + " where item in (select " + rsstock + ".item from " + rsstock + " in " + sn1 + "))")
        ' On an empty result MoveFirst fails and is skipped, EOF is already true, and the loop
        ' does not run.
        item.MoveFirst()
        Do While item.EOF = 0
            Wait.ProgressBar1.Value = item.PercentPosition
            ' The middle number shows place as left by the previous product, which is that
            ' product's batch count.
            Wait.Command1.Text = item.Fields("pno1").Value & "   " & place & "   " & item.RecordCount
            ' Product codes are padded or cut to 5 characters before being matched against
            ' stock.item.
            itemno.Value = item.Fields("pno").Value
            Opening = 0
            item1 = bas.OpenRecordset("select " + rsstock + ".* from " + rsstock + " where  item = '" + Replace(itemno.Value, "'", "''") + "'", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If item1.RecordCount > 0 Then
                item1.MoveFirst()
                ' place numbers each product's batches 0, 1, 2 and is stored as pno2.
                place = 0
                Do While item1.EOF = False
                    sq = 0
                    mq = 0
                    pq = 0
                    esale = 0
                    ' Null quantities count as zero, so one missing column does not blank the
                    ' whole total.
                    If Not IsDBNull(item1.Fields("oqnty").Value) Then sq = item1.Fields("oqnty").Value
                    If Not IsDBNull(item1.Fields("qnty").Value) Then mq = item1.Fields("qnty").Value
                    If Not IsDBNull(item1.Fields("free").Value) Then pq = item1.Fields("free").Value
                    If Not IsDBNull(item1.Fields("sqnty").Value) Then esale = item1.Fields("sqnty").Value
                    Mytable2.AddNew()
                    Mytable2.Fields("pno1").Value = item.Fields("pno1").Value
                    Mytable2.Fields("pno2").Value = place
                    Mytable2.Fields("batchno").Value = item1.Fields("batch").Value
                    Mytable2.Fields("expdate").Value = item1.Fields("bat_exp").Value
                    ' Mytable2 counts free goods in its quantity: oqnty 10, qnty 5, free 2 and
                    ' sqnty 4 give 13.
                    Mytable2.Fields("quantity").Value = Mytable2.Fields("quantity").Value + ((sq + mq + pq) - esale)
                    Mytable2.Fields("Purchaserate").Value = item1.Fields("prate").Value
                    Mytable2.Fields("mrp").Value = item1.Fields("srate1").Value
                    Mytable2.Fields("salerate").Value = item1.Fields("srate2").Value
                    Mytable2.Fields("instrate").Value = item1.Fields("srate2").Value
                    Mytable2.Fields("traderate").Value = item1.Fields("srate3").Value
                    Mytable2.Fields("netrate").Value = item1.Fields("prate").Value
                    Mytable2.Update()
                    Mytable319.AddNew()
                    Mytable319.Fields("pno1").Value = item.Fields("pno1").Value
                    Mytable319.Fields("batchno").Value = item1.Fields("batch").Value
                    Mytable319.Fields("expdate").Value = item1.Fields("bat_exp").Value
                    ' Mytable319 keeps free goods apart, so the same row gives quantity 11 and
                    ' quantityfree 2.
                    Mytable319.Fields("quantity").Value = (Mytable319.Fields("quantity").Value + sq + mq) - esale
                    Mytable319.Fields("quantityfree").Value = Mytable319.Fields("quantityfree").Value + pq
                    Mytable319.Fields("Purchaserate").Value = item1.Fields("prate").Value
                    Mytable319.Fields("mrp").Value = item1.Fields("srate1").Value
                    Mytable319.Fields("salerate").Value = item1.Fields("srate2").Value
                    Mytable319.Fields("instrate").Value = item1.Fields("srate2").Value
                    Mytable319.Fields("traderate").Value = item1.Fields("srate3").Value
                    Mytable319.Fields("netrate").Value = item1.Fields("prate").Value
                    ' Every opening batch is dated from Mytable1000's yearfrom, read from whatever
                    ' row that table is positioned on.
                    Mytable319.Fields("openingdate").Value = Mytable1000.Fields("yearfrom").Value
                    Mytable319.Update()
                    Opening = 1
                    item1.MoveNext()
                    place = place + 1
                Loop
            End If
            item1.Close()
            ' Only products that received at least one batch are marked as having opening stock.
            If Opening = 1 Then
                item.Edit()
                item.Fields("opening").Value = True
                item.Update()
            End If
            Mytable8.MoveNext()
            item.MoveNext()
        Loop
        MsgBox("Stock Completed")
        Wait.Hide()

        ' The highest pcode is read again because the group pass has added records since the first
        ' read.
        sn2 = 11
        If Mytable3.RecordCount > 0 Then
            ms1 = db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If Not IsDBNull(ms1.Fields("ptot").Value) Then
                sn2 = ms1.Fields("ptot").Value
            Else
                sn2 = 11
            End If
        End If
        Dim rsfamas1 As DAO.Recordset
        Dim pcode As New VB.Compatibility.VB6.FixedLengthString(5)
        ' The typed code is padded or cut to 5 characters, and both it and d_sub_no are trimmed
        ' before they are compared. A blank answer skips the party pass.
        pcode.Value = InputBox("Enter Customer No.", "")
        If Trim(pcode.Value) <> "" Then
            rsfamas1 = bas.OpenRecordset("select " + rsfamas + ".* from " + rsfamas + " where ltrim(rtrim(d_sub_no)) = '" + Replace(LTrim(RTrim(pcode.Value)), "'", "''") + "'", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If rsfamas1.RecordCount > 0 Then
                rsfamas1.MoveFirst()
                Do While rsfamas1.EOF = 0
                    Mytable3.AddNew()
                    sn2 = sn2 + 1
                    Mytable3.Fields("pcode").Value = sn2
                    Mytable3.Fields("accounttype").Value = 1
                    Mytable3.Fields("pname").Value = rsfamas1.Fields("subname").Value
                    Mytable3.Fields("status").Value = "Continue"
                    Mytable3.Fields("address1").Value = rsfamas1.Fields("cad1").Value
                    Mytable3.Fields("address2").Value = rsfamas1.Fields("cad2").Value
                    ' city is taken from the second address line, trimmed and cut to its first 20
                    ' characters.
                    Mytable3.Fields("city").Value = Mid(LTrim(RTrim(rsfamas1.Fields("cad2").Value)), 1, 20)
                    Mytable3.Fields("phone1").Value = rsfamas1.Fields("phone").Value
                    Mytable3.Fields("dlno").Value = rsfamas1.Fields("dl1").Value + " /" + rsfamas1.Fields("dl2").Value
                    Mytable3.Fields("cstno").Value = rsfamas1.Fields("cstno").Value
                    Mytable3.Fields("bstno").Value = rsfamas1.Fields("uptt").Value
                    Mytable3.Fields("bname").Value = rsfamas1.Fields("bank").Value
                    Mytable3.Fields("transport").Value = rsfamas1.Fields("transport").Value
                    Mytable3.Fields("creditdays").Value = rsfamas1.Fields("sight").Value
                    Mytable3.Fields("billingon").Value = "salerate"
                    Mytable3.Update()
                    rsfamas1.MoveNext()
                Loop
            End If
            MsgBox("Party Completed")
        End If

        ' bas is closed only on this path. When an early error jumps to Err_Handler, the handler
        ' just shows the message.
        Mytable7.Index = "group1"
        bas.Close()

        Exit Sub
Err_Handler:
        MsgBox(Err.Description)
    End Sub
End Module
