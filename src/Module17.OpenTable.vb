' Converts data from a FoxPro directory into the application's tables in three phases, each ending
' in a message box. Group rows become parties and their products become product rows, numbered on
' from the current highest pno1. Source batches then become batch and opening-stock rows for those
' new products, and finally customers with a chosen number become parties. The counters A and pnos
' carry numbering through the loops, and firstpno links phase two to the rows phase one added.
' Mytable7 is switched to the group2 index for its Seek calls and set back to group1 at the end.
Imports PmsPatch.ModuleGlobalMain

Partial Module Module17

    ''' <summary>
    ''' Runs only after the user answers Yes, then asks in turn for the source directory, a
    ''' table-name prefix and a company code, and later for a customer number. The prefix goes
    ''' before the product, batch and group names but not before customer, and the group recordset
    ''' is opened by the literal name group. Under On Error Resume Next a failing statement is
    ''' skipped and the run continues with the next one. The Wait form shows progress from each
    ''' source recordset's PercentPosition.
    ''' </summary>
    Public Sub OpenTable()
10:     On Error Resume Next

        ' These untyped variables are shared across phases. A is the next pno1 in phase one and
        ' becomes the connect string in phase two. pnos is the last party code used, rs is the
        ' zero-based batch index written to pno2, and n flags that a product got a batch. p20 and
        ' p2 hold the packing split on the first X or *: 10X15 gives 10 and 15, 2*5 gives 2 and 5,
        ' and a plain 100 gives 1 and 100.
        Dim msg, n, j, Q, x, ds, rs, ms, ks, mnos, pnos, bhnos, dc, mfr, p1, p2, pr, nitem, cbhno, ind, mnos1, gno, p20, firstpno

13:     msg = MsgBox("Convert Data ? ", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)

16:     If msg = vbNo Then

19:         Exit Sub

        End If

23:     Mytable7.Index = "group2"

33:     Dim dbase As DAO.Database, gs As DAO.Recordset, gd As DAO.Recordset, prefix As String, Product, Batch, Customer, Group, A, Dirname

38:     Dirname = InputBox("Enter Directory Name")

43:     dbase = DAODBEngine_definst.Workspaces(0).OpenDatabase(Dirname, False, False, "foxpro 2.5;")

48:     prefix = InputBox("Enter Prefix")

50:     Product = prefix & "product"

51:     Batch = prefix & "batch"

52:     Customer = "customer"

53:     Group = prefix & "group"

45:     gs = dbase.OpenRecordset(Product, DAO.RecordsetTypeEnum.dbOpenDynaset)

46:     gd = dbase.OpenRecordset("group", DAO.RecordsetTypeEnum.dbOpenDynaset)

55:     mytemp = db.OpenRecordset("select max(product.pno1) as sn from " & FILE & ".product ", DAO.RecordsetTypeEnum.dbOpenDynaset)
56:     If IsDBNull(mytemp.Fields("sn").Value) Then

58:         A = 1

        Else

62:         A = mytemp.Fields("sn").Value + 1

        End If
        ' firstpno keeps the first pno1 this run assigns, before A is stepped for each product.
        ' Phase two selects only product rows with pno1 at or above it, so rows from earlier runs
        ' get no batches. For example, if the highest existing pno1 is 40, A and firstpno start at
        ' 41 and three matched products take 41, 42 and 43. An empty product table starts at 1.
        firstpno = A

66:     Dim cocode

68:     cocode = InputBox("Enter Company Code No.")

70:     mnos = 1

72:     Wait.Show()
73:     Wait.ProgressBar1.Minimum = 0
74:     Wait.ProgressBar1.Maximum = 100
75:     Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."

        ' gpcode holds the gpname of the group row being processed and is written as mfg on each
        ' of its products, while the match itself compares PDGPCODE with the group's gpcode field,
        ' ignoring case. The PDGPCODE value also becomes groupname. When Mytable7 has no match, it
        ' adds a group row with gno one above the current maximum, or 1 if there is none. The same
        ' value prefixes pno: code AB with A at 7 gives AB0007.
        Dim gpcode

77:     If gd.RecordCount > 0 Then

79:         gd.MoveFirst()

        ' pnos starts at 11 and is replaced by the highest party pcode when the party table
        ' already has rows. Each group then takes the next code before its products, which store
        ' it as company. So with parties up to 25, the first group gets 26 and the second 27, and
        ' with no parties the first gets 12. Phase three repeats this lookup, so customer codes
        ' follow on from the groups' codes.
        pnos = 11

81:         If Mytable3.RecordCount > 0 Then

84:             Dim gsz

86:             gsz = db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)

88:             If Not IsDBNull(gsz.Fields("ptot").Value) Then

90:                 pnos = gsz.Fields("ptot").Value

            Else

95:                 pnos = 11

            End If

        End If

106:         Do While Not gd.EOF

108:             Wait.ProgressBar1.Value = CInt(gd.PercentPosition)

120:             Mytable3.AddNew()
121:             pnos = pnos + 1
122:             Mytable3.Fields("pcode").Value = pnos
123:             Mytable3.Fields("accounttype").Value = 2
124:             Mytable3.Fields("pname").Value = gd.Fields("gpname").Value

126:             gpcode = gd.Fields("gpname").Value

128:             Mytable3.Update()

134:             If gs.RecordCount > 0 Then

136:                 gs.MoveFirst()

            End If

140:             Do While Not gs.EOF

145:                 If UCase(gs.Fields("PDGPCODE").Value) = UCase(gd.Fields("gpcode").Value) Then

151:                     Mytable8.AddNew()
152:                     Mytable8.Fields("pno1").Value = A
153:                     Mytable8.Fields("company").Value = pnos

155:                     For j = 0 To gs.Fields.Count - 1

168:                         If UCase(gs.Fields(j).Name) = "PDNAME" Then

170:                             Mytable8.Fields("pname").Value = gs.Fields(j).Value

                        Else

174:                             If UCase(gs.Fields(j).Name) = "PDSTXSEQNO" Then

176:                                 Mytable8.Fields("saletax").Value = gs.Fields(j).Value

                            Else

180:                                 If UCase(gs.Fields(j).Name) = "PDPTXSEQNO" Then

182:                                     Mytable8.Fields("purchasetax").Value = gs.Fields(j).Value

                                Else

186:                                     If UCase(gs.Fields(j).Name) = "PDGPCODE" Then

188:                                         Mytable8.Fields("groupname").Value = gs.Fields(j).Value

191:                                         Mytable7.Seek("=", gs.Fields(j).Value)

193:                                         If Mytable7.NoMatch = True Then

196:                                             Dim grp

198:                                             grp = db.OpenRecordset("select max(group.gno) as gno from " & FILE & ".group", DAO.RecordsetTypeEnum.dbOpenDynaset)

200:                                             If IsDBNull(grp.Fields("gno").Value) Then

202:                                                 gno = 1

                                            Else

206:                                                 gno = grp.Fields("gno").Value + 1

                                            End If

212:                                             Mytable7.AddNew()
213:                                             Mytable7.Fields("gno").Value = gno
214:                                             Mytable7.Fields("groupname").Value = gs.Fields(j).Value

216:                                             Mytable7.Update()

                                        End If

221:                                         ds = gs.Fields(j).Value + Format(LTrim(Str$(A)), "0000")

223:                                         Mytable8.Fields("pno").Value = ds

                                    End If

                                End If

                            End If

                        End If

235:                         x = gs.Fields("pdpacking").Value

237:                         x = UCase(x)

239:                         p1 = InStr(x, "X")

241:                         If p1 = 0 Then

243:                             p1 = InStr(x, "*")

245:                             If p1 = 0 Then

247:                                 p20 = Val(1)

249:                                 p2 = Val(x)

                            Else

253:                                 q = Len(LTrim$(RTrim$(x)))

255:                                 p20 = Val(Mid$(x, 1, p1 - 1))

257:                                 p2 = Val(Mid$(x, p1 + 1, q))

                            End If

                        Else

263:                             q = Len(LTrim$(RTrim$(x)))

265:                             p20 = Val(Mid$(x, 1, p1 - 1))

267:                             p2 = Val(Mid$(x, p1 + 1, q))

                        End If

271:                         Mytable8.Fields("pack1").Value = p20

273:                         Mytable8.Fields("pack2").Value = p2

275:                         Mytable8.Fields("mfg").Value = gpcode

283:                         Mytable3.Seek("=", cocode)

                    Next

285:                     Mytable8.Update()

290:                     A = A + 1

292:                     mnos = mnos + 1

                End If

296:                 gs.MoveNext()

            Loop

300:             gd.MoveNext()

        Loop

    End If

314:     Wait.Hide()

318:     MsgBox("Product Completed")

322:     Wait.Show()
323:     Wait.ProgressBar1.Minimum = 0
324:     Wait.ProgressBar1.Maximum = 100
325:     Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."

        ' Phase two uses gs1 and gd1. gs1 holds the products added above whose name matches a
        ' source product that has at least one batch row; the source tables are reached through an IN
        ' clause with a quoted dBASE IV connect string, which replaces A's earlier role as the
        ' product counter. Batches are joined by product name, not code, so every source code
        ' sharing that name puts its batches under one pno1; single quotes in the name are doubled
        ' before it goes into the SQL text. For each product, pno2 counts batches from 0 in source
        ' order. The stock quantity is current plus free quantity, for example 100 and 10 give
        ' 110, while the opening-stock row keeps them apart and dates them from yearfrom. The
        ' opening flag is set only when at least one batch was written.
        Dim gs1 As DAO.Recordset, gd1

327:     A = Chr(34) + Dirname + Chr(34) + " " + Chr(34) + "dBASE IV;" + Chr(34)

329:     gs1 = db.OpenRecordset("select product.* from " & FILE & ".product where product.pno1 >= " & firstpno & " and pname in (select " + Product + ".pdname  from " + Product + " IN " + A + " where pdcode in (select " + Batch + ".bhpdcode from " + Batch + " in " + A + "))")

331:     gs1.MoveFirst()

333:     Do While Not gs1.EOF

335:         Wait.ProgressBar1.Value = CInt(gs1.PercentPosition)
336:         Wait.Command1.Text = gs1.Fields("pno1").Value & "   " & rs & "   " & gs1.RecordCount
337:         nitem = gs1.Fields("pname").Value
338:         n = 0

384:         gd1 = dbase.OpenRecordset("select " + Batch + ".* from " + Batch + " where bhpdcode in (select " + Product + ".pdcode as pcode from " + Product + " where pdname = '" + Replace(LTrim$(nitem), "'", "''") + "' order by pdcode)", DAO.RecordsetTypeEnum.dbOpenDynaset)

386:         If gd1.RecordCount > 0 Then

388:             gd1.MoveFirst()

390:             rs = 0

392:             Do While gd1.EOF = False

437:                 Mytable2.AddNew()
438:                 Mytable2.Fields("pno1").Value = gs1.Fields("pno1").Value
439:                 Mytable2.Fields("pno2").Value = rs
440:                 Mytable2.Fields("batchno").Value = gd1.Fields("bhno").Value
441:                 Mytable2.Fields("expdate").Value = gd1.Fields("bhexpiry").Value
442:                 Mytable2.Fields("quantity").Value = Mytable2.Fields("quantity").Value + gd1.Fields("bhcurqty").Value + gd1.Fields("bhcurfrqty").Value

444:                 Mytable2.Fields("Purchaserate").Value = gd1.Fields("bhpprice").Value
445:                 Mytable2.Fields("mrp").Value = gd1.Fields("bhmrp").Value
446:                 Mytable2.Fields("salerate").Value = gd1.Fields("bhsprice").Value
447:                 Mytable2.Fields("instrate").Value = gd1.Fields("bhiprice").Value
448:                 Mytable2.Fields("traderate").Value = gd1.Fields("bhtprice").Value
449:                 Mytable2.Fields("netrate").Value = gd1.Fields("bhnprice").Value
450:                 Mytable2.Update()

452:                 Mytable319.AddNew()
453:                 Mytable319.Fields("pno1").Value = gs1.Fields("pno1").Value
454:                 Mytable319.Fields("batchno").Value = gd1.Fields("bhno").Value
455:                 Mytable319.Fields("expdate").Value = gd1.Fields("bhexpiry").Value

457:                 Mytable319.Fields("quantity").Value = Mytable319.Fields("quantity").Value + gd1.Fields("bhcurqty").Value
458:                 Mytable319.Fields("quantityfree").Value = Mytable319.Fields("quantityfree").Value + gd1.Fields("bhcurfrqty").Value
459:                 Mytable319.Fields("Purchaserate").Value = gd1.Fields("bhpprice").Value
460:                 Mytable319.Fields("mrp").Value = gd1.Fields("bhmrp").Value
461:                 Mytable319.Fields("salerate").Value = gd1.Fields("bhsprice").Value
462:                 Mytable319.Fields("instrate").Value = gd1.Fields("bhiprice").Value
463:                 Mytable319.Fields("traderate").Value = gd1.Fields("bhtprice").Value
464:                 Mytable319.Fields("netrate").Value = gd1.Fields("bhnprice").Value

466:                 Mytable319.Fields("openingdate").Value = Mytable1000.Fields("yearfrom").Value

468:                 Mytable319.Update()

470:                 n = 1

472:                 gd1.MoveNext()

474:                 rs = rs + 1

            Loop

        End If

        ' The batch recordset is reopened for every product with that product's name in its
        ' filter, so it is closed at the end of each pass, whether or not it held any rows.
        gd1.Close()

494:         If n = 1 Then

496:             gs1.Edit()

498:             gs1.Fields("opening").Value = True

500:             gs1.Update()

        End If

504:         Mytable8.MoveNext()

508:         gs1.MoveNext()

    Loop

520:     MsgBox("Stock Completed")

522:     Wait.Hide()

524:     pnos = 11

526:     If Mytable3.RecordCount > 0 Then

528:         Dim gsz

530:         gsz = db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party", DAO.RecordsetTypeEnum.dbOpenDynaset)

532:         If Not IsDBNull(gsz.Fields("ptot").Value) Then

534:             pnos = gsz.Fields("ptot").Value

        Else

539:             pnos = 11

        End If

    End If

546:     Dim X1 As Object, gd2 As DAO.Recordset

548:     X1 = InputBox("Enter Customer No.")

550:     If X1 <> "" Then

556:         gd2 = dbase.OpenRecordset("select " + Customer + ".* from " + Customer + " where cuscisno = " + LTrim$(RTrim$(Str$(X1))) + " order by cuname", DAO.RecordsetTypeEnum.dbOpenDynaset)

558:         If gd2.RecordCount > 0 Then

560:             gd2.MoveFirst()

562:             Do While gd2.EOF = False

570:                 Mytable3.AddNew()

572:                 pnos = pnos + 1
573:                 Mytable3.Fields("pcode").Value = pnos
574:                 Mytable3.Fields("accounttype").Value = 1
575:                 Mytable3.Fields("pname").Value = gd2.Fields("cuname").Value
576:                 Mytable3.Fields("status").Value = "Continue"
577:                 Mytable3.Fields("address1").Value = gd2.Fields("cuaddress1").Value
578:                 Mytable3.Fields("address2").Value = gd2.Fields("cuaddress2").Value
579:                 Mytable3.Fields("city").Value = LTrim$(RTrim$(gd2.Fields("custation").Value))
580:                 Mytable3.Fields("contactperson").Value = gd2.Fields("cuperson").Value
581:                 Mytable3.Fields("pincode").Value = gd2.Fields("cupincode").Value
582:                 Mytable3.Fields("phone1").Value = gd2.Fields("cuphone").Value
583:                 Mytable3.Fields("dlno").Value = gd2.Fields("cudlno").Value
584:                 Mytable3.Fields("cstno").Value = gd2.Fields("cucstno").Value
585:                 Mytable3.Fields("bstno").Value = gd2.Fields("custno").Value
586:                 Mytable3.Fields("bname").Value = gd2.Fields("cubank").Value
587:                 Mytable3.Fields("transport").Value = gd2.Fields("cutrans").Value
588:                 Mytable3.Fields("creditdays").Value = gd2.Fields("cucreditdy").Value
589:                 Mytable3.Fields("creditlimit").Value = gd2.Fields("cucrlimit").Value
590:                 Mytable3.Fields("billingon").Value = "salerate"
591:                 Mytable3.Update()

593:                 gd2.MoveNext()

            Loop

        End If

        ' Closes the customer recordset only on the path where a customer number was entered. An
        ' empty answer skips the whole party import and its message box without opening gd2.
        gd2.Close()

597:         MsgBox("Party Completed")

    End If

    ' The source product and group recordsets stay open through all three phases and are closed
    ' only here, after phase three, ahead of the database that opened them.
    gs.Close()
    ' Closed next, again before the database it was opened from.
    gd.Close()
    ' The source database closes last, after the recordsets opened on it have been closed.
    dbase.Close()

601:     Mytable7.Index = "group1"

619:     Exit Sub

626:     MsgBox(Err.Description)
        ' After showing the current error's description, Resume Next continues at the statement
        ' following the one that raised it.
        Resume Next

    End Sub

End Module
