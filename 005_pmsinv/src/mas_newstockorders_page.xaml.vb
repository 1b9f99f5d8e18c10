' Shows the planned stock orders for one day or one month, fetched from a remoting server, and
' lets the user turn them into released orders. Items can be added by typing an item number,
' through item dialogs, by copying an earlier day's schedule, or by importing a CSV file, and rows
' can be removed. Every source writes into dtRecords, the table bound to dgv1, and rows with
' StatusID 0 are the ones that count as unsaved previews. Saving first numbers those rows, then
' releases them, marks them Loaded, and finally sends the same rows to InsertPln. The fl gate
' holds back reloads until Page_Loaded finishes, and the required-time text is kept in a
' current-user registry value between visits.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Imports System.Data.SqlClient
Imports System.Data
Imports rem_gen
Imports SharedFunctions
Imports pmsPrintFunctions
Imports System.Windows.Markup
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Navigation
Partial Public Class mas_newstockorders_page
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString _
        & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Load gate. It stays 0 until Page_Loaded sets it to 1, so the date, month, days-back and load
    ''' handlers do nothing while controls raise change events during initialisation.
    ''' </summary>
    Private fl As Integer
    ''' <summary>
    ''' Rows shown in dgv1. productionScheduleDB replaces this object outright, which is why
    ''' loadProductionSchedule rebinds dgv1.DataSource after every fetch.
    ''' </summary>
    Private dtRecords As New DataTable
    ''' <summary>
    ''' Index of the next dgv1 row to print. printGrid resets it to 0, and printDoc_PrintPage
    ''' advances it across successive pages.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Running page number for the current print job, reset with lp.
    ''' </summary>
    Private pc As Integer
    ''' <summary>
    ''' Session value passed with My.Settings.UserID on every remote call. It stays Nothing until
    ''' UserS is assigned.
    ''' </summary>
    Private m_UserS As String
    Public Sub New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Write-only. It must be set before the page loads, because the first schedule fetch already
    ''' sends m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Order matters here. The grid columns are defined before any data is bound, the time text
    ''' gets its default and then the saved value, and only after that is fl set to 1 so the first
    ''' load runs once.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        setdgvPrint_style()
        Try
            ' Default required time in hhmm form, kept when the registry holds no value or cannot
            ' be read.
            txtTimeComponent.Text = "1700"
            Dim key As RegistryKey
            Dim sTrend As String
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\mas_dailyprodsched", False)
            If key IsNot Nothing Then
                ' GetValue falls back to "1700" when the key exists but has no TimeReq value.
                sTrend = key.GetValue("TimeReq", "1700")
                txtTimeComponent.Text = sTrend
            End If
            ' Any exception in this block, including one from this call when the key is missing,
            ' goes to the empty Catch, and the page carries on with the text already set.
            key.Close()
        Catch ex As Exception
            'ignore error
        End Try
        fl = 1
        loadSelectedPage()
    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the admin dialog modally. Its result does not change anything on this page, and the
    ''' form is disposed afterwards.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As System.Object, e As System.EventArgs)
        Dim lf As New frmAdmin
        If lf.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        lf.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back one step in navigation history when there is one. Otherwise it navigates the
    ''' hosting frame to HomePage.xaml. Failures are only logged.
    ''' </summary>
    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim navWindow As NavigationService = _
                NavigationService.GetNavigationService(Me)
                ' Navigates back to the Home Page.
                navWindow.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Ends the whole application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        Dim gl As New frmAbout
        gl.Show()
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates the page's own frame to the absolute manualURL setting. A malformed URL throws in
    ''' the Uri constructor and is logged.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navWindow As NavigationService = _
           NavigationService.GetNavigationService(Me)
            navWindow.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' OK leaves the page the same way the Close menu does.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        mnuClose_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Hands the whole dtRecords table, not just the visible grid columns, to the Excel export.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        Dim excelStock As New pmsPrintFunctions.ExcelPrintData
        excelStock.CopyToExcel(dtRecords, "")
    End Sub
    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' Nothing is printed when there are no rows.
        If dtRecords.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub
    ''' <summary>
    ''' Creates a fresh landscape PrintDocument per job, so the PrintPage handler is attached
    ''' exactly once to each document. lp and pc are reset only when the user confirms, so every job
    ''' starts at row 0 and page 1.
    ''' </summary>
    Private Sub printGrid()
        Dim preview As New PrintDocument
        preview.DefaultPageSettings.Landscape = True
        preview.DocumentName = Title
        AddHandler preview.PrintPage, AddressOf printDoc_PrintPage
        Dim pt As New PrintDialog
        pt.Document = preview

        Dim dialogReturn As DialogResult = pt.ShowDialog
        If dialogReturn = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            preview.Print()
        End If
    End Sub
    ''' <summary>
    ''' Called once per page by the PrintDocument until HasMorePages is False. It draws the account
    ''' header, title, period caption, the visible column headers, as many rows as fit, and a
    ''' footer. Rows are read from dgv1, so the printout follows the grid's current sort order.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Try


            Dim headerFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim titleFont As New Font("Arial", 10)
            Dim fieldFont As New Font("Arial", 7)
            Dim xpos As Single = e.MarginBounds.Left
            Dim ypos As Single = e.MarginBounds.Top

            ' lineheight comes from the 7pt field font and lh from the 10pt title font. Header
            ' spacing uses lh, and row spacing uses lineheight.
            Dim lineheight As Single = fieldFont.GetHeight(e.Graphics)
            Dim lh As Single = titleFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, headerFont, Brushes.Black, xpos, ypos)
            ypos += lh
            ypos += lh

            e.Graphics.DrawString(Title.ToString, titleFont, Brushes.Black, xpos, ypos)
            ypos += lh

            ypos += lineheight
            ' txtCaptionText holds the "Day: ..." or "Month: ..." text set by
            ' loadProductionSchedule.
            e.Graphics.DrawString("Orders Completion Date  " & txtCaptionText.Text, fieldFont, Brushes.Black, xpos, ypos)
            ypos += lh
            Dim p1 As New Point(e.MarginBounds.Left, ypos)
            Dim p2 As New Point(e.MarginBounds.Right, ypos)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            ypos += lineheight


            ' Only visible columns are counted, so the page width is shared equally among the
            ' columns actually drawn.
            Dim fldCount As Integer = 0
            For i As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then fldCount += 1
            Next
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            ' The Double result is rounded into the Integer, for example 1000 / 9 = 111.1 gives
            ' 111. With no visible columns the division yields Infinity, the conversion throws,
            ' and the Catch logs the error.
            colWidth = colWidth / fldCount
            For i As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, fieldFont, Brushes.Black, xpos, ypos)
                    xpos += colWidth
                End If
            Next
            ypos += lh
            xpos = e.MarginBounds.Left

            Dim sformat As New StringFormat
            ' Each row takes two line heights, and 25 units are kept free above the bottom margin
            ' for the footer. For example, bottom 800, ypos 200 and lineheight 10 give (800 - 25 -
            ' 200) / 20 = 28.75, which rounds to 29 rows.
            Dim numberLines As Integer = CInt((e.MarginBounds.Bottom - 25 - ypos) / (lineheight + lineheight))
            For intMyRow As Integer = 0 To numberLines - 1
                ' lp carries over between calls, so this stops the loop once the last grid row has
                ' been printed on any page.
                If lp = dgv1.Rows.Count Then Exit For
                For i As Integer = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).Visible = True Then
                        Dim layoutRectangle As New RectangleF(xpos, ypos, colWidth, lineheight)
                        ' Only the last column in the grid's collection, checked by collection
                        ' index rather than by last visible column, is drawn without an ellipsis.
                        If i < dgv1.Columns.Count - 1 Then
                            sformat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sformat.Trimming = StringTrimming.None
                        End If
                        ' Non-empty date cells are re-parsed from their formatted text and printed
                        ' as short dates. Empty date cells and other types print their formatted
                        ' text as is.
                        If dgv1.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, fieldFont, Brushes.Black, layoutRectangle, sformat)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).FormattedValue.ToString, fieldFont, Brushes.Black, layoutRectangle, sformat)
                        End If
                        xpos += colWidth
                    End If
                Next
                ' Two line heights per row give double spacing, which matches the divisor used for
                ' numberLines.
                ypos += lineheight
                ypos += lineheight
                xpos = e.MarginBounds.Left
                lp = lp + 1

            Next
            ' Setting HasMorePages to True makes the PrintDocument raise PrintPage again,
            ' continuing from lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            p1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            ' pc is incremented before it is drawn, so the first page reads "Page: 1".
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fieldFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, fieldFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and format are created on every page, so they are disposed on every page
            ' too.
            sformat.Dispose()
            headerFont.Dispose()
            titleFont.Dispose()
            fieldFont.Dispose()

        Catch ex As Exception
            ' If the exception occurs before HasMorePages is set, it stays False and the job ends
            ' after this page.
            Dim errorMsg As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Sets up dgv1 and defines nine explicit columns bound by DataPropertyName. Each call adds
    ''' another set of columns, so it must run only once per grid.
    ''' </summary>
    Private Sub setdgvPrint_style()
        With dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            ' With auto-generation off, only the nine columns below ever appear, whatever else
            ' dtRecords contains.
            .AutoGenerateColumns = False
            ' Fill mode shares the width by FillWeight. The nine weights sum to 830, so
            ' Description at 160 gets about 19% of the width.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
            'Stock Order
            Dim column As DataGridViewTextBoxColumn
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "StockOrder"
            column.Name = "StockOrder"
            column.ReadOnly = True
            column.HeaderText = "StockOrder"
            column.FillWeight = 85
            .Columns.Add(column)

            'status
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "Status"
            column.Name = "Status"
            column.ReadOnly = True
            column.HeaderText = "Status"
            column.FillWeight = 75
            .Columns.Add(column)
            'ItemNumber
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "ItemNumber"
            column.Name = "ItemNumber"
            column.ReadOnly = True
            column.HeaderText = "ItemNumber"
            column.FillWeight = 105
            .Columns.Add(column)
            'Description
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "Description"
            column.Name = "Description"
            column.ReadOnly = True
            column.HeaderText = "Description"
            column.FillWeight = 160
            .Columns.Add(column)

            'OrderQty
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "OrderQty"
            column.Name = "OrderQty"
            ' OrderQty is the only editable column. Together with the grid-level ReadOnly = False
            ' and EditOnEnter, quantities can be typed straight into the grid.
            column.ReadOnly = False
            column.HeaderText = "Order Qty"
            column.FillWeight = 75
            .Columns.Add(column)

            'Unitdescription
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "Unitdescription"
            column.Name = "Unitdescription"
            column.ReadOnly = True
            column.HeaderText = "Unit Desc"
            column.FillWeight = 115
            .Columns.Add(column)

            'Unit
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "Unit"
            column.ReadOnly = True
            column.Name = "Unit"
            column.HeaderText = "Unit"
            column.FillWeight = 55
            .Columns.Add(column)
            'BuildBuy
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "BuildBuy"
            column.Name = "BuildBuy"
            column.ReadOnly = True
            column.HeaderText = "BuildBuy"
            column.FillWeight = 85
            .Columns.Add(column)
            'LeadTime
            column = New DataGridViewTextBoxColumn()
            column.DataPropertyName = "LeadTime"
            column.Name = "LeadTime"
            column.ReadOnly = True
            column.HeaderText = "LeadTime"
            column.FillWeight = 75
            .Columns.Add(column)
        End With
    End Sub
    ''' <summary>
    ''' Switching between day and month scope reloads once fl is set.
    ''' </summary>
    Private Sub ChkMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If fl = 0 Then Exit Sub
        loadSelectedPage()
    End Sub
    ''' <summary>
    ''' Every date change, including the ones made by the previous and next day buttons, reloads
    ''' through this handler.
    ''' </summary>
    Private Sub wfDatePicker_ValueChanged(sender As Object, e As System.EventArgs) Handles wfDatePicker.ValueChanged
        If fl = 0 Then Exit Sub
        loadSelectedPage()
    End Sub
    Private Sub btnPreviousDay_Click(sender As System.Object, e As System.EventArgs)
        ' Setting Value raises ValueChanged, which performs the reload.
        wfDatePicker.Value = wfDatePicker.Value.AddDays(-1)
    End Sub
    Private Sub btnNextDay_Click(sender As System.Object, e As System.EventArgs)
        wfDatePicker.Value = wfDatePicker.Value.AddDays(1)
    End Sub
    ''' <summary>
    ''' Fetches rows for the picker's date and then refreshes the row-position caption.
    ''' </summary>
    Private Sub loadSelectedPage()
        loadProductionSchedule(wfDatePicker.Value)
        setCaptionText()
    End Sub
    ''' <summary>
    ''' Replaces everything in dtRecords, including unsaved previews and imported rows, with the
    ''' server's rows for the period. It then rebinds the grid and sets the period caption.
    ''' </summary>
    Private Sub loadProductionSchedule(ByVal StartDate As DateTime)
        If fl = 0 Then Exit Sub
        Try
            productionScheduleDB(StartDate)
            ' Marks internal columns as Hidden in the table mapping; the grid shows only its own
            ' columns either way. If the server table lacks any of these names, the lookup returns
            ' Nothing, the property access throws, and the error is logged after dtRecords has
            ' already been replaced.
            dtRecords.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("StatusID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("AccountID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("UnitPrice").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("ShipMethodID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("ContractNo").ColumnMapping = MappingType.Hidden
            dgv1.DataSource = dtRecords
            Dim periodString As String
            periodString = "Day: " & wfDatePicker.Value.ToLongDateString
            ' The month caption replaces the day caption when month scope is ticked.
            If ChkMonth.IsChecked = True Then
                periodString = "Month: " & glPeriods.returnMonthName(wfDatePicker.Value.Month) & " " & wfDatePicker.Value.Year.ToString
            End If
            txtCaptionText.Text = periodString
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error - unable to load report "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces dtRecords with the planned orders required on StartDate's day, or in its month when
    ''' ChkMonth is ticked, as ImsReOrderAdmin.Planned returns them. A failed call throws to the
    ''' caller.
    ''' </summary>
    Private Sub productionScheduleDB(ByVal StartDate As DateTime)
        Dim planObj As ImsReOrderAdmin = CType(Activator.GetObject(GetType(ImsReOrderAdmin), locationURI), ImsReOrderAdmin)
        Dim period As New plantWRCdata
        If ChkMonth.IsChecked = True Then
            period.Date1 = New DateTime(StartDate.Year, StartDate.Month, 1, 0, 0, 0)
            ' The month runs to one second before the next month starts. For a date in February of
            ' a leap year, this gives 1 Feb 00:00:00 to 29 Feb 23:59:59.
            period.Date2 = period.Date1.AddMonths(1).AddSeconds(-1)
        Else
            period.Date1 = New DateTime(StartDate.Year, StartDate.Month, StartDate.Day, 0, 0, 0)
            ' The day covers 00:00:00 through 23:59:59 whatever time of day StartDate carries.
            period.Date2 = New DateTime(StartDate.Year, StartDate.Month, StartDate.Day, 23, 59, 59)
        End If
        ' Copy gives this page its own table, separate from the object returned by the remote
        ' call.
        dtRecords = planObj.Planned(period, My.Settings.UserID, m_UserS).Copy
    End Sub
    Private Sub btnFind_Click(sender As System.Object, e As System.EventArgs)
        ' The text is 1-based. For example, "5" scrolls index 4 to the top and selects it, while 0
        ' or a value past the last row is ignored.
        If WholeNumber.valid(txtCurrentRow.Text) Then
            Dim row As Integer = CInt(txtCurrentRow.Text)
            If row > 0 AndAlso row <= dgv1.Rows.Count Then
                dgv1.FirstDisplayedScrollingRowIndex = row - 1
                dgv1.CurrentCell = dgv1.Rows(row - 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clicking and sorting both change which row is selected, so the caption is refreshed after
    ''' each.
    ''' </summary>
    Private Sub dgv1_Click(sender As Object, e As System.EventArgs) Handles dgv1.Click
        setCaptionText()
    End Sub
    Private Sub dgv1_Sorted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgv1.Sorted
        setCaptionText()
    End Sub
    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs)
        ' The bounds check uses the selected row, but the move starts from CurrentCell. With
        ' full-row selection, setting CurrentCell also selects that row.
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub

    Private Sub btnPrevious_Click(sender As System.Object, e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the 1-based position of the selected row against the dtRecords row count. For example,
    ''' index 2 of 10 rows gives "Row 3 of 10", and no selection gives "Row 0 of 10" with the
    ''' tooltip left unchanged.
    ''' </summary>
    Private Sub setCaptionText()
        Try
            Dim rw As Integer = -1
            If dgv1.SelectedRows.Count > 0 Then rw = dgv1.SelectedRows(0).Index
            lblRow.Text = "Row " & (rw + 1).ToString & " of " & dtRecords.Rows.Count.ToString
            txtCurrentRow.Text = (rw + 1).ToString
            If rw = -1 Then Exit Sub
            ' The tooltip names the ItemNumber of the selected row.
            lblRow.ToolTip = "Selected Item: " + dgv1.SelectedRows(0).Cells("ItemNumber").Value

        Catch ex As Exception
            Dim errorMsg As String = Me.Title & "   Error - unable to read errors "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub txtTimeComponent_LostFocus(sender As Object, e As System.EventArgs)
        ' Runs when the box loses focus, so the time is checked once the user has typed it.
        If verifyTime.is24HrFormat(txtTimeComponent.Text) = False Then
            ' This only warns. The text is kept and is still used for DateReq by addNewItem, the
            ' days-back copy and the import.
            MessageBox.Show("Enter time in a hhmm format", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub
    ''' <summary>
    ''' Removing a bound grid row deletes its DataRow. AcceptChanges then drops it from dtRecords,
    ''' so it is no longer counted or saved.
    ''' </summary>
    Private Sub btnRemove_Click(sender As System.Object, e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
        dtRecords.AcceptChanges()
        setCaptionText()
    End Sub
    ''' <summary>
    ''' Returns the item's ReOrderQty when the lookup finds exactly one row. It returns 1 when there
    ''' are no rows, several rows, an error, or a ReOrderQty of 0.
    ''' </summary>
    Function getreOrderQty(ByVal ItemNo As String) As Integer
        Dim rtn As Integer = 1
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim litemIndex As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim dt As New DataTable
            dt = litemIndex.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
            If dt.Rows.Count = 0 Then
                MessageBox.Show("Invalid Item")
                ' Exit Try skips to the zero check below with rtn still 1.
                Exit Try
            End If
            If dt.Rows.Count = 1 Then
                rtn = dt.Rows(0).Item("ReOrderQty")
            End If
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to verify item "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
        If rtn = 0 Then rtn = 1
        Return rtn
    End Function
    Private Sub txtNewItem_Keydown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ' Enter or Escape runs the lookup. Any other key passes through untouched.
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            Dim litemIndex As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim dt As New DataTable
            dt = litemIndex.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
            ' An unknown number opens the item picker. An empty pick ends the handler without
            ' adding anything.
            If dt.Rows.Count = 0 Then
                'look for item
                txtNewItem.Text = findItem(txtNewItem.Text)
                If txtNewItem.Text = "" Then Exit Sub

                dt = litemIndex.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
            End If
            If dt.Rows.Count > 0 Then
                Dim BuildBuy As String = ""
                ' A BuildBuy value of 0 in the item index means Build, and any other value means
                ' Buy. The button handler and the import use the same mapping.
                If dt.Rows(0).Item("BuildBuy") = 0 Then
                    BuildBuy = "Build"
                Else
                    BuildBuy = "Buy"
                End If

                ' Only the first matching item row is added, with its LotSizeLower as the starting
                ' quantity.
                addNewItem(dt.Rows(0).Item("ItemNumber"), dt.Rows(0).Item("ItemDesc"), dt.Rows(0).Item("LotSizeLower"), _
                           dt.Rows(0).Item("UnitDesc"), dt.Rows(0).Item("Units"), dt.Rows(0).Item("ProcessID"), BuildBuy, _
                           CType(dt.Rows(0).Item("Discontinued"), Boolean))
            End If
            txtNewItem.Focus()
            ' Marks the key as handled so it does not act further up the element tree.
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Same lookup-then-pick flow as pressing Enter in txtNewItem. Here remote failures are logged
    ''' and nothing is added.
    ''' </summary>
    Private Sub btnGo_Click(sender As System.Object, e As System.EventArgs)
        Dim litemIndex As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
        Dim dt As New DataTable
        Try
        dt = litemIndex.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
        If dt.Rows.Count = 0 Then
            'look for item
            txtNewItem.Text = findItem(txtNewItem.Text)
            ' Exit Sub from inside the Try still leaves the handler, so no row is added when the
            ' pick is empty.
            If txtNewItem.Text = "" Then Exit Sub
            dt = litemIndex.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
        End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to verify item ", ex.Message, True)
            Exit Sub
        End Try
        If dt.Rows.Count > 0 Then
            Dim BuildBuy As String = ""
            If dt.Rows(0).Item("BuildBuy") = 0 Then
                BuildBuy = "Build"
            Else
                BuildBuy = "Buy"
            End If

            addNewItem(dt.Rows(0).Item("ItemNumber"), dt.Rows(0).Item("ItemDesc"), dt.Rows(0).Item("LotSizeLower"), _
                       dt.Rows(0).Item("UnitDesc"), dt.Rows(0).Item("Units"), dt.Rows(0).Item("ProcessID"), BuildBuy, _
                       CType(dt.Rows(0).Item("Discontinued"), Boolean))
        End If
        txtNewItem.Focus()
    End Sub
    ''' <summary>
    ''' Searches the item index with the given text and lets the user pick one match. It returns
    ''' column 0 of the chosen row, or "" when there are no matches, the dialog is cancelled, no row
    ''' is current, or the search throws.
    ''' </summary>
    Function findItem(ByVal findString As String) As String
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim litemIndex As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim dt As New DataTable
            dt = litemIndex.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy


            If dt.Rows.Count > 0 Then
                Using fi As New frmFindItem
                fi.DataGrid1.DataSource = dt
                If fi.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim row As Integer = fi.DataGrid1.CurrentRowIndex
                    If row < 0 Then Return ""
                    ' Returning from inside the Using block still disposes the picker form.
                    Return fi.DataGrid1.Item(row, 0)
                End If
                End Using
            Else
                MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return ""
            End If
        Catch ex As Exception
            Dim ErrorMsg As String = Me.Title & " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
            Return ""
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Adds an item picked in the item dialog. Cancelled or non-OK results add nothing.
    ''' </summary>
    Private Sub btnAddNewItem_Click(sender As System.Object, e As System.EventArgs)
        Using lfrm As frmSelectItemIndexOEDialog = New frmSelectItemIndexOEDialog()
        lfrm.UserID = My.Settings.UserID
        lfrm.UserS = m_UserS
        lfrm.ShowDialog()
        If lfrm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If lfrm.cancel = True Then Exit Sub
            ' An item with LevelsID 0 whose BuildBuy is "Build" counts as an assembly and is
            ' refused here.
            If lfrm.LevelsID = 0 And lfrm.BuildBuy = "Build" Then
                MessageBox.Show("Assembly orders cannot be loaded here", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            addNewItem(lfrm.ItemNo, lfrm.ItemDesc, lfrm.LotSizeLower, lfrm.UnitDesc, lfrm.Unit, lfrm.ProcessID, _
                       lfrm.BuildBuy, lfrm.CheckBoxDiscontinued.Checked)
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Adds an item found through the inventory search dialog, taking ReOrderQty as the starting
    ''' quantity. If the verify lookup returns no rows, dt.Rows(0) throws and the error is logged
    ''' without adding anything.
    ''' </summary>
    Private Sub btnViewAdditionalSearch_Click(sender As System.Object, e As System.EventArgs)
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Using fSearch As New frmInvSearch1
            fSearch.UserID = My.Settings.UserID
            fSearch.UserS = m_UserS
            fSearch.ShowDialog()
            If fSearch.DialogResult = System.Windows.Forms.DialogResult.OK Then
                If fSearch.Cancel = True Then Exit Sub
                Dim litemIndex As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
                Dim dt As New DataTable
                dt = litemIndex.verifyItemNumber(fSearch.findItem, My.Settings.UserID, m_UserS).Copy
                addNewItem(fSearch.findItem, fSearch.ItemDesc, dt.Rows(0).Item("ReOrderQty"), dt.Rows(0).Item("UnitDesc"), _
                           dt.Rows(0).Item("Units"), dt.Rows(0).Item("ProcessID"), fSearch.buildbuy, dt.Rows(0).Item("Discontinued"))
            End If
            End Using
        Catch ex As Exception
            Dim errorMsg As String
            errorMsg = Me.Title & " , Error  - Unable to get add search result"
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Builds a new Preview row with StatusID 0 and inserts it at the top of dtRecords. It is
    ''' committed at once, so it is Unchanged rather than Added. DateReq combines the picker date
    ''' with the time text through cmbDate.InPutValues.
    ''' </summary>
    Private Sub addNewItem(ByVal ItemNo As String, ByVal ItemDesc As String, ByVal LotSizeLower As Integer, _
                           ByVal UnitDesc As String, ByVal Unit As Integer, ByVal ProcessID As String, _
                           ByVal BuildBuy As String, ByVal discontinued As Boolean)
        Try
            'add item
            Dim dtrow As DataRow = dtRecords.NewRow
            dtrow.Item("TransactionID") = 0
            dtrow.Item("StockOrder") = ""
            dtrow.Item("ItemNumber") = ItemNo
            dtrow.Item("Description") = ItemDesc
            ' A zero lot size becomes a quantity of 1. For example, 0 gives 1 and 25 gives 25.
            If LotSizeLower = 0 Then
                dtrow.Item("OrderQty") = 1
            Else
                dtrow.Item("OrderQty") = LotSizeLower
            End If

            dtrow.Item("UnitDescription") = UnitDesc
            dtrow.Item("Unit") = Unit
            dtrow.Item("Status") = "Preview"
            dtrow.Item("StatusID") = 0
            ' Build rows carry the item's ProcessID in AccountID, and Buy rows carry 0.
            If BuildBuy = "Build" Then
                dtrow.Item("AccountID") = ProcessID
            Else
                dtrow.Item("AccountID") = 0
            End If


            dtrow.Item("BuildBuy") = BuildBuy
            dtrow.Item("UnitPrice") = 0
            dtrow.Item("LeadTime") = 1
            dtrow.Item("ShipMethodID") = 0
            dtrow.Item("ContractNo") = ""
            dtrow.Item("DateReq") = cmbDate.InPutValues(wfDatePicker.Value, txtTimeComponent.Text)

            ' Index 0 places the new row first, so it appears at the top while the grid is
            ' unsorted.
            dtRecords.Rows.InsertAt(dtrow, 0)
            dtRecords.AcceptChanges()
            If discontinued = True Then
                ' Discontinued items are still added, but they are flagged with a row error on
                ' ItemNumber that the grid displays.
                dtRecords.Rows(0).SetColumnError("ItemNumber", "Discontinued")
            End If
            If LotSizeLower = 0 Then LotSizeLower = 1
            setCaptionText()
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - Unable to add item "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Copies an earlier schedule forward. The chosen item's text is the number of days to go back
    ''' from the picker date, and those rows are loaded and then re-dated as new previews. For
    ''' example, with the picker on day D and choice "7", D-7's orders (or that date's month when
    ''' month scope is ticked) come back as Preview rows required on D at the typed time.
    ''' </summary>
    Private Sub cmbDays_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If fl = 0 Then Exit Sub
        Dim selDay As String
        Dim dayChoice As DateTime = wfDatePicker.Value
        If cmbDays.SelectedIndex < 0 Then Exit Sub

        ' The ComboBoxItem content must be an integer string, because CInt converts it below.
        selDay = CType(e.AddedItems(0), System.Windows.Controls.ComboBoxItem).Content.ToString
        If e.AddedItems.Count > 0 Then
            loadProductionSchedule(dayChoice.AddDays(-CInt(selDay)))
        End If
        For i As Integer = 0 To dtRecords.Rows.Count - 1
            ' Clearing TransactionID and StockOrder and setting StatusID back to 0 makes the save
            ' path treat each copied row as a new order to number and release.
            dtRecords.Rows(i).Item("TransactionID") = 0
            dtRecords.Rows(i).Item("StockOrder") = ""
            dtRecords.Rows(i).Item("DateReq") = cmbDate.InPutValues(wfDatePicker.Value, txtTimeComponent.Text)
            dtRecords.Rows(i).Item("Status") = "Preview"
            dtRecords.Rows(i).Item("StatusID") = 0
        Next
        ' Commits the resets so the rows are Unchanged and carry no pending edits.
        dtRecords.AcceptChanges()
        setCaptionText()
        e.Handled = True
    End Sub
    Private Sub mnuImportItemNo_Desc_Click(sender As System.Object, e As System.EventArgs)
        selectfileOrders("csv")
    End Sub
    ''' <summary>
    ''' Reads a whole CSV file, adds one row per line with exactly three comma-separated fields,
    ''' then verifies every row that is still Added against the item index. Invalid items and
    ''' non-whole quantities are flagged with column errors rather than removed.
    ''' </summary>
    Private Sub selectfileOrders(ByVal filetype As String)
        Dim dRow As DataRow
        Dim dr() As DataRow
        Dim strStream As System.IO.StreamReader
        Dim Filestr As String
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            If filetype = "csv" Then
                Dim diag As New Windows.Forms.OpenFileDialog
                diag.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                diag.FilterIndex = 2
                ' Cancelling the dialog skips loading, but the verification loop below still runs.
                If diag.ShowDialog = Windows.Forms.DialogResult.OK Then
                    strStream = New System.IO.StreamReader(diag.OpenFile)

                    If strStream Is Nothing Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    Else
                        Filestr = strStream.ReadToEnd()
                        strStream.Close()

                        dtRecords.BeginLoadData()
                        Dim match As System.Text.RegularExpressions.Match

                        Dim rg As New Regex("^([^,]+),([^,]\s*)$")

                        Dim pattern As String = "^([^,]+),([^,]*),([^,]*)$" 'would need to be enhanced to handle worse-case CSV files, where a field may contains escaped quotes and commas.
                        ' Multiline makes ^ and $ match at each line, and a line with any other
                        ' number of fields is skipped silently. For example, "A1,Widget,5"
                        ' matches, and "A1,Widget" does not. With CRLF files the \r ends up in the
                        ' third group, which the TrimEnd below removes.
                        Dim mc As MatchCollection = System.Text.RegularExpressions.Regex.Matches(Filestr, pattern, RegexOptions.Multiline)

                        If mc.Count = 0 Then
                            MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            dtRecords.EndLoadData()
                            Exit Sub
                        End If

                        For Each match In System.Text.RegularExpressions.Regex.Matches(Filestr, pattern, RegexOptions.Multiline)
                            ' A line whose second field is exactly "Description" is taken as the
                            ' header and skipped.
                            If match.Groups(2).Value.ToString = "Description" Then Continue For
                            ' The values are positional. Blank, item, description and third field
                            ' fill the first four columns in the server table's column order, and
                            ' the rest are fixed defaults.
                            Dim values() As Object = {"", match.Groups(1).Value.ToString, match.Groups(2).Value.ToString.TrimEnd, match.Groups(3).Value.TrimEnd, _
                                                      "", 1, Now(), 1, 0, 0, 1, 0, "", 0, "Preview", 0}
                            ' With acceptChanges False, new rows stay in the Added state, which is
                            ' how the verification loop finds them.
                            dtRecords.LoadDataRow(values, False)
                        Next
                        Try
                            ' Constraint errors raised when loading ends are swallowed, and the
                            ' loop below still runs.
                            dtRecords.EndLoadData()
                        Catch
                        End Try
                    End If
                End If
            End If

            ' Runs even if no file was loaded. It then re-checks whatever rows are still Added,
            ' such as rows from an earlier import that nothing has committed since.
            Dim litemIndex As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim dtCheck As New DataTable

            ' Only the rows added by the import are verified here. Each row
            ' whose item checks out is reset to an unsaved Preview with the current required date.
            dr = dtRecords.Select("", "", DataViewRowState.Added)
            Dim iRow As Integer = 0
            For Each dRow In dr
                ' Null fields are replaced with strings so the verify call and the whole-number
                ' test below receive text.
                If IsDBNull(dRow.Item("ItemNumber")) = True Then dRow.Item("ItemNumber") = ""

                If IsDBNull(dRow.Item("Description")) = True Then dRow.Item("Description") = ""
                If IsDBNull(dRow.Item("OrderQty")) = True Then dRow.Item("OrderQty") = "0"

                dtCheck.Clear()

                dtCheck = litemIndex.verifyItemNumber(dRow.Item("ItemNumber"), My.Settings.UserID, m_UserS).Copy
                If dtCheck.Rows.Count = 0 Then
                    ' Unknown items stay in the table with an error on ItemNumber, and their other
                    ' fields are left as imported.
                    dRow.SetColumnError("ItemNumber", "Invalid Item")
                Else
                    dRow.Item("Unit") = dtCheck.Rows(0).Item("Units")
                    dRow.Item("UnitDescription") = dtCheck.Rows(0).Item("UnitDesc")


                    dRow.Item("StatusID") = 0

                    dRow.Item("Status") = "Preview"
                    dRow.Item("TransactionID") = 0
                    If dtCheck.Rows(0).Item("BuildBuy") = 0 Then
                        dRow.Item("AccountID") = dtCheck.Rows(0).Item("ProcessID")
                        dRow.Item("BuildBuy") = "Build"
                    Else
                        dRow.Item("AccountID") = 0
                        dRow.Item("BuildBuy") = "Buy"
                    End If


                    dRow.Item("UnitPrice") = 0
                    dRow.Item("LeadTime") = 1
                    dRow.Item("ShipMethodID") = 0
                    dRow.Item("ContractNo") = ""


                    ' Verified rows get the picker date plus the time text, replacing the Now()
                    ' value set at import.
                    dRow.Item("DateReq") = cmbDate.InPutValues(wfDatePicker.Value, txtTimeComponent.Text)
                End If
                ' The quantity is checked whether or not the item was found. A failing row is
                ' flagged but kept.
                If WholeNumber.valid(dRow.Item("OrderQty")) = False Then
                    dRow.SetColumnError("OrderQty", "Stock Qty must be a whole number ")
                End If
                iRow += 1
            Next
            setCaptionText()
        Catch ex As Exception
            Dim errorMsg As String
            errorMsg = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only after the user confirms. Both stages work from dtSave, which holds the rows just
    ''' numbered by getStockWorkOrderID.
    ''' </summary>
    Private Sub btnSavePlan_Click(sender As System.Object, e As System.EventArgs)
        If dtRecords.Rows.Count = 0 Then Exit Sub
        Dim okResponse As String
        okResponse = CType(MessageBox.Show("Save Preview Items as Orders", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question), String)

        If okResponse <> DialogResult.OK Then
            Exit Sub
        Else
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim dtSave As New DataTable

            Try
                Dim invOrder As rem_gen.IinvStkReOrder = _
                CType(Activator.GetObject(GetType(IinvStkReOrder), locationURI), IinvStkReOrder)

                ' getStockWorkOrderID logs its own errors and returns whatever rows it numbered
                ' before failing, so dtSave may hold fewer rows than are still pending.
                dtSave = getStockWorkOrderID().Copy
                If dtSave.Rows.Count = 0 Then Exit Sub

                ' Stage 1 releases the numbered rows and then marks them Loaded in memory. Stage 2
                ' below runs only when this stage did not throw, and it sends the same dtSave. The
                ' Exit Sub on an empty dtSave skips both stages.
                invOrder.release(dtSave, 1, 0, 0, 0, My.Settings.UserID, m_UserS)
                ' Status changes are made only in memory, after release has returned.
                UpdateStatusAsReleased()
            Catch ex As Exception
                Dim ErrorMsg As String = Me.Title & " , Error  - unable to save orders  "
                ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
                Exit Sub
            End Try
            Try
                'datatable insert pln
                Dim invOrder As rem_gen.ImsReOrderAdmin = _
                  CType(Activator.GetObject(GetType(ImsReOrderAdmin), locationURI), ImsReOrderAdmin)
                Dim dtrecord As New dtDSParameters
                ' dtSave was copied before UpdateStatusAsReleased ran, so the rows sent here still
                ' show StatusID 0 and "Preview".
                dtrecord.GeneralPurpose = dtSave.Copy
                dtrecord.userID = My.Settings.UserID
                invOrder.InsertPln(dtrecord, My.Settings.UserID, m_UserS)

            Catch ex As Exception
                Dim errorMsg As String
                errorMsg = Me.Title & " , Error  - unable to save orders (stage 2) "
                ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Every row with StatusID 0 becomes StatusID 12 with status "Loaded". Buy rows also get a row
    ''' error reminding that the purchase order still needs printing or releasing. Because the ID is
    ''' no longer 0, a second save skips these rows.
    ''' </summary>
    Private Sub UpdateStatusAsReleased()
        For iRow As Integer = 0 To dtRecords.Rows.Count - 1
            If dtRecords.Rows(iRow).Item("StatusID") = 0 Then
                dtRecords.Rows(iRow).Item("StatusID") = 12
                dtRecords.Rows(iRow).Item("Status") = "Loaded"
                If dtRecords.Rows(iRow).Item("BuildBuy") = "Buy" Then
                    dtRecords.Rows(iRow).SetColumnError("BuildBuy", "Purchase Order must be printed / released")
                End If
            End If
        Next
        dtRecords.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Returns a table with dtRecords' schema holding a copy of each StatusID 0 row after it has
    ''' been given a new order number. dtRecords itself is updated in place as well.
    ''' </summary>
    Private Function getStockWorkOrderID() As DataTable
        Dim dt As New DataTable
        dt = dtRecords.Clone
        Try
            Dim iOrderNo As IorderEntry = _
                CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)

            For iRow As Integer = 0 To dtRecords.Rows.Count - 1
                'skip assemblies - a valid assembly will not exist
                If dtRecords.Rows(iRow).Item("StatusID") = 0 Then

                    ' One remote call per pending row, with "SP" appended to the returned number.
                    ' For example, "10452" becomes "10452SP".
                    dtRecords.Rows(iRow).Item("StockOrder") = iOrderNo.oeWorkOrderget(My.Settings.AccountID, My.Settings.UserID, m_UserS) & "SP" 'sp stock purchase & assy sts
                    ' The number is committed on the whole table before ImportRow, so the copied
                    ' row arrives Unchanged.
                    dtRecords.AcceptChanges()
                    dt.ImportRow(dtRecords.Rows(iRow))

                End If
            Next
        Catch ex As Exception
            Dim ErrorMsg As String = Me.Title & " , Error  - unable to get Stock Order  "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
        End Try
        ' Commits the copied rows so dtSave holds no pending changes.
        dt.AcceptChanges()
        Return dt
    End Function
    ''' <summary>
    ''' Unloading the page stores the current time text for the next visit.
    ''' </summary>
    Private Sub Page_UnLoaded(sender As Object, e As System.EventArgs)
        'save the control data
        saveData()
    End Sub
    ''' <summary>
    ''' Writes the time text to the same current-user subkey Page_Loaded reads, creating the path
    ''' when it is missing. The text is saved whether or not it passes the hhmm check, and any error
    ''' is ignored.
    ''' </summary>
    Private Sub saveData()
        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\mas_dailyprodsched", True)
            If key IsNot Nothing Then
                key.SetValue("TimeReq", txtTimeComponent.Text)
                key.Close()
            Else
                ' CreateSubKey opens an existing subkey or creates it, so partial paths are
                ' completed without error.
                Dim key1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key2 As RegistryKey = key1.CreateSubKey("Beltevex")
                Dim key3 As RegistryKey = key2.CreateSubKey("mas_dailyprodsched")
                key3.SetValue("TimeReq", txtTimeComponent.Text)
                key3.Close()
                key2.Close()
                key1.Close()
            End If
        Catch ex As Exception
            ' ignore error

        End Try
    End Sub
    ''' <summary>
    ''' Swallows Backspace for whichever control this handler is attached to.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        'simplicity you have chosen to ignore backspace
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

End Class
