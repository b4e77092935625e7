Imports System.IO
Imports Ionic.Zip
Partial Module clsConvert

    ''' <summary>
    ''' Exports one period for one stockist: customers (C), products (P), sales and sales returns
    ''' (S), sales with product and company detail (M), and a stock summary (Sas). Each is written
    ''' as pipe-separated text and as JSON into WArea, and the text files are then zipped.
    ''' </summary>
    Public Sub OpenTableIMS_DtOleDbAll_G09082019_1()
100:  On Error GoTo Err1
101:  Dim cpindex As String = WArea & "/operation/ImsError.txt"
102:  mpWriteToTextFile(cpindex, "IMS Started", 0)
      ' flg stays 0 unless the zip file exists after Save, and only that decides which completion
      ' message is shown.
      Dim flg As Integer
      ' u is the target typed by the user, and a blank entry falls back to WArea (u1). u2 is the
      ' full zip path. ".zip" is added unless the path already contains ".ZIP" in any letter case.
      Dim u, u1, u2 As String
107:  Dim rs28_4 As New DataTable
108:  Dim rs As New DataTable
109:  Dim rs1 As New DataTable
110:  Dim rs2 As New DataTable
111:  Dim rs3 As New DataTable
112:  Dim rs4 As New DataTable
116:  Dim rs8 As New DataTable
117:  Dim ss As String = String.Empty
118:  Dim ss1 As String = String.Empty
119:  Dim ss2 As String = String.Empty
120:  Dim ss3 As String = String.Empty
121:  Dim ss4 As String = String.Empty
122:  Dim ss5 As String = String.Empty
126:  Dim msg As MsgBoxResult
127:  msg = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
128:  If msg = vbNo Then
129:      Exit Sub
130:  End If
131:  cdt1 = Mytable1000_.Fields("yearfrom").Value
132:  cdt1 = cdt1.AddDays(-1)
133:  cdt2 = Mytable1000_.Fields("yearto").Value
134:  cdt2 = cdt2.AddDays(1)
135:  Dialog.ShowDialog()
136:  If cdt2 > "31/07/2020" Then
137:      Exit Sub
138:  End If
139:  Dim piw As String = WArea
140:  Dim stockist As String = ""
142:  If Mytable307_.RecordCount > 0 Then
143:      Mytable307_.MoveFirst()
144:      stockist = Mytable307_.Fields("batchno").Value
145:  End If
146:  stockist = InputBox("Enter Stockist Code", , stockist)
147:  If stockist = "" Then
148:      MessageBox.Show("stockist code can't be blank")
149:      Exit Sub
150:  End If
151:  stockist = Format(Val(stockist), "0000#")
154:  If Mytable307_.RecordCount > 0 Then
155:      Mytable307_.MoveLast()
156:  End If
157:  Mytable307_.AddNew()
158:  Mytable307_.Fields("batchno").Value = stockist
159:  Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
160:  Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
161:  Mytable307_.Update()
162:  Dim mmn As String = ""
163:  Dim mmn1 As String = ""
164:  Dim mmn2 As String = ""
165:  mmn = Format(cdt2, "dd")
166:  If mmn.Length < 2 Then
167:      mmn = "0" & mmn
168:  End If
169:  mmn1 = Format(cdt2, "MM")
170:  If mmn1.Length < 2 Then
171:      mmn1 = "0" & mmn1
172:  End If
173:  mmn2 = Format(cdt2, "yy")
174:  If mmn2.Length < 2 Then
175:      mmn2 = "0" & mmn2
176:  End If
177:  Dim Pfilename As String = "p" & stockist & mmn & mmn1 & mmn1
178:  Dim Sfilename As String = "s" & stockist & mmn & mmn1 & mmn1
179:  Dim cfilename As String = "c" & stockist & mmn & mmn1 & mmn1
180:  Dim mfilename As String = "m" & stockist & mmn & mmn1 & mmn1
181:  If System.IO.File.Exists(WArea & "\" & Pfilename & ".dbf") Then
182:      System.IO.File.Delete(WArea & "\" & Pfilename & ".dbf")
183:  End If
184:  If System.IO.File.Exists(WArea & "\" & Sfilename & ".dbf") Then
185:      System.IO.File.Delete(WArea & "\" & Sfilename & ".dbf")
186:  End If
187:  If System.IO.File.Exists(WArea & "\" & cfilename & ".dbf") Then
188:      System.IO.File.Delete(WArea & "\" & cfilename & ".dbf")
189:  End If
190:  If System.IO.File.Exists(WArea & "\" & mfilename & ".dbf") Then
191:      System.IO.File.Delete(WArea & "\" & mfilename & ".dbf")
192:  End If
193:  Dim fnm1 As String = ""
194:  Dim fnm2 As String = ""
195:  Dim fnm3 As String = ""
196:  Dim fnm7 As String = ""
197:  Dim fnm8 As String = CStr(True)
198:  fnm1 = "P" & stockist & mmn & mmn1 & mmn2 & ".txt"
199:  fnm2 = "S" & stockist & mmn & mmn1 & mmn2 & ".txt"
200:  fnm3 = "C" & stockist & mmn & mmn1 & mmn2 & ".txt"
201:  fnm7 = "M" & stockist & mmn & mmn1 & mmn2 & ".txt"
202:  fnm8 = "Sas" & stockist & mmn & mmn1 & mmn2 & ".txt"
203:  If System.IO.File.Exists(WArea & "\" & fnm1) Then
204:      System.IO.File.Delete(WArea & "\" & fnm1)
205:  End If
206:  If System.IO.File.Exists(WArea & "\" & fnm2) Then
207:      System.IO.File.Delete(WArea & "\" & fnm2)
208:  End If
209:  If System.IO.File.Exists(WArea & "\" & fnm3) Then
210:      System.IO.File.Delete(WArea & "\" & fnm3)
211:  End If
212:  If System.IO.File.Exists(WArea & "\" & fnm7) Then
213:      System.IO.File.Delete(WArea & "\" & fnm7)
214:  End If
215:  If System.IO.File.Exists(WArea & "\" & fnm8) Then
216:      System.IO.File.Delete(WArea & "\" & fnm8)
217:  End If
218:  Dim jsonfnm1 As String = ""
219:  Dim jsonfnm2 As String = ""
220:  Dim jsonfnm3 As String = ""
221:  Dim jsonfnm7 As String = ""
222:  Dim jsonfnm8 As String = CStr(True)
223:  jsonfnm1 = "P" & stockist & mmn & mmn1 & mmn2 & ".json"
224:  jsonfnm2 = "S" & stockist & mmn & mmn1 & mmn2 & ".json"
225:  jsonfnm3 = "C" & stockist & mmn & mmn1 & mmn2 & ".json"
226:  jsonfnm7 = "M" & stockist & mmn & mmn1 & mmn2 & ".json"
227:  jsonfnm8 = "Sas" & stockist & mmn & mmn1 & mmn2 & ".json"
228:  If System.IO.File.Exists(WArea & "\" & jsonfnm1) Then
229:      System.IO.File.Delete(WArea & "\" & jsonfnm1)
230:  End If
231:  If System.IO.File.Exists(WArea & "\" & jsonfnm2) Then
232:      System.IO.File.Delete(WArea & "\" & jsonfnm2)
233:  End If
234:  If System.IO.File.Exists(WArea & "\" & jsonfnm3) Then
235:      System.IO.File.Delete(WArea & "\" & jsonfnm3)
236:  End If
237:  If System.IO.File.Exists(WArea & "\" & jsonfnm7) Then
238:      System.IO.File.Delete(WArea & "\" & jsonfnm7)
239:  End If
240:  If System.IO.File.Exists(WArea & "\" & jsonfnm8) Then
241:      System.IO.File.Delete(WArea & "\" & jsonfnm8)
242:  End If
243:  Dim ipcheck, cp1 As Integer
244:  Dim ss9 As System.Text.StringBuilder = New System.Text.StringBuilder()
245:  Dim ss10 As System.Text.StringBuilder = New System.Text.StringBuilder()
246:  Dim ss11 As System.Text.StringBuilder = New System.Text.StringBuilder()
247:  Dim ss12 As System.Text.StringBuilder = New System.Text.StringBuilder()
248:  Dim ss13 As System.Text.StringBuilder = New System.Text.StringBuilder()
249:  Dim ss14 As System.Text.StringBuilder = New System.Text.StringBuilder()
251:  Dim ss15_f1, ss16_t1 As String
252:  ss15_f1 = "#" & Mid(CStr(cdt1), 4, 2) & "-" & Mid(CStr(cdt1), 1, 2) & "-" & Mid(CStr(cdt1), 7, 4) & "#"
253:  ss16_t1 = "#" & Mid(CStr(cdt2), 4, 2) & "-" & Mid(CStr(cdt2), 1, 2) & "-" & Mid(CStr(cdt2), 7, 4) & "#"
254:  Dim selpas As New OleDb.OleDbCommand
255:  Dim selprod As New OleDb.OleDbCommand
256:  Dim selsales As New OleDb.OleDbCommand
257:  Dim selsalesreturn As New OleDb.OleDbCommand
258:  Dim ss18 As String = ""
259:  Dim ss19 As String = ""
260:  Dim ss20 As String = ""
261:  Dim ss21 As String = ""
262:  selpas = New OleDb.OleDbCommand
263:  selprod = New OleDb.OleDbCommand
264:  selsales = New OleDb.OleDbCommand
265:  selsalesreturn = New OleDb.OleDbCommand
266:  Dim ds10 As String
267:  If Mytable1000_.RecordCount > 0 Then
268:      Mytable1000_.MoveFirst()
269:      ds10 = Mytable1000_.Fields("name").Value
270:  End If
271:  Dim arr(200) As Object
272:  arr(1) = "EXAMPLE CLIENT 001"
273:  arr(2) = "EXAMPLE CLIENT 002"
274:  arr(3) = "EXAMPLE CLIENT 003"
275:  arr(4) = "EXAMPLE CLIENT 004"
276:  arr(5) = "EXAMPLE CLIENT 005"
277:  arr(6) = "EXAMPLE CLIENT 006"
278:  arr(7) = "EXAMPLE CLIENT 007"
279:  arr(8) = "EXAMPLE CLIENT 008"
280:  arr(9) = "EXAMPLE CLIENT 009"
281:  arr(10) = "EXAMPLE CLIENT 010"
282:  arr(11) = "EXAMPLE CLIENT 011"
283:  arr(12) = "EXAMPLE CLIENT 012"
284:  arr(13) = "EXAMPLE CLIENT 013"
285:  arr(14) = "EXAMPLE CLIENT 014"
286:  arr(15) = "EXAMPLE CLIENT 015"
287:  arr(16) = "EXAMPLE CLIENT 016"
288:  arr(17) = "EXAMPLE CLIENT 017"
289:  arr(18) = "EXAMPLE CLIENT 018"
290:  arr(19) = "EXAMPLE CLIENT 019"
291:  arr(20) = "EXAMPLE CLIENT 020"
292:  arr(21) = "EXAMPLE CLIENT 021"
293:  arr(22) = "EXAMPLE CLIENT 022"
294:  arr(23) = "EXAMPLE CLIENT 023"
295:  arr(24) = "EXAMPLE CLIENT 024"
296:  arr(25) = "EXAMPLE CLIENT 025"
297:  arr(26) = "EXAMPLE CLIENT 026"
298:  arr(27) = "EXAMPLE CLIENT 027"
299:  arr(28) = "EXAMPLE CLIENT 028"
300:  arr(29) = "EXAMPLE CLIENT 029"
301:  arr(30) = "EXAMPLE CLIENT 030"
302:  arr(31) = "EXAMPLE CLIENT 031"
303:  arr(32) = "EXAMPLE CLIENT 032"
304:  arr(33) = "EXAMPLE CLIENT 033"
305:  arr(34) = "EXAMPLE CLIENT 034"
306:  arr(35) = "EXAMPLE CLIENT 035"
307:  arr(36) = "EXAMPLE CLIENT 036"
308:  arr(37) = "EXAMPLE CLIENT 037"
309:  arr(38) = "EXAMPLE CLIENT 038"
310:  arr(39) = "EXAMPLE CLIENT 039"
311:  arr(40) = "EXAMPLE CLIENT 040"
312:  arr(41) = "EXAMPLE CLIENT 041"
313:  arr(42) = "EXAMPLE CLIENT 042"
314:  arr(43) = "EXAMPLE CLIENT 043"
315:  arr(44) = "EXAMPLE CLIENT 044"
316:  arr(45) = "EXAMPLE CLIENT 045"
317:  arr(46) = "EXAMPLE CLIENT 046"
318:  arr(47) = "EXAMPLE CLIENT 047"
319:  arr(48) = "EXAMPLE CLIENT 048"
320:  arr(49) = "EXAMPLE CLIENT 049"
321:  arr(50) = "EXAMPLE CLIENT 050"
322:  arr(51) = "EXAMPLE CLIENT 051"
323:  arr(52) = "EXAMPLE CLIENT 052"
324:  arr(53) = "EXAMPLE CLIENT 053"
325:  arr(54) = "EXAMPLE CLIENT 054"
326:  arr(55) = "EXAMPLE CLIENT 055"
327:  arr(56) = "EXAMPLE CLIENT 056"
328:  arr(57) = "EXAMPLE CLIENT 057"
329:  arr(58) = "EXAMPLE CLIENT 058"
330:  arr(59) = "EXAMPLE CLIENT 059"
331:  arr(60) = "EXAMPLE CLIENT 060"
332:  arr(61) = "EXAMPLE CLIENT 061"
333:  arr(62) = "EXAMPLE CLIENT 062"
334:  arr(63) = "EXAMPLE CLIENT 063"
335:  arr(64) = "EXAMPLE CLIENT 064"
336:  arr(65) = "EXAMPLE CLIENT 065"
337:  arr(66) = "EXAMPLE CLIENT 066"
338:  arr(67) = "EXAMPLE CLIENT 067"
339:  arr(68) = "EXAMPLE CLIENT 068"
340:  arr(69) = "EXAMPLE CLIENT 069"
341:  arr(70) = "EXAMPLE CLIENT 070"
342:  arr(71) = "EXAMPLE CLIENT 071"
343:  arr(72) = "EXAMPLE CLIENT 072"
344:  arr(73) = "EXAMPLE CLIENT 073"
345:  arr(74) = "EXAMPLE CLIENT 074"
346:  arr(75) = "EXAMPLE CLIENT 075"
347:  arr(76) = "EXAMPLE CLIENT 076"
348:  arr(77) = "EXAMPLE CLIENT 077"
349:  arr(78) = "EXAMPLE CLIENT 078"
350:  arr(79) = "EXAMPLE CLIENT 079"
351:  arr(80) = "EXAMPLE CLIENT 080"
352:  arr(81) = "EXAMPLE CLIENT 081"
353:  arr(82) = "EXAMPLE CLIENT 082"
354:  arr(83) = "EXAMPLE CLIENT 083"
355:  arr(84) = "EXAMPLE CLIENT 084"
356:  arr(85) = "EXAMPLE CLIENT 085"
357:  arr(86) = "EXAMPLE CLIENT 086"
358:  arr(87) = "EXAMPLE CLIENT 087"
359:  arr(88) = "EXAMPLE CLIENT 088"
360:  arr(89) = "EXAMPLE CLIENT 089"
361:  arr(90) = "EXAMPLE CLIENT 090"
362:  arr(91) = "EXAMPLE CLIENT 091"
363:  arr(92) = "EXAMPLE CLIENT 092"
364:  arr(93) = "EXAMPLE CLIENT 093"
365:  arr(94) = "EXAMPLE CLIENT 094"
366:  arr(95) = "EXAMPLE CLIENT 095"
367:  arr(96) = "EXAMPLE CLIENT 096"
368:  arr(97) = "EXAMPLE CLIENT 097"
369:  arr(98) = "EXAMPLE CLIENT 098"
370:  arr(99) = "EXAMPLE CLIENT 099"
371:  arr(100) = "EXAMPLE CLIENT 100"
372:  arr(101) = "EXAMPLE CLIENT 101"
373:  arr(102) = "EXAMPLE CLIENT 102"
374:  arr(103) = "EXAMPLE CLIENT 103"
375:  arr(104) = "EXAMPLE CLIENT 104"
376:  arr(105) = "EXAMPLE CLIENT 105"
377:  arr(106) = "EXAMPLE CLIENT 106"
378:  arr(107) = "EXAMPLE CLIENT 107"
379:  arr(108) = "EXAMPLE CLIENT 108"
380:  arr(109) = "EXAMPLE CLIENT 109"
381:  arr(110) = "EXAMPLE CLIENT 110"
382:  arr(111) = "EXAMPLE CLIENT 111"
383:  arr(112) = "EXAMPLE CLIENT 112"
384:  Dim has1 As String = ds10
385:  Dim xx1 As Integer = 1
386:  Dim fg5 As Boolean
387:  Do While xx1 <= 112
388:      fg5 = SK_FindString(arr(xx1), has1)
389:      If fg5 = True Then
390:          Exit Do
391:      End If
392:      xx1 = xx1 + 1
393:  Loop
394:  If fg5 = False Then
395:      MessageBox.Show("company not found")
396:      Exit Sub
397:  End If
398:  ss = "select party.* from party where pcode in (select sale.pcode from sale where invdate between " & ss15_f1 & " and " & ss16_t1 & ") order by party.pname"
399:  rs = mpReturnDatatable(ss, G_DtoleCon)
401:  ss1 = "select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between " & ss15_f1 & " and " & ss16_t1 & ")) order by product.pname"
403:  rs1 = mpReturnDatatable(ss1, G_DtoleCon)
404:  ss2 = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between " & ss15_f1 & " and " & ss16_t1 & ")"
405:  rs2 = mpReturnDatatable(ss2, G_DtoleCon)
406:  ss3 = "select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between " & ss15_f1 & " and " & ss16_t1 & ")"
407:  rs3 = mpReturnDatatable(ss3, G_DtoleCon)
408:  ss5 = "select prodstockopening.* from prodstockopening where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Mid(CStr(cdt1), 4, 2) & "-" & Mid(CStr(cdt1), 1, 2) & "-" & Mid(CStr(cdt1), 7, 4) & "# and #" & Mid(CStr(cdt2), 4, 2) & "-" & Mid(CStr(cdt2), 1, 2) & "-" & Mid(CStr(cdt2), 7, 4) & "#))"
409:  Dim dstopening As New DataTable
410:  Dim dp1 As String = ""
411:  Dim dp2 As String = ""
412:  Dim dp3 As String = ""
413:  Dim dp4 As String = ""
414:  Dim dp5 As String = ""
416:  dp2 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from "
417:  dp2 = dp2 & "((((sale "
418:  dp2 = dp2 & "inner join saledetail "
419:  dp2 = dp2 & "On sale.invno=saledetail.invno) "
420:  dp2 = dp2 & " inner join stock as s "
421:  dp2 = dp2 & "On saledetail.pno1=s.pno1 And saledetail.batchno=s.batchno) "
422:  dp2 = dp2 & " inner join product On saledetail.pno1=product.pno1) "
423:  dp2 = dp2 & " left join party On product.company=party.pcode) "
424:  dp2 = dp2 & "where (sale.invdate between " & ss15_f1 & " and " & ss16_t1 & ")"
425:  dp3 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from "
426:  dp3 = dp3 & "((((purchase "
427:  dp3 = dp3 & "inner join purchasedetail "
428:  dp3 = dp3 & "On purchase.sno=purchasedetail.sno) "
429:  dp3 = dp3 & " inner join stock as s "
430:  dp3 = dp3 & "On purchasedetail.pno1=s.pno1 And purchasedetail.batchno=s.batchno) "
431:  dp3 = dp3 & " inner join product On purchasedetail.pno1=product.pno1) "
432:  dp3 = dp3 & " left join party On product.company=party.pcode) "
433:  dp3 = dp3 & "where (purchase.sdate between " & ss15_f1 & " and " & ss16_t1 & ")"
434:  dp4 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from "
435:  dp4 = dp4 & "((((credit "
436:  dp4 = dp4 & "inner join creditdetail "
437:  dp4 = dp4 & "On credit.creditno=creditdetail.creditno) "
438:  dp4 = dp4 & " inner join stock as s "
439:  dp4 = dp4 & "On creditdetail.pno1=s.pno1 And creditdetail.batchno=s.batchno) "
440:  dp4 = dp4 & " inner join product On creditdetail.pno1=product.pno1) "
441:  dp4 = dp4 & " left join party On product.company=party.pcode) "
442:  dp4 = dp4 & "where (credit.creditdate between " & ss15_f1 & " and " & ss16_t1 & ") and creditdetail.status='F'"
443:  dp5 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from "
444:  dp5 = dp5 & "((((debit "
445:  dp5 = dp5 & "inner join debitdetail "
446:  dp5 = dp5 & "On debit.creditno=debitdetail.creditno) "
447:  dp5 = dp5 & " inner join stock as s "
448:  dp5 = dp5 & "On debitdetail.pno1=s.pno1 And debitdetail.batchno=s.batchno) "
449:  dp5 = dp5 & " inner join product On debitdetail.pno1=product.pno1) "
450:  dp5 = dp5 & " left join party On product.company=party.pcode) "
451:  dp5 = dp5 & "where (debit.creditdate between " & ss15_f1 & " and " & ss16_t1 & ") and debitdetail.status='F'"
452:  dp1 = dp2 & " union all " & dp3 & " union all " & dp4 & " union all " & dp5
453:  dp1 = " select distinct temptbl.pname,temptbl.pno1,temptbl.batchno,temptbl.pts,temptbl.ptr,temptbl.smrp,temptbl.expdate from (" & dp1 & ") as temptbl order by temptbl.pname"
455:  dstopening = mpReturnDatatable(dp1, G_DtoleCon)
456:  Wait.Show()
457:  Wait.ProgressBar1.Maximum = rs.Rows.Count + 1
458:  Wait.ProgressBar1.Minimum = 0
459:  Wait.Command1.Text = "Inserting Parties..."
460:  Application.DoEvents()
461:  ipcheck = 0
462:  mpWriteToTextFile(cpindex, "Party Insert", 1)
463:  Dim dt1 As New DataTable
464:  dt1.Columns.Add("STK_CODE")
465:  dt1.Columns.Add("CUST_CODE")
466:  dt1.Columns.Add("CUST_NAME")
467:  dt1.Columns.Add("CUST_ADD")
468:  dt1.Columns.Add("cust_add1")
469:  dt1.Columns.Add("cust_add2")
470:  dt1.Columns.Add("city")
471:  dt1.Columns.Add("state")
472:  dt1.Columns.Add("zip")
473:  dt1.Columns.Add("tel")
474:  dt1.Columns.Add("DL_Number")
475:  dt1.Columns.Add("GSTIN")
476:  Dim dr1 As DataRow
477:  Dim txtheader1 As String = ""
478:  Dim sbcontent1 As String = ""
479:  Dim sb1 As System.Text.StringBuilder = New System.Text.StringBuilder()
480:  sb1.Clear()
481:  txtheader1 = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_NUMBER|GSTIN"
482:  sb1.AppendLine(txtheader1)
483:  Dim dd0, dd1, dd2, dd3, dd4, dd5, dd6, dd7, dd8, dd9, dd10, dd11 As String
484:  dd0 = ""
485:  dd1 = ""
486:  dd2 = ""
487:  dd3 = ""
488:  dd4 = ""
489:  dd5 = ""
490:  dd6 = ""
491:  dd7 = ""
492:  dd8 = ""
493:  dd9 = ""
494:  dd10 = ""
495:  dd11 = ""
496:  cp1 = 0
497:  cp1 = rs.Rows.Count - 1
498:  Do While ipcheck < rs.Rows.Count
499:      mpWriteToTextFile(cpindex, "Party Row:" & ipcheck + 1, 1)
500:      Wait.ProgressBar1.Value = ipcheck
501:      Using selpas
502:          dd0 = stockist
503:          dd1 = LTrim(Str(rs.Rows(ipcheck)("pcode").ToString))
504:          dd2 = Mid(rs.Rows(ipcheck)("pname").ToString, 1, 30)
505:          dd3 = IIf(IsDBNull(rs.Rows(ipcheck)("address1")), "", rs.Rows(ipcheck)("address1").ToString)
506:          If dd3.Length > 50 Then
507:              dd3 = dd3.Substring(0, 50)
508:          End If
509:          dd4 = IIf(IsDBNull(rs.Rows(ipcheck)("address2")), "", rs.Rows(ipcheck)("address2").ToString)
510:          If dd4.Length > 50 Then
511:              dd4 = dd4.Substring(0, 50)
512:          End If
513:          dd5 = IIf(IsDBNull(rs.Rows(ipcheck)("address3")), "", rs.Rows(ipcheck)("address3").ToString)
514:          If dd5.Length > 50 Then
515:              dd5 = dd5.Substring(0, 50)
516:          End If
517:          dd6 = IIf(IsDBNull(rs.Rows(ipcheck)("city")), "", rs.Rows(ipcheck)("city").ToString)
518:          dd7 = IIf(IsDBNull(rs.Rows(ipcheck)("state")), "", rs.Rows(ipcheck)("state").ToString)
519:          dd8 = IIf(IsDBNull(rs.Rows(ipcheck)("pincode")), "", rs.Rows(ipcheck)("pincode").ToString)
520:          dd9 = IIf(IsDBNull(rs.Rows(ipcheck)("phone1")), "", rs.Rows(ipcheck)("phone1").ToString)
521:          dd10 = rs.Rows(ipcheck)("dlno").ToString
522:          dd11 = rs.Rows(ipcheck)("bstno").ToString
527:          selpas = New OleDb.OleDbCommand(ss18, dbfcon)
528:          selpas.Parameters.AddWithValue("@STK_CODE", stockist)
529:          selpas.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(rs.Rows(ipcheck)("pcode").ToString)))
530:          selpas.Parameters.AddWithValue("@CUST_NAME", Mid(rs.Rows(ipcheck)("pname").ToString, 1, 30))
531:          selpas.Parameters.AddWithValue("@CUST_ADD", dd4)
532:          selpas.Parameters.AddWithValue("@cust_add1", dd5)
533:          selpas.Parameters.AddWithValue("@city", dd6)
534:          selpas.Parameters.AddWithValue("@state", dd7)
535:          selpas.Parameters.AddWithValue("@zip", dd8)
536:          selpas.Parameters.AddWithValue("@tel", dd9)
537:          selpas.Parameters.AddWithValue("@dl_number", dd10)
538:          selpas.Parameters.AddWithValue("@gstin", dd11)
540:          sbcontent1 = stockist.PadRight(5) & "|" & dd1.PadRight(20) & "|" & dd2.PadRight(50) & "|" & dd3.PadRight(50) & "|" & dd4.PadRight(50) & "|" & dd5.PadRight(50) & "|" & dd6.PadRight(30) & "|" & dd7.PadRight(30) & "|" & dd8.PadRight(10) & "|" & dd9.PadRight(15) & "|" & dd10.PadRight(25) & "|" & dd11.PadRight(18)
541:          sb1.AppendLine(sbcontent1)
542:          dr1 = dt1.NewRow()
543:          dr1("STK_CODE") = stockist
544:          dr1("CUST_CODE") = LTrim(Str(rs.Rows(ipcheck)("pcode").ToString))
545:          dr1("CUST_NAME") = Mid(rs.Rows(ipcheck)("pname").ToString, 1, 30)
546:          dr1("CUST_ADD") = dd5
547:          dr1("cust_add1") = dd5
548:          dr1("city") = dd6
549:          dr1("state") = dd7
550:          dr1("zip") = dd8
551:          dr1("tel") = dd9
552:          dr1("DL_Number") = dd10
553:          dr1("GSTIN") = dd11
554:          dt1.Rows.Add(dr1)
555:          If ipcheck = 0 Then
556:              ss10.Append("[")
557:          End If
558:          ss10.Append("{")
559:          ss10.Append("""" & "STK_CODE" & """" & ":" & """" & stockist & """" & ",")
560:          ss10.Append("""" & "CUST_CODE" & """" & ":" & """" & dd1 & """" & ",")
561:          ss10.Append("""" & "CUST_NAME" & """" & ":" & """" & JsonText(dd2) & """" & ",")
562:          ss10.Append("""" & "CUST_ADD" & """" & ":" & """" & JsonText(dd3) & """" & ",")
563:          ss10.Append("""" & "CUST_ADD1" & """" & ":" & """" & JsonText(dd4) & """" & ",")
564:          ss10.Append("""" & "CUST_ADD2" & """" & ":" & """" & JsonText(dd5) & """" & ",")
565:          ss10.Append("""" & "CITY" & """" & ":" & """" & JsonText(dd6) & """" & ",")
566:          ss10.Append("""" & "STATE" & """" & ":" & """" & JsonText(dd7) & """" & ",")
567:          ss10.Append("""" & "ZIP" & """" & ":" & Val(dd8) & ",")
568:          ss10.Append("""" & "TEL" & """" & ":" & """" & JsonText(dd9) & """" & ",")
569:          ss10.Append("""" & "DL_Number" & """" & ":" & """" & JsonText(dd10) & """" & ",")
570:          ss10.Append("""" & "GSTIN" & """" & ":" & """" & JsonText(dd11) & """")
571:          If ipcheck = cp1 Then
572:              ss10.Append("}")
573:              ss10.Append("]")
574:          Else
575:              ss10.Append("},")
576:          End If
577:      End Using
578:      ipcheck = ipcheck + 1
579:  Loop
580:  My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm3, sb1.ToString(), False)
581:  My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm3, ss10.ToString(), False)
583:  Dim xz20 As String = ""
584:  xz20 = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from "
585:  xz20 = xz20 & " (product "
586:  xz20 = xz20 & " left join stock as s"
587:  xz20 = xz20 & " on product.pno1=s.pno1)"
588:  xz20 = xz20 & " where product.pno1 in "
589:  xz20 = xz20 & " (select saledetail.pno1 from saledetail where invno in"
590:  xz20 = xz20 & "  (select sale.invno from sale where invdate between #" & Mid(CStr(cdt1), 4, 2) & "-" & Mid(CStr(cdt1), 1, 2) & "-" & Mid(CStr(cdt1), 7, 4) & "# And #" & Mid(CStr(cdt2), 4, 2) & "-" & Mid(CStr(cdt2), 1, 2) & "-" & Mid(CStr(cdt2), 7, 4) & "#))"
591:  Wait.ProgressBar1.Maximum = rs1.Rows.Count + 1
592:  Wait.ProgressBar1.Minimum = 0
593:  Wait.Command1.Text = "Inserting Products..."
594:  Application.DoEvents()
595:  ipcheck = 0
596:  mpWriteToTextFile(cpindex, "Product Insert", 1)
597:  Dim dt As New DataTable
598:  dt.Columns.Add("STK_CODE")
599:  dt.Columns.Add("COMP_CODE")
600:  dt.Columns.Add("COMP_NAME")
601:  dt.Columns.Add("PROD_CODE")
602:  dt.Columns.Add("PROD_NAME")
603:  dt.Columns.Add("PACK_NAME")
604:  dt.Columns.Add("PTS")
605:  dt.Columns.Add("PTR")
606:  dt.Columns.Add("MRP")
607:  dt.Columns.Add("HSNCODE")
608:  dt.Columns.Add("GST")
609:  dt.Columns.Add("PRODUCT_IUC")
610:  Dim dr As DataRow
611:  Dim txtheader As String = ""
612:  Dim sbcontent As String = ""
613:  Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
614:  sb.Clear()
615:  txtheader = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PROD_NAME|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
616:  sb.AppendLine(txtheader)
617:  Dim d0, d1, d2, d3, d4, d5, d6, d7, d8, d9, d10, d11 As String
618:  d0 = ""
619:  d1 = ""
620:  d2 = ""
621:  d3 = ""
622:  d4 = ""
623:  d5 = ""
624:  d6 = ""
625:  d7 = ""
626:  d8 = ""
627:  d9 = ""
628:  d10 = ""
629:  d11 = ""
630:  cp1 = 0
631:  cp1 = rs1.Rows.Count - 1
632:  Do While ipcheck < rs1.Rows.Count
633:      Mytable70_.MoveFirst()
634:      Dim rssimp As New ADODB.Recordset
635:      d10 = CStr(0)
636:      Mytable70_.Filter = "taxname='" & rs1.Rows(ipcheck)("saletax").ToString & "'"
637:      Do While Mytable70_.EOF = False
638:          d10 = Val(d10) + Mytable70_.Fields("percent").Value
639:          Mytable70_.MoveNext()
640:      Loop
641:      Mytable70_.Filter = ""
642:      mpWriteToTextFile(cpindex, "Product Row:" & ipcheck + 1, 1)
643:      d0 = stockist
644:      Mytable3_.MoveFirst()
645:      Mytable3_.Find("pcode=" & Val(rs1.Rows(ipcheck)("company").ToString), 0, ADODB.SearchDirectionEnum.adSearchForward)
646:      d1 = Mytable3_.Fields("pcode").Value.ToString
647:      d2 = Mytable3_.Fields("pname").Value.ToString
648:      d3 = rs1.Rows(ipcheck)("PNO1").ToString
649:      d4 = rs1.Rows(ipcheck)("pname").ToString
650:      d5 = LTrim(Str(rs1.Rows(ipcheck)("pack1").ToString)) & "x" & LTrim(Str(rs1.Rows(ipcheck)("pack2").ToString))
651:      Dim ssn As String = ""
652:      ssn = "select top 1 pno1,batchno,salerate as pts,traderate as ptr ,mrp as smrp from stock where pno1=" & d3 & " order by entdate desc"
653:      Dim ds As New DataTable
654:      ds = mpReturnDatatable(ssn, G_DtoleCon)
655:      If ds.Rows.Count > 0 Then
656:          d6 = LTrim(Str(ds.Rows(0)("pts").ToString))
657:          d7 = ds.Rows(0)("ptr").ToString
658:          d8 = LTrim(Str(ds.Rows(0)("smrp").ToString))
659:      End If
660:      d9 = rs1.Rows(ipcheck)("ProdPack").ToString
661:      d11 = rs1.Rows(ipcheck)("product_iuc").ToString
662:      Wait.ProgressBar1.Value = ipcheck
664:      ss19 = "insert into " & Pfilename & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,PTS,PTR,MRP,HSNCODE,GST,PRODUCT_IUC) values(?,?,?,?,?,?,?,?,?,?,?,?)"
665:      Using selprod
666:          selprod = New OleDb.OleDbCommand(ss19, dbfcon)
667:          selprod.Parameters.AddWithValue("@STK_CODE", stockist)
668:          selprod.Parameters.AddWithValue("@comp_CODE", LTrim(Str(rs1.Rows(ipcheck)("company").ToString)))
669:          Mytable3_.MoveFirst()
670:          Mytable3_.Find("pcode=" & Val(rs1.Rows(ipcheck)("company").ToString), 0, ADODB.SearchDirectionEnum.adSearchForward)
671:          selprod.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)
672:          selprod.Parameters.AddWithValue("@prod_code", LTrim(Str(rs1.Rows(ipcheck)("pno1").ToString)))
673:          selprod.Parameters.AddWithValue("@prod_name", rs1.Rows(ipcheck)("pname").ToString)
674:          selprod.Parameters.AddWithValue("@pack_name", LTrim(Str(rs1.Rows(ipcheck)("pack1").ToString)) & "x" & LTrim(Str(rs1.Rows(ipcheck)("pack2").ToString)))
675:          selprod.Parameters.AddWithValue("@PTS", d6)
676:          selprod.Parameters.AddWithValue("@PTR", d7)
677:          selprod.Parameters.AddWithValue("@MRP", d8)
678:          selprod.Parameters.AddWithValue("@HSNCODE", d9)
679:          selprod.Parameters.AddWithValue("@GST", d10.ToString)
680:          selprod.Parameters.AddWithValue("@PRODUCT_IUC", d11)
683:          ss4 = "select stock.mrp from  stock where pno1 = " & LTrim(Str(rs1.Rows(ipcheck)("pno1").ToString)) & " order by pno2 desc"
684:          rs4 = mpReturnDatatable(ss4, G_DtoleCon)
685:          If rs4.Rows.Count > 0 Then
686:              selprod.Parameters.AddWithValue("@price", rs4.Rows(0)("mrp").ToString)
687:          Else
688:              selprod.Parameters.AddWithValue("@price", rs1.Rows(ipcheck)("mrp").ToString)
689:          End If
691:          sbcontent = d0.PadRight(5) & "|" & d1.PadRight(20) & "|" & d2.PadRight(50) & "|" & d3.PadRight(20) & "|" & d4.PadRight(50) & "|" & d5.PadRight(50) & "|" & d6.PadRight(8) & "|" & d7.PadRight(8) & "|" & d8.PadRight(8) & "|" & d9.PadRight(10) & "|" & d10.ToString.PadRight(3) & "|" & d11.PadRight(9)
692:          sb.AppendLine(sbcontent)
693:          dr = dt.NewRow()
694:          dr("STK_CODE") = stockist
695:          dr("COMP_CODE") = LTrim(Str(rs1.Rows(ipcheck)("company").ToString))
698:          dr("COMP_NAME") = Mytable3_.Fields("pname").Value
699:          dr("PROD_CODE") = LTrim(Str(rs1.Rows(ipcheck)("pno1").ToString))
700:          dr("PROD_NAME") = rs1.Rows(ipcheck)("pname").ToString
701:          dr("PACK_NAME") = LTrim(Str(rs1.Rows(ipcheck)("pack1").ToString)) & "x" & LTrim(Str(rs1.Rows(ipcheck)("pack2").ToString))
702:          dr("PTS") = d6
703:          dr("PTR") = d7
704:          dr("MRP") = d8
705:          dr("HSNCODE") = d9
706:          dr("GST") = d10
707:          dr("PRODUCT_IUC") = d11
708:          dt.Rows.Add(dr)
709:          If ipcheck = 0 Then
710:              ss9.Append("[")
711:          End If
712:          ss9.Append("{")
713:          ss9.Append("""" & "STK_CODE" & """" & ":" & """" & d0 & """" & ",")
714:          ss9.Append("""" & "COMP_CODE" & """" & ":" & """" & d1 & """" & ",")
715:          ss9.Append("""" & "COMP_NAME" & """" & ":" & """" & JsonText(d2) & """" & ",")
716:          ss9.Append("""" & "PROD_CODE" & """" & ":" & """" & d3 & """" & ",")
717:          ss9.Append("""" & "PROD_NAME" & """" & ":" & """" & JsonText(d4) & """" & ",")
718:          ss9.Append("""" & "PACK_NAME" & """" & ":" & """" & d5 & """" & ",")
719:          ss9.Append("""" & "PTS" & """" & ":" & Val(d6) & ",")
720:          ss9.Append("""" & "PTR" & """" & ":" & Val(d7) & ",")
721:          ss9.Append("""" & "MRP" & """" & ":" & Val(d8) & ",")
722:          ss9.Append("""" & "HSNCODE" & """" & ":" & Val(d9) & ",")
723:          ss9.Append("""" & "GST" & """" & ":" & Val(d10) & ",")
724:          ss9.Append("""" & "PRODUCT_IUC" & """" & ":" & """" & d11 & """")
725:          If ipcheck = cp1 Then
726:              ss9.Append("}")
727:              ss9.Append("]")
728:          Else
729:              ss9.Append("},")
730:          End If
731:      End Using
732:      ipcheck = ipcheck + 1
733:  Loop
734:  My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm1, sb.ToString(), False)
735:  My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm1, ss9.ToString(), False)
736:  ''''''''''''for sales''''''''''''''''''''''
737:  Wait.ProgressBar1.Maximum = rs2.Rows.Count + 1
738:  Wait.ProgressBar1.Minimum = 0
739:  Wait.Command1.Text = "Inserting Sales..."
740:  Application.DoEvents()
741:  ipcheck = 0
742:  mpWriteToTextFile(cpindex, "Sale Insert", 1)
743:  Dim cdt11, cdt21 As String
744:  cdt11 = ""
745:  cdt21 = ""
746:  Dim dt2 As New DataTable
747:  dt2.Columns.Add("STK_CODE")
748:  dt2.Columns.Add("CUST_CODE")
749:  dt2.Columns.Add("PROD_CODE")
750:  dt2.Columns.Add("TRAN_DATE")
751:  dt2.Columns.Add("INV_NUM")
752:  dt2.Columns.Add("BATCH_NUM")
753:  dt2.Columns.Add("EXP_DATE")
754:  dt2.Columns.Add("QTY")
755:  dt2.Columns.Add("FREE_UNITS")
756:  dt2.Columns.Add("DISCOUNTS")
757:  dt2.Columns.Add("SALE_PRICE")
758:  dt2.Columns.Add("GST")
759:  dt2.Columns.Add("TRAN_TYPE")
760:  Dim dr2 As DataRow
761:  Dim txtheader2 As String = ""
762:  Dim sbcontent2 As String = ""
763:  Dim sb2 As System.Text.StringBuilder = New System.Text.StringBuilder()
764:  sb2.Clear()
765:  txtheader2 = "STK_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
766:  sb2.Append(txtheader2)
767:  sb2.Append(vbCrLf)
768:  Dim d20, d21, d22, d23, d24, d25, d26, d27, d28, d29, d30, d31, d32 As String
769:  d20 = ""
770:  d21 = ""
771:  d22 = ""
772:  d23 = ""
773:  d24 = ""
774:  d25 = ""
775:  d26 = ""
776:  d27 = ""
777:  d28 = ""
778:  d29 = ""
779:  d30 = ""
780:  d31 = ""
781:  d32 = ""
783:  cp1 = 0
784:  cp1 = rs2.Rows.Count - 1
785:  Do While ipcheck < rs2.Rows.Count
786:      mpWriteToTextFile(cpindex, "Sale Row:" & ipcheck + 1, 1)
787:      Wait.ProgressBar1.Value = ipcheck
789:      ss20 = "insert into " & Sfilename & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,GST,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
790:      d20 = stockist
791:      Mytable5_.MoveFirst()
792:      Mytable5_.Find("invno='" & rs2.Rows(ipcheck)("invno").ToString & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
793:      d21 = LTrim(Str(Mytable5_.Fields("pcode").Value))
794:      d22 = LTrim(Str(rs2.Rows(ipcheck)("pNO1").ToString))
795:      d23 = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
796:      d24 = rs2.Rows(ipcheck)("invno").ToString
797:      d25 = rs2.Rows(ipcheck)("batchno").ToString
798:      Dim fArow() As DataRow
      ' Cleared for every sale line so that an expiry from the previous line never carries over
      ' when this product and batch has no row in dstopening. dstopening is the distinct union of
      ' sale, purchase, credit and debit lines for the period, joined to stock on product and
      ' batch; credit and debit lines count only with status 'F'. The first match is used. Its
      ' expdate is moved to the last day of its month and written as MM/yyyy, so 10 Feb 2021
      ' becomes 28 Feb 2021 and then "02/2021". A null expdate, like no match at all, leaves the
      ' field empty.
      d26 = ""
799:      fArow = dstopening.Select("pno1=" & d22.ToString & " and batchno=" & "'" & d25.Replace("'", "''") & "'" & "")
800:      If fArow.Length > 0 Then
801:          If IsDBNull(fArow(0)("expdate")) Then
802:              d26 = ""
803:          Else
804:              Dim zz As New Date
805:              Dim zz1 As New Date
806:              zz1 = fArow(0)("expdate")
807:              zz = New Date(zz1.Year, zz1.Month, Date.DaysInMonth(zz1.Year, zz1.Month))
808:              d26 = Format(zz, "MM/yyyy")
809:          End If
810:      End If
811:      Mytable70_.MoveFirst()
812:      Mytable70_.Find("taxname='" & rs2.Rows(ipcheck)("taxper").ToString & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
814:      Mytable70_.Filter = "taxname='" & rs2.Rows(ipcheck)("taxper").ToString & "'"
813:      d31 = CStr(0)
815:      Do While Mytable70_.EOF = False
816:          d31 = Val(d31) + Mytable70_.Fields("percent").Value
817:          Mytable70_.MoveNext()
818:      Loop
819:      Mytable70_.Filter = ""
820:      d27 = rs2.Rows(ipcheck)("quantity").ToString
821:      d28 = rs2.Rows(ipcheck)("freequantity").ToString
822:      d29 = rs2.Rows(ipcheck)("discountper").ToString
823:      d30 = rs2.Rows(ipcheck)("rate").ToString
824:      d32 = "SO"
825:      Mytable8_.MoveFirst()
826:      Mytable8_.Find("pno1=" & Val(rs2.Rows(ipcheck)("pNO1").ToString), 0, ADODB.SearchDirectionEnum.adSearchForward)
827:      Using selsales
828:          selsales = New OleDb.OleDbCommand(ss20, dbfcon)
829:          selsales.Parameters.AddWithValue("@STK_CODE", d21)
830:          selsales.Parameters.AddWithValue("@cust_CODE", d21)
831:          selsales.Parameters.AddWithValue("@prod_CODE", d22)
832:          selsales.Parameters.AddWithValue("@tran_date", d23)
833:          selsales.Parameters.AddWithValue("@Inv_Num", d24)
834:          selsales.Parameters.AddWithValue("@Batch_Num", d25)
835:          selsales.Parameters.AddWithValue("@exp_date", d26)
836:          selsales.Parameters.AddWithValue("@Qty", d27)
837:          selsales.Parameters.AddWithValue("@Free_units", d28)
838:          selsales.Parameters.AddWithValue("@Discounts", d29)
839:          selsales.Parameters.AddWithValue("@Sale_price", d30)
840:          selsales.Parameters.AddWithValue("@GST", d31)
841:          selsales.Parameters.AddWithValue("@Tran_type", d32)
843:          sbcontent2 = d20.PadRight(5) & "|" & d21.PadRight(20) & "|" & d22.PadRight(20) & "|" & d23.PadRight(8) & "|" & d24.PadRight(20) & "|" & d25.PadRight(20) & "|" & d26.PadRight(8) & "|" & d27.PadRight(10) & "|" & d28.PadRight(10) & "|" & d29.PadRight(6) & "|" & d30.PadRight(8) & "|" & d31.PadRight(5) & "|" & d32.PadRight(2)
844:          sb2.AppendLine(sbcontent2)
845:          dr2 = dt2.NewRow()
846:          dr2("STK_CODE") = stockist
847:          dr2("STK_CODE") = d21
848:          dr2("PROD_CODE") = d22
849:          dr2("TRAN_DATE") = d23
850:          dr2("INV_NUM") = d24
851:          dr2("BATCH_NUM") = d25
852:          dr2("EXP_DATE") = d26
853:          dr2("QTY") = d27
854:          dr2("FREE_UNITS") = d28
855:          dr2("DISCOUNTS") = d29
856:          dr2("SALE_PRICE") = d30
857:          dr2("GST") = d31
858:          dr2("TRAN_TYPE") = d32
859:          dt2.Rows.Add(dr2)
860:          If ipcheck = 0 Then
861:              ss11.Append("[")
862:          End If
863:          ss11.Append("{")
864:          ss11.Append("""" & "STK_CODE" & """" & ":" & """" & d20 & """" & ",")
865:          ss11.Append("""" & "CUST_CODE" & """" & ":" & """" & d21 & """" & ",")
866:          ss11.Append("""" & "PROD_CODE" & """" & ":" & """" & d22 & """" & ",")
867:          ss11.Append("""" & "TRAN_DATE" & """" & ":" & """" & d23 & """" & ",")
868:          ss11.Append("""" & "INV_NUM" & """" & ":" & """" & d24 & """" & ",")
869:          ss11.Append("""" & "BATCH_NUM" & """" & ":" & """" & d25 & """" & ",")
870:          ss11.Append("""" & "EXP_DATE" & """" & ":" & """" & d26 & """" & ",")
871:          ss11.Append("""" & "QTY" & """" & ":" & Val(d27) & ",")
872:          ss11.Append("""" & "FREE_UNITS" & """" & ":" & Val(d28) & ",")
873:          ss11.Append("""" & "DISCOUNTS" & """" & ":" & Val(d29) & ",")
874:          ss11.Append("""" & "SALE_PRICE" & """" & ":" & Val(d30) & ",")
875:          ss11.Append("""" & "GST" & """" & ":" & Val(d31) & ",")
876:          ss11.Append("""" & "TRAN_TYPE" & """" & ":" & """" & d32 & """")
877:          If ipcheck = cp1 Then
878:              ss11.Append("}")
879:          Else
880:              ss11.Append("},")
881:          End If
882:      End Using
883:      ipcheck = ipcheck + 1
884:  Loop
885:  If System.IO.File.Exists(WArea & "\" & fnm2) Then
886:      System.IO.File.Delete(WArea & "\" & fnm2)
887:  End If
888:  My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm2, sb2.ToString(), False)
889:  Application.DoEvents()
891:  Wait.ProgressBar1.Maximum = rs3.Rows.Count + 1
892:  Wait.ProgressBar1.Minimum = 0
893:  Wait.Command1.Text = "Inserting Sales Return..."
894:  Application.DoEvents()
895:  ipcheck = 0
896:  mpWriteToTextFile(cpindex, "Sales Return Insert", 1)
897:  Dim sbcontent3 As String = ""
898:  Dim sbcontent32 As String = ""
899:  Dim sb3 As System.Text.StringBuilder = New System.Text.StringBuilder()
900:  sb3.Clear()
901:  Dim d20_3, d21_3, d22_3, d23_3, d24_3, d25_3, d26_3, d27_3, d28_3, d29_3, d30_3, d31_3, d32_3 As String
902:  d20_3 = ""
903:  d21_3 = ""
904:  d22_3 = ""
905:  d23_3 = ""
906:  d24_3 = ""
907:  d25_3 = ""
908:  d26_3 = ""
909:  d27_3 = ""
910:  d28_3 = ""
911:  d29_3 = ""
912:  d30_3 = ""
913:  d31_3 = ""
914:  d32_3 = ""
916:  cp1 = 0
917:  cp1 = rs3.Rows.Count - 1
918:  Do While ipcheck < rs3.Rows.Count
919:      mpWriteToTextFile(cpindex, "Sales Return Row: " & ipcheck + 1, 1)
920:      Wait.ProgressBar1.Value = ipcheck
921:      Mytable8_.MoveFirst()
922:      Mytable8_.Find("pno1=" & Val(rs3.Rows(ipcheck)("pNO1").ToString), 0, ADODB.SearchDirectionEnum.adSearchForward)
923:      d20_3 = stockist
924:      Dim d25_31 As String
      ' Customer and date come from the sale invoice named by RetInvno, less a "SALE-" prefix;
      ' empty when there is none or it is not in the sale table.
925:      d25_31 = Replace(rs3.Rows(ipcheck)("RetInvno").ToString.ToUpper, "SALE-", "")
      ' ADO Find searches forward from the current record, so the cursor goes back to the first
      ' sale header before each search. Without this, an invoice stored before the position left
      ' by the previous lookup would not be found. When Find finds nothing, the cursor ends at
      ' EOF. The customer and date steps below test exactly that: an EOF cursor gives an empty
      ' customer code and an empty transaction date rather than values read from some other
      ' invoice.
      Mytable5_.MoveFirst()
      ' The invoice number comes from RetInvno, upper-cased, with every "SALE-" removed. For
      ' example, "sale-123" becomes "SALE-123" and then "123", so the criteria is invno='123'. Any
      ' apostrophe in the number is doubled so the criteria string stays well formed. The same
      ' position of Mytable5_ is then read for both the customer code and the invoice date, so
      ' both describe the same sale header.
      Mytable5_.Find("invno='" & d25_31.Replace("'", "''") & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
926:      If d25_31 <> "" And Not Mytable5_.EOF Then
927:          d21_3 = LTrim(Str(Mytable5_.Fields("pcode").Value))
928:      Else
929:          d21_3 = ""
930:      End If
931:      d22_3 = LTrim(Str(rs3.Rows(ipcheck)("pNO1").ToString))
932:      d23_3 = If(Mytable5_.EOF OrElse IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
933:      d24_3 = rs3.Rows(ipcheck)("creditno").ToString
934:      d25_3 = rs3.Rows(ipcheck)("batchno").ToString
935:      Dim fArow() As DataRow
      ' Cleared for every return line, for the same reason as in the sales section: a return whose
      ' product and batch has no row in dstopening must not inherit the previous line's expiry.
      ' The lookup uses the credit line's own product number and batch, not the original sale's. A
      ' match is written as the month-end date in MM/yyyy form, and a null expdate or no match
      ' gives an empty field. In the text line the value is padded to 8 characters, so "02/2021"
      ' gets one trailing space.
      d26_3 = ""
936:      fArow = dstopening.Select("pno1=" & d22_3.ToString & " and batchno=" & "'" & d25_3.Replace("'", "''") & "'" & "")
937:      If fArow.Length > 0 Then
938:          If IsDBNull(fArow(0)("expdate")) Then
939:              d26_3 = ""
940:          Else
941:              Dim zz As New Date
942:              Dim zz1 As New Date
943:              zz1 = fArow(0)("expdate")
944:              zz = New Date(zz1.Year, zz1.Month, Date.DaysInMonth(zz1.Year, zz1.Month))
945:              d26_3 = Format(zz, "MM/yyyy")
946:          End If
947:      End If
948:      d27_3 = rs3.Rows(ipcheck)("quantity").ToString
949:      d28_3 = rs3.Rows(ipcheck)("quantityfree").ToString
950:      d29_3 = rs3.Rows(ipcheck)("discountper").ToString
951:      d30_3 = rs3.Rows(ipcheck)("rate1").ToString
952:      Mytable70_.MoveFirst()
953:      Mytable70_.Find("taxname='" & rs3.Rows(ipcheck)("taxtype").ToString & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
955:      Mytable70_.Filter = "taxname='" & rs3.Rows(ipcheck)("taxtype").ToString & "'"
954:      d31_3 = CStr(0)
956:      Do While Mytable70_.EOF = False
957:          d31_3 = Val(d31_3) + Val(Mytable70_.Fields("percent").Value.ToString)
958:          Mytable70_.MoveNext()
959:      Loop
960:      Mytable70_.Filter = ""
961:      d32_3 = "SR"
963:      Using selsales
962:          Dim mm1 As String = ""
964:          ss20 = "insert into " & Sfilename & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
965:          selsales = New OleDb.OleDbCommand(ss20, dbfcon)
966:          selsales.Parameters.AddWithValue("@STK_CODE", d20_3)
967:          selsales.Parameters.AddWithValue("@cust_CODE", d21_3)
968:          selsales.Parameters.AddWithValue("@prod_CODE", d22_3)
969:          selsales.Parameters.AddWithValue("@tran_date", d23_3)
970:          selsales.Parameters.AddWithValue("@Inv_Num", d24_3)
971:          selsales.Parameters.AddWithValue("@Batch_Num", d25_3)
972:          selsales.Parameters.AddWithValue("@exp_date", d26_3)
973:          selsales.Parameters.AddWithValue("@Qty", d27_3)
974:          selsales.Parameters.AddWithValue("@Free_units", d28_3)
975:          selsales.Parameters.AddWithValue("@Discounts", d29_3)
976:          selsales.Parameters.AddWithValue("@Sale_price", d30_3)
977:          selsales.Parameters.AddWithValue("@GST", d31_3)
978:          selsales.Parameters.AddWithValue("@Tran_type", d32_3)
980:          sbcontent32 = d20_3.PadRight(5) & "|" & d21_3.PadRight(20) & "|" & d22_3.PadRight(20) & "|" & d23_3.PadRight(8) & "|" & d24_3.PadRight(20) & "|" & d25_3.PadRight(20) & "|" & d26_3.PadRight(8) & "|" & d27_3.PadRight(10) & "|" & d28_3.PadRight(10) & "|" & d29_3.PadRight(6) & "|" & d30_3.PadRight(8) & "|" & d31_3.PadRight(5) & "|" & d32_3.PadRight(2)
981:          sb3.AppendLine(sbcontent32)
982:          If ipcheck = 0 Then
983:              If ss11.Length > 0 Then
984:                  ss12.Append(",")
985:              Else
986:                  ss12.Append("[")
987:              End If
988:          End If
989:          ss12.Append("{")
990:          ss12.Append("""" & "STK_CODE" & """" & ":" & """" & d20_3 & """" & ",")
991:          ss12.Append("""" & "CUST_CODE" & """" & ":" & """" & d21_3 & """" & ",")
992:          ss12.Append("""" & "PROD_CODE" & """" & ":" & """" & d22_3 & """" & ",")
993:          ss12.Append("""" & "TRAN_DATE" & """" & ":" & """" & d23_3 & """" & ",")
994:          ss12.Append("""" & "INV_NUM" & """" & ":" & """" & d24_3 & """" & ",")
995:          ss12.Append("""" & "BATCH_NUM" & """" & ":" & """" & d25_3 & """" & ",")
996:          ss12.Append("""" & "EXP_DATE" & """" & ":" & """" & d26_3 & """" & ",")
997:          ss12.Append("""" & "QTY" & """" & ":" & Val(d27_3) & ",")
998:          ss12.Append("""" & "FREE_UNITS" & """" & ":" & Val(d28_3) & ",")
999:          ss12.Append("""" & "DISCOUNTS" & """" & ":" & Val(d29_3) & ",")
1000:         ss12.Append("""" & "SALE_PRICE" & """" & ":" & Val(d30_3) & ",")
1001:         ss12.Append("""" & "GST" & """" & ":" & Val(d31_3) & ",")
1002:         ss12.Append("""" & "TRAN_TYPE" & """" & ":" & """" & d32_3 & """")
1003:         If ipcheck = cp1 Then
1004:             ss12.Append("}")
1005:         Else
1006:             ss12.Append("},")
1007:         End If
1008:     End Using
1009:     ipcheck = ipcheck + 1
1010: Loop
1020: My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm2, sb3.ToString(), True)
1024: If ss12.Length > 0 Then
1025:     ss12.Append("]")
1026:     My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm2, ss11.ToString(), False)
1027:     My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm2, ss12.ToString(), True)
1028: Else
          ' This branch runs only when there were no return lines. The sales loop opens ss11 with
          ' "[" on its first row and closes the last object with "}" but no "]". If there were
          ' also no sale lines, ss11 is still empty, so "[" is added here and the file becomes
          ' "[]". With two sales and no returns, ss11 is "[{...},{...}" and the "]" below
          ' completes it. When returns exist, ss12 instead starts with "," after sales or "["
          ' without them, and the two builders are written one after the other.
          If ss11.Length = 0 Then ss11.Append("[")
1029:     ss11.Append("]")
1030:     My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm2, ss11.ToString(), False)
1031: End If
1032: Wait.ProgressBar1.Maximum = rs2.Rows.Count + 1
1033: Wait.ProgressBar1.Minimum = 0
1034: Wait.Command1.Text = "Inserting M Sales..."
1035: Application.DoEvents()
1036: ipcheck = 0
1037: mpWriteToTextFile(cpindex, "M Sales Insert", 1)
1039: Dim s_do1, s_do2, s_do3, s_do4, s_do5, s_do6, s_do7, s_do8, s_do9, s_do10, s_do11, s_do12, s_do13, s_do14 As String
1040: s_do1 = ""
1041: s_do2 = ""
1042: s_do3 = ""
1043: s_do4 = ""
1044: s_do5 = ""
1045: s_do6 = ""
1046: s_do7 = ""
1047: s_do8 = ""
1048: s_do9 = ""
1049: s_do10 = ""
      ' The M section walks the same saledetail rows as the sales section, so a product and batch
      ' sold on several invoices gives one M line per invoice line.
      s_do11 = ""
      ' In M, the PTS field holds the batch purchaserate from stock, PTR holds the sale line rate,
      ' and MRP holds the sale line mrp. Only HSNCODE comes from the product (prodpack).
      s_do12 = ""
      ' The purchaserate lookup reads Rows(0) with no count check. A sale line whose product and
      ' batch have no stock row raises an error, which the handler logs before moving on.
      s_do13 = ""
1050: s_do14 = ""
1051: Dim dtmsales As New DataTable
1052: dtmsales.Columns.Add("STK_CODE")
1053: dtmsales.Columns.Add("inv_date")
1054: dtmsales.Columns.Add("prod_CODE")
1055: dtmsales.Columns.Add("prod_name")
1056: dtmsales.Columns.Add("pack_size")
1057: dtmsales.Columns.Add("comp_name")
1058: dtmsales.Columns.Add("comp_code")
1059: dtmsales.Columns.Add("BatchNum")
1060: dtmsales.Columns.Add("exp_date")
1061: dtmsales.Columns.Add("pts")
1062: dtmsales.Columns.Add("ptr")
1063: dtmsales.Columns.Add("mrp")
1064: dtmsales.Columns.Add("HSNCODE")
1065: dtmsales.Columns.Add("GST")
1066: Dim dr_m As DataRow
1067: Dim txtheaderm As String = ""
1068: Dim sbcontentm As String = ""
1069: Dim sbm As System.Text.StringBuilder = New System.Text.StringBuilder()
1070: sbm.Clear()
1071: txtheaderm = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
1072: sbm.AppendLine(txtheaderm)
1073: cp1 = 0
1075: cp1 = rs2.Rows.Count - 1
1076: Do While ipcheck < rs2.Rows.Count
1077:     mpWriteToTextFile(cpindex, "M Sales Row:" & ipcheck + 1, 1)
1078:     Wait.ProgressBar1.Value = ipcheck
1079:     Mytable5_.MoveFirst()
1080:     Mytable5_.Find("invno='" & rs2.Rows(ipcheck)("invno").ToString & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
1081:     s_do1 = stockist
1082:     s_do2 = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy")
1083:     s_do3 = LTrim(Str(rs2.Rows(ipcheck)("pNO1").ToString))
1084:     Mytable8_.MoveFirst()
1085:     Mytable8_.Find("pno1=" & Val(rs2.Rows(ipcheck)("pNO1").ToString), 0, ADODB.SearchDirectionEnum.adSearchForward)
1086:     s_do4 = Mytable8_.Fields("pname").Value
1087:     s_do5 = LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value))
1088:     Mytable3_.MoveFirst()
1089:     Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value), 0, ADODB.SearchDirectionEnum.adSearchForward)
1090:     s_do6 = Mytable3_.Fields("pname").Value   '' company name
1091:     s_do7 = Mytable3_.Fields("pcode").Value  '' company code
1092:     s_do8 = rs2.Rows(ipcheck)("batchno").ToString
1093:     Dim fArow() As DataRow
          ' Cleared for each M row so that a product and batch missing from dstopening gets an
          ' empty expiry instead of the previous row's value. As in the S section, the first
          ' matching dstopening row decides the value. Its expdate is pushed to the last day of
          ' its month and formatted MM/yyyy. For example, 15 Nov 2023 becomes 30 Nov 2023 and then
          ' "11/2023". The text field is padded to 8 characters. In the JSON the expiry is always
          ' written as a quoted string, even when it is empty.
          s_do9 = ""
1094:     fArow = dstopening.Select("pno1=" & s_do3.ToString & " and batchno=" & "'" & s_do8.Replace("'", "''") & "'" & "")
1095:     If fArow.Length > 0 Then
1096:         If IsDBNull(fArow(0)("expdate")) Then
1097:             s_do9 = ""
1098:         Else
1099:             Dim zz As New Date
1100:             Dim zz1 As New Date
1101:             zz1 = fArow(0)("expdate")
1102:             zz = New Date(zz1.Year, zz1.Month, Date.DaysInMonth(zz1.Year, zz1.Month))
1103:             s_do9 = Format(zz, "MM/yyyy")
1104:         End If
1105:     End If
1106:     rs8 = mpReturnDatatable("select stock.purchaserate from stock where pno1=" & LTrim(Str(rs2.Rows(ipcheck)("pNO1").ToString)) & " and batchno='" & rs2.Rows(ipcheck)("batchno").ToString & "'", G_DtoleCon)
1108:     s_do10 = rs8.Rows(0)("purchaserate").ToString
1109:     s_do11 = rs2.Rows(ipcheck)("rate").ToString
1110:     s_do12 = rs2.Rows(ipcheck)("mrp").ToString
1111:     Mytable70_.MoveFirst()
1112:     s_do14 = CStr(0)
1113:     Mytable70_.Filter = "taxname='" & rs2.Rows(ipcheck)("taxper").ToString & "'"
1114:     Do While Mytable70_.EOF = False
1115:         s_do14 = Val(s_do14) + Val(Mytable70_.Fields("percent").Value.ToString)
1116:         Mytable70_.MoveNext()
1117:     Loop
1118:     Mytable70_.Filter = ""
1119:     s_do13 = Mytable8_.Fields("prodpack").Value.ToString
1120:     Using selsalesreturn
1122:         ss21 = "insert into " & mfilename & ".dbf(STK_CODE,INV_DATE,prod_CODE,PROD_NAME,PACK_SIZE,PACK_SIZE,COMP_NAME,COMP_CODE,BATCHNUM,EXP_DATE,PTS,PTR,MRP,HSNCODE,GST) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
1123:         selsalesreturn = New OleDb.OleDbCommand(ss21, dbfcon)
1124:         selsalesreturn.Parameters.AddWithValue("@STK_CODE", s_do1)
1125:         selsalesreturn.Parameters.AddWithValue("@INV_DATE", s_do2)
1126:         selsalesreturn.Parameters.AddWithValue("@prod_CODE", s_do3)
1127:         selsalesreturn.Parameters.AddWithValue("@prod_name", s_do4)
1128:         selsalesreturn.Parameters.AddWithValue("@pack_size", s_do5)
1129:         selsalesreturn.Parameters.AddWithValue("@comp_name", s_do6)
1130:         selsalesreturn.Parameters.AddWithValue("@comp_code", s_do7)
1131:         selsalesreturn.Parameters.AddWithValue("@BatchNum", s_do8)
1132:         selsalesreturn.Parameters.AddWithValue("@EXP_DATE", s_do9)
1133:         selsalesreturn.Parameters.AddWithValue("@pts", s_do10)
1134:         selsalesreturn.Parameters.AddWithValue("@ptr", s_do11)
1135:         selsalesreturn.Parameters.AddWithValue("@mrp", s_do12)
1136:         selsalesreturn.Parameters.AddWithValue("@HSNCODE", s_do13)
1137:         selsalesreturn.Parameters.AddWithValue("@GST", s_do14)
1139:         sbcontentm = s_do1.PadRight(5) & "|" & s_do2.PadRight(8) & "|" & s_do3.PadRight(10) & "|" & s_do4.PadRight(50) & "|" & s_do5.PadRight(50) & "|" & s_do6.PadRight(50) & "|" & s_do7.PadRight(10) & "|" & s_do8.PadRight(20) & "|" & s_do9.PadRight(8) & "|" & s_do10.PadRight(8) & "|" & s_do11.PadRight(8) & "|" & s_do12.PadRight(8) & "|" & s_do13.PadRight(10) & "|" & s_do14.PadRight(3)
1140:         sbm.AppendLine(sbcontentm)
1141:         dr_m = dtmsales.NewRow()
1142:         dr_m("STK_CODE") = s_do1
1143:         dr_m("inv_date") = s_do2
1144:         dr_m("prod_CODE") = s_do3
1145:         dr_m("prod_name") = s_do4
1146:         dr_m("pack_size") = s_do5
1147:         dr_m("comp_name") = s_do6
1148:         dr_m("comp_code") = s_do7
1149:         dr_m("BatchNum") = s_do8
1150:         dr_m("exp_date") = s_do9
1151:         dr_m("pts") = s_do10
1152:         dr_m("PTR") = s_do11
1153:         dr_m("MRP") = s_do12
1154:         dr_m("HSNCODE") = s_do13
1155:         dr_m("GST") = s_do14
1156:         dtmsales.Rows.Add(dr_m)
1157:         If ipcheck = 0 Then
1158:             ss14.Append("[")
1159:         End If
1160:         ss14.Append("{")
1161:         ss14.Append("""" & "STK_CODE" & """" & ":" & """" & s_do1 & """" & ",")
1162:         ss14.Append("""" & "inv_date" & """" & ":" & """" & s_do2 & """" & ",")
1163:         ss14.Append("""" & "prod_CODE" & """" & ":" & """" & s_do3 & """" & ",")
1164:         ss14.Append("""" & "prod_name" & """" & ":" & """" & JsonText(s_do4) & """" & ",")
1165:         ss14.Append("""" & "pack_size" & """" & ":" & """" & s_do5 & """" & ",")
1166:         ss14.Append("""" & "comp_name" & """" & ":" & """" & JsonText(s_do6) & """" & ",")
1167:         ss14.Append("""" & "comp_code" & """" & ":" & """" & s_do7 & """" & ",")
1168:         ss14.Append("""" & "BatchNum" & """" & ":" & """" & s_do8 & """" & ",")
1169:         ss14.Append("""" & "EXP_DATE" & """" & ":" & """" & s_do9 & """" & ",")
1170:         ss14.Append("""" & "pts" & """" & ":" & Val(s_do10) & ",")
1171:         ss14.Append("""" & "PTR" & """" & ":" & Val(s_do11) & ",")
1172:         ss14.Append("""" & "MRP" & """" & ":" & Val(s_do12) & ",")
1173:         ss14.Append("""" & "HSNCODE" & """" & ":" & Val(s_do13) & ",")
1174:         ss14.Append("""" & "GST" & """" & ":" & Val(s_do14))
1175:         If ipcheck = cp1 Then
1176:             ss14.Append("}")
1177:             ss14.Append("]")
1178:         Else
1179:             ss14.Append("},")
1180:         End If
1181:     End Using
1182:     ipcheck = ipcheck + 1
1183: Loop
1184: My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm7, sbm.ToString(), False)
1185: My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm7, ss14.ToString(), False)
1186: '''''''''''''''''summary''''''''''''''''''''
1223: Dim ss32 As String = ""
1187: Dim ss32_1 As String = ""
1196: Dim ss32_2 As String = ""
1205: Dim ss32_3 As String = ""
1214: Dim ss32_4 As String = ""
1188: ss32_1 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,"
1189: ss32_1 = ss32_1 & "party.pname As CompanyName,product.company,"
1190: ss32_1 = ss32_1 & "  stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate"
1191: ss32_1 = ss32_1 & " from ((((sale inner join saledetail On sale.invno=saledetail.invno) "
1192: ss32_1 = ss32_1 & " inner join stock On saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno) "
1193: ss32_1 = ss32_1 & " inner join product On saledetail.pno1=product.pno1) "
1194: ss32_1 = ss32_1 & " left join party On product.company=party.pcode)"
1195: ss32_1 = ss32_1 & " where (sale.invdate between " & ss15_f1 & " and " & ss16_t1 & ")"
1197: ss32_2 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,"
1198: ss32_2 = ss32_2 & "party.pname As CompanyName,product.company,"
1199: ss32_2 = ss32_2 & "  stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate"
1200: ss32_2 = ss32_2 & " from ((((purchase inner join purchasedetail On purchase.sno=purchasedetail.sno) "
1201: ss32_2 = ss32_2 & " inner join stock On purchasedetail.pno1=stock.pno1 And purchasedetail.batchno=stock.batchno) "
1202: ss32_2 = ss32_2 & " inner join product On purchasedetail.pno1=product.pno1) "
1203: ss32_2 = ss32_2 & " left join party On product.company=party.pcode)"
1204: ss32_2 = ss32_2 & " where (purchase.sdate between " & ss15_f1 & " and " & ss16_t1 & ")"
1206: ss32_3 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,"
1207: ss32_3 = ss32_3 & "party.pname As CompanyName,product.company,"
1208: ss32_3 = ss32_3 & "  stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate"
1209: ss32_3 = ss32_3 & " from ((((credit inner join creditdetail On credit.creditno=creditdetail.creditno) "
1210: ss32_3 = ss32_3 & " inner join stock On creditdetail.pno1=stock.pno1 And creditdetail.batchno=stock.batchno) "
1211: ss32_3 = ss32_3 & " inner join product On creditdetail.pno1=product.pno1) "
1212: ss32_3 = ss32_3 & " left join party On product.company=party.pcode)"
1213: ss32_3 = ss32_3 & " where (credit.creditdate between " & ss15_f1 & " and " & ss16_t1 & ") and creditdetail.status='F'"
1215: ss32_4 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,"
1216: ss32_4 = ss32_4 & "party.pname As CompanyName,product.company,"
1217: ss32_4 = ss32_4 & "  stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate"
1218: ss32_4 = ss32_4 & " from ((((debit inner join debitdetail On debit.creditno=debitdetail.creditno) "
1219: ss32_4 = ss32_4 & " inner join stock On debitdetail.pno1=stock.pno1 And debitdetail.batchno=stock.batchno) "
1220: ss32_4 = ss32_4 & " inner join product On debitdetail.pno1=product.pno1) "
1221: ss32_4 = ss32_4 & " left join party On product.company=party.pcode)"
1222: ss32_4 = ss32_4 & " where (debit.creditdate between " & ss15_f1 & " and " & ss16_t1 & ") and debitdetail.status='F'"
1224: ss32 = ss32_1 & " union all " & ss32_2 & " union all " & ss32_3 & " union all " & ss32_4
1225: ss32 = " select distinct * from (" & ss32 & ") as dd order by dd.pname"
1226: rs28_4 = mpReturnDatatable(ss32, G_DtoleCon)
1229: Wait.Command1.Text = "Inserting Sales And Stock..."
1230: Wait.Command1.Text = "Inserting Sales And Stock Header..."
1231: Application.DoEvents()
1232: ipcheck = 0
1233: mpWriteToTextFile(cpindex, "Sales And Stock Insert", 1)
1234: Dim s_do1_r13, s_do2_r13, s_do3_r13, s_do4_r13, s_do5_r13 As String
1235: s_do1_r13 = ""
1236: s_do2_r13 = ""
1237: s_do3_r13 = ""
1238: s_do4_r13 = ""
1239: s_do5_r13 = ""
1243: Dim sb3_r13 As System.Text.StringBuilder = New System.Text.StringBuilder()
1244: sb3_r13.Clear()
1245: s_do1_r13 = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"
1247: Dim s_do1_r131, s_do2_r131, s_do3_r131, s_do4_r131, s_do5_r131, s_do6_r131, s_do7_r131, s_do8_r131, s_do9_r131 As String
1248: s_do1_r131 = ""
1249: s_do2_r131 = ""
1250: s_do3_r131 = ""
1251: s_do4_r131 = ""
1252: s_do5_r131 = ""
1253: s_do6_r131 = ""
1254: s_do7_r131 = ""
1255: s_do8_r131 = ""
1256: s_do9_r131 = ""
1257: s_do1_r131 = "H"
1258: s_do2_r131 = "1.1"
1259: s_do3_r131 = stockist
1260: s_do4_r131 = Format(Date.Now, "ddMMyyyy")
1261: s_do5_r131 = Format(cdt1, "ddMMyyyy")
1262: s_do6_r131 = Format(cdt2, "ddMMyyyy")
1263: s_do7_r131 = "2200"
1264: s_do8_r131 = Format(Date.Now, "ddMMyyyy")
1265: s_do9_r131 = Format(Date.Now, "HHmmss")
1266: Wait.ProgressBar1.Maximum = rs28_4.Rows.Count + 1
1267: Wait.ProgressBar1.Minimum = 0
1268: Wait.ProgressBar1.Value = rs28_4.Rows.Count + 1
1271: s_do2_r13 = "H|1.1|" & s_do3_r131.PadRight(5) & "|" & s_do4_r131.PadRight(8) & "|" & s_do5_r131.PadRight(8) & "|" & s_do6_r131.PadRight(8) & "|" & s_do7_r131.PadRight(5) & "|" & s_do8_r131.PadRight(8) & "|" & s_do9_r131.PadRight(8)
1272: sb3_r13.AppendLine(s_do2_r13)
1273: My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm8, sb3_r13.ToString(), False)
1274: ss13.Append("{")
1275: ss13.Append("""header""" & ":")
1276: ss13.Append("[{")
1277: ss13.Append("""RECORD_TYPE""" & ":" & """H""" & ",")
1278: ss13.Append("""DOCUMENT_VERSION""" & ":" & """1.1""" & ",")
1279: ss13.Append("""SUPPLIEER_CODE""" & ":" & """" & s_do3_r131 & """" & ",")
1280: ss13.Append("""SS_GEN_DATE""" & ":" & """" & s_do4_r131 & """" & ",")
1281: ss13.Append("""PERIOD_START_DATE""" & ":" & """" & s_do5_r131 & """" & ",")
1282: ss13.Append("""PERIOD_END_DATE""" & ":" & """" & s_do6_r131 & """" & ",")
1283: ss13.Append("""SOURCE_ID""" & ":" & """" & s_do7_r131 & """" & ",")
1284: ss13.Append("""CREATED_DATE""" & ":" & """" & s_do8_r131 & """" & ",")
1285: ss13.Append("""CREATED_TIME""" & ":" & """" & s_do9_r131 & """")
1286: ss13.Append("}]")
1288: Wait.ProgressBar1.Maximum = rs28_4.Rows.Count + 1
1289: Wait.ProgressBar1.Minimum = 0
1290: Wait.Command1.Text = "Inserting Stock & sales Transaction..."
1291: Application.DoEvents()
1292: Dim s_do10_r13, s_do11_r13, s_do12_r13, s_do13_r13, s_do14_r13, s_do15_r13, s_do16_r13, s_do17_r13, s_do18_r13, s_do9_r13, s_do19_r13, s_do20_r13, s_do21_r13, s_do22_r13, s_do23_r13, s_do24_r13, s_do25_r13, s_do26_r13 As String
1293: Dim sb3_r131 As System.Text.StringBuilder = New System.Text.StringBuilder()
1294: sb3_r131.Clear()
1295: s_do3_r13 = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"
1296: s_do10_r13 = ""
1297: s_do11_r13 = ""
1298: s_do12_r13 = ""
1299: s_do13_r13 = ""
1300: s_do14_r13 = ""
1301: s_do15_r13 = ""
1302: s_do16_r13 = ""
1303: s_do17_r13 = ""
1304: s_do18_r13 = ""
      ' s_do9_r13 is GOODS_RECEIVED_FREE. In both the text line and the JSON it comes right after
      ' s_do18_r13 (GOODS_RECEIVED), not in the order of the variable numbers.
      s_do9_r13 = ""
1305: s_do19_r13 = ""
1306: s_do20_r13 = ""
1307: s_do21_r13 = ""
1308: s_do22_r13 = ""
1309: s_do23_r13 = ""
1310: s_do24_r13 = ""
1311: s_do25_r13 = ""
1312: s_do26_r13 = ""
1313: ipcheck = 0
1314: mpWriteToTextFile(cpindex, "Stock & sales Transaction", 1)
      ' Each T line covers one distinct row of rs28_4, and the opening stock is taken as of cdt1.
      ' Quantities are summed per product and batch over the period. A sum with no matching lines
      ' comes back as DBNull and is written as "0".
      cp1 = 0
1315: cp1 = rs28_4.Rows.Count - 1
1316: Dim prdid As String
1318: Do While ipcheck < rs28_4.Rows.Count
1319:     mpWriteToTextFile(cpindex, "Stock & sales Transaction Row:" & ipcheck + 1, 1)
1320:     Wait.ProgressBar1.Value = ipcheck
1321:     s_do10_r13 = "T"
1322:     s_do11_r13 = LTrim(Str(rs28_4.Rows(ipcheck)("pno1").ToString))
1323:     prdid = s_do11_r13
1324:     Mytable8_.MoveFirst()
1325:     Mytable8_.Find("pno1=" & s_do11_r13, 0, ADODB.SearchDirectionEnum.adSearchForward)
1327:     s_do13_r13 = LTrim(Str(Mytable8_.Fields("company").Value))
1328:     s_do14_r13 = Mytable8_.Fields("pname").Value
1329:     s_do15_r13 = rs28_4.Rows(ipcheck)("batchno").ToString
1317:     Dim fArow() As DataRow
          ' Cleared for each T line. The expiry is not taken from this rs28_4 row's own expdate
          ' column; it is looked up again in dstopening by product number and batch, and the first
          ' match wins. A matched date is moved to its month end and written as MM/yyyy, so 5 Jan
          ' 2024 gives "01/2024". When no row matches, or expdate is null, the EXPIRY_DATE field
          ' is empty: spaces in the padded text line and "" in the JSON transaction object.
          s_do16_r13 = ""
1330:     fArow = dstopening.Select("pno1=" & s_do11_r13.ToString & " and batchno=" & "'" & s_do15_r13.Replace("'", "''") & "'" & "")
1331:     If fArow.Length > 0 Then
1332:         If IsDBNull(fArow(0)("expdate")) Then
1333:             s_do16_r13 = ""
1334:         Else
1335:             Dim zz As New Date
1336:             Dim zz1 As New Date
1337:             zz1 = fArow(0)("expdate")
1338:             zz = New Date(zz1.Year, zz1.Month, Date.DaysInMonth(zz1.Year, zz1.Month))
1339:             s_do16_r13 = Format(zz, "MM/yyyy")
1340:         End If
1341:     End If
1342:     s_do17_r13 = ReturnOpeningStock_Oledb(Val(prdid), cdt1, G_con.ConnectionString, "", "'" & s_do15_r13 & "'") ''''''''''''OPENINGSTOCKSSSSSSSSSSS
1344:     s_do18_r13 = "0"
1346:     Dim ds1 = New DataTable
1347:     Dim ss32_90 As String = String.Empty
1348:     ss32_90 = "Select sum(qtybilled) As qt1,sum(qtyfree) as qtyfree from purchasedetail where sno In (Select purchase.sno from purchase where (sdate between " & ss15_f1 & " and " & ss16_t1 & ")) And pno1 = " & LTrim(Str(prdid)) & " and batchno='" & s_do15_r13 & "'"
1349:     ds1 = mpReturnDatatable(ss32_90, G_DtoleCon)
1350:     If ds1.Rows.Count > 0 Then
1351:         If IsDBNull(ds1.Rows(0)("qt1")) = False Then
1352:             s_do18_r13 = ds1.Rows(0)("qt1").ToString
1353:         Else
1354:             s_do18_r13 = "0"
1355:         End If
1356:         If IsDBNull(ds1.Rows(0)("qtyfree")) = False Then
1357:             s_do9_r13 = ds1.Rows(0)("qtyfree").ToString
1358:         Else
1359:             s_do9_r13 = "0"
1360:         End If
1361:     Else
1362:         s_do18_r13 = "0"
1363:         s_do9_r13 = "0"
1364:     End If
1365:     '''''''''''purchasedebit
1366:     s_do19_r13 = "0"
1367:     s_do20_r13 = "0"
1368:     Dim dt_r13_1 As New DataTable
1369:     Dim ss32_91 As String = String.Empty
1370:     ss32_91 = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty from debitdetail inner join debit On debitdetail.creditno = debit.creditno where debit.creditno In (Select debit.creditno from debit where (creditdate  between " & ss15_f1 & " and " & ss16_t1 & ")) And pno1 = " & LTrim(Str(prdid)) & " and batchno='" & s_do15_r13 & "' and debitdetail.status='F'"
1371:     dt_r13_1 = mpReturnDatatable(ss32_91, G_DtoleCon)
1372:     If dt_r13_1.Rows.Count > 0 Then
1373:         If IsDBNull(dt_r13_1.Rows(0)("qt1")) = False Then
1374:             s_do19_r13 = dt_r13_1.Rows(0)("qt1").ToString
1375:         Else
1376:             s_do19_r13 = "0"
1377:         End If
1378:         If IsDBNull(dt_r13_1.Rows(0)("freeqty")) = False Then
1379:             s_do20_r13 = dt_r13_1.Rows(0)("freeqty").ToString
1380:         Else
1381:             s_do20_r13 = "0"
1382:         End If
1383:     Else
1384:         s_do19_r13 = "0"
1385:         s_do20_r13 = "0"
1386:     End If
1387:     '''''''''''purchasedebit
1388:     '''''''''''''''''''sales_return_Claim price diff
1389:     s_do24_r13 = "0"
1390:     s_do25_r13 = "0"
1391:     Dim dt_r13_3 As DataTable
1392:     Dim sql22_r13 As String
1393:     sql22_r13 = "Select sum(quantity) As qt1,sum(quantityfree) as qtyfree from creditdetail where creditno In  (Select credit.creditno from credit where  (credit.creditdate  between " & ss15_f1 & " and " & ss16_t1 & ")) And pno1 = " & LTrim(Str(prdid)) & " and batchno='" & s_do15_r13 & "' and creditdetail.status='F'"
1394:     dt_r13_3 = mpReturnDatatable(sql22_r13, G_DtoleCon)
1395:     If dt_r13_3.Rows.Count > 0 Then
1396:         If IsDBNull(dt_r13_3.Rows(0)("qt1")) = False Then
1397:             s_do24_r13 = (Val(s_do24_r13) + (dt_r13_3.Rows(0)("qt1"))).ToString
1398:         Else
1399:             s_do24_r13 = "0"
1400:         End If
1401:         If IsDBNull(dt_r13_3.Rows(0)("qtyfree")) = False Then
1402:             s_do25_r13 = (Val(s_do25_r13) + (dt_r13_3.Rows(0)("qtyfree"))).ToString
1403:         Else
1404:             s_do25_r13 = "0"
1405:         End If
1406:     Else
1407:         s_do24_r13 = "0"
1408:         s_do25_r13 = "0"
1409:     End If
1410:     '''''''''''''''''''sales_return_Claim price diff
1411:     '''''''''''''''sales
1414:     Dim dt_r13_4 As New DataTable
1415:     Dim sql_r131_2 As String = String.Empty
1416:     sql_r131_2 = "Select sum(quantity) As qt1,sum(freequantity) As freeqty from saledetail inner join sale On saledetail.invno = sale.invno   where sale.invno In (Select sale.invno from sale    where (invdate  between " & ss15_f1 & " and " & ss16_t1 & ")) And pno1 = " & LTrim(Str(prdid)) & " and batchno='" & s_do15_r13 & "'"
1417:     dt_r13_4 = mpReturnDatatable(sql_r131_2, G_DtoleCon)
1418:     If dt_r13_4.Rows.Count > 0 Then
1419:         If IsDBNull(dt_r13_4.Rows(0)("qt1")) = False Then
1420:             s_do21_r13 = dt_r13_4.Rows(0)("qt1").ToString
1421:         Else
1422:             s_do21_r13 = "0"
1423:         End If
1424:         If IsDBNull(dt_r13_4.Rows(0)("freeqty")) = False Then
1425:             s_do22_r13 = dt_r13_4.Rows(0)("freeqty").ToString
1426:         Else
1427:             s_do22_r13 = "0"
1428:         End If
1429:     Else
1430:         s_do21_r13 = "0"
1431:         s_do22_r13 = "0"
1432:     End If
1433:     '''''''''''''''''sales
1434:     '''''''''''''''''adjustment(shortage entry)
1436:     Dim s_do23_r29 As String = "0"
1437:     Dim dt_r131_29 As New DataTable
1438:     Dim sql_r131_29 As String = String.Empty
1439:     sql_r131_29 = "Select sum(quantity+freequantity) As qt1 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno   where shortage.invno In (Select shortage.invno from shortage    where (invdate  between " & ss15_f1 & " and " & ss16_t1 & ")) And pno1 = " & LTrim(Str(prdid)) & " and batchno='" & s_do15_r13 & "'"
1440:     dt_r131_29 = mpReturnDatatable(sql_r131_29, G_DtoleCon)
1441:     If dt_r131_29.Rows.Count > 0 Then
1442:         If IsDBNull(dt_r131_29.Rows(0)("qt1")) = False Then
1443:             s_do23_r29 = dt_r131_29.Rows(0)("qt1").ToString
1444:         Else
1445:             s_do23_r29 = "0"
1446:         End If
1447:     Else
1448:         s_do23_r29 = "0"
1449:     End If
1450:     '''''''''''''''''adjustment(shortage entry)
1451:     '''''''''''''''''adjustment(surplus entry)
1453:     Dim s_do24_r29 As String = "0"
1454:     Dim dt_r131_30 As New DataTable
1455:     Dim sql_r131_30 As String = String.Empty
1456:     sql_r131_30 = "Select sum(quantity+freequantity) As qt1 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno  where surplus.invno In (Select surplus.invno from surplus  where (invdate  between " & ss15_f1 & " and " & ss16_t1 & ")) And pno1 = " & LTrim(Str(prdid)) & " and batchno='" & s_do15_r13.Replace("'", "''") & "'"
1457:     dt_r131_30 = mpReturnDatatable(sql_r131_30, G_DtoleCon)
1458:     If dt_r131_30.Rows.Count > 0 Then
1459:         If IsDBNull(dt_r131_30.Rows(0)("qt1")) = False Then
1460:             s_do24_r29 = dt_r131_30.Rows(0)("qt1").ToString
1461:         Else
1462:             s_do24_r29 = "0"
1463:         End If
1464:     Else
1465:         s_do24_r29 = "0"
1466:     End If
1467:     s_do23_r13 = CStr(CDbl(s_do24_r29) - CDbl(s_do23_r29))   ''' surplus minus shortage gives the adjustment
1468:     '''''''''''''''''adjustment(surplus entry)
1471:     s_do26_r13 = ReturnOpeningStock_Oledb(Val(s_do11_r13), cdt2.AddDays(1), G_con.ConnectionString, "", "'" & s_do15_r13 & "'")  ''''''opening_stock
1473:     s_do4_r13 = "T|" & s_do11_r13.PadRight(10) & "|" & s_do12_r13.PadRight(9) & "|" & s_do13_r13.PadRight(5) & "|" & s_do14_r13.PadRight(50) & "|" & s_do15_r13.PadRight(30) & "|" & s_do16_r13.PadRight(8) & "|" & s_do17_r13.PadRight(7) & "|" & s_do18_r13.PadRight(7) & "|" & s_do9_r13.PadRight(7) & "|" & s_do19_r13.PadRight(7) & "|" & s_do20_r13.PadRight(7) & "|" & s_do21_r13.PadRight(7) & "|" & s_do22_r13.PadRight(7) & "|" & s_do24_r13.PadRight(7) & "|" & s_do25_r13.PadRight(7) & "|" & s_do23_r13.PadRight(7) & "|" & s_do26_r13.PadRight(7)
1474:     sb3_r131.AppendLine(s_do4_r13)
1475:     If ipcheck = 0 Then
1477:         ss13.Append(",")
1478:         ss13.Append("""transaction""" & ":")
1479:         ss13.Append("[")
1481:     End If
1482:     ss13.Append("{")
1483:     ss13.Append("""RECORD_TYPE""" & ":" & """T""" & ",")
1484:     ss13.Append("""Prod_Code""" & ":" & """" & s_do11_r13 & """" & ",")
1485:     ss13.Append("""PRODUCT_IUC""" & ":" & """" & s_do12_r13 & """" & ",")
1486:     ss13.Append("""IMS_COMPANY_CODE""" & ":" & """" & s_do13_r13 & """" & ",")
1487:     ss13.Append("""PRODUCT_NAME""" & ":" & """" & JsonText(s_do14_r13) & """" & ",")
1488:     ss13.Append("""BATCH_NUMBER""" & ":" & """" & s_do15_r13 & """" & ",")
1489:     ss13.Append("""EXPIRY_DATE""" & ":" & """" & s_do16_r13 & """" & ",")
1490:     ss13.Append("""OPENING_STOCK""" & ":" & Val(s_do17_r13) & ",")
1491:     ss13.Append("""GOODS_RECEIVED""" & ":" & Val(s_do18_r13) & ",")
1492:     ss13.Append("""GOODS_RECEIVED_FREE""" & ":" & Val(s_do9_r13) & ",")
1493:     ss13.Append("""PURCHASE_RETURN""" & ":" & Val(s_do19_r13) & ",")
1494:     ss13.Append("""PURCHASE_RETURN_FREE""" & ":" & Val(s_do20_r13) & ",")
1495:     ss13.Append("""SECONDARY_SALES""" & ":" & """" & Val(s_do21_r13) & """" & ",")
1496:     ss13.Append("""SECONDARY_SALES_FREE""" & ":" & Val(s_do22_r13) & ",")
1497:     ss13.Append("""SALES_RETURN""" & ":" & Val(s_do24_r13) & ",")
1498:     ss13.Append("""SALES_RETURN_FREE""" & ":" & Val(s_do25_r13) & ",")
1499:     ss13.Append("""ADJUSTMENTS""" & ":" & Val(s_do23_r13) & ",")
1500:     ss13.Append("""CLOSING_STOCK""" & ":" & Val(s_do26_r13))
1502:     If ipcheck = cp1 Then
1503:         ss13.Append("}")
1504:         ss13.Append("]")
1505:     Else
1506:         ss13.Append("},")
1507:     End If
1508:     ipcheck = ipcheck + 1
1509: Loop
1510: My.Computer.FileSystem.WriteAllText(WArea & "\" & fnm8, sb3_r131.ToString(), True)
1512: ss13.Append("}")
1513: My.Computer.FileSystem.WriteAllText(WArea & "\" & jsonfnm8, ss13.ToString(), False)
1515: Wait.ProgressBar1.Value = rs28_4.Rows.Count + 1
1516: Wait.Hide()
1517: u = InputBox("Enter Target ")
1521: If u = "" Then
1522:     u1 = WArea
1523: Else
1524:     u1 = u
1525: End If
1527: Dim zipf As New ZipFile()
1528: Dim zp As String = "IMS_" & stockist & "_" & Format(cdt1, "dd") & Format(cdt2, "dd") & Format(cdt1, "MM") & Format(cdt1, "yy")
1529: u2 = u1 & "\" & zp
      ' The five text files written above for this stockist and period go into the zip.
1530: Dim zparray() As String = {WArea & "\" & fnm1, WArea & "\" & fnm2, WArea & "\" & fnm3, WArea & "\" & fnm7, WArea & "\" & fnm8}
1532: For Each zf In zparray
1533:     zipf.AddFile(zf, "")
1534: Next
1535: If Not u2.ToUpper.Contains(".ZIP") Then
1536:     u2 = u2 & ".zip"
1537: End If
1538: zipf.Save(u2)
1539: zipf.Dispose()
1540: If System.IO.File.Exists(u2) Then
1541:     flg = 1
1542: End If
1543: If flg Then
1544:     MsgBox("!! Back Up Completed !!")
1545: Else
1546:     MsgBox("!! Back Up Not Completed !!")
1547: End If
1548: MsgBox("Import Completed", MsgBoxStyle.Information)
1549: Wait.Close()
1550: Exit Sub
' On Error GoTo with Resume Next means any failing statement is logged to ImsError.txt with its
' description and number, and execution continues at the next statement. A failed lookup therefore
' never stops the export; the row is still written, using whatever values the fields already hold.
Err1:
1551:     If System.IO.File.Exists(cpindex) Then
1552:         mpWriteToTextFile(cpindex, Err.Description & " " & Err.Number, 1)
1553:     Else
1554:         mpWriteToTextFile(cpindex, Err.Description & " " & Err.Number, 0)
1555:     End If
1556:     Resume Next
    End Sub
End Module
