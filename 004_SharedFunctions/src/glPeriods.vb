''' <summary>
''' Builds a table of month periods from the current month back to the GL start month, plus
''' month-name and period-end helpers. PeriodStart holds the first of each month at midnight and
''' PeriodEnd holds a display label; periodEnd turns a PeriodStart into the last second of its day
''' or month.
''' </summary>
Public Class glPeriods
Public Shared Function GLperiods(ByVal startGL As Date) As DataTable
    ' A start whose year is more than three years before now is replaced by now, which leaves only
    ' the current-month row.
    If Now.Year - startGL.Year > 3 Then
        startGL = Now
    End If
    Dim dt1 As New DataTable
    Try
        dt1.Columns.Add("PeriodEnd", GetType(String))
        dt1.Columns.Add("PeriodStart", GetType(Date))
        Dim dtWorkDate As Date
        Dim monthDiff As Integer
        dtWorkDate = New Date(Now.Year, Now.Month, 1)
        ' Counts months inclusively from startGL's month of the year up to now, wrapping across
        ' year end. With now in June, a March start gives 4 and an October start gives 9.
        If startGL.Month > Now.Month Then
            monthDiff = 13 - startGL.Month + Now.Month
        Else
            monthDiff = 1 + Now.Month - startGL.Month
        End If
        For i As Integer = 0 To monthDiff - 1
            Dim dr As DataRow = dt1.NewRow
            ' Only the first row is the current month; the remaining rows of this loop are
            ' labelled current yr.
            If dtWorkDate.Month = Now.Month Then
                dr("PeriodEnd") = "Current Month (to date)"
            Else
                dr("PeriodEnd") = returnMonthName(dtWorkDate.Month) & "     current yr"
            End If
            dr("PeriodStart") = dtWorkDate
            dt1.Rows.Add(dr)
            dtWorkDate = dtWorkDate.AddMonths(-1)
        Next
        ' j numbers the older rows: the first 12 read prev yr and later ones carry their own year.
        ' With now in June and a start in March two years back, this gives 4 rows, then 12, then
        ' 12.
        Dim j As Integer = 1
        ' dtWorkDate is always the first of a month at midnight, so it is compared with the first
        ' of startGL's month. A start on the 15th still lists its own month.
        Do While dtWorkDate >= New Date(startGL.Year, startGL.Month, 1)
            Dim dr As DataRow = dt1.NewRow
            If j > 12 Then
                dr("PeriodEnd") = returnMonthName(dtWorkDate.Month) & "    yr " & dtWorkDate.Year.ToString
            Else
                dr("PeriodEnd") = returnMonthName(dtWorkDate.Month) & "    prev yr "
            End If
            j += 1
            dr("PeriodStart") = dtWorkDate
            dt1.Rows.Add(dr)
            dtWorkDate = dtWorkDate.AddMonths(-1)
        Loop
        ' Marks all rows Unchanged. Any exception in the block is swallowed, and the rows built so
        ' far are returned.
        dt1.AcceptChanges()
    Catch
    End Try
    Return dt1
End Function
''' <summary>
''' Maps 1 to 12 to full English month names; any other value gives an empty string.
''' </summary>
Public Shared Function returnMonthName(ByVal MonthID As Integer) As String
    Dim monthName As String = ""
    If MonthID = 1 Then
        monthName = "January"
    ElseIf MonthID = 2 Then
        monthName = "February"
    ElseIf MonthID = 3 Then
        monthName = "March"
    ElseIf MonthID = 4 Then
        monthName = "April"
    ElseIf MonthID = 5 Then
        monthName = "May"
    ElseIf MonthID = 6 Then
        monthName = "June"
    ElseIf MonthID = 7 Then
        monthName = "July"
    ElseIf MonthID = 8 Then
        monthName = "August"
    ElseIf MonthID = 9 Then
        monthName = "September"
    ElseIf MonthID = 10 Then
        monthName = "October"
    ElseIf MonthID = 11 Then
        monthName = "November"
    ElseIf MonthID = 12 Then
        monthName = "December"
    End If
    Return monthName
End Function
''' <summary>
''' Same mapping as returnMonthName, using three-letter abbreviations.
''' </summary>
Public Shared Function returnMonthNameShort(ByVal MonthID As Integer) As String
    Dim monthName As String = ""
    If MonthID = 1 Then
        monthName = "Jan"
    ElseIf MonthID = 2 Then
        monthName = "Feb"
    ElseIf MonthID = 3 Then
        monthName = "Mar"
    ElseIf MonthID = 4 Then
        monthName = "Apr"
    ElseIf MonthID = 5 Then
        monthName = "May"
    ElseIf MonthID = 6 Then
        monthName = "Jun"
    ElseIf MonthID = 7 Then
        monthName = "Jul"
    ElseIf MonthID = 8 Then
        monthName = "Aug"
    ElseIf MonthID = 9 Then
        monthName = "Sep"
    ElseIf MonthID = 10 Then
        monthName = "Oct"
    ElseIf MonthID = 11 Then
        monthName = "Nov"
    ElseIf MonthID = 12 Then
        monthName = "Dec"
    End If
    Return monthName
End Function
''' <summary>
''' The end of the period that starts at PeriodStart: of that day for "This Day", the first entry of
''' the pages' period lists (oneDay), else of that month.
''' </summary>
Public Shared Function periodEnd(ByVal PeriodStart As Date, ByVal oneDay As Boolean) As Date
    ' Adding a day or a month and stepping back one second gives the last second inside the
    ' period. 1 March gives 1 March 23:59:59 when oneDay is set, else 31 March 23:59:59.
    If oneDay Then Return PeriodStart.AddDays(1).AddSeconds(-1)
    Return PeriodStart.AddMonths(1).AddSeconds(-1)
End Function
End Class
