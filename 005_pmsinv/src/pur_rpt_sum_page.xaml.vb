' Shows one month's purchase summaries in a grid, grouped by region, by item type or by the retReg
' attribute, with the group chosen by the selected tab. On load it fetches the reference tables
' (supplier attributes from the server, item types from a local XML cache or the server), styles
' the grid, and loads the current tab. Each later date or tab change calls loadPage, which asks
' the server for the month's purchase rows, then getTotals rebuilds the grid as one row per
' reference entry. The grid can also be sent to Excel or printed over several pages; lp and pc
' carry the print position between page events.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports rem_gen
Imports SharedFunctions
Imports pmsPrintFunctions
Imports System.IO

Partial Public Class pur_rpt_sum_page

    Dim locationURI As String = (My.Settings.ConnectProtocol.ToString() + "://" + My.Settings.ConnectServer.ToString() + ":" + My.Settings.ConnectPort.ToString()) + "/SrvMgr"
    ''' <summary>
    ''' Index of the next grid row to print, carried across PrintPage events so each page resumes
    ''' where the last one stopped.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Running page number for the print footer; reset to 0 with lp before each print job.
    ''' </summary>
    Private pc As Integer
    ''' <summary>
    ''' Passed as the second argument of every server call on this page.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Load flag: stays 0 until Page_Loaded has loaded the first tab, so the date and tab handlers
    ''' ignore events raised while the page is still being set up.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Supplier attribute tables from the server; table index 4 is the region list used for the reg
    ''' and retReg summaries.
    ''' </summary>
    Dim dsDetails As New DataSet
    ''' <summary>
    ''' Item type tables, read from inv_attributes.xml or the server; table index 0 is the item type
    ''' list used for the item_type summary.
    ''' </summary>
    Dim dsAttributesCache As New DataSet
    ''' <summary>
    ''' Set this before the page loads, because Page_Loaded already passes m_UserS to the server.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Public Sub New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads the reference data before the first summary, because getTotals reads dsDetails and
    ''' dsAttributesCache to build its grouped rows.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        detailsSectionLoad()
        loadValueRanges()
        'settings style
        setdg_Style()
        ' Loads whichever tab is selected at start-up; the tab's Name, not its Header, picks the
        ' grouping in loadPage.
        Dim ti As TabItem = CType(TabControlCompany.SelectedItem, TabItem)
        Call loadPage(ti.Name.ToString)
        ' Set last, so the ValueChanged and SelectionChanged handlers start reloading only after
        ' the first load has finished.
        lf = 1
    End Sub
    Private Sub statBarSettings()
        ' statbar settings
        Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim load As New frmAdmin
        If load.ShowDialog() = Windows.Forms.DialogResult.OK Then

        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        load.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Goes back when there is navigation history; otherwise it goes to HomePage.xaml so
            ' the page still closes when it was opened directly.
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim navService As NavigationService = NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim floadf As New frmAbout
        floadf.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim navService As NavigationService = NavigationService.GetNavigationService(Me)
            ' Opens the manual URL from settings in this page's navigation service; the third
            ' argument asks for external content to be sandboxed.
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + " , Error  - unable to load help file url ", ex.Message, True)
        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim navService As NavigationService = NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim excelprint As New ExcelPrintData
        ' Exports whatever table is bound to the grid, which after a load is normally the grouped
        ' table built by getTotals.
        excelprint.CopyToExcel(CType(dgv1.DataSource, DataTable), "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call printGrid()
    End Sub
    ''' <summary>
    ''' Prints in portrait after the user confirms the print dialog; printDoc_PrintPage does the
    ''' drawing, one call per page.
    ''' </summary>
    Private Sub printGrid()
        Dim prd As New PrintDocument
        prd.DefaultPageSettings.Landscape = False
        Dim ti As TabItem = CType(TabControlCompany.SelectedItem, TabItem)
        prd.DocumentName = Me.Title
        ' The handler is attached to a new PrintDocument on each print, so it is attached only
        ' once per job.
        AddHandler prd.PrintPage, New PrintPageEventHandler(AddressOf printDoc_PrintPage)
        Dim dialog As New System.Windows.Forms.PrintDialog
        dialog.Document = prd
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Resetting the row pointer and page counter only when the user confirms makes each
            ' job start from the first row and page 1.
            lp = 0
            pc = 0
            prd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Draws one page: the account name, the report title with the tab header, the filter caption,
    ''' a rule, and column headings, then as many rows as fit, starting at lp. It sets HasMorePages
    ''' while rows remain, and the print system then calls it again for the next page.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim font As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim td As New System.Drawing.Font("Arial", 10)
            Dim line As New System.Drawing.Font("Arial", 7)

            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            ' line_height is the 7-point text height used for row spacing; line_height2 is the
            ' 10-point height used around the header block.
            Dim line_height As Single = line.GetHeight(e.Graphics)
            Dim line_height2 As Single = td.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, font, Brushes.Black, leftMargin, topMargin)
            ' Two 10-point line heights leave a gap below the 14-point account name.
            topMargin += line_height2
            topMargin += line_height2
            Dim ti As TabItem = CType(TabControlCompany.SelectedItem, TabItem)
            e.Graphics.DrawString("Purchase Summaries - " + ti.Header.ToString, td, Brushes.Black, leftMargin, topMargin)
            topMargin += line_height2
            topMargin += line_height
            e.Graphics.DrawString("filter: " + txtCaptionText.Text, line, Brushes.Black, leftMargin, topMargin)
            topMargin += line_height2


            ' Horizontal rule across the full margin width, under the header block.
            Dim pt1 As New Point(e.MarginBounds.Left, topMargin)
            Dim pt2 As New Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Pens.Black, pt1, pt2)

            topMargin += line_height

            ' Counts only visible columns, so hidden columns such as RegionID or ItemTypeID take
            ' no page width.
            Dim printcolumn As Integer = 0
            For i As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then
                    printcolumn = printcolumn + 1
                End If
            Next
            ' The margin width is split evenly over the visible columns. For example, a width of
            ' 650 over 4 columns gives 162.5, which becomes 162 when stored as an Integer.
            Dim cellswidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            cellswidth = cellswidth / printcolumn
            For i As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, line, Brushes.Black, leftMargin, topMargin)
                    leftMargin += cellswidth
                End If
            Next
            topMargin += line_height2
            leftMargin = e.MarginBounds.Left

            ' One StringFormat is reused for every cell; its Trimming is changed per column below.
            Dim string_format As New StringFormat
            ''lines 
            Dim lines_used As Single = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (line_height + line_height))

            ' lines_used above is the number of rows that fit: each row takes two 7-point line
            ' heights, and 25 units are kept clear for the footer. With Bottom 1000, topMargin 200
            ' and line_height 10, (1000 - 25 - 200) / 20 = 38.75, rounded to 39 rows.
            Dim k As Integer = 0
            Do While k < lines_used
                ' Stops early on the last page once every grid row has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit Do
                End If
                For j As Integer = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(j).Visible = True Then
                        Dim rectangle As New RectangleF(leftMargin, topMargin, cellswidth, line_height)
                        ' Every column but the last trims with an ellipsis at its cell width; the
                        ' last column is drawn untrimmed.
                        If j < dgv1.Columns.Count - 1 Then
                            string_format.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            string_format.Trimming = StringTrimming.None
                        End If
                        ' Date cells with a value are reparsed and printed as a short date only;
                        ' an empty date cell falls through and prints its empty formatted value.
                        If dgv1.Rows(lp).Cells(j).ValueType.ToString() = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(j).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(j).FormattedValue.ToString).ToShortDateString, line, Brushes.Black, rectangle, string_format)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(j).FormattedValue.ToString, line, Brushes.Black, rectangle, string_format)
                        End If

                        leftMargin += cellswidth
                    End If
                Next

                ' Rows advance by two 7-point heights, which leaves a blank gap between printed
                ' rows.
                topMargin += line_height
                topMargin += line_height
                leftMargin = e.MarginBounds.Left
                k += 1
                ' lp advances with k, so the next page resumes from the first row not yet printed.
                lp += 1
            Loop

            ' Asks for another page while grid rows remain; each further call starts from lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False

            End If

            'tag footer
            Dim pt11 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            ' The footer rule sits 15 units above the bottom margin, with the page number and the
            ' print date and user drawn at the margin itself.
            Dim pt21 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, pt11, pt21)
            ' The page number goes up once per printed page.
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, line, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, line, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            string_format.Dispose()
            font.Dispose()
            td.Dispose()
            line.Dispose()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + " , Error  - unable to print transactions  ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Fetches the supplier attribute tables once per page instance: it calls the server only while
    ''' dsDetails has no tables, and stores a copy of the result. It returns False after logging a
    ''' failure; Page_Loaded does not check the result.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try
            If dsDetails.Tables.Count = 0 Then
                Dim IadministrationProps As Iadministration = _
                 CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
                ' Activator.GetObject gives a remoting proxy for the endpoint, so the call runs on
                ' the server.
                dsDetails = IadministrationProps.loadSuppAttributes(My.Settings.UserID, m_UserS).Copy()
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + " , Error  - unable to load customer attributes ", ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''load attributes
    Private Function loadValueRanges() As Boolean
        ' Fills dsAttributesCache for the item_type summary, preferring the local file over a
        ' server round trip.
        Try
            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ''load speed the datasets on the xml file 

            Try

                ' Whenever inv_attributes.xml exists next to the application, it is used as is and
                ' the server is not asked; the file is replaced only by getItemValueRangesDB.
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\inv_attributes.xml") Then
                    Dim readerSettings As New System.Xml.XmlReaderSettings
                    ' Reads the cache with DTD processing turned off.
                    readerSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                    Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(My.Application.Info.DirectoryPath + "\inv_attributes.xml", readerSettings)
                        dsAttributesCache.ReadXml(reader)
                    End Using
                Else
                    ' With no cache file yet, the data comes from the server, which also writes
                    ' the file for later loads.
                    Call getItemValueRangesDB()
                End If


            Catch ex As Exception
                ErrorMsgWrite.WriteMsg(Me.Title + " , Error  - unable to read attributes file  ", ex.Message, True)
                ' An unreadable or broken cache file is logged, then the data is fetched from the
                ' server again and the file is rewritten.
                Call getItemValueRangesDB()
            End Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + " , Error  - unable to load attributes", ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Replaces dsAttributesCache with a copy of the server's item type tables, then tries to save
    ''' them as inv_attributes.xml. It returns False only when the server call fails.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean
        Try
            ' Cleared first so a failed fetch does not leave data half read from a broken file.
            dsAttributesCache.Clear()
            Dim IadministrationProps As Iadministration = _
             CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsAttributesCache = IadministrationProps.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy()

            ' A failure to save the local copy is only logged; the data already fetched stays in
            ' use for this session.
            Try
                ''''write to xml table 
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml", XmlWriteMode.WriteSchema)

            Catch ex As Exception
                ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to save attributes locally  ", ex.Message, True)
            End Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to load attributes", ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    Private Sub wfdateTimePicker_ValueChanged(sender As Object, e As EventArgs)
        ' Ignores changes made while the page is still loading (lf is 0 until Page_Loaded ends).
        If lf = 0 Then
            Exit Sub
        End If
        Dim ti As TabItem = CType(TabControlCompany.SelectedItem, TabItem)
        Call loadPage(ti.Name.ToString)
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As EventArgs)
        ' Changing Value raises ValueChanged, which reloads the current tab; AddMonths keeps a
        ' valid day (for example, the 31st moved back a month becomes that month's last day), and
        ' only the year and month are used.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(1)
    End Sub

    Private Sub TabControlCompany_SelectionChanged(sender As Object, e As EventArgs)
        ' Same load guard as the date handler, so start-up tab selection does not trigger a second
        ' load.
        If lf = 0 Then
            Exit Sub
        End If
        Dim ti As TabItem = CType(TabControlCompany.SelectedItem, TabItem)
        Call loadPage(ti.Name.ToString)
    End Sub
    'load page function 
    Private Sub loadPage(ByVal tabName As String)
        ' Maps each tab's Name to the attribute key the server and getTotals expect; a tab name
        ' not listed here loads nothing.
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Select Case tabName
            Case "TabPageRegion"
                Call loadbyAttribute("reg", tabName)
            Case "TabPageItemType"
                Call loadbyAttribute("item_type", tabName)
            Case "TabPageRetReg"
                Call loadbyAttribute("retReg", tabName)

        End Select

        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub setdg_Style()
        With dgv1
            .Columns.Clear()
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            ' AutoGenerateColumns lets each table bound by getTotals bring its own columns; Fill
            ' mode stretches them over the grid width.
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
    ''' <summary>
    ''' Fetches the selected month's purchase rows for one attribute, binds them, lets getTotals
    ''' replace them with one row per reference entry, then sums those rows into the caption. Any
    ''' failure is logged and leaves the grid with whatever was bound last.
    ''' </summary>
    Private Sub loadbyAttribute(ByVal Attribute As String, ByVal tabname As String)
        Try
            Dim supThis As New glExtTransactionsdata
            With supThis
                ' The range covers the whole calendar month of the picker, whatever day is
                ' selected. For a 30-day month it runs from day 1 at 00:00:00 to day 30 at
                ' 23:59:59.
                .fromDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
                .tillDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, Date.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)
                .AccountID = 0
                .strEntity = Attribute
            End With
            ' Remoting proxy for the reports service at the same endpoint as the other server
            ' calls.
            Dim IreportsS As IsuppReports = _
               CType(Activator.GetObject(GetType(IsuppReports), locationURI), IsuppReports)

            ' The raw rows are bound first because getTotals reads them back from the grid's cells
            ' to group them.
            dgv1.DataSource = IreportsS.purchasesAttribute(supThis, My.Settings.UserID, m_UserS)
            Dim reportdesc As String = ""

            Dim TotPurchases As Decimal
            If Attribute = "item_type" Then
                reportdesc = "Item Category"
                ' After this call the grid holds one row per item type, with NetPurchases as
                ' formatted text; the loop below sums those rows.
                Call getTotals(Attribute)
                For inte As Integer = 0 To dgv1.Rows.Count - 1
                    ' Late-bound addition converts each cell's value to a number before adding it
                    ' to the running decimal.
                    TotPurchases = dgv1.Rows(inte).Cells("NetPurchases").Value + TotPurchases
                Next
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) + " " + wfdateTimePicker.Value.Year.ToString + "   Net Value: " + My.Settings.CurrencySymbol + " " + TotPurchases.ToString("N2")

            ElseIf Attribute = "reg" Then
                reportdesc = "Region"
                Call getTotals(Attribute)
                For inte As Integer = 0 To dgv1.Rows.Count - 1
                    ' The region total adds net, shipping and tax for each grouped row. For
                    ' example, rows of 100 + 10 + 5 and 50 + 0 + 2.5 give 167.50.
                    TotPurchases = dgv1.Rows(inte).Cells("NetPurchases").Value + TotPurchases + dgv1.Rows(inte).Cells("Shipping").Value + dgv1.Rows(inte).Cells("Tax").Value
                Next
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) + " " + wfdateTimePicker.Value.Year.ToString + "   Total Value: " + My.Settings.CurrencySymbol + " " + TotPurchases.ToString("N2")
            ElseIf Attribute = "retReg" Then

                reportdesc = "Region"
                Call getTotals(Attribute)

                ' Same sum as the reg case, over the region rows that getTotals built for retReg.
                For inte As Integer = 0 To dgv1.Rows.Count - 1
                    TotPurchases = dgv1.Rows(inte).Cells("NetPurchases").Value + TotPurchases + dgv1.Rows(inte).Cells("Shipping").Value + dgv1.Rows(inte).Cells("Tax").Value
                Next
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) + " " + wfdateTimePicker.Value.Year.ToString + "   Total Value: " + My.Settings.CurrencySymbol + " " + TotPurchases.ToString("N2")

            End If

        Catch ex As Exception
            Dim msg As String = Me.Title + ",unable to load supplier attribute summary " + Attribute
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Regroups the raw purchase rows now in the grid by a reference list: it copies the region
    ''' table (reg, retReg) or the item type table (item_type), adds text total columns, and fills
    ''' them by scanning every grid row for each reference row. The copy then becomes the grid's
    ''' source.
    ''' </summary>
    Private Sub getTotals(ByVal Attrib As String)
        Try
            ''local indexers 
            Dim ln As Integer
            Dim lo As Integer

            If Attrib = "reg" Then
                ' A copy keeps dsDetails unchanged, so the added columns do not collect on the
                ' shared table over repeated loads.
                Dim tabel As System.Data.DataTable = dsDetails.Tables(4).Copy
                tabel.Columns.Add("NetPurchases", GetType(String))
                tabel.Columns.Add("Shipping", GetType(String))
                tabel.Columns.Add("Tax", GetType(String))
                tabel.Columns.Add("Total", GetType(String))
                Dim totNet As Decimal
                Dim totShipping As Decimal
                Dim totTax As Decimal
                ' Each region starts its totals at zero, so a region with no purchases shows 0.00,
                ' and grid rows whose Region matches no listed region are left out.
                For ln = 0 To tabel.Rows.Count - 1
                    totNet = 0
                    totShipping = 0
                    totTax = 0
                    For lo = 0 To dgv1.Rows.Count - 1
                        ' String.Compare returning 0 means exact, case-sensitive equality between
                        ' the row's region and the listed region.
                        If String.Compare(dgv1.Rows(lo).Cells("Region").Value, tabel.Rows(ln).Item("Region")) = 0 Then
                            totNet = totNet + dgv1.Rows(lo).Cells("NetPurchases").Value
                            totShipping = totShipping + dgv1.Rows(lo).Cells("Shipping").Value
                            totTax = totTax + dgv1.Rows(lo).Cells("Tax").Value
                        End If
                    Next
                    ' Totals are stored as N2 text, for example 1234.5 becomes "1,234.50" with a
                    ' comma group separator, which is why the added columns are of type String.
                    tabel.Rows(ln).Item("Tax") = totTax.ToString("N2")
                    tabel.Rows(ln).Item("Shipping") = totShipping.ToString("N2")
                    tabel.Rows(ln).Item("NetPurchases") = totNet.ToString("N2")
                    tabel.Rows(ln).Item("Total") = (totNet + totShipping + totTax).ToString("N2")
                Next
                ' Commits the filled values as the table's current state before binding.
                tabel.AcceptChanges()
                ' Hidden mapping keeps the ID column out of the columns the grid binds to, so it
                ' is neither shown nor printed.
                tabel.Columns("RegionID").ColumnMapping = MappingType.Hidden

                ' Unbinding first makes the grid drop the raw rows' columns before it generates
                ' columns for the new table.
                dgv1.DataSource = Nothing
                dgv1.DataSource = tabel
            ElseIf Attrib = "item_type" Then
                ' A copy of the cached item type list, so dsAttributesCache keeps its original
                ' columns across reloads.
                Dim tabel As System.Data.DataTable = dsAttributesCache.Tables(0).Copy
                tabel.Columns.Add("ItemCategory", GetType(String))
                tabel.Columns.Add("NetPurchases", GetType(String))
                Dim totNet As Decimal
                For ln = 0 To tabel.Rows.Count - 1
                    totNet = 0
                    For lo = 0 To dgv1.Rows.Count - 1
                        ' Raw rows are matched on their Category value against each item type's
                        ' ItemType.
                        If String.Compare(dgv1.Rows(lo).Cells("Category").Value, tabel.Rows(ln).Item("ItemType")) = 0 Then
                            totNet = totNet + dgv1.Rows(lo).Cells("NetPurchases").Value
                        End If
                    Next
                    ' ItemType is copied into a visible ItemCategory column because ItemType
                    ' itself is hidden below.
                    tabel.Rows(ln).Item("ItemCategory") = tabel.Rows(ln).Item("ItemType")
                    tabel.Rows(ln).Item("NetPurchases") = totNet.ToString("N2")
                Next
                tabel.AcceptChanges()
                ' Both the ID and the original ItemType columns are hidden, leaving ItemCategory
                ' and NetPurchases visible along with any other columns in the cached table.
                tabel.Columns("ItemTypeID").ColumnMapping = MappingType.Hidden
                tabel.Columns("ItemType").ColumnMapping = MappingType.Hidden
                dgv1.DataSource = Nothing
                dgv1.DataSource = tabel
            ElseIf Attrib = "retReg" Then

                ' Builds the same region table as the reg case, over the rows the server returned
                ' for retReg.
                Dim tabel As System.Data.DataTable = dsDetails.Tables(4).Copy
                tabel.Columns.Add("NetPurchases", GetType(String))
                tabel.Columns.Add("Shipping", GetType(String))
                tabel.Columns.Add("Tax", GetType(String))
                tabel.Columns.Add("Total", GetType(String))
                Dim totNet As Decimal
                Dim totShipping As Decimal
                Dim totTax As Decimal
                For ln = 0 To tabel.Rows.Count - 1
                    totNet = 0
                    totShipping = 0
                    totTax = 0
                    For lo = 0 To dgv1.Rows.Count - 1
                        If String.Compare(dgv1.Rows(lo).Cells("Region").Value, tabel.Rows(ln).Item("Region")) = 0 Then
                            totNet = totNet + dgv1.Rows(lo).Cells("NetPurchases").Value
                            totShipping = totShipping + dgv1.Rows(lo).Cells("Shipping").Value
                            totTax = totTax + dgv1.Rows(lo).Cells("Tax").Value
                        End If
                    Next
                    tabel.Rows(ln).Item("Tax") = totTax.ToString("N2")
                    tabel.Rows(ln).Item("Shipping") = totShipping.ToString("N2")
                    tabel.Rows(ln).Item("NetPurchases") = totNet.ToString("N2")
                    tabel.Rows(ln).Item("Total") = (totNet + totShipping + totTax).ToString("N2")
                Next
                tabel.AcceptChanges()
                tabel.Columns("RegionID").ColumnMapping = MappingType.Hidden
                dgv1.DataSource = Nothing
                dgv1.DataSource = tabel

            End If

        Catch ex As Exception
            Dim msg As String = Me.Title + ",unable to get totals (" + Attrib + ")"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub


End Class
