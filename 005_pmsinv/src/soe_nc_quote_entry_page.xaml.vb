' Builds a customer quotation from a list of item lines and saves it through remote services
' reached by .NET remoting at locationURI. A quotation picked from a remote index fills in
' contact, address and ship method. Lines are added by typing or picking an item number, from
' search dialogs, or by CSV import, and are priced against a per-item price list shown in
' dgPriceDetails. The lines are kept in dtLines, which is bound to dgvPreview, and each change
' recomputes discount, net, shipping and total on lblStatus. Page_Loaded builds the table columns
' before readData restores the lines saved to XML by Page_UnLoaded, and it sets lf to 1 only after
' the combos are filled. Saving gets a new QuotationID first, and the PDF dialog refuses to run
' while that ID is 0.
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Printing 'for print document
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports Microsoft.Win32
Imports SharedFunctions
Imports rem_gen
Imports pmsPrintFunctions

Public Class soe_nc_quote_entry_page
    ''' <summary>
    ''' Session value set through the UserS property and passed with My.Settings.UserID to every
    ''' remote call, so it must be assigned before the page loads.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' Holds the quote lines in the grid. Its columns are added by tableSchemas, it is bound to
    ''' dgvPreview, it is restored by readData and written by saveData, and it is sent whole to the
    ''' server when the quotation is saved.
    ''' </summary>
    Dim dtLines As New DataTable("Preview")
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + _
        My.Settings.ConnectServer.ToString + ":" + _
        My.Settings.ConnectPort.ToString + "/SrvMgr"

    ''' <summary>
    ''' Write-only, so the page only receives the session value and never hands it back out.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The load order matters: attributes must be cached before the ship-method combo is bound,
    ''' tableSchemas must add the columns before readData loads XML into them, and lf is set to 1
    ''' only after nc_load_quote_index has chosen a quotation.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim key As RegistryKey
            Try
                ' The default is written before the registry is read, so a missing key or a failed
                ' read leaves "0.00" in place. A stored value replaces it.
                txtDiscount.Text = "0.00"
                ' The key is opened read-only under the current user and named after the page.
                ' saveIndexes creates it and writes to it.
                key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not key Is Nothing Then
                    txtDiscount.Text = key.GetValue("discount", "0")
                    key.Close()
                End If
            Catch ex As Exception
            End Try
            statBarSettings()
            loadoeAttributes()
            loadItemHistory()
            tableSchemas()
            ' This selects a customer entry while lf is still 0, so
            ' cmbCustomerName_SelectionChanged exits at once and the address fields are not filled
            ' from this first selection.
            nc_load_quote_index()
            ' From here on, handlers that check lf (customer selection, tab selection, loadPage)
            ' do their work.
            lf = 1
            ' Restores lines saved by saveData. This must follow tableSchemas, because the grid
            ' columns and dtLines columns are created there.
            readData()
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strS As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub


    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' display connection details to database
        Dim dlg As New frmAdmin()
        ' The dialog is modal, and the page does not act on its result, so it serves only to view
        ' or change connection details.
        Dim result As DialogResult = dlg.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' close page - return to pick list
        Try
            ' Returns to the previous page in the navigation journal when there is one. Otherwise
            ' it goes to HomePage.xaml, given as a URI relative to the application.
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim NewPage As New Uri("HomePage.xaml", UriKind.Relative)
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(NewPage)
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ends the whole application rather than navigating away from the page.
        Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'display html help file in default browser
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New frmAbout()
        dlg.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        'display html help file in default browser
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Navigates the frame that hosts this page to the manual's address from settings. A malformed
    ''' address throws in the Uri constructor and is reported through ErrorMsgWrite.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim NewPage As New Uri(My.Settings.manualURL)
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ' This matches the NavigationService.Navigate(Uri, Object, Boolean) overload, so
            ' UriKind.Absolute arrives as navigation state and True asks for the external content
            ' to be sandboxed.
            ns.Navigate(NewPage, UriKind.Absolute, True)
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Same return-or-home navigation as mnuClose_Click.
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim NewPage As New Uri("HomePage.xaml", UriKind.Relative)
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(NewPage)
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' The file sits beside the executable and is named after the page. ReadXml appends the saved
    ''' rows to dtLines, using the schema that saveData writes.
    ''' </summary>
    Private Sub readData()
        ' retrieve saved data - usually used   to trap data in case of app or excel error
        Try
            If My.Computer.FileSystem.FileExists _
            (My.Application.Info.DirectoryPath + "\" + Me.Name + ".xml") Then
                dtLines.ReadXml(My.Application.Info.DirectoryPath + "\" + Me.Name + ".xml")
                ' Refreshes the "Row x of n" label, because restored rows change the count.
                setLineEditTextPositions()
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title + ", Error  - unable to read saved preview file"
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the item combo with item numbers, one per line, from the history file that saveIndexes
    ''' writes. A missing file throws, and that is passed to ErrorMsgWrite with False instead of
    ''' True.
    ''' </summary>
    Private Sub loadItemHistory()
        ' load dropdown box with last book status entries not saved by user
        Dim sFileName As String
        Dim sr As IO.StreamReader
        Try
            sFileName = My.Application.Info.DirectoryPath + "\" + Me.Name + "_items_index99.txt"
            ' The True argument lets StreamReader detect the file encoding from a byte order mark.
            sr = New IO.StreamReader(sFileName, True)
            ' Peek returns -1 at end of file, so each remaining line becomes one combo entry.
            Do While sr.Peek <> -1
                cmbNewItem.Items.Add(sr.ReadLine)
            Loop
            sr.Close()
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, False)
        End Try

    End Sub


    ' load saved oe attributes  - created in adin soe settings

    Private dsoeAttributesCache As New DataSet
    ''' <summary>
    ''' Gate flag: 0 while the page is loading or while verifyandLoad shows its search dialog, and 1
    ''' otherwise. Handlers that check it exit while it is 0.
    ''' </summary>
    Dim lf As Integer
    Private dtContracts As New DataTable

    ''' <summary>
    ''' Fetches the order-entry attributes DataSet once for each page instance. A cache that already
    ''' has tables skips the remote call, and Copy keeps a local DataSet detached from the remoting
    ''' result.
    ''' </summary>
    Private Sub oeAttributesDB()
        ' load table values  from db updated as required in admin soe attributes form
        If dsoeAttributesCache.Tables.Count = 0 Then 'check to see if cache loaded 
            Dim sm As Iadministration
            sm = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = sm.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If
    End Sub

    ''' <summary>
    ''' Binds the ship-method combo to the cached attributes, then restores the last chosen method
    ''' from the registry. A failed registry read is ignored, and a failed attribute load is
    ''' reported.
    ''' </summary>
    Private Sub loadoeAttributes()
        Try
            oeAttributesDB()

            '  load combo boxes with values - use cach ds tables to save hits on db - updated in adim soe form
            cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            ' Tables(1) is the ship-method list, with ShipMethodID, ShipMethod and StdCharge.
            ' findTotalValue and btnQuotePDF_Click read it by the combo's SelectedIndex, which
            ' relies on the unsorted DefaultView keeping the table's row order.
            cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView
            Try
                Dim key As RegistryKey
                key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not key Is Nothing Then
                    ' Selects by ShipMethodID the value that saveIndexes stored under "sm". If no
                    ' key exists, the combo keeps its unselected state.
                    cmbDefaultShipMethod.SelectedValue = key.GetValue("sm", "0")
                    key.Close()
                End If

            Catch ex As Exception


            End Try
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable load oe attributes "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' The shipping charge depends on the selected method, so the total is recomputed whenever the
    ''' selection changes.
    ''' </summary>
    Private Sub cmbDefaultShipMethod_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        findTotalValue()
        e.Handled = True
    End Sub

#Region "quote entry Page"


    ''' <summary>
    ''' Adds the eight line columns and the grid columns bound to them. It must run once only,
    ''' because adding a column name that already exists throws. The column order matters, because
    ''' the CSV imports fill rows from positional arrays.
    ''' </summary>
    Private Sub tableSchemas()
        '  construct the tabes used to store  Preview  data
        dtLines.Columns.Add("PriceType", GetType(String))
        dtLines.Columns.Add("ItemNumber", GetType(String))
        dtLines.Columns.Add("Description", GetType(String))
        ' OrderQty and UnitPrice are stored as text. findTotalValue and the stock checks compare
        ' and multiply them through late-bound conversion.
        dtLines.Columns.Add("OrderQty", GetType(String))
        dtLines.Columns.Add("UnitPrice", GetType(String))
        dtLines.Columns.Add("UnitQty", GetType(Integer))
        dtLines.Columns.Add("UnitDescription", GetType(String))
        dtLines.Columns.Add("LeadTime", GetType(Integer))

        With dgvPreview
            ' Cells enter edit mode as soon as they receive focus, so Qty and UnitPrice can be
            ' typed into at once.
            .EditMode = DataGridViewEditMode.EditOnEnter
            Dim dgvC4Style As New DataGridViewCellStyle()    ' apply format to column
            dgvC4Style.Format = "N2"
            ' Full-row selection makes SelectedRows(0) the current line, and the navigation,
            ' pricing and removal handlers read the line from there.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Lines are added only through the page's own load and import paths, and removed only
            ' through btnRemovePreview_Click.
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            ' Only the columns added below appear in the grid. LeadTime is stored in dtLines but
            ' has no grid column.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            ' Create columns


            Dim nc3 As New DataGridViewTextBoxColumn  ' add text box column
            nc3.DataPropertyName = "PriceType"
            nc3.Name = "PriceType"
            nc3.HeaderText = "Price Type"
            nc3.FillWeight = 60

            .Columns.Add(nc3)

            Dim nc0 As New DataGridViewTextBoxColumn
            nc0.DataPropertyName = "ItemNumber"
            nc0.Name = "ItemNumber"
            nc0.HeaderText = "ItemNumber"
            ' Item number and description can't be edited in the grid. They come from item
            ' verification or the selection dialogs.
            nc0.ReadOnly = True
            .Columns.Add(nc0)

            Dim nc1 As New DataGridViewTextBoxColumn
            nc1.DataPropertyName = "Description"
            nc1.Name = "Description"
            nc1.HeaderText = "Description"
            nc1.FillWeight = 175
            nc1.ReadOnly = True
            .Columns.Add(nc1)

            Dim nc6 As New DataGridViewTextBoxColumn
            ' Editable, and checked in dgvPreview_CellValidating for a non-negative whole number
            ' and for available stock.
            nc6.DataPropertyName = "OrderQty"
            nc6.Name = "OrderQty"
            nc6.HeaderText = "Qty"
            nc6.FillWeight = 55
            .Columns.Add(nc6)


            Dim nc2 As New DataGridViewTextBoxColumn
            ' Editable, and checked in dgvPreview_CellValidating with verifyDecimal.
            nc2.DataPropertyName = "UnitPrice"
            nc2.Name = "UnitPrice"
            nc2.HeaderText = "UnitPrice"
            .Columns.Add(nc2)

            Dim nc4 As New DataGridViewTextBoxColumn
            nc4.DataPropertyName = "UnitQty"
            nc4.Name = "UnitQty"
            nc4.ReadOnly = True
            nc4.FillWeight = 55
            nc4.HeaderText = "Unit"
            .Columns.Add(nc4)


            Dim nc5 As New DataGridViewTextBoxColumn
            nc5.DataPropertyName = "UnitDescription"
            nc5.Name = "UnitDescription"
            nc5.HeaderText = "Unit Desc"
            nc5.FillWeight = 65
            .Columns.Add(nc5)

            ' Binding makes each grid row a view of a dtLines row, so removing a grid row deletes
            ' its data row and edits write straight into the table.
            .DataSource = dtLines

        End With


        setdgStyling()
    End Sub

    ''' <summary>
    ''' Styles the read-only price-list grid. Its caption is rewritten later by ContractTest and
    ''' matchPricing to report the item or the match result.
    ''' </summary>
    Private Sub setdgStyling()
        With dgPriceDetails
            .AlternatingBackColor = Color.AliceBlue
            .ReadOnly = True

            .CaptionForeColor = Color.DarkBlue
            .CaptionText = "Item sale prices"
            .BackgroundColor = SystemColors.Window  'background color when all rows expored
            .CaptionBackColor = Color.Silver
            .CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
            .HeaderForeColor = SystemColors.ControlText
            .AllowSorting = False
            .SelectionBackColor = Color.Blue
            .SelectionForeColor = Color.White
            .PreferredColumnWidth = 140
        End With
    End Sub


    ''' <summary>
    ''' Loads the quotation index from the server and lists each quotation as "ID - Customer".
    ''' Because the combo is filled in row order, a combo index is also a row index in dtIndex,
    ''' which cmbCustomerName_SelectionChanged relies on.
    ''' </summary>
    Private Sub nc_load_quote_index()
        Dim dtparameters As New dtDSParameters   ' form values passed as parameters in web service
        ' Both date parameters are set to the current moment. The numeric arguments 99, 2 and 0
        ' are passed to load_quote_index unchanged.
        dtparameters.Date1 = Now()
        dtparameters.Date2 = Now()

        Dim qt As IorderEntry
        qt = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)
        dtIndex = qt.load_quote_index(dtparameters, 99, 2, 0, My.Settings.UserID, m_UserS)

        Dim selectindex As Integer = 0
        For i = 0 To dtIndex.Rows.Count - 1 Step 1
            ' QuotationID is public, so a value set before load picks its entry. With no match,
            ' the first entry (index 0) is selected.
            If QuotationID = dtIndex.Rows(i)("QuotationID") Then
                selectindex = i
            End If
            cmbCustomerName.Items.Add(dtIndex.Rows(i)("QuotationID").ToString + " - " + dtIndex.Rows(i)("Customer"))
        Next i
        cmbCustomerName.SelectedIndex = selectindex

    End Sub


#End Region


    ''' <summary>
    ''' Rows of the quotation index in the same order as cmbCustomerName's entries, and read by
    ''' position in cmbCustomerName_SelectionChanged.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Copies the chosen quotation's contact, address and ship method into the entry fields. For
    ''' example, selecting entry 3 reads dtIndex.Rows(3).
    ''' </summary>
    Private Sub cmbCustomerName_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)


        If lf = 0 Then Exit Sub
        Dim iVal As Integer = cmbCustomerName.SelectedIndex
        If iVal < 0 Then Exit Sub
        txtContact.Text = dtIndex.Rows(iVal)("Contact")
        txteMail.Text = dtIndex.Rows(iVal)("eMail")
        txtTelNo.Text = dtIndex.Rows(iVal)("telNo")
        txtAddLine1.Text = dtIndex.Rows(iVal)("AddLine1")
        txtAddLine2.Text = dtIndex.Rows(iVal)("AddLine2")
        txtAddLine3.Text = dtIndex.Rows(iVal)("AddLine3")
        txtPostCode.Text = dtIndex.Rows(iVal)("AddPostCode")
        txtCountry.Text = dtIndex.Rows(iVal)("AddCountry")
        ' Setting the ship method here raises that combo's selection change, which recomputes the
        ' totals before the status text below replaces them.
        cmbDefaultShipMethod.SelectedValue = dtIndex.Rows(iVal)("ShipMethodID")
        lblStatus.Text = "Customer " + dtIndex.Rows(iVal)("Customer") + " address details selected"
        e.Handled = True

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' print data grid records in order displayed 
        stdprint()
    End Sub

    ''' <summary>
    ''' Printing is done only when the order preview tab is selected. Other tabs do nothing.
    ''' </summary>
    Private Sub stdprint()
        Dim selectedTab As TabItem = TabControl1.SelectedItem
        If selectedTab.Name.ToString = "TabPageOrderPreview" Then

            dgvPreviewPrint()
        End If
    End Sub

#Region "method and functions for each datrid printing"

    ''' <summary>
    ''' Printing happens page by page through dgvPreviewPrint_PrintPage. lp and pc are reset first
    ''' because they carry the row position and page number from one page to the next.
    ''' </summary>
    Private Sub dgvPreviewPrint()
        Dim printdoc As New System.Drawing.Printing.PrintDocument
        AddHandler printdoc.PrintPage, AddressOf dgvPreviewPrint_PrintPage
        printdoc.DefaultPageSettings.Landscape = True
        printdoc.DocumentName = Me.Title
        Dim printDlg As New System.Windows.Forms.PrintDialog
        printDlg.Document = printdoc
        Dim boxResult As DialogResult
        boxResult = printDlg.ShowDialog()
        If boxResult = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            printdoc.Print()
        End If
    End Sub
    ''' <summary>
    ''' Index of the next dgvPreview row to print. It advances across PrintPage calls until it
    ''' reaches the row count.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Number of pages printed so far in this print job, shown in each page footer.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' Draws the heading block, a rule, the column headers and as many double-spaced rows as fit,
    ''' then the footer. HasMorePages is set to True while rows remain, so the runtime calls again
    ''' for the next page.
    ''' </summary>
    Private Sub dgvPreviewPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim font As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim font10 As New Font("Arial", 10)
            Dim fontT As New Font("Arial", 7)
            Dim fromleft As Single = e.MarginBounds.Left
            Dim fromTop As Single = e.MarginBounds.Top
            Dim lineheight As Single = fontT.GetHeight(e.Graphics)
            Dim lineheight10 As Single = font10.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, font, Brushes.Black, fromleft, fromTop)  'print print headings

            fromTop += lineheight10
            fromTop += lineheight10
            e.Graphics.DrawString(Me.Title.ToString, font10, Brushes.Black, fromleft, fromTop)
            fromTop += lineheight10    'print date & username
            ' The caption line is placed one small-font line below the title, while the lines
            ' below move by the 10-point line height.
            fromTop += lineheight
            Dim selectedTab As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(selectedTab.Header.ToString + "   Customer: " + cmbCustomerName.Text, fontT, Brushes.Black, fromleft, fromTop)  'print print headings
            fromTop += lineheight10
            e.Graphics.DrawString("status:  " + lblStatus.Text, fontT, Brushes.Black, fromleft, fromTop)

            fromTop += lineheight10
            Dim fromLeftP As New Point(e.MarginBounds.Left, CInt(fromTop))   'draw line across page
            Dim toRightP As New Point(e.MarginBounds.Right, CInt(fromTop))
            e.Graphics.DrawLine(Pens.Black, fromLeftP, toRightP)

            fromTop += lineheight

            'print the column etc data
            Dim y As Integer
            Dim w As Integer
            ' Counts the visible columns so the margin width can be split evenly among them.
            For y = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(y).Visible = True Then w += 1
            Next y
            Dim singlecolwidth As Integer
            singlecolwidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' Integer assignment rounds the quotient, so a 1000-unit margin width with 6 visible
            ' columns gives 167 per column.
            singlecolwidth = singlecolwidth / w

            For y = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(y).Visible = True Then
                    e.Graphics.DrawString(dgvPreview.Columns(y).HeaderText.ToString, fontT, Brushes.Black, fromleft, fromTop)
                    fromleft += singlecolwidth
                End If
            Next y
            fromTop += lineheight10
            fromleft = e.MarginBounds.Left
            Dim fmt As New StringFormat
            ' Each row takes two small-font line heights and 25 units are kept free above the
            ' footer. For example, bottom 1050, top 200 and line height 12 give 825 / 24 = 34.375,
            ' which is stored as 34 rows.
            Dim printrowcount As Integer = (((CSng(e.MarginBounds.Bottom - 25 - fromTop))) / (lineheight + lineheight)) 'find number of rows block have

            Dim z As Integer = 0
            Do Until z >= (printrowcount)
                ' Stops early on the last page, once every grid row has been drawn.
                If lp = dgvPreview.Rows.Count Then Exit Do
                ' print values
                For y = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(y).Visible = True Then
                        Dim rectf1 As New RectangleF
                        rectf1 = New RectangleF(fromleft, fromTop, singlecolwidth, lineheight)
                        ' The column with the highest index is drawn without trimming. All other
                        ' columns cut overlong text with an ellipsis inside their cell rectangle.
                        If y < dgvPreview.Columns.Count - 1 Then
                            fmt.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            fmt.Trimming = StringTrimming.None
                        End If
                        ' Date cells print as short dates. No column added by tableSchemas has the
                        ' DateTime type, so this branch applies only if such a column is bound.
                        If dgvPreview.Rows(lp).Cells(y).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(y).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvPreview.Rows(lp).Cells(y).FormattedValue.ToString).ToShortDateString, fontT, Brushes.Black, rectf1, fmt)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(y).FormattedValue.ToString, fontT, Brushes.Black, rectf1, fmt)
                        End If
                        fromleft += singlecolwidth
                    End If
                Next y
                fromTop += lineheight
                fromTop += lineheight
                fromleft = e.MarginBounds.Left
                z += 1 ' move to next line
                lp += 1 'move to next row
            Loop

            ' Compares the running row index with the total. A True result makes the runtime raise
            ' PrintPage again, with lp and pc keeping their values.
            If lp < dgvPreview.Rows.Count Then      ' if not all the rows printed 
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            ' The footer rule sits 15 units above the bottom margin, and the page number and print
            ' stamp are drawn on the margin line itself.
            fromLeftP = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15) ' print line and page no on last line.
            toRightP = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, fromLeftP, toRightP)

            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, fontT, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + CStr(Now) + "  Printed by: " + My.Settings.UserName, fontT, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            fmt.Dispose()
            font.Dispose()
            font10.Dispose()
            fontT.Dispose()
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub


#End Region

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' export data grid to excel
        stdexcel()
    End Sub

    ''' <summary>
    ''' Exports the table behind the preview grid, not the grid view, so the export follows dtLines'
    ''' row order and includes the LeadTime column.
    ''' </summary>
    Private Sub stdexcel()
        'Copies the  datagrids into excel
        'checks to see which page is selected and copies that tab's datagrid to excel 
        Dim selectedTab As TabItem = TabControl1.SelectedItem

        If selectedTab.Name.ToString = "TabPageOrderPreview" Then

            Dim dData As New ExcelPrintData
            dData.CopyToExcel(dtLines, "")
        End If
    End Sub

    ' code selection for handling import of data from csv file using menu selection

    Private Sub mnuMnuItemQtyPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Load items into  grid  from csv file selected
        Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog()
        ' FilterIndex is 1-based, so the dialog opens with the CSV filter selected.
        OpenFileDialog1.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim sr As IO.StreamReader
            Try          ' Create an instance of StreamReader to read from a file.
                ' Reads the whole chosen file into memory, and closes the reader before parsing.
                sr = New System.IO.StreamReader(OpenFileDialog1.OpenFile)
                If sr Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim inText As String = sr.ReadToEnd()
                sr.Close()
                ' load csv values - set pattern
                Dim pattern As String = "" ' regular expression pattern for incoming file
                ' set to select items (file)
                pattern = "^([^,]*),([^,]*),([^,]*)$"      ' modify as required
                ' With Multiline, each line must hold exactly three comma-free fields, so
                ' "A100,5,12.50" gives groups "A100", "5" and "12.50". Lines with more or fewer
                ' fields are skipped without notice. With CRLF files the third group keeps the
                ' trailing carriage return, which the Trim calls below remove.
                Dim mCol As MatchCollection = Regex.Matches(inText, pattern, RegexOptions.Multiline)
                ' load data into dtpreview
                If mCol.Count = 0 Then
                    System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", _
                                                        "Import CSV", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' Records where the new rows begin, so only the imported rows are verified below
                ' and existing lines are left alone.
                Dim firstNew As Integer = dtLines.Rows.Count
                dtLines.BeginLoadData()
                Dim m As Match
                For Each m In mCol
                    ' A header line whose first field is exactly "ItemNumber" is skipped.
                    If m.Groups(1).Value <> "ItemNumber" Then
                        ' Values are placed by column position: PriceType, ItemNumber,
                        ' Description, OrderQty, UnitPrice. The remaining columns stay DBNull
                        ' until verification fills them.
                        Dim orow() As Object = {"", _
                        m.Groups(1).Value, "", m.Groups(2).Value, m.Groups(3).Value}
                        ' Passing False leaves the loaded rows in the Added state. dtLines has no
                        ' primary key, so every call adds a new row.
                        dtLines.LoadDataRow(orow, False)
                    End If
                Next
                dtLines.EndLoadData()
                Dim oc As IitemIndex
                oc = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
                Dim vdt As New DataTable
                Dim dr As DataRow
                ' Checks each imported item number against the server, one remote call per row.
                For importIndex As Integer = firstNew To dtLines.Rows.Count - 1
                    dr = dtLines.Rows(importIndex)
                    vdt.Clear()
                    vdt = oc.verifyItemNumber(CStr(dr("ItemNumber")), My.Settings.UserID, m_UserS).Copy
                    ' An unknown item is flagged and given zero units and price. An exact single
                    ' match fills in description and units. More than one match leaves the row as
                    ' imported.
                    If vdt.Rows.Count = 0 Then
                        dr.SetColumnError("ItemNumber", "Invalid ItemNo")
                        dr("UnitQty") = 0
                        ' The column is text, so this stores "0" and replaces the imported price
                        ' for an unknown item.
                        dr("UnitPrice") = 0
                        dr("LeadTime") = 1
                    ElseIf vdt.Rows.Count = 1 Then
                        dr("LeadTime") = 1
                        dr("Description") = vdt.Rows(0)("ItemDesc")
                        dr("UnitQty") = vdt.Rows(0)("Units")
                        dr("UnitDescription") = vdt.Rows(0)("UnitDesc")
                    End If
                    ' The OrderQty is only DBNull if the row was not filled from the file, and it
                    ' is set to 0 so that CStr does not fail.
                    If IsDBNull(dr("OrderQty")) Then dr("OrderQty") = 0
                    Dim uString As String = CStr(dr("OrderQty"))
                    uString = uString.Trim
                    ' A quantity that is not a whole number is kept as typed but marked with a
                    ' column error, which the grid shows as an error icon.
                    If WholeNumber.valid(uString) = False Then
                        dr.SetColumnError("OrderQty", " Qty not a whole number")
                    Else
                        dr("OrderQty") = uString
                    End If
                    ' The trim strips spaces and the carriage return left at the end of a CRLF
                    ' line before the price format check.
                    dr("UnitPrice") = dr("UnitPrice").Trim
                    If verifyDecimal.valid(CStr(dr("UnitPrice"))) = False Then
                        dr.SetColumnError("UnitPrice", "UnitPrice Must be in a ##.00 format")
                    End If
                    ' Marks each imported line so matchPricing can compare its PriceType with the
                    ' price list.
                    dr("PriceType") = "Import"
                Next
            Catch ex As Exception
                Dim strS As String = "Unable to read file. Check if used by another application   "
                ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
                ' Leaves before setLineEditTextPositions, so the row label is not refreshed after
                ' a failed import.
                Exit Sub
            End Try
        End If
        setLineEditTextPositions()
    End Sub

    ''' <summary>
    ''' Same import as mnuMnuItemQtyPrice_Click for two-column files of item number and quantity.
    ''' The price is set to 0, and all rows are committed at the end.
    ''' </summary>
    Private Sub mnuMnuItemQty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog()
        OpenFileDialog1.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim sr As IO.StreamReader
            Try          ' Create an instance of StreamReader to read from a file.
                sr = New System.IO.StreamReader(OpenFileDialog1.OpenFile)
                If sr Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded ", "Import CSV", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim inText As String = sr.ReadToEnd()
                sr.Close()

                ' load csv values - set pattern
                Dim pattern As String = "" ' regular expression pattern for incoming file
                ' Two comma-free fields per line, so "A100,5" gives item "A100" and quantity "5".
                ' Lines with three fields do not match.
                pattern = "^([^,]*),([^,]*)$"      ' modify as required
                Dim mCol As MatchCollection = _
                    Regex.Matches(inText, pattern, RegexOptions.Multiline)
                ' load data into dtpreview
                If mCol.Count = 0 Then
                    System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", _
                        "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim firstNew As Integer = dtLines.Rows.Count
                dtLines.BeginLoadData()
                Dim m As Match
                For Each m In mCol
                    If m.Groups(1).Value <> "ItemNumber" Then
                        Dim orow() As Object = {"", _
                        m.Groups(1).Value, "", m.Groups(2).Value, 0}
                        dtLines.LoadDataRow(orow, False)
                    End If
                Next
                dtLines.EndLoadData()

                Dim oc As IitemIndex
                oc = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
                Dim vdt As New DataTable
                Dim dr As DataRow
                For importIndex As Integer = firstNew To dtLines.Rows.Count - 1
                    dr = dtLines.Rows(importIndex)

                    vdt.Clear()

                    vdt = oc.verifyItemNumber(CStr(dr("ItemNumber")), My.Settings.UserID, m_UserS).Copy
                    If vdt.Rows.Count = 0 Then
                        dr.SetColumnError("ItemNumber", "Invalid ItemNo")
                        dr("UnitQty") = 0
                        dr("UnitPrice") = 0
                        dr("LeadTime") = 1
                    ElseIf vdt.Rows.Count = 1 Then
                        dr("LeadTime") = 1
                        dr("Description") = vdt.Rows(0)("ItemDesc")
                        dr("UnitQty") = vdt.Rows(0)("Units")
                        dr("UnitDescription") = vdt.Rows(0)("UnitDesc")
                    End If
                    If IsDBNull(dr("OrderQty")) Then dr("OrderQty") = 0
                    Dim uString As String = CStr(dr("OrderQty"))
                    uString = uString.Trim
                    If WholeNumber.valid(uString) = False Then
                        dr.SetColumnError("OrderQty", " Qty not a whole number")
                    Else
                        dr("OrderQty") = uString
                    End If

                    dr("UnitPrice") = dr("UnitPrice").Trim
                    If verifyDecimal.valid(CStr(dr("UnitPrice"))) = False Then
                        dr.SetColumnError("UnitPrice", "UnitPrice Must be in a ##.00 format")
                    End If
                    dr("PriceType") = "Import"
                Next
                ' Commits all rows in dtLines to the Unchanged state. The three-column import
                ' leaves its rows in the Added state instead.
                dtLines.AcceptChanges()

            Catch ex As Exception
                Dim strS As String = Me.Title + "  Unable to read file. Check if used by another application   "
                ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
                Exit Sub
            End Try
        End If
        setLineEditTextPositions()

    End Sub

    ''' <summary>
    ''' Passes the selected tab's Name to loadPage. This does nothing until lf is 1.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If lf = 0 Then Exit Sub
        Dim selectedTab As TabItem = TabControl1.SelectedItem
        loadPage(selectedTab.Name.ToString) ' uses tab name to load the page
        e.Handled = True

    End Sub

    Private Sub loadPage(ByVal tabname As String)
        '  load the specified page
        If lf = 0 Then Exit Sub
        If tabname = "TabPageOrderPreview" Then


        End If

        ' Restores the normal cursor after a tab change, since several paths set the wait cursor.
        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Item number whose prices are currently in dtItemPricing. bntModifyItemSalesPrice_Click
    ''' clears it so that the next ContractTest reloads the list.
    ''' </summary>
    Private itemPriceCache As String = ""
    ''' <summary>
    ''' Price list rows for the current item (ContractNo, MinQty, UnitPrice, PriceType, LeadTime).
    ''' contractIndex, matchPricing and dgPriceDetails_Click read them by index.
    ''' </summary>
    Private dtItemPricing As New DataTable
    ''' <summary>
    ''' Loads the price list for an item into dgPriceDetails, unless that item is already cached. It
    ''' returns True on success, on a cache hit and when no prices exist, and returns False only
    ''' when the remote call fails, so callers stop adding the item.
    ''' </summary>
    Private Function ContractTest(ByVal ItemNo As String) As Boolean
        ' get pricing details for this line from contracts table
        Try
            If itemPriceCache = ItemNo Then Return True ' don't reload if same as last one
            Dim ot As IorderEntry
            ot = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)
            ' The leading 0 is passed to oeContractTest unchanged, and Copy keeps a local table.
            dtItemPricing = ot.oeContractTest(0, ItemNo, My.Settings.UserID, m_UserS).Copy
            ' The cache is updated only after a successful load, so a failed call leaves the
            ' previous item cached.
            itemPriceCache = ItemNo ' mark as last item loaded
            ' load grid
            If dtItemPricing.Rows.Count = 0 Then
                dgPriceDetails.DataSource = Nothing
                dgPriceDetails.CaptionText = "ItemNo: " + ItemNo + " - No Sale Prices "
                dgPriceDetails.CaptionForeColor = Color.DarkRed
                Return True
            End If
            dgPriceDetails.CaptionForeColor = Color.DarkBlue
            dgPriceDetails.DataSource = dtItemPricing
            dgPriceDetails.CaptionText = "ItemNo: " + ItemNo + "  Prices: ( " + My.Settings.CurrencySymbol + " ) " + dtItemPricing.Rows.Count.ToString
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to get price details "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Return False
        End Try
        Return True


    End Function

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' An empty combo text adds nothing. Any other text goes through exact verification, and
        ' then a partial search if needed.
        If cmbNewItem.Text = "" Then Exit Sub
        verifyandLoad(cmbNewItem.Text, False)

    End Sub

    Private Sub btnViewAdditionalSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Using block disposes the search dialog on every exit path, including the early Exit
        ' Sub on cancel, which skips the focus and cursor reset below.
        Using dlg As New frmInvSearch1
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        dlg.ShowDialog() ' show form
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If dlg.Cancel Then    ' check for  button press
                Exit Sub
            End If
            ' This loads prices before verifyandLoad runs. verifyandLoad calls ContractTest again
            ' with the same item number, which then returns from the cache.
            If ContractTest(dlg.findItem) = False Then Exit Sub
            verifyandLoad(dlg.findItem, False)
        End If
        End Using
        cmbNewItem.Focus()
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ' open index and allow possible selection of new item to add to po
    ' if selected add default data to dtpreview and copy to datagrid 

    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The chosen item goes straight into loadNewItem with the dialog's description and units,
        ' so verifyItemNumber is not called here.
        Using dlg As New frmSelectItemIndexOEDialog
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.cmbItemNo.Text = cmbNewItem.Text    ' show current item
        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If dlg.cancel Then
                Exit Sub
            End If
            If ContractTest(dlg.ItemNo) = False Then Exit Sub
            loadNewItem(dlg.ItemNo, dlg.ItemDesc, dlg.Unit, dlg.UnitDesc, dlg.CheckBoxDiscontinued.Checked, dlg.TaxCodeID, dlg.NonStock)
        End If
        End Using
        cmbNewItem.Focus()
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Checks Qty and UnitPrice edits before they are committed. Errors are shown as cell error
    ''' text, but e.Cancel is not set, so the edited value is still accepted.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) _
        Handles dgvPreview.CellValidating
        ' validates cell contents before updating - only accep allowable values    

        Dim newInteger As Integer
        Dim StockValue As Integer
        dgvPreview.Rows(e.RowIndex).ErrorText = ""
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Select Case dgvPreview.Columns(e.ColumnIndex).Name

            Case "OrderQty"

                ' The quantity must parse as an Integer and be zero or more. For example, "5"
                ' passes, while "-1" and "2.5" are flagged.
                If Not Integer.TryParse(e.FormattedValue.ToString(), newInteger) OrElse newInteger < 0 Then
                    dgvPreview.CurrentCell.ErrorText = "Qty must be a number"
                    Exit Sub
                End If
                ' Assigns a non-empty value and then an empty one, the same pattern
                ' dgPriceDetails_Click uses to clear the error shown on a cell.
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                ' getstock returns 0 when the stock lookup fails, so any positive quantity is then
                ' flagged as a backorder.
                StockValue = getstock(dgvPreview.CurrentRow.Cells("ItemNumber").Value)
                If StockValue < newInteger Then
                    ' With full-row selection, SelectedRows(0) is the row being edited, so the
                    ' warning lands on that row's Qty cell.
                    dgvPreview.SelectedRows(0).Cells("OrderQty").ErrorText = "Insufficient free stock: " + StockValue.ToString + " - backorder required"
                End If

            Case "UnitPrice"

                ' verifyDecimal decides which price texts are allowed. A rejected price keeps its
                ' error text and the total is not recomputed.
                If verifyDecimal.valid(e.FormattedValue.ToString) = False Then
                    dgvPreview.CurrentCell.ErrorText = "Price must be in a  ##.00 format"
                    Exit Sub
                End If
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                findTotalValue()

        End Select
    End Sub

    ''' <summary>
    ''' Runs after the cell commits. The total is recomputed only for a Qty cell whose stored value
    ''' parses as an Integer, so findTotalValue is not asked to multiply text that is not a number.
    ''' </summary>
    Private Sub dgvPreview_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPreview.CellValidated
        Dim q As Integer
        If dgvPreview.Columns(e.ColumnIndex).Name = "OrderQty" AndAlso Integer.TryParse(Convert.ToString(dgvPreview.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), q) Then findTotalValue()
    End Sub

    Private Sub cmbNewItem_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Only a newly selected entry is loaded. A selection change that only removes an entry
        ' does nothing.
        If e.AddedItems.Count > 0 Then
            verifyandLoad(e.AddedItems(0).ToString, False)
        End If
        e.Handled = True
    End Sub

    Private Sub cmbNewItem_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Escape, Enter and Return all submit the typed item number.
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Enter Or e.Key = Windows.Input.Key.Return Then
            If cmbNewItem.Text = "" Then Exit Sub
            verifyandLoad(cmbNewItem.Text, False)
            cmbNewItem.Focus()
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Looks for an exact item first. With no exact match, it opens a partial search. An item with
    ''' exactly one verified match gets its prices loaded and is added as a new line. The fromIndex
    ''' argument does not affect the result.
    ''' </summary>
    Private Sub verifyandLoad(ByVal ItemNo As String, ByVal fromIndex As Boolean)
        'verify existence of item selected against the item ref table
        Try
            ' find item and load if exists
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim oc As IitemIndex

            oc = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim vdt As New DataTable
            vdt = oc.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
            If vdt.Rows.Count = 0 Then  ' item not found in index so find
                ' lf is 0 while the search dialog is open, so customer and tab selection handlers
                ' ignore changes that happen during the search.
                lf = 0
                cmbNewItem.Text = findItem(ItemNo)  ' find highlights item in index
                lf = 1
                ' A cancelled or empty search leaves the text blank and adds no line.
                If cmbNewItem.Text = "" Then Exit Sub  ' if item not selected for loading - don't verify
                vdt = oc.verifyItemNumber(cmbNewItem.Text, My.Settings.UserID, m_UserS).Copy ' reload as valid item selected from indx
            End If

            ' Zero matches, or more than one, add nothing. Only a single row from verifyItemNumber
            ' is turned into a line.
            If vdt.Rows.Count = 1 Then   ' item available - load into  temp dgv otherwise get new item to find again
                If ContractTest(vdt.Rows(0)("ItemNumber")) = False Then Exit Sub

                loadNewItem(vdt.Rows(0)("ItemNumber"), vdt.Rows(0)("ItemDesc"), vdt.Rows(0)("Units"), vdt.Rows(0)("UnitDesc"), vdt.Rows(0)("Discontinued"), vdt.Rows(0)("ItemTaxCodeID"), vdt.Rows(0)("NonStock"))
            End If
            Windows.Forms.Cursor.Current = Cursors.Default

        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to verify item "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
        cmbNewItem.Focus()
    End Sub

    ''' <summary>
    ''' Searches the item index with a partial item number and lets the user pick from the results.
    ''' It returns the first column of the chosen row, and returns "" on cancel, when nothing
    ''' matches, when no row is current, or on error.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        ' as findstring is a part value of the itemnumber -use this in  the code to get full value of itemnumber(itemNo) entered
        ' open  autocomplete form
        ' if item selected return its value, otherwise blank
        Dim retVal As String

        Try
            Dim oc As IitemIndex
            oc = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim vdt As New DataTable
            ' The search text is the third argument. The remaining literals are passed to
            ' loadItemIndex unchanged.
            vdt = oc.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy()
            If vdt.Rows.Count > 0 Then
                Using dlg As New frmFindItem()
                dlg.DataGrid1.DataSource = vdt
                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim n As Integer = dlg.DataGrid1.CurrentRowIndex
                    If n < 0 Then
                        retVal = ""
                    Else
                        ' Reads row n, column 0 of the dialog grid, which holds the first column
                        ' of the search result.
                        retVal = CStr(dlg.DataGrid1.Item(n, 0))
                    End If
                    Return retVal
                End If
                End Using
            Else
                System.Windows.Forms.MessageBox.Show("Item not found.", "Inventory Search", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                retVal = ""
                Return retVal
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            retVal = ""
            Return retVal
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Applies the clicked price-list row to the selected line. It raises the quantity to the row's
    ''' minimum when needed, then takes its unit price. For example, Qty 5 against MinQty 10 becomes
    ''' 10, with the note "Old qty is 5".
    ''' </summary>
    Private Sub dgPriceDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPriceDetails.Click
        ' as a price match checkmatching values (unititprice value in the itemPricing table) are set display this as current item
        Dim selectedIndex As Integer = -1
        If dgvPreview.SelectedRows.Count > 0 Then selectedIndex = dgvPreview.SelectedRows(0).Index
        If selectedIndex < 0 Then Exit Sub

        Dim n As Integer = dgPriceDetails.CurrentRowIndex
        If n < 0 Then Exit Sub
        ' tableSchemas adds no ContractNo column, so the contract number is copied only if such a
        ' column exists in the grid.
        If dgvPreview.Columns.Contains("ContractNo") Then
            dgvPreview.SelectedRows(0).Cells("ContractNo").Value = dtItemPricing.Rows(n)("ContractNo")
        End If
        ' OrderQty is stored as text, so this comparison with MinQty relies on late-bound numeric
        ' conversion.
        If dgvPreview.SelectedRows(0).Cells("OrderQty").Value < dtItemPricing.Rows(n)("MinQty") Then
            Dim m As Integer = dgvPreview.SelectedRows(0).Cells("OrderQty").Value
            dgvPreview.SelectedRows(0).Cells("OrderQty").Value = dtItemPricing.Rows(n)("MinQty")
            dgvPreview.SelectedRows(0).Cells("OrderQty").ErrorText = "Qty break increase. Old qty is " + m.ToString
        End If
        dgvPreview.SelectedRows(0).Cells("UnitPrice").ErrorText = "-"   ' used to clear out current error
        dgvPreview.SelectedRows(0).Cells("UnitPrice").ErrorText = ""
        dgvPreview.SelectedRows(0).Cells("UnitPrice").Value = dtItemPricing.Rows(n)("UnitPrice")
        setLineEditTextPositions()
        findTotalValue()
        ' Puts the clicked row back as current, in case the updates above moved the grid's
        ' position.
        dgPriceDetails.CurrentRowIndex = n
    End Sub


    ''' <summary>
    ''' Builds one line for an item and inserts it at the top of dtLines. Its quantity, price, price
    ''' type and lead time come from the price row picked by contractIndex, or from defaults when
    ''' there are no prices. It checks stock, selects the new line, updates totals and moves the
    ''' item to the top of the history combo.
    ''' </summary>
    Private Sub loadNewItem(ByVal ItemNo As String, ByVal NewItemDesc As String, ByVal Unit As Integer, ByVal UnitDesc As String, ByVal discontinued As Boolean, ByVal taxcodeid As Integer, ByVal NonStock As Boolean)
        ' load selected item to grid 
        Try
            Dim newrow As DataRow
            newrow = dtLines.NewRow()
            newrow("ItemNumber") = ItemNo
            newrow("Description") = NewItemDesc
            newrow("UnitQty") = Unit
            ' dtItemPricing must already hold this item's prices. Every caller runs ContractTest
            ' for the same item before calling this.
            Dim n As Integer = contractIndex()
            If n >= 0 Then
                dgPriceDetails.CurrentRowIndex = n
                newrow("OrderQty") = dtItemPricing.Rows(n)("MinQty")
                ' The "##.00" format always gives two decimals but drops a leading zero, so 12.5
                ' becomes "12.50" and 0.5 becomes ".50".
                newrow("UnitPrice") = Format(dtItemPricing.Rows(n)("UnitPrice"), "##.00")
                newrow("PriceType") = dtItemPricing.Rows(n)("PriceType")
                newrow("LeadTime") = dtItemPricing.Rows(n)("LeadTime")
            Else
                ' With no price list the line defaults to quantity 1, a zero price (".00" from the
                ' format below), price type "n.a." and lead time 1.
                newrow("OrderQty") = 1
                newrow("UnitPrice") = Format(0, "##.00")
                newrow("PriceType") = "n.a."
                newrow("LeadTime") = 1
            End If
            Dim it As Integer = getstock(ItemNo)
            ' Flags a quantity above the stock figure. The line is still added, and the flag says
            ' the balance goes to back order.
            If it < newrow("OrderQty") Then
                newrow.SetColumnError("OrderQty", "Insufficient stock: " + it.ToString + " - balance to back order")
            End If
            newrow("UnitDescription") = UnitDesc
            ' Inserted at position 0 so the newest line sits at the top and becomes the current
            ' row below; in a sorted grid its row is looked up.
            dtLines.Rows.InsertAt(newrow, 0)
            ' The new row is at position 0 after the insert, so the discontinued flag is set on
            ' that line.
            If discontinued Then
                dtLines.Rows(0).SetColumnError("ItemNumber", "Discontinued")
            End If

            ' Sets the current cell to the new line, so the next setLineEditTextPositions and the
            ' selection-based handlers work on it.
            For Each gr As DataGridViewRow In dgvPreview.Rows
                If CType(gr.DataBoundItem, DataRowView).Row Is newrow Then
                    dgvPreview.CurrentCell = gr.Cells(0)
                    Exit For
                End If
            Next
            setLineEditTextPositions()
            findTotalValue()
            ' Moves the item to the top of the history list without creating a duplicate.
            ' saveIndexes keeps only the first 25 entries.
            If ItemNo > "" Then
                If cmbNewItem.Items.Contains(ItemNo) Then
                    cmbNewItem.Items.Remove(ItemNo)
                End If
                cmbNewItem.Items.Insert(0, ItemNo)
            End If

        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load Item Preview data "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the price row for a new line: -1 when there are no prices, otherwise the first row
    ''' with a non-empty ContractNo, and 0 when no row has a contract. For example, rows [standard,
    ''' contract C1] give 1.
    ''' </summary>
    Private Function contractIndex() As Integer
        'find the first record with a contract - as table ordered by PricingType not by no
        If dtItemPricing.Rows.Count = 0 Then Return -1
        For i = 0 To dtItemPricing.Rows.Count - 1 Step 1
            If dtItemPricing.Rows(i)("ContractNo") > "" Then
                Return i
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Returns the in-stock figure from the first cell of the first table returned by getItemStock.
    ''' DBNull counts as 0, and 0 is returned when no tables come back or the call fails. The 1 is
    ''' passed to getItemStock unchanged.
    ''' </summary>
    Private Function getstock(ByVal itemno As String) As Integer
        ' gets stock (if any)  ,returns value
        Dim instock As Integer
        Dim onpo As Integer
        Try
            Dim it As IInventoryForm
            it = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            Dim ds As New DataSet
            ds = it.getItemStock(itemno, 1, My.Settings.UserID, m_UserS).Copy
            If ds.Tables.Count = 0 Then
                Return 0
            End If
            ' Nulls are set to 0 before CInt, which would throw on DBNull.
            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then ds.Tables(0).Rows(0)(0) = 0
            If IsDBNull(ds.Tables(1).Rows(0)(0)) Then ds.Tables(1).Rows(0)(0) = 0
            instock = CInt(ds.Tables(0).Rows(0)(0))
            onpo = CInt(ds.Tables(1).Rows(0)(0))
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to get item stock "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
        Return instock
    End Function

    ''' <summary>
    ''' Takes a 1-based row number from the text box, scrolls that row to the top and makes it
    ''' current. For example, "3" goes to grid row index 2. Values that are out of range or not
    ''' whole numbers are ignored.
    ''' </summary>
    Private Sub btnFindPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' find row index identified by entry in the rowtextbox to the screen (not position in the array)
        If SharedFunctions.WholeNumber.valid(txtCurrentRowPreview.Text) = False Then Exit Sub
        Dim t As Integer = CInt(txtCurrentRowPreview.Text)
        If t < 1 OrElse t > dgvPreview.Rows.Count Then Exit Sub
        dgvPreview.FirstDisplayedScrollingRowIndex = t - 1
        dgvPreview.CurrentCell = dgvPreview.Rows(t - 1).Cells(0)
        setLineEditTextPositions()
    End Sub

    ''' <summary>
    ''' Shows the selected line's 1-based position and the total line count. With no selection this
    ''' reads "Row 0 of n".
    ''' </summary>
    Private Sub setLineEditTextPositions()
        ' sets the item row number information displayed at top of form on screen 
        Try
            Dim selectedIndex As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then selectedIndex = dgvPreview.SelectedRows(0).Index
            ' The count comes from dtLines and the position from the grid, so in a sorted grid the
            ' row number is the display position.
            lblRowPreview.Text = "Row " + (selectedIndex + 1).ToString + " of " + dtLines.Rows.Count.ToString
            txtCurrentRowPreview.Text = (selectedIndex + 1).ToString
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to read line item details "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Moves up one line, then refreshes the label, loads that item's prices, recomputes totals and
    ''' highlights the matching price. ContractTest has to run before matchPricing, which reads
    ''' dtItemPricing.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows(0).Index <= 0 Then Exit Sub
        ' With full-row selection the current cell's row is the selected row, so this moves one
        ' display row up.
        dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub

    Private Sub btnNextPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        ' Stops at the last display row.
        If dgvPreview.SelectedRows(0).Index >= dgvPreview.Rows.Count - 1 Then Exit Sub
        dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub

    ''' <summary>
    ''' A click on a line reloads its price list and highlights the price row that matches the
    ''' line's current price.
    ''' </summary>
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub

    ''' <summary>
    ''' Sorting changes which row is selected, so the label, prices and match are refreshed in the
    ''' same order as on a click.
    ''' </summary>
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()

    End Sub


    ''' <summary>
    ''' Highlights the price-list row that matches the selected line. It tries price type and price
    ''' together first, then price alone, and otherwise falls back to the first row and reports that
    ''' the price was changed by hand. The list prices are rounded to 2 places, so a listed 12.499
    ''' matches a line price of "12.50".
    ''' </summary>
    Private Sub matchPricing()
        ' compares the current item price with the various other prices  which have been loaded to price table 
        ' sets the dgPriceDetails box to match current unit price value if
        Try


            Dim selectedIndex As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then selectedIndex = dgvPreview.SelectedRows(0).Index
            If selectedIndex < 0 Then Exit Sub

            For n = 0 To dtItemPricing.Rows.Count - 1 Step 1
                ' Both conditions are evaluated, because And does not short-circuit. The text cell
                ' values are compared with the table values through late-bound conversion.
                If (dgvPreview.SelectedRows(0).Cells("PriceType").Value = dtItemPricing.Rows(n)("PriceType")) And _
                                   (dgvPreview.SelectedRows(0).Cells("UnitPrice").Value = Decimal.Round(dtItemPricing.Rows(n)("UnitPrice"), 2)) Then
                    dgPriceDetails.CurrentRowIndex = n
                    Exit Sub
                End If
            Next n

            For n = 0 To dtItemPricing.Rows.Count - 1 Step 1
                If (dgvPreview.SelectedRows(0).Cells("UnitPrice").Value = Decimal.Round(dtItemPricing.Rows(n)("UnitPrice"), 2)) Then
                    dgPriceDetails.CurrentRowIndex = n
                    Exit Sub
                End If
            Next n

            If dtItemPricing.Rows.Count > 0 Then

                dgPriceDetails.CurrentRowIndex = 0
            End If

            ' The caption is replaced only when no row matched. On a match, the caption set by
            ' ContractTest stays.
            dgPriceDetails.CaptionText = "No price match found - modified price entered"

        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to match price"
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Removes the selected line from the grid, which deletes its dtLines row, and commits the
    ''' deletion. It then reloads prices for whichever line becomes selected, or for an empty item
    ''' number when none is left.
    ''' </summary>
    Private Sub btnRemovePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtLines.AcceptChanges()
        setLineEditTextPositions()
        Dim itno As String = ""
        If dgvPreview.SelectedRows.Count > 0 Then
            ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        Else
            ContractTest("")

        End If
        findTotalValue()
        matchPricing()
    End Sub

    ''' <summary>
    ''' An empty discount becomes "00.00". An invalid one is shown in yellow with a tooltip, and the
    ''' totals are recomputed on every key release.
    ''' </summary>
    Private Sub txtDiscount_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

        If txtDiscount.Text = "" Then txtDiscount.Text = "00.00"
        txtDiscount.Background = Windows.Media.Brushes.White
        If SharedFunctions.verifyDecimalPercentage.valid(txtDiscount.Text) = False Then
            txtDiscount.ToolTip = "Discount must be in a 0 - 100% format"
            txtDiscount.Background = Windows.Media.Brushes.Yellow
        End If
        findTotalValue()

    End Sub
    ''' <summary>
    ''' After findTotalValue this holds net value plus shipping, and btnQuotePDF_Click passes it to
    ''' the PDF dialog.
    ''' </summary>
    Dim tV As Decimal
    Dim shipCharge As Decimal
    ''' <summary>
    ''' The discount amount, not the percentage. It keeps its last value when the discount text is
    ''' invalid.
    ''' </summary>
    Dim discount As Decimal

    ''' <summary>
    ''' Adds Qty times UnitPrice over all lines, takes off the percentage discount, and adds the
    ''' standard charge of the selected ship method. For example, 2 x 10.00 plus 1 x 5.50 is 25.50,
    ''' and 10% off gives 2.55 discount and 22.95 net. With 4.00 shipping the total is 26.95.
    ''' </summary>
    Private Function findTotalValue() As Decimal
        ' sums the total value of the quote lines and displays on status label - also includes freight
        Try
            Dim i As Integer
            tV = 0
            For i = 0 To dtLines.Rows.Count - 1 Step 1
                ' Both columns hold text, so this multiplies through late-bound conversion. A
                ' non-numeric value throws and is reported by the Catch.
                tV = (dtLines.Rows(i)("OrderQty") * dtLines.Rows(i)("UnitPrice")) + tV
            Next
            ' The discount is recomputed only for a valid percentage. Otherwise the previous
            ' amount in the field is used.
            If verifyDecimalPercentage.valid(txtDiscount.Text) = True Then
                discount = ((tV * CDec(txtDiscount.Text)) / 100.0)
            End If

            tV = tV - discount
            ' The selected index picks the ship-method row in the cached table. This depends on
            ' the combo listing that table's rows in their original order.
            shipCharge = CDec(dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("StdCharge"))
            lblStatus.Text = "Discount: " + My.Settings.CurrencySymbol + " " + _
                discount.ToString("N2") + "     Net value: " + My.Settings.CurrencySymbol + " " + _
                tV.ToString("N2") + "     Standard Shipping: " + My.Settings.CurrencySymbol + " " + _
                shipCharge.ToString("N2") + "     Total: " + My.Settings.CurrencySymbol + " " + (tV + shipCharge).ToString("N2")
            ' Shipping is added after the status text is built, so the returned value and the tV
            ' field both include it.
            tV = tV + shipCharge
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to find preview order value"
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Exit Function
        End Try
        Return tV
    End Function

    ''' <summary>
    ''' Opens the price maintenance dialog for the selected line's item. When it closes with OK, the
    ''' price cache is cleared so the next ContractTest fetches the edited prices. The value 153 is
    ''' passed to loadUserPer unchanged.
    ''' </summary>
    Private Sub bntModifyItemSalesPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' find the itemnumber - then open the Item Pricing details for this item.
        ' when closed refresh price grid view for this item.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim dlg As New frmInvPricesDLG
        dlg.btnAddNewItem.Visible = False
        dlg.ToolStripSeparator6.Visible = False
        dlg.ItemNumber = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        dlg.Text = "Item selling prices for " + dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.lblUnitPrice.Text = "Unit Price " + My.Settings.CurrencySymbol ' lable to be set up in currrency format
        dlg.loadUserPer(153)
        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            itemPriceCache = "" ' resets the price cache name to blank to ensure that the most recent data is loaded
        End If
        dlg.Dispose()
    End Sub

#Region "save quotation details and print quote letter"

    Private Sub btnSaveQuo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' verify quotation details and save to database


        ' check fields  for validity
        cmbCustomerName.Background = Windows.Media.Brushes.White
        txtDiscount.Background = Windows.Media.Brushes.White
        txteMail.Background = Windows.Media.Brushes.White
        txtContact.Background = Windows.Media.Brushes.White
        txtTelNo.Background = Windows.Media.Brushes.White
        ' Collects field errors, so every bad field is highlighted in one pass. An empty line list
        ' or a missing ship method stops at once with a message instead.
        Dim ixit As Boolean = False  'used to control exit before save if error message
        ' An empty e-mail is allowed. A non-empty one must pass EMail.valid.
        If txteMail.Text <> "" Then
            If Not EMail.valid(txteMail.Text) Then
                txteMail.ToolTip = "email address format incorrect"
                txteMail.Background = Windows.Media.Brushes.Yellow
                ixit = True
            End If
        End If
        If txtDiscount.Text = "" Then txtDiscount.Text = "00.00"
        If verifyDecimalPercentage.valid(txtDiscount.Text) = False Then
            txtDiscount.ToolTip = "Discount must be in a ##.00 format"
            txtDiscount.Background = Windows.Media.Brushes.Yellow
            ixit = True
        End If

        If cmbCustomerName.Text = "" Then
            cmbCustomerName.ToolTip = "Customer name must be provided"
            cmbCustomerName.Background = Windows.Media.Brushes.Yellow
            ixit = True
        End If
        If txtContact.Text = "" Then
            txtContact.ToolTip = "Customer contact must be provided"
            txtContact.Background = Windows.Media.Brushes.Yellow
            ixit = True
        End If
        If txtTelNo.Text = "" Then
            txtTelNo.ToolTip = "Customer tel no must be provided"
            txtTelNo.Background = Windows.Media.Brushes.Yellow
            ixit = True
        End If
        If dtLines.Rows.Count = 0 Then
            System.Windows.Forms.MessageBox.Show("No items have been specified", "Save Quote Details", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Ship method must be selected", "Save Quote Details", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Stops after all the field checks, so none of the yellow highlights are lost.
        If ixit = True Then Exit Sub

        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim qt As IorderEntry
        qt = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)
        Try
            ' A new ID is requested on every save, so saving twice creates two quotations.
            QuotationID = qt.oeQuotationIDget(My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to get Quotation ID  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Exit Sub
        End Try
        ' saveQuotation resets the QuotationID field to 0 on failure, which stops the new
        ' reference from being shown below.
        saveQuotation(QuotationID)
        If QuotationID = 0 Then Exit Sub
        txtNewQuoteRef.Text = "New Quote No: " + QuotationID.ToString
    End Sub

    ''' <summary>
    ''' ID of the last saved quotation. It is read by nc_load_quote_index to preselect an entry, and
    ''' btnQuotePDF_Click requires it to be nonzero.
    ''' </summary>
    Public QuotationID As Integer
    ''' <summary>
    ''' The parameter hides the field of the same name, so the failure path must write
    ''' Me.QuotationID to mark the save as failed.
    ''' </summary>
    Private Sub saveQuotation(ByVal QuotationID As Integer)
        ' save quotation details - if error write error 
        Try
            Dim qt As IorderEntry
            qt = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)

            ' Sends the whole line table with the customer details. The discount is sent as its
            ' text percentage, and the ship method as its ShipMethodID.
            qt.insertQuotationNC(dtLines, QuotationID, cmbCustomerName.Text, txtDiscount.Text, _
                                 cmbDefaultShipMethod.SelectedValue, txteMail.Text, txtTelNo.Text, _
                                 txtContact.Text, txtAddLine1.Text, txtAddLine2.Text, txtAddLine3.Text, _
                                 txtPostCode.Text, txtCountry.Text, _
                                 My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to save Quotation details. "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Me.QuotationID = 0
        End Try

    End Sub

    ''' <summary>
    ''' Opens the PDF dialog for the last saved quotation. It passes the customer fields, the
    ''' discount amount and the tV total from the last findTotalValue, and gives the dialog its own
    ''' copy of the lines so it cannot change dtLines.
    ''' </summary>
    Private Sub btnQuotePDF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' produce the quote letter as pdf from the saved quotation

        If dtLines.Rows.Count = 0 Then
            System.Windows.Forms.MessageBox.Show("No items have been added", "Quote PDF", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If QuotationID = 0 Then
            System.Windows.Forms.MessageBox.Show("Quotation not saved", "Quote PDF", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Ship method must be selected", "Quote PDF", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If


        Dim dlg As New frmMasQuotePDFDLG
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.nc_CustName = cmbCustomerName.Text
        dlg.nc_Discount = discount
        dlg.nc_Contact = txtContact.Text
        dlg.nc_Tel = txtTelNo.Text
        dlg.nc_Email = txteMail.Text
        dlg.nc_AddLine1 = txtAddLine1.Text
        dlg.nc_AddLine2 = txtAddLine2.Text
        dlg.nc_AddLine3 = txtAddLine3.Text
        dlg.nc_AddPostCode = txtPostCode.Text
        dlg.nc_AddCountry = txtCountry.Text
        dlg.nc_tV = tV
        ' The shipping charge and method name are read again from the cached ship-method table at
        ' the current selection, rather than from the shipCharge field.
        dlg.nc_shipCharge = CDec(dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("StdCharge"))
        dlg.nc_discountpercentage = CDec(txtDiscount.Text)
        dlg.nc_ShipMethod = dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("ShipMethod")
        dlg.nc_CustQuote = True
        dlg.cmbLoc.Visible = False
        dlg.lblSelectLoc.Visible = False

        dlg.QuotationID = QuotationID
        dlg.dtOrderLines = dtLines.Copy

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
        e.Handled = True

    End Sub
#End Region

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' if backspace key suppressed if text box items pending change is lost
        ' can cause serious problems if backspace selected - ensure this is disabled while on entry 
        Dim selectedTab As TabItem = TabControl1.SelectedItem

        ' Backspace is marked handled only while the preview tab is selected. On other tabs it
        ' behaves as usual.
        If selectedTab.Name.ToString = "TabPageOrderPreview" Then
            If e.Key = Windows.Input.Key.Back Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the lines first, which may prompt the user, and then the registry settings and the
    ''' item history.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)

        ' save session data       

        saveData()
        saveIndexes()

    End Sub
    ''' <summary>
    ''' Asks whether to keep the lines. Cancel empties dtLines, but the file is still written, so an
    ''' empty table replaces the earlier saved copy. The schema is included so readData restores the
    ''' column types.
    ''' </summary>
    Private Sub saveData()
        ' save preview data for this page to an xml file using page name as file instance

        If dtLines.Rows.Count > 0 Then
            Dim NewMessage As String = MessageBox.Show("Save preview?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If NewMessage = DialogResult.Cancel Then
                dtLines.Clear()
            End If
        End If
        dtLines.WriteXml(My.Application.Info.DirectoryPath + "\" + Me.Name + ".xml", XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Saves the ship method and discount under the page's registry key, and writes the item
    ''' history to its text file. Each part has its own Try, so one failure does not stop the
    ''' others.
    ''' </summary>
    Private Sub saveIndexes()
        ' save combo box lis listing for use on restart
        Dim key As RegistryKey

        Try
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not key Is Nothing Then
                key.SetValue("sm", cmbDefaultShipMethod.SelectedValue)
                key.Close()
            Else
                ' When the page key does not exist yet, it is created level by level under the
                ' current user's Software key and the value is written to the new key.
                Dim key1 As RegistryKey
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key2 As RegistryKey = key1.CreateSubKey("Beltevex")
                Dim key3 As RegistryKey = key2.CreateSubKey(Me.Name)
                key3.SetValue("sm", cmbDefaultShipMethod.SelectedValue)
                key3.Close()
                key2.Close()
                key1.Close()
            End If
        Catch ex As Exception

        End Try


        Try
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not key Is Nothing Then
                key.SetValue("discount", txtDiscount.Text)
                key.Close()
            Else
                Dim key1 As RegistryKey
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key2 As RegistryKey = key1.CreateSubKey("Beltevex")
                Dim key3 As RegistryKey = key2.CreateSubKey(Me.Name)
                key3.SetValue("discount", txtDiscount.Text)
                key3.Close()
                key2.Close()
                key1.Close()
            End If
        Catch ex As Exception

        End Try

        ' save itemno list

        Try
            If cmbNewItem.Items.Count > 0 Then
                Dim itString As String
                ' Overwrites the history file that loadItemHistory reads on the next load.
                Dim sw As New IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "_items_index99.txt", False)

                Dim itCount As Integer
                For Each itString In cmbNewItem.Items
                    ' Empty entries are not written, but they still count toward the 25-entry
                    ' limit.
                    If itString > "" Then sw.WriteLine(itString)
                    itCount += 1
                    ' Only the first 25 combo entries are saved. For example, with 30 entries the
                    ' last 5 are dropped.
                    If itCount = 25 Then
                        Exit For
                    End If

                Next
                sw.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub


End Class
