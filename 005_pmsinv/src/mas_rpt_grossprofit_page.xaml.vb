' Shows one of three profit or cost reports for a single day, or for the whole month, picked in a
' date picker; each report sits on its own tab. Page load, date changes, the month checkbox and
' tab switches all call loadPage with the selected tab's name. loadPage builds the date range,
' fetches a table from a remote IreportsPlanning object at locationURI and binds it to dgv1.
' readDataset then rounds the money cells and writes the row count and totals into the caption.
' Printing walks the grid page by page, using the lp and pc counters shared between printGrid and
' printDoc_PrintPage.
Imports System.Data.SqlClient
Imports SharedFunctions
Imports rem_gen
Imports System.IO
Imports pmsPrintFunctions
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Navigation

Partial Public Class mas_rpt_grossprofit_page
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Passed as the last argument to every remote load call; it stays unset until a caller assigns
    ''' UserS, so assign it before the page loads.
    ''' </summary>
    Private m_UserS As String

    Public WriteOnly Property UserS() As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' lf stays 0 until Page_Loaded sets it to 1, and the reload handlers and loadPage return at
    ''' once while it is 0. lp is the index of the next grid row to print and carries over between
    ''' PrintPage calls; pc is the page number printed so far.
    ''' </summary>
    Dim lf As Integer, lp As Integer, pc As Integer
    ''' <summary>
    ''' Read once at construction, but the gross profit figure in readDataset reads the setting
    ''' directly.
    ''' </summary>
    Dim currSym As String = My.Settings.CurrencySymbol

    ''' <summary>
    ''' Styles the grid before any data is bound, then sets lf before the first loadpage call,
    ''' because loadPage does nothing while lf is 0.
    ''' </summary>
    Private Sub Page_Loaded(sender As System.Object, e As System.EventArgs)
        statBarSettings()
        Call gridStyle()
        lf = 1
        Dim t As System.Windows.Controls.TabItem
        t = TabControl1.SelectedItem
        Call loadpage(t.Name.ToString)
    End Sub

    Private Sub statBarSettings()
        ' The Try block is empty, so no settings are applied here and the Catch never runs.
        Try
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(sender As System.Object, e As System.EventArgs)
        Dim adm_users As New frmAdmin
        If adm_users.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        adm_users.Dispose()
    End Sub

    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)
        Try
            ' Returns to the previous page when there is back history; otherwise it goes to the
            ' home page, so the page never closes to nothing.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(CType(Me, System.Windows.DependencyObject))
                nav.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        Call getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        Dim a As New frmAbout
        a.Show()
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Call getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Dim msg As String
        Try
            Dim nav As NavigationService = NavigationService.GetNavigationService(CType(Me, System.Windows.DependencyObject))
            ' Navigates this page's frame to the manual URL from settings; a bad or missing URL
            ' raises an exception that is logged rather than thrown.
            nav.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            msg = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        Dim msg As String
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(CType(Me, System.Windows.DependencyObject))
                nav.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            msg = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        Dim eP As New ExcelPrintData
        ' DirectCast requires the grid's DataSource to be a DataTable; any other bound type throws
        ' here.
        eP.CopyToExcel(DirectCast(dgv1.DataSource, DataTable), "")
    End Sub

    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        Call printGrid()
    End Sub

    ''' <summary>
    ''' lp and pc are reset only after the user confirms the dialog, so each print job starts at row
    ''' 0 and page 1.
    ''' </summary>
    Private Sub printGrid()
        Dim printDoc As New PrintDocument()
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage
        Dim printDialog1 As PrintDialog = New PrintDialog
        printDialog1.Document = printDoc
        Dim result As DialogResult = printDialog1.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            printDoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' PrintDocument calls this once per page. Each page repeats the title block and column
    ''' headings, then continues the rows from lp. Fonts and the StringFormat are created per page
    ''' and disposed at the end.
    ''' </summary>
    Private Sub printDoc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim headf As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim reportf As New Font("Arial", 10)
            Dim bodyf As New Font("Arial", 7)
            Dim LH As Single
            Dim LH1 As Single
            Dim XA As Single
            Dim YA As Single
            XA = e.MarginBounds.Left
            YA = e.MarginBounds.Top
            LH = bodyf.GetHeight(e.Graphics)
            LH1 = reportf.GetHeight(e.Graphics)
            With e.Graphics
                .DrawString(My.Settings.AccountName, headf, Brushes.Black, XA, YA)
                YA += LH1
                YA += LH1

                .DrawString(Me.Title, reportf, Brushes.Black, XA, YA)
                YA += LH1
                YA += LH
                Dim t As System.Windows.Controls.TabItem
                t = TabControl1.SelectedItem
                ' Uses the selected tab's header text as the filter label; the late-bound .text
                ' call depends on the header holding an object with a Text member.
                .DrawString("filter:  " + t.Header.text, bodyf, Brushes.Black, XA, YA)
                YA += LH1

                .DrawString(txtCaptionText.Text, bodyf, Brushes.Black, XA, YA)
                YA += LH1
                'print line
                Dim p1 As New Point(e.MarginBounds.Left, CInt(YA))
                Dim p2 As New Point(e.MarginBounds.Right, CInt(YA))
                .DrawLine(Pens.Black, p1, p2)
                YA += LH
            End With

            ' vc counts the visible columns, so hidden ones such as AccountID take up no print
            ' width.
            Dim i As Integer, k As Integer, vc As Integer, LC As Integer, WC As Integer
            For k = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(k).Visible = True Then
                    vc = vc + 1
                End If
            Next

            WC = e.MarginBounds.Right - e.MarginBounds.Left
            ' Splits the printable width evenly: for example, a margin width of 900 with 6 visible
            ' columns gives each column 150.
            WC = CInt(WC / vc)

            Dim St As New StringFormat
            St.Trimming = StringTrimming.EllipsisCharacter

            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then
                    Dim rectangleF As New RectangleF(XA, YA, WC, LH)
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, bodyf, Brushes.Black, rectangleF, St)
                    XA += rectangleF.Width
                End If
            Next

            YA += LH1

            XA = e.MarginBounds.Left
            ' Each row takes two body line heights, and 25 units are kept free above the bottom
            ' margin for the footer. For example, bottom 800, YA 200 and LH 12 give (800 - 25 -
            ' 200) / 24 = 23.96, which CInt rounds to 24 rows.
            LC = CInt((e.MarginBounds.Bottom - 25 - YA) / (LH + LH))
            k = 0
            While (k < LC)
                ' Stops the page early once every grid row has been printed.
                If lp = dgv1.Rows.Count Then Exit While

                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).Visible = True Then
                        Dim rectangleF As New RectangleF(XA, YA, WC, LH)
                        ' Every column except the last is cut with an ellipsis when it is too
                        ' wide; the last column keeps its full text.
                        If i < dgv1.Columns.Count - 1 Then
                            St.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            St.Trimming = StringTrimming.None
                        End If
                        ' Date cells with a value are reparsed from their formatted text and
                        ' printed as a short date; empty date cells fall through to the plain
                        ' branch.
                        If dgv1.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(i).FormattedValue.ToString()).ToShortDateString, bodyf, Brushes.Black, rectangleF, St)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).FormattedValue.ToString, bodyf, Brushes.Black, rectangleF, St)
                        End If
                        XA += rectangleF.Width
                    End If
                Next
                YA += LH
                YA += LH
                XA = e.MarginBounds.Left
                k += 1
                lp += 1
            End While
            ' Setting HasMorePages makes PrintDocument call this handler again, and the next page
            ' resumes from lp.
            If (lp < dgv1.Rows.Count) Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'print line
            Dim p1L As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p2L As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p1L, p2L)
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString(), bodyf, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.userName, bodyf, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            St.Dispose()
            headf.Dispose()
            reportf.Dispose()
            bodyf.Dispose()
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub gridStyle()
        With dgv1
            ' Full-row selection, no add or delete, and read-only cells make the grid
            ' display-only; columns are generated from whatever table is bound.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = Color.FromKnownColor(KnownColor.Window)
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With
    End Sub

    Private Sub wfdateTimePicker_ValueChanged(sender As System.Object, e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        ' Every date change reloads the current tab, including changes made by the previous and
        ' next buttons.
        If lf = 0 Then Exit Sub
        Dim t As System.Windows.Controls.TabItem
        t = TabControl1.SelectedItem
        Call loadpage(t.Name.ToString)
    End Sub

    Private Sub btnPrevious_Click(sender As System.Object, e As System.EventArgs)
        ' Stepping one day raises ValueChanged, which reloads; in month mode the step can stay
        ' inside the same month and still triggers a reload of that month.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(+1)
    End Sub

    Private Sub ChkMonth_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim t As System.Windows.Controls.TabItem
        t = TabControl1.SelectedItem
        Call loadpage(t.Name.ToString)
        e.Handled = True
    End Sub

    Private Sub TabControl1_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim t As System.Windows.Controls.TabItem
        t = TabControl1.SelectedItem
        Call loadpage(t.Name.ToString)
        e.Handled = True
    End Sub

    Private Sub loadPage(ByVal tabName As String)
        ' The caption is reset even when lf is 0, so it reads Status until a load has completed.
        txtCaptionText.Text = "Status"
        If lf = 0 Then Exit Sub
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim fromDate, tillDate As Date
        Dim timePeriod, sYear As Integer
        Dim month_option As Boolean = False
        ' Day mode covers one calendar day from 00:00:00 to 23:59:59. Month mode covers the whole
        ' month of the picked date: for a 30-day month, day 1 at 00:00:00 to day 30 at 23:59:59.
        If ChkMonth.IsChecked = False Then
            fromDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            tillDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
        Else
            timePeriod = wfdateTimePicker.Value.Month
            sYear = wfdateTimePicker.Value.Year
            Dim daysNo As Integer = DateTime.DaysInMonth(sYear, timePeriod)
            fromDate = New Date(sYear, timePeriod, 1, 0, 0, 0)
            tillDate = New Date(sYear, timePeriod, daysNo, 23, 59, 59)
        End If

        Try
        Select Case tabName
            Case "TabPageSalesGrossProfit"
                ' Each case gets a fresh remoting proxy from Activator.GetObject; no network call
                ' happens until a method is invoked on it.
                Dim objR As rem_gen.IreportsPlanning
                Dim objReader As rem_gen.glExtTransactionsdata
                objR = DirectCast(Activator.GetObject( _
                 GetType(rem_gen.IreportsPlanning), _
                 locationURI), rem_gen.IreportsPlanning)
                objReader = New glExtTransactionsdata
                objReader.fromDate = fromDate
                objReader.tillDate = tillDate
                ' This report's result is bound directly, while the other two tabs bind the first
                ' table of the returned set.
                dgv1.DataSource = objR.InvoiceGrossProfitload(objReader, My.Settings.UserID, m_UserS)
                ' This needs the returned table to have an AccountID column; otherwise the lookup
                ' throws here. Hidden columns are also left out of the print
                ' column widths.
                dgv1.Columns("AccountID").Visible = False

            Case "TabPageDirectProductionCosts"
                Dim objR As rem_gen.IreportsPlanning
                Dim objReader As rem_gen.glExtTransactionsdata
                objR = DirectCast(Activator.GetObject( _
                 GetType(rem_gen.IreportsPlanning), _
                 locationURI), rem_gen.IreportsPlanning)
                objReader = New glExtTransactionsdata
                objReader.fromDate = fromDate
                objReader.tillDate = tillDate
                ' Same range and user arguments as the other tabs; only the remote method differs.
                dgv1.DataSource = objR.loadPeriodBC(objReader, My.Settings.UserID, m_UserS).Tables(0)
            Case "TabPageCodeSummaries"
                Dim objR As rem_gen.IreportsPlanning
                Dim objReader As rem_gen.glExtTransactionsdata
                objR = DirectCast(Activator.GetObject( _
                 GetType(rem_gen.IreportsPlanning), _
                 locationURI), rem_gen.IreportsPlanning)
                objReader = New glExtTransactionsdata
                objReader.fromDate = fromDate
                objReader.tillDate = tillDate
                dgv1.DataSource = objR.loadPeriodBCcode(objReader, My.Settings.UserID, m_UserS).Tables(0)
        End Select
        ' Runs only when the load succeeded; if it fails, the grid keeps its previous source and
        ' the caption stays Status.
        Call readDataset()
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error - Unable to load transactions"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
        ' Placed outside the Try, so the wait cursor is cleared even when the load fails.
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each tab expects fixed column names in the bound table. A missing column or a null cell
    ''' throws on the first row, the error is logged, and the caption keeps only the row count.
    ''' </summary>
    Private Sub readDataset()
        Dim t As System.Windows.Controls.TabItem
        Try
            If ChkMonth.IsChecked = False Then
                txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString & "   Transactions: " & dgv1.Rows.Count.ToString
            Else
                txtCaptionText.Text = glPeriods.returnMonthName(wfdateTimePicker.Value.Month) & " " & wfdateTimePicker.Value.Year.ToString & "   Transactions: " & dgv1.Rows.Count.ToString
            End If
            t = TabControl1.SelectedItem
            If t.Name = "TabPageSalesGrossProfit" Then
                Dim i, p As Integer, tGCost As Decimal, tNCost As Decimal, tSale As Decimal
                For p = 0 To dgv1.Rows.Count - 1
                    ' Rounded values are written back into the grid, so the displayed cells, the
                    ' printout and the totals all use the same two-decimal figures.
                    dgv1.Rows(p).Cells("NetSale").Value = Decimal.Round(CDec(dgv1.Rows(p).Cells("NetSale").Value), 2)
                    dgv1.Rows(p).Cells("CostBuild").Value = Decimal.Round(CDec(dgv1.Rows(p).Cells("CostBuild").Value), 2)
                    dgv1.Rows(p).Cells("CostBuy").Value = Decimal.Round(CDec(dgv1.Rows(p).Cells("CostBuy").Value), 2)
                    ' Adding the Object cell values to Decimal totals depends on late binding.
                    tNCost = tNCost + dgv1.Rows(p).Cells("CostBuild").Value
                    tGCost = tGCost + dgv1.Rows(p).Cells("CostBuy").Value
                    tSale = tSale + dgv1.Rows(p).Cells("NetSale").Value
                Next
                For i = 0 To dgv1.Columns.Count - 1
                    ' Date columns display as short dates; only this tab and the production costs
                    ' tab do this.
                    If dgv1.Columns(i).ValueType.ToString = "System.DateTime" Then
                        dgv1.Columns(i).DefaultCellStyle.Format = "d"
                    End If
                Next
                ' Costs are build plus buy cost, and gross profit is net sale minus both. For
                ' example, NetSale 100, CostBuild 30 and CostBuy 25 give costs 55 and gross profit
                ' 45.
                txtCaptionText.Text = txtCaptionText.Text & "   Net Sale: " & currSym & " " & tSale.ToString("N2") & "   Costs: " & currSym & " " & (tGCost + tNCost).ToString("N2") & "    Gross Profit: " & My.Settings.CurrencySymbol & " " & (tSale - tNCost - tGCost).ToString("N2")
            ElseIf t.Name = "TabPageDirectProductionCosts" Then
                Dim i, p As Integer, tSale As Decimal
                For p = 0 To dgv1.Rows.Count - 1
                    ' UnitCost is rounded to two decimal places (12.505 becomes 12.50, 12.515
                    ' becomes 12.52). The total below uses this rounded value, so 3 x 2 x 12.50
                    ' = 75.
                    dgv1.Rows(p).Cells("UnitCost").Value = Decimal.Round(CDec(dgv1.Rows(p).Cells("UnitCost").Value), 2)
                    ' Each row adds Qty times Unit times the rounded UnitCost to the running
                    ' total.
                    tSale = tSale + dgv1.Rows(p).Cells("Qty").Value * dgv1.Rows(p).Cells("Unit").Value * dgv1.Rows(p).Cells("UnitCost").Value
                Next
                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).ValueType.ToString = "System.DateTime" Then
                        dgv1.Columns(i).DefaultCellStyle.Format = "d"
                    End If
                Next
                txtCaptionText.Text = txtCaptionText.Text & "   Total Costs: " & currSym & " " & tSale.ToString("N2")
            ElseIf t.Name = "TabPageCodeSummaries" Then
                Dim i, p As Integer, tSale As Decimal
                For p = 0 To dgv1.Rows.Count - 1
                    ' Amounts are rounded and summed the same way; this tab applies no date
                    ' formatting.
                    dgv1.Rows(p).Cells("Amount").Value = Decimal.Round(CDec(dgv1.Rows(p).Cells("Amount").Value), 2)
                    tSale = tSale + dgv1.Rows(p).Cells("Amount").Value
                Next
                ' The total is labelled as costs even though the variable that sums it is named
                ' tSale.
                txtCaptionText.Text = txtCaptionText.Text & "   Total Costs: " & currSym & " " & tSale.ToString("N2")
            End If
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error - Unable to read transactions"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

End Class
