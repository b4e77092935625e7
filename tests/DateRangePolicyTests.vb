Imports PmsPatch

''' <summary>The monthly-chunk planning rules the unattended AIOCD upload rests on.</summary>
Public Class DateRangePolicyTests

    <Fact>
    Public Sub UnattendedRunWalksTheMonthsFromTheStoredDateToTheTarget()
        ' Starting from a January cursor with a time of day, the loop must yield one chunk per
        ' calendar month. Each chunk starts on the 1st, and the last one is cut at the target, so
        ' 20 January to 10 March gives three chunks, with February ending on the 29th of the leap
        ' year.
        Dim target As New Date(2024, 3, 10)
        Dim cursor As New Date(2024, 1, 20, 15, 30, 0)
        Dim chunks As New List(Of String)
        Dim fromDate, toDate As Date
        Dim detail As String = Nothing
        Do
            ' Passing detail as the assertion message shows the refusal reason if planning fails.
            Assert.True(AioCdDateRangePolicy.TryPlanAutomaticChunk(cursor, target, fromDate, toDate, detail), detail)
            chunks.Add(fromDate.ToString("yyyy-MM-dd") & ".." & toDate.ToString("yyyy-MM-dd"))
            ' The next cursor comes from the stored date returned after each success, not from
            ' toDate plus one.
            cursor = AioCdDateRangePolicy.GetStoredDateAfterSuccess(toDate, target)
        Loop While AioCdDateRangePolicy.HasMoreAutomaticChunks(toDate, target)
        Assert.Equal({"2024-01-01..2024-01-31", "2024-02-01..2024-02-29", "2024-03-01..2024-03-10"}, chunks)
        ' The last chunk's end is stored as it is, so the next run replans that month from its 1st.
        Assert.Equal(target, cursor)
        ' A cursor one day past the target must be refused, with a reason in detail.
        Assert.False(AioCdDateRangePolicy.TryPlanAutomaticChunk(New Date(2024, 3, 11), target, fromDate, toDate, detail))
        Assert.Contains("after the automatic target", detail)
    End Sub

    <Fact>
    Public Sub OnlyOneCalendarMonthMakesAPackage()
        Dim detail As String = Nothing
        Assert.True(AioCdDateRangePolicy.ValidateSingleCalendarMonth(New Date(2024, 2, 1), New Date(2024, 2, 29), detail))
        ' Adjacent days still fail when they fall in different months.
        Assert.False(AioCdDateRangePolicy.ValidateSingleCalendarMonth(New Date(2024, 1, 31), New Date(2024, 2, 1), detail))
        Assert.Contains("cannot cross calendar months", detail)
        ' Equal month and day a year apart also fail, so the year counts too.
        Assert.False(AioCdDateRangePolicy.ValidateSingleCalendarMonth(New Date(2023, 1, 5), New Date(2024, 1, 5), detail))
        Assert.False(AioCdDateRangePolicy.ValidateSingleCalendarMonth(New Date(2024, 2, 10), New Date(2024, 2, 9), detail))
        Assert.Contains("is after to date", detail)
    End Sub

    <Fact>
    Public Sub AFailedOlderMonthGivesOneCurrentMonthAttempt()
        Dim target As New Date(2024, 3, 10)
        ' An older failed month (31 January, target in March) earns the extra attempt only while
        ' the third argument is False.
        Assert.True(AioCdDateRangePolicy.ShouldAttemptCurrentMonthAfterFailure(New Date(2024, 1, 31), target, False))
        Assert.False(AioCdDateRangePolicy.ShouldAttemptCurrentMonthAfterFailure(New Date(2024, 1, 31), target, True))
        Assert.False(AioCdDateRangePolicy.ShouldAttemptCurrentMonthAfterFailure(New Date(2024, 3, 10), target, False))
        Dim fromDate, toDate As Date
        Dim detail As String = Nothing
        ' The target's time of day is dropped: fromDate is 1 March and toDate is 10 March at
        ' midnight.
        Assert.True(AioCdDateRangePolicy.TryPlanCurrentMonthAttempt(target.AddHours(9), fromDate, toDate, detail))
        Assert.Equal(New Date(2024, 3, 1), fromDate)
        Assert.Equal(target, toDate)
    End Sub

    <Fact>
    Public Sub HeaderDatesAreEightDigitsDayMonthYear()
        Dim parsed As Date
        ' Surrounding spaces are ignored, and the digits read as ddMMyyyy.
        Assert.True(AioCdDateRangePolicy.TryParseHeaderDate(" 05032024 ", parsed))
        Assert.Equal(New Date(2024, 3, 5), parsed)
        Assert.False(AioCdDateRangePolicy.TryParseHeaderDate("5032024", parsed))
        ' Eight digits still fail on an impossible date such as 31 February.
        Assert.False(AioCdDateRangePolicy.TryParseHeaderDate("31022024", parsed))
        Assert.False(AioCdDateRangePolicy.TryParseHeaderDate(Nothing, parsed))
    End Sub
End Class
