' Shows one stored quotation in a window. On load it fetches shipping attributes and the quotation
' index from the remote server, selects the row for QuotationID, fills the contact fields and
' loads that quote's lines into the dgvPreview grid. cmbCustomerName holds one entry per dtIndex
' row in the same order, so its SelectedIndex is used as the dtIndex row index throughout. Buttons
' then print or export the grid, mark the quote as contacted or deleted, create a customer account
' and its address, copy the lines as a new quotation for a chosen account with currency
' conversion, or pass lines and totals to a PDF dialog. Each call to the rem_gen interfaces gets a
' proxy with Activator.GetObject at locationURI and passes My.Settings.UserID and m_UserS.
Imports System
Imports System.IO
Imports System.Data
Imports System.Windows.Markup
Imports System.Windows.Navigation
Imports System.ComponentModel
Imports Siberix
Imports Siberix.Utils
Imports Neodynamic.WinControls.BarcodeProfessional
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Partial Public Class soe_quo_nc_edit_win_dlg
    Inherits System.Windows.Window

#Region " Variables "
    Dim m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Lines of the selected quotation; netValue, currCheck, saveQuotation and the PDF dialog all
    ''' read this table, and the grid shows it once bound.
    ''' </summary>
    Private dtItems As New DataTable
    Private dtqIndex As New DataTable 'data tables to be loaded for each Quotation type
    Private dtIndexFiltered As New DataTable
    ''' <summary>
    ''' Load flag: stays 0 until Page_Loaded finishes, so selection changes raised while
    ''' cmbCustomerName is being filled do not trigger reloads.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Filled once from the server by oeAttributesDB; table 1 holds the ship methods (ShipMethodID,
    ''' ShipMethod, StdCharge) and backs cmbDefaultShipMethod.
    ''' </summary>
    Private dsoeAttributesCache As New DataSet
    Public dsValueRanges As New DataSet
    ' Indexs for printing pages 
    Private lp As Integer 'parameters for printing pages
    Private pc As Integer
    ''' <summary>
    ''' Quotation index from load_quote_index; row i corresponds to item i of cmbCustomerName.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Set by the caller before the window loads; the matching index row is preselected, or the
    ''' first row if none matches.
    ''' </summary>
    Public QuotationID As Integer
    ''' <summary>
    ''' Account number of a customer created through btnCustomerAttributes_Click, offered as the
    ''' default account when copying the quote; 0 until one is created.
    ''' </summary>
    Private accIDNew As Integer
#End Region

#Region " Properties "
    ''' <summary>
    ''' Value passed with the user ID on every server call; Page_Loaded already uses it, so it must
    ''' be set before the window loads.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
#End Region

#Region " Constructor "
    Public Sub New()
        InitializeComponent()

        ' Add any initialization after theInitializeComponent() call.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

    End Sub
#End Region

#Region " Loadings "
    ''' <summary>
    ''' Order matters: the ship method list must be bound before readIndexDetails sets its
    ''' SelectedValue, and the index must be loaded before fields and lines can be read from the
    ''' selected row.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()
        dgvQuoteDetails_Style()
        loadoeAttributes()
        nc_load_quote_index()
        readIndexDetails()
        loadQuotationItems()
        ' From here on cmbCustomerName_SelectionChanged reloads details and lines for each new
        ' selection.
        lf = 1 ' load complete

    End Sub

    Private Sub statBarSettings()

        Try

        Catch Exp As Exception
            Dim strMessage As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try
    End Sub

#End Region

#Region " Help File "
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        getHelpFile()

    End Sub

    Private Sub getHelpFile()

        Try
            ' When the window is hosted in a navigation host the manual opens inside it; otherwise
            ' the URL is handed to the shell to open with its default handler.
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            If ns IsNot Nothing Then
                ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
            Else
                System.Diagnostics.Process.Start(My.Settings.manualURL)
            End If

        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try

    End Sub
#End Region

#Region " OK "
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting DialogResult closes the window and returns True to the ShowDialog caller.
        Me.DialogResult = True
    End Sub
#End Region

#Region " Printing "
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        stdprint()

    End Sub

#Region " dgvPreview Print "
    Private Sub stdprint()
        dgvPreviewPrint()
    End Sub
    ''' <summary>
    ''' Sets up a landscape print job whose pages are drawn by dgvPreviewPrint_PrintPage; the row
    ''' and page counters are reset only when the user confirms the dialog, so each job starts at
    ''' the first row and page 1.
    ''' </summary>
    Private Sub dgvPreviewPrint()
        ' Printing entire datatable from the Data Grid View 

        Dim pdPrintPage As New PrintDocument
        pdPrintPage.DefaultPageSettings.Landscape = True
        pdPrintPage.DocumentName = Me.Title
        AddHandler pdPrintPage.PrintPage, New PrintPageEventHandler(AddressOf dgvPreviewPrint_PrintPage)

        Dim PrintDlg As New PrintDialog
        PrintDlg.Document = pdPrintPage
        Dim DialogResult As DialogResult = PrintDlg.ShowDialog()
        If (DialogResult = Windows.Forms.DialogResult.OK) Then
            lp = 0
            pc = 0
            ' Print raises PrintPage once per page until the handler sets HasMorePages to False.
            pdPrintPage.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one page: a header block, the visible column headers, as many rows as fit starting at
    ''' row lp, and a footer with page number, print time and user. Later pages continue from lp
    ''' through HasMorePages.
    ''' </summary>
    Private Sub dgvPreviewPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            ' define font set

            Dim fontTitle As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim fontSubTitle As New Font("Arial", 10)
            Dim fontColHdr As New Font("Arial", 7)
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            Dim lineHeightColHdr As Single = fontColHdr.GetHeight(e.Graphics)
            Dim lineHeightSubTitle As Single = fontSubTitle.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, fontTitle, Brushes.Black, leftMargin, topMargin)
            ' Leaves two sub-title line heights of space under the title.
            topMargin += lineHeightSubTitle
            topMargin += lineHeightSubTitle

            e.Graphics.DrawString(Me.Title.ToString, fontSubTitle, Brushes.Black, leftMargin, topMargin)
            topMargin += lineHeightSubTitle
            topMargin += lineHeightColHdr
            e.Graphics.DrawString("Customer: " + cmbCustomerName.Text, fontColHdr, Brushes.Black, leftMargin, topMargin)
            topMargin += lineHeightSubTitle

            ' Prints the status label text, which loadQuotationItems fills with the quote summary.
            e.Graphics.DrawString("status:  " + lblStatus.Text, fontColHdr, Brushes.Black, leftMargin, topMargin)
            topMargin += lineHeightSubTitle

            Dim ptTop As New Point(e.MarginBounds.Left, topMargin)
            Dim ptBottom As New Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Pens.Black, ptTop, ptBottom)
            topMargin += lineHeightColHdr

            Dim colCount As Integer
            Dim i As Integer
            Dim colWidth As Integer

            ' Visible columns share the printable width equally; hidden columns take no space.
            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    colCount = colCount + 1
                End If
            Next

            colWidth = (e.MarginBounds.Right - e.MarginBounds.Left)
            ' Example: 900 units of printable width and 6 visible columns give 150 per column.
            ' With no visible column the division by zero cannot be stored in an Integer, and the
            ' Catch logs the error.
            colWidth = colWidth / colCount

            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    e.Graphics.DrawString(dgvPreview.Columns(i).HeaderText.ToString, fontColHdr, Brushes.Black, leftMargin, topMargin)
                    leftMargin += colWidth
                End If
            Next

            topMargin += lineHeightSubTitle ' print column headers
            leftMargin = e.MarginBounds.Left

            Dim sf As New StringFormat

            ' get the number of rows that will fit on this page
            Dim numDatarows As Single = CInt(((e.MarginBounds.Bottom - 25) - topMargin) _
                                            / (lineHeightColHdr + lineHeightColHdr))

            ' Each row takes two column-header line heights, and 25 units are kept clear above the
            ' bottom margin for the footer; CInt rounds, so e.g. (750 - 25 - 200) / 22 = 23.9
            ' allows 24 rows.
            Dim numCurRowsOnPage As Integer = 0

            'Print Rows
            While numCurRowsOnPage < numDatarows

                ' lp equals the row count once the last row has been drawn, on this or an earlier
                ' page.
                If lp = dgvPreview.Rows.Count Then
                    Exit While 'all rows have been printed
                End If

                For i = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(i).Visible Then

                        ' Each cell is clipped to its column width and one line height.
                        Dim rectstring As New RectangleF(leftMargin, topMargin, colWidth, lineHeightColHdr)

                        'display the cell string only if it will fit.
                        If i < dgvPreview.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            'leave the last column alone to avoid confusion BUT,
                            ' if last col text is longer than col width - it will be truncated
                            sf.Trimming = StringTrimming.None
                        End If
                        ' Date cells are reparsed from their formatted text and printed as short
                        ' dates; empty dates and all other types print their grid-formatted text,
                        ' so UnitPrice keeps its N2 format on paper.
                        If dgvPreview.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString()).ToShortDateString, fontColHdr, Brushes.Black, rectstring, sf)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString(), fontColHdr, Brushes.Black, rectstring, sf)
                        End If
                        leftMargin += colWidth

                    End If

                Next

                ' Advances by two line heights, matching the spacing assumed when numDatarows was
                ' computed.
                topMargin += lineHeightColHdr
                topMargin += lineHeightColHdr

                leftMargin = e.MarginBounds.Left

                numCurRowsOnPage += 1
                lp += 1

            End While

            ' When rows remain, PrintPage is called again for a new page, continuing from lp.
            If lp < dgvPreview.Rows.Count Then ' See if more rows exist
                e.HasMorePages = True

            Else
                e.HasMorePages = False

            End If
            'Print footer
            Dim footerY As Integer = e.MarginBounds.Bottom - 15

            Dim ptTo As New Point(e.MarginBounds.Left, footerY)
            Dim ptFrom As New Point(e.MarginBounds.Right, footerY)
            e.Graphics.DrawLine(Pens.Black, ptTo, ptFrom)

            ' pc is incremented before drawing, so the first page shows 1.
            pc += 1
            ' Page number and print details sit at the bottom margin edge, below the footer rule
            ' drawn at Bottom - 15.
            e.Graphics.DrawString("Page: " + pc.ToString, fontColHdr, _
                                        Brushes.Black, _
                                        e.MarginBounds.Right - 50, _
                                        e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, fontColHdr, Brushes.Black, _
                                        e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            fontTitle.Dispose()
            fontSubTitle.Dispose()
            fontColHdr.Dispose()

        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try

    End Sub
#End Region

#End Region

#Region " Excel "
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        stdexcel()

    End Sub

    ''' <summary>
    ''' Exports the DataTable the grid is bound to, which is dtItems after a load.
    ''' </summary>
    Private Sub stdexcel()
        Dim iExcel As New pmsPrintFunctions.ExcelPrintData
        iExcel.CopyToExcel(DirectCast(dgvPreview.DataSource, DataTable), "")

    End Sub

#End Region

#Region " Load OE Attributes "
    ''' <summary>
    ''' Fetches the OE attribute set only when the cache has no tables, so repeated calls reuse the
    ''' first result; DataSet.Copy keeps a local copy of what the server returned.
    ''' </summary>
    Private Sub oeAttributesDB()
        If dsoeAttributesCache.Tables.Count = 0 Then

            Dim PMS As rem_gen.Iadministration = DirectCast(Activator.GetObject( _
                                                                            GetType(rem_gen.Iadministration), locationURI), _
                                                                            rem_gen.Iadministration)
            dsoeAttributesCache = PMS.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If
    End Sub

    ''' <summary>
    ''' activities to perform after the data is loaded
    ''' </summary>
    Private Sub loadoeAttributes()
        Try
            oeAttributesDB()

            ' SelectedValue maps to ShipMethodID and the display text to ShipMethod; because the
            ' view is the table's default view, an item's index matches its row in Tables(1),
            ' which btnQuotePDF_Click relies on.
            cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView

        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable load oe attributes "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try
    End Sub
#End Region

#Region "     Load Quote Index"
    ''' <summary>
    ''' Loads the quotation index and fills cmbCustomerName with one "ID - Customer" entry per row,
    ''' in row order, keeping combo index and row index aligned.
    ''' </summary>
    Private Sub nc_load_quote_index()
        Try
        Dim PMS As rem_gen.IorderEntry = DirectCast(Activator.GetObject( _
                                                                            GetType(rem_gen.IorderEntry), locationURI), _
                                                                            rem_gen.IorderEntry)
        Dim dtsPara As New rem_gen.dtDSParameters
        dtsPara.Date1 = Now
        dtsPara.Date2 = Now

        dtIndex = PMS.load_quote_index(dtsPara, 99, 2, 0, My.Settings.UserID, m_UserS).Copy
        Dim selPoint As Integer = 0
        ' selPoint keeps the last row whose QuotationID matches; with no match the first row is
        ' selected.
        For i As Integer = 0 To dtIndex.Rows.Count - 1
            If QuotationID = dtIndex.Rows(i)("QuotationID") Then
                selPoint = i
            End If
            cmbCustomerName.Items.Add(dtIndex.Rows(i)("QuotationID").ToString + " - " + dtIndex.Rows(i)("Customer"))
        Next
        ' Selecting raises SelectionChanged, but lf is still 0 during loading, so the handler
        ' returns and Page_Loaded reads the details itself.
        cmbCustomerName.SelectedIndex = selPoint
        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to load quotation index "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try
    End Sub
#End Region

#Region "  dgv Quote Item Details "
    ''' <summary>
    ''' Configures the WinForms grid as read-only with full-row selection and six columns bound by
    ''' DataPropertyName to dtItems; with AutoGenerateColumns False, other columns of the bound
    ''' table are not shown.
    ''' </summary>
    Private Sub dgvQuoteDetails_Style()
        With dgvPreview
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black

            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            .AutoGenerateColumns = False

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim SKU As New DataGridViewTextBoxColumn
            SKU.DataPropertyName = "ItemNumber"
            SKU.HeaderText = "ItemNumber"
            SKU.Width = 150
            .Columns.Add(SKU)

            Dim Description As New DataGridViewTextBoxColumn
            Description.DataPropertyName = "Description"
            Description.HeaderText = "Description"
            Description.Width = 285
            .Columns.Add(Description)

            Dim OrderQty As New DataGridViewTextBoxColumn
            OrderQty.DataPropertyName = "OrderQty"
            OrderQty.HeaderText = "Qty"
            OrderQty.Width = 70
            .Columns.Add(OrderQty)

            Dim UnitPrice As New DataGridViewTextBoxColumn
            UnitPrice.DataPropertyName = "UnitPrice"
            UnitPrice.HeaderText = "UnitPrice"
            ' N2 formatting applies on screen and in printing, since the print code draws
            ' FormattedValue.
            UnitPrice.DefaultCellStyle.Format = "N2"
            UnitPrice.Width = 85
            .Columns.Add(UnitPrice)

            Dim StockUnitQty As New DataGridViewTextBoxColumn
            StockUnitQty.DataPropertyName = "UnitQty"
            StockUnitQty.HeaderText = "Unit Qty"
            StockUnitQty.Width = 75
            .Columns.Add(StockUnitQty)

            Dim StockUnitDesc As New DataGridViewTextBoxColumn
            StockUnitDesc.DataPropertyName = "UnitDescription"
            StockUnitDesc.HeaderText = "Unit Description"
            StockUnitDesc.Width = 158
            .Columns.Add(StockUnitDesc)

        End With

    End Sub
#End Region

#Region " Load Transaction "
    ''' <summary>
    ''' Reloads the lines of the selected quotation and writes a summary to lblStatus; exits without
    ''' a message when the index is empty or nothing is selected.
    ''' </summary>
    Private Sub loadQuotationItems()
        Try
            'refresh dtItems 
            dtItems.Clear()

            ' dtItems was cleared first and the grid is still bound to that same instance, so an
            ' early exit leaves the grid empty instead of showing the previous quote.
            If dtIndex.Rows.Count = 0 Then
                Exit Sub
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim PMS As rem_gen.IorderEntry = DirectCast(Activator.GetObject( _
                                                            GetType(rem_gen.IorderEntry), locationURI), _
                                                            rem_gen.IorderEntry)
            ' load the quotation items 
            Dim intReportType As Integer = 2
            Dim custIndex As Integer = cmbCustomerName.SelectedIndex
            If custIndex < 0 Then
                Exit Sub
            End If
            ' Replaces dtItems with a copy of the server result; the grid keeps showing the old,
            ' cleared table until DataSource is reassigned below.
            dtItems = PMS.load_quote_items(dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID"), intReportType, My.Settings.UserID, m_UserS).Copy()
            ' Apply Discount 
            Dim TV As Decimal = netValue()
            Dim Discount As Decimal = dtIndex.Rows(cmbCustomerName.SelectedIndex)("Discount")
            ' Net value less the quote's percentage discount, e.g. a net of 200.00 with Discount
            ' 10 gives 200 - 20 = 180.00.
            TV = TV - (TV * Discount) / 100.0
            ' Marks these two columns hidden in the table's schema; the grid already omits them
            ' because it shows only its own six columns.
            dtItems.Columns("OrderTypeID").ColumnMapping = MappingType.Hidden
            dtItems.Columns("ItemDiscount").ColumnMapping = MappingType.Hidden
            'display status of datatble and the Data grid view
            If dtItems.Rows.Count > 0 Then

                lblStatus.Text = "Customer " + dtIndex.Rows(custIndex)("Customer") + " quote: " + dtIndex.Rows(custIndex)("QuotationID").ToString _
                             + " - Items: " _
                             + dtItems.Rows.Count.ToString + "   Discount (%): " + Discount.ToString("N2") _
                             + "    Value: " + My.Settings.CurrencySymbol + " " + TV.ToString("N2") _
                             + "    Created: " + Date.Parse(dtIndex.Rows(cmbCustomerName.SelectedIndex)("DateRaised")).ToShortDateString()
            ElseIf dtItems.Rows.Count = 0 Then
                lblStatus.Text = "Items: " + dtItems.Rows.Count.ToString
            End If

            ' Rebinding is needed because dtItems now refers to a new table.
            dgvPreview.DataSource = dtItems  ' bind loaded datatable to DataGridView
            Exit Sub
        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to load quotation details. "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try
    End Sub
#End Region

#Region " Net Value "
    ''' <summary>
    ''' Sums OrderQty × UnitPrice over dtItems with late-bound multiplication, e.g. 2 × 15.50 + 1 ×
    ''' 9.00 = 40.00; an empty table gives 0. It uses the prices now in dtItems, so after currCheck
    ''' it returns converted values.
    ''' </summary>
    Private Function netValue() As Decimal
        Dim netSales As Decimal
        For r As Integer = 0 To dtItems.Rows.Count - 1
            netSales = netSales + (dtItems.Rows(r)("OrderQty") * dtItems.Rows(r)("UnitPrice"))
        Next
        Return netSales
    End Function
#End Region

#Region " Read Quote Details and refresh gui "
    Private Sub cmbCustomerName_SelectionChanged(ByVal sender As System.Object, _
                                                ByVal e As System.Windows.RoutedEventArgs)
        ' Ignored until the initial load has finished.
        If lf = 0 Then
            Exit Sub
        End If
        readIndexDetails()
        loadQuotationItems()
        ' Marks the routed event handled so it does not travel further up the element tree.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Copies contact, address and ship method of the selected index row into the form fields; does
    ''' nothing when no entry is selected.
    ''' </summary>
    Private Sub readIndexDetails()
        'read available customer information
        Dim quoIndex As Integer = cmbCustomerName.SelectedIndex
        If quoIndex < 0 Then
            Exit Sub
        End If
        txtContact.Text = dtIndex.Rows(quoIndex)("Contact")
        txteMail.Text = dtIndex.Rows(quoIndex)("eMail")
        txtTelNo.Text = dtIndex.Rows(quoIndex)("telNo")
        txtAddLine1.Text = dtIndex.Rows(quoIndex)("AddLine1")
        txtAddLine2.Text = dtIndex.Rows(quoIndex)("AddLine2")
        txtAddLine3.Text = dtIndex.Rows(quoIndex)("AddLine3")
        txtPostCode.Text = dtIndex.Rows(quoIndex)("AddPostCode")
        txtCountry.Text = dtIndex.Rows(quoIndex)("AddCountry")
        ' Selects the ship method by ShipMethodID through the SelectedValuePath set in
        ' loadoeAttributes.
        cmbDefaultShipMethod.SelectedValue = dtIndex.Rows(quoIndex)("ShipMethodID")
    End Sub
#End Region

#Region " Update Last Contacted "
    ''' <summary>
    ''' Records a contact on the server for the selected quote, keeping its current StatusID, then
    ''' stamps today's date into the cached index row so the local copy matches without a reload.
    ''' </summary>
    Private Sub btnUpdateLastContacted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If dtIndex.Rows.Count = 0 Then
                Exit Sub
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim PMS As rem_gen.IorderEntry = DirectCast(Activator.GetObject( _
                                                            GetType(rem_gen.IorderEntry), locationURI), _
                                                            rem_gen.IorderEntry)
            PMS.updateQuoteStatusNC(dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID"), dtIndex.Rows(cmbCustomerName.SelectedIndex)("StatusID"), Now, 1, My.Settings.UserID, m_UserS)
            dtIndex.Rows(cmbCustomerName.SelectedIndex)("LastContacted") = Now.ToShortDateString
            readIndexDetails()
            lblStatus.Text = "Quotation ID  " + dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID").ToString + " updated"
            Exit Sub
        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to update last contacted "
            ' Inner exception details are put ahead of the message when present.
            Dim strInner As String = If(Exp.InnerException Is Nothing, "", Exp.InnerException.ToString)
            ErrorMsgWrite.WriteMsg(strMessage, strInner + ", " + Exp.Message, True)
        End Try
    End Sub
#End Region

#Region " Delete Quotation "
    ''' <summary>
    ''' Asks for confirmation, then sends the status update with values 0 and 99 for the selected
    ''' quote.
    ''' </summary>
    Private Sub btnDeleteQuote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Answer As String
        Answer = MsgBox("Delete Quotation", MsgBoxStyle.OkCancel, Me.Title)
        If Answer = MsgBoxResult.Ok Then
            Try
                If dtIndex.Rows.Count = 0 Then
                    Exit Sub
                End If
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                Dim PMS As rem_gen.IorderEntry = DirectCast(Activator.GetObject( _
                                                                GetType(rem_gen.IorderEntry), locationURI), _
                                                                rem_gen.IorderEntry)

                PMS.updateQuoteStatusNC(dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID"), 0, Now, 99, My.Settings.UserID, m_UserS)
                ' The ID is saved before the cached row's QuotationID is set to 0; after that the
                ' reload asks the server for quotation 0, and any later action on this entry uses
                ' 0.
                Dim quotationIDx As Integer = dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID")
                dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID") = 0
                loadQuotationItems()
                lblStatus.Text = "Quotation ID  " + quotationIDx.ToString + " deleted"
            Catch Exp As Exception
                Dim strMessage As String = Me.Title + " , Error  - unable to delete quotation "
                ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
            End Try
        End If
    End Sub
#End Region


#Region " Add Quotation To Customer "
    ''' <summary>
    ''' Copies the current quote to an account as a new quotation: reload lines, set each line's
    ''' ItemDiscount, let the user pick an account and rate, convert prices, insert, then send the
    ''' source quote the same status values used by delete.
    ''' </summary>
    Private Sub btnAddToCustomer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Reload the lines so prices start from the stored values on every run.
        loadQuotationItems()
        ' Add discount
        Using dlg As New frmSelectCustGLAccountDialog
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        ' Prefills the account with one created via btnCustomerAttributes_Click, or 0 when none
        ' was.
        dlg.cmbAccountID.Text = accIDNew.ToString

        For i As Integer = 0 To dtItems.Rows.Count - 1
            ' Every line gets the quote-level discount percentage; AcceptChanges then marks the
            ' rows unchanged with these values.
            dtItems.Rows(i)("ItemDiscount") = dtIndex.Rows(cmbCustomerName.SelectedIndex)("Discount")
        Next
        dtItems.AcceptChanges()
        dlg.ShowDialog()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            ' A cancel flag set by the dialog stops the copy even after OK; leaving the Using
            ' block still disposes the dialog.
            If dlg.cancel Then
                Exit Sub
            End If
            'adjust currency for all items
            currCheck(dlg.ConversionRate)

            'update dtItems with 
            ' set account to the  dlg.AccountID  transaction number 0 for new transaction 
            ' and the relevant sequence number
            ' Save details to the active work shop 

            If Not saveQuotation(dlg.AccountID) Then
                ' A failed or skipped save stops here, so the source quote keeps its status.
                Exit Sub
            End If

            lblStatus.Text = "Quotation ID  " + dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID").ToString + " copied to Customer: " + dlg.AccountName
            'update status to deleted?
            Dim PMS As rem_gen.IorderEntry = DirectCast(Activator.GetObject( _
                                                            GetType(rem_gen.IorderEntry), locationURI), _
                                                            rem_gen.IorderEntry)

            ' The status update has its own Try: if it fails, the new quotation is already saved
            ' and only the error is logged.
            Try
                PMS.updateQuoteStatusNC(dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID"), 0, Now, 99, My.Settings.UserID, m_UserS)
            Catch Exp As Exception
                Dim strMessage As String = Me.Title + " , Error  - unable to update quotation status "
                ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
            End Try

        End If
        End Using
    End Sub

    ''' <summary>
    ''' Sends dtItems as a new quotation for AccountID with the selected ship method and the source
    ''' QuotationID; returns False when AccountID is 0 (Nothing for an Integer) or the server call
    ''' throws, True otherwise.
    ''' </summary>
    Private Function saveQuotation(ByVal AccountID As Integer) As Boolean
        If AccountID = Nothing Then
            Exit Function
        End If
        Try
            Dim PMS As rem_gen.IorderEntry = DirectCast(Activator.GetObject( _
                                                                GetType(rem_gen.IorderEntry), locationURI), _
                                                                rem_gen.IorderEntry)
            ' insert new quotation
            PMS.insertQuotation(dtItems, AccountID, cmbDefaultShipMethod.SelectedValue, 0, _
                                dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID"), "New Customer Quote", 1, My.Settings.UserID, m_UserS)

        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to save Quotation details. "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Converts prices in dtItems in place. The grid shows the converted prices afterwards. Add
    ''' To Customer reloads the stored lines first, so each run converts the stored prices.
    ''' </summary>
    Private Sub currCheck(ByVal conversionRate As Decimal)
        For r As Integer = 0 To dtItems.Rows.Count - 1
            ' Rounds each converted price to 2 decimals with Decimal.Round's default banker's
            ' rounding, e.g. 10.00 × 1.175 = 11.75, and 2.345 rounds to 2.34.
            dtItems.Rows(r)("UnitPrice") = Decimal.Round(dtItems.Rows(r)("UnitPrice") * conversionRate, 2)
        Next
        dtItems.AcceptChanges()
    End Sub
#End Region

#Region " Update Customer Details "
    ''' <summary>
    ''' Opens the customer attribute dialog prefilled for a new customer from the selected quote
    ''' (name, ship method, discount, empty tax data, credit limit 0.0) with a copy of the attribute
    ''' cache.
    ''' </summary>
    Private Sub btnCustomerAttributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim quoIndex As Integer = cmbCustomerName.SelectedIndex

        Dim dlgA As New cu_admin_attribute_dlg_win()
        dlgA.UserS = m_UserS
        dlgA.AccountID = 0
        dlgA.txtNewCustomerName.Text = dtIndex.Rows(quoIndex)("Customer")
        dlgA.strTypeID = " "
        dlgA.strRegionID = " "
        dlgA.Title = "New Customer Entry: "
        dlgA.sep1.Visibility = System.Windows.Visibility.Hidden
        dlgA.btnUpdateDetails.Visibility = System.Windows.Visibility.Hidden

        dlgA.intShipMethodID = cmbDefaultShipMethod.SelectedValue
        dlgA.strStatusID = "New"
        dlgA.txtTaxNo.Text = ""
        dlgA.intTaxCodeID = 0
        dlgA.txtDiscount.Text = dtIndex.Rows(quoIndex)("Discount")
        dlgA.txtCreditLimit.Text = "0.0"
        dlgA.dsoeAttributesCache = dsoeAttributesCache.Copy

        dlgA.ShowDialog()

        If dlgA.DialogResult = True Then
            ' Only a positive new account number counts as created; it is kept in accIDNew, and
            ' the form's address fields are saved against it.
            If dlgA.AccountIDNew > 0 Then
                accIDNew = dlgA.AccountIDNew

                lblStatus.Text = "New Customer " + dtIndex.Rows(quoIndex)("Customer") + " added with Customer Account No: " + accIDNew.ToString

                insertNewAddress(accIDNew)
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Stores the address and contact text currently in the form fields for AccountID.
    ''' </summary>
    Private Sub insertNewAddress(ByVal AccountID As Integer) 'save address
        Dim AddressDB As New Addresses()

        Dim eMail As Integer = AddressDB.insertAddressDetails(3, AccountID, 3, _
                                                       txtAddLine1.Text, txtAddLine2.Text, txtAddLine3.Text, _
                                                       txtPostCode.Text, txtCountry.Text, txtTelNo.Text, txteMail.Text, _
                                                       "", txtContact.Text, My.Settings.UserID, m_UserS)
    End Sub

    ''' <summary>
    ''' Passes customer, contact, totals and a copy of the lines to the quote PDF dialog; a selected
    ''' ship method is needed because its row in Tables(1) supplies the shipping charge.
    ''' </summary>
    Private Sub btnQuotePDF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Add discount
        Dim Discount As Decimal = dtIndex.Rows(cmbCustomerName.SelectedIndex)("Discount")
        Dim dlg As New frmMasQuotePDFDLG
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.nc_CustName = dtIndex.Rows(cmbCustomerName.SelectedIndex)("Customer")
        ' nc_Discount receives the discount amount, not the percentage.
        dlg.nc_Discount = netValue() * Discount / 100.0
        dlg.nc_Contact = txtContact.Text
        dlg.nc_Tel = txtTelNo.Text
        dlg.nc_Email = txteMail.Text
        dlg.nc_AddLine1 = txtAddLine1.Text
        dlg.nc_AddLine2 = txtAddLine2.Text
        dlg.nc_AddLine3 = txtAddLine3.Text
        dlg.nc_AddPostCode = txtPostCode.Text
        dlg.nc_AddCountry = txtCountry.Text
        ' Total = net - discount + shipping, e.g. 200.00 - 20.00 + 7.50 = 187.50; the ship method
        ' index equals its row in Tables(1) because the combo box shows that table's view.
        dlg.nc_tV = netValue() - (netValue() * Discount / 100.0) + dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("StdCharge")

        dlg.nc_shipCharge = dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("StdCharge")

        dlg.nc_discountpercentage = Discount

        dlg.nc_ShipMethod = dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("ShipMethod")
        dlg.nc_CustQuote = True
        dlg.cmbLoc.Visible = False
        dlg.lblSelectLoc.Visible = False
        dlg.QuotationID = dtIndex.Rows(cmbCustomerName.SelectedIndex)("QuotationID")
        dlg.dtOrderLines = dtItems.Copy
        dlg.ShowDialog()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Looks up the standard charge of a ship method as text in "####.00" format, loading the
    ''' attribute cache first if it is empty; e.g. StdCharge 12.5 gives "12.50".
    ''' </summary>
    Private Function oeAttributesDB(ByVal ShipMethodID As Integer) As String
        Try

            Dim strStdCharge As String
            Dim strMessage As String = ""

            If dsoeAttributesCache.Tables.Count = 0 Then

                Dim PMS As rem_gen.Iadministration = DirectCast(Activator.GetObject( _
                                                                                GetType(rem_gen.Iadministration), locationURI), _
                                                                                rem_gen.Iadministration)
                dsoeAttributesCache = PMS.oeAttributesload(My.Settings.UserID, m_UserS).Copy
            End If

            Dim curRow As Integer

            For curRow = 0 To dsoeAttributesCache.Tables(1).Rows.Count - 1
                If ShipMethodID = dsoeAttributesCache.Tables(1).Rows(curRow)("ShipMethodID") Then
                    Exit For
                End If

            Next

            ' When no row matches, the loop leaves curRow equal to the row count, so a zero charge
            ' is returned in the same format.
            If curRow = dsoeAttributesCache.Tables(1).Rows.Count Then
                strStdCharge = Format(0.0, "####.00")
                Return strStdCharge
            End If

            strStdCharge = Format(dsoeAttributesCache.Tables(1).Rows(curRow)("StdCharge"), "####.00")

            Return strStdCharge

        Catch Exp As Exception
            Dim strMessage As String = Me.Title + " , Error  - unable to get shipping charge "
            ErrorMsgWrite.WriteMsg(strMessage, Exp.Message, True)
        End Try
        ' Reached only after an exception, which has already been logged.
        Return ""
    End Function

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

End Class
