' Shows one general-ledger account as a statement grid and as a monthly trend chart, with the
' account's balance in a label, fetching all data through .NET Remoting proxies at a URI built
' from the connection settings. Page_Loaded styles the grid, fills the period combo, sets the
' chart start picker and only then raises lf to 1, because loadPage and loadChartData do nothing
' while lf is 0. The statement tab goes through loadJournalDetails, which uses the shared
' fromDate, tillDate and usePeriodDate fields to choose between a listed period and dates typed
' into the date dialog. The summary tab goes through loadChartData, which rebuilds dtChartData and
' reapplies every chart layout routine. Printing pages through the grid with the lp and pc fields,
' which persist between PrintPage events, and Excel export copies whichever table backs the
' current tab.
Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.ComponentModel
Imports Manco
Imports SharedFunctions


Partial Public Class GeneralLedgerWindow
    ''' <summary>
    ''' Filled only through the write-only UserS property and passed as the third argument of every
    ''' remote call in this window.
    ''' </summary>
    Dim m_UserS As String

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Dim dtChartData As New DataTable
    ''' <summary>
    ''' Load gate: 0 until Page_Loaded finishes its setup, so picker ValueChanged events raised
    ''' during setup do not start remote loads.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' fromDate and tillDate hold the statement range between calls; they come from the period
    ''' combo, or from the date dialog when usePeriodDate is False.
    ''' </summary>
    Dim fromDate As Date
    Dim tillDate As Date
    Dim usePeriodDate As Boolean
    ''' <summary>
    ''' Rows line up with the combo items by index, with the added This Day row at index 0, so
    ''' cmbSelectedPeriod.SelectedIndex addresses a row here directly.
    ''' </summary>
    Dim dtAccountPeriods As New DataTable
    ''' <summary>
    ''' Must be set by the caller before the window loads, because every load reads it and
    ''' Page_Loaded copies it into the text boxes.
    ''' </summary>
    Public m_AccountID As Integer
    Public m_AccountName As String

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            txtAccountID.Text = m_AccountID.ToString
            txtAccountName.Text = m_AccountName.ToString
            Call setdgvJournal_Style()
            loadLedgerPeriods()
            ' Setting the picker raises ValueChanged, but lf is still 0 here, so loadPage returns
            ' at once and no chart load happens yet.
            wfdateTimeFromPicker.Value = Now.AddMonths(-6)
            ' From here on, tab changes and picker changes reload data.
            lf = 1
            Dim TabItem As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
            loadPage(TabItem.Name.ToString())
            ' The returned balance is discarded; the call is made for its side effect of filling
            ' lblBalance.
            Call getBalance()
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to load form  "
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim msg As String = Title + "  Error - unable to apply settings  "
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting DialogResult on a modally shown WPF window closes it and returns True to the
        ' caller.
        DialogResult = True
    End Sub

    Private Sub setdgvJournal_Style()
        ' The grid is a Windows Forms DataGridView, so Windows Forms and System.Drawing types are
        ' used. With AutoGenerateColumns, whatever table loadJournalDetails binds decides the
        ' columns.
        With dgvJournal
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'test if there are installed printers
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If
        Call stdprint()
    End Sub

    Private Sub stdprint()
        Dim tabitem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        ' Only the statement tab prints from here; the chart has its own print button.
        If tabitem.Name.ToString = "TabPageStatement" Then
            Call setdgvJournal_Print()
        End If
    End Sub
    'Used by btn Print
    Private Sub setdgvJournal_Print()
        Dim MyPrintDocument As New System.Drawing.Printing.PrintDocument
        MyPrintDocument.DefaultPageSettings.Landscape = True
        MyPrintDocument.DocumentName = Me.Title
        ' PrintPage is raised once per page and calls dgvJournal_Print each time, until that
        ' handler sets HasMorePages to False.
        AddHandler MyPrintDocument.PrintPage, AddressOf Me.dgvJournal_Print
        Dim MyPrintDialog As New System.Windows.Forms.PrintDialog()
        MyPrintDialog.Document = MyPrintDocument
        Dim dr As System.Windows.Forms.DialogResult = MyPrintDialog.ShowDialog
        If dr = System.Windows.Forms.DialogResult.OK Then
            ' Resets the row cursor and page counter, so a second print run starts at row 0 and
            ' page 1.
            lp = 0 : pc = 0
            MyPrintDocument.Print()
        End If
    End Sub
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc counts printed pages; both keep their
    ''' values between PrintPage events so each page continues where the last stopped.
    ''' </summary>
    Dim lp As Integer
    Dim pc As Integer

    ''' <summary>
    ''' Draws one page: the title lines, a rule, the visible column headers, as many rows as fit,
    ''' and a footer with the page number. Rows print from lp onward.
    ''' </summary>
    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim font As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim printFont As New System.Drawing.Font("Arial", 10)
            Dim tableFont As New System.Drawing.Font("Arial", 7)

            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top
            ' sH is the height of the 7-point table font and lH the height of the 10-point font,
            ' both in the page's graphics units; header lines advance by lH and table rows by 2 ×
            ' sH.
            Dim sH As Single = tableFont.GetHeight(e.Graphics)
            Dim lH As Single = printFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, font, System.Drawing.Brushes.Black, x, y)
            y += lH : y += lH
            e.Graphics.DrawString(Me.Title, printFont, System.Drawing.Brushes.Black, x, y)
            y += lH : y += lH
            e.Graphics.DrawString("account: " + Me.txtAccountID.Text + "    " + Me.txtAccountName.Text, tableFont, System.Drawing.Brushes.Black, x, y)
            y += lH
            Dim TabItem As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(TabItem.Header.ToString + "  filter: " + txtCaptionText.Text, tableFont, System.Drawing.Brushes.Black, x, y)
            y += lH
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, CInt(y))
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, CInt(y))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            y += sH
            Dim maxcols As Integer : Dim cols As Integer : Dim i As Integer
            For i = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(i).Visible = True Then
                    maxcols += 1
                End If
            Next
            ' All visible columns get equal widths; for example a margin width of 900 units and 6
            ' visible columns give 150 units per column. With no visible column the division gives
            ' infinity, CInt throws, and the catch below reports the error.
            cols = e.MarginBounds.Right - e.MarginBounds.Left
            cols = CInt(cols / maxcols)
            ' Set up string format
            Dim numberFormatDesc As New System.Drawing.StringFormat
            numberFormatDesc.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            'print column headers
            For i = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(i).Visible = True Then
                    Dim rect As New System.Drawing.RectangleF(x, y, cols, sH)
                    e.Graphics.DrawString(dgvJournal.Columns(i).HeaderText.ToString, tableFont, System.Drawing.Brushes.Black, rect, numberFormatDesc)
                    x += cols
                End If
            Next
            y += lH
            x = e.MarginBounds.Left
            'calculate max rows for this page
            Dim rows As Integer : Dim j As Integer
            ' Rows that fit, leaving 25 units above the bottom margin for the footer; for example
            ' Bottom 750, y 200 and sH 11 give (750 − 25 − 200) / 22 ≈ 23.9, which CInt rounds to
            ' 24 rows.
            rows = CInt((e.MarginBounds.Bottom - 25 - y) / (sH + sH))
            ' print the rows
            For j = 0 To rows - 1
                ' Ends the page early once every grid row has been printed.
                If lp = dgvJournal.Rows.Count Then
                    Exit For
                End If
                For i = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns(i).Visible = True Then
                        Dim rect As New System.Drawing.RectangleF(x, y, cols, sH)
                        ' The cell of the last column by index is drawn untrimmed; all other cells
                        ' are cut with an ellipsis when they are wider than their column.
                        If i < dgvJournal.Columns.Count - 1 Then
                            numberFormatDesc.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            numberFormatDesc.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Date cells are parsed back from their formatted text and printed as
                        ' short dates; empty date cells fall through to plain text.
                        If dgvJournal.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, tableFont, System.Drawing.Brushes.Black, rect, numberFormatDesc)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString, tableFont, System.Drawing.Brushes.Black, rect, numberFormatDesc)
                        End If
                        x += rect.Width
                    End If
                Next
                ' Each row takes twice the table-font height, which leaves a blank band between
                ' rows.
                y += sH : y += sH
                x = e.MarginBounds.Left
                'next record
                lp += 1
            Next
            ' HasMorePages True makes PrintDocument raise PrintPage again, and lp resumes from the
            ' first unprinted row.
            If lp < dgvJournal.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'print footer line
            Dim p4 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p5 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p4, p5)
            ' Incremented before drawing, so the first page shows Page: 1.
            pc += 1
            'print footer text
            e.Graphics.DrawString("Page: " + pc.ToString, tableFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, tableFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            font.Dispose()
            printFont.Dispose()
            tableFont.Dispose()
            numberFormatDesc.Dispose()
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to print transactions  "
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

#Region "Print excel"
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call stdexcel()
    End Sub

    'Used by btn excel
    Private Sub stdexcel()
        ' The statement tab exports the grid's bound table and the summary tab exports the last
        ' chart data; any other tab does nothing. DirectCast expects a DataTable, which
        ' loadJournalDetails binds.
        Dim tabitem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If tabitem.Name.ToString = "TabPageStatement" Then
            Dim xp As New pmsPrintFunctions.ExcelPrintData
            xp.CopyToExcel(DirectCast(dgvJournal.DataSource, System.Data.DataTable), "")
        ElseIf tabitem.Name.ToString = "TabPageSummary" Then
            Dim xp As New pmsPrintFunctions.ExcelPrintData
            xp.CopyToExcel(dtChartData, "")
        End If
    End Sub
#End Region

    Private Sub cmbSelectedPeriod_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Choosing a period switches back from dialog dates to period dates. Marking the event
        ' handled stops the bubbling SelectionChanged from reaching ancestors such as the tab
        ' control.
        usePeriodDate = True : Call loadJournalDetails() : e.Handled = True
    End Sub

    ''' <summary>
    ''' Rebuilds the period list for the accounting year start in the settings and puts a This Day
    ''' row first, with the current time as its start.
    ''' </summary>
    Private Sub loadLedgerPeriods()
        Try
            dtAccountPeriods.Clear()
            ' The returned table is copied, so rows added here do not change the table held by
            ' glPeriods.
            dtAccountPeriods = glPeriods.GLperiods(My.Settings.AccYrStart).Copy
            Dim dr As DataRow
            dr = dtAccountPeriods.NewRow()
            dr("PeriodEnd") = "This Day"
            dr("PeriodStart") = Now()
            dtAccountPeriods.Rows.InsertAt(dr, 0)
            dtAccountPeriods.AcceptChanges()
            cmbSelectedPeriod.Items.Clear()
            ' Items are added in row order so that combo index and row index always match.
            For lp As Integer = 0 To dtAccountPeriods.Rows.Count - 1
                cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(lp).Item("PeriodEnd"))
            Next
            'set pointer to first item
            If cmbSelectedPeriod.Items.Count > 0 Then cmbSelectedPeriod.SelectedIndex = 0
        Catch ex As Exception
            Dim msg As String = Title + ", Error - unable to load periods.  "
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the statement of m_AccountID for the chosen period, or for the dates picked with
    ''' Select Dates.
    ''' </summary>
    Private Sub loadJournalDetails()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' A Date that was never assigned equals Nothing (the minimum date), so the first load
            ' always falls back to the selected period even when usePeriodDate is False. The end
            ' date passes True to periodEnd only for the This Day row at index 0.
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                tillDate = glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            Dim rem_class As rem_gen.IglAccountsform
            ' Activator.GetObject only builds a proxy; the server is contacted at the first remote
            ' call, and a failure there is reported by the catch below.
            rem_class = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim loc_class As New rem_gen.glExtTransactionsdata
            loc_class.AccountID = m_AccountID
            loc_class.fromDate = fromDate
            loc_class.tillDate = tillDate
            ' Binds the first table of the returned DataSet; the grid builds its columns from it.
            dgvJournal.DataSource = rem_class.loadAccountTransactions(loc_class, My.Settings.UserID, m_UserS).Tables(0)
            ' The caption also appears as the filter line on printed pages.
            txtCaptionText.Text = fromDate.ToShortDateString + " - " + tillDate.ToShortDateString
        Catch ex As Exception
            Dim msg As String = Title + ",  Error - unable to load account transactions "
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the date dialog with the current range and, on OK, switches the statement to those
    ''' dates until a period is chosen again.
    ''' </summary>
    Private Sub btnSelectNewDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New frmbcjrFromToDLG
        ' A Windows Forms DateTimePicker rejects values below MinDate, so a range that was never
        ' set (year 1) is not copied into the pickers.
        If fromDate >= dlg.DateTimePicker1.MinDate Then dlg.DateTimePicker1.Value = fromDate
        If tillDate >= dlg.DateTimePicker2.MinDate Then dlg.DateTimePicker2.Value = tillDate
        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The dialog's own cancel flag can cancel even after an OK result; the dialog is
            ' disposed on every path.
            If dlg.cancel = True Then dlg.Dispose() : Exit Sub
            usePeriodDate = False
            fromDate = dlg.fromDate : tillDate = dlg.tillDate
            Call loadJournalDetails()
        End If
        dlg.Dispose()
    End Sub

    Private Sub dgvJournal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvJournal.Click
    End Sub

    ''' <summary>
    ''' Fetches the balance for m_AccountID, shows it with the prefix, the currency symbol and two
    ''' decimals (for example 1234.5 shows as 1,234.50), and returns it.
    ''' </summary>
    Private Function getBalance() As Decimal
        Dim loc_BalanceB As Decimal
        Dim lds_balance As New DataTable
        Dim rem_class As rem_gen.IglAccountsform
        Dim loc_class As rem_gen.glExtTransactionsdata

        Try
            rem_class = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            loc_class = New rem_gen.glExtTransactionsdata
            loc_class.AccountID = m_AccountID
            lds_balance = rem_class.loadAccountBalance(loc_class, My.Settings.UserID, m_UserS).Copy
            ' Reads only the first returned row; an empty result throws at Rows(0) and ends in the
            ' catch.
            lblBalance.Text = "Balance   " + lds_balance.Rows(0).Item("BalancePrefix") + "  " + My.Settings.CurrencySymbol + "  " + CDec(lds_balance.Rows(0).Item("Balance")).ToString("N2")
            Return CDec(lds_balance.Rows(0).Item("Balance"))
        Catch ex As Exception
            Dim msg As String = Title + ",  Error - unable to load account balance "
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            ' Returns 0 on any failure, because loc_BalanceB is never assigned.
            Return loc_BalanceB
        End Try
    End Function
    '*********************************** chart

    'SetControlFillProperties.
    Sub SetControlFillProperties()

        ' Layout changes are grouped between SuspendChartLayout and ResumeChartLayout so the chart
        ' redraws once.
        m_ChartControl.SuspendChartLayout()
        ' Set the control's corners Radius (creates rounded corners):
        m_ChartControl.Charts.ControlLayout.RadiusX = 15
        m_ChartControl.Charts.ControlLayout.RadiusY = 15
        ' Set the control's fill style
        With m_ChartControl.Charts.ControlLayout.Fill
            .ShowBorder = True
            .Border.Width = 2
            .Border.Brush.Color = Color.FromArgb(255, 118, 136, 221)
        End With

        m_ChartControl.ResumeChartLayout(True)

    End Sub

    'SetupTitlesAndFooters.
    Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal fromDate As Date, ByVal tillDate As Date)


        ' Builds the chart title and footer. Inside this method Title is the local text block, not
        ' the window's Title.
        m_ChartControl.SuspendChartLayout()
        ' Create a title object
        Dim Title As Chart.Layouts.TextBlock = Nothing
        ' The first existing title is reused, so repeated chart loads restyle one title instead of
        ' adding another.
        If (m_ChartControl.Charts.ControlLayout.Titles.Count = 0) Then
            Title = m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
        Else
            Title = m_ChartControl.Charts.ControlLayout.Titles(0)
        End If
        ' Set the Title's Text
        If Title2 > "" Then
            Title.Text = Title1 + " - " + Title2
        Else
            Title.Text = Title1
        End If
        ' Set the Title's Style and Fill 
        Title.TextAlignment = TextAlignment.Center

        With Title.Style
            .Brush.Color = Colors.DarkBlue
            .FontSize = 14
            .Typeface.FontFamily = "Arial"
            .Typeface.FontWeight = FontWeights.Bold
            With .Fill
                .Brush.Color = Colors.White
            End With
        End With

        ' Create a footer
        Dim Footers As Chart.Layouts.Titles = m_ChartControl.Charts.ControlLayout.Footers
        Footers.Location = 5 ' put at the bottom of control.


        ' Same reuse rule for the footer, whose text names the month and year of each end of the
        ' chart range.
        If (m_ChartControl.Charts.ControlLayout.Footers.Count = 0) Then
            Title = m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()
        Else
            Title = m_ChartControl.Charts.ControlLayout.Footers(0)
        End If
        ' Set the footer's Text
        Title.Text = glPeriods.returnMonthName(fromDate.Month) + " " + fromDate.Year.ToString + "  till " + glPeriods.returnMonthName(tillDate.Month) + " " + tillDate.Year.ToString
        ' Set the footers Style:
        Title.TextAlignment = TextAlignment.Center

        With Title.Style
            .Brush.Color = Colors.Black
            .FontSize = 12
            .Typeface.FontFamily = "Arial"
            .Typeface.FontWeight = FontWeights.Normal
            With .Fill
                .Brush.Color = Colors.White

            End With
        End With

        m_ChartControl.ResumeChartLayout(True)

    End Sub

    'ShowTitlesLayoutForm.
    Sub ShowTitlesLayoutForm()

        ' Opens the chart library's editor for the titles so a user can change them at run time.
        Chart.ChartUtilities.EditLayoutComponent(m_ChartControl.Charts.ControlLayout.Titles, WindowStartupLocation.CenterScreen, Nothing)

    End Sub

    Sub ShowFootersLayoutForm()

        Chart.ChartUtilities.EditLayoutComponent(m_ChartControl.Charts.ControlLayout.Footers, WindowStartupLocation.CenterScreen, Nothing)

    End Sub

    'SetAxisProperties.
    Private Sub SetAxisProperties()


        ' Styles axis titles, legend, bars, label formats and tooltips on the first chart;
        ' loadChartData calls it after every data load, so these settings replace any earlier
        ' edits.
        m_ChartControl.SuspendChartLayout()
        ' Configure Categories Axis Title


        With m_ChartControl.Charts(0).Layout.Categories
            With .Title


                .TextAlignment = Windows.TextAlignment.Center
                With .Style
                    .Brush.Color = Colors.Black
                    .FontSize = 12
                    .Typeface.FontFamily = "Arial"
                    .Typeface.FontWeight = FontWeights.Normal
                End With
            End With
        End With
        ' Configure Series Axis Title

        With m_ChartControl.Charts(0).Layout.SeriesList
            With .Title
                With .Style
                    .Brush.Color = Colors.Black
                    .FontSize = 12

                End With
                .TextAlignment = Windows.TextAlignment.Left
                With .Style
                    .Typeface.FontFamily = "Arial"
                    .Typeface.FontWeight = FontWeights.Normal
                End With
            End With
        End With
        ' Configure Values Axis Title
        With m_ChartControl.Charts(0).Layout.Values
            With .Title
                ' The values axis is titled with the configured currency symbol.
                .Text = My.Settings.CurrencySymbol 'currency sign or whatever
                With .Style
                    .Brush.Color = Colors.Black
                    .FontSize = 14
                    .Typeface.FontFamily = "Arial"
                End With
                .TextAlignment = Windows.TextAlignment.Center
                With .Style
                    .Typeface.FontWeight = FontWeights.Bold
                End With
            End With
        End With
        ' Configure Legend Layout

        With m_ChartControl.Charts(0).Layout.Legend
            .Placement = Chart.Layouts.LegendPlacement.TopRightInside
            With .Style
                .Brush.Color = Colors.Black
                With .Fill
                    ' Alpha 127 makes the legend background half-transparent white.
                    .Brush.Color = Color.FromArgb(127, 255, 255, 255)
                    .ShowBorder = True
                    With .Border
                        .Brush.Color = Colors.Red
                        .Width = 2
                    End With
                End With
            End With
            With .ShapeDefinition
                .ShapeType = Chart.Layouts.ShapeType.RoundedRectangle
                .RadiusX = 10
                .RadiusY = 10
            End With
            .Rows = 2
            .Columns = 1
        End With

        ' Configure Element Layout

        With m_ChartControl.Charts(0).Layout.Element
            .Border.Brush.Color = Colors.White
            .Border.Width = 2
            .ShowShadow = True
            .UseBevelEffect = True
            .UseSeriesColor = True 'This force if there is a dataSource with colors.
            .ShowValues = True 'Show values in elements.
            With .ElementLabel
                .Style.Typeface.FontFamily = "Arial"
                .Style.FontSize = 11
                .Style.Brush.Color = Colors.Black
                .Rotation = 90 'Show values vertically.
                ' Bar value labels show one decimal, while the values axis shows none.
                .Format = "{0:N1}" 'Only show 1 decimal.
                .Rotation = 0
                With .Style.Fill
                    .Brush.Color = Colors.White

                End With
            End With
        End With
        ' Configure Categories Axis Formats

        With m_ChartControl.Charts(0).Layout.Categories.Label
            .Format = "{0}"

            With .Style
                .FontSize = 12
                .Brush.Color = Colors.Black
                .Typeface.FontFamily = "Arial"
                .Typeface.FontWeight = FontWeights.Normal
            End With
            .Rotation = 0
        End With
        ' Configure Values Axis Formats

        With m_ChartControl.Charts(0).Layout.Values.Label
            .Format = "{0:N0}"
            With .Style
                .FontSize = 11
                .Brush.Color = Colors.Black
                .Typeface.FontFamily = "Arial"
                .Typeface.FontWeight = FontWeights.Normal
            End With
            .Rotation = 0
        End With
        ' Configure Tooltip Format
        m_ChartControl.Charts(0).Layout.SeriesList.Tooltip.Format = "{0} - {1:N2}"
        m_ChartControl.Charts(0).Layout.Values.Tooltip.Format = "{0}, {1} - {2:N2}"
        m_ChartControl.ResumeChartLayout(True)

    End Sub


    'SetScaleProperties.
    Sub SetScaleProperties()

        ' Pins the value axis minimum to 0 and turns on light gray major grid lines.
        m_ChartControl.SuspendChartLayout()
        With m_ChartControl.Charts(0).Layout
            ' Set the scale properties
            .ScaleAndGrid.Scale.Min = 0
            ' Set gridlines visibility and Color:
            .ScaleAndGrid.Grid.ValueMajor = True
            .ScaleAndGrid.Grid.ValueMajorColor = Colors.LightGray
        End With
        m_ChartControl.ResumeChartLayout(True)

    End Sub


    'ShowElementLayoutForm.
    Sub ShowElementLayoutForm()

        ' Opens the library editor for the bar layout; changes last until the next data load
        ' reapplies SetAxisProperties.
        Chart.ChartUtilities.EditLayoutComponent(m_ChartControl.Charts(0).Layout.Element, WindowStartupLocation.CenterScreen, Nothing)

    End Sub


    Sub ShowElementLabelLayoutForm()

        Chart.ChartUtilities.EditLayoutComponent(m_ChartControl.Charts(0).Layout.Element.ElementLabel, WindowStartupLocation.CenterScreen, Nothing)

    End Sub

    Sub ShowControlFillLayoutForm()

        Chart.ChartUtilities.EditLayoutComponent(m_ChartControl.Charts.ControlLayout.Fill, WindowStartupLocation.CenterScreen, Nothing)

    End Sub

    Private Sub ListBoxglDefaults_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Only marks the event handled, so a list selection does not bubble up to the tab
        ' control's handler.
        e.Handled = True
    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Every tab switch reloads the selected tab from the server; nothing is cached between
        ' switches.
        Dim TabItem As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
        Call loadPage(TabItem.Name.ToString()) : e.Handled = True
    End Sub

    Private Sub loadPage(ByVal tabname As String)
        ' Does nothing until Page_Loaded has raised lf.
        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Tabs are chosen by their XAML Name; a tab with any other name loads nothing.
        If tabname = "TabPageStatement" Then
            loadJournalDetails()
        ElseIf tabname = "TabPageSummary" Then
            loadChartData() : txtCaptionText.Text = "Status"
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub wfdateTimeFromPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeFromPicker.ValueChanged
        ' Changing either picker reloads the current tab, even the statement tab, which does not
        ' use the pickers.
        Dim TabItem As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
        Call loadPage(TabItem.Name.ToString())
    End Sub

    Private Sub wfdateTimeTillPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeTillPicker.ValueChanged
        Dim TabItem As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
        Call loadPage(TabItem.Name.ToString())
    End Sub

    Private Sub btnPrintChart_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Printing and saving the chart are handed to the chart library.
        Chart.ChartUtilities.Print(m_ChartControl)
    End Sub

    Private Sub btnSaveChartAsFile_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Chart.ChartUtilities.SaveImageToFile(m_ChartControl)
    End Sub

    'Load chart data
    '   Data is loaded into dtChartData
    '   The datatable is loaded into chart 

    Private Sub loadChartData()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If lf = 0 Then Exit Sub
            Dim fd As Date : Dim td As Date : Dim rem_class As rem_gen.Iaccounts_rpt
            ' Widens the range to whole months: from 00:00:01 on day 1 of the from-month to
            ' 23:59:59.997 on the last day of the till-month, so a till-month of 30 days ends on
            ' day 30.
            fd = New Date(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, 1, 0, 0, 1)
            td = New Date(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month, Date.DaysInMonth(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month), 23, 59, 59, 997)
            rem_class = CType(Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)
            dtChartData.Clear()
            Dim extClass As New rem_gen.glExtTransactionsdata
            extClass.fromDate = fd
            extClass.tillDate = td
            extClass.AccountID = m_AccountID
            ' Replaces dtChartData with a copy of the result, so Excel export of the summary tab
            ' always gets the latest load.
            dtChartData = rem_class.glAccountsTrends(extClass, My.Settings.UserID, m_UserS).Tables(0).Copy
            'load the chart control
            Dim labelColumn As DataColumn = Nothing
            Dim valueColumns As New List(Of DataColumn)
            ' The MonthName column becomes the category labels and every other column becomes a
            ' data series; if there is no MonthName column, labelColumn stays Nothing.
            For Each dc As DataColumn In dtChartData.Columns
                'Note: Identify the column containing labels to be used as categories.
                If dc.ColumnName = "MonthName" Then
                    labelColumn = dc
                Else
                    valueColumns.Add(dc)
                End If
            Next
            Dim ds As Chart.Data.IChartDataSource = New Chart.Data.DataTableDataSource(dtChartData, Chart.Data.DataOrientation.VerticalLabels, _
                                                                                           labelColumn, valueColumns, "{0:N0}")
            ' Load Data into Chart
            m_ChartControl.Charts(0).LoadData(ds, False, True)
            ' Fill, titles, axes and scale are reapplied after each load, before Draw renders the
            ' chart.
            SetControlFillProperties()
            SetupTitlesAndFooters("Transaction Summary - Account:  " + txtAccountID.Text + "  " + txtAccountName.Text, "", fd, td)
            ' Axis and Element properties 
            SetAxisProperties()

            SetScaleProperties()
            m_ChartControl.Draw()

        Catch ex As Exception
            Dim msg As String = Title + ",  Error - unable to load chart"
            Call ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Called when the window unloads.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        'save any setting in dgv
        Call saveIndexes()
    End Sub
    Private Sub saveIndexes()
    End Sub
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

End Class
