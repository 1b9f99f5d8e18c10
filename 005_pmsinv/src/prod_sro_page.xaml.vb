Imports System.Data
Imports System.Web

Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.win32
Imports System.Drawing
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports pmsPrintFunctions
Imports SharedFunctions
Imports rem_gen

Public Class prod_sro_page

    'variables required to run this form
    Dim dtPreview As New DataTable("order_lines")
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Load flag. loadPage and rlines do nothing while this is 0. Page_Loaded sets it to 1 only
    ''' after the tables, grids and location combo are ready, so SelectionChanged events raised
    ''' during setup never call the server early.
    ''' </summary>
    Dim lf As Integer
    Private m_UserS As String

    'records dt and dataset for cache data on users menu
    Dim dtIndex As New DataTable
    Dim dsAttributesCache As New DataSet

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    '---- The Loaded event occurs when the Window has been laid out, rendered, 
    '     and is ready for interaction.
    Private Sub Page_Loaded(ByVal sender As System.Object, _
            ByVal e As System.EventArgs)
        statBarSettings()
        Try
            'set the delivery time
            txtDeliveryTime.Text = "1000"
            Try
                Dim objreg As RegistryKey
                objreg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not objreg Is Nothing Then
                    ' The saved value replaces the "1000" default. If the key exists without the
                    ' value, "0800" is used. If the key is missing, "1000" stays. Any failure
                    ' gives "0800".
                    txtDeliveryTime.Text = objreg.GetValue("DeliveryTime", "0800")
                    objreg.Close()
                End If
            Catch ex As Exception
                txtDeliveryTime.Text = "0800"
            End Try

            'structure of the preview table
            tableSchema()
            'load all current item attributes e.g. manufacturer into cache
            loadAttributes()
            'Style the layout of datagrids
            setdgvPrint_style()
            'Set preview table create table 
            setdgvPreview_style()

            'load the datagrids with data, if no company has been selected this next step must be run 
            'if your not running a seperate load button
            lf = 1
            Dim tb As TabItem = TabControl1.SelectedItem
            loadPage(tb.Name.ToString)

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to load form "
            WriteMsg(strf, ex.Message, True)
        End Try

    End Sub

    Private Sub statBarSettings()

    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAdmin As New frmAdmin

        If frmAdmin.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        frmAdmin.Dispose()
    End Sub
    '
    ' ---- Close current page
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then

                Me.NavigationService.GoBack()
            Else
                Dim navService As NavigationService = _
                    NavigationService.GetNavigationService(Me)

                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim formAbout As New frmAbout
        formAbout.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            'http://msdn.microsoft.com/en-us/library/system.windows.navigation.navigationservice.navigate(v=VS.90).aspx
            Dim navService As NavigationService = _
                NavigationService.GetNavigationService(Me)

            ' manualURL must be an absolute URI.
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to load help file url "
            WriteMsg(strf, ex.Message, True)
        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navService As NavigationService = _
                    NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to close "
            WriteMsg(strf, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tb As TabItem = TabControl1.SelectedItem
        If tb.Name.ToString = "TabPageReleaseLines" Then
            Dim cdt As New ExcelPrintData
            cdt.CopyToExcel(dgvPrint.DataSource, "")
        ElseIf tb.Name.ToString = "TabPagePreviewLines" Then
            Dim cdt As New ExcelPrintData
            cdt.CopyToExcel(dgvPreview.DataSource, "")
        End If

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'do both print options? or let user select which
        'print recorded order list OR preview list
        Dim tb As TabItem = TabControl1.SelectedItem
        If tb.Name.ToString = "TabPageReleaseLines" Then
            dgvOrderLinesToPrint()
        ElseIf tb.Name.ToString = "TabPagePreviewLines" Then
            ' The Preview print header shows this caption.
            Me.txtCaptionText.Text = "Preview"
            dgvPreviewPrint()
        End If

    End Sub

#Region "Print Transaction lines "
    'set the print data first 
    '-------------- printing DGV data -------------
    Private Sub dgvOrderLinesToPrint()
        Dim pdoc As New Drawing.Printing.PrintDocument
        pdoc.DefaultPageSettings.Landscape = True

        'Print from the TabControl
        Dim tb As TabItem = TabControl1.SelectedItem

        pdoc.DocumentName = Me.Title
        AddHandler pdoc.PrintPage, AddressOf dgvOrderLinesToPrint_PrintPage

        ' Make a reference to the dialog.
        Dim PrintDialog1 As New Windows.Forms.PrintDialog
        PrintDialog1.Document = pdoc
        Dim dig As DialogResult = PrintDialog1.ShowDialog

        If dig = Windows.Forms.DialogResult.OK Then
            ' lp (the grid row to print next) and pc (the page number) carry over between
            ' PrintPage calls, because each call draws one page and resumes from lp. Both must be
            ' zeroed before every Print.
            lp = 0
            pc = 0
            pdoc.Print()
        End If

        ' attach a event handler which will be called by the framework
        ' when the printing routine wants to print a page

    End Sub
    ''' <summary>
    ''' Both print routines share lp and pc. Each routine resets them before it starts printing.
    ''' </summary>
    Private lp As Integer
    Private pc As Integer

    Private Sub dgvOrderLinesToPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'One of the print events occurs before you can print. The BeginPrint event: Occurs when the Print 
            'method is called and before the first page of the document prints. The PrintPage event occurs before 
            'a page prints. The EndPrint event occurs when the last page of the document has printed.

            'The Graphics object that you use to draw to the printed page is stored on e.Graphics. The drawing 
            'commands, such as DrawString, are available as methods of e.Graphics. DrawString requires several 
            'parameters: the string to draw, a Font object, a Brush object, and the area in which to draw the 
            'string.

            Dim tCols As Integer
            Dim counter As Integer
            Dim headerFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim rowFont As New Font("Arial", 10)
            Dim printFont As New Font("Arial", 7)

            Dim numChars As Integer

            Dim leftMargin As Single
            Dim topMargin As Single
            Dim lineHeight As Single
            Dim lineHeightRowFont As Single

            leftMargin = e.MarginBounds.Left
            topMargin = e.MarginBounds.Top

            lineHeight = printFont.GetHeight(e.Graphics)
            lineHeightRowFont = rowFont.GetHeight(e.Graphics)

            'Print account & Company name
            e.Graphics.DrawString(My.Settings.AccountName, headerFont, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + lineHeightRowFont
            'Print form name 
            topMargin = topMargin + lineHeightRowFont

            '-----getting the style of the table
            Dim tb As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title.ToString, rowFont, Brushes.Black, leftMargin, topMargin)
            'print tab name
            topMargin = topMargin + lineHeightRowFont
            topMargin = topMargin + lineHeight
            e.Graphics.DrawString(tb.Header.ToString, printFont, Brushes.Black, leftMargin, topMargin)
            'Print table header
            topMargin = topMargin + lineHeightRowFont


            Dim TabLinePointStart As New Point(e.MarginBounds.Left, CInt(topMargin))
            Dim TabLinePointEnd As New Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, TabLinePointStart, TabLinePointEnd)
            topMargin = topMargin + lineHeight

            '----- Set the column widths.
            'get number of visible columns
            For counter = 0 To Me.dgvPrint.Columns.Count - 1
                If dgvPrint.Columns(counter).Visible = True Then tCols += 1
            Next
            ' Every visible column gets an equal share of the printable width. For example, a
            ' width of 1000 with 8 visible columns gives 125 per column, and numChars is that
            ' width, not a character count.
            numChars = (e.MarginBounds.Right - e.MarginBounds.Left)
            numChars = numChars / tCols  'find width of visible columns
            '----- Print the headers
            For counter = 0 To Me.dgvPrint.Columns.Count - 1
                If dgvPrint.Columns(counter).Visible = True Then
                    e.Graphics.DrawString(dgvPrint.Columns(counter).HeaderText.ToString, printFont, Brushes.Black, leftMargin, topMargin)
                    leftMargin = leftMargin + numChars
                End If
            Next
            'new line
            topMargin = topMargin + lineHeightRowFont

            ' Determine how many lines fit on each page.
            ' Find index of last complete line. Divide by 2 as line and row for each item
            Dim linesPerPage As Integer
            leftMargin = e.MarginBounds.Left
            Dim str As New StringFormat
            Dim rec As RectangleF
            ' Each row takes two lineHeights: one for the text and one for the gap. 25 units are
            ' kept above the bottom margin for the footer line at Bottom-15. For example, with
            ' bottom 1000, top 200 and lineHeight 11, (1000-25-200)/22 = 35.2, which gives 35
            ' rows.
            linesPerPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (lineHeight + lineHeight))

            'lines 
            ' Print each line of the file.print row and then next line print cell data
            Dim count As Integer = 0

            While count < linesPerPage
                If lp = Me.dgvPrint.Rows.Count Then Exit While  'dont go past number of exported orders

                For counter = 0 To Me.dgvPrint.Columns.Count - 1
                    If dgvPrint.Columns(counter).Visible = True Then
                        rec = New RectangleF(leftMargin, topMargin, numChars, lineHeight)
                        ' Only the grid's last column, when it is visible, is drawn without an
                        ' ellipsis. The cell rectangle still clips its text.
                        If counter < dgvPrint.Columns.Count - 1 Then
                            str.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            str.Trimming = StringTrimming.None
                        End If
                        ' Date cells are parsed back from their formatted text and printed as a
                        ' short date, so any time part is dropped. Parsing and formatting both use
                        ' the current culture.
                        If Me.dgvPrint.Rows(lp).Cells(counter).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(Me.dgvPrint.Rows(lp).Cells(counter).FormattedValue) <> "" _
                        Then
                            e.Graphics.DrawString(DateTime.Parse(Me.dgvPrint.Rows(lp).Cells(counter).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rec, str)
                        Else
                            e.Graphics.DrawString(Me.dgvPrint.Rows(lp).Cells(counter).FormattedValue.ToString, printFont, Brushes.Black, rec, str)
                        End If
                        leftMargin = leftMargin + numChars
                    End If
                Next counter
                'two new lines
                topMargin = topMargin + lineHeight
                topMargin = topMargin + lineHeight

                leftMargin = e.MarginBounds.Left
                count += 1
                lp += 1

            End While
            'if end of page print footer

            ' If more lines exist, print another page.
            If lp < Me.dgvPrint.Rows.Count Then
                ' While rows remain, the framework calls this handler again for the next page.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'print line above footer
            Dim LinePointStart As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim LinePointEnd As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, LinePointStart, LinePointEnd)

            ' print date and time at bottom 
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, _
                CSng(e.MarginBounds.Right - 50), _
                e.MarginBounds.Bottom)
            ' The footer is drawn at MarginBounds.Bottom, which places it inside the bottom margin
            ' below the rule.
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & _
            My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, _
                e.MarginBounds.Bottom)
            str.Dispose()
            headerFont.Dispose()
            rowFont.Dispose()
            printFont.Dispose()

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to print transactions  "
            WriteMsg(strf, ex.Message, True)
        End Try
    End Sub
    '
    '
    '-------------- printing DGV data -  standard print -----------------------
    Private Sub dgvPreviewPrint()
        Dim pdoc As New Drawing.Printing.PrintDocument
        pdoc.DefaultPageSettings.Landscape = True

        pdoc.DocumentName = Me.Title
        AddHandler pdoc.PrintPage, AddressOf dgvPreviewPrint_PrintPage

        ' Make a reference to the dialog.
        Dim PrintDialog1 As New Windows.Forms.PrintDialog
        PrintDialog1.Document = pdoc
        Dim dig As DialogResult = PrintDialog1.ShowDialog

        If dig = Windows.Forms.DialogResult.OK Then

            lp = 0
            pc = 0
            pdoc.Print()
        End If

        ' attach a event handler which will be called by the framework
        ' when the printing routine wants to print a page

    End Sub

    Private Sub dgvPreviewPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'One of the print events occurs before you can print. The BeginPrint event: Occurs when the Print 
            'method is called and before the first page of the document prints. The PrintPage event occurs before 
            'a page prints. The EndPrint event occurs when the last page of the document has printed.

            'The Graphics object that you use to draw to the printed page is stored on e.Graphics. The drawing 
            'commands, such as DrawString, are available as methods of e.Graphics. DrawString requires several 
            'parameters: the string to draw, a Font object, a Brush object, and the area in which to draw the 
            'string.

            Dim tCols As Integer
            Dim counter As Integer
            Dim headerFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim rowFont As New Font("Arial", 10)
            Dim printFont As New Font("Arial", 7)

            Dim numChars As Integer

            Dim leftMargin As Single
            Dim topMargin As Single
            Dim lineHeight As Single
            Dim lineHeightRowFont As Single

            leftMargin = e.MarginBounds.Left
            topMargin = e.MarginBounds.Top

            lineHeight = printFont.GetHeight(e.Graphics)
            lineHeightRowFont = rowFont.GetHeight(e.Graphics)

            'Print account & Company name
            e.Graphics.DrawString(My.Settings.AccountName, headerFont, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + lineHeightRowFont
            'Print form name 
            topMargin = topMargin + lineHeightRowFont

            '-----getting the style of the table. TabControl1.SelectedItem.Header.ToString
            Dim tb As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title.ToString, rowFont, Brushes.Black, leftMargin, topMargin)
            'print tab name
            topMargin = topMargin + lineHeightRowFont
            topMargin = topMargin + lineHeight
            ' The preview header adds the caption text, which the Print button sets to "Preview".
            e.Graphics.DrawString(tb.Header.ToString & "  " & Me.txtCaptionText.Text, printFont, Brushes.Black, leftMargin, topMargin)
            'Print table header
            topMargin = topMargin + lineHeightRowFont


            Dim TabLinePointStart As New Point(e.MarginBounds.Left, CInt(topMargin))
            Dim TabLinePointEnd As New Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, TabLinePointStart, TabLinePointEnd)
            topMargin = topMargin + lineHeight

            '----- Set the column widths.
            'get number of visible columns
            For counter = 0 To Me.dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(counter).Visible = True Then tCols += 1
            Next
            numChars = (e.MarginBounds.Right - e.MarginBounds.Left)
            numChars = numChars / tCols  'find width of visible columns
            '----- Print the headers
            For counter = 0 To Me.dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(counter).Visible = True Then
                    e.Graphics.DrawString(dgvPreview.Columns(counter).HeaderText.ToString, printFont, Brushes.Black, leftMargin, topMargin)
                    leftMargin = leftMargin + numChars
                End If
            Next
            'new line
            topMargin = topMargin + lineHeightRowFont

            ' Determine how many lines fit on each page.
            ' Find index of last complete line. Divide by 2 as line and row for each item
            Dim linesPerPage As Integer
            leftMargin = e.MarginBounds.Left
            Dim str As New StringFormat
            Dim rec As RectangleF
            linesPerPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (lineHeight + lineHeight))

            'lines 
            ' Print each line of the file.print row and then next line print cell data
            Dim count As Integer = 0

            While count < linesPerPage
                If lp = Me.dgvPreview.Rows.Count Then Exit While  'dont go past number of exported orders

                For counter = 0 To Me.dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(counter).Visible = True Then
                        rec = New RectangleF(leftMargin, topMargin, numChars, lineHeight)
                        If counter < dgvPreview.Columns.Count - 1 Then
                            str.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            str.Trimming = StringTrimming.None
                        End If
                        If Me.dgvPreview.Rows(lp).Cells(counter).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(Me.dgvPreview.Rows(lp).Cells(counter).FormattedValue) <> "" _
                        Then
                            e.Graphics.DrawString(DateTime.Parse(Me.dgvPreview.Rows(lp).Cells(counter).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rec, str)
                        Else
                            e.Graphics.DrawString(Me.dgvPreview.Rows(lp).Cells(counter).FormattedValue.ToString, printFont, Brushes.Black, rec, str)
                        End If
                        leftMargin = leftMargin + numChars
                    End If
                Next counter
                'two new lines
                topMargin = topMargin + lineHeight
                topMargin = topMargin + lineHeight

                leftMargin = e.MarginBounds.Left
                count += 1
                lp += 1

            End While
            'if end of page print footer

            ' If more lines exist, print another page.
            If lp < Me.dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'print line above footer
            Dim LinePointStart As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim LinePointEnd As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, LinePointStart, LinePointEnd)

            ' print date and time at bottom 
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, _
                CSng(e.MarginBounds.Right - 50), _
                e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & _
            My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, _
                e.MarginBounds.Bottom)
            str.Dispose()
            headerFont.Dispose()
            rowFont.Dispose()
            printFont.Dispose()

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to print transactions  "
            WriteMsg(strf, ex.Message, True)
        End Try
    End Sub
#End Region

#Region "Attributes"
    'needed to run this form
    Private Function loadAttributes() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            'load the item or arented attributes from file, if fails go to db
            Try
                ' The local file is preferred. The server is asked only when the file is missing
                ' or cannot be read, so an existing file is used as it stands.
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml")
                Else
                    getItemValueRangesDB()
                End If
            Catch ex As Exception
                Dim strf As String = Title & " , Error  - unable to read attributes file  "
                WriteMsg(strf, ex.Message, True)
                getItemValueRangesDB()
            End Try
            '
            '
            Dim dt As New DataTable
            Dim dr As DataRow

            ' Table 3 of the cache must have LocationTypeID and Combined columns. A copy is used
            ' so the extra "All" row never reaches the cached dataset.
            dt = dsAttributesCache.Tables(3).Copy
            dr = dt.NewRow
            ' LocationTypeID 0 is the "All Location Types" entry and is passed to build like any
            ' other type.
            dr("LocationTypeID") = 0
            dr("Combined") = "All Location Types"
            dt.Rows.InsertAt(dr, 0)
            dt.AcceptChanges()

            cmbLocationType.SelectedValuePath = "LocationTypeID"
            cmbLocationType.DisplayMemberPath = "Combined"
            cmbLocationType.ItemsSource = dt.DefaultView
            ' Setting SelectedIndex raises cmbLocationType_SelectionChanged. loadPage returns at
            ' once here because lf is still 0 during Page_Loaded.
            cmbLocationType.SelectedIndex = 0

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to load attributes"
            WriteMsg(strf, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    Private Sub cmbLocationType_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        'rerun the current tab page load data because location type changed
        Dim tb As TabItem = TabControl1.SelectedItem
        loadPage(tb.Name.ToString)
        ' ComboBox SelectionChanged is a routed event that bubbles up to TabControl1. Marking it
        ' handled stops TabControl1_SelectionChanged from loading the page a second time for every
        ' location type change.
        e.Handled = True
    End Sub


    Private Function getItemValueRangesDB() As Boolean
        Try
            '
            '
            dsAttributesCache.Clear()
            Dim orderAdmin As iadministration = _
            CType(Activator.GetObject(GetType(iadministration), locationURI), iadministration)
            dsAttributesCache = orderAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            Try
                ' The schema is written so ReadXml restores the column types on the next load. A
                ' failed save is only reported, and the loaded data is still used.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strf As String = "Refresh , Error  - unable to save attributes locally  "
                WriteMsg(strf, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim strf As String = "Refresh , Error  - unable to load attributes"
            WriteMsg(strf, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "Preview Table Layout"
    'set control variables
    Private Sub tableSchema()
        'create the table structure to hold the orders before releasing
        dtPreview.Columns.Add("StockOrder", GetType(System.String))
        dtPreview.Columns.Add("ItemNumber", GetType(System.String))
        dtPreview.Columns.Add("Description", GetType(System.String))
        dtPreview.Columns.Add("ProcessID", GetType(System.String))
        dtPreview.Columns.Add("OrderQty", GetType(System.Int32))
        dtPreview.Columns.Add("UnitQty", GetType(System.Int32))
        dtPreview.Columns.Add("UnitDescription", GetType(System.String))
        ' addOrderLines stores a date string here and the column converts it to DateTime.
        ' addStockOrderID later overwrites it with the delivery date and time.
        dtPreview.Columns.Add("DateReq", GetType(System.DateTime))
        dtPreview.Columns.Add("ContractNo", GetType(System.String))
        ' Hidden mapping keeps ContractNo and UnitPrice out of XML written from this table.
        ' addOrderLines never fills them, so they stay DBNull.
        dtPreview.Columns("ContractNo").ColumnMapping = MappingType.Hidden
        dtPreview.Columns.Add("UnitPrice", GetType(System.Decimal))
        dtPreview.Columns("UnitPrice").ColumnMapping = MappingType.Hidden

        '
    End Sub
    Private Sub setdgvPrint_style()
        With dgvPrint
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
            ' Only the columns defined below are shown, whatever else build returns. Each
            ' DataPropertyName must match a column of the returned table. The Name values are
            ' looked up in addOrderLines, CellValidating and the level update.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            Dim dgcId As New DataGridViewTextBoxColumn
            dgcId.DataPropertyName = "ItemNumber"
            dgcId.Name = "ItemNumber"
            dgcId.HeaderText = "ItemNumber"
            dgcId.ReadOnly = True
            dgcId.FillWeight = 105
            .Columns.Add(dgcId)
            Dim dgcDesc As New DataGridViewTextBoxColumn
            dgcDesc.DataPropertyName = "Description"
            dgcDesc.Name = "Description"
            dgcDesc.ReadOnly = False
            dgcDesc.HeaderText = "Description"
            dgcDesc.FillWeight = 170
            .Columns.Add(dgcDesc)
            Dim dgcProc As New DataGridViewTextBoxColumn
            dgcProc.DataPropertyName = "ProcessID"
            dgcProc.Name = "ProcessID"
            dgcProc.HeaderText = "Process ID"
            dgcProc.Width = 55
            .Columns.Add(dgcProc)

            Dim dgcOrderLevel As New DataGridViewTextBoxColumn
            ' ReOrderLevel and ReOrderQty are the editable values that btnUpdateMinStocklevel
            ' sends to the server.
            dgcOrderLevel.DataPropertyName = "ReOrderLevel"
            dgcOrderLevel.Name = "ReOrderLevel"
            dgcOrderLevel.ReadOnly = False
            dgcOrderLevel.HeaderText = "ReOrder @"
            dgcOrderLevel.FillWeight = 70
            .Columns.Add(dgcOrderLevel)
            Dim dgcReOrder As New DataGridViewTextBoxColumn
            dgcReOrder.DataPropertyName = "ReOrderQty"
            dgcReOrder.Name = "ReOrderQty"
            dgcReOrder.ReadOnly = False
            dgcReOrder.HeaderText = "Re-OrderQty"
            dgcReOrder.FillWeight = 70
            .Columns.Add(dgcReOrder)
            Dim dgcUnit As New DataGridViewTextBoxColumn
            dgcUnit.DataPropertyName = "UnitQty"
            dgcUnit.Name = "UnitQty"
            dgcUnit.ReadOnly = True
            dgcUnit.HeaderText = "Unit"
            dgcUnit.FillWeight = 50
            .Columns.Add(dgcUnit)
            Dim dgcUnitDesc As New DataGridViewTextBoxColumn
            dgcUnitDesc.DataPropertyName = "UnitDescription"
            dgcUnitDesc.Name = "UnitDescription"
            dgcUnitDesc.HeaderText = "Unit Desc"
            dgcUnitDesc.ReadOnly = True
            dgcUnitDesc.FillWeight = 50
            .Columns.Add(dgcUnitDesc)
            Dim dgcLeadTime As New DataGridViewTextBoxColumn
            ' LeadTime is read as a number of days when a line moves to the preview.
            dgcLeadTime.DataPropertyName = "LeadTime"
            dgcLeadTime.Name = "LeadTime"
            dgcLeadTime.ReadOnly = True
            dgcLeadTime.HeaderText = "Lead Time"
            dgcLeadTime.FillWeight = 75
            .Columns.Add(dgcLeadTime)
        End With
    End Sub
    'repeat now for preview table
    Private Sub setdgvPreview_style()
        With dgvPreview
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
            .AutoGenerateColumns = True  'Cant have this false and still use the DT.DefaultView as the DS which works since some enhancement via DG_DataBindingComplete
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
            ' Columns are generated from dtPreview, so tableSchema must run before this.
            .DataSource = dtPreview
        End With
    End Sub

#End Region

    Private Sub TabControl1_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        'get the page on the tab
        Dim tb As TabItem = TabControl1.SelectedItem

        loadPage(tb.Name.ToString)

        ' Marked handled so the routed SelectionChanged does not travel on to ancestors of the tab
        ' control.
        e.Handled = True
    End Sub

    Private Sub loadPage(ByVal tabname As String)

        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If tabname = "TabPageReleaseLines" Then
            'only loadup the rlines if not done
            If dtPreview.Rows.Count = 0 Then
                rlines()
            End If
            setTextPositionsLoading()
        ElseIf tabname = "TabPagePreviewLines" Then
            dgvPreview.DataSource = dtPreview
            setTextPositionsPreview()
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub clearPreview()
        'clear the preview list
        dtPreview.Clear()
        setTextPositionsPreview()
    End Sub
    '---------------------- load order screen -------------------------------------------
    Private Sub rlines()
        Try
            If lf = 0 Then Exit Sub

            Dim orders As IinvStkReOrder = CType(Activator.GetObject(GetType(IinvStkReOrder), locationURI), IinvStkReOrder)
            ' SelectedValue is the chosen LocationTypeID, or 0 for all types.
            dgvPrint.DataSource = orders.build(cmbLocationType.SelectedValue, My.Settings.UserID, m_UserS)
            'prior to build remove any items in the preview list
            dtPreview.Clear()
            setCaptionText()
        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to load order lines to print "
            WriteMsg(strf, ex.Message, True)
            Exit Sub
        End Try

        setTextPositionsLoading()
    End Sub

#Region "Load Print DGV "

    Private Sub dgvPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvPrint.Click
        setTextPositionsLoading()


    End Sub
    Private Sub dgvPrint_Sorted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvPrint.Sorted
        setTextPositionsLoading()
    End Sub

    Private Sub btnRemovePrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPrint.SelectedRows.Count = 0 Then Exit Sub
        'remove those orders unselected
        dgvPrint.Rows.RemoveAt(dgvPrint.SelectedRows(0).Index)
        setTextPositionsLoading()

    End Sub
    Private Sub setCaptionText()
        If dgvPrint.Rows.Count > 0 Then
            txtCaptionText.Text = "Status"
            txtCaptionText.Foreground = System.Windows.Media.Brushes.Black
        Else
            txtCaptionText.Text = "No order lines need to be printed"
            txtCaptionText.Foreground = System.Windows.Media.Brushes.Red
        End If
    End Sub
    Private Sub btnPreviousPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'if no items exist leavethis method
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If dgvPrint.SelectedRows.Count > 0 AndAlso dgvPrint.SelectedRows(0).Index > 0 Then
            ' With full-row selection, moving CurrentCell to column 1 of the previous row also
            ' moves the selection.
            dgvPrint.CurrentCell = dgvPrint.Rows(dgvPrint.CurrentCell.RowIndex - 1).Cells(1)
            setTextPositionsLoading()
        End If

    End Sub
    Private Sub btnNextPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        moveOrderItemNext()
    End Sub
    '
    Private Sub moveOrderItemNext()
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If dgvPrint.SelectedRows.Count > 0 AndAlso dgvPrint.SelectedRows(0).Index < _
        dgvPrint.Rows.Count - 1 Then
            dgvPrint.CurrentCell = dgvPrint.Rows(dgvPrint.CurrentCell.RowIndex + 1).Cells(1)
            setTextPositionsLoading()
        End If
    End Sub
    '
    Private Sub setTextPositionsLoading()
        Try
            Dim index As Integer = -1
            lblPrintRow.ToolTip = "Print items index"
            ' When no row is selected the label shows "Row 0 of n" and the tooltip stays generic.
            If dgvPrint.SelectedRows.Count > 0 Then index = dgvPrint.SelectedRows(0).Index
            lblPrintRow.Text = "Row " & (index + 1).ToString & " of " & dgvPrint.Rows.Count.ToString
            If index < 0 Then Exit Sub
            setCaptionText()
            ' The value is read by column name from the grid row, so it follows the row after a
            ' sort.
            lblPrintRow.ToolTip = "Selected item: " + dgvPrint.Rows(index).Cells("ItemNumber").Value 'reversed as a result of sort
        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to read back order list"
            WriteMsg(strf, ex.Message, True)
            Exit Sub
        End Try
    End Sub

#End Region
    Private Sub dgvPrint_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPrint.CellValidating
        dgvPrint.Rows(e.RowIndex).ErrorText = ""
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim newInteger As Integer
        ' Only ReOrderQty and ReOrderLevel are checked. Each must be a whole number of 0 or more.
        If dgvPrint.Columns(e.ColumnIndex).Name = "ReOrderQty" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), newInteger) OrElse newInteger < 0 Then
                dgvPrint.CurrentCell.ErrorText = "Qty must be a number"
                e.Cancel = True
            Else
                Me.dgvPrint.CurrentCell.ErrorText = "--" ' to reset the arrow after an error appears
                Me.dgvPrint.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvPrint.Columns(e.ColumnIndex).Name = "ReOrderLevel" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), newInteger) OrElse newInteger < 0 Then
                dgvPrint.CurrentCell.ErrorText = "Qty must be a number"
                e.Cancel = True
            Else
                Me.dgvPrint.CurrentCell.ErrorText = "--" ' to reset the arrow after an error appears
                Me.dgvPrint.CurrentCell.ErrorText = ""
            End If

        End If
    End Sub

#Region "Load Preview list"
    'for testing use current shown items in print grid
    Private Sub btnLoadOrderLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        ' The added line has already been removed from the grid, so this only moves the selection
        ' on and refreshes the label.
        If Not addOrderLines() Then Exit Sub

        moveOrderItemNext()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    '
    Private Sub btnAddAllOrderLines_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        Dim numRecs As Integer = dgvPrint.Rows.Count
        ' The bound is fixed at the starting row count. Each pass moves the selected row out of
        ' the grid, and the loop stops early when the grid empties or a move fails.
        For i As Integer = 0 To dgvPrint.Rows.Count - 1
            If dgvPrint.Rows.Count = 0 Then Exit Sub
            If Not addOrderLines() Then Exit Sub

        Next
    End Sub
    '
    Private Function addOrderLines() As Boolean
        Try
            Dim dr As DataRow
            'assuming selected index = 0 since line removed every time
            dr = dtPreview.NewRow
            ' DateReq is today plus the row's lead time in days, stored without a time. For
            ' example, a lead time of 5 on the 10th gives the 15th.
            dr("DateReq") = Now.AddDays(dgvPrint.SelectedRows(0).Cells("Leadtime").Value).ToShortDateString
            dr("ItemNumber") = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value
            dr("Description") = dgvPrint.SelectedRows(0).Cells("Description").Value
            dr("OrderQty") = dgvPrint.SelectedRows(0).Cells("ReOrderQty").Value
            dr("UnitQty") = dgvPrint.SelectedRows(0).Cells("UnitQty").Value
            dr("UnitDescription") = dgvPrint.SelectedRows(0).Cells("UnitDescription").Value
            'insert into begin for top view
            dtPreview.Rows.InsertAt(dr, 0)
            dtPreview.AcceptChanges()
            dgvPrint.Rows.RemoveAt(dgvPrint.SelectedRows(0).Index)
            ' The delivery date picker is set to the latest DateReq in the preview, so the default
            ' date covers every line's lead time. For example, lead times of 3 and 7 days give
            ' today+7.
            addReqDate()

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to load order line "
            WriteMsg(strf, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Private Function addReqDate() As Boolean
        'set the reqdate control with the latest required date
        Try
            If dtPreview.Rows.Count = 0 Then
                addReqDate = False
                Exit Function
            End If
            Dim dt As DateTime = DateTime.Parse(dtPreview.Rows(0)("DateReq"))
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                If dt < DateTime.Parse(dtPreview.Rows(i)("DateReq")) _
                Then
                    dt = DateTime.Parse(dtPreview.Rows(i)("DateReq"))
                End If
            Next
            Me.wfDateTimeSetDeliveryDate.Value = dt

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to add date required "
            WriteMsg(strf, ex.Message, True)
            Return False
        End Try
        Return True

    End Function


#End Region
    Private Sub btnUpdateMinStocklevel_Click(sender As Object, e As System.EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If dgvPrint.SelectedRows.Count = 0 Then Exit Sub

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim updateItem As IInventoryForm = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            ' Only ItemNumber, ReOrderLevel and ReOrderQty come from the selected row. The other
            ' arguments are fixed literals.
            updateItem.updateDetails( _
                dgvPrint.SelectedRows(0).Cells("ItemNumber").Value, _
                "n.a.", "", 0, "", 0, _
                dgvPrint.SelectedRows(0).Cells("ReOrderLevel").Value, _
                dgvPrint.SelectedRows(0).Cells("ReOrderQty").Value, 0, 0, 0, 0, 0, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to update restock levels "
            WriteMsg(strf, ex.Message, True)
        End Try
    End Sub

#Region "Preview Table Grid"
    '----------------------- preview order screen----------------------------------------

    Private Sub dgvPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
        setTextPositionsPreview()

    End Sub
    Private Sub dgvPreview_Sorted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        setTextPositionsPreview()
    End Sub
    Private Sub setTextPositionsPreview()
        Try
            Dim index As Integer = -1
            lblPreviewRow.ToolTip = "Preview orders index"
            txtCaptionText.Text = "Status"
            If dgvPreview.SelectedRows.Count > 0 Then index = dgvPreview.SelectedRows(0).Index
            lblPreviewRow.Text = "Row " & (index + 1).ToString & " of " & dgvPreview.Rows.Count.ToString
            If index < 0 Then Exit Sub
            lblPreviewRow.ToolTip = "Selected item: " + dgvPreview.Rows(index).Cells("ItemNumber").Value 'reversed as a result of sort
        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to read preview list"
            WriteMsg(strf, ex.Message, True)
            Exit Sub
        End Try
    End Sub
    Private Sub btnPreviousPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows.Count > 0 AndAlso dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(1)
            setTextPositionsPreview()
        End If
    End Sub

    Private Sub btnNextPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows.Count > 0 AndAlso dgvPreview.SelectedRows(0).Index < _
        dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(1)
            setTextPositionsPreview()
        End If
    End Sub

    Private Sub btnRemovePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        'remove those orders unselected
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        ' Removing a bound grid row only marks the DataRow as Deleted, and it stays in
        ' dtPreview.Rows. AcceptChanges drops it, so Rows.Count, the row label and the table sent
        ' on release leave out the removed line.
        dtPreview.AcceptChanges()
        setTextPositionsPreview()

    End Sub


#End Region


    'steps
    ' 1 get os_no and ok do we want to add both stock and works order numbers?
    ' 2 get date and time 
    ' 3 cycle through preview data then update change the OSNO to match the size 
    ' 4 open or create the releaseca records to add the records this is different can load

    Private Sub btnPrintAll_Click(sender As Object, e As System.EventArgs)
        ' The time is stripped of whitespace and checked before anything else, so a malformed time
        ' never reaches the order numbering or the server.
        Me.txtDeliveryTime.Text = StripWhiteSpace.stripped(Me.txtDeliveryTime.Text)
        If Not verifyTime.is24HrFormat(Me.txtDeliveryTime.Text) Then
            MessageBox.Show("Delivery time must be in a hhmm (24hr) format.", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If dtPreview.Rows.Count = 0 Then
            MessageBox.Show("No Order Lines have been Added to the Preview", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim answer As String = MessageBox.Show(" Release stock order lines?", _
        Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If answer = DialogResult.Cancel Then Exit Sub
        ' Once the caption reads "Saved", further release clicks do nothing.
        ' setTextPositionsPreview sets the caption back to "Status" on a preview click, sort,
        ' remove or tab visit, and that allows another release.
        If Me.txtCaptionText.Text = "Saved" Then Exit Sub
        If answer = DialogResult.OK Then
            'update the os number to ddmmyy|00
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            'alter the separate order number 
            If Not addStockOrderID() Then Exit Sub
            Try
                'The Activator.GetObject method calls the GetObject method to connect to 
                'the specified object								
                'gives you an object of class 'RemotelyCreatedObject' for which all the method calls are done over the remoting layer.
                Dim releaseOrders As IinvStkReOrder = CType(Activator.GetObject(GetType(IinvStkReOrder), locationURI), IinvStkReOrder)
                'here set job priority based on days required in future
                ' cmOrdAct, createNew, active (addNetwork = 1)
                releaseOrders.release(Me.dtPreview, 1, 1, 0, 0, My.Settings.UserID, m_UserS) 'use an adhoc number for the preview order list and print the same list to avoid disc waste
                Me.txtCaptionText.Text = "Saved"
            Catch ex As Exception
                Dim strf As String = Title & " , Error  - unable insert new orders "
                WriteMsg(strf, ex.Message, True)
            End Try
        End If
    End Sub

#Region "Create The Orders first three digits of OSNO "
    '
    Private Function addStockOrderID() As Boolean
        Try
            'assuming selected index = 0 since line removed every time
            Dim holder As New DataTable
            Dim os As IorderEntry = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                ' The server is called once per preview line, so each line gets its own number
                ' with "SR" appended.
                dtPreview.Rows(i)("StockOrder") = os.oeWorkOrderget(My.Settings.AccountID, My.Settings.UserID, m_UserS) + "SR"
                ' Every line gets the same delivery date and time from the picker and the time
                ' box. This replaces the per-line lead-time date set in addOrderLines.
                dtPreview.Rows(i)("DateReq") = cmbDate.InPutValues(Me.wfDateTimeSetDeliveryDate.Value, Me.txtDeliveryTime.Text)
            Next
            dtPreview.AcceptChanges()

        Catch ex As Exception
            Dim strf As String = Title & " , Error  - unable to add stock orders  "
            WriteMsg(strf, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

#End Region


    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

#Region "Unload Page handling"
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The delivery time is saved on unload whether or not it passed the format check.
        saveIndexes()
    End Sub
    Private Sub saveIndexes()
        'set deliver time
        Try
            Dim objRegistryKey As RegistryKey
            ' The key is named after the page (x:Name), so the delivery time is kept per page for
            ' each Windows user. Page_Loaded reads the same key.
            objRegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not (objRegistryKey Is Nothing) Then
                objRegistryKey.SetValue("DeliveryTime", Me.txtDeliveryTime.Text)
                objRegistryKey.Close()
            Else
                ' The key does not exist yet, so it is created under HKCU\Software before the
                ' value is written.
                Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regSubKey, regSubKey2 As RegistryKey
                regSubKey2 = regKey.CreateSubKey("Beltevex")
                ' Me.Name here is the page's x:Name.
                regSubKey = regSubKey2.CreateSubKey(Me.Name)
                regSubKey.SetValue("DeliveryTime", Me.txtDeliveryTime.Text)
                regSubKey.Close()
                regSubKey2.Close()
                regKey.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
