' Shows order status records for an item category in a hosted Windows Forms grid. The user can
' narrow them by build/buy type, status and date, and can open dialogs that change the selected
' order. Category rows come from a local XML cache or a remoting server into dsAttributesCache,
' whose row order matches cmbCat, and loadPage fetches that category's orders from the server into
' dtRecords. Each filter rebuilds dtRecords2 from dtRecords, and dtRecords2 is what the grid
' shows, what the page prints and what the caption counts. The lf flag must be 0 while code sets
' combo indexes itself, and the combo indexes and selected row are kept per page in the current
' user's registry between visits.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Navigation

Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting
Imports rem_gen

Partial Public Class inv_order_stat_page


    ''' <summary>
    ''' Write-only session value passed unchanged to both remote calls and to the dialogs that view
    ''' or edit orders. It must be set before Page_Loaded runs, because loadPage sends it to the
    ''' server there.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property


    Dim m_UserS As String

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" _
            & My.Settings.ConnectPort.ToString & "/SrvMgr"


    ''' <summary>
    ''' Re-entrancy guard: while it is 0, all four SelectionChanged handlers return at once. Code
    ''' sets it to 0 before assigning combo indexes itself and back to 1 afterwards, so one user
    ''' action causes one reload or filter pass instead of a cascade of handler calls.
    ''' </summary>
    Dim lf As Integer = 0
    ''' <summary>
    ''' Category list: Tables(0) rows carry ItemType and ItemTypeID, and row i matches item i of
    ''' cmbCat because loadAttributes adds the items in row order, so cmbCat.SelectedIndex is used
    ''' directly as a row index.
    ''' </summary>
    Public dsAttributesCache As New DataSet
    ''' <summary>
    ''' Filtered copy of dtRecords that the grid, the printout, the row caption and modifyOrder work
    ''' on. It is a separate table, so edits made to it reach dtRecords only where code copies them
    ''' there.
    ''' </summary>
    Dim dtRecords2 As New DataTable
    ''' <summary>
    ''' Unfiltered result of the last loadPage call; each filter rebuilds dtRecords2 from it without
    ''' going back to the server.
    ''' </summary>
    Dim dtRecords As New DataTable
    ''' <summary>
    ''' BindingSource used only by filterByBuildBuy; the status and date handlers assign dtRecords2
    ''' to the grid directly.
    ''' </summary>
    Dim binding As New System.Windows.Forms.BindingSource

    ''' <summary>
    ''' Order matters: categories must be in cmbCat and the grid columns defined before the saved
    ''' indexes are restored and the data loaded. lf is still 0 throughout, so restoring
    ''' SelectedIndex does not start a reload per combo; the single loadPage and filterByBuildBuy
    ''' below do the work once.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()

        loadAttributes()

        dgvRecords_Style()

        'open subkey and restore the selected category
        Try
            ' Saved values are strings written by saveIndexes, and the default 0 selects the first
            ' entry when the value is absent; CInt turns either back into an index. Any exception
            ' here is swallowed, and the page carries on loading.
            Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not pkey Is Nothing Then
                Dim catValue As Object = pkey.GetValue("cat", 0)
                pkey.Close()
                cmbCat.SelectedIndex = CInt(catValue)

            End If

        Catch ex As Exception
        End Try

        Try
            Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not pkey Is Nothing Then
                ' Same pattern for the build/buy filter index, stored under the name bb.
                Dim bbValue As Object = pkey.GetValue("bb", 0)
                pkey.Close()
                cmbType.SelectedIndex = CInt(bbValue)

            End If

        Catch ex As Exception
        End Try


        ' Load and filter once with the restored category and type; loadPage needs a category
        ' selected unless chkShowAllCategories is ticked.
        loadPage()
        filterByBuildBuy()

        Try
            ' The saved row number is only written into txtCurrentRow; nothing scrolls the grid to
            ' it here.
            Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not pkey Is Nothing Then
                txtCurrentRow.Text = CStr(pkey.GetValue("row", 0))
            End If

            pkey.Close()
        Catch ex As Exception
        End Try

        ' Fills the Row x of y label and the filter caption for the first load.
        dataGridCaptionText()

        ' The SelectionChanged handlers are enabled only now, after all programmatic index changes
        ' are done.
        lf = 1

    End Sub

    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & "  Error - unable to apply settngs  ", ex.Message, True)
        End Try

    End Sub


    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fadmin As New frmAdmin

        If fadmin.ShowDialog = Forms.DialogResult.OK Then
            ' get lists etc related to selected company
        End If
        fadmin.Dispose()


    End Sub

    ''' <summary>
    ''' Goes back in the page journal when there is an entry; otherwise navigates this page's own
    ''' frame to HomePage.xaml.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService
                ns = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub


    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim faboutfrm As New frmAbout

        faboutfrm.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub


    ''' <summary>
    ''' New Uri with a single string needs an absolute address, so a relative manualURL throws and
    ''' the Catch reports it. The final True asks the navigation service to host external content in
    ''' a sandbox.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As System.Windows.Navigation.NavigationService
            ns = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load help file url ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike mnuClose, when there is no back entry this opens HomePage.xaml in a new
    ''' NavigationWindow instead of reusing the current frame.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim Window1 As New NavigationWindow
                Window1.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
                Window1.Show()
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Exports dtRecords, the whole load for the category, not the filtered dtRecords2 that the
    ''' grid shows.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim excelPrintData As New pmsPrintFunctions.ExcelPrintData

        excelPrintData.CopyToExcel(dtRecords, "")

    End Sub

    ''' <summary>
    ''' The guard checks the unfiltered dtRecords, while the printing itself walks dtRecords2.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtRecords.Rows.Count = 0 Then
            Exit Sub
        End If

        printGrid()
    End Sub

    ''' <summary>
    ''' Builds a landscape document whose PrintPage handler draws one page per call. lp and pc are
    ''' reset only after the user accepts the dialog, so each job starts at row 0 and page 1; Print
    ''' keeps raising PrintPage for as long as the handler sets HasMorePages.
    ''' </summary>
    Private Sub printGrid()
        'Here, you create the PrintDocument that will handle the PrintPage event (the document that will actually be printed). 
        Dim pdMat As New System.Drawing.Printing.PrintDocument
        pdMat.DefaultPageSettings.Landscape = True
        pdMat.DocumentName = "Order Status"
        AddHandler pdMat.PrintPage, AddressOf printDoc_PrintPage

        'Here, you create the PrintDialog that will call PrintDocument.Print() if/when the job is accepted by the user
        Dim PrintDlg As New System.Windows.Forms.PrintDialog
        PrintDlg.Document = pdMat
        Dim result As Windows.Forms.DialogResult = PrintDlg.ShowDialog

        '/////////////////////////////////////////////////////
        If result = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pdMat.Print()
        End If

    End Sub

    ''' <summary>
    ''' lp is the index of the next dtRecords2 row to print and carries over between PrintPage
    ''' calls; pc counts the pages printed in the current job.
    ''' </summary>
    Private lp As Integer = 0
    Private pc As Integer = 0
    ''' <summary>
    ''' Draws one page: title, filter line, rule, column headings, then as many rows as fit,
    ''' continuing from lp. Fonts and the StringFormat are created for each page and disposed at its
    ''' end.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            ' Create some fonts for later use.
            Dim printTitleFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)

            Dim headerFont As New System.Drawing.Font("Arial", 10)
            Dim font As New System.Drawing.Font("Arial", 7)

            ' Set the left margin equal to the MarginBounds 
            ' rectangle left coordinate. Set the top margin 
            ' equal to the MarginBounds rectangle top coordinate.
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            ' Each data row advances by two of these heights, leaving a blank line between rows.
            Dim fHeight As Single = font.GetHeight(e.Graphics)
            Dim headerHeight As Single = headerFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, printTitleFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            ' Two header heights below the title leave a gap before the subtitle.
            topMargin += headerHeight
            topMargin += headerHeight

            e.Graphics.DrawString("Current Orders Status", headerFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerHeight

            topMargin += fHeight

            Dim pos As Integer
            pos = cmbCat.SelectedIndex
            ' With no category selected, the page ends after the title and subtitle; HasMorePages
            ' keeps its default of False, so the job ends there.
            If cmbCat.SelectedIndex < 0 Then
                Exit Sub
            End If
            ' The category name comes from the cache row at cmbCat's index, the same lookup the
            ' on-screen caption uses; the other parts are the combos' current texts.
            e.Graphics.DrawString("filter by    Category: " + dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex)("ItemType") + _
                                  "    BuildBuy: " + cmbType.Text + _
                                  "    Status: " + cmbStatus.Text + _
                                  "    Date: " + cmDateFilter.Text, _
                                  font, System.Drawing.Brushes.Black, leftMargin, topMargin)

            topMargin += headerHeight

            ' Draw a line that will separate the title 
            ' from the header, from the left margin
            ' to the right margin.
            Dim startPoint As System.Drawing.Point = _
              New System.Drawing.Point(e.MarginBounds.Left, _
                  CInt(topMargin))
            Dim endPoint As System.Drawing.Point = _
               New System.Drawing.Point(e.MarginBounds.Right, _
                   CInt(topMargin))

            e.Graphics.DrawLine(System.Drawing.Pens.Black, startPoint, endPoint)
            topMargin += fHeight

            ' Divide the width of the rectangle into 
            ' eight equal units.
            Dim x As Integer = (e.MarginBounds.Right - _
                e.MarginBounds.Left) / 8

            ' x is an eighth of the margin width. Headings and cells use the same widths per
            ' column name, so they line up: JobNo x-20, ItemNumber x, Description x+60, Status 80,
            ' OrderQty 50, DateReq x, AckDate x+20, BuildBuy 60, and Source last. For a 960-unit
            ' margin, x is 120, so Description starts 220 units in and is 180 wide. Columns with
            ' any other name are not printed.
            For Each column As DataColumn In dtRecords2.Columns

                If column.ColumnName.ToString = "JobNo" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += x - 20

                ElseIf column.ColumnName.ToString = "ItemNumber" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += x

                ElseIf column.ColumnName.ToString = "Description" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += x + 60

                ElseIf column.ColumnName.ToString = "Status" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += 80

                ElseIf column.ColumnName.ToString = "OrderQty" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += 50

                ElseIf column.ColumnName.ToString = "DateReq" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += x

                ElseIf column.ColumnName.ToString = "AckDate" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                            leftMargin, topMargin)
                    leftMargin += x + 20

                ElseIf column.ColumnName.ToString = "BuildBuy" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                                                leftMargin, topMargin)
                    leftMargin += 60
                ElseIf column.ColumnName.ToString = "Source" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, font, System.Drawing.Brushes.Black, _
                                                                leftMargin, topMargin)

                End If
            Next


            ' For each line to print. 
            topMargin += headerHeight

            ' Back to the left edge before the rows, since the heading loop moved it across the
            ' page.
            leftMargin = e.MarginBounds.Left

            ' Number of rows that fit between the current position and 25 units above the bottom
            ' margin, each taking two line heights. For example, with the bottom at 750, headings
            ' ending at 200 and a line height of 11, (750-25-200)/22 is about 23.9, which CInt
            ' rounds to 24 rows.
            Dim numLines As Single = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (fHeight + fHeight))

            Dim countLines As Integer = 0

            Dim format As New System.Drawing.StringFormat()
            ' Stops either when the page is full or when lp passes the last row. lp is not reset
            ' here, so the next page resumes where this one stopped.
            While countLines < numLines

                ' limit to datatable row count
                If lp = dtRecords2.Rows.Count Then


                    Exit While
                End If

                For i As Integer = 0 To dtRecords2.Columns.Count - 1

                    ' Every column except the last in the table's order is cut with an ellipsis
                    ' when its text is wider than its rectangle; the last one is drawn untrimmed.
                    If i < dtRecords2.Columns.Count - 1 Then
                        format.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                    Else
                        format.Trimming = System.Drawing.StringTrimming.None
                    End If

                    If dtRecords2.Columns(i).ColumnName.ToString = "JobNo" Then
                        ' Cells are drawn into rectangles one line high, using the same widths as
                        ' the headings above them.
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, (x - 20), fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i), font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += (x - 20)

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "ItemNumber" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, x, fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i), font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += x

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "Description" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, (x + 60), fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i), font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += x + 60

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "Status" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, 80, fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i), font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += 80

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "OrderQty" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, 50, fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i).ToString, font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += 50

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "DateReq" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, x, fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i).ToString, font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += x

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "AckDate" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, (x + 20), fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i).ToString, font, System.Drawing.Brushes.Black, _
                            rect, format)
                        leftMargin += x + 20

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "BuildBuy" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, 60, fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i).ToString, font, System.Drawing.Brushes.Black, _
                            rect, format)

                        leftMargin += 60

                    ElseIf dtRecords2.Columns(i).ColumnName.ToString = "Source" Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, x, fHeight)
                        e.Graphics.DrawString(dtRecords2.Rows(lp)(i).ToString, font, System.Drawing.Brushes.Black, _
                                                                rect, format)

                    End If
                Next
                ' Two line heights per row, matching the divisor used for numLines.
                topMargin += fHeight
                topMargin += fHeight

                leftMargin = e.MarginBounds.Left

                countLines += 1
                lp += 1
            End While

            ' Tells the print system whether to call this handler again for another page.
            If lp < dtRecords2.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False

            End If

            ' The footer rule sits 15 units above the bottom margin; the page number and print
            ' details are drawn on the margin line itself, inside the bottom margin area.
            startPoint = New System.Drawing.Point(e.MarginBounds.Left, _
                  e.MarginBounds.Bottom - 15)
            endPoint = New System.Drawing.Point(e.MarginBounds.Right, _
                   e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, startPoint, endPoint)

            'page number
            pc = pc + 1
            ' pc was incremented just above, so the first page reads Page: 1.
            e.Graphics.DrawString("Page: " & pc.ToString, font, System.Drawing.Brushes.Black, _
                                        e.MarginBounds.Right - 50, _
                                        e.MarginBounds.Bottom)


            ' Now() is turned into text by concatenation, which uses the current culture's date
            ' and time format.
            e.Graphics.DrawString("Date Printed: " & Now() & _
                "  Printed by: " & My.Settings.UserName(), _
                                font, System.Drawing.Brushes.Black, _
                                e.MarginBounds.Left, _
                                e.MarginBounds.Bottom)
            format.Dispose()
            printTitleFont.Dispose()
            headerFont.Dispose()
            font.Dispose()


            '-------------------------------------------------------------------------------------------------


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to print order status note  ", ex.Message, True)
            Exit Sub
        End Try

        Return
    End Sub

    ''' <summary>
    ''' Fills dsAttributesCache from inv_attributes.xml next to the executable when the file exists,
    ''' otherwise from the server, which also writes that file; deleting the file therefore makes
    ''' the next load go to the server. A failed read also falls back to the server. cmbCat is then
    ''' filled in table row order, which the index lookups elsewhere depend on.
    ''' </summary>
    Private Sub loadAttributes()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim dr As DataRow

        ' Clear empties the rows and Tables.Clear drops the tables, so ReadXml starts from an
        ' empty DataSet and builds its schema from the file.
        dsAttributesCache.Clear()
        dsAttributesCache.Tables.Clear()

        'first look if xml file is present then load
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then

                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")

            Else
                getItemValueRangesDB()
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to read attributes file  ", ex.Message, True)
            getItemValueRangesDB()
        End Try

        ' If both sources fail there are no tables, and cmbCat stays empty.
        If dsAttributesCache.Tables.Count > 0 Then
            For Each dr In dsAttributesCache.Tables(0).Rows
                cmbCat.Items.Add(dr("ItemType"))
            Next
        End If

    End Sub


    ''' <summary>
    ''' Replaces dsAttributesCache with a copy of the server's DataSet, so after this call the field
    ''' refers to a new object, and any reference taken earlier still holds the old data.
    ''' </summary>
    Private Sub getItemValueRangesDB()

        Try

            dsAttributesCache.Clear()

            ' Activator.GetObject only builds a proxy for the remote Iadministration object; the
            ' server is contacted when loadItemTypeClass runs, and a connection failure lands in
            ' the outer Catch.
            Dim iadmin As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            dsAttributesCache = iadmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            Try

                ' WriteSchema stores the column types with the data, so ReadXml in loadAttributes
                ' rebuilds the same table shape. A write failure is reported on its own, and the
                ' freshly loaded data is still used.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", System.Data.XmlWriteMode.WriteSchema)
            Catch ex As Exception
                ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to save attributes locally  ", ex.Message, True)
            End Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to load attributes", ex.Message, True)
        End Try

    End Sub

    Private Sub btnViewScrapReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim prodRejectsdlg As New prod_rpt_rejects_win_dlg

        prodRejectsdlg.UserS = m_UserS
        prodRejectsdlg.ShowDialog()
        If prodRejectsdlg.DialogResult = True Then

        End If

    End Sub


    ''' <summary>
    ''' Needs a selected row. Reloads from the server with the current category and reapplies only
    ''' the type filter. It then reselects the same row position when the new view still has that
    ''' many rows.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgvRecords.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Dim rowMem As Integer = dgvRecords.SelectedRows(0).Index

        loadPage()
        filterByBuildBuy()

        ' rowMem is a position, not a JobNo, so after a reload it can point at a different order.
        If rowMem < dtRecords2.Rows.Count Then

            dgvRecords.CurrentCell = dgvRecords.Rows(rowMem).Cells(0) 'select row
        End If

        dataGridCaptionText()

        lf = 0
        ' With lf at 0, setting status and date back to their first entry does not make their
        ' handlers re-filter the view that was just loaded.
        cmbStatus.SelectedIndex = 0
        cmDateFilter.SelectedIndex = 0
        lf = 1

    End Sub

    ''' <summary>
    ''' Fetches the order rows for one category, or for all categories (sent as 0) when the check
    ''' box is ticked, and replaces dtRecords. It does not touch dtRecords2, so callers follow it
    ''' with filterByBuildBuy to update the grid.
    ''' </summary>
    Private Sub loadPage()

        Try
            dtRecords.Clear()
            Dim mCat As Integer = 0
            Dim i As Integer = 0
            If chkShowAllCategories.IsChecked Then
                mCat = 0
            Else
                ' ItemTypeID of the cache row at cmbCat's index; an index of -1 throws, the Catch
                ' reports it, and dtRecords stays empty after the Clear above.
                mCat = dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex)("ItemTypeID")
            End If
            Dim irep As rem_gen.IreportsPlanning = CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI), rem_gen.IreportsPlanning)
            ' Copy gives this page its own table, separate from the object returned by the remote
            ' call.
            dtRecords = irep.proRpt(mCat, My.Settings.UserID, m_UserS).Copy

            For i = 0 To dtRecords.Rows.Count - 1

                If dtRecords.Rows(i)("Source") = "0" Then
                    dtRecords.Rows(i)("Source") = ""
                End If


                ' Buy orders still in New status get a row error on BuildBuy with the text
                ' Purchase order must be printed, which the grid can show as an error mark in that
                ' cell.
                If (dtRecords.Rows(i)("BuildBuy") = "Buy") And (dtRecords.Rows(i)("Status") = "New") Then

                    dtRecords.Rows(i).SetColumnError("BuildBuy", "Purchase order must be printed")

                End If
            Next
            ' AcceptChanges leaves the edited rows Unchanged, so the blanked Source values do not
            ' count as pending changes.
            dtRecords.AcceptChanges()
            ' DateRaised is marked Hidden only in the column's XML mapping; the column stays in
            ' the table, and filterLinesByDate still reads it.
            dtRecords.Columns("DateRaised").ColumnMapping = MappingType.Hidden
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load data", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds dtRecords2 from dtRecords by cmbType index: 0 copies all rows, 1 keeps rows whose
    ''' BuildBuy is exactly Build, 2 exactly Buy, and 3 rows with NonStock set. Comparisons are
    ''' case-sensitive, so values altered by modifyOrder, such as *Buy, drop out. Any other index
    ''' leaves dtRecords2 empty. Status and date combos are ignored, so most callers set them back
    ''' to their first entry.
    ''' </summary>
    Private Sub filterByBuildBuy()
        dtRecords2.Clear()

        'filter datatable by Buy build 
        If cmbType.SelectedIndex = 0 Then

            dtRecords2 = dtRecords.Copy

        ElseIf cmbType.SelectedIndex = 1 Then
            'filter datatable by Buy build 
            dtRecords2 = dtRecords.Clone()

            For Each dr As DataRow In dtRecords.Rows

                If String.Compare(CStr(dr("BuildBuy")), "Build", False) = 0 Then
                    ' ImportRow copies the values and row state into the cloned schema; the row in
                    ' dtRecords is not shared with dtRecords2.
                    dtRecords2.ImportRow(dr)
                End If

            Next

        ElseIf cmbType.SelectedIndex = 2 Then
            'filter datatable by Buy build 
            dtRecords2 = dtRecords.Clone()

            For Each dr As DataRow In dtRecords.Rows

                If String.Compare(CStr(dr("BuildBuy")), "Buy", False) = 0 Then
                    dtRecords2.ImportRow(dr)
                End If

            Next

        ElseIf cmbType.SelectedIndex = 3 Then
            'filter datatable by non stock 
            dtRecords2 = dtRecords.Clone()

            For Each dr As DataRow In dtRecords.Rows

                If dr("NonStock") Then
                    dtRecords2.ImportRow(dr)
                End If

            Next

        End If

        ' Rebinding is needed because in branches 0 to 3 dtRecords2 now refers to a different
        ' DataTable object than the one the grid showed before.
        binding.DataSource = dtRecords2
        dgvRecords.DataSource = binding


    End Sub

    ''' <summary>
    ''' A category change needs fresh data from the server, then the type filter, then the caption;
    ''' status and date return to their first entry under the lf guard.
    ''' </summary>
    Private Sub cmbCat_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If lf = 0 Then
            Exit Sub
        End If

        loadPage()
        filterByBuildBuy()

        dataGridCaptionText()


        lf = 0
        cmbStatus.SelectedIndex = 0
        cmDateFilter.SelectedIndex = 0
        lf = 1
    End Sub

    ''' <summary>
    ''' A type change re-filters locally without a server call.
    ''' </summary>
    Private Sub cmbType_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If lf = 0 Then
            Exit Sub
        End If

        'filter datatable by Buy build 

        filterByBuildBuy()


        lf = 0
        cmbStatus.SelectedIndex = 0
        cmDateFilter.SelectedIndex = 0
        lf = 1

        ' The caption is queued at Background priority because cmbType.Text is not yet current
        ' while SelectionChanged runs; by the time the queued call runs, the text matches the new
        ' choice.
        Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dataGridCaptionText))


        ' Marks the routed event handled, so it stops bubbling up the element tree.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Rebuilds dtRecords2 from dtRecords by status, combined with the current type rule when a
    ''' type other than the first is chosen. The status text comes from the newly added item because
    ''' cmbStatus.Text is not yet updated here, and the cast requires the items to be ComboBoxItem
    ''' elements. All matches every status.
    ''' </summary>
    Private Sub cmbStatus_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        If lf = 0 Then

            Exit Sub
        End If

        dtRecords2.Clear()

        Dim filter As String = CType(e.AddedItems(0), System.Windows.Controls.ComboBoxItem).Content.ToString

        'filter datatable by Buy build 
        If cmbType.SelectedIndex = 0 Then
            dtRecords2 = dtRecords.Clone()
            For Each dr As DataRow In dtRecords.Rows

                ' Exact, case-sensitive match, so statuses prefixed with * by modifyOrder only
                ' appear under All.
                If (String.Compare(CStr(dr("Status")), filter, False) = 0) Or filter = "All" Then
                    dtRecords2.ImportRow(dr)
                End If

            Next
        ElseIf cmbType.SelectedIndex > 0 Then
            'filter datatable by Buy build 
            dtRecords2 = dtRecords.Clone()
            For Each dr As DataRow In dtRecords.Rows

                If matchesType(dr) Then
                    If (String.Compare(CStr(dr("Status")), filter, False) = 0) Or filter = "All" Then
                        dtRecords2.ImportRow(dr)
                    End If
                End If

            Next
        End If

        ' Assigned directly rather than through the BindingSource; dtRecords2 is a new table here,
        ' so the grid has to be pointed at it again.
        dgvRecords.DataSource = dtRecords2

        ' Index 0 applies no date condition in filterLinesByDate, so the view keeps every date for
        ' the chosen status.
        lf = 0
        cmDateFilter.SelectedIndex = 0
        lf = 1

        Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dataGridCaptionText))

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Rebuilds dtRecords2 through filterLinesByDate, which applies type, status and date together,
    ''' so the view matches all three combos.
    ''' </summary>
    Private Sub cmDateFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If lf = 0 Then

            Exit Sub
        End If

        ' Clear keeps the current schema, so filterLinesByDate can ImportRow into the same table.
        dtRecords2.Clear()

        filterLinesByDate()

        dgvRecords.DataSource = dtRecords2
        ' The caption is queued as in the other handlers, so it reads the combos' settled Text
        ' values.
        Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dataGridCaptionText))
    End Sub


    ''' <summary>
    ''' True when the row fits the selected type: NonStock (index 3) keeps rows flagged NonStock,
    ''' All keeps every row, and Build or Buy keeps rows whose BuildBuy matches cmbType.Text.
    ''' cmbType.Text must already show the selection, so this is not called from
    ''' cmbType_SelectionChanged.
    ''' </summary>
    Private Function matchesType(ByVal dr As DataRow) As Boolean
        ' Both sides of Or are evaluated. For example, with index 2 and text Buy, a row with
        ' BuildBuy Buy passes and one with *Buy does not; with index 3, a row passes only when
        ' NonStock converts to True.
        Return (cmbType.SelectedIndex = 3 AndAlso CBool(dr("NonStock"))) OrElse (cmbType.SelectedIndex <> 3 AndAlso ((String.Compare(CStr(dr("BuildBuy")), cmbType.Text, False) = 0) Or cmbType.Text = "All"))
    End Function

    ''' <summary>
    ''' Appends to dtRecords2, which the caller has cleared but left with dtRecords' schema. Each
    ''' branch applies matchesType and the status text first. Index 0 adds no date condition, and
    ''' indexes 1 to 5 compare dates parsed from the row's text with Date.Parse, so they follow the
    ''' current culture.
    ''' </summary>
    Private Sub filterLinesByDate()
        'filter datatable by orders date rising etc
        If cmDateFilter.SelectedIndex = 0 Then
            For Each dr As DataRow In dtRecords.Rows
                If matchesType(dr) Then
                    If (String.Compare(CStr(dr("Status")), cmbStatus.Text, False) = 0) Or cmbStatus.Text = "All" Then
                        dtRecords2.ImportRow(dr)

                    End If
                End If
            Next
        ElseIf cmDateFilter.SelectedIndex > 0 Then
            Dim ts As Date
            Dim nwYear As Integer = Now().Year
            Dim nwMonth As Integer = Now().Month

            Dim nwDay As Integer = Now().Day

            ' ts is 23:59:59 today. Run at 10:00 on a Monday, index 3 keeps orders due up to
            ' Tuesday 23:59:59, index 4 up to Friday 23:59:59, and index 5 from Saturday 00:00:00
            ' on. Indexes 3 and 4 have no lower bound, so overdue orders appear in them as well.
            ts = New Date(nwYear, nwMonth, nwDay, 23, 59, 59)

            For Each dr As DataRow In dtRecords.Rows
                If matchesType(dr) Then
                    If (String.Compare(CStr(dr("Status")), cmbStatus.Text, False) = 0) Or cmbStatus.Text = "All" Then

                        ' Index 1 compares year and day of year only, so the time of day in
                        ' DateRaised does not matter.
                        If cmDateFilter.SelectedIndex = 1 Then
                            '1)	Orders raised today:  if the date raised is today then display
                            If ((Date.Parse(CStr(dr("DateRaised"))).Year = Now.Year) And _
                                (Date.Parse(CStr(dr("DateRaised"))).DayOfYear = Now.DayOfYear)) Then
                                dtRecords2.ImportRow(dr)

                            End If

                        ElseIf cmDateFilter.SelectedIndex = 2 Then
                            '2)	Overdue Orders: where date required is earlier than now then display
                            If Date.Compare(Date.Parse(CStr(dr("DateReq"))), Now) < 0 Then
                                ' The comparison uses the current time, not midnight, so an order
                                ' due later today is not counted as overdue.
                                dtRecords2.ImportRow(dr)

                            End If
                        ElseIf cmDateFilter.SelectedIndex = 3 Then
                            '3) Orders due next 24 hours:  where date required is up to midnight tomorrow then display.
                            If Date.Compare(Date.Parse(CStr(dr("DateReq"))), ts.AddDays(1)) <= 0 Then
                                dtRecords2.ImportRow(dr)

                            End If
                        ElseIf cmDateFilter.SelectedIndex = 4 Then
                            '4) Orders due next working week: where date required is up to midnight +4 days then display
                            If Date.Compare(Date.Parse(CStr(dr("DateReq"))), ts.AddDays(4)) <= 0 Then
                                dtRecords2.ImportRow(dr)

                            End If
                        ElseIf cmDateFilter.SelectedIndex = 5 Then

                            If Date.Compare(Date.Parse(CStr(dr("DateReq"))), ts.AddDays(4)) > 0 Then
                                '5)	Orders due later:  where date required is beyond +4 days
                                dtRecords2.ImportRow(dr)


                            End If
                        End If
                    End If
                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Defines the grid columns by hand with AutoGenerateColumns off, so only these columns appear,
    ''' each bound by DataPropertyName to the dtRecords2 column of that name. Visible columns share
    ''' the width in proportion to FillWeight: the nine weights total 829, so Description gets
    ''' 170/829, about a fifth. The four hidden columns hold values that modifyOrder and
    ''' btnStockOrder read from the selected row by name.
    ''' </summary>
    Private Sub dgvRecords_Style()
        Dim mytext As System.Windows.Forms.DataGridViewTextBoxColumn
        Dim myText1 As System.Windows.Forms.DataGridViewTextBoxColumn
        Dim myText2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Dim myCheck As System.Windows.Forms.DataGridViewCheckBoxColumn

        Try

            '=================================

            With dgvRecords

                ' EditOnEnter together with ReadOnly False leaves the cells editable; modifyOrder
                ' and btnStockOrder also write to cells in code, and those writes reach dtRecords2
                ' through the binding.
                .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
                .BorderStyle = System.Windows.Forms.BorderStyle.None
                ' Full-row selection makes SelectedRows(0) the row that the buttons and dialogs
                ' act on.
                .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ScrollBars = Windows.Forms.ScrollBars.Both
                .AllowUserToDeleteRows = False

                .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .BackgroundColor = System.Drawing.SystemColors.Window
                .ForeColor = System.Drawing.Color.Black
                .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill

                .ReadOnly = False

                .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

                .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver


                myText1 = New System.Windows.Forms.DataGridViewTextBoxColumn()

                myText1.DataPropertyName = "JobNo"
                myText1.Name = "JobNo"
                myText1.HeaderText = "JobNo"
                myText1.FillWeight = 80
                .Columns.Add(myText1)

                mytext = New System.Windows.Forms.DataGridViewTextBoxColumn()
                mytext.DataPropertyName = "ItemNumber"
                mytext.Name = "ItemNumber"
                mytext.HeaderText = "ItemNumber"
                mytext.FillWeight = 100
                .Columns.Add(mytext)


                myText2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText2.DataPropertyName = "Description"
                myText2.Name = "Description"
                myText2.HeaderText = "Description"
                myText2.FillWeight = 170
                .Columns.Add(myText2)

                myText1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText1.DataPropertyName = "Status"
                myText1.Name = "Status"
                myText1.HeaderText = "Status"
                myText1.FillWeight = 71
                .Columns.Add(myText1)

                mytext = New System.Windows.Forms.DataGridViewTextBoxColumn()
                mytext.DataPropertyName = "OrderQty"
                mytext.Name = "OrderQty"
                mytext.HeaderText = "Qty"
                mytext.FillWeight = 55
                .Columns.Add(mytext)


                myText1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText1.DataPropertyName = "DateReq"
                myText1.Name = "DateReq"
                ' Short date format, which takes effect when the bound value is a DateTime.
                myText1.DefaultCellStyle.Format = "d"
                myText1.HeaderText = "Date Required"
                myText1.FillWeight = 90
                .Columns.Add(myText1)


                myText1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText1.DataPropertyName = "AckDate"
                myText1.Name = "AckDate"
                myText1.HeaderText = "Ack Date"
                myText1.FillWeight = 85
                .Columns.Add(myText1)

                myText1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText1.DataPropertyName = "BuildBuy"
                myText1.Name = "BuildBuy"
                myText1.HeaderText = "BuildBuy"
                myText1.FillWeight = 63
                .Columns.Add(myText1)

                myText2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText2.DataPropertyName = "Source"
                myText2.Name = "Source"
                myText2.HeaderText = "Source"
                myText2.FillWeight = 115
                .Columns.Add(myText2)

                mytext = New System.Windows.Forms.DataGridViewTextBoxColumn()
                mytext.DataPropertyName = "ItemOrderSourceID"
                mytext.Name = "ItemOrderSourceID"
                mytext.Visible = False
                .Columns.Add(mytext)

                mytext1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                mytext1.DataPropertyName = "LevelsID"
                mytext1.Name = "LevelsID"
                mytext1.Visible = False
                .Columns.Add(mytext1)

                myCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
                myCheck.DataPropertyName = "NonStock"
                myCheck.Name = "NonStock"
                myCheck.Visible = False
                .Columns.Add(myCheck)

                myText1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
                myText1.DataPropertyName = "ReSetCostsOnOrderComp"
                myText1.Name = "ReSetCostsOnOrderComp"
                myText1.Visible = False
                .Columns.Add(myText1)


            End With

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to set table schema details.", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' txtCurrentRow holds a 1-based row number; a valid number no larger than the row count
    ''' scrolls to that row and selects it at index number-1.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If SharedFunctions.WholeNumber.valid(txtCurrentRow.Text()) Then

            Dim nrow As Integer = CInt(txtCurrentRow.Text())

            If nrow <= dgvRecords.Rows.Count Then
                dgvRecords.FirstDisplayedScrollingRowIndex = nrow - 1
                dgvRecords.CurrentCell = dgvRecords.Rows(nrow - 1).Cells(0)
                dataGridCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes Row n of total and the filter summary, and puts the 1-based selected row into
    ''' txtCurrentRow. With no selected row, nr stays -1, so the label reads Row 0 of total. The
    ''' category lookup needs cmbCat to have a selection.
    ''' </summary>
    Private Sub dataGridCaptionText()
        ' row caption
        Dim nr As Integer = -1
        Dim stext As String = ""

        If dgvRecords.SelectedRows.Count > 0 Then
            nr = dgvRecords.SelectedRows(0).Index
        End If

        lblRow.Text = "Row " & (nr + 1).ToString & " of " & dtRecords2.Rows.Count.ToString

        ' A date filter of All is left out of the caption; any other choice is appended after the
        ' status.
        stext = cmDateFilter.Text
        If stext = "All" Then
            stext = ""
        Else
            stext = "     Date: " & cmDateFilter.Text
        End If

        lblcaptionText.Text = "Category: " + dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex)("ItemType") + _
                     "     Type: " + cmbType.Text + _
                     "     Status: " + cmbStatus.Text + _
                     stext
        txtCurrentRow.Text = (nr + 1).ToString

    End Sub

    ''' <summary>
    ''' Moves the selection up one row from the current cell; nothing moves when the first row is
    ''' selected.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgvRecords.SelectedRows.Count > 0 Then

            If dgvRecords.SelectedRows(0).Index > 0 Then
                dgvRecords.CurrentCell = dgvRecords.Rows(dgvRecords.CurrentCell.RowIndex - 1).Cells(0)
                dataGridCaptionText()
            End If


        End If

    End Sub

    ''' <summary>
    ''' Moves the selection down one row; nothing moves when the last row is selected.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvRecords.SelectedRows.Count > 0 Then

            If dgvRecords.SelectedRows(0).Index < dgvRecords.Rows.Count - 1 Then
                dgvRecords.CurrentCell = dgvRecords.Rows(dgvRecords.CurrentCell.RowIndex + 1).Cells(0)
                dataGridCaptionText()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the sub-assembly dialog for the selected order, passing a one-line summary in the form
    ''' JobNo - ItemNumber  Description - Order Qty n, together with the item number and quantity.
    ''' </summary>
    Private Sub btnRawMaterial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvRecords.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Dim frmView As New frmOperationsCentreSubAssyDialog

        frmView.UserID = My.Settings.UserID
        frmView.UserS = m_UserS

        frmView.m_TotalDesc = dgvRecords.SelectedRows(0).Cells("JobNo").Value + " - " + _
            dgvRecords.SelectedRows(0).Cells("ItemNumber").Value + "  " + _
                dgvRecords.SelectedRows(0).Cells("Description").Value + " - Order Qty  " _
                + dgvRecords.SelectedRows(0).Cells("OrderQty").Value.ToString

        frmView.m_ItemNumber = CStr(dgvRecords.SelectedRows(0).Cells("ItemNumber").Value)
        frmView.m_OrderQty = dgvRecords.SelectedRows(0).Cells("OrderQty").Value

        ' The dialog is disposed however it is closed.
        If frmView.ShowDialog() = Windows.Forms.DialogResult.OK Then

        End If
        frmView.Dispose()


    End Sub

    Private Sub btnModifyOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        modifyOrder()

    End Sub

    ''' <summary>
    ''' Clicking the grid refreshes the row caption for the clicked row.
    ''' </summary>
    Private Sub dgRecords_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvRecords.Click
        dataGridCaptionText()

    End Sub

    ''' <summary>
    ''' Double-click opens the same order dialog as the Modify button.
    ''' </summary>
    Private Sub dgRecords_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvRecords.DoubleClick
        modifyOrder()
    End Sub

    ''' <summary>
    ''' Reloads with the box's new state (all categories as 0, or the selected one), then sets type,
    ''' status and date back to their first entries under the lf guard, so filterByBuildBuy copies
    ''' every loaded row.
    ''' </summary>
    Private Sub chkShowAllCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'show all records 
        loadPage()

        lf = 0
        cmbType.SelectedIndex = 0
        cmbStatus.SelectedIndex = 0
        cmDateFilter.SelectedIndex = 0
        lf = 1
        filterByBuildBuy()
        dataGridCaptionText()
    End Sub

    ''' <summary>
    ''' Opens the order dialog for the selected row and mirrors its outcome locally. Because
    ''' dtRecords and dtRecords2 are separate tables, each outcome updates the dtRecords row found
    ''' by JobNo (first match only) and also the grid cell, which writes through to dtRecords2.
    ''' Status, AckDate and BuildBuy values written here carry a leading *, and the next loadPage
    ''' replaces them with server data.
    ''' </summary>
    Private Sub modifyOrder()

        If dgvRecords.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Try
            '''''''''''''''''
            If dtRecords2.Rows.Count = 0 Then
                Exit Sub
            End If
            ' This and LevelsID, NonStock and ReSetCostsOnOrderComp below come from hidden columns
            ' defined in dgvRecords_Style; removing those columns breaks these reads.
            Dim ItemOrderSourceID As Integer = CInt(dgvRecords.SelectedRows(0).Cells("ItemOrderSourceID").Value)
            ' Using disposes the dialog on every exit, including the early Exit Sub when the user
            ' cancels.
            Using dlgOrder As New frmproCompletedDLG
            dlgOrder.dsAttributesCache = dsAttributesCache.Copy

            dlgOrder.ItemOrderSourceID = ItemOrderSourceID
            dlgOrder.UserID = My.Settings.UserID
            dlgOrder.UserS = m_UserS

            dlgOrder.ItemNumber = CStr(dgvRecords.SelectedRows(0).Cells("ItemNumber").Value)
            dlgOrder.LevelsID = CInt(dgvRecords.SelectedRows(0).Cells("LevelsID").Value)
            ' Cells(0) is the JobNo column, first in the order dgvRecords_Style adds them.
            dlgOrder.JobNo = CStr(dgvRecords.SelectedRows(0).Cells(0).Value)
            dlgOrder.DateReq = CDate(dgvRecords.SelectedRows(0).Cells("DateReq").Value)
            dlgOrder.AckDate = CStr(dgvRecords.SelectedRows(0).Cells("AckDate").Value)
            dlgOrder.OrderQty = CInt(dgvRecords.SelectedRows(0).Cells("OrderQty").Value)
            dlgOrder.Status = CStr(dgvRecords.SelectedRows(0).Cells("Status").Value)
            dlgOrder.NonStock = CBool(dgvRecords.SelectedRows(0).Cells("NonStock").Value)
            dlgOrder.BuildBuyRule = CStr(dgvRecords.SelectedRows(0).Cells("BuildBuy").Value)
            dlgOrder.ReSetCostsOnOrderComp = CBool(dgvRecords.SelectedRows(0).Cells("ReSetCostsOnOrderComp").Value)


            dlgOrder.ShowDialog()


            If dlgOrder.DialogResult = Windows.Forms.DialogResult.OK Then
                'alter dtrecords datatable reflect changes then cycle through dt2 datatable and apply changes to dt's corresponding row as per  joborderno


                If dlgOrder.selectionCancel Then
                    Exit Sub
                End If

                ' Only one outcome is applied, checked in this order: completion, delete,
                ' acknowledgement date, status, stock allocation, build/buy.
                If dlgOrder.selectionCompletion Then

                    ' dtRecords is updated before the grid cell because its new quantity is
                    ' computed from the grid's current value; doing the grid first would subtract
                    ' twice. Example: a quantity of 10 with 4 completed leaves 6 and status
                    ' *BackOrder; with 10 completed it reaches 0, and the dtRecords row is
                    ' deleted.
                    For i As Integer = 0 To dtRecords.Rows.Count - 1

                        If dtRecords.Rows(i)("JobNo") = dgvRecords.SelectedRows(0).Cells("JobNo").Value Then

                            dtRecords.Rows(i)("OrderQty") = dgvRecords.SelectedRows(0).Cells("OrderQty").Value - dlgOrder.OrderQty
                            'if zero delete plus update client?
                            If dtRecords.Rows(i)("OrderQty") = 0 Then
                                dtRecords.Rows(i).Delete()
                            ElseIf dtRecords.Rows(i)("OrderQty") > 0 Then
                                dtRecords.Rows(i)("Status") = "*BackOrder"

                            End If

                            dtRecords.AcceptChanges()
                            Exit For
                        End If
                    Next
                    ' The grid row stays visible; at 0 it is marked *Completed rather than
                    ' removed.
                    dgvRecords.SelectedRows(0).Cells("OrderQty").Value = dgvRecords.SelectedRows(0).Cells("OrderQty").Value - dlgOrder.OrderQty

                    If dgvRecords.SelectedRows(0).Cells("OrderQty").Value = 0 Then
                        dgvRecords.SelectedRows(0).Cells("Status").Value = "*Completed"
                    ElseIf dgvRecords.SelectedRows(0).Cells("OrderQty").Value > 0 Then
                        dgvRecords.SelectedRows(0).Cells("Status").Value = "*BackOrder"

                    End If

                    ' Commits the cell edits, so they do not count as pending changes in
                    ' dtRecords2.
                    dtRecords2.AcceptChanges()

                ElseIf dlgOrder.selectionDeleteOrder Then
                    'remove the order and mark the grid row as deleted
                    For i As Integer = 0 To dtRecords.Rows.Count - 1

                        ' The match uses the grid's JobNo before it gets its * prefix below.
                        If dtRecords.Rows(i)("JobNo") = dgvRecords.SelectedRows(0).Cells("JobNo").Value Then
                            dtRecords.Rows(i).Delete()
                            dtRecords.AcceptChanges()
                            Exit For
                        End If
                    Next

                    dgvRecords.SelectedRows(0).Cells("OrderQty").Value = 0
                    dgvRecords.SelectedRows(0).Cells("Status").Value = "*Deleted"
                    ' After this prefix, the row's JobNo no longer equals any JobNo in dtRecords,
                    ' so later changes to this grid row find no dtRecords row to update.
                    dgvRecords.SelectedRows(0).Cells("JobNo").Value = "*" + dgvRecords.SelectedRows(0).Cells("JobNo").Value
                    dtRecords2.AcceptChanges()

                ElseIf dlgOrder.selectionAckdateUpdated Then
                    For i As Integer = 0 To dtRecords.Rows.Count - 1

                        If dtRecords.Rows(i)("JobNo") = dgvRecords.SelectedRows(0).Cells("JobNo").Value Then

                            ' The returned acknowledgement date gets a * prefix, in dtRecords here
                            ' and in the grid cell below.
                            dtRecords.Rows(i)("AckDate") = "*" & dlgOrder.ReturnAckDate

                            dtRecords.AcceptChanges()
                            Exit For
                        End If
                    Next


                    dgvRecords.SelectedRows(0).Cells("AckDate").Value = "*" & dlgOrder.ReturnAckDate

                    dtRecords2.AcceptChanges()

                ElseIf dlgOrder.selectionStatusUpdated Then

                    ' Same pattern for a new status: the first dtRecords row with this JobNo is
                    ' updated, then the grid cell, both with a * prefix.
                    For i As Integer = 0 To dtRecords.Rows.Count - 1

                        If dtRecords.Rows(i)("JobNo") = dgvRecords.SelectedRows(0).Cells("JobNo").Value Then

                            dtRecords.Rows(i)("Status") = "*" & dlgOrder.ReturnStatus

                            dtRecords.AcceptChanges()
                            Exit For
                        End If
                    Next


                    dgvRecords.SelectedRows(0).Cells("Status").Value = "*" & dlgOrder.ReturnStatus

                    dtRecords2.AcceptChanges()
                ElseIf dlgOrder.selectionStockAlloc Then
                    For i As Integer = 0 To dtRecords.Rows.Count - 1

                        If dtRecords.Rows(i)("JobNo") = dgvRecords.SelectedRows(0).Cells("JobNo").Value Then

                            dtRecords.Rows(i)("Status") = "*Alloc"

                            dtRecords.AcceptChanges()
                            Exit For
                        End If
                    Next


                    dgvRecords.SelectedRows(0).Cells("Status").Value = "*Alloc"

                    dtRecords2.AcceptChanges()
                ElseIf dlgOrder.selectionBuildBuy Then
                    For i As Integer = 0 To dtRecords.Rows.Count - 1

                        If dtRecords.Rows(i)("JobNo") = dgvRecords.SelectedRows(0).Cells("JobNo").Value Then

                            ' A prefixed BuildBuy such as *Build no longer equals Build or Buy, so
                            ' the Build and Buy type filters leave this row out after the next
                            ' re-filter.
                            dtRecords.Rows(i)("BuildBuy") = "*" & dlgOrder.ReturnBuildBuy

                            dtRecords.AcceptChanges()
                            Exit For
                        End If
                    Next


                    dgvRecords.SelectedRows(0).Cells("BuildBuy").Value = "*" & dlgOrder.ReturnBuildBuy

                    dtRecords2.AcceptChanges()

                End If 'status selection

            End If
            End Using

            '''''''''''''''''
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load Internal Order management ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the stock allocation dialog for the selected order; Exit Sub inside the Using block
    ''' still disposes the dialog. On OK without cancel, only the grid row, and through it
    ''' dtRecords2, gets the new quantity and the StockOrder status. dtRecords is not changed here,
    ''' so the next filter rebuilt from it shows the values dtRecords holds.
    ''' </summary>
    Private Sub btnStockOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dtRecords2.Rows.Count = 0 Then
            Exit Sub
        End If

        Using dlgOrder As New frmStockOrdersAllocationDLG

        dlgOrder.UserID = My.Settings.UserID
        dlgOrder.UserS = m_UserS
        'if stock order go to order select screen

        If dgvRecords.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        ' An ItemOrderSourceID of 1 shows an information message and leaves without opening the
        ' dialog; a quantity of 0 below also leaves.
        If dgvRecords.SelectedRows(0).Cells("ItemOrderSourceID").Value = 1 Then
            System.Windows.Forms.MessageBox.Show("This is a stock order order.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        If dgvRecords.SelectedRows(0).Cells("OrderQty").Value = 0 Then
            Exit Sub
        End If

        dlgOrder.OrderQty = dgvRecords.SelectedRows(0).Cells("OrderQty").Value

        dlgOrder.ItemNumber = CStr(dgvRecords.SelectedRows(0).Cells("ItemNumber").Value)

        dlgOrder.PurchaseOrder = CStr(dgvRecords.SelectedRows(0).Cells("JobNo").Value)
        ' Appends the JobNo and quantity to the dialog's own title.
        dlgOrder.Text = dlgOrder.Text + "   JobNo: " + dgvRecords.SelectedRows(0).Cells("JobNo").Value + "   OrderQty: " + dgvRecords.SelectedRows(0).Cells("OrderQty").Value.ToString


        dlgOrder.ShowDialog()


        If dlgOrder.DialogResult = Windows.Forms.DialogResult.OK Then
            'alter dtrecords datatable reflect changes then cycle through dt2 datatable and apply changes to dt's corresponding row as per  joborderno
            If dlgOrder.cancel Then
                Exit Sub
            End If

            dgvRecords.SelectedRows(0).Cells("OrderQty").Value = dlgOrder.OrderQty
            dgvRecords.SelectedRows(0).Cells("Status").Value = "StockOrder"
            dtRecords2.AcceptChanges()

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Saves the combo indexes and the selected row when the page unloads, for Page_Loaded to
    ''' restore on the next visit.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes cat and bb as strings and row as an integer under the page's own subkey of
    ''' HKCU\SOFTWARE, named after Me.Name. Each value is written in its own Try, so a failure on
    ''' one does not stop the others, and the row is saved only when one is selected.
    ''' </summary>
    Private Sub saveIndexes()
        'save indexes
        Try
            Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not pkey Is Nothing Then
                pkey.SetValue("cat", cmbCat.SelectedIndex.ToString)
                pkey.Close()
            Else
                ' When the page key is missing it is created: CreateSubKey opens an existing key
                ' or creates it, so both levels are ensured. Registry key names are not
                ' case-sensitive, so Software here and SOFTWARE in OpenSubKey reach the same key.
                Dim parentKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim nkey As Microsoft.Win32.RegistryKey = parentKey.CreateSubKey("Beltevex")
                Dim nkey1 As Microsoft.Win32.RegistryKey = nkey.CreateSubKey(Me.Name)
                nkey1.SetValue("cat", cmbCat.SelectedIndex.ToString)
                nkey1.Close()
                nkey.Close()
                parentKey.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not pkey Is Nothing Then
                pkey.SetValue("bb", cmbType.SelectedIndex.ToString)
                pkey.Close()
            Else
                Dim parentKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim nkey As Microsoft.Win32.RegistryKey = parentKey.CreateSubKey("Beltevex")
                Dim nkey1 As Microsoft.Win32.RegistryKey = nkey.CreateSubKey(Me.Name)
                nkey1.SetValue("bb", cmbType.SelectedIndex.ToString)
                nkey1.Close()
                nkey.Close()
                parentKey.Close()
            End If
        Catch ex As Exception
        End Try


        If dgvRecords.SelectedRows.Count > 0 Then
            Dim selectedRow As Integer = CInt(dgvRecords.SelectedRows(0).Index.ToString)
            'save currently selected row
            Try
                Dim pkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
                If Not pkey Is Nothing Then
                    pkey.SetValue("row", selectedRow)
                    pkey.Close()
                Else
                    Dim parentKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim nkey As Microsoft.Win32.RegistryKey = parentKey.CreateSubKey("Beltevex")
                    Dim nkey1 As Microsoft.Win32.RegistryKey = nkey.CreateSubKey(Me.Name)
                    nkey1.SetValue("row", selectedRow)
                    nkey1.Close()
                    nkey.Close()
                    parentKey.Close()
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub

End Class
