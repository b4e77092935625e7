' Checks AIOCD pipe-delimited data either as up to four loose files on disk or as one ZIP package,
' and reports the outcome as a Boolean plus a ByRef detail message. For loose files, each present
' file is first rewritten without blank lines. Then the sales-stock marker sequence, its H1/H2/H3
' date range and the exact first line of the other three files are checked. For a ZIP, the package
' name is checked and the four expected entries are read into memory with blank lines dropped. The
' same checks run, and the date range in the name must also equal the header range. The three
' Friend entry points catch every exception and turn it into a detail message.
Imports System.IO
Imports System.Text
Imports Ionic.Zip

Friend NotInheritable Class AioCdFormatGuard

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Normalization runs for all four paths before any content check, so later reads see files
    ''' without blank lines and a leading blank line cannot hide the real first line. With
    ''' requireAllFiles False, a missing path is skipped here and in the File.Exists checks below,
    ''' but at least one file must exist. Any failure returns at once, with detail already set by
    ''' the step that failed.
    ''' </summary>
    Friend Shared Function ValidateAndNormalize(ByVal salesStockPath As String, _
                                               ByVal salesPath As String, _
                                               ByVal customerPath As String, _
                                               ByVal pincodeSalesPath As String, _
                                               ByRef detail As String, _
                                               Optional ByVal requireAllFiles As Boolean = True) As Boolean
        Dim salesStockRangeStart As Date
        Dim salesStockRangeEnd As Date
        Try
            Dim removedBlankLines As Integer = 0
            Dim validatedFileCount As Integer = 0
            ' Each call adds to the two counters by reference. When a required file is missing, or
            ' a present file is empty or blank-only, the helper has already written detail.
            If Not NormalizeIfSelected(salesStockPath, requireAllFiles, removedBlankLines, validatedFileCount, detail) Then Return False
            If Not NormalizeIfSelected(salesPath, requireAllFiles, removedBlankLines, validatedFileCount, detail) Then Return False
            If Not NormalizeIfSelected(customerPath, requireAllFiles, removedBlankLines, validatedFileCount, detail) Then Return False
            If Not NormalizeIfSelected(pincodeSalesPath, requireAllFiles, removedBlankLines, validatedFileCount, detail) Then Return False
            ' Example: with requireAllFiles False and none of the four paths existing,
            ' validatedFileCount stays 0, so the call fails here instead of reporting an empty
            ' success.
            If validatedFileCount = 0 Then
                detail = "No AIOCD data files were selected or prepared"
                Return False
            End If

            Dim salesStockLineCount As Integer = 0
            ' File.Exists returns False for a Nothing or empty path, so a skipped optional file
            ' drops out here without an exception. The sales-stock file gets the marker-order and
            ' date-range checks instead of a header comparison.
            If System.IO.File.Exists(salesStockPath) Then
                Dim salesStockLines() As String = System.IO.File.ReadAllLines(salesStockPath, Encoding.UTF8)
                salesStockLineCount = salesStockLines.Length
                If Not ValidateSalesStockSequence(salesStockLines, detail) Then Return False
                If Not TryGetSalesStockRange(salesStockLines, salesStockRangeStart, salesStockRangeEnd, detail) Then Return False
            End If
            ' The expected header is compared ordinally and exactly with the first line, so the
            ' lowercase amount must appear as written and no trimming is applied.
            If System.IO.File.Exists(salesPath) AndAlso _
               Not ValidateHeader(salesPath, "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType", detail) Then
                Return False
            End If
            ' The customer header must match exactly, including the space before Email.
            If System.IO.File.Exists(customerPath) AndAlso _
               Not ValidateHeader(customerPath, "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN", detail) Then
                Return False
            End If
            If System.IO.File.Exists(pincodeSalesPath) AndAlso _
               Not ValidateHeader(pincodeSalesPath, "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType", detail) Then
                Return False
            End If

            ' Reached only when every present file passed; the counts show how many blank lines
            ' were rewritten away and how many files were checked.
            detail = "Valid legacy AIOCD line format; removed blank lines=" & removedBlankLines.ToString() & "; validated files=" & validatedFileCount.ToString() & "; SalesStockLines=" & salesStockLineCount.ToString()
            Return True
        Catch ex As Exception
            detail = "Format validation exception: " & ex.GetType().Name & ": " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the package without changing it: blank lines inside entries are only skipped in
    ''' memory, whereas ValidateAndNormalize rewrites files on disk. Every entry must be one of four
    ''' names derived from the package name, and all four must be present exactly once.
    ''' </summary>
    Friend Shared Function ValidateZipPackage(ByVal zipPath As String, ByRef detail As String) As Boolean
        Dim packageEndDate As Date
        Dim salesStockRangeStart As Date
        Dim salesStockRangeEnd As Date
        Try
            If String.IsNullOrWhiteSpace(zipPath) OrElse Not System.IO.File.Exists(zipPath) Then
                detail = "ZIP file was not found"
                Return False
            End If
            If Not String.Equals(Path.GetExtension(zipPath), ".zip", StringComparison.OrdinalIgnoreCase) Then
                detail = "The selected file is not a ZIP package"
                Return False
            End If

            ' Worked name: S01310524.zip gives the stem S01310524, which is nine characters: S,
            ' then from-day 01, to-day 31, month 05 and year 24. Any other length or first letter
            ' fails before the archive is opened.
            Dim stem As String = Path.GetFileNameWithoutExtension(zipPath)
            If stem.Length <> 9 OrElse Not stem.StartsWith("S", StringComparison.OrdinalIgnoreCase) Then
                detail = "Unexpected package name. Expected S<from-day><to-day><month><year>.zip"
                Return False
            End If
            ' Index 0 is the S, so only positions 1 to 8 are checked. This digit check also keeps
            ' the Integer.Parse further down from failing.
            For index As Integer = 1 To stem.Length - 1
                If Not Char.IsDigit(stem(index)) Then
                    detail = "Unexpected package name. Date positions must contain digits"
                    Return False
                End If
            Next

            Dim packageEndDateDetail As String = ""
            ' Builds the end date and applies the range rule to the name. The helper's success
            ' text is discarded; only its failure text is passed on.
            If Not TryGetPackageEndDate(zipPath, packageEndDate, packageEndDateDetail) Then
                detail = packageEndDateDetail
                Return False
            End If

            ' With datePart 01310524, the accepted entries are S01310524.txt, P01310524.txt,
            ' C01310524.txt and PC01310524.txt, compared case-insensitively.
            Dim datePart As String = stem.Substring(1)
            Dim expectedEntries As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            expectedEntries.Add("S" & datePart & ".txt", "SalesStock")
            expectedEntries.Add("P" & datePart & ".txt", "Sales")
            expectedEntries.Add("C" & datePart & ".txt", "Customer")
            expectedEntries.Add("PC" & datePart & ".txt", "PincodeSales")

            Dim actualEntries As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
            Dim ignoredBlankLines As Integer = 0
            Using zip As ZipFile = ZipFile.Read(zipPath)
                For Each entry As ZipEntry In zip
                    If entry.IsDirectory Then Continue For
                    ' Forward slashes become backslashes so that Path.GetFileName strips any
                    ' folder part. If the name changes, the entry lies inside a folder and the
                    ' package is rejected.
                    Dim entryName As String = entry.FileName.Replace("/"c, "\"c)
                    If Not String.Equals(entryName, Path.GetFileName(entryName), StringComparison.Ordinal) Then
                        detail = "ZIP contains a nested path: " & entry.FileName
                        Return False
                    End If
                    ' Unknown names are rejected before the duplicate check, and the first bad
                    ' entry ends the whole validation.
                    If Not expectedEntries.ContainsKey(entryName) Then
                        detail = "ZIP contains an unexpected file: " & entry.FileName
                        Return False
                    End If
                    If actualEntries.ContainsKey(entryName) Then
                        detail = "ZIP contains a duplicate file: " & entry.FileName
                        Return False
                    End If

                    ' Each entry is extracted fully into memory. The reader honours a byte-order
                    ' mark, so the mark does not become part of the first line and break the
                    ' ordinal header comparison. Whitespace-only lines are counted and dropped,
                    ' matching what NormalizeFile does for loose files.
                    Dim lines As New List(Of String)()
                    Using memory As New MemoryStream()
                        entry.Extract(memory)
                        memory.Position = 0
                        Using reader As New StreamReader(memory, Encoding.UTF8, True)
                            While Not reader.EndOfStream
                                Dim line As String = reader.ReadLine()
                                If String.IsNullOrWhiteSpace(line) Then
                                    ignoredBlankLines += 1
                                Else
                                    lines.Add(line)
                                End If
                            End While
                        End Using
                    End Using
                    actualEntries.Add(entryName, lines.ToArray())
                Next
            End Using

            ' Unknown and duplicate names were already rejected, so a count mismatch here can only
            ' mean fewer than four entries. Each absent name is listed.
            If actualEntries.Count <> expectedEntries.Count Then
                Dim missing As New List(Of String)()
                For Each expectedName As String In expectedEntries.Keys
                    If Not actualEntries.ContainsKey(expectedName) Then missing.Add(expectedName)
                Next
                detail = "ZIP is missing required file(s): " & String.Join(", ", missing.ToArray())
                Return False
            End If

            Dim salesStockName As String = "S" & datePart & ".txt"
            Dim salesName As String = "P" & datePart & ".txt"
            Dim customerName As String = "C" & datePart & ".txt"
            Dim pincodeSalesName As String = "PC" & datePart & ".txt"
            ' The sales-stock entry is checked first for marker order, then for a single shared
            ' H1/H2/H3 date range.
            If Not ValidateSalesStockSequence(actualEntries(salesStockName), detail) Then Return False
            If Not TryGetSalesStockRange(actualEntries(salesStockName), salesStockRangeStart, salesStockRangeEnd, detail) Then Return False
            ' The start day comes from the name, while month and year come from packageEndDate,
            ' which TryGetPackageEndDate built from the same name. Example: S01310524 needs the
            ' header range 2024-05-01..2024-05-31, so a header range starting on 2 May fails here.
            Dim packageStartDay As Integer = Integer.Parse(stem.Substring(1, 2))
            Dim salesStockPackageStart As New Date(packageEndDate.Year, packageEndDate.Month, packageStartDay)
            If salesStockPackageStart <> salesStockRangeStart OrElse packageEndDate <> salesStockRangeEnd Then
                detail = "Package name range " & salesStockPackageStart.ToString("yyyy-MM-dd") & ".." & packageEndDate.ToString("yyyy-MM-dd") & _
                         " does not match H1/H2/H3 range " & salesStockRangeStart.ToString("yyyy-MM-dd") & ".." & salesStockRangeEnd.ToString("yyyy-MM-dd")
                Return False
            End If
            ' Each of the other three entries only needs its first non-blank line to equal the
            ' expected header. They are checked in the order sales, customer, pincode sales.
            If Not ValidateHeaderLines(actualEntries(salesName), salesName, "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType", detail) Then Return False
            If Not ValidateHeaderLines(actualEntries(customerName), customerName, "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN", detail) Then Return False
            If Not ValidateHeaderLines(actualEntries(pincodeSalesName), pincodeSalesName, "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType", detail) Then Return False

            ' Files=4 is a literal because exactly the four expected entries passed the checks
            ' above.
            detail = "Valid AIOCD ZIP; Files=4; IgnoredBlankLines=" & ignoredBlankLines.ToString() & _
                     "; SalesStockLines=" & actualEntries(salesStockName).Length.ToString() & _
                     "; SalesLines=" & actualEntries(salesName).Length.ToString() & _
                     "; CustomerLines=" & actualEntries(customerName).Length.ToString() & _
                     "; PincodeSalesLines=" & actualEntries(pincodeSalesName).Length.ToString()
            Return True
        Catch ex As Exception
            detail = "ZIP validation exception: " & ex.GetType().Name & ": " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parses the nine-character stem by fixed positions: 1-2 from-day, 3-4 to-day, 5-6 month, and
    ''' 7-8 a two-digit year added to 2000. Example: S01310524 gives 2024-05-01 and 2024-05-31.
    ''' packageEndDate is assigned before the range rule runs, so it can hold a value even when
    ''' False is returned.
    ''' </summary>
    Friend Shared Function TryGetPackageEndDate(ByVal zipPath As String, _
                                                ByRef packageEndDate As Date, _
                                                ByRef detail As String) As Boolean
        Try
            Dim stem As String = Path.GetFileNameWithoutExtension(zipPath)
            If stem.Length <> 9 OrElse Not stem.StartsWith("S", StringComparison.OrdinalIgnoreCase) Then
                detail = "Unexpected package name. Expected S<from-day><to-day><month><year>.zip"
                Return False
            End If
            Dim packageStartDay As Integer
            Dim packageEndDay As Integer
            Dim packageMonth As Integer
            Dim packageYearSuffix As Integer
            If Not Integer.TryParse(stem.Substring(1, 2), packageStartDay) OrElse _
               Not Integer.TryParse(stem.Substring(3, 2), packageEndDay) OrElse _
               Not Integer.TryParse(stem.Substring(5, 2), packageMonth) OrElse _
               Not Integer.TryParse(stem.Substring(7, 2), packageYearSuffix) Then
                detail = "Package name contains an unreadable date"
                Return False
            End If
            Dim packageYear As Integer = 2000 + packageYearSuffix
            ' An impossible date such as S01310424, with day 31 in April, makes the Date
            ' constructor throw; the catch below reports it as an invalid date.
            Dim packageStartDate As New Date(packageYear, packageMonth, packageStartDay)
            packageEndDate = New Date(packageYear, packageMonth, packageEndDay)
            ' The range rule belongs to AioCdDateRangePolicy.ValidateSingleCalendarMonth. Its
            ' message is kept and prefixed so the caller can tell that it came from the package
            ' name.
            If Not AioCdDateRangePolicy.ValidateSingleCalendarMonth(packageStartDate, packageEndDate, detail) Then
                detail = "Invalid package-name date range: " & detail
                Return False
            End If

            detail = "PackageRange=" & packageStartDate.ToString("yyyy-MM-dd") & ".." & packageEndDate.ToString("yyyy-MM-dd")
            Return True
        Catch ex As Exception
            detail = "Package name contains an invalid date: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing file fails only when it is required. Otherwise the method returns True without
    ''' counting it, so validatedFiles counts only files that were normalized. The If(filePath,
    ''' "&lt;empty&gt;") call shows a placeholder when the path is Nothing.
    ''' </summary>
    Private Shared Function NormalizeIfSelected(ByVal filePath As String, _
                                                ByVal required As Boolean, _
                                                ByRef removedBlankLines As Integer, _
                                                ByRef validatedFiles As Integer, _
                                                ByRef detail As String) As Boolean
        If Not System.IO.File.Exists(filePath) Then
            If required Then
                detail = "Required AIOCD file is missing: " & If(filePath, "<empty>")
                Return False
            End If
            Return True
        End If
        If Not NormalizeFile(filePath, removedBlankLines, detail) Then Return False
        validatedFiles += 1
        Return True
    End Function

    ''' <summary>
    ''' Reads the file as UTF-8 and fails when it has no lines or only whitespace lines. It rewrites
    ''' the file only when blank lines were found, so a file without blanks is left unchanged.
    ''' Example: the lines header, empty, row give blankCount 1; the file is rewritten with two
    ''' lines and the shared total grows by one.
    ''' </summary>
    Private Shared Function NormalizeFile(ByVal filePath As String, _
                                         ByRef removedBlankLines As Integer, _
                                         ByRef detail As String) As Boolean
        If String.IsNullOrWhiteSpace(filePath) OrElse Not System.IO.File.Exists(filePath) Then
            detail = "Required AIOCD file is missing: " & If(filePath, "<empty>")
            Return False
        End If

        Dim lines() As String = System.IO.File.ReadAllLines(filePath, Encoding.UTF8)
        If lines.Length = 0 Then
            detail = "Required AIOCD file is empty: " & filePath
            Return False
        End If

        Dim cleaned As New List(Of String)(lines.Length)
        Dim blankCount As Integer = 0
        For Each line As String In lines
            If String.IsNullOrWhiteSpace(line) Then
                blankCount += 1
            Else
                cleaned.Add(line)
            End If
        Next

        If cleaned.Count = 0 Then
            detail = "AIOCD file contains no data rows: " & filePath
            Return False
        End If
        If blankCount > 0 Then
            ' The rewrite carries a UTF-8 byte-order mark. The later ReadAllLines with UTF-8
            ' consumes it, so the first line still compares cleanly against the expected header.
            System.IO.File.WriteAllLines(filePath, cleaned.ToArray(), New UTF8Encoding(True))
            removedBlankLines += blankCount
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the whole file again, after normalization, and reports mismatches under its file name
    ''' only.
    ''' </summary>
    Private Shared Function ValidateHeader(ByVal filePath As String, _
                                          ByVal expectedHeader As String, _
                                          ByRef detail As String) As Boolean
        Dim lines() As String = System.IO.File.ReadAllLines(filePath, Encoding.UTF8)
        Return ValidateHeaderLines(lines, Path.GetFileName(filePath), expectedHeader, detail)
    End Function

    ''' <summary>
    ''' Passes only when the first line equals expectedHeader exactly; no trimming or case folding
    ''' is applied, so trailing spaces fail. A Nothing or empty array reports &lt;missing&gt; as the
    ''' actual header.
    ''' </summary>
    Private Shared Function ValidateHeaderLines(ByVal lines() As String, _
                                               ByVal fileName As String, _
                                               ByVal expectedHeader As String, _
                                               ByRef detail As String) As Boolean
        If lines Is Nothing OrElse lines.Length = 0 OrElse Not String.Equals(lines(0), expectedHeader, StringComparison.Ordinal) Then
            detail = "Unexpected header in " & fileName & "; expected=" & expectedHeader & "; actual=" & _
                     If(lines Is Nothing OrElse lines.Length = 0, "<missing>", lines(0))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Non-T rows must be exactly H1, F1, H2, F2, H3, F3, FF in that order, each once. A T row is
    ''' compared with T plus markerIndex \ 2 + 1. So T1 passes while markerIndex is 0 or 1, T2 while
    ''' it is 2 or 3, and T3 while it is 4 or 5. After F3 the expected value is T4, and after FF the
    ''' index is past the list, so no T row passes there. Each stretch may hold any number of T
    ''' rows, including none.
    ''' </summary>
    Private Shared Function ValidateSalesStockSequence(ByVal lines() As String, _
                                                      ByRef detail As String) As Boolean
        Dim expectedMarkers() As String = {"H1", "F1", "H2", "F2", "H3", "F3", "FF"}
        Dim markerIndex As Integer = 0
        For index As Integer = 0 To lines.Length - 1
            Dim marker As String = GetMarker(lines(index))
            If marker <> "T1" AndAlso marker <> "T2" AndAlso marker <> "T3" Then
                If markerIndex >= expectedMarkers.Length OrElse Not String.Equals(marker, expectedMarkers(markerIndex), StringComparison.Ordinal) Then
                    detail = "Unexpected SalesStock marker at line " & (index + 1).ToString() & _
                             "; expected=" & If(markerIndex < expectedMarkers.Length, expectedMarkers(markerIndex), "<end>") & _
                             "; actual=" & marker
                    Return False
                End If
                markerIndex += 1
            Else
                Dim expectedTransaction As String = "T" & ((markerIndex \ 2) + 1).ToString()
                If markerIndex >= expectedMarkers.Length OrElse Not String.Equals(marker, expectedTransaction, StringComparison.Ordinal) Then
                    detail = "Unexpected " & marker & " row at SalesStock line " & (index + 1).ToString()
                    Return False
                End If
            End If
        Next
        ' Example: a file ending after F3 leaves markerIndex 6 and reports next=FF, and an empty
        ' array reports next=H1. markerIndex cannot reach the list length here, because the loop
        ' already rejects any marker after FF.
        If markerIndex <> expectedMarkers.Length Then
            detail = "SalesStock file ended before all legacy markers were written; next=" & expectedMarkers(markerIndex)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only H1, H2 and H3 rows are read. Pipe fields 3 and 4, counted from zero, are the from and
    ''' to dates, parsed by AioCdDateRangePolicy.TryParseHeaderDate. Each header's range must pass
    ''' the same calendar-month rule and equal the first header's range. The ByRef outputs are
    ''' written only on success.
    ''' </summary>
    Private Shared Function TryGetSalesStockRange(ByVal lines() As String, _
                                                 ByRef rangeStart As Date, _
                                                 ByRef rangeEnd As Date, _
                                                 ByRef detail As String) As Boolean
        Dim headerCount As Integer = 0
        Dim headerRangeStart As Date
        Dim headerRangeEnd As Date
        Dim saleStartDate As Date
        Dim saleEndDate As Date
        For index As Integer = 0 To lines.Length - 1
            Dim marker As String = GetMarker(lines(index))
            If marker <> "H1" AndAlso marker <> "H2" AndAlso marker <> "H3" Then Continue For
            Dim parts() As String = lines(index).Split("|"c)
            If parts.Length < 5 Then
                detail = marker & " at SalesStock line " & (index + 1).ToString() & " does not contain FromDate and ToDate"
                Return False
            End If
            If Not AioCdDateRangePolicy.TryParseHeaderDate(parts(3), saleStartDate) OrElse _
               Not AioCdDateRangePolicy.TryParseHeaderDate(parts(4), saleEndDate) Then
                detail = marker & " at SalesStock line " & (index + 1).ToString() & " contains an invalid ddMMyyyy date"
                Return False
            End If
            Dim detailText As String = String.Empty
            If Not AioCdDateRangePolicy.ValidateSingleCalendarMonth(saleStartDate, saleEndDate, detailText) Then
                detail = marker & " at SalesStock line " & (index + 1).ToString() & ": " & detailText
                Return False
            End If
            If headerCount = 0 Then
                headerRangeStart = saleStartDate
                headerRangeEnd = saleEndDate
            ElseIf saleStartDate <> headerRangeStart OrElse saleEndDate <> headerRangeEnd Then
                detail = marker & " date range does not match the earlier SalesStock header range"
                Return False
            End If
            headerCount += 1
        Next
        ' Exactly three header rows are required. A fourth H row would fail here even if its dates
        ' matched.
        If headerCount <> 3 Then
            detail = "SalesStock must contain exactly one H1, H2, and H3 date range"
            Return False
        End If
        rangeStart = headerRangeStart
        rangeEnd = headerRangeEnd
        Return True
    End Function

    ''' <summary>
    ''' The marker is the text before the first pipe, trimmed; a line without a pipe is its own
    ''' marker. Example: a line beginning with ' F1 |' yields F1.
    ''' </summary>
    Private Shared Function GetMarker(ByVal line As String) As String
        Dim delimiterIndex As Integer = line.IndexOf("|"c)
        If delimiterIndex < 0 Then Return line.Trim()
        Return line.Substring(0, delimiterIndex).Trim()
    End Function

End Class
