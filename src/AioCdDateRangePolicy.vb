' Plans month-sized upload ranges that move a saved cursor date toward a target date. Each planned
' chunk runs from the first of the cursor's month to that month's last day, or to the target if
' the target comes sooner. After a chunk succeeds, GetStoredDateAfterSuccess gives the next
' cursor, and HasMoreAutomaticChunks says whether to keep going. After a chunk fails, one extra
' attempt covering the target's own month can be planned. ValidateSingleCalendarMonth enforces the
' rule that a range must not cross a calendar month.
Imports System
Imports System.Globalization

Friend NotInheritable Class AioCdDateRangePolicy
    Private Sub New()
    End Sub

    Friend Shared Function TryPlanAutomaticChunk(ByVal cursorDate As Date,
                                                  ByVal targetDate As Date,
                                                  ByRef fromDate As Date,
                                                  ByRef toDate As Date,
                                                  ByRef detail As String) As Boolean
        ' Time parts are dropped so that comparisons work on whole days.
        cursorDate = cursorDate.Date
        targetDate = targetDate.Date
        If cursorDate > targetDate Then
            detail = "The saved upload date " & cursorDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " is after the automatic target " & targetDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return False
        End If

        ' The chunk starts at the month's first day, not at the cursor, so a cursor in mid-month
        ' still yields the whole month.
        fromDate = New Date(cursorDate.Year, cursorDate.Month, 1)
        ' Adding one month and then stepping back one day gives the true last day for any month
        ' length, such as 28, 29, 30 or 31.
        Dim monthEnd As Date = fromDate.AddMonths(1).AddDays(-1)
        toDate = If(monthEnd < targetDate, monthEnd, targetDate)
        detail = "Chunk=" & fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".." & toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                 "; Target=" & targetDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return True
    End Function

    Friend Shared Function HasMoreAutomaticChunks(ByVal chunkEnd As Date, ByVal targetDate As Date) As Boolean
        Return chunkEnd.Date < targetDate.Date
    End Function

    Friend Shared Function ShouldAttemptCurrentMonthAfterFailure(ByVal failedChunkEnd As Date,
                                                                  ByVal targetDate As Date,
                                                                  ByVal currentMonthAlreadyAttempted As Boolean) As Boolean
        ' Only one current-month retry is allowed.
        If currentMonthAlreadyAttempted Then Return False

        Dim currentMonthStart As New Date(targetDate.Year, targetDate.Month, 1)
        ' A retry is only useful if the failed chunk ended before the target's month began;
        ' otherwise it would repeat the same range.
        Return failedChunkEnd.Date < currentMonthStart
    End Function

    Friend Shared Function TryPlanCurrentMonthAttempt(ByVal targetDate As Date,
                                                      ByRef fromDate As Date,
                                                      ByRef toDate As Date,
                                                      ByRef detail As String) As Boolean
        targetDate = targetDate.Date
        fromDate = New Date(targetDate.Year, targetDate.Month, 1)
        toDate = targetDate
        ' The range runs from the first of the target's month to the target, so it is always
        ' valid; the call mainly fills in the detail text.
        Return ValidateSingleCalendarMonth(fromDate, toDate, detail)
    End Function

    Friend Shared Function GetStoredDateAfterSuccess(ByVal chunkEnd As Date, ByVal targetDate As Date) As Date
        If HasMoreAutomaticChunks(chunkEnd, targetDate) Then
            ' When the target is reached, the chunk end itself is stored. A later plan from it
            ' then re-covers the target's month up to the target.
            Return chunkEnd.Date.AddDays(1)
        End If
        Return chunkEnd.Date
    End Function

    Friend Shared Function ValidateSingleCalendarMonth(ByVal fromDate As Date,
                                                        ByVal toDate As Date,
                                                        ByRef detail As String) As Boolean
        fromDate = fromDate.Date
        toDate = toDate.Date
        If fromDate > toDate Then
            detail = "From date " & fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " is after to date " & toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return False
        End If

        If fromDate.Year <> toDate.Year OrElse fromDate.Month <> toDate.Month Then
            detail = "AIOCD packages cannot cross calendar months; split " &
                     fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ".." &
                     toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " into one ZIP per month"
            Return False
        End If

        detail = "Single-month range=" & fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                 ".." & toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return True
    End Function

    Friend Shared Function TryParseHeaderDate(ByVal value As String, ByRef parsedDate As Date) As Boolean
        ' A null value becomes empty and is trimmed. Only eight digits in day, month, four-digit
        ' year order parse; anything else returns False.
        Return Date.TryParseExact((If(value, String.Empty)).Trim(), "ddMMyyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate)
    End Function
End Class
