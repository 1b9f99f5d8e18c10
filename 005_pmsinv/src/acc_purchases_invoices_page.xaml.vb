' Lets a user find a supplier account, load that account's delivery lines from a remote service,
' work out net, tax and invoice total, and post the result as a purchase invoice. Page_Loaded
' builds the tax table schema, restores search history and the search-mode checkbox, then runs
' findIndex. findIndex fills dtIndex and cmbAccountIDs with matching accounts. Row i of dtIndex
' always matches item i of cmbAccountIDs. Selecting an account runs indexBinding, which loads the
' balance and supplier tax codes. It then runs loadPage, which loads dtPreview; linesTotals and
' getTaxes rebuild dtInvoiceTaxCodes from it. The lf flag is 0 while code refills the combos, so
' selection handlers ignore those changes; btnPost validates and posts, and Page_UnLoaded saves
' history and the filter mode.
Imports rem_gen
Imports System.Configuration
Imports System.IO
Imports System.Web
Imports SharedFunctions
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting
Imports System.Drawing.Printing
Imports pmsPrintFunctions
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports Drawing = System.Drawing


Public Class acc_purchases_invoices_page
    ''' <summary>
    ''' Delivery lines for the selected account, bound to dgvPreview. The totals, tax and posting
    ''' code read its UnitPrice, OrderQtyReceived and ItemTaxCodeID columns. It is replaced by a
    ''' fresh copy on every loadRecords call.
    ''' </summary>
    Dim dtPreview As New DataTable
    ''' <summary>
    ''' Receives the invoice number after a successful post in btnPost_Click.
    ''' </summary>
    Dim invoiceNoPrev As String = ""

    ''' <summary>
    ''' Passed together with My.Settings.UserID as the last two arguments of every remote, journal
    ''' and ledger call on this page.
    ''' </summary>
    Private m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Write-only, so the page keeps the value privately. The host must set it before the page
    ''' loads, because Page_Loaded already makes remote calls through findIndex.
    ''' </summary>
    WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' Gate for the selection-changed handlers. While it is 0 they return at once, which lets
    ''' findIndex and loadNext rebuild the combos without setting off nested searches or page loads.
    ''' It starts at 0, so selection events raised while the page is still loading are ignored.
    ''' </summary>
    Private lf As Integer = 0
    ''' <summary>
    ''' dtCodes caches every tax code and is filled lazily by taxCodeRowIndex. dtInvoiceTaxCodes
    ''' holds the computed tax rows of the current invoice and feeds cmbAddTaxes. dtSupplierCodes
    ''' holds the supplier's extra tax codes plus any the user adds. dtIndex holds the current page
    ''' of account search results.
    ''' </summary>
    Private dtCodes As New DataTable, dtInvoiceTaxCodes As New DataTable,
    dtSupplierCodes As New DataTable, dtIndex As New DataTable
    ''' <summary>
    ''' lp is the next grid row to print and pc is the page number. Both survive between PrintPage
    ''' calls, which is how a multi-page print carries on from where the last page stopped.
    ''' </summary>
    Private lp As Integer, pc As Integer

#Region "Start Page -function load"
    Private Sub Page_Loaded(sender As Object, e As EventArgs)
        ' tableSchema must run before anything uses dtInvoiceTaxCodes, and loadSearchHistory must fill
        ' the history before Items(0) is read.
        statBarSettings()
        tableSchema()
        loadSearchHistory()
        setdgvPreview_Style()

        Try
            ' Per-user key named after this page. A nonzero "filter" value switches searching to
            ' account names. A missing key keeps the checkbox default, and any registry error is
            ' swallowed so the page still loads.
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkApp IsNot Nothing Then
                Dim filter As Integer = rkApp.GetValue("filter", 0)
                chkSearchBy.IsChecked = filter <> 0
                rkApp.Close()
            End If
        Catch ex As Exception
        End Try

        ' The first search uses the most recent history entry. With no history at all, "0" is
        ' searched as an account ID.
        Dim s As String = "0"
        If cmbSearchIndex.Items.Count > 0 Then
            s = cmbSearchIndex.Items(0).ToString
        End If
        ' Set here so later user selections react. findIndex lowers it again only while it refills
        ' the combos.
        lf = 1
        findIndex(s)
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strMessage As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the admin form modally and disposes it once it closes, whatever button was pressed.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        Dim frmAdmin As New frmAdmin
        If frmAdmin.ShowDialog() = Forms.DialogResult.OK Then

        End If
        frmAdmin.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back through the navigation journal when there is an entry. Otherwise it navigates to
    ''' HomePage.xaml so the user is never left on this page with nowhere to go.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        ' Shuts down the whole application, not just this page.
        Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim frmAbout As New frmAbout
        frmAbout.Show()
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's own frame to the manual address held in settings, replacing the page.
    ''' The single-argument Uri constructor needs an absolute address, so a relative setting throws
    ''' and ends up in the error log.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Behaves the same as mnuClose_Click: back if possible, otherwise to the home page.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
#End Region
#Region "Start Page - Menu bar functions"
    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
        ' Printing is offered only when at least one printer is installed. Otherwise the user just
        ' gets a message.
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", vbOKOnly, Me.Title)
        Else
            stdprint()
        End If

    End Sub
    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub
    ''' <summary>
    ''' Builds a landscape print job titled with the page title and shows the printer dialog. The
    ''' PrintPage handler carries on from lp, so lp and pc must be reset before Print. Without the
    ''' reset, a second print would start past the last row and print an empty page numbered after
    ''' the previous run.
    ''' </summary>
    Private Sub setdgvPreview_Print()
        Dim thePrintDocument As New System.Drawing.Printing.PrintDocument()
        thePrintDocument.DefaultPageSettings.Landscape = True
        thePrintDocument.DocumentName = Me.Title
        AddHandler thePrintDocument.PrintPage, AddressOf dgvPreview_Print

        Dim thePrintPreviewDialog As New Forms.PrintDialog()
        thePrintPreviewDialog.Document = thePrintDocument
        Dim result As Forms.DialogResult = thePrintPreviewDialog.ShowDialog()
        If result = Forms.DialogResult.OK Then 'if the screen query is "ok"
            lp = 0 'line ponter is set to 0
            pc = 0 'page counter is set to 0
            thePrintDocument.Print() 'now print the document
        End If
    End Sub
    ''' <summary>
    ''' Called once per printed page. It draws the account name, page title and selected account,
    ''' then a rule and the visible column headers. Next it draws as many grid rows as fit, starting
    ''' at lp, then a footer with page number, print time and user. It sets HasMorePages from
    ''' whether rows remain.
    ''' </summary>
    Private Sub dgvPreview_Print(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'This prints whats displayed in dgv named "dgvPreview"
            Dim PrintCaptionFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim PrintHeaderFont As New System.Drawing.Font("Arial", 10)
            Dim PrintBodyFont As New System.Drawing.Font("Arial", 7)

            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            Dim bodyHeight As Single = PrintBodyFont.GetHeight(e.Graphics)
            Dim headerHeight As Single = PrintHeaderFont.GetHeight(e.Graphics)

            ' The header block moves down by the header font height each time, with a blank header
            ' line after the caption and after the title.
            e.Graphics.DrawString(My.Settings.AccountName, PrintCaptionFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerHeight
            topMargin += headerHeight
            e.Graphics.DrawString(Me.Title, PrintHeaderFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerHeight
            topMargin += headerHeight
            e.Graphics.DrawString("account: " & cmbAccountIDs.Text, PrintBodyFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerHeight

            Dim p1 As New Drawing.Point(e.MarginBounds.Left, topMargin)
            Dim p2 As New Drawing.Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Drawing.Pens.Black, p1, p2)
            topMargin += bodyHeight

            ' Visible columns share the printable width equally. For example, a margin width of
            ' 1000 over 3 visible columns gives 1000 / 3 = 333.33, which converts to 333 units per
            ' column.
            Dim cellLoopCount As Integer = 0
            For i As Integer = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    cellLoopCount += 1
                End If
            Next

            Dim cellWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            cellWidth = CType(cellWidth / cellLoopCount, Integer)
            Dim Format As New Drawing.StringFormat()
            Format.Trimming = Drawing.StringTrimming.EllipsisCharacter

            For i As Integer = 0 To dgvPreview.Columns.Count - 1
                If (dgvPreview.Columns(i).Visible) Then
                    Dim r1 As New Drawing.RectangleF(leftMargin, topMargin, cellWidth, bodyHeight)
                    e.Graphics.DrawString(dgvPreview.Columns(i).HeaderText.ToString(), PrintBodyFont, System.Drawing.Brushes.Black, r1, Format)
                    leftMargin += cellWidth
                End If
            Next

            topMargin += headerHeight
            leftMargin = e.MarginBounds.Left
            ' Each printed row moves down two body heights, and 25 units are kept back for the
            ' footer. For example, bottom 1050, top 300 and body height 11 give (1050 − 25 − 300)
            ' / 22 = 32.95, which CInt rounds to 33 rows.
            Dim linesPerPage As Single = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (bodyHeight + bodyHeight))

            Dim k As Integer = 0
            For k = 0 To linesPerPage - 1
                'check if end of print list
                If lp = dgvPreview.Rows.Count Then 'we are at end of list
                    Exit For
                End If
                'print whats in lineptr
                For i As Integer = 0 To dgvPreview.Columns.Count - 1
                    If (dgvPreview.Columns(i).Visible) Then
                        Dim r1 As New Drawing.RectangleF(leftMargin, topMargin, cellWidth, bodyHeight)
                        ' Only the last column's text is left untrimmed. Every other cell is cut
                        ' with an ellipsis to fit its column width.
                        If i < dgvPreview.Columns.Count - 1 Then
                            Format.Trimming = Drawing.StringTrimming.EllipsisCharacter
                        Else
                            Format.Trimming = Drawing.StringTrimming.None
                        End If
                        ' Date cells are turned back into DateTime values and printed as short
                        ' dates. Empty date cells fall through to the plain-text branch, which
                        ' avoids a parse of empty text.
                        If dgvPreview.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, PrintBodyFont, System.Drawing.Brushes.Black, r1, Format)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString, PrintBodyFont, System.Drawing.Brushes.Black, r1, Format)
                        End If
                        leftMargin += r1.Width
                    End If
                Next
                topMargin += bodyHeight
                topMargin += bodyHeight
                leftMargin = e.MarginBounds.Left

                lp += 1
            Next

            ' While rows remain, the print system calls this handler again, and it carries on from
            ' lp.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            Dim p3 As New Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Drawing.Pens.Black, p3, p4)

            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, PrintBodyFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString("Date Printed: " & Microsoft.VisualBasic.Now & "  Printed by: " & My.Settings.UserName,
                PrintBodyFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and format are created anew for each page, so they are disposed at the end
            ' of each page.
            PrintCaptionFont.Dispose()
            PrintHeaderFont.Dispose()
            PrintBodyFont.Dispose()
            Format.Dispose()

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Hands the grid's bound table to the shared Excel export routine.
    ''' </summary>
    Private Sub stdexcel()
        Dim pms As New ExcelPrintData
        pms.CopyToExcel(dgvPreview.DataSource, "")
    End Sub
#End Region
#Region "Start Page - Load Registry Setting and changegvPreview , pnlOptions style"
    ''' <summary>
    ''' Reads one search term per line from "&lt;page name&gt;index99.txt" in the application folder
    ''' into the history combo. saveIndexes writes the same file on unload. A missing or unreadable
    ''' file is logged and the history stays empty.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim TextLine As String = ""
            Dim objReader As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            Do While objReader.Peek() <> -1
                TextLine = objReader.ReadLine()
                Me.cmbSearchIndex.Items.Add(TextLine)
            Loop
            objReader.Close()
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the row index in dtCodes of the given tax code. The full code list is fetched from
    ''' the remote service only while dtCodes is empty, then searched in order. When the code is not
    ''' found, or the fetch fails, the user sees "Tax code not defined" and -1 comes back. Every
    ''' caller must check for -1 before indexing dtCodes.
    ''' </summary>
    Private Function taxCodeRowIndex(ByVal taxCodeID As Integer) As Integer
        Try
            If dtCodes.Rows.Count = 0 Then
                Dim [rem] As rem_gen.IBse = CType(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
                dtCodes = [rem].loadTxCodes(My.Settings.UserID, m_UserS).Copy
            End If
            For i As Integer = 0 To dtCodes.Rows.Count - 1
                If dtCodes.Rows(i).Item("TaxCodeID") = taxCodeID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable load rates"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
        Forms.MessageBox.Show("Tax code not defined", Me.Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Error)
        Return -1
    End Function

    ''' <summary>
    ''' Sets up the grid look and its ten fixed columns. AutoGenerateColumns is off, so only these
    ''' columns appear, while ID columns stay in dtPreview for code to use. In Fill mode the
    ''' FillWeight values share the width: they total 895, so Description gets 165 / 895, about 18%.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With dgvPreview
            .SelectionMode = Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Forms.ScrollBars.Both

            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = Drawing.SystemColors.Window
            .BorderStyle = Forms.BorderStyle.None
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = Forms.DataGridViewAutoSizeColumnsMode.Fill

            ' The grid is editable. Only UnitPrice edits are checked, in
            ' dgvPreview_CellValidating.
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

            Dim ColOrder As New Forms.DataGridViewTextBoxColumn
            ColOrder.DataPropertyName = "PurchaseOrder"
            ColOrder.HeaderText = "Order No"
            ColOrder.FillWeight = 85
            .Columns.Add(ColOrder)

            Dim ColContractNo As New Forms.DataGridViewTextBoxColumn
            ColContractNo.DataPropertyName = "ContractNo"
            ColContractNo.HeaderText = "ContractNo"
            ColContractNo.FillWeight = 75
            .Columns.Add(ColContractNo)

            Dim ColDelNote As New Forms.DataGridViewTextBoxColumn
            ColDelNote.DataPropertyName = "DeliveryNote"
            ColDelNote.HeaderText = "Del. Note"
            ColDelNote.FillWeight = 85
            .Columns.Add(ColDelNote)

            Dim ColNumber As New Forms.DataGridViewTextBoxColumn
            ColNumber.DataPropertyName = "ItemNumber"
            ColNumber.HeaderText = "ItemNumber"
            ColNumber.FillWeight = 100
            .Columns.Add(ColNumber)

            Dim ColDesc As New Forms.DataGridViewTextBoxColumn
            ColDesc.DataPropertyName = "ItemDescription"
            ColDesc.HeaderText = "Description"
            ColDesc.FillWeight = 165
            .Columns.Add(ColDesc)

            Dim ColDesc2 As New Forms.DataGridViewTextBoxColumn
            ColDesc2.DataPropertyName = "Description2"
            ColDesc2.HeaderText = "Description2"
            ColDesc2.FillWeight = 75
            .Columns.Add(ColDesc2)

            Dim ColQty As New Forms.DataGridViewTextBoxColumn
            ColQty.DataPropertyName = "OrderQtyReceived"
            ColQty.HeaderText = "Received"
            ColQty.FillWeight = 65
            .Columns.Add(ColQty)

            Dim ColUnit As New Forms.DataGridViewTextBoxColumn
            ColUnit.DataPropertyName = "UnitPrice"
            ' This Name is the only one set on a column. dgvPreview_CellValidating matches on it
            ' to find the price column.
            ColUnit.Name = "UnitPrice"
            ColUnit.HeaderText = "UnitPrice"
            ColUnit.FillWeight = 75
            .Columns.Add(ColUnit)

            Dim ColDateR As New Forms.DataGridViewTextBoxColumn
            ColDateR.DataPropertyName = "DateReceived"
            ColDateR.HeaderText = "Received"
            ' Short-date format. The print handler relies on this when it parses the formatted
            ' value back into a date.
            ColDateR.DefaultCellStyle.Format = "d"
            ColDateR.FillWeight = 75
            .Columns.Add(ColDateR)

            Dim ColShipM As New Forms.DataGridViewTextBoxColumn
            ColShipM.DataPropertyName = "ShipMethod"
            ColShipM.HeaderText = "Ship Method"
            ColShipM.FillWeight = 95
            .Columns.Add(ColShipM)
        End With
    End Sub
    ''' <summary>
    ''' Defines the columns of the computed tax table and binds cmbAddTaxes to its default view, so
    ''' rows added or cleared show up in the combo at once. Standard is 1 for the supplier default
    ''' row, 99 for item-code rows and 299 for user-added rows. Adding a column name twice throws,
    ''' so this must run only once.
    ''' </summary>
    Private Sub tableSchema()
        'within this transaction datatable load data
        'header record
        'taxCodeID is 0 or blank then it is part of the taxes to be applied to the net
        'taxCodeID greater then 0  = line charge added to net is taxed. Will be loaded with lines.
        With dtInvoiceTaxCodes
            .Columns.Add("TaxShipping", GetType(Boolean)) 'shipping tax flg
            .Columns.Add("Accum", GetType(Boolean)) 'flag to indicate taxing on tax
            .Columns.Add("Standard", GetType(Integer))
            .Columns.Add("TaxCodeID", GetType(Integer))
            .Columns.Add("TaxCode", GetType(String))
            .Columns.Add("TaxRate", GetType(Decimal))
            .Columns.Add("Tax", GetType(Decimal))
            .Columns.Add("Total", GetType(String))
            .Columns.Add("ReCalc", GetType(Integer))
        End With
        cmbAddTaxes.DisplayMemberPath = "Total"
        cmbAddTaxes.ItemsSource = dtInvoiceTaxCodes.DefaultView

    End Sub
    ''' <summary>
    ''' Marks the event handled once the page has finished loading. It starts no search.
    ''' </summary>
    Private Sub cmbSearchFilter_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then
            Return
        End If
        e.Handled = True
    End Sub
#End Region
#Region "Start Page - Load Index tables, Index searchs and next and previous function, get address history"

    ''' <summary>
    ''' Shows "Row x of y" from the Row and Count columns of the selected dtIndex row, then
    ''' refreshes the balance and the supplier tax codes. It returns False when no account is
    ''' selected or the read fails.
    ''' </summary>
    Private Function indexBinding() As Boolean 'load ledger
        lblRowCount.Text = "Row 0 of 0"
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Return False
        End If
        Try
            lblRowCount.Text = "Row " & dtIndex.Rows(i).Item("Row").ToString & " of " & dtIndex.Rows(i).Item("Count").ToString

            loadAccountBalance()
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Fetches the neighbouring page of accounts. dir 0 asks for the page before the first listed
    ''' account and dir 1 for the page after the last one. The key is the account ID in ID mode
    ''' (flag 0) or the name in name mode (flag 1). An empty result leaves the current list and
    ''' selection as they are.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean 'change page index by 1
        Try
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            Dim i As rem_gen.IadminSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            Dim dt As New DataTable, Page As Integer
            Page = cmbAccountIDs.SelectedIndex
            If Page < 0 Then
                Return False
            Else
                If dir = 0 Then
                    Page = 0
                Else
                    Page = cmbAccountIDs.Items.Count - 1
                End If
            End If
            If chkSearchBy.IsChecked = False Then
                ' The anchor row depends on dir, not on the current selection: row 0 when going
                ' back, the last row when going forward.
                dt = i.indexNext(dtIndex.Rows(Page).Item("AccountID").ToString(), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dt = i.indexNext(dtIndex.Rows(Page).Item("AccountName").ToString(), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema. The rows are then imported one by one while the
                ' combo is rebuilt, so both stay in the same order.
                dtIndex = dt.Clone
                cmbAccountIDs.Items.Clear()
                Dim itemNo As Integer
                For Each SuppRow As DataRow In dt.Rows
                    dtIndex.ImportRow(SuppRow)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(itemNo, CInt(SuppRow.Item("AccountID")), SuppRow.Item("AccountName").ToString, ""))
                    itemNo = itemNo + 1
                Next
                ' lf is raised before the selection is set, so this assignment fires
                ' cmbAccountIDs_SelectionChanged, which binds and loads the lines. Going back
                ' selects the last item, the account just before the old first one. Going forward
                ' selects the first item.
                lf = 1
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If
                dtIndex.AcceptChanges()
            End If

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Private Sub btnIndexFind_Click(sender As Object, e As EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub
    ''' <summary>
    ''' Enter or Escape runs the search with the typed text.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Choosing a history entry searches for it. The lf guard matters because findIndex itself
    ''' edits this combo's items and text, which raises this event.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If lf = 0 Then
            Return
        End If
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems.Item(0).ToString)
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' A user's choice binds the account and loads its lines. During a rebuild lf is 0, and the
    ''' rebuilding code calls indexBinding and loadPage itself or sets the selection afterwards.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then
            Return
        End If
        Dim b As Boolean = indexBinding()
        loadPage()
        e.Handled = True
    End Sub
    Private Sub btnGo_Click(sender As Object, e As EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub
    Private Sub cmbAccountIDs_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' In name mode any text is searched with mode 1. In ID mode the text must pass IsNumeric and
    ''' is searched with mode 0. Results replace dtIndex and the combo is refilled with lf lowered.
    ''' indexBinding and loadPage are then called directly, because the selection change they would
    ''' normally follow was suppressed. With no match a message is shown and the previous list
    ''' stays.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Try
            Dim i As rem_gen.IadminSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable
            If chkSearchBy.IsChecked = True Then
                dt = i.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    Forms.MessageBox.Show("Value must be a whole number", "Index Search", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
                    Return
                End If
                dt = i.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dt.Copy
                lf = 0
                ' Removing before inserting keeps each term once in the history, newest first.
                If cmbSearchIndex.Items.Contains(FindString) = True Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()
                For d As Integer = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(d, CInt(dtIndex.Rows(d).Item("AccountID")), dtIndex.Rows(d).Item("AccountName").ToString, "Index"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1
                Dim b As Boolean = indexBinding()
                loadPage()
            Else

                Forms.MessageBox.Show("Account not found.", Me.Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Steps back within the current list. At the first item it asks the server for the previous
    ''' page instead. With nothing selected, neither branch runs.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(sender As Object, e As EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            Dim bl As Boolean = loadNext(0)
        End If
    End Sub
    ''' <summary>
    ''' Steps forward, or fetches the next page at the last item. With an empty list SelectedIndex
    ''' is -1 and Count − 1 is -1, so the second branch runs. loadNext then returns False because no
    ''' row is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(sender As Object, e As EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            Dim bl As Boolean = loadNext(1)
        End If
    End Sub
    ''' <summary>
    ''' Fetches the account data with entity type 2. Table 1, row 0 gives the balance prefix and
    ''' amount. Table 0 replaces dtSupplierCodes, which getTaxes walks. This also drops any taxes
    ''' added through btnAdditionalTaxes_Click, on every account change and after each post. For
    ''' example, prefix Cr, symbol £ and Bal 1234.56789 display as "Balance: Cr £ 1,234.5679".
    ''' </summary>
    Private Sub loadAccountBalance()
        Try
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then Return
            Dim gl As New glGetData, dsBalances As New DataSet
            dsBalances = gl.AdditionalTaxesBalance(CInt(dtIndex.Rows(i).Item("AccountID")), 2, My.Settings.UserID, m_UserS).Copy

            Dim prefix As String = dsBalances.Tables(1).Rows(0).Item("Prefix").ToString
            Dim runningBalance As Decimal = Decimal.Round(CDec(dsBalances.Tables(1).Rows(0).Item("Bal")), 4)
            lblBalance.Text = "Balance: " & prefix & " " & dtIndex.Rows(i).Item("CurrencySymbol") & " " & runningBalance.ToString("N4")
            If prefix = "Dr" Then
                runningBalance = -runningBalance
            End If
            'tax codes only loaded
            dtSupplierCodes.Clear()
            dtSupplierCodes = dsBalances.Tables(0).Copy

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to get customer balance "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the address editor for the selected account with entity type 2. The dialog's result is
    ''' not used here, and the dialog is disposed afterwards.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(sender As Object, e As EventArgs)
        If dtIndex.Rows.Count = 0 Then Return
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Return
        Dim supAdd As New frmAdrDetailsDLG
        supAdd.UserID = My.Settings.UserID
        supAdd.UserS = m_UserS
        supAdd.AccountID = CInt(dtIndex.Rows(i).Item("AccountID"))
        supAdd.AccountName = dtIndex.Rows(i).Item("AccountName").ToString
        supAdd.EntityType = 2
        supAdd.ShowDialog()
        If supAdd.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        supAdd.Dispose()
    End Sub
    Private Sub bntModifyPurchasePrice_Click(sender As Object, e As EventArgs)
        editContracts("", "", 0, False)
    End Sub
    ''' <summary>
    ''' Opens the supplier prices and contracts dialog for the selected account, titled with its
    ''' name and given its currency symbol. The dialog is disposed once it closes.
    ''' </summary>
    Private Sub editContracts(ByVal newItem As String, ByVal itemDesc As String, ByVal Unit As Integer, ByVal doubleclick As Boolean)
        If dtIndex.Rows.Count = 0 Then Return
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Return
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Dim suppCont As New frmsuContractsDLG
        suppCont.UserID = My.Settings.UserID
        suppCont.UserS = m_UserS
        suppCont.AccountID = CInt(dtIndex.Rows(i).Item("AccountID"))
        suppCont.Text = "Supplier Prices / Contracts: " & dtIndex.Rows(i).Item("AccountName")
        suppCont.dgCurrentContracts.CaptionText = "Current Contracts"
        suppCont.CurrencySymbol = dtIndex.Rows(i).Item("CurrencySymbol").ToString
        If suppCont.ShowDialog() = Forms.DialogResult.OK Then
        End If
        suppCont.Dispose()
    End Sub
#End Region
#Region "Load Page, Preview, Delivery Note and search function"
    ''' <summary>
    ''' Resets the caption to "Preview" and reloads the lines filtered by the delivery-note box. The
    ''' note text is read before loadRecords clears the box, so the filter is applied, but the box
    ''' is empty afterwards.
    ''' </summary>
    Private Sub loadPage()
        txtCaptionText.Text = "Preview"
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Return
        End If
        loadRecords(CInt(dtIndex.Rows(i).Item("AccountID")), txtDeliveryNote.Text)
    End Sub
    Private Sub btnViewDeliveryNote_Click(sender As Object, e As EventArgs)
        If dtIndex.Rows.Count = 0 Then
            Return
        End If
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Return
        End If
        loadRecords(CInt(dtIndex.Rows(i).Item("AccountID")), txtDeliveryNote.Text)
    End Sub
    ''' <summary>
    ''' Clears the form and computed taxes, then fetches the delivery lines for the account from
    ''' Ipj.loadDeliveryDetails, passing the note through strEntity. The three ID columns are marked
    ''' hidden but kept in the table, because posting writes PurchaseInvoiceNo and the tax code
    ''' reads ItemTaxCodeID. After binding, totals and the row label are refreshed.
    ''' </summary>
    Private Sub loadRecords(ByVal AccountID As Integer, Optional ByVal adviceNote As String = "")
        Try
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            clearpurchasejournal()

            Dim j As rem_gen.Ipj = CType(Activator.GetObject(GetType(rem_gen.Ipj), locationURI), rem_gen.Ipj)
            Dim transData As New rem_gen.glExtTransactionsdata
            transData.AccountID = AccountID
            transData.strEntity = adviceNote

            dtPreview = j.loadDeliveryDetails(transData, My.Settings.UserID, m_UserS).Copy
            dtPreview.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("PurchaseInvoiceNo").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("ItemTaxCodeID").ColumnMapping = MappingType.Hidden
            dgvPreview.DataSource = dtPreview
            linesTotals()
            setLineEditTextPositions()
            Forms.Cursor.Current = Forms.Cursors.Default
        Catch ex As Exception
            Forms.Cursor.Current = Forms.Cursors.Default
            Dim strMessage As String = Me.Title & " ,  Error - unable to load lines.  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

#End Region
#Region "Load Page, Preview, Delivery Note and search function"
    ''' <summary>
    ''' Clicking and sorting both change which row is selected, so the "Row x of y" label is
    ''' refreshed.
    ''' </summary>
    Private Sub dgvPreview_Click(sender As Object, e As EventArgs) Handles dgvPreview.Click
        If dtPreview.Rows.Count = 0 Then Return
        setLineEditTextPositions()
    End Sub
    Private Sub dgvPreview_Sorted(sender As Object, e As EventArgs) Handles dgvPreview.Sorted
        setLineEditTextPositions()
    End Sub

    ''' <summary>
    ''' Jumps to a 1-based row number typed by the user. For example, "3" scrolls to and selects
    ''' grid row index 2. Numbers above the row count are ignored.
    ''' </summary>
    Private Sub btnFindPreview_Click(sender As Object, e As EventArgs)
        If WholeNumber.valid(txtCurrentRowPreview.Text) Then
            Dim i As Integer = CInt(txtCurrentRowPreview.Text)
            If i <= dgvPreview.Rows.Count Then
                dgvPreview.FirstDisplayedScrollingRowIndex = i - 1
                dgvPreview.CurrentCell = dgvPreview.Rows(i - 1).Cells(0)
                setLineEditTextPositions()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the current cell up one row, which selects the whole row because of full-row select.
    ''' It does nothing on the first row or when nothing is selected.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count > 0 Then
            If dgvPreview.SelectedRows.Item(0).Index = 0 Then
                Return
            End If
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
            setLineEditTextPositions()
        End If
    End Sub
    ''' <summary>
    ''' Moves down one row the same way and stops at the last row.
    ''' </summary>
    Private Sub btnNextPreview_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count > 0 Then
            If dgvPreview.SelectedRows.Item(0).Index = dgvPreview.Rows.Count - 1 Then
                Return
            End If
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
            setLineEditTextPositions()
        End If
    End Sub
    ''' <summary>
    ''' Removing the grid row deletes the bound DataRow, so the line drops out of dtPreview and is
    ''' neither totalled nor posted. AcceptChanges commits the removal before totals are recomputed.
    ''' </summary>
    Private Sub btnRemovePreview_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Return
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtPreview.AcceptChanges()
        setLineEditTextPositions()
        linesTotals()
    End Sub
    ''' <summary>
    ''' Shows the selected row as 1-based. With no selection ct stays -1, so the label reads "Row 0
    ''' of n".
    ''' </summary>
    Private Sub setLineEditTextPositions()
        Try
            Dim ct As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then
                ct = dgvPreview.SelectedRows(0).Index
            End If
            lblRowPreview.Text = "Row " & (ct + 1).ToString & " of " & dgvPreview.Rows.Count.ToString
            txtCurrentRowPreview.Text = (ct + 1).ToString
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to read line item details "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Only the UnitPrice column is checked. Text that verifyDecimal rejects cancels the edit, so
    ''' the user cannot leave the cell until it is fixed. Accepted text sets off a full recompute of
    ''' totals and taxes.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(sender As Object, e As Forms.DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        dgvPreview.Rows(e.RowIndex).ErrorText = ""
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If dgvPreview.Columns(e.ColumnIndex).Name = "UnitPrice" Then
            If verifyDecimal.valid(e.FormattedValue.ToString) = False Then
                dgvPreview.CurrentCell.ErrorText = "Price must be in a  ##.00 format"
                e.Cancel = True
            ElseIf verifyDecimal.valid(e.FormattedValue.ToString) = True Then
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                linesTotals()
            End If
        End If
        Forms.Cursor.Current = Forms.Cursors.Default
    End Sub
#End Region
#Region "Compute Taxes and tax combo box status"
    ''' <summary>
    ''' The tax combo selection only marks the event handled. It changes no amounts.
    ''' </summary>
    Private Sub cmbAddTaxes_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbDefaultCodes_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Rebuilds dtInvoiceTaxCodes from scratch and returns the total tax rounded to 2 places. Lines
    ''' with ItemTaxCodeID 0 form the supplier-taxed base. The supplier's default code gives the
    ''' first row. Each extra supplier code follows, and Accum codes also tax the running sum of the
    ''' earlier extra codes. Finally each line with an item code adds its own item tax.
    ''' </summary>
    Private Function getTaxes() As Decimal
        Try
            'compute taxes by tax codes and amount with tax codeID in transaction  -credit 
            'first check tax typ
            'compute tax applied to whole net - debit hd
            Dim taxLines As Decimal
            Dim runningTax As Decimal
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(i).Item("ItemTaxCodeID") = 0 Then
                    ' Example: lines of 100 × 2 and 50 × 1, both with code 0, give taxLines = 250.
                    ' Lines with an item code are left out here and taxed in the item loop below.
                    taxLines = taxLines + (dtPreview.Rows(i).Item("UnitPrice") * dtPreview.Rows(i).Item("OrderQtyReceived"))
                End If
            Next
            dtInvoiceTaxCodes.Clear()
            Dim supplier As Integer = cmbAccountIDs.SelectedIndex

            ' set tax total - to all goods on invoice
            If supplier < 0 Then Return Nothing

            Dim rw As Integer = taxCodeRowIndex(CInt(dtIndex.Rows(supplier).Item("TaxCodeID")))
            If rw = -1 Then
                Forms.MessageBox.Show("Default supplier tax code not found", Me.Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Error)
                Return Nothing
            End If
            Dim taxChargeBase As Decimal
            ' When the default code taxes shipping, the shipping charge joins the base. Example:
            ' 250 + 10 shipping at 20% gives a base of 260 and a tax of 52.0000.
            If dtCodes.Rows(rw).Item("TaxShipping") = True Then
                taxChargeBase = taxLines + CDec(txtShipmentCharges.Text)
            Else
                taxChargeBase = taxLines
            End If
            Dim drHeader As DataRow = dtInvoiceTaxCodes.NewRow
            drHeader.Item("ReCalc") = 1
            drHeader.Item("Standard") = 1
            drHeader.Item("TaxCode") = dtCodes.Rows(rw).Item("TaxCode")
            drHeader.Item("TaxCodeID") = dtCodes.Rows(rw).Item("TaxCodeID")
            drHeader.Item("TaxRate") = dtCodes.Rows(rw).Item("TaxRate")
            drHeader.Item("Tax") = Decimal.Round(CDec((dtCodes.Rows(rw).Item("TaxRate") * taxChargeBase) / 100), 4)
            drHeader.Item("Accum") = 0
            drHeader.Item("TaxShipping") = dtCodes.Rows(rw).Item("TaxShipping")
            drHeader.Item("Total") = dtCodes.Rows(rw).Item("TaxCode") & " - " & dtIndex.Rows(supplier).Item("CurrencySymbol") & " " & CDec((dtCodes.Rows(rw).Item("TaxRate") * taxChargeBase) / 100).ToString("N4")

            ' Inserted at position 0 so the default supplier tax comes first in cmbAddTaxes. It is
            ' the only row with ReCalc 1 and Standard 1.
            dtInvoiceTaxCodes.Rows.InsertAt(drHeader, 0)
            dtInvoiceTaxCodes.AcceptChanges()

            ' runningTax starts at 0 and adds up only the extra supplier codes. Accum codes
            ' therefore never include the default row's tax. Example: after a 12.50 code, an Accum
            ' code at 5% on a base of 250 taxes 262.50 and gives 13.13.
            For i As Integer = 0 To dtSupplierCodes.Rows.Count - 1
                taxChargeBase = taxLines
                If dtSupplierCodes.Rows(i).Item("TaxShipping") = True Then
                    taxChargeBase = taxLines + CDec(txtShipmentCharges.Text)
                End If
                If dtSupplierCodes.Rows(i).Item("Accum") = True Then
                    taxChargeBase = taxChargeBase + runningTax
                End If
                If dtSupplierCodes.Rows(i).Item("ReCalc") = 1 Then
                    runningTax = Me.addTaxCode(taxChargeBase, CInt(dtSupplierCodes.Rows(i).Item("TaxCodeID")), CBool(dtSupplierCodes.Rows(i).Item("TaxShipping")), CBool(dtSupplierCodes.Rows(i).Item("Accum")), CInt(dtSupplierCodes.Rows(i).Item("Standard"))) + runningTax
                Else
                    ' With ReCalc other than 1, the stored Tax amount is charged as entered.
                    runningTax = Me.addTaxCode(CDec(dtSupplierCodes.Rows(i).Item("Tax")), CInt(dtSupplierCodes.Rows(i).Item("TaxCodeID")), CBool(dtSupplierCodes.Rows(i).Item("TaxShipping")), CBool(dtSupplierCodes.Rows(i).Item("Accum")), CInt(dtSupplierCodes.Rows(i).Item("Standard")), True) + runningTax
                End If
            Next
            'taxCodes are applied to line charges
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(i).Item("ItemTaxCodeID") > 0 Then
                    Dim itemRw As Integer = taxCodeRowIndex(CInt(dtPreview.Rows(i).Item("ItemTaxCodeID")))
                    If itemRw = -1 Then
                        Forms.MessageBox.Show("Item " & dtPreview.Rows(i).Item("ItemNumber") & " has an invalid taxcode", Me.Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
                        ' An unknown item code is reset to 0 in dtPreview. taxLines was already
                        ' summed above, so that line joins the supplier-taxed base only from the
                        ' next recalculation.
                        dtPreview.Rows(i).Item("ItemTaxCodeID") = 0
                    Else
                        'tax codes are calculated
                        Dim chargeToTaxBase As Decimal = CDec(dtPreview.Rows(i).Item("UnitPrice") * dtPreview.Rows(i).Item("OrderQtyReceived"))
                        ' Looks for an existing matching row to add this line's tax to. When none
                        ' is found, a new Standard 99 row is created.
                        If Me.isTaxCodeLoaded(chargeToTaxBase, CInt(dtPreview.Rows(i).Item("ItemTaxCodeID")), 99) = False Then
                            Me.addTaxCode(chargeToTaxBase, CInt(dtPreview.Rows(i).Item("ItemTaxCodeID")), False, False, 99)
                        End If

                    End If
                End If
            Next
            ' Selects the first tax row so the combo shows the default supplier tax.
            If cmbAddTaxes.Items.Count > 0 Then cmbAddTaxes.SelectedIndex = 0
            setStatusFlg(isSingleRate())

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to calculate taxes"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
        Return Decimal.Round(totalTax(), 2)
    End Function
    ''' <summary>
    ''' Adds up the Tax column over every computed row, rounded to 4 places. Posting and the
    ''' additional-taxes dialog use this unrounded-to-cents figure, while getTaxes rounds it to 2.
    ''' </summary>
    Private Function totalTax() As Decimal
        Dim tx As Decimal
        For i As Integer = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            tx = dtInvoiceTaxCodes.Rows(i).Item("Tax") + tx
        Next
        Return Decimal.Round(tx, 4)
    End Function
    ''' <summary>
    ''' Looks for a row with the same code, standard and ReCalc 1. On a match, it adds rate × val /
    ''' 100, rounded to 4, to that row's tax, relabels the row and returns True. The "####.00"
    ''' format drops a leading zero, so 0.5 shows as ".50".
    ''' </summary>
    Private Function isTaxCodeLoaded(ByVal val As Decimal, ByVal taxcodeID As Integer, ByVal standard As Integer) As Boolean
        For i As Integer = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            If dtInvoiceTaxCodes.Rows(i).Item("TaxCodeID") = taxcodeID And dtInvoiceTaxCodes.Rows(i).Item("Standard") = standard And dtInvoiceTaxCodes.Rows(i).Item("ReCalc") = 1 Then
                Dim rw As Integer = taxCodeRowIndex(taxcodeID)
                Dim tx As Decimal = Decimal.Round(CDec((dtCodes.Rows(rw).Item("TaxRate") * val) / 100), 4)
                dtInvoiceTaxCodes.Rows(i).Item("Tax") = dtInvoiceTaxCodes.Rows(i).Item("Tax") + tx
                dtInvoiceTaxCodes.Rows(i).Item("Total") = dtInvoiceTaxCodes.Rows(i).Item("TaxCode") & " Tax: " & Format(dtInvoiceTaxCodes.Rows(i).Item("Tax"), "####.00")
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Adds one tax row for the given code and returns its tax, which getTaxes adds into
    ''' runningTax. It indexes dtCodes with the result of taxCodeRowIndex without a check, so an
    ''' unknown code throws into the caller's Try block.
    ''' </summary>
    Private Function addTaxCode(ByVal val As Decimal, ByVal taxCodeID As Integer, ByVal taxShipping As Boolean, ByVal accum As Boolean, ByVal standard As Integer, Optional ByVal asEntered As Boolean = False) As Decimal
        'Return tax 
        Dim rw As Integer = taxCodeRowIndex(taxCodeID)
        ' Tax here is rate × val / 100, rounded to 2 places. The header row rounds to 4. For
        ' example, 7.5% of 33.33 = 2.49975, which is stored as 2.50. With asEntered, val is the
        ' tax amount itself and is charged as entered, to 4 places.
        Dim tx As Decimal = If(asEntered, Decimal.Round(val, 4), Decimal.Round(CDec((dtCodes.Rows(rw).Item("TaxRate") * val) / 100), 2))
        Dim drHeader As DataRow = dtInvoiceTaxCodes.NewRow
        drHeader.Item("Standard") = standard '1=std 0=add charge
        drHeader.Item("Accum") = accum
        drHeader.Item("TaxShipping") = taxShipping
        drHeader.Item("TaxCodeID") = dtCodes.Rows(rw).Item("TaxCodeID")
        drHeader.Item("TaxRate") = dtCodes.Rows(rw).Item("TaxRate")
        drHeader.Item("ReCalc") = 0
        drHeader.Item("Tax") = tx
        'std is standard =99 for item and  =299 for additional user entered tax else it is a base charge with tax
        If standard = 99 Then
            drHeader.Item("Total") = "Item " & dtCodes.Rows(rw).Item("TaxCode") & " Tax: " & Format(tx, "####.00")
            drHeader.Item("TaxCode") = "Item " & dtCodes.Rows(rw).Item("TaxCode")
        ElseIf standard = 299 Then
            drHeader.Item("Total") = "Add " & dtCodes.Rows(rw).Item("TaxCode") & " Tax: " & Format(tx, "####.00")
            drHeader.Item("TaxCode") = "Add " & dtCodes.Rows(rw).Item("TaxCode")
        Else
            drHeader.Item("Total") = dtCodes.Rows(rw).Item("TaxCode") & " Tax: " & Format(tx, "####.00")
            drHeader.Item("TaxCode") = dtCodes.Rows(rw).Item("TaxCode")
        End If
        dtInvoiceTaxCodes.Rows.Add(drHeader)
        dtInvoiceTaxCodes.AcceptChanges()
        If cmbAddTaxes.Items.Count > 0 Then cmbAddTaxes.SelectedIndex = 0
        Return tx
    End Function
    ''' <summary>
    ''' True when no line carries an item tax code, meaning supplier codes apply. False as soon as
    ''' one line has a code above 0, and also False when no account is selected.
    ''' </summary>
    Private Function isSingleRate() As Boolean
        'check if item codes exist
        'is there a taxCodeId>0 then false (item codes apply) else true(supplier tax code applies)
        Dim n As Boolean
        Dim supplier As Integer = cmbAccountIDs.SelectedIndex
        If supplier >= 0 Then
            Dim taxCode As Integer = CInt(dtIndex.Rows(supplier).Item("TaxCodeID"))
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(i).Item("ItemTaxCodeID") > 0 Then
                    Return False
                End If
            Next
            Return True
        End If
        Return n
    End Function
    Private Sub setStatusFlg(ByVal status As Boolean)
        If status = True Then
            lblTaxStatus.Text = "Supplier Codes"
        Else
            lblTaxStatus.Text = "Item Codes Apply"
        End If
    End Sub
    ''' <summary>
    ''' When ticked, every line's item code is set to 0, so all lines are taxed by the supplier
    ''' codes, and totals are recomputed. Clearing the tick does not bring the codes back; reloading
    ''' the lines does. Tax codes must already be cached and the supplier's default code must exist.
    ''' </summary>
    Private Sub chkUseSupplierTaxOnly_Click(sender As Object, e As EventArgs)
        If chkUseSupplierTaxOnly.IsChecked = True Then
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then Return
            If dtCodes.Rows.Count = 0 Then
                MsgBox("No tax codes available", vbOKOnly, Me.Title)
                Return
            End If
            Dim TaxCodeID As Integer = CInt(dtIndex.Rows(i).Item("TaxCodeID"))
            Dim rw As Integer = taxCodeRowIndex(TaxCodeID)
            If rw < 0 Then Return
            dtInvoiceTaxCodes.Clear()
            Dim taxCode As String = dtCodes.Rows(rw).Item("TaxCode")
            Dim taxRate As Decimal = dtCodes.Rows(rw).Item("TaxRate")
            For r As Integer = 0 To dtPreview.Rows.Count - 1
                dtPreview.Rows(r).Item("ItemTaxCodeID") = 0
            Next
            dtPreview.AcceptChanges()
            linesTotals()
        End If
    End Sub
#End Region
#Region "Compute totals Function"
    ''' <summary>
    ''' Enter or Escape in the shipping box checks the amount and recomputes.
    ''' </summary>
    Private Sub txtShipmentCharges_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            changeDetails()
        End If
    End Sub
    ''' <summary>
    ''' Checks the shipping text with verifyDecimal. An invalid amount turns the box yellow with a
    ''' hint and skips the recompute. With no lines loaded, it only resets the background.
    ''' </summary>
    Private Sub changeDetails()
        txtShipmentCharges.Background = Brushes.White
        If dtPreview.Rows.Count = 0 Then Return 'one line
        Dim ins As Boolean = True
        If verifyDecimal.valid(txtShipmentCharges.Text) = False Then
            txtShipmentCharges.ToolTip = "Charges must be in a ##.00 format"
            txtShipmentCharges.Background = Brushes.Yellow
            ins = False
        End If
        If ins = True Then
            linesTotals()
        End If
    End Sub

    ''' <summary>
    ''' Works only when an account is selected and a grid row is selected; otherwise the totals stay
    ''' as they were. Net is the sum of all lines, and tax comes from getTaxes. The total is tax +
    ''' net + shipping, for example 64.50 + 250 + 10 = 324.50. Shipping text that CDec rejects
    ''' throws and is logged.
    ''' </summary>
    Private Sub linesTotals()
        Try
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then Return
            Dim currencySymbol As String = dtIndex.Rows(i).Item("CurrencySymbol").ToString
            txtShipmentCharges.Background = Brushes.White

            If dgvPreview.SelectedRows.Count = 0 Then
                Return 'one line
            End If
            Dim ct As Integer = dgvPreview.SelectedRows.Item(0).Index
            setLineEditTextPositions()

            lblShipmentCharges.Text = "Shipping " & currencySymbol
            lblNet.Text = "Net " & currencySymbol
            ' "-1" converts to the Decimal -1, which returnNetValue treats as all lines, whatever
            ' their tax code.
            Me.txtNet.Text = returnNetValue("-1").ToString("N4")
            Dim taxTemp As Decimal = getTaxes()
            lblTotalValue.Text = "Total " & currencySymbol
            Me.txtTotalInvoiceValue.Text = taxTemp + returnNetValue("-1") + CDec(txtShipmentCharges.Text)
            lblTax.Text = "Tax " & currencySymbol
            lblTax.ToolTip = "Total Tax " & currencySymbol & " " & taxTemp.ToString("N2")
        Catch ex As Exception
            Dim strMessage As String = Me.Title & ",  Error - unable to get lines totals."
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the invoice inputs and clears the line and computed tax tables. Shipping is set to
    ''' "0.00" so later CDec calls on it succeed. dtSupplierCodes is kept, so user-added taxes
    ''' survive a reload of lines.
    ''' </summary>
    Private Sub clearpurchasejournal()
        txtDeliveryNote.Text = ""
        txtShipmentCharges.Text = "0.00"
        txtNet.Text = ""
        txtPurchaseJournalInvoiceNo.Text = ""
        dtPreview.Clear()
        txtCaptionText.Text = "Preview"
        txtTotalInvoiceValue.Text = ""
        lblTax.Text = "Tax"
        lblTax.ToolTip = "Total Tax"
        setLineEditTextPositions()
        dtInvoiceTaxCodes.Clear()
        txtPurchaseJournalInvoiceNo.ToolTip = "Invoice No"
        txtPurchaseJournalInvoiceNo.Background = Brushes.White
    End Sub
    ''' <summary>
    ''' With Code -1 it sums price × quantity over all lines; otherwise only over lines with that
    ''' item tax code. It rounds to 4 places. Example: 100 × 2 + 50 × 1 gives 250.0000.
    ''' </summary>
    Private Function returnNetValue(ByVal Code As Decimal) As Decimal
        'reurn net value of only lines with taxcodeid of code parameter
        Dim net As Decimal
        For i As Integer = 0 To dtPreview.Rows.Count - 1
            If Code = -1 Then
                net = (dtPreview.Rows(i).Item("UnitPrice") * dtPreview.Rows(i).Item("OrderQtyReceived")) + net
            ElseIf dtPreview.Rows(i).Item("ItemTaxCodeID") = Code Then
                net = (dtPreview.Rows(i).Item("UnitPrice") * dtPreview.Rows(i).Item("OrderQtyReceived")) + net
            End If
        Next
        Return Decimal.Round(net, 4)
    End Function
#End Region
    ''' <summary>
    ''' Marks the invoice-number box yellow when the number already exists on the server, and white
    ''' otherwise.
    ''' </summary>
    Private Sub btnVerifyInvUnique_Click(sender As Object, e As EventArgs)
        If verifyInvoiceUnique(txtPurchaseJournalInvoiceNo.Text) = False Then
            txtPurchaseJournalInvoiceNo.ToolTip = "Invoice No not unique"
            txtPurchaseJournalInvoiceNo.Background = Brushes.Yellow
        Else
            txtPurchaseJournalInvoiceNo.ToolTip = "Invoice No ok"
            txtPurchaseJournalInvoiceNo.Background = Brushes.White
        End If
    End Sub
    ''' <summary>
    ''' True only when the server returns no rows for this invoice number. A remote failure returns
    ''' False. With no accounts loaded, Return Nothing gives False, so the number counts as not
    ''' unique.
    ''' </summary>
    Private Function verifyInvoiceUnique(ByVal InvoiceNo As String) As Boolean
        If dtIndex.Rows.Count = 0 Then Return Nothing
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Dim pj As Ipj = CType(Activator.GetObject(GetType(Ipj), locationURI), Ipj)
        Dim dt As New DataTable
        Try
            dt = pj.purchaseInvoiceUnique(InvoiceNo, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Forms.Cursor.Current = Forms.Cursors.Default
            Dim strMessage As String = Me.Title & " , Error  - unable to verify invoice no "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        If dt.Rows.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub btnAdditionalTaxes_Click(sender As Object, e As EventArgs)
        Try
            ' Using disposes the dialog on every path, including the early Return statements
            ' inside it.
            Using editTaxCodes As New frmAddTaxesDLG
            editTaxCodes.dtTaxes = dtCodes.Copy
            ' dtCodes is filled only by taxCodeRowIndex. Until a tax has been computed, this returns without
            ' showing the dialog.
            If dtCodes.Rows.Count = 0 Then Return
            If dtPreview.Rows.Count = 0 Then Return
            editTaxCodes.netValue = txtNet.Text
            editTaxCodes.TotalValue = txtTotalInvoiceValue.Text
            editTaxCodes.shippingcharges = txtShipmentCharges.Text
            editTaxCodes.taxTillNow = totalTax()
            If editTaxCodes.ShowDialog() = Forms.DialogResult.OK Then
                If editTaxCodes.Cancel = True Then Return
                If verifyDecimal.valid(editTaxCodes.txtTaxCharged.Text) = False Then
                    Forms.MessageBox.Show("Tax code not selected", "", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
                    Return
                End If
                ' The new tax goes into dtSupplierCodes, not dtInvoiceTaxCodes. getTaxes clears
                ' and rebuilds dtInvoiceTaxCodes on every recompute, while the supplier list is
                ' what it walks. Standard 299 gives the row its "Add " label.
                Dim drHeader As DataRow = dtSupplierCodes.NewRow
                drHeader.Item("TaxCodeID") = editTaxCodes.TaxCodeID
                drHeader.Item("TaxRate") = editTaxCodes.TaxRate
                drHeader.Item("TaxCode") = editTaxCodes.TaxCode
                drHeader.Item("TaxShipping") = editTaxCodes.TaxShipping
                drHeader.Item("Standard") = 299

                drHeader.Item("Tax") = Decimal.Round(CDec(editTaxCodes.txtTaxCharged.Text), 4)
                drHeader.Item("Accum") = editTaxCodes.chkTaxTotal.Checked
                ' The mapping is inverted. An unchecked chkReCalc stores ReCalc = 1, so the tax is
                ' recomputed from the base each time. A checked box stores 0, so the entered
                ' amount is charged as entered.
                If editTaxCodes.chkReCalc.Checked = False Then
                    drHeader.Item("ReCalc") = 1
                Else
                    drHeader.Item("ReCalc") = 0

                End If
                dtSupplierCodes.Rows.Add(drHeader)
                dtSupplierCodes.AcceptChanges()
                ' Recomputes so the added tax shows up in the tax list and the invoice total at
                ' once.
                linesTotals()
            End If
            End Using
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to edit tax codes  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
#Region "Start Page -post import file to ledger function and preview"
    ''' <summary>
    ''' Posts the invoice after confirmation. Most failed checks only mark the field yellow and
    ''' clear ins, so every problem is shown at once. A non-numeric net or bad shipping text returns
    ''' straight away. Once checks pass, it gets a journal number and calls, in order, the journal
    ''' post, the ledger credit, and the goods-receiving update with tax rows. A False from any step
    ''' ends the handler there.
    ''' </summary>
    Private Sub btnPost_Click(sender As Object, e As EventArgs)
        If dtIndex.Rows.Count = 0 Then Return
        Dim u As String = ""

        If dtPreview.Rows.Count > 0 Then
            u = Forms.MessageBox.Show("Post Invoice ? ", "Journal Entry", Forms.MessageBoxButtons.OKCancel, Forms.MessageBoxIcon.Question)
        ElseIf dtPreview.Rows.Count = 0 Then
            u = Forms.MessageBox.Show("Post Invoice without selecting Orderlines? ", "Journal Entry", Forms.MessageBoxButtons.OKCancel, Forms.MessageBoxIcon.Question)
        End If
        If u = Forms.DialogResult.OK Then

            txtPurchaseJournalInvoiceNo.Background = Brushes.White
            txtShipmentCharges.Background = Brushes.White
            txtNet.Background = Brushes.White

            Dim ins As Boolean = True
            If txtPurchaseJournalInvoiceNo.Text = "" Then
                txtPurchaseJournalInvoiceNo.ToolTip = "Invoice No must be entered."
                txtPurchaseJournalInvoiceNo.Background = Brushes.Yellow
                ins = False
            End If
            If verifyInvoiceUnique(txtPurchaseJournalInvoiceNo.Text) = False Then
                txtPurchaseJournalInvoiceNo.ToolTip = "Invoice No not unique"
                txtPurchaseJournalInvoiceNo.Background = Brushes.Yellow
                ins = False
            End If
            If IsNumeric(txtNet.Text.ToString) = False Then
                txtNet.ToolTip = "Amount must be entered in a ##.00 format"
                txtNet.Background = Brushes.Yellow
                ins = False
                Return
            Else
                ' A zero net is never posted. The field is flagged and ins stops the post further
                ' down.
                If CDbl(txtNet.Text) = 0 Then
                    txtNet.ToolTip = "Net value is zero"
                    txtNet.Background = Brushes.Yellow
                    ins = False
                End If
            End If
            If dtPreview.Rows.Count > 0 Then
                Dim i As Integer, total As Decimal
                For i = 0 To dtPreview.Rows.Count - 1
                    ' Compares the entered net with the lines' value. Example: lines worth 250
                    ' against a net of 260 give the "greater" prompt, and a net of 240 gives the
                    ' "less" prompt. Cancel on either prompt stops the post.
                    total = total + (CDec(dtPreview.Rows(i).Item("OrderQtyReceived")) * dtPreview.Rows(i).Item("UnitPrice"))
                Next
                If total < CDec(txtNet.Text) Then
                    Dim m As String = Forms.MessageBox.Show("Net value greater then purchase order value", "Journal Entry", Forms.MessageBoxButtons.OKCancel, Forms.MessageBoxIcon.Information)
                    ' Choosing OK goes on with the post despite the
                    ' mismatch.
                    If m = Forms.DialogResult.Cancel Then
                        Return
                    End If
                End If
                If total > CDec(txtNet.Text) Then
                    Dim m As String = Forms.MessageBox.Show("Net value less then purchase order value. Adjust order lines?", "Journal Entry", Forms.MessageBoxButtons.OKCancel, Forms.MessageBoxIcon.Information)
                    If m = Forms.DialogResult.Cancel Then
                        Return
                    End If
                End If
            End If

            If txtShipmentCharges.Text = "" Then
                txtShipmentCharges.Text = "0.00"
            End If
            If verifyDecimal.valid(txtShipmentCharges.Text) = False Then
                txtShipmentCharges.ToolTip = "Amount must be entered in a ##.00 format"
                txtShipmentCharges.Background = Brushes.Yellow
                ins = False
                Return
            End If
            ' After a successful post the caption reads "Posted", which blocks a second post of
            ' the same screen. Reloading the lines sets it back to "Preview".
            If txtCaptionText.Text = "Posted" Then Return
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            If ins = True Then
                Dim i As Integer = cmbAccountIDs.SelectedIndex
                If i < 0 Then Return

                ' One journal number serves the whole invoice. For example, 1001 becomes "PL1001"
                ' for the journal post and "PJ1001" for the ledger entry and tax rows.
                Dim gen As New getJournalNo
                If gen.fetch(My.Settings.UserID, m_UserS) = False Then Return
                Dim invNo As String = gen.JournalNo

                Dim gl As New glTransactions
                If gl.addJournalPostPJ(CInt(dtIndex.Rows(i).Item("AccountID")), txtPurchaseJournalInvoiceNo.Text, "PL" & invNo, CDec(txtNet.Text), totalTax(), CDec(txtShipmentCharges.Text), CInt(dtIndex.Rows(i).Item("CurrencyID")), My.Settings.UserID, m_UserS) = False Then Return
                ' The supplier ledger is credited with net + tax + shipping, for example 250 +
                ' 64.5 + 10 = 324.5.
                If gl.addLedgerPostPL(CInt(dtIndex.Rows(i).Item("AccountID")), CDec(txtNet.Text) + totalTax() + CDec(txtShipmentCharges.Text), txtPurchaseJournalInvoiceNo.Text, "Credit", "PJ" & invNo, My.Settings.UserID, m_UserS) = False Then Return


                ' Every line is stamped with the supplier invoice number before the
                ' goods-receiving update sends dtPreview.
                For v = 0 To dtPreview.Rows.Count - 1
                    dtPreview.Rows(v).Item("PurchaseInvoiceNo") = txtPurchaseJournalInvoiceNo.Text
                Next
                dtPreview.AcceptChanges()
                'invoiceTax code table schema

                Dim dtTax As New DataTable
                ' Tax rows take the transaction table's schema. Only rows with a positive tax are
                ' sent, each divided by the account's conversion rate. For example, 52 at a rate
                ' of 1.25 becomes 41.6000.
                dtTax = gl.dtTransactions.Clone
                For n As Integer = 0 To dtInvoiceTaxCodes.Rows.Count - 1
                    If dtInvoiceTaxCodes.Rows(n).Item("Tax") > 0 Then
                        Dim drTAxRows As DataRow = dtTax.NewRow
                        drTAxRows.Item("Tax") = Decimal.Round(CDec(dtInvoiceTaxCodes.Rows(n).Item("Tax") / dtIndex.Rows(i).Item("ConversionRate")), 4)
                        drTAxRows.Item("TaxCodeID") = dtInvoiceTaxCodes.Rows(n).Item("TaxCodeID")
                        drTAxRows.Item("Reference") = txtPurchaseJournalInvoiceNo.Text
                        drTAxRows.Item("JournalNo") = "PJ" & invNo
                        drTAxRows.Item("InputOutput") = 0
                        drTAxRows.Item("DebitCredit") = "Debit"
                        drTAxRows.Item("CurrencyID") = dtIndex.Rows(i).Item("CurrencyID")
                        drTAxRows.Item("AccountID") = dtIndex.Rows(i).Item("AccountID")
                        dtTax.Rows.Add(drTAxRows)
                    End If
                Next
                dtTax.AcceptChanges()


                If gl.PostandUpdateGoodsReceiving(dtPreview, dtTax, My.Settings.UserID, m_UserS) = False Then
                    Return
                End If
                ' The balance is reloaded after posting. This also reloads dtSupplierCodes and
                ' drops any taxes the user added.
                invoiceNoPrev = txtPurchaseJournalInvoiceNo.Text
                txtCaptionText.Text = "Posted"
                loadAccountBalance()
            End If
        End If
    End Sub
#End Region
    Private Sub Page_UnLoaded(sender As Object, e As EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Moves the selected account's ID, or its name in name mode, to the top of the history. It
    ''' then overwrites the history file with up to 25 entries, skipping empty ones. All errors are
    ''' swallowed, because this runs while the page unloads.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim s As String = "0"
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    s = dtIndex.Rows(i).Item("AccountID").ToString
                ElseIf chkSearchBy.IsChecked = True Then
                    s = dtIndex.Rows(i).Item("AccountName").ToString
                End If
                If cmbSearchIndex.Items.Contains(s) = True Then
                    cmbSearchIndex.Items.Remove(s)
                End If
                cmbSearchIndex.Items.Insert(0, s)
            End If

            i = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim TextLine As String = ""
                Dim objWriter As New StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each TextLine In cmbSearchIndex.Items
                    If TextLine > "" Then
                        objWriter.WriteLine(TextLine)

                    End If
                    i = i + 1
                    ' The count includes skipped empty entries, so fewer than 25 lines can be
                    ' written.
                    If i = 25 Then Exit For
                Next
                objWriter.Close()
            End If
        Catch ex As Exception
        End Try

        Try

            Dim filter As Integer
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            ' A checked box converts to -1 and an unchecked one to 0, stored as text. Page_Loaded
            ' reads "-1" back as the nonzero value -1 and ticks the box again.
            filter = chkSearchBy.IsChecked

            If rkApp IsNot Nothing Then
                rkApp.SetValue("filter", filter.ToString)
                rkApp.Close()
            Else
                ' When the page's key is missing, it is created under the same vendor subkey of
                ' HKCU\Software that Page_Loaded reads.
                Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim newMainKey As RegistryKey = rk.CreateSubKey("Beltevex")
                Dim newAppKey As RegistryKey = newMainKey.CreateSubKey(Me.Name)
                newAppKey.SetValue("filter", filter.ToString)
                newAppKey.Close()
                newMainKey.Close()
                rk.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Marks Backspace as handled so the key stops routing at this element and never reaches
    ''' handlers further along the route.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Back Then
            e.Handled = True
        End If
    End Sub
End Class
