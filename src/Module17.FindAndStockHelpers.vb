' Helpers for a stock and billing program that match search words against text, build packing-unit
' labels, total opening and closing stock, run an archiver program and test internet access. The
' packing routine reads the shared DAO tables Mytable8 and Mytable4 and leaves their Index set to
' product1 and unit1 for later callers. The stock routine takes its period dates and ADO
' connection string from ModuleGlobalMain. The archiver runner starts programs from the WArea
' folder.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DAO
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Net
Imports Ionic.Zip
Partial Module Module17
    ''' <summary>
    ''' Returns True when every space-separated word of P_Source occurs in P_Target in the same
    ''' order, ignoring case and the target's spaces. Example: source "red box" and target "Big Red
    ''' Box" give "BIGREDBOX"; RED is found at 4, so the search resumes at 7 and BOX is found there,
    ''' giving True. Source "box red" finds BOX at 7, then RED is sought from 10 and missed, giving
    ''' False.
    ''' </summary>
    Public Function SK_FindString(ByRef P_Source, ByRef P_Target) As Boolean
        Dim S1, s2, s3, s4, s5, st, sl, el1, s6
        Dim sk As String
        Dim s7 As String
        s7 = UCase(P_Target)
        s7 = Replace(s7, " ", "")
        sl = UCase(LTrim(RTrim(P_Source)))
        s6 = Len(sl)
        s4 = 1
        Do While s6 <> 0
            S1 = ""
            ' Takes the text before the first space as the next word and keeps the trimmed rest,
            ' so runs of spaces never yield an empty word.
            For st = 1 To s6 Step 1
                s2 = Mid(sl, st, 1)
                If s2 = " " Then
                    S1 = Left(sl, st - 1)
                    S1 = LTrim(RTrim(S1))
                    sl = Right(sl, s6 - st)
                    sl = LTrim(RTrim(sl))
                    Exit For
                End If
            Next st
            ' The last word has no trailing space, so whatever is left in sl becomes the word and
            ' sl is emptied to end the loop.
            If S1 = "" Then If sl <> "" Then S1 = LTrim(RTrim(sl)) : sl = ""
            sk = S1
            s5 = Len(S1)
            ' Searching from s4, just past the previous match, is what enforces the word order;
            ' the first miss stops the loop with el1 = 0.
            s3 = InStr(s4, s7, sk)
            If s3 = 0 Then el1 = 0 : Exit Do
            s4 = s3 + s5
            el1 = 5
            s6 = Len(sl)
        Loop
        If el1 = 0 Then SK_FindString = False Else SK_FindString = True
    End Function

    ''' <summary>
    ''' Same matching as SK_FindString, but On Error Resume Next makes a runtime error skip to the
    ''' next statement instead of reaching the caller.
    ''' </summary>
    Public Function SK_FindString_1(ByRef P_Source, ByRef P_Target) As Boolean
        On Error Resume Next
        Dim S1, s2, s3, s4, s5, st, sl, el1, s6
        Dim sk As String
        Dim s7 As String
        s7 = UCase(P_Target)
        s7 = Replace(s7, " ", "")
        sl = UCase(LTrim(RTrim(P_Source)))
        s6 = Len(sl)
        s4 = 1
        Do While s6 <> 0
            S1 = ""
            For st = 1 To s6 Step 1
                s2 = Mid(sl, st, 1)
                If s2 = " " Then
                    S1 = Left(sl, st - 1)
                    S1 = LTrim(RTrim(S1))
                    sl = Right(sl, s6 - st)
                    sl = LTrim(RTrim(sl))
                    Exit For
                End If
            Next st
            If S1 = "" Then If sl <> "" Then S1 = LTrim(RTrim(sl)) : sl = ""
            sk = S1
            s5 = Len(S1)
            s3 = InStr(s4, s7, sk)
            If s3 = 0 Then el1 = 0 : Exit Do
            s4 = s3 + s5
            el1 = 5
            s6 = Len(sl)
        Loop
        If el1 = 0 Then SK_FindString_1 = False Else SK_FindString_1 = True
    End Function
    ''' <summary>
    ''' Builds a quantity label from the product's case counts, the unit's sub-heading names and a
    ''' "cases-packs-loose" packing string, falling back to t1qty split by Pkss. Errors are skipped
    ''' by On Error Resume Next, so a missed Seek leaves the counts or labels empty.
    ''' </summary>
    Public Function RetPackUnit(ByRef ppno, ByRef P_Packing, ByRef unx, ByRef t1qty, ByRef Pkss)
        On Error Resume Next
        Dim sk3, sk4, sk5
        Dim st, rq, Rw, st0, st1, st2, st3, st4, st6

        Mytable8.Index = "product1"
        Mytable8.Seek("=", ppno)
        If Not Mytable8.NoMatch Then
            sk3 = Mytable8.Fields("noofcase").Value
            sk4 = Mytable8.Fields("packing").Value
            sk5 = Mytable8.Fields("dpack").Value
        End If
        Mytable4.Index = "unit1"
        Mytable4.Seek("=", unx)
        If Not Mytable4.NoMatch Then
            st2 = Mytable4.Fields("subhead3").Value & "(" & sk3 & ")"
            st3 = Mytable4.Fields("subhead4").Value & "(" & sk4 & ")"
            st4 = Mytable4.Fields("subhead5").Value & "(" & sk5 & ")"
        End If
        ' P_Packing is split on its first two dashes. With only one dash, rq and Rw stay empty and
        ' only st1 can be chosen.
        st = P_Packing
        st0 = InStr(1, st, "-")
        If st0 > 0 Then
            st1 = Mid(st, 1, st0 - 1)
            st6 = InStr(st0 + 1, st, "-")
            If st6 > 0 Then
                rq = Mid(st, st0 + 1, st6 - (st0 + 1))
                Rw = Mid(st, st6 + 1, Len(st) - (st6))
            End If
        End If

        ' The first positive part wins. For example, "0-3-0" gives "3 " followed by the subhead4
        ' label.
        If Val(st1) > 0 Then
            RetPackUnit = st1 & " " & st2
        ElseIf Val(rq) > 0 Then
            RetPackUnit = rq & " " & st3
        ElseIf Val(Rw) > 0 Then
            RetPackUnit = Rw & " " & st4
        End If

        ' The return value stays Nothing when no packing part is positive, so the total is
        ' expressed in st2 units. For example, t1qty 25 and Pkss 12 give "2-1" with the st2 label,
        ' and 24 gives "2".
        If IsNothing(RetPackUnit) Then
            If t1qty / Pkss = Int(t1qty / Pkss) Then
                RetPackUnit = LTrim(RTrim(Str(CDbl(Format(t1qty / Pkss, "########0"))))) & " " & st2
            Else
                Dim st123, e6x3
                st123 = Int(t1qty / Pkss)
                e6x3 = t1qty Mod Pkss
                RetPackUnit = st123 & "-" & e6x3 & " " & st2
            End If
        End If

    End Function
    ''' <summary>
    ''' Computes opening and closing quantities for product Pno1 by summing purchases, sales and
    ''' credits, including free quantities, over a fresh ADO connection that is closed at the end.
    ''' </summary>
    Public Sub ReturnOpCloseStock(ByRef Pno1, ByRef P_OpQty, ByRef P_ClQty)
        On Error Resume Next
        Dim sk1, sk2, sk3, sk4, Qty1, Qty2, k, m, st, Qty3, el, cx
        Dim c1, c2

        ' Dates are written as mm/dd/yyyy for the # date literals and the text comparisons in the
        ' queries.
        c1 = Format(ModuleGlobalMain.cdt1, "mm/dd/yyyy")
        c2 = Format(ModuleGlobalMain.cdt2, "mm/dd/yyyy")
        Dim Myimporttabl As ADODB.Connection
        Dim rs, rs_1 As ADODB.Recordset

        Myimporttabl = New ADODB.Connection
        rs = New ADODB.Recordset
        rs_1 = New ADODB.Recordset

        Myimporttabl.Open(ModuleGlobalMain.ADOStrcnn)

        '------------------- Qty1 ---------------
        Qty3 = "0"
        Qty1 = 0
        Qty2 = 0
        Qty3 = 0
        ' The product number is placed inside quoted SQL literals, so each apostrophe is doubled
        ' to keep the literal intact.
        st = Replace(Pno1 & "", "'", "''")
        rs.Open("Select Sum(Purchasedetail.qtybilled + Purchasedetail.qtyfree) As Qty From Purchase,Purchasedetail " _
                & "Where Purchase.Sno = Purchasedetail.Sno And Val(Purchasedetail.Pno1) = '" & st & "'" _
                        & " And Purchase.Sdate < #" & c1 & "#", Myimporttabl, ADODB.CursorTypeEnum.adOpenStatic)
        ' Only a non-empty sum is taken; otherwise the quantity is set to zero.
        If rs("Qty").Value <> "" Then Qty1 = rs("Qty").Value Else Qty1 = 0
        rs.Close()

        rs.Open("Select Sum(Saledetail.Quantity + Saledetail.freequantity) As Qty From Sale,Saledetail " _
                & "Where Sale.Invno = Saledetail.Invno And Val(Saledetail.Pno1) = '" & st & "'" _
                        & " And Sale.Invdate < #" & c1 & "#", Myimporttabl, ADODB.CursorTypeEnum.adOpenStatic)
        If rs("Qty").Value <> "" Then Qty2 = rs("Qty").Value Else Qty2 = 0
        rs.Close()

        rs.Open("Select Sum(Creditdetail.Quantity + Creditdetail.quantityfree) As Qty From Credit,Creditdetail " _
                & "Where Credit.Creditno = Creditdetail.Creditno And Val(Creditdetail.Pno1) = '" & st & "'" _
                        & " And Credit.Creditdate < #" & c1 & "#", Myimporttabl, ADODB.CursorTypeEnum.adOpenStatic)
        If rs("Qty").Value <> "" Then Qty3 = rs("Qty").Value Else Qty3 = 0
        rs.Close()

        P_OpQty = 0
        Qty1 = 0
        Qty2 = 0
        P_ClQty = 0
        Qty3 = 0
        P_OpQty = (Qty1 + Qty3) - Qty2

        ' The period queries filter by the formatted date text between c1 and c2, rather than by a
        ' date literal.
        rs.Open("Select Sum(Purchasedetail.qtybilled + Purchasedetail.qtyfree) As Qty From Purchase,Purchasedetail " _
                & "Where Purchase.Sno = Purchasedetail.Sno And Val(Purchasedetail.Pno1) = '" & st & "'" _
                        & " And Format(Purchase.Sdate,'mm/dd/yyyy') between '" & c1 & "' and '" & c2 & "'", Myimporttabl, ADODB.CursorTypeEnum.adOpenStatic)
        If rs("Qty").Value <> "" Then Qty3 = rs("Qty").Value Else Qty3 = 0
        rs.Close()

        rs.Open("Select Sum(Saledetail.Quantity + Saledetail.freequantity) As Qty From Sale,Saledetail " _
                & "Where Sale.Invno = Saledetail.Invno And Val(Saledetail.Pno1) = '" & st & "'" _
                        & " And Format(Sale.Invdate,'mm/dd/yyyy') between '" & c1 & "' and '" & c2 & "'", Myimporttabl, ADODB.CursorTypeEnum.adOpenStatic)
        If rs("Qty").Value <> "" Then Qty1 = rs("Qty").Value Else Qty2 = 0
        rs.Close()

        rs.Open("Select Sum(Creditdetail.Quantity + Creditdetail.quantityfree) As Qty From Credit,Creditdetail " _
                & "Where Credit.Creditno = Creditdetail.Creditno And Val(Creditdetail.Pno1) = '" & st & "'" _
                        & " And Format(Credit.Creditdate,'mm/dd/yyyy') between '" & c1 & "' and '" & c2 & "'", Myimporttabl, ADODB.CursorTypeEnum.adOpenStatic)
        If rs("Qty").Value <> "" Then Qty2 = rs("Qty").Value Else Qty2 = 0
        rs.Close()

        el = 0
        el = Qty1 - Qty2
        ' Here Qty3 holds period purchases, Qty1 period sales and Qty2 period credits. The closing
        ' quantity is the opening quantity plus purchases, minus sales net of credits.
        P_ClQty = (P_OpQty + Qty3) - el

        Myimporttabl.Close()
    End Sub

    ''' <summary>
    ''' Runs the archiver program in WArea (pkzip, rar) with the arguments given and waits for it.
    ''' Returns its exit code: zero means the archive was written.
    ''' </summary>
    Private Function RunWAreaProgram(ByVal program As String, ByVal arguments As String) As Integer
        Dim zipInfo As New System.Diagnostics.ProcessStartInfo(WArea & "\" & program, arguments)
        ' Without the shell the path must name the executable itself; the process handle is needed
        ' for WaitForExit and ExitCode.
        zipInfo.UseShellExecute = False
        ' The caller blocks until the archiver finishes; Using releases the process handle
        ' afterwards.
        Using zipProc As System.Diagnostics.Process = System.Diagnostics.Process.Start(zipInfo)
            zipProc.WaitForExit()
            Return zipProc.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Reports True only when a request to a public web page returns HTTP 200 within five seconds.
    ''' Any exception, such as a timeout, DNS failure or non-success status, yields False.
    ''' </summary>
    Private Function isInternetAvailable() As Boolean
        Try
            Dim httpClient As HttpWebRequest = CType(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            httpClient.Timeout = 5000
            httpClient.Credentials = CredentialCache.DefaultNetworkCredentials
            Using response As HttpWebResponse = CType(httpClient.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
