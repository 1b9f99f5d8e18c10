''' <summary>
''' Builds a newest-first list of monthly accounting periods, from the current month back to the
''' month of a given start date, for display or selection. GLperiods walks backwards one month at a
''' time from the first day of the current month. Each row pairs a text label with that month's
''' first day. The labels come from returnMonthName. returnMonthNameShort gives three-letter names
''' and is not used by GLperiods.
''' </summary>
Public Class glPeriods

    Public Shared Function GLperiods(ByVal startGL As DateTime) As DataTable

        ' Only the calendar years are compared, so a start more than three years back falls back
        ' to Now, which yields only the current month's row.
        If Now.Year - startGL.Year > 3 Then
            startGL = Now
        End If

        Dim dataTab As New DataTable

        Try
            dataTab.Columns.Add("PeriodEnd", GetType(String))
            dataTab.Columns.Add("PeriodStart", GetType(DateTime))

            Dim startDate As DateTime
            startDate = New Date(Now.Year, Now.Month, 1)
            Dim monthsDif As Integer
            ' Counts the months in the current period year, starting at startGL's month. For
            ' example, with Now in March and startGL in May, 13 - 5 + 3 = 11 rows cover March back
            ' to the previous May.
            If startGL.Month > Now.Month Then
                monthsDif = 13 - startGL.Month + Now.Month
            Else
                monthsDif = 1 + Now.Month - startGL.Month
            End If
            Dim i As Integer
            Dim row As DataRow

            'add periods of current year
            For i = 0 To monthsDif - 1
                row = dataTab.NewRow
                If startDate.Month = Now.Month Then
                    row.Item("PeriodEnd") = "Current Month (to date)"
                Else
                    row.Item("PeriodEnd") = returnMonthName(startDate.Month) & "     current yr"

                End If
                row.Item("PeriodStart") = startDate
                dataTab.Rows.Add(row)
                startDate = startDate.AddMonths(-1)

            Next

            ' Continues from the month before the current period year down to startGL's month. The
            ' first 12 rows are labelled "prev yr"; older rows show their own year.
            Dim prevPeriod As Integer = 1

            'add periods of prev years
            While startDate >= New Date(startGL.Year, startGL.Month, 1)
                row = dataTab.NewRow
                If prevPeriod > 12 Then
                    row.Item("PeriodEnd") = returnMonthName(startDate.Month) & "    yr " & startDate.Year.ToString
                Else
                    row.Item("PeriodEnd") = returnMonthName(startDate.Month) & "    prev yr "
                End If
                prevPeriod += 1
                row.Item("PeriodStart") = startDate
                dataTab.Rows.Add(row)
                startDate = startDate.AddMonths(-1)
            End While

            dataTab.AcceptChanges()


        Catch ex As Exception
        End Try

        ' Any exception is swallowed, so the caller may get an empty or partly filled table.
        Return dataTab

    End Function

    Public Shared Function returnMonthName(ByVal MonthID As Integer) As String

        Dim strDate As String = ""

        ' Any value outside 1–12 returns an empty string.
        If MonthID = 1 Then strDate = "January"
        If MonthID = 2 Then strDate = "February"
        If MonthID = 3 Then strDate = "March"
        If MonthID = 4 Then strDate = "April"
        If MonthID = 5 Then strDate = "May"
        If MonthID = 6 Then strDate = "June"
        If MonthID = 7 Then strDate = "July"
        If MonthID = 8 Then strDate = "August"
        If MonthID = 9 Then strDate = "September"
        If MonthID = 10 Then strDate = "October"
        If MonthID = 11 Then strDate = "November"
        If MonthID = 12 Then strDate = "December"

        Return strDate


    End Function

    Public Shared Function returnMonthNameShort(ByVal MonthID As Integer) As String

        Dim strDate As String = ""

        ' Gives the same empty-string result as returnMonthName for values outside 1–12.
        If MonthID = 1 Then strDate = "Jan"
        If MonthID = 2 Then strDate = "Feb"
        If MonthID = 3 Then strDate = "Mar"
        If MonthID = 4 Then strDate = "Apr"
        If MonthID = 5 Then strDate = "May"
        If MonthID = 6 Then strDate = "Jun"
        If MonthID = 7 Then strDate = "Jul"
        If MonthID = 8 Then strDate = "Aug"
        If MonthID = 9 Then strDate = "Sep"
        If MonthID = 10 Then strDate = "Oct"
        If MonthID = 11 Then strDate = "Nov"
        If MonthID = 12 Then strDate = "Dec"

        Return strDate


    End Function

End Class
