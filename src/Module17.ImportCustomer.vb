' Imports customer rows from a FoxPro 2.5 directory into the party recordset Mytable3, giving each
' new row the next party code. ImportCustomer asks for confirmation, a directory, a table prefix
' and a customer number, then copies each matching customer's fields into a new party row.
' Mytable7 is switched to the "group2" index for the run and back to "group1" on every exit
' through Done_.
Partial Module Module17


    Public Sub ImportCustomer()
        On Error GoTo Err_
        Dim pprice, auto, sr, reply, dirName As Object
        Dim productname, batchtable, petable, petable1 As Object
        Dim dbs As DAO.Database, fs As String, rs As DAO.Recordset
        ' DefaultButton2 makes No the default, so pressing Enter cancels before anything is opened
        ' or changed.
        reply = MsgBox("Convert Customer ? ", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If reply = MsgBoxResult.No Then Exit Sub
        Mytable7.Index = "group2"
        dirName = InputBox("Enter Directory Name")
        ' The directory is opened through DAO in shared, writable mode with the FoxPro 2.5 connect
        ' string.
        dbs = DAODBEngine_definst.Workspaces(0).OpenDatabase(dirName, False, False, "foxpro 2.5;")
        fs = InputBox("Enter Prefix")
        productname = fs & "product"
        batchtable = fs & "batch"
        petable = "customer"
        petable1 = fs & "group"
        ' The code seed is the current maximum party.pcode, or 11 if Mytable3 is empty or the
        ' maximum is null. Each row adds 1 before use, so a maximum of 40 gives 41, 42 and so on,
        ' while an empty table starts at 12.
        auto = 11
        If Mytable3.RecordCount > 0 Then
            pprice = db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If Not IsDBNull(pprice.Fields("ptot").Value) Then
                auto = pprice.Fields("ptot").Value
            Else
                auto = 11
            End If
        End If
        sr = InputBox("Enter Customer No.")
        ' An empty entry, or pressing Cancel, skips the import but still runs the cleanup at
        ' Done_.
        If sr <> "" Then
            ' The entered number is inserted directly into the SQL text, and matching rows come
            ' back in customer-name order.
            rs = dbs.OpenRecordset("select " & petable & ".* from " & petable & " where cuscisno = " & LTrim(RTrim(Str(sr))) & " order by cuname", DAO.RecordsetTypeEnum.dbOpenDynaset)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                ' A failing field in one customer row is skipped; the other rows are still imported.
                On Error Resume Next
                Do While Not rs.EOF
                    Mytable3.AddNew()
                    auto = auto + 1
                    ' Account type 1, status "Continue" and billing on "salerate" are fixed for
                    ' every imported row.
                    Mytable3.Fields("pcode").Value = auto
                    Mytable3.Fields("accounttype").Value = 1
                    Mytable3.Fields("pname").Value = rs.Fields("cuname").Value
                    Mytable3.Fields("status").Value = "Continue"
                    Mytable3.Fields("address1").Value = rs.Fields("cuaddress1").Value
                    Mytable3.Fields("address2").Value = rs.Fields("cuaddress2").Value
                    Mytable3.Fields("city").Value = LTrim(RTrim(rs.Fields("custation").Value))
                    Mytable3.Fields("contactperson").Value = rs.Fields("cuperson").Value
                    Mytable3.Fields("pincode").Value = rs.Fields("cupincode").Value
                    Mytable3.Fields("phone1").Value = rs.Fields("cuphone").Value
                    Mytable3.Fields("dlno").Value = rs.Fields("cudlno").Value
                    Mytable3.Fields("cstno").Value = rs.Fields("cucstno").Value
                    Mytable3.Fields("bstno").Value = rs.Fields("custno").Value
                    Mytable3.Fields("bname").Value = rs.Fields("cubank").Value
                    Mytable3.Fields("transport").Value = rs.Fields("cutrans").Value
                    Mytable3.Fields("creditdays").Value = rs.Fields("cucreditdy").Value
                    Mytable3.Fields("creditlimit").Value = rs.Fields("cucrlimit").Value
                    Mytable3.Fields("billingon").Value = "salerate"
                    Mytable3.Update()
                    rs.MoveNext()
                Loop
                On Error GoTo Err_
            End If
            MsgBox("Party Completed")
        End If
Done_:
        ' Cleanup ignores errors, so closing objects that were never opened does not jump back
        ' into Err_.
        On Error Resume Next
        If Not rs Is Nothing Then rs.Close()
        If Not dbs Is Nothing Then dbs.Close()
        Mytable7.Index = "group1"
        Exit Sub

Err_:
        MsgBox(Err.Description)
        ' Resume Done_ clears the error and runs the cleanup, so the index is reset even after a
        ' failure.
        Resume Done_
    End Sub


End Module
