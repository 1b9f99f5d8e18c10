' Shows one calendar month of prepaid transactions from a remote order-entry service in a
' read-only Windows Forms grid, sums the Paid column into a caption, and can print the grid page
' by page or export it to Excel. Page_Loaded styles the grid, sets lf to 1 and calls loadPage; the
' date picker, the previous/next buttons and the two customer radio handlers all end in loadPage,
' which reads the picker's month, SelectedCustomerID, currSymbol and m_UserS. Printing relies on
' printGrid resetting lp and pc before printDoc_PrintPage runs, because that handler carries both
' across its once-per-page calls.
Imports System.Data
Imports System.Windows.Input
Imports System.Net.Mail
Imports System.ComponentModel
Imports ExcelPrintData = pmsPrintFunctions.ExcelPrintData

Imports System.Data.SqlClient

Public Class soe_rpt_cash_sales_page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString _
                                        & ":" & My.Settings.ConnectPort.ToString & "/" & "SrvMgr"

    ''' <summary>
    ''' lp is the index of the next grid row to print and pc the number of pages printed so far;
    ''' both persist between PrintPage calls of one job.
    ''' </summary>
    Dim lp, pc As Integer
    Dim m_UserS As String
    ''' <summary>
    ''' loadPage and the date picker handler both exit while lf is 0, so picker ValueChanged events
    ''' raised before Page_Loaded do not query the service.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Zero means all customers: it is sent as the AccountID filter and also makes loadPage convert
    ''' Paid by ConversionRate.
    ''' </summary>
    Dim SelectedCustomerID As Integer
    ''' <summary>
    ''' Currency symbol shown before the total in the caption; reset to the default for all
    ''' customers and replaced by the dialog's symbol when one customer is chosen.
    ''' </summary>
    Dim currSymbol As String = My.Settings.CurrencySymbol

    ''' <summary>
    ''' The value is passed to the service call and to the customer dialog, so it needs to be set
    ''' before the page loads, since Page_Loaded immediately calls loadPage.
    ''' </summary>
    Public WriteOnly Property UserS() As String

        Set(ByVal value As String)

            m_UserS = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


    End Sub
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)

        statBarSettings()
        gridStyle()

        ' Must be set before loadPage, which returns at once while lf is 0.
        lf = 1
        loadPage()


    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strMsg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ofrm As New frmAdmin

        If ofrm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then


        End If
        ofrm.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Goes back when there is history; otherwise navigates to HomePage so closing still
            ' works when this page was the first one shown.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim root As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                root.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()

    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()

    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ofrm As New frmAbout
        ofrm.Show()

    End Sub


    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()

    End Sub
    Private Sub getHelpFile()
        Try
            Dim root As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' Opens the manual URL from settings as an absolute URI in the same navigation frame
            ' that hosts this page.
            root.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim root As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                root.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim orpt As New ExcelPrintData
        ' Exports the DataTable the grid is bound to, so Paid values rewritten in loadPage for the
        ' all-customers view appear in the export too.
        orpt.CopyToExcel(CType(dgv1.DataSource, DataTable), "")

    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        printGrid()


    End Sub
    Private Sub printGrid()

        ' Print setup: landscape page, the per-page handler attached, and lp and pc reset only if
        ' the user confirms the dialog.
        Dim printDoc As New System.Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True

        printDoc.DocumentName = Title

        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage

        Dim sdlg As New System.Windows.Forms.PrintDialog
        sdlg.Document = printDoc

        Dim sdhb As System.Windows.Forms.DialogResult

        sdhb = sdlg.ShowDialog()
        If sdhb = System.Windows.Forms.DialogResult.OK Then

            ' Restarting at row 0 and page 0 lets a second print job from the same page print
            ' everything again.
            lp = 0
            pc = 0
            printDoc.Print()

        End If

    End Sub

    ''' <summary>
    ''' Called by PrintDocument once per page: it draws the heading, filter caption and column
    ''' headers, then as many rows as fit starting at lp, and sets HasMorePages while rows remain.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim stdFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim det1Font As New System.Drawing.Font("Arial", 10)
            Dim det2Font As New System.Drawing.Font("Arial", 7)

            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            ' lcHeight (7pt font) is the small step used between rows; dtlHeight (10pt font)
            ' spaces the heading lines.
            Dim lcHeight As Single = det2Font.GetHeight(e.Graphics)
            Dim dtlHeight As Single = det1Font.GetHeight(e.Graphics)
            'print heading text
            e.Graphics.DrawString(My.Settings.AccountName, stdFont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += dtlHeight
            yPos += dtlHeight

            e.Graphics.DrawString(Title, det1Font, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += dtlHeight

            yPos += lcHeight

            e.Graphics.DrawString("filter: " & Me.lblCaptionText.Text, det2Font, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += dtlHeight
            'draw line
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, CInt(yPos))
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, CInt(yPos))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)

            yPos += lcHeight
            'print column headers
            Dim colCount As Integer
            ' Only visible columns are counted, so a hidden ConversionRate column takes no width.
            For I As Integer = 0 To Me.dgv1.Columns.Count - 1
                If dgv1.Columns(I).Visible Then
                    colCount = colCount + 1
                End If
            Next
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            ' The margin width is split evenly; for example 900 units over 6 visible columns gives
            ' 150 per column.
            colWidth = CInt(colWidth / colCount)

            Dim stringFormat As New System.Drawing.StringFormat
            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

            For I As Integer = 0 To Me.dgv1.Columns.Count - 1

                If dgv1.Columns(I).Visible Then

                    Dim rectF As System.Drawing.RectangleF = New System.Drawing.RectangleF(xPos, yPos, colWidth, lcHeight)
                    e.Graphics.DrawString(dgv1.Columns(I).HeaderText.ToString(), det2Font, System.Drawing.Brushes.Black, rectF, stringFormat)
                    xPos += colWidth
                End If
            Next
            yPos += dtlHeight
            'print rows
            xPos = e.MarginBounds.Left

            ' Each row uses two lcHeight steps and 25 units are kept for the footer; for example
            ' bottom 750, yPos 200, lcHeight 11 gives 525 / 22 = 23.86, which CInt rounds to 24
            ' rows.
            Dim linesPerPage As Single = CInt((e.MarginBounds.Bottom - 25 - yPos) / (lcHeight + lcHeight))
            Dim count As Integer = 0

            While count < linesPerPage
                ' Stops early on the last page once every row has been drawn.
                If lp = Me.dgv1.Rows.Count Then
                    Exit While
                End If


                For I As Integer = 0 To Me.dgv1.Columns.Count - 1

                    If dgv1.Columns(I).Visible Then

                        Dim rectF As System.Drawing.RectangleF = New System.Drawing.RectangleF(xPos, yPos, colWidth, lcHeight)
                        ' The column with the highest index is not trimmed, so its text can run
                        ' past its cell; all others end with an ellipsis. This compares against
                        ' the last column, not the last visible one.
                        If I < dgv1.Columns.Count - 1 Then
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = System.Drawing.StringTrimming.None
                        End If

                        ' Date cells are reprinted as short dates; empty date cells skip the parse
                        ' and print their empty formatted value.
                        If dgv1.Rows(lp).Cells(I).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(I).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(I).FormattedValue.ToString).ToShortDateString, det2Font, System.Drawing.Brushes.Black, rectF, stringFormat)

                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(I).FormattedValue.ToString, det2Font, System.Drawing.Brushes.Black, rectF, stringFormat)
                        End If
                        xPos = xPos + rectF.Width

                    End If
                Next
                yPos += lcHeight
                yPos += lcHeight

                xPos = e.MarginBounds.Left


                count += 1
                lp += 1
            End While
            'mor pages
            If lp < Me.dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'draw footer line
            Dim fp1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim fp2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, fp1, fp2)

            pc = pc + 1

            e.Graphics.DrawString("Page: " & pc.ToString, det2Font, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, det2Font, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            stringFormat.Dispose()
            stdFont.Dispose()
            det1Font.Dispose()
            det2Font.Dispose()


        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Read-only, full-row-select grid whose columns are generated from the bound table and
    ''' stretched to fill its width.
    ''' </summary>
    Private Sub gridStyle()

        Dim dgv As System.Windows.Forms.DataGridView = dgv1

        With dgv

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
            ' Generated columns take the table's column names, which loadPage relies on when it
            ' looks up Paid and ConversionRate by name.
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


    Private Sub wfdateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles wfdateTimePicker.ValueChanged

        ' Ignores changes before the page has loaded.
        If lf = 0 Then Exit Sub

        loadPage()
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As System.EventArgs)
        ' Setting the value raises ValueChanged, which reloads the data; AddMonths clamps the day,
        ' so day 31 stepping into a 30-day month becomes day 30.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(1)
    End Sub

    ''' <summary>
    ''' Clears the customer selection, restores the default currency symbol and reloads all
    ''' customers.
    ''' </summary>
    Private Sub RadioAllCustomers_click(sender As Object, e As System.EventArgs)

        lblselectedCustomerName.Text = ""
        currSymbol = My.Settings.CurrencySymbol

        SelectedCustomerID = 0
        loadPage()

    End Sub

    Private Sub RadioSelectCustomer_click(sender As Object, e As System.EventArgs)

        ' The selection changes and the data reloads only on OK; a cancelled dialog keeps the
        ' previous customer and symbol.
        Dim frm As New frmSelectCustGLAccountDialog
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.ShowDialog()

        If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            currSymbol = frm.CurrencySymbol
            lblselectedCustomerName.Text = frm.AccountID.ToString & "   " & frm.AccountName


            SelectedCustomerID = frm.AccountID
            loadPage()

        End If
        frm.Dispose()

    End Sub
    Private Sub loadPage()
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim sums As Decimal
        Try

            Dim obj As rem_gen.IorderEntry

            ' Activator.GetObject only builds a remoting proxy for the interface; the server is
            ' first contacted when loadPrePaidTrnReport is called.
            obj = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)

            Dim filters As New rem_gen.dtDSParameters
            ' Covers the whole month of the picker's date, from day 1 at 00:00:00 to the last day
            ' at 23:59:59; in a 30-day month Date2 is day 30 at 23:59:59.
            filters.Date1 = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
            filters.Date2 = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)

            filters.AccountID = SelectedCustomerID

            dgv1.DataSource = obj.loadPrePaidTrnReport(filters, My.Settings.UserID, m_UserS).Tables(0)

            ' currsOk1 becomes True once any row has a rate other than 1; the rate column is then
            ' hidden only when all rates are 1 and all customers are shown.
            Dim currsOk1 As Boolean = False
            Dim i As Integer

            For i = 0 To dgv1.Rows.Count - 1
                If dgv1.Rows(i).Cells("ConversionRate").Value <> 1 Then currsOk1 = True
                If SelectedCustomerID = 0 Then
                    ' For all customers each Paid is divided by its ConversionRate so the rows
                    ' share one currency; Paid 200 at rate 2 becomes 100. For a single customer,
                    ' Paid is left as returned.
                    dgv1.Rows(i).Cells("Paid").Value = dgv1.Rows(i).Cells("Paid").Value / dgv1.Rows(i).Cells("ConversionRate").Value

                End If

                ' Running total taken after any conversion, so it is in the currency named by
                ' currSymbol.
                sums = CDec(dgv1.Rows(i).Cells("Paid").Value + sums)
            Next

            If currsOk1 = False And SelectedCustomerID = 0 Then
                dgv1.Columns("ConversionRate").Visible = False
            Else
                dgv1.Columns("ConversionRate").Visible = True
            End If

        Catch ex As Exception
            Dim msg As String = String.Concat(Me.Title, " , Error - Unable to load transactions")
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            ' Success and failure both reach the label, so the cursor is always restored and the
            ' caption rewritten; after an error sums keeps whatever was added before it.
            GoTo ExitThisRoutine
        End Try

ExitThisRoutine:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Caption such as month name, year, total to two decimals and row count; a total of 1234.5
        ' shows as 1,234.50 under an English culture. printDoc_PrintPage prints this text as the
        ' filter line.
        lblCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) & " " & wfdateTimePicker.Value.Year.ToString & _
                                        "   Total Paid: " & currSymbol & " " & sums.ToString("N2") & "   Transactions: " & dgv1.Rows.Count.ToString

    End Sub
End Class
