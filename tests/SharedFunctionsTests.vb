Imports SharedFunctions

' The checks and helpers of 004_SharedFunctions that the pages rest on.
Public Class SharedFunctionsTests

    ''' <summary>
    ''' valid takes digits with up to four decimals, so "12.34567" fails, and "" fails too;
    ''' validNegative also allows a leading space and one minus sign.
    ''' </summary>
    <Fact>
    Public Sub VerifyDecimalTakesDigitsWithUpToFourDecimals()
        Assert.True(verifyDecimal.valid("12"))
        Assert.True(verifyDecimal.valid("12.3456"))
        Assert.False(verifyDecimal.valid("12.34567"))
        Assert.False(verifyDecimal.valid("1a"))
        Assert.False(verifyDecimal.valid(""))
        Assert.True(verifyDecimal.validNegative(" -1.5"))
        Assert.False(verifyDecimal.validNegative("--1.5"))
    End Sub

    ''' <summary>
    ''' Both ends of the range count: "100" passes but "100.01" does not. A lone "." and "" are
    ''' refused.
    ''' </summary>
    <Fact>
    Public Sub VerifyDecimalPercentageKeepsToNoughtToAHundred()
        Assert.True(verifyDecimalPercentage.valid("50"))
        Assert.True(verifyDecimalPercentage.valid("100"))
        Assert.False(verifyDecimalPercentage.valid("100.01"))
        Assert.False(verifyDecimalPercentage.valid("-5"))
        Assert.False(verifyDecimalPercentage.valid(""))
        Assert.False(verifyDecimalPercentage.valid("."))
    End Sub

    ''' <summary>
    ''' extractFileName keeps the text after the last backslash, or the whole string when there is
    ''' none.
    ''' </summary>
    <Fact>
    Public Sub StripsKeepOnlyDigitsOrNonSpaces()
        Assert.Equal("12", StripNonDigits.stripped("a1b2"))
        Assert.Equal("ab", StripWhiteSpace.stripped(" a b "))
        Assert.Equal("file.txt", extractFileName.strip("C:\data\file.txt"))
        Assert.Equal("file.txt", extractFileName.strip("file.txt"))
    End Sub

    <Fact>
    Public Sub TimeCorrectorPadsToFourDigits()
        ' The hour and the minute are each padded to two digits, and empty minutes become "00", so
        ' "12" and "" give "1200".
        Assert.Equal("0905", timeCorrector.hhmmComponent("9", "5"))
        Assert.Equal("1200", timeCorrector.hhmmComponent("12", ""))
        Assert.Equal("1000", timeCorrector.hhmmComponent("0", "0"))
    End Sub

    <Fact>
    Public Sub GLPeriodsListsMonthsNewestFirstBackToTheStart()
        ' Pinning the day to the 1st keeps every AddMonths result on a month start, so the
        ' PeriodStart values compare exactly.
        Dim thisMonth As New Date(Now.Year, Now.Month, 1)
        Dim dt As DataTable = glPeriods.GLperiods(thisMonth.AddMonths(-14))
        ' There is one row per month from the current month back to the start, newest first. A
        ' start 14 months back gives 1 + 14 = 15 rows, and row 3 is three months back.
        Assert.Equal(15, dt.Rows.Count)
        Assert.Equal("Current Month (to date)", dt.Rows(0)("PeriodEnd"))
        Assert.Equal(thisMonth.AddMonths(-3), dt.Rows(3)("PeriodStart"))
        Assert.Equal(glPeriods.returnMonthName(thisMonth.AddMonths(-3).Month) & "    prev yr ", dt.Rows(3)("PeriodEnd"))
        Assert.Equal(thisMonth.AddMonths(-14), dt.Rows(14)("PeriodStart"))
        ' A start after the 1st of its month still lists that month.
        Assert.Equal(15, glPeriods.GLperiods(thisMonth.AddMonths(-14).AddDays(14)).Rows.Count)
        ' A start more than three years back lists the current month alone.
        Assert.Equal(1, glPeriods.GLperiods(thisMonth.AddYears(-5)).Rows.Count)
    End Sub

    <Fact>
    Public Sub TableSortCountsOnlyVisibleColumns()
        ' ID is hidden, so the column index of SortTable counts only Name (0) and Code (1).
        Dim dt As New DataTable
        dt.Columns.Add("ID").ColumnMapping = MappingType.Hidden
        dt.Columns.Add("Name")
        dt.Columns.Add("Code")
        dt.Rows.Add("1", "b", "y")
        dt.Rows.Add("2", "a", "z")
        dt.Rows.Add("3", "c", "x")
        Dim byCode As DataTable = tableSort.SortTable(dt, 1)
        Assert.Equal({"x", "y", "z"}, byCode.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Code"))).ToArray())
        ' False sorts in descending order and the fourth argument names the returned table; an
        ' index of -1 returns the same table unsorted.
        Dim byNameDesc As DataTable = tableSort.SortTable(dt, 0, False, "sorted")
        Assert.Equal({"c", "b", "a"}, byNameDesc.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray())
        Assert.Equal("sorted", byNameDesc.TableName)
        Assert.Same(dt, tableSort.SortTable(dt, -1))
    End Sub

    <Fact>
    Public Sub IndexFiltersAndStatusesFollowTheListPosition()
        ' Position 0 gives an empty filter and 3 gives "LevelsID='2'", while a position outside
        ' the list gives Nothing.
        Assert.Equal("", New filterIndexBy(0).RowFilter)
        Assert.Equal("LevelsID='2'", New filterIndexBy(3).RowFilter)
        Assert.Null(New filterIndexBy(10).RowFilter)
        ' returnStatusID sets the shared returnStatus, so the status must be read after the ID
        ' call. Position 2 gives 18 and "OnHold"; 7 gives 0 and "n.a.".
        Assert.Equal(18, getStatusID.returnStatusID(2))
        Assert.Equal("OnHold", getStatusID.returnStatus)
        Assert.Equal(0, getStatusID.returnStatusID(7))
        Assert.Equal("n.a.", getStatusID.returnStatus)
    End Sub

    <Fact>
    Public Sub WholeNumberTakesDigitsAboveNought()
        ' Only digits above nought pass, so "0", a sign, a decimal point and a leading space each
        ' fail.
        Assert.True(WholeNumber.valid("1"))
        Assert.True(WholeNumber.valid("250"))
        Assert.False(WholeNumber.valid("0"))
        Assert.False(WholeNumber.valid("-3"))
        Assert.False(WholeNumber.valid("2.5"))
        Assert.False(WholeNumber.valid(" 7"))
        Assert.False(WholeNumber.valid(""))
    End Sub

    <Fact>
    Public Sub VerifyTimeTakesFourDigitTwentyFourHourTimes()
        ' It takes exactly four digits, hours 00 to 23 and minutes 00 to 59, so "930" and "09:30"
        ' fail.
        Assert.True(verifyTime.is24HrFormat("0000"))
        Assert.True(verifyTime.is24HrFormat("2359"))
        Assert.False(verifyTime.is24HrFormat("2400"))
        Assert.False(verifyTime.is24HrFormat("1260"))
        Assert.False(verifyTime.is24HrFormat("930"))
        Assert.False(verifyTime.is24HrFormat("09:30"))
    End Sub

    <Fact>
    Public Sub HasNoWhiteSpaceNeedsTextWithoutSpaces()
        Assert.True(verifyWhiteSpace.hasNoWhiteSpace("AB-100"))
        Assert.False(verifyWhiteSpace.hasNoWhiteSpace("AB 100"))
        ' A tab counts as white space, and an empty string fails.
        Assert.False(verifyWhiteSpace.hasNoWhiteSpace("AB100" & vbTab))
        Assert.False(verifyWhiteSpace.hasNoWhiteSpace(""))
    End Sub

End Class
