' Shows a day's supplier deliveries, or a day's or a month's purchase returns, in one grid filled
' from a remote reports server, and lets the user sort, copy, export and print the deliveries
' list. Most reloads go through loadPage, which picks the deliveries or returns loader from the
' selected tab; the date picker, the day buttons, tab clicks and both returns checkboxes call it,
' while the supplier dialog reloads deliveries directly. Each loader builds a date range from
' DateTimeDaily, calls the server through a proxy made from locationURI, hides some columns and
' rebuilds the sort list from the columns still shown. Printing walks the grid's current table
' page by page, and lp and pc hold the row and page position between PrintPage calls. Nothing
' loads until the Load handler sets lf to 1.
Imports SharedFunctions

Public Class frmViewDeliveries
    Inherits System.Windows.Forms.Form

    Dim dsPurchasingOutstanding As New DataSet

    Private m_UserS As String
    ''' <summary>
    ''' Ready flag checked by both loaders and by sortIndex. It stays 0 until frmViewDeliveries_Load
    ''' sets it to 1, so events that fire while the form is being built do nothing.
    ''' </summary>
    Private lf As Integer = 0
    ''' <summary>
    ''' Supplier index handed to the supplier dialog. It is filled once, from the dialog's own copy,
    ''' after the first OK, so later openings of the dialog get it back.
    ''' </summary>
    Dim dtIndexCache As New DataTable
    ''' <summary>
    ''' Supplier filter sent to the server. A value of 0 means all suppliers, which is also when the
    ''' printout names "All Suppliers" and prints the Supplier column.
    ''' </summary>
    Private SelectedSupplierID As Integer
    Private m_UserID As Integer

    Dim Per As New Permissions
    ''' <summary>
    ''' Index of the next data row to print. It is reset in PrintDeliveries and moves forward across
    ''' PrintPage calls, so each page carries on where the last one stopped.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Count of pages printed so far, reset with lp and shown in each page footer.
    ''' </summary>
    Private pc As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            ' Only passed on to the supplier dialog. The server calls send My.Settings.UserID
            ' instead.
            m_UserID = Value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            ' Passed to the supplier dialog and to both server calls.
            m_UserS = Value
        End Set
    End Property

    Private Sub frmViewDeliveries_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen. For example, a 1920-pixel-wide screen and an
        ' 800-pixel-wide form give Left = 560.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        SelectedSupplierID = 0
        ' Turns on the loaders and sorting. It must come before loadPage, or that first call would
        ' exit at once.
        lf = 1
        loadPage()
        tooltips()
    End Sub
    Private Sub tooltips()
        Dim ToolTip1 As New ToolTip
        ToolTip1.ShowAlways = True
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500
        ToolTip1.SetToolTip(cmdClose, "OK")
        ToolTip1.SetToolTip(cmdPreviousDay, "Previous")
        ToolTip1.SetToolTip(cmdNextDay, "Next")
        ToolTip1.SetToolTip(cmdPrintLog, "Print")
    End Sub

    Private Sub RadioAllSuppliers_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioAllSuppliers.Click
        ' Only clears the filter. The grid is not reloaded here, so the next loadPage call picks
        ' up the all-suppliers value.
        lblSelectedSupplierName2.Text = ""

        SelectedSupplierID = 0

    End Sub

    Private Sub RadioSelectSupplier_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioSelectSupplier.Click
        Dim dlg As New frmSelectSuppGLAccountDialog

        ' Hands the dialog a copy of the cache. Changes the dialog makes to its table never reach
        ' dtIndexCache, except through the copy back below.
        dlg.dtIndex = dtIndexCache.Copy
        dlg.UserID = m_UserID

        dlg.UserS = m_UserS
        dlg.ShowDialog()

        If dlg.DialogResult = DialogResult.OK Then
            ' Fills the cache only while it is still empty, so the first successful selection
            ' decides what later dialogs receive.
            If dtIndexCache.Rows.Count = 0 Then dtIndexCache = dlg.dtIndex.Copy
            lblSelectedSupplierName2.Text = dlg.AccountID.ToString & " : " & dlg.AccountName
            SelectedSupplierID = dlg.AccountID

            ' Reloads the deliveries report for the chosen supplier directly, without going
            ' through loadPage.
            loadDailyPurchasing()

        End If
        dlg.Dispose()

    End Sub

    Private Sub DateTimeDaily_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DateTimeDaily.ValueChanged
        loadPage()
    End Sub

    Private Sub cmdPreviousDay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPreviousDay.Click
        ' Changing Value raises DateTimeDaily_ValueChanged, which reloads the page. Neither day
        ' button loads anything itself.
        DateTimeDaily.Value = DateTimeDaily.Value.AddDays(-1)

    End Sub

    Private Sub cmdNextDay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNextDay.Click
        DateTimeDaily.Value = DateTimeDaily.Value.AddDays(1)

    End Sub

    Private Sub loadDailyPurchasing()
        If lf = 0 Then Exit Sub

        Dim ReportsService As rem_gen.IreportsPlanning
        Dim dtParams As New rem_gen.dtDSParameters
        Dim dtTabl As DataTable

        Try
            ReportsService = CType(System.Activator.GetObject(GetType(rem_gen.IreportsPlanning), _
               locationURI), rem_gen.IreportsPlanning)

            ' Covers the whole selected day, from 00:00:00 to 23:59:59, with the time of day from
            ' the picker dropped.
            dtParams.Date1 = New Date(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month, DateTimeDaily.Value.Day, 0, 0, 0)
            dtParams.Date2 = New Date(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month, DateTimeDaily.Value.Day, 23, 59, 59)

            dtTabl = New DataTable

            ' The "all" argument and the supplier filter go along with the date range. Because of
            ' the Copy, the grid binds to a table of its own.
            dtTabl = ReportsService.PurchasingPeriodload(dtParams, SelectedSupplierID, _
            "all", My.Settings.UserID, m_UserS).Copy()

            ' Columns marked Hidden are also left out of the sort list built below.
            dtTabl.Columns("ConversionRate").ColumnMapping = System.Data.MappingType.Hidden
            dtTabl.Columns("UnitPrice").ColumnMapping = System.Data.MappingType.Hidden
            dtTabl.Columns("Date").ColumnMapping = System.Data.MappingType.Hidden
            dtTabl.Columns("ShipMethod").ColumnMapping = System.Data.MappingType.Hidden
            dtTabl.Columns("StockOrderX").ColumnMapping = System.Data.MappingType.Hidden

            dgDailyPurchasing.DataSource = dtTabl
            dgDailyPurchasing.CaptionText = "Deliveries - " & DateTimeDaily.Value.ToLongDateString & _
            "   Order Lines: " & dtTabl.Rows.Count.ToString

            ' Rebuilds the sort choices from the columns still shown, in table order. The item
            ' positions therefore count only shown columns, and that position is what sortIndex
            ' passes on.
            cmbSort.Items.Clear()
            For Each col As DataColumn In dtTabl.Columns
                If col.ColumnMapping <> System.Data.MappingType.Hidden Then

                    cmbSort.Items.Add(col.ColumnName.ToString)
                End If
            Next

        Catch ex As Exception
            ' On any failure, such as a missing column name above, the grid keeps whatever it
            ' showed before, and the error is passed to ErrorMsgWrite.
            Dim StrProcName As String = Me.Text + " , " + "Error - Unable to load Daily deliveries Report"
            ErrorMsgWrite.WriteMsg(StrProcName, ex.Message, True)

        End Try
    End Sub


    Private Sub loadreturnsItems()
        If lf = 0 Then Exit Sub

        Dim ReportsService As rem_gen.IreturnsJournal
        Dim dtParams As New rem_gen.glExtTransactionsdata
        Dim dtTabl As DataTable
        Try

            ReportsService = CType(System.Activator.GetObject(GetType(rem_gen.IreturnsJournal), _
               locationURI), rem_gen.IreturnsJournal)

            ' Day mode covers the selected day. Month mode runs from the 1st to the last day of
            ' the picker's month, so for a 30-day month tillDate is day 30 at 23:59:59.
            If Not chkReturnsMonth.Checked Then

                dtParams.fromDate = New Date(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month, DateTimeDaily.Value.Day, 0, 0, 0)
                dtParams.tillDate = New Date(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month, DateTimeDaily.Value.Day, 23, 59, 59)
            Else
                dtParams.fromDate = New Date(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month, 1, 0, 0, 0)
                dtParams.tillDate = New Date(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month, Date.DaysInMonth(DateTimeDaily.Value.Year, DateTimeDaily.Value.Month), 23, 59, 59)
            End If

            ' 0 here asks for all suppliers, as with deliveries.
            dtParams.AccountID = SelectedSupplierID
            ' The server gets intEntity 2 when the checkbox is ticked and 0 when it is not.
            If Not CheckPurchaseReturnNotBooked.Checked Then
                dtParams.intEntity = 0

            Else
                dtParams.intEntity = 2
            End If

            dtTabl = New DataTable

            dtTabl = ReportsService.loadrjItemDetails(dtParams, My.Settings.UserID, m_UserS).Copy()

            ' In day mode every row has the same date, so the Date column is hidden. In month mode
            ' it stays visible so rows from different days can be told apart.
            If Not chkReturnsMonth.Checked Then
                dtTabl.Columns("Date").ColumnMapping = System.Data.MappingType.Hidden
                dgDailyPurchasing.CaptionText = "Returns - " & DateTimeDaily.Value.ToLongDateString & _
                "   Items: " & dtTabl.Rows.Count.ToString
            Else
                ' Month mode captions with the month name from glPeriods and the year instead of a
                ' single date.
                dgDailyPurchasing.CaptionText = "Returns - " & glPeriods.returnMonthName(DateTimeDaily.Value.Month) & " " & DateTimeDaily.Value.Year.ToString & _
                "   Items: " & dtTabl.Rows.Count.ToString

            End If
            dgDailyPurchasing.DataSource = dtTabl

            cmbSort.Items.Clear()
            For Each col As DataColumn In dtTabl.Columns
                If col.ColumnMapping <> System.Data.MappingType.Hidden Then

                    cmbSort.Items.Add(col.ColumnName.ToString)
                End If
            Next

        Catch ex As Exception
            Dim StrProcName As String = Me.Text + " , " + "Error - Unable to load daily returns Report"
            ErrorMsgWrite.WriteMsg(StrProcName, ex.Message, True)

        End Try
    End Sub

    Private Sub loadPage()
        ' Switches on the selected tab's Name. The returns checkboxes are shown only on the
        ' returns tab and the print button only on the deliveries tab, so printing is reachable
        ' only for deliveries.
        If (TabControl1.SelectedTab.Name = "TabPageDeliveries") Then
            chkReturnsMonth.Visible = False
            CheckPurchaseReturnNotBooked.Visible = False
            cmdPrintLog.Visible = True
            loadDailyPurchasing()
        ElseIf (TabControl1.SelectedTab.Name = "TabPageReturns") Then
            chkReturnsMonth.Visible = True
            CheckPurchaseReturnNotBooked.Visible = True
            cmdPrintLog.Visible = False
            loadreturnsItems()
        End If
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        loadPage()
    End Sub

    Private Sub chkReturnsMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReturnsMonth.Click
        loadPage()

    End Sub

    Private Sub CheckPurchaseReturnNotBooked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckPurchaseReturnNotBooked.Click
        loadPage()

    End Sub

    Private Sub cmdPrintLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintLog.Click
        ' Guards against printing the returns table, since the print layout only knows the
        ' deliveries columns.
        If (TabControl1.SelectedTab.Name = "TabPageDeliveries") Then
            PrintDeliveries()

        End If
    End Sub


    Private Sub PrintDeliveries()

        Dim PS As New System.Drawing.Printing.PrintDocument
        ' Landscape gives room for up to nine report columns across the page.
        PS.DefaultPageSettings.Landscape = True
        PS.DocumentName = "Deliveries"
        AddHandler PS.PrintPage, AddressOf printDoc_PrintPage

        Dim PDialog As New PrintDialog
        PDialog.Document = PS
        Dim PDR As DialogResult = PDialog.ShowDialog
        If PDR = DialogResult.OK Then
            ' Resets the row cursor and page counter before each print job. Without this, a second
            ' print would start after the last row of the first and print nothing.
            lp = 0
            pc = 0
            PS.Print()
        End If

    End Sub
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim dtPrint As New DataTable
            ' Prints whatever table the grid currently holds, so a sort applied through sortIndex
            ' carries over to the printout.
            dtPrint = CType(dgDailyPurchasing.DataSource, DataTable)
            ' An empty table gives a page with no content. HasMorePages keeps its default of
            ' False, so the job ends there.
            If dtPrint.Rows.Count = 0& Then Exit Sub
            Dim TitleTxFont As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim detailsTxFont As New Font("Arial", 10)
            Dim detailssTxFont As New Font("Arial", 7)

            Dim TableLeft As Single = e.MarginBounds.Left
            Dim TitleTop As Single = e.MarginBounds.Top
            Dim TextLineHeightRG As Single = detailssTxFont.GetHeight(e.Graphics)
            Dim textLineHeight As Single = detailsTxFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, TitleTxFont, _
                    System.Drawing.Brushes.Black, TableLeft, TitleTop)
            TitleTop += textLineHeight
            TitleTop += TextLineHeightRG
            If SelectedSupplierID = 0 Then
                e.Graphics.DrawString("Deliveries On Day:  " & DateTimeDaily.Value.ToLongDateString & "   All Suppliers", detailsTxFont, _
                   System.Drawing.Brushes.Black, TableLeft, TitleTop)
            Else
                e.Graphics.DrawString("Deliveries on Day: " & DateTimeDaily.Value.ToLongDateString & "   Supplier " & lblSelectedSupplierName2.Text, detailsTxFont, _
                   System.Drawing.Brushes.Black, TableLeft, TitleTop)
            End If
            TitleTop += TextLineHeightRG
            TitleTop += TextLineHeightRG
            Dim TableWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            ' Splits the printable width into nine equal slots. For a 900-unit width, FieldWidth =
            ' 100 and the advances below are 100, 90, 100, 100, 150, 100, 50, 90 and 100, which
            ' add up to 880 when the Supplier column is printed.
            Dim FieldWidth As Integer = CInt(TableWidth / 9)

            TitleTop += textLineHeight

            Dim headerLineLeft As New Point(e.MarginBounds.Left, TitleTop)
            Dim headerLineRight As New Point(e.MarginBounds.Right, TitleTop)
            Dim FieldLeft As Integer = (e.MarginBounds.Left)

            e.Graphics.DrawLine(Pens.Black, headerLineLeft, headerLineRight)
            TitleTop += TextLineHeightRG
            ' Headers follow the table's column order and only the named columns are printed. Each
            ' column's advance here must match its advance in the row loop below, or the values
            ' will not line up under their headings.
            For Each col As DataColumn In dtPrint.Columns
                If col.ColumnName.ToString = "PurchaseOrder" Then

                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                         System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth
                ElseIf col.ColumnName.ToString = "DeliveryNote" Then

                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                         System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth - 10

                ElseIf col.ColumnName.ToString = "Supplier" And SelectedSupplierID = 0 Then

                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                         System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth

                ElseIf col.ColumnName.ToString = "ItemNumber" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                        System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth

                ElseIf col.ColumnName.ToString = "ItemDescription" Then

                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                         System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth + 50

                ElseIf col.ColumnName.ToString = "ContractNo" Then

                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                         System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth
                ElseIf col.ColumnName.ToString = "QtyReceived" Then
                    e.Graphics.DrawString("Qty", detailssTxFont, _
                                      System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth - 50
                ElseIf col.ColumnName.ToString = "LotReference" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                         System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth - 10
                ElseIf col.ColumnName.ToString = "StockLocation" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, detailssTxFont, _
                                       System.Drawing.Brushes.Black, FieldLeft, TitleTop)
                    FieldLeft += FieldWidth
                End If


            Next
            TitleTop += textLineHeight

            Dim TableLeft1 As Single = e.MarginBounds.Left

            ' Counts how many rows fit between the headers and a 25-unit band kept for the footer.
            ' Rows use the 10-point line height even though they are drawn in 7-point text. For
            ' example, a bottom of 750, TitleTop of 150 and a line height of 16 give 575 / 16 ≈
            ' 35.9, and CInt rounds that to 36 rows.
            Dim AvailableLines = CInt((e.MarginBounds.Bottom - 25 - TitleTop) / textLineHeight)
            ' Both ditto trackers start empty on each page, so the first row of every page shows
            ' the full delivery note and supplier.
            Dim containerNo As String = ""
            Dim SuppName As String = ""
            Dim currLine = 0
            While currLine < AvailableLines
                ' Stops once every row has been printed, even if the page still has room.
                If lp = dtPrint.Rows.Count Then
                    Exit While

                Else
                    For i = 0 To dtPrint.Columns.Count - 1
                        If dtPrint.Columns(i).ColumnName.ToString = "PurchaseOrder" Then
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "DeliveryNote" Then
                            ' A delivery note equal to the one on the row above is printed as a
                            ' ditto mark ('') instead of being repeated.
                            If CStr(dtPrint.Rows(lp).Item(i)) <> containerNo Then
                                e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                     System.Drawing.Brushes.Black, TableLeft1, TitleTop)
                            Else
                                e.Graphics.DrawString("''", detailssTxFont, _
                                  System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            End If
                            containerNo = dtPrint.Rows(lp).Item(i)
                            TableLeft1 += FieldWidth - 10
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "Supplier" And SelectedSupplierID = 0 Then
                            ' Supplier names use the same ditto rule as delivery notes, but only
                            ' when the Supplier column is printed.
                            If SuppName <> dtPrint.Rows(lp).Item(i) Then
                                e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                     System.Drawing.Brushes.Black, TableLeft1, TitleTop)
                            Else
                                e.Graphics.DrawString("''", detailssTxFont, _
                                  System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            End If
                            SuppName = dtPrint.Rows(lp).Item(i)
                            TableLeft1 += FieldWidth

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "ItemNumber" Then
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "ItemDescription" Then
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth + 50

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "ContractNo" Then
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "QtyReceived" Then
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth - 50
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "LotReference" Then
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth - 10
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "StockLocation" Then
                            If IsDBNull(dtPrint.Rows(lp).Item(i)) Then
                                ' Writes an empty string into the bound table itself so that
                                ' DrawString receives text instead of DBNull. The grid's data
                                ' changes with it.
                                dtPrint.Rows(lp).Item(i) = ""

                            End If
                            e.Graphics.DrawString(dtPrint.Rows(lp).Item(i), detailssTxFont, _
                                 System.Drawing.Brushes.Black, TableLeft1, TitleTop)

                            TableLeft1 += FieldWidth
                        End If

                    Next
                    ' Moves down one line and back to the left margin for the next row, and
                    ' advances both the page line count and the table row cursor.
                    TitleTop += textLineHeight
                    TableLeft1 = e.MarginBounds.Left
                    currLine += 1
                    lp += 1

                End If

            End While
            ' Asking for another page makes the print document raise PrintPage again, and that
            ' call continues from lp.
            If lp < dtPrint.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin. The page number and print
            ' stamp are drawn at the margin line itself.
            Dim footerLineLeft As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim footerLineRight As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(Pens.Black, footerLineLeft, footerLineRight)

            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, detailssTxFont, _
                    System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now.ToString & "    Printed By:  " & My.Settings.UserName, detailssTxFont, _
                   System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            TitleTxFont.Dispose()
            detailsTxFont.Dispose()
            detailssTxFont.Dispose()
        Catch ex As Exception
            Dim StrProcName As String = Me.Text + " , " + "Error  - unable to print details   "
            ErrorMsgWrite.WriteMsg(StrProcName, ex.Message, True)

        End Try

    End Sub

    Private Sub cmbCustIndex_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSort.SelectedIndexChanged
        sortIndex()
    End Sub

    Private Sub chkSortDesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSortDesc.Click
        sortIndex()
    End Sub
    Private Sub sortIndex()
        If lf = 0 Then Exit Sub
        Dim asc As Boolean = True
        If chkSortDesc.Checked = True Then asc = False
        ' SortTable receives the grid's current table, the position of the chosen column in the
        ' sort list and the direction, and its result replaces the grid's data.
        dgDailyPurchasing.DataSource = tableSort.SortTable(dgDailyPurchasing.DataSource, cmbSort.SelectedIndex, asc, Nothing)

    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim clspp As New pmsPrintFunctions.CopyToClipBoard
        ' The True argument keeps the copied data on the clipboard after the application exits.
        Clipboard.SetDataObject(clspp.CopyToClipBoard(CType(dgDailyPurchasing.DataSource, DataTable)), True)

    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Shuts down the whole application instead of closing only this window.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim clspp As New pmsPrintFunctions.ExcelPrintData
        ' Sends the grid's current table, in its current sort order, to the Excel export helper.
        clspp.CopyToExcel(CType(dgDailyPurchasing.DataSource, DataTable), "")

    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        Dim frm As New frmHelpDLG
        frm.Show()
        ' Making the help window an owned form keeps it above this form, and it closes when this
        ' form closes.
        AddOwnedForm(frm)

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

End Class
