' Drives a goods-receiving page for supplier purchase orders. A searchable, pageable supplier
' index feeds the Outstanding tab, where order lines are moved into a receipt preview, given a
' drop-ship entry, or added to a returns list, and each of those is then posted to the server in
' one call. Every data call goes through a remoting proxy built from locationURI and passes the
' user ID and m_UserS. The flag lf gates the selection handlers so that refilling combo boxes in
' code does not trigger reloads, and dtIndex, dtLoc, dtPreview and dtReturns are shared by the
' tabs, the validation buttons and the print routines. Four PrintPage handlers share the row
' cursor lp and page counter pc, which their starter methods reset before printing, and search
' history plus two checkbox settings are restored on load and written back on unload.
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows.Documents
Imports System.Windows.Data
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Printing
Imports pmsPrintFunctions

Partial Public Class inv_receiving_page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Current page of the supplier index. Its rows line up one to one with the cmbAccountIDs
    ''' items, so code reads dtIndex.Rows(cmbAccountIDs.SelectedIndex) for AccountID, AccountName
    ''' and the Row and Count values shown in lblRowCount; findIndex and loadNext replace it as a
    ''' whole.
    ''' </summary>
    Public dtIndex As New DataTable        'holds index data  
    ''' <summary>
    ''' Stock locations of the item on the selected Outstanding line, cached by ItemNumber in
    ''' loadLocs. Row order matches the cmbStoreName items, which is why the Receive button indexes
    ''' it with cmbStoreName.SelectedIndex to get PlantID, PlantName and Location.
    ''' </summary>
    Private dtLoc As New DataTable        'holds location data
    ''' <summary>
    ''' Receipt and drop-ship lines waiting to be posted by btnPrintAll_Click; its columns are
    ''' created in setdgvPreview_style and it stays bound to dgvPreview. While it has rows, loadpage
    ''' does not reload the Outstanding grid, so lines moved here do not reappear there.
    ''' </summary>
    Private dtPreview As New DataTable        'holds items recived to be credited to stock
    ''' <summary>
    ''' Return lines built by btnReturn_Click and saved by btnSaveReturns_Click; it is bound to the
    ''' editable dgvReturnPreview, so Qty and Notes can be changed by the user before saving.
    ''' </summary>
    Private dtReturns As New DataTable        'holds items being returned to supplier
    ''' <summary>
    ''' Gate read by the selection handlers, loadpage and loadDailyPurchasing, which all return at
    ''' once while it is 0. findIndex and loadNext set it to 0 while they refill cmbAccountIDs and
    ''' back to 1 afterwards, and Page_Loaded sets it to 1 before the first search.
    ''' </summary>
    Dim lf As Integer                      'Load flag 0 - when loading form, 1 when loaded
    ''' <summary>
    ''' lp is the next grid row to print and pc the page number. PrintPage runs once per page and
    ''' resumes from lp, so each print starter resets both to 0 just before Print; all four print
    ''' routines share them, so only one print can be in progress at a time.
    ''' </summary>
    Dim lp, pc As Integer                     'Data print counter
    ''' <summary>
    ''' Passed as the security argument to every server call and to the dialogs opened from this
    ''' page.
    ''' </summary>
    Private m_UserS As String                 'User security string
    ''' <summary>
    ''' Write-only, so other code can hand the security string in but cannot read it back from the
    ''' page.
    ''' </summary>
    WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here: the grid style methods create the DataTable columns and bindings that
    ''' later steps fill, and the registry reads set chkSearchBy before findIndex decides between ID
    ''' and name search. The first history entry, or "0" when the history is empty, is used as the
    ''' opening search so the page starts on an account.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        Try
            loadSearchHistory()              'load the previous searches
            setdgvOutstanding_style()
            setdgvPreview_style()
            setdgvHistory_style()
            setdgvReturns_style()


            'get the user settings
            Try
                ' Stored settings are optional: a missing key leaves the checkbox as designed, and
                ' any read or conversion error is swallowed so it cannot stop the page loading.
                ' saveIndexes writes the value as text, e.g. "-1" for a checked box, which CInt
                ' turns back into -1 and so into True, while "0" gives False.
                Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If regKey IsNot Nothing Then
                    Dim filterValue As Object = regKey.GetValue("filter", 0)
                    regKey.Close()
                    Dim intValue As Integer = CInt(filterValue)
                    chkSearchBy.IsChecked = intValue
                End If
            Catch ex As Exception
            End Try
            Try
                ' Same optional read for the always-print option that btnPrintAll_Click checks
                ' before posting.
                Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If regKey IsNot Nothing Then
                    Dim printValue As Object = regKey.GetValue("print", 0)
                    regKey.Close()
                    Dim intValue As Integer = CInt(printValue)
                    chkAlwaysPrint.IsChecked = intValue
                End If
            Catch ex As Exception
            End Try
            ' The default "0" parses as a whole number, so the ID-mode check in findIndex passes
            ' when there is no search history yet.
            Dim FindString As String = "0"
            If cmbSearchIndex.Items.Count > 0 Then FindString = cmbSearchIndex.Items(0).ToString
            ' lf must already be 1 here because findIndex ends by calling loadpage, which does
            ' nothing while lf is 0.
            lf = 1    'form is loading
            findIndex(FindString)

            ' dtIndex starts empty and findIndex only replaces it when the server returns rows, so
            ' an empty table here means the opening search found nothing and the page is left
            ' without an account.
            If dtIndex.Rows.Count = 0 Then
                MessageBox.Show("No suppliers have been defined. Use Supplier Administration to create new Suppliers", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Reached only when an account is loaded; from here on searches run in name mode until
            ' the user clears the checkbox, whatever value was read from the registry.
            chkSearchBy.IsChecked = True
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load form "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub statBarSettings()
    End Sub
    ''' <summary>
    ''' Shows the admin login dialog modally and disposes it once it closes; the dialog result does
    ''' not change anything on this page.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim adminLogin As New frmAdmin
        If adminLogin.ShowDialog() = DialogResult.OK Then
        End If
        adminLogin.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back when the navigation journal allows it, otherwise navigates to HomePage.xaml
    ''' relative to the application; any failure is reported through ErrorMsgWrite rather than
    ''' thrown.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim mainPage As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                mainPage.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shuts down the whole application rather than only navigating away from this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim aboutBox As New frmAbout
        aboutBox.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's host to the manual address held in settings; an empty or malformed
    ''' address makes the Uri constructor throw, which the Catch reports.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim objHelp As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            objHelp.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same navigation as mnuClose_Click: back if possible, otherwise to the home page.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim objHome As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                objHome.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Picks the grid to export by comparing the selected TabItem's name, so these strings must
    ''' match the names given in the XAML exactly, including TabPageOustanding; a tab with any other
    ''' name exports nothing. The grid's DataSource object is what gets handed to the export.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        If selItem.Name.ToString = "TabPageOustanding" Then
            Dim Excel As New ExcelPrintData
            Excel.CopyToExcel(dgvOutstanding.DataSource, "")
        ElseIf selItem.Name.ToString = "TabPagePreviewLines" Then
            Dim Excel As New ExcelPrintData
            Excel.CopyToExcel(dgvPreview.DataSource, "")
        ElseIf selItem.Name.ToString = "TabPageReturnedPreviewLines" Then
            Dim Excel As New ExcelPrintData
            Excel.CopyToExcel(dgvReturnPreview.DataSource, "")
        ElseIf selItem.Name.ToString = "TabPageHistory" Then
            Dim Excel As New ExcelPrintData
            Excel.CopyToExcel(dgvHistory.DataSource, "")
        End If
    End Sub
    ''' <summary>
    ''' Same tab-name dispatch as the export; each target shows its own print dialog and resets lp
    ''' and pc only if the user confirms.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        If selItem.Name.ToString = "TabPageOustanding" Then
            dgvOutstandingPrint()
        ElseIf selItem.Name.ToString = "TabPagePreviewLines" Then
            dgvPreviewPrint()
        ElseIf selItem.Name.ToString = "TabPageReturnedPreviewLines" Then
            dgvPreviewReturn()
        ElseIf selItem.Name.ToString = "TabPageHistory" Then
            dgvHistoryPrint()
        End If
    End Sub
#Region "dgvPrint"

    ''' <summary>
    ''' Starts a landscape print of the Outstanding grid. The PrintPage handler is attached to a new
    ''' PrintDocument on each call, so handlers never pile up, and lp and pc are reset only after
    ''' the dialog returns OK, just before Print drives the page loop.
    ''' </summary>
    Private Sub dgvOutstandingPrint()
        Dim pd As New Printing.PrintDocument()
        pd.DefaultPageSettings.Landscape = True
        Dim PrintDialog1 As New PrintDialog
        Dim DialogResult As DialogResult         'Allows the user to choose your printer settings
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem

        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf dgvOutstandingPrint_PrintPage
        PrintDialog1.Document = pd
        DialogResult = PrintDialog1.ShowDialog()

        ' If the result is OK then print the document.
        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Prints one page per call: a header block, column titles spread evenly across the margin
    ''' width, then as many rows as fit, starting at lp. Setting HasMorePages makes the
    ''' PrintDocument call this again, and that call carries on from the lp value left by this one.
    ''' </summary>
    Private Sub dgvOutstandingPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'set up gdi objects
            Dim printFontHead As New System.Drawing.Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFontSubHead As New System.Drawing.Font("Arial", 10)
            Dim printFont As New System.Drawing.Font("Arial", 7)
            Dim colsPerPageCounter As Integer = 0           'keeps a count of the cells to be printed
            'set starting point for printing - used as subsequent text is added
            Dim XStartPos As Single = e.MarginBounds.Left
            Dim YStartPos As Single = e.MarginBounds.Top
            Dim LineHeight As Single = printFont.GetHeight(e.Graphics)        'calc minimum line height of printer
            Dim LineHeightSubHead As Single = printFontSubHead.GetHeight(e.Graphics)        'calc minimum line height of printer
            ' Header layout: the account name from settings in the large font, then the page
            ' title, the selected tab's header and the account, each line advanced by the
            ' subheading height.
            e.Graphics.DrawString(My.Settings.AccountName, printFontHead, Brushes.Black, XStartPos, YStartPos)
            'print caption and other text 
            YStartPos += LineHeightSubHead
            YStartPos += LineHeightSubHead
            Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title.ToString(), printFontSubHead, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead
            YStartPos += LineHeight
            e.Graphics.DrawString("filter: " & selItem.Header.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead
            e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, printFont, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead

            'draw a cooupon line 
            Dim LinePt1 As New Point(e.MarginBounds.Left, YStartPos)
            Dim LinePt2 As New Point(e.MarginBounds.Right, YStartPos)
            e.Graphics.DrawLine(Pens.Black, LinePt1, LinePt2)
            YStartPos += LineHeight
            'set the x-pos based on number of visible coilumns in DGV - used in print loop below
            'insert headers
            For counter As Integer = 0 To dgvOutstanding.ColumnCount - 1
                ' Only visible columns are counted and later printed, so the hidden NonStock
                ' column takes no space on the page.
                If dgvOutstanding.Columns(counter).Visible = True Then
                    colsPerPageCounter += 1
                End If
            Next
            ' Every printed column gets the same width whatever the grid's own widths or
            ' FillWeight are: a margin width of 1000 with the ten visible Outstanding columns
            ' gives 100 each. The division is floating point and is rounded back into the Integer,
            ' so 1000 over 7 columns gives 143.
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = colWidth / colsPerPageCounter    'size of each cell
            For counter As Integer = 0 To dgvOutstanding.ColumnCount - 1
                If dgvOutstanding.Columns(counter).Visible = True Then
                    'print column string - manually add in gaps for each cell - could be described as 'tabbing' across the page
                    e.Graphics.DrawString(dgvOutstanding.Columns(counter).HeaderText.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
                    'increase the print position so the next string if printed at the correct place
                    XStartPos += colWidth
                End If
            Next
            YStartPos += LineHeightSubHead
            XStartPos = e.MarginBounds.Left
            ' Set TrimmingMode Property
            Dim printFormat As New StringFormat

            'determines the number of lines per page
            Dim i As Single = CInt((e.MarginBounds.Bottom - 25 - YStartPos) / (LineHeight + LineHeight))

            ' Rows per page come from the space between the header and 25 units above the bottom
            ' margin, divided by two line heights because each row advances YStartPos twice: with
            ' Bottom 800, YStartPos 200 and LineHeight 11, (800 - 25 - 200) / 22 = 26.1, which
            ' CInt rounds to 26 rows.
            Dim x As Integer = 0
            Do While x < i  'for the lines on the page - adusted for top and bottom margins, header and footer text and gap  
                ' Stops as soon as every row is printed, leaving lp equal to Rows.Count so the
                ' HasMorePages test below becomes False. AllowUserToAddRows is off for this grid,
                ' so Rows.Count holds only data rows.
                If lp = dgvOutstanding.Rows.Count Then Exit Do
                For cell As Integer = 0 To dgvOutstanding.ColumnCount - 1
                    If dgvOutstanding.Columns(cell).Visible Then
                        Dim rect As New RectangleF(XStartPos, YStartPos, colWidth, LineHeight)  'create the cell of required width
                        ' Ellipsis trimming cuts text that does not fit the fixed cell width; only
                        ' the column at the last index prints untrimmed.
                        If cell < dgvOutstanding.ColumnCount - 1 Then printFormat.Trimming = StringTrimming.EllipsisCharacter _
                        Else printFormat.Trimming = StringTrimming.None   'remove triling '...' from last string
                        ' Date cells are parsed back from their formatted text and printed as a
                        ' short date, so a time part never widens the cell; empty date cells fall
                        ' through to the plain text branch.
                        If dgvOutstanding.Rows(lp).Cells(cell).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvOutstanding.Rows(lp).Cells(cell).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvOutstanding.Rows(lp).Cells(cell).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rect, printFormat)
                        Else
                            e.Graphics.DrawString(dgvOutstanding.Rows(lp).Cells(cell).FormattedValue.ToString, printFont, Brushes.Black, rect, printFormat) 'print the string
                        End If
                        XStartPos += colWidth   'set next x-pos based on previous cell width - not depionde=ties upon size of DGV colum width
                    End If
                Next
                YStartPos += LineHeight           'update print row position
                YStartPos += LineHeight           'update print row position
                XStartPos = e.MarginBounds.Left         'rest print x-pos for next row
                x += 1
                lp += 1        'increase print counter
            Loop

            'is there more to print
            If lp < dgvOutstanding.Rows.Count Then e.HasMorePages = True _
            Else e.HasMorePages = False

            'draw a coupon line 
            Dim LinePtFooter1 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            ' Footer sits under the row area: a rule 15 units above the bottom margin, then the
            ' page number at the right and print time and user name at the left, both drawn at the
            ' bottom margin itself. pc counts pages from 1 within one Print call.
            Dim LinePtFooter2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, LinePtFooter1, LinePtFooter2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the StringFormat are created per page, so they are disposed at the end of
            ' each page.
            printFormat.Dispose()
            printFontHead.Dispose()
            printFontSubHead.Dispose()
            printFont.Dispose()
        Catch ex As Exception
            ' Reports the failure here instead of letting it leave the PrintDocument; if it
            ' happens before HasMorePages is set, that property keeps its default of False and the
            ' job ends with this page.
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Starts a landscape print of the receipt preview. It returns False only when setting up or
    ''' running the print throws; a cancelled dialog still returns True, so btnPrintAll_Click goes
    ''' on to post the lines after the user cancels printing.
    ''' </summary>
    Private Function dgvPreviewPrint() As Boolean
        Try
            Dim pd As New Printing.PrintDocument()
            pd.DefaultPageSettings.Landscape = True
            pd.DocumentName = Me.Title
            AddHandler pd.PrintPage, AddressOf dgvPreviewPrint_PrintPage
            Dim PrintDialog1 As New PrintDialog
            Dim DialogResult As DialogResult         'Allows the user to choose your printer settings

            PrintDialog1.Document = pd
            DialogResult = PrintDialog1.ShowDialog()

            ' If the result is OK then print the document.
            If DialogResult = System.Windows.Forms.DialogResult.OK Then
                lp = 0
                pc = 0
                pd.Print()
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same page loop as the Outstanding print, with a fixed receiving-note title, the account and
    ''' the delivery note in the header. It has no handler of its own, so a drawing failure comes
    ''' out of pd.Print and is reported by dgvPreviewPrint, which then returns False and stops the
    ''' post.
    ''' </summary>
    Private Sub dgvPreviewPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        'set up gdi objects
        Dim printFontHead As New System.Drawing.Font("Times New Roman", 14, FontStyle.Bold)
        Dim printFontSubHead As New System.Drawing.Font("Arial", 10)
        Dim printFont As New System.Drawing.Font("Arial", 7)
        Dim colsPerPageCounter As Integer = 0           'keeps a count of the cells to be printed
        'set starting point for printing - used as subsequent text is added
        Dim XStartPos As Single = e.MarginBounds.Left
        Dim YStartPos As Single = e.MarginBounds.Top
        Dim LineHeight As Single = printFont.GetHeight(e.Graphics)        'calc minimum line height of printer
        Dim LineHeightSubHead As Single = printFontSubHead.GetHeight(e.Graphics)        'calc minimum line height of printer
        e.Graphics.DrawString(My.Settings.AccountName, printFontHead, Brushes.Black, XStartPos, YStartPos)
        'print caption and other text 
        YStartPos += LineHeightSubHead
        YStartPos += LineHeightSubHead

        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        e.Graphics.DrawString("Purchase Receiving - Items Credited Note", printFontSubHead, Brushes.Black, XStartPos, YStartPos)
        YStartPos += LineHeightSubHead
        YStartPos += LineHeight
        e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, printFont, Brushes.Black, XStartPos, YStartPos)
        YStartPos += LineHeightSubHead

        ' The note printed here is the same text btnPrintAll_Click sends with the lines, since
        ' printing runs before posting clears the box.
        e.Graphics.DrawString("delivery note:  " & txtAdviceNoteNo.Text, printFont, Brushes.Black, XStartPos, YStartPos)
        YStartPos += LineHeightSubHead

        'draw a cooupon line 
        Dim LinePt1 As New Point(e.MarginBounds.Left, YStartPos)
        Dim LinePt2 As New Point(e.MarginBounds.Right, YStartPos)
        e.Graphics.DrawLine(Pens.Black, LinePt1, LinePt2)
        YStartPos += LineHeight
        'set the x-pos based on number of visible coilumns in DGV - used in print loop below
        'insert headers
        For counter As Integer = 0 To dgvPreview.ColumnCount - 1
            If dgvPreview.Columns(counter).Visible = True Then
                colsPerPageCounter += 1
            End If
        Next
        Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
        colWidth = colWidth / colsPerPageCounter    'size of each cell
        For counter As Integer = 0 To dgvPreview.ColumnCount - 1
            If dgvPreview.Columns(counter).Visible = True Then
                'print column string - manually add in gaps for each cell - could be described as 'tabbing' across the page
                e.Graphics.DrawString(dgvPreview.Columns(counter).HeaderText.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
                'increase the print position so the next string if printed at the correct place
                XStartPos += colWidth
            End If
        Next
        YStartPos += LineHeightSubHead
        XStartPos = e.MarginBounds.Left
        ' Set TrimmingMode Property
        Dim printFormat As New StringFormat

        'determines the number of lines per page
        Dim i As Single = CInt((e.MarginBounds.Bottom - 25 - YStartPos) / (LineHeight + LineHeight))

        ' Rows per page follow the same rule as the Outstanding print: the space down to 25 units
        ' above the bottom margin divided by twice the line height, rounded by CInt.
        Dim x As Integer = 0
        Do While x < i  'for the lines on the page - adusted for top and bottom margins, header and footer text and gap  
            If lp = dgvPreview.Rows.Count Then Exit Do
            For cell As Integer = 0 To dgvPreview.ColumnCount - 1
                If dgvPreview.Columns(cell).Visible Then
                    Dim rect As New RectangleF(XStartPos, YStartPos, colWidth, LineHeight)  'create the cell of required width
                    If cell < dgvPreview.ColumnCount - 1 Then printFormat.Trimming = StringTrimming.EllipsisCharacter _
                    Else printFormat.Trimming = StringTrimming.None   'remove triling '...' from last string
                    If dgvPreview.Rows(lp).Cells(cell).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(cell).FormattedValue) <> "" Then
                        e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(cell).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rect, printFormat)
                    Else
                        e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(cell).FormattedValue.ToString, printFont, Brushes.Black, rect, printFormat) 'print the string
                    End If
                    XStartPos += colWidth   'set next x-pos based on previous cell width - not depionde=ties upon size of DGV colum width
                End If
            Next
            YStartPos += LineHeight           'update print row position
            YStartPos += LineHeight           'update print row position
            XStartPos = e.MarginBounds.Left         'rest print x-pos for next row
            x += 1
            lp += 1        'increase print counter
        Loop

        'is there more to print
        If lp < dgvPreview.Rows.Count Then e.HasMorePages = True _
        Else e.HasMorePages = False

        'draw a coupon line 
        Dim LinePtFooter1 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
        Dim LinePtFooter2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
        e.Graphics.DrawLine(Pens.Black, LinePtFooter1, LinePtFooter2)
        ' pc was reset by dgvPreviewPrint before Print, so the first preview page is page 1.
        pc += 1
        e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
        e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
        printFormat.Dispose()
        printFontHead.Dispose()
        printFontSubHead.Dispose()
        printFont.Dispose()
    End Sub
    ''' <summary>
    ''' Starts a landscape print of the history grid, resetting the shared counters only when the
    ''' user confirms the dialog.
    ''' </summary>
    Private Sub dgvHistoryPrint()
        Dim pd As New Printing.PrintDocument()
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf dgvHistory_PrintPage
        Dim PrintDialog1 As New PrintDialog
        Dim DialogResult As DialogResult         'Allows the user to choose your printer settings


        PrintDialog1.Document = pd
        DialogResult = PrintDialog1.ShowDialog()

        ' If the result is OK then print the document.
        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub
    ''' <summary>
    ''' History pages add an account line that reads All Suppliers when the view-all box is checked,
    ''' and a status line copied from txtCaptionText, which loadDailyPurchasing sets to the date and
    ''' line count.
    ''' </summary>
    Private Sub dgvHistory_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'set up gdi objects
            Dim printFontHead As New System.Drawing.Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFontSubHead As New System.Drawing.Font("Arial", 10)
            Dim printFont As New System.Drawing.Font("Arial", 7)
            Dim colsPerPageCounter As Integer = 0           'keeps a count of the cells to be printed
            'set starting point for printing - used as subsequent text is added
            Dim XStartPos As Single = e.MarginBounds.Left
            Dim YStartPos As Single = e.MarginBounds.Top
            Dim LineHeight As Single = printFont.GetHeight(e.Graphics)        'calc minimum line height of printer
            Dim LineHeightSubHead As Single = printFontSubHead.GetHeight(e.Graphics)        'calc minimum line height of printer
            e.Graphics.DrawString(My.Settings.AccountName, printFontHead, Brushes.Black, XStartPos, YStartPos)
            'print caption and other text 
            YStartPos += LineHeightSubHead
            YStartPos += LineHeightSubHead
            Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title.ToString(), printFontSubHead, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead
            YStartPos += LineHeight
            e.Graphics.DrawString("filter: " & selItem.Header.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead
            If chkViewAllSuppliers.IsChecked Then
                e.Graphics.DrawString("account: All Suppliers", printFont, Brushes.Black, XStartPos, YStartPos)
            Else
                e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, printFont, Brushes.Black, XStartPos, YStartPos)
            End If
            YStartPos += LineHeightSubHead
            e.Graphics.DrawString("status: " & txtCaptionText.Text, printFont, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead

            'draw a cooupon line 
            Dim LinePt1 As New Point(e.MarginBounds.Left, YStartPos)
            Dim LinePt2 As New Point(e.MarginBounds.Right, YStartPos)
            e.Graphics.DrawLine(Pens.Black, LinePt1, LinePt2)
            YStartPos += LineHeight
            'set the x-pos based on number of visible coilumns in DGV - used in print loop below
            'insert headers
            For counter As Integer = 0 To dgvHistory.ColumnCount - 1
                ' The Supplier column counts toward the widths only when loadDailyPurchasing made
                ' it visible, so the page width is split 11 ways for the all-suppliers view and 10
                ' ways for one supplier.
                If dgvHistory.Columns(counter).Visible = True Then
                    colsPerPageCounter += 1
                End If
            Next
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = colWidth / colsPerPageCounter    'size of each cell
            For counter As Integer = 0 To dgvHistory.ColumnCount - 1
                If dgvHistory.Columns(counter).Visible = True Then
                    'print column string - manually add in gaps for each cell - could be described as 'tabbing' across the page
                    e.Graphics.DrawString(dgvHistory.Columns(counter).HeaderText.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
                    'increase the print position so the next string if printed at the correct place
                    XStartPos += colWidth
                End If
            Next
            YStartPos += LineHeightSubHead
            XStartPos = e.MarginBounds.Left
            ' Set TrimmingMode Property
            Dim printFormat As New StringFormat

            'determines the number of lines per page
            Dim i As Single = CInt((e.MarginBounds.Bottom - 25 - YStartPos) / (LineHeight + LineHeight))

            ' Same rows-per-page rule and resume-from-lp loop as the other print handlers.
            Dim x As Integer = 0
            Do While x < i  'for the lines on the page - adusted for top and bottom margins, header and footer text and gap  
                If lp = dgvHistory.Rows.Count Then Exit Do
                For cell As Integer = 0 To dgvHistory.ColumnCount - 1
                    If dgvHistory.Columns(cell).Visible Then
                        Dim rect As New RectangleF(XStartPos, YStartPos, colWidth, LineHeight)  'create the cell of required width
                        If cell < dgvHistory.ColumnCount - 1 Then printFormat.Trimming = StringTrimming.EllipsisCharacter _
                        Else printFormat.Trimming = StringTrimming.None   'remove triling '...' from last string
                        If dgvHistory.Rows(lp).Cells(cell).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvHistory.Rows(lp).Cells(cell).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvHistory.Rows(lp).Cells(cell).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rect, printFormat)
                        Else
                            e.Graphics.DrawString(dgvHistory.Rows(lp).Cells(cell).FormattedValue.ToString, printFont, Brushes.Black, rect, printFormat) 'print the string
                        End If
                        XStartPos += colWidth   'set next x-pos based on previous cell width - not depionde=ties upon size of DGV colum width
                    End If
                Next
                YStartPos += LineHeight           'update print row position
                YStartPos += LineHeight           'update print row position
                XStartPos = e.MarginBounds.Left         'rest print x-pos for next row
                x += 1
                lp += 1        'increase print counter
            Loop

            'is there more to print
            If lp < dgvHistory.Rows.Count Then e.HasMorePages = True _
            Else e.HasMorePages = False

            'draw a coupon line 
            Dim LinePtFooter1 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim LinePtFooter2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, LinePtFooter1, LinePtFooter2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            printFormat.Dispose()
            printFontHead.Dispose()
            printFontSubHead.Dispose()
            printFont.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns print in portrait, unlike the other three grids, so the five visible return columns
    ''' share the narrower portrait margin width equally.
    ''' </summary>
    Private Sub dgvPreviewReturn()
        Dim pd As New Printing.PrintDocument()
        pd.DefaultPageSettings.Landscape = False
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf dgvPreviewReturn_PrintPage
        Dim PrintDialog1 As New PrintDialog
        Dim DialogResult As DialogResult         'Allows the user to choose your printer settings


        PrintDialog1.Document = pd
        DialogResult = PrintDialog1.ShowDialog()

        ' If the result is OK then print the document.
        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub
    ''' <summary>
    ''' Prints the returns list as currently shown in dgvReturnPreview, including any Qty or Notes
    ''' edits made in the grid, with the same header and paging as the Outstanding print.
    ''' </summary>
    Private Sub dgvPreviewReturn_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'set up gdi objects
            Dim printFontHead As New System.Drawing.Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFontSubHead As New System.Drawing.Font("Arial", 10)
            Dim printFont As New System.Drawing.Font("Arial", 7)
            Dim colsPerPageCounter As Integer = 0           'keeps a count of the cells to be printed
            'set starting point for printing - used as subsequent text is added
            Dim XStartPos As Single = e.MarginBounds.Left
            Dim YStartPos As Single = e.MarginBounds.Top
            Dim LineHeight As Single = printFont.GetHeight(e.Graphics)        'calc minimum line height of printer
            Dim LineHeightSubHead As Single = printFontSubHead.GetHeight(e.Graphics)        'calc minimum line height of printer
            e.Graphics.DrawString(My.Settings.AccountName, printFontHead, Brushes.Black, XStartPos, YStartPos)
            'print caption and other text 
            YStartPos += LineHeightSubHead
            YStartPos += LineHeightSubHead
            Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title.ToString(), printFontSubHead, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead
            YStartPos += LineHeight
            e.Graphics.DrawString("filter: " & selItem.Header.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead
            e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, printFont, Brushes.Black, XStartPos, YStartPos)
            YStartPos += LineHeightSubHead

            'draw a cooupon line 
            Dim LinePt1 As New Point(e.MarginBounds.Left, YStartPos)
            Dim LinePt2 As New Point(e.MarginBounds.Right, YStartPos)
            e.Graphics.DrawLine(Pens.Black, LinePt1, LinePt2)
            YStartPos += LineHeight
            'set the x-pos based on number of visible coilumns in DGV - used in print loop below
            'insert headers
            For counter As Integer = 0 To dgvReturnPreview.ColumnCount - 1
                ' Warehouse, Location and StoreID have no grid columns, so only the five declared
                ' columns are counted here.
                If dgvReturnPreview.Columns(counter).Visible = True Then
                    colsPerPageCounter += 1
                End If
            Next
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = colWidth / colsPerPageCounter    'size of each cell
            For counter As Integer = 0 To dgvReturnPreview.ColumnCount - 1
                If dgvReturnPreview.Columns(counter).Visible = True Then
                    'print column string - manually add in gaps for each cell - could be described as 'tabbing' across the page
                    e.Graphics.DrawString(dgvReturnPreview.Columns(counter).HeaderText.ToString(), printFont, Brushes.Black, XStartPos, YStartPos)
                    'increase the print position so the next string if printed at the correct place
                    XStartPos += colWidth
                End If
            Next
            YStartPos += LineHeightSubHead
            XStartPos = e.MarginBounds.Left
            ' Set TrimmingMode Property
            Dim printFormat As New StringFormat

            'determines the number of lines per page
            Dim i As Single = CInt((e.MarginBounds.Bottom - 25 - YStartPos) / (LineHeight + LineHeight))

            ' Same paging as the other handlers, resuming from the shared lp.
            Dim x As Integer = 0
            Do While x < i  'for the lines on the page - adusted for top and bottom margins, header and footer text and gap  
                If lp = dgvReturnPreview.Rows.Count Then Exit Do
                For cell As Integer = 0 To dgvReturnPreview.ColumnCount - 1
                    If dgvReturnPreview.Columns(cell).Visible Then
                        Dim rect As New RectangleF(XStartPos, YStartPos, colWidth, LineHeight)  'create the cell of required width
                        If cell < dgvReturnPreview.ColumnCount - 1 Then printFormat.Trimming = StringTrimming.EllipsisCharacter _
                        Else printFormat.Trimming = StringTrimming.None   'remove triling '...' from last string
                        If dgvReturnPreview.Rows(lp).Cells(cell).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvReturnPreview.Rows(lp).Cells(cell).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvReturnPreview.Rows(lp).Cells(cell).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rect, printFormat)
                        Else
                            e.Graphics.DrawString(dgvReturnPreview.Rows(lp).Cells(cell).FormattedValue.ToString, printFont, Brushes.Black, rect, printFormat) 'print the string
                        End If
                        XStartPos += colWidth   'set next x-pos based on previous cell width - not depionde=ties upon size of DGV colum width
                    End If
                Next
                YStartPos += LineHeight           'update print row position
                YStartPos += LineHeight           'update print row position
                XStartPos = e.MarginBounds.Left         'rest print x-pos for next row
                x += 1
                lp += 1        'increase print counter
            Loop

            'is there more to print
            If lp < dgvReturnPreview.Rows.Count Then e.HasMorePages = True _
            Else e.HasMorePages = False

            'draw a coupon line 
            Dim LinePtFooter1 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim LinePtFooter2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, LinePtFooter1, LinePtFooter2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            printFormat.Dispose()
            printFontHead.Dispose()
            printFontSubHead.Dispose()
            printFont.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
#End Region
#Region "datagrid styles"
    ''' <summary>
    ''' Columns are declared explicitly with AutoGenerateColumns off, so only these appear whatever
    ''' the server returns, and fill mode shares the width by FillWeight: the visible weights add up
    ''' to 815, so Description at 115 gets about 14% of the grid width. Other code reads cells by
    ''' the names OrderQty, ItemNumber, PurchaseOrder, Description, UnitQty and NonStock, so those
    ''' Name values must stay as they are.
    ''' </summary>
    Private Sub setdgvOutstanding_style()
        With dgvOutstanding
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
            'add the columns
            Dim setCol0 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            ' The first column's DataPropertyName must match the server's field name exactly, or
            ' the column stays empty; the same holds for every column below.
            setCol0.DataPropertyName = "PurchaseOrder"
            setCol0.Name = "PurchaseOrder"
            setCol0.HeaderText = "PurchaseOrder"
            setCol0.FillWeight = 85
            .Columns.Add(setCol0)
            Dim setCol4 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol4.DataPropertyName = "ContractNo"
            setCol4.Name = "ContractNo"
            setCol4.HeaderText = "ContractNo"
            setCol4.FillWeight = 75
            .Columns.Add(setCol4)
            Dim setCol17 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol17.DataPropertyName = "ItemNumber"
            setCol17.Name = "ItemNumber"
            setCol17.HeaderText = "ItemNumber"
            setCol17.FillWeight = 95
            .Columns.Add(setCol17)
            Dim setCol2 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol2.DataPropertyName = "Description"
            setCol2.Name = "Description"
            setCol2.HeaderText = "Description"
            setCol2.FillWeight = 115
            .Columns.Add(setCol2)
            Dim setCol3 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol3.DataPropertyName = "OrderQty"
            setCol3.Name = "OrderQty"
            setCol3.HeaderText = "Qty"
            setCol3.FillWeight = 55
            .Columns.Add(setCol3)
            Dim setCol5 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol5.DataPropertyName = "Status"
            setCol5.Name = "Status"
            setCol5.HeaderText = "Status"
            setCol5.FillWeight = 75
            .Columns.Add(setCol5)
            Dim setCol10 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol10.DataPropertyName = "UnitQty"
            setCol10.Name = "UnitQty"
            setCol10.HeaderText = "UnitQty"
            setCol10.FillWeight = 60
            .Columns.Add(setCol10)
            Dim setCol11 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol11.DataPropertyName = "UnitDescription"
            setCol11.Name = "UnitDescription"
            setCol11.HeaderText = "Unit Desc"
            setCol11.FillWeight = 95
            .Columns.Add(setCol11)
            Dim setCol7 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol7.DataPropertyName = "DateReq"
            setCol7.HeaderText = "Date Req"
            ' Format d shows the required date as a short date, the same form the print loop
            ' produces for DateTime cells.
            setCol7.DefaultCellStyle.Format = "d"
            setCol7.FillWeight = 85
            .Columns.Add(setCol7)
            Dim setCol12 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol12.DataPropertyName = "PurchaseReference"
            setCol12.HeaderText = "Purchase Ref"
            setCol12.FillWeight = 75
            .Columns.Add(setCol12)
            ' Hidden check-box column kept so code can read NonStock per line: loadLocs, Receive,
            ' Drop Ship and the preview row building branch on it, and the print loop skips it
            ' because it is not visible.
            Dim setCol9 As New System.Windows.Forms.DataGridViewCheckBoxColumn
            setCol9.DataPropertyName = "NonStock"
            setCol9.Name = "NonStock"
            setCol9.Visible = False
            .Columns.Add(setCol9)
        End With
    End Sub
    ''' <summary>
    ''' Creates the dtPreview schema before binding, so it must run once and before any row is
    ''' added; a second call would fail on the duplicate column names. StoreID and LotReference are
    ''' part of the table sent to the server but have no grid column, and StoreID 0 marks drop-ship
    ''' and non-stock lines.
    ''' </summary>
    Private Sub setdgvPreview_style()
        dtPreview.Columns.Add("PurchaseOrder", GetType(System.String))
        dtPreview.Columns.Add("ItemNumber", GetType(System.String))
        dtPreview.Columns.Add("Description", GetType(System.String))
        dtPreview.Columns.Add("QtyReceived", GetType(System.Int32))
        dtPreview.Columns.Add("Warehouse", GetType(System.String))
        dtPreview.Columns.Add("Location", GetType(System.String))
        dtPreview.Columns.Add("UnitQty", GetType(System.Int32))
        dtPreview.Columns.Add("UnitDescription", GetType(System.Int32))
        dtPreview.Columns.Add("StoreID", GetType(System.Int32))
        dtPreview.Columns.Add("LotReference", GetType(System.String))
        ' MappingType.Hidden governs how the column is written as XML; the grid leaves StoreID out
        ' because it shows only the declared columns.
        dtPreview.Columns("StoreID").ColumnMapping = MappingType.Hidden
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
            'add the columns
            Dim setCol11 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol11.DataPropertyName = "PurchaseOrder"
            setCol11.Name = "PurchaseOrder"
            setCol11.HeaderText = "PurchaseOrder"
            setCol11.FillWeight = 85
            .Columns.Add(setCol11)
            Dim setCol12 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol12.DataPropertyName = "ItemNumber"
            setCol12.Name = "ItemNumber"
            setCol12.HeaderText = "ItemNumber"
            setCol12.FillWeight = 105
            .Columns.Add(setCol12)
            Dim setCol13 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol13.DataPropertyName = "Description"
            setCol13.Name = "Description"
            setCol13.HeaderText = "Description"
            setCol13.FillWeight = 125
            .Columns.Add(setCol13)
            Dim setCol0 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol0.DataPropertyName = "QtyReceived"
            setCol0.Name = "QtyReceived"
            setCol0.HeaderText = "Received"
            setCol0.FillWeight = 50
            .Columns.Add(setCol0)
            Dim setCol5 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol5.DataPropertyName = "Warehouse"
            setCol5.Name = "Warehouse"
            setCol5.HeaderText = "Warehouse"
            setCol5.FillWeight = 125
            .Columns.Add(setCol5)
            Dim setCol1 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol1.DataPropertyName = "Location"
            setCol1.Name = "Location"
            setCol1.HeaderText = "Location"
            setCol1.FillWeight = 125
            .Columns.Add(setCol1)
            Dim setCol9 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol9.DataPropertyName = "UnitQty"
            setCol9.Name = "UnitQty"
            setCol9.HeaderText = "Unit"
            setCol9.FillWeight = 50
            .Columns.Add(setCol9)
            Dim setCol10 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol10.DataPropertyName = "UnitDescription"
            setCol10.Name = "UnitDescription"
            setCol10.HeaderText = "Unit Desc"
            setCol10.FillWeight = 125
            .Columns.Add(setCol10)
            ' Binding comes last, so the grid is attached to a table that already has all its
            ' columns and shows the declared columns in the order added.
            .DataSource = dtPreview
        End With
    End Sub
    ''' <summary>
    ''' The history grid is bound later, each time loadDailyPurchasing runs. Only the Supplier
    ''' column is given a Name, because that is the one whose visibility code changes; the others
    ''' are tied to data only through DataPropertyName.
    ''' </summary>
    Private Sub setdgvHistory_style()
        With dgvHistory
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
            'add the columns

            Dim setCol11 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol11.DataPropertyName = "PurchaseOrder"
            setCol11.HeaderText = "PurchaseOrder"
            setCol11.FillWeight = 85
            .Columns.Add(setCol11)

            Dim setCol8 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol8.DataPropertyName = "DeliveryNote"
            setCol8.HeaderText = "Del. Note"
            setCol8.FillWeight = 80
            .Columns.Add(setCol8)
            Dim setCol1 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol1.DataPropertyName = "Supplier"
            setCol1.Name = "Supplier"
            setCol1.HeaderText = "Supplier"
            setCol1.FillWeight = 95
            .Columns.Add(setCol1)

            Dim setCol4 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol4.DataPropertyName = "ItemNumber"
            setCol4.HeaderText = "ItemNumber"
            setCol4.FillWeight = 95
            .Columns.Add(setCol4)

            Dim setCol3 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol3.DataPropertyName = "Description"
            setCol3.HeaderText = "Description"
            setCol3.FillWeight = 140
            .Columns.Add(setCol3)

            Dim setCol6 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol6.DataPropertyName = "ContractNo"
            setCol6.HeaderText = "ContractNo"
            setCol6.FillWeight = 75
            .Columns.Add(setCol6)
            Dim setCol10 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol10.DataPropertyName = "OrderQty"
            setCol10.HeaderText = "Qty"
            setCol10.FillWeight = 45
            .Columns.Add(setCol10)
            Dim setCol2 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol2.DataPropertyName = "QtyReceived"
            setCol2.HeaderText = "Received"
            setCol2.FillWeight = 65
            .Columns.Add(setCol2)

            Dim setCol7 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol7.DataPropertyName = "Warehouse"
            setCol7.HeaderText = "Warehouse"
            setCol7.FillWeight = 90
            .Columns.Add(setCol7)
            Dim setCol0 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            ' The report's StockLocation field appears under the Location heading.
            setCol0.DataPropertyName = "StockLocation"
            setCol0.HeaderText = "Location"
            setCol0.FillWeight = 125
            .Columns.Add(setCol0)

            Dim setCol5 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol5.DataPropertyName = "LotReference"
            setCol5.HeaderText = "Lot Reference"
            setCol5.FillWeight = 75
            .Columns.Add(setCol5)
        End With
    End Sub
    ''' <summary>
    ''' Creates the dtReturns schema once, before binding. Warehouse, Location and StoreID are never
    ''' shown but are part of the table sent by btnSaveReturns_Click, and btnReturn_Click fills them
    ''' with empty or zero values.
    ''' </summary>
    Private Sub setdgvReturns_style()
        dtReturns.Columns.Add("PurchaseOrder", GetType(System.String))
        dtReturns.Columns.Add("ItemNumber", GetType(System.String))
        dtReturns.Columns.Add("Description", GetType(System.String))
        dtReturns.Columns.Add("Qty", GetType(System.Int32))
        dtReturns.Columns.Add("Notes", GetType(System.String))
        dtReturns.Columns.Add("Warehouse", GetType(System.String))
        dtReturns.Columns.Add("Location", GetType(System.String))
        dtReturns.Columns.Add("StoreID", GetType(System.Int32))
        dtReturns.Columns("Warehouse").ColumnMapping = MappingType.Hidden
        dtReturns.Columns("Location").ColumnMapping = MappingType.Hidden
        dtReturns.Columns("StoreID").ColumnMapping = MappingType.Hidden

        With dgvReturnPreview
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            ' Unlike the other grids this one is editable, so the user can adjust Qty and Notes
            ' before the returns are saved.
            .ReadOnly = False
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

            'add the columns
            Dim setCol11 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol11.DataPropertyName = "PurchaseOrder"
            setCol11.Name = "PurchaseOrder"
            setCol11.HeaderText = "PurchaseOrder"
            setCol11.FillWeight = 85
            .Columns.Add(setCol11)
            'set ItemNormber column
            Dim setCol4 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol4.DataPropertyName = "ItemNumber"
            setCol4.Name = "ItemNumber"
            setCol4.HeaderText = "ItemNumber"
            setCol4.FillWeight = 105
            .Columns.Add(setCol4)
            'set Description column
            Dim setCol2 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol2.DataPropertyName = "Description"
            setCol2.Name = "Description"
            setCol2.HeaderText = "Description"
            setCol2.FillWeight = 170
            .Columns.Add(setCol2)

            Dim setCol8 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol8.DataPropertyName = "Qty"
            setCol8.Name = "Qty"
            setCol8.HeaderText = "Qty"
            setCol8.FillWeight = 50
            .Columns.Add(setCol8)
            Dim setCol18 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            setCol18.DataPropertyName = "Notes"
            setCol18.Name = "Notes"
            setCol18.HeaderText = "Notes"
            setCol18.FillWeight = 250
            .Columns.Add(setCol18)
            .DataSource = dtReturns
        End With
    End Sub
#End Region

#Region "index"
    ''' <summary>
    ''' Fills the search history combo from a text file named after the page in the application
    ''' folder, one entry per line in the order saveIndexes wrote them, newest first. The encoding
    ''' is detected from a byte-order mark when present; on the first run the file is missing, and
    ''' that exception goes to ErrorMsgWrite with False as the last argument, unlike the other error
    ''' paths here.
    ''' </summary>
    Private Sub loadSearchHistory()
        Dim filename As String      'name of the user use statistic file

        Try
            filename = My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt"
            Dim objReader As New System.IO.StreamReader(filename, True)
            Do While objReader.Peek() <> -1
                cmbSearchIndex.Items.Add(objReader.ReadLine())
            Loop
            objReader.Close()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Once loaded, only marks the routed event handled so the selection change does not bubble
    ''' further up the element tree.
    ''' </summary>
    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Shows the selected account's position in the whole index and clears both previews, so
    ''' switching account discards any unposted receipts and returns. With nothing selected the
    ''' label stays "Row 0 of 0" and the function falls through to its default result of False.
    ''' </summary>
    Private Function indexBinding() As Boolean
        'update labels
        lblRowCount.Text = "Row 0 of 0"
        Dim SelectedIndex As Integer = cmbAccountIDs.SelectedIndex
        If SelectedIndex >= 0 Then
            Try
                ' Row and Count come from the server's index result, e.g. "Row 51 of 230" for the
                ' 51st of 230 accounts.
                lblRowCount.Text = "Row " & dtIndex.Rows(SelectedIndex)("Row").ToString & " of " & dtIndex.Rows(SelectedIndex)("Count").ToString
                clearPreview()              'delete preview data if there is any
            Catch ex As Exception
                Dim strError As String = Me.Title & " , Error  - unable to read account index  "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
                Return False
            End Try
            Return True
        End If
    End Function
    ''' <summary>
    ''' Pages the supplier index: dir 0 asks for the accounts before the loaded page and dir 1 for
    ''' those after it, anchored on the first or last loaded row's AccountID or AccountName
    ''' depending on the search mode. An empty server result keeps the current page. It returns
    ''' False when nothing is selected or the call fails, True otherwise.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Dim indexCount As Integer

        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim mypms As rem_gen.IadminSupplier
            ' Activator.GetObject only builds a proxy for the server object at locationURI; the
            ' first method call is what reaches the server, so an unreachable server surfaces as
            ' an exception inside the Try.
            mypms = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable               'set a data table to load data into 
            Dim SelectedIndex = cmbAccountIDs.SelectedIndex
            If SelectedIndex < 0 Then Exit Function
            ' Anchor row: dir 0 uses the first loaded account and any other value the last; the
            ' third argument to indexNext is 0 for ID order and 1 for name order.
            If dir = 0 Then SelectedIndex = 0 _
            Else SelectedIndex = cmbAccountIDs.Items.Count - 1
            'is sorting by ID number or word
            If chkSearchBy.IsChecked = False Then
                dt = mypms.indexNext(dtIndex.Rows(SelectedIndex)("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy

            ElseIf chkSearchBy.IsChecked = True Then
                dt = mypms.indexNext(dtIndex.Rows(SelectedIndex)("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If
            'if subdirectory contains data refresh parent directory list
            If dt.Rows.Count > 0 Then
                lf = 0    'form is loading
                dtIndex.Clear()
                ' dtIndex takes the returned schema through Clone and then each row through
                ' ImportRow, so its rows line up one to one with the combo items added in the same
                ' loop.
                dtIndex = dt.Clone
                cmbAccountIDs.Items.Clear()
                For Each row As DataRow In dt.Rows          'load new directory values in 
                    dtIndex.ImportRow(row)
                    ' Items here are built by cmbStringFormat.getItem with a running index, while
                    ' findIndex writes ID, spaced dash and name; the position, not the text, is
                    ' what links an item to its dtIndex row.
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(indexCount, row("AccountID"), row("AccountName"), ""))
                    indexCount += 1
                Next
                ' lf is back to 1 before the selection is set, so cmbAccountIDs_SelectionChanged,
                ' when raised by the assignment below, updates the labels, clears the previews and
                ' reloads the current tab. Paging back lands on the last account of the new page
                ' and paging forward on the first, so stepping continues in the same direction.
                lf = 1            'form has loaded
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If

                dtIndex.AcceptChanges()
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Searches with whatever is in the history box, typed or chosen.
    ''' </summary>
    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub
    ''' <summary>
    ''' Enter or Escape in the history box runs the search with its current text; the key event is
    ''' marked handled so it goes no further.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Picking a history entry searches with it straight away. The lf check matters because
    ''' findIndex changes this combo's items and text while lf is 0, and those changes must not
    ''' start a second search.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub    'form is still loading
        If e.AddedItems.Count > 0 Then findIndex(e.AddedItems.Item(0).ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Runs when the user picks another account: updates the row label, discards both previews and
    ''' reloads whatever tab is showing. Marking the event handled keeps this bubbling selection
    ''' change from reaching enclosing selector handlers such as the tab control's, which would load
    ''' the page again.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub    'form is still loading
        indexBinding()      'update the labels                             
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        loadpage(selItem.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Searches with the account combo's text; in ID mode findIndex rejects any text that does not
    ''' parse as a whole number.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub
    ''' <summary>
    ''' Enter or Escape in the account combo searches with its text, as the Go button does.
    ''' </summary>
    Private Sub cmbAccountIDs_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Asks the server for accounts matching FindString and, when any are found, replaces dtIndex,
    ''' refills the account combo, selects the first match and loads the current tab. Name mode
    ''' (chkSearchBy checked) sends 1 as the first argument with any text; ID mode sends 0 and only
    ''' text that parses as a Long. A search that finds nothing leaves the current account and
    ''' previews as they were.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        'filter either by acct/invoice num or acct/invoice name
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim mypms As rem_gen.IadminSupplier
            ' Same proxy pattern as loadNext; a failed call is reported by the Catch and leaves
            ' the current index unchanged.
            mypms = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable               'set a data table to load data into 
            Dim rowIndex As Integer

            'is sorting by ID number or word
            If chkSearchBy.IsChecked = True Then
                dt = mypms.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                ' In ID mode the search text has to be a whole number. In name mode any text is sent.
                Dim idValue As Long
                If Not Long.TryParse(FindString, idValue) Then
                    MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dt = mypms.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dt.Copy
                ' lf stays 0 until the account combo is refilled and its first item selected, so
                ' neither combo's selection handler reacts to these changes; the labels and tab
                ' are then refreshed by the explicit calls below.
                lf = 0    'form is loading
                ''add entry to combo filter box - only if one was added to find filter or selected from the zoom box
                If cmbSearchIndex.Items.Contains(FindString) Then
                    ' History keeps each search once, newest first: searching "100" with a history
                    ' of ACME, 100 leaves 100, ACME.
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                'insert find value to pos 0 of combobox items
                cmbSearchIndex.Items.Insert(0, FindString)
                ' The box is emptied for the next search while the value stays in the history
                ' list.
                cmbSearchIndex.Text = ""

                'display found dataset in combobox
                cmbAccountIDs.Items.Clear()
                For rowIndex = 0 To dtIndex.Rows.Count - 1
                    ' Items read "AccountID  -  AccountName", one per dtIndex row in the same
                    ' order, so SelectedIndex can be used directly as the row index.
                    cmbAccountIDs.Items.Add(dtIndex.Rows(rowIndex)("AccountID").ToString + "  -  " + dtIndex.Rows(rowIndex)("AccountName"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1            'form has loaded

                indexBinding()      'update the labels                             
                Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
                loadpage(selItem.Name.ToString)

            Else
                MessageBox.Show("Account not found.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Steps back through the loaded accounts; at the first one it fetches the preceding page
    ''' through loadNext. With nothing selected the index is -1 and neither branch runs.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex -= 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)    'loads prev 50 data elements into index
        End If
    End Sub
    ''' <summary>
    ''' Steps forward; at the last loaded account it fetches the following page. An empty combo has
    ''' SelectedIndex -1 and Count - 1 = -1, so the second branch calls loadNext, which exits at
    ''' once because nothing is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex += 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)    'loads next 50 data elements into index
        End If

    End Sub
#End Region
    ''' <summary>
    ''' Opens the supplier address dialog for the selected account, reading its ID and name from the
    ''' dtIndex row at the same position; nothing on the page is reloaded after the dialog closes.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim SelectedIndex = cmbAccountIDs.SelectedIndex
        If SelectedIndex < 0 Then Exit Sub

        Dim AddressDetailDlg As New frmAdrDetailsDLG()
        AddressDetailDlg.UserID = My.Settings.UserID
        AddressDetailDlg.UserS = m_UserS
        AddressDetailDlg.AccountID = dtIndex.Rows(SelectedIndex)("AccountID")
        AddressDetailDlg.AccountName = dtIndex.Rows(SelectedIndex)("AccountName")
        AddressDetailDlg.EntityType = 2         'used to flag the address details dialog to show address as Customer or Supplier address
        AddressDetailDlg.ShowDialog()
        If AddressDetailDlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
        End If
        AddressDetailDlg.Dispose()
    End Sub
#Region "tab pages"
    ''' <summary>
    ''' Loads the newly selected tab and marks the routed event handled so it goes no further up the
    ''' tree. Selector controls inside the tab control raise bubbling SelectionChanged events too,
    ''' which is why the combo handlers on this page mark theirs handled.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        loadpage(selItem.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Per-tab refresh: Outstanding reloads order lines only while the receipt preview is empty, so
    ''' lines already moved to the preview stay out of the grid; the two preview tabs only set the
    ''' caption, and History reloads the day's deliveries. Nothing happens before lf is 1.
    ''' </summary>
    Private Sub loadpage(ByVal tabname As String)
        If lf = 0 Then Exit Sub    'form is still loading
        Dim sat As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        If tabname = "TabPageOustanding" Then
            If dtPreview.Rows.Count = 0 Then loadLines()
            setCaptionText()
        ElseIf tabname = "TabPagePreviewLines" Then
            txtCaptionText.Text = "Preview"
        ElseIf tabname = "TabPageReturnedPreviewLines" Then
            txtCaptionText.Text = "Returns Preview"
        ElseIf tabname = "TabPageHistory" Then
            loadDailyPurchasing()
        End If
    End Sub
#End Region

#Region "Out Standing"
    ''' <summary>
    ''' Binds the selected supplier's outstanding order lines straight from the server result, then
    ''' loads the locations for the selected line's item and fills the quantity box. Replacing the
    ''' DataSource also discards any quantity reductions btnReturn_Click made since the last load.
    ''' </summary>
    Private Sub loadLines()
        Try
            Dim SelectedIndex = cmbAccountIDs.SelectedIndex
            If SelectedIndex < 0 Then Exit Sub
            Dim mypms As rem_gen.IpurchasingOrders
            mypms = CType(Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI), rem_gen.IpurchasingOrders)
            dgvOutstanding.DataSource = mypms.OrderLinesload(dtIndex.Rows(SelectedIndex)("AccountID"), 1, My.Settings.UserID, m_UserS)
            loadLocs()
            showSelectedOutstandingLine()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load lines"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking or sorting the Outstanding grid can change the selected line, so both refresh its
    ''' locations and default quantity.
    ''' </summary>
    Private Sub dgvPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvOutstanding.Click
        loadLocs()
        showSelectedOutstandingLine()
    End Sub
    Private Sub dgvPrint_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvOutstanding.Sorted
        loadLocs()
        showSelectedOutstandingLine()
    End Sub
    ''' <summary>
    ''' Shows Select in black when there are lines to work on and a red message when the supplier
    ''' has none outstanding.
    ''' </summary>
    Private Sub setCaptionText()
        If dgvOutstanding.Rows.Count > 0 Then
            txtCaptionText.Text = "Select"
            txtCaptionText.Foreground = System.Windows.Media.Brushes.Black
        Else
            txtCaptionText.Text = "No order lines outstanding"
            txtCaptionText.Foreground = System.Windows.Media.Brushes.Red
        End If
    End Sub
    ''' <summary>
    ''' Moves the selection one row up by setting CurrentCell, which selects the whole row in this
    ''' full-row grid, then refreshes locations and quantity; at the first row nothing happens.
    ''' </summary>
    Private Sub btnPreviousPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvOutstanding.Rows.Count = 0 Then Exit Sub
        If dgvOutstanding.SelectedRows.Count > 0 AndAlso dgvOutstanding.SelectedRows(0).Index > 0 Then
            dgvOutstanding.CurrentCell = dgvOutstanding.Rows(dgvOutstanding.CurrentCell.RowIndex - 1).Cells(0)
            loadLocs()
            showSelectedOutstandingLine()
        End If

    End Sub
    Private Sub btnNextPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        moveOrderItemNext()
    End Sub
    ''' <summary>
    ''' Moves one row down the same way; also called by btnReturn_Click after a partial return so
    ''' the next line is shown.
    ''' </summary>
    Private Sub moveOrderItemNext()
        If dgvOutstanding.Rows.Count = 0 Then Exit Sub
        If dgvOutstanding.SelectedRows.Count > 0 AndAlso dgvOutstanding.SelectedRows(0).Index < dgvOutstanding.Rows.Count - 1 Then
            dgvOutstanding.CurrentCell = dgvOutstanding.Rows(dgvOutstanding.CurrentCell.RowIndex + 1).Cells(0)
            loadLocs()
            showSelectedOutstandingLine()
        End If
    End Sub
    ''' <summary>
    ''' Shows the selected line's position, e.g. "Row 3 of 12" for the third row, and pre-fills the
    ''' quantity with the line's OrderQty so a full delivery needs no typing. The box is emptied
    ''' first, so with no selected row it stays empty.
    ''' </summary>
    Private Sub showSelectedOutstandingLine()
        Try
            txtQtyReceived.Text = ""
            Dim indexpos As Integer = -1
            'get the selected index number
            If dgvOutstanding.SelectedRows.Count > 0 Then indexpos = dgvOutstanding.SelectedRows(0).Index
            If indexpos < 0 Then Exit Sub
            lblPrintRow.Text = "Row " & (indexpos + 1).ToString & " of " & dgvOutstanding.Rows.Count.ToString
            txtQtyReceived.Text = dgvOutstanding.SelectedRows(0).Cells("OrderQty").Value
            setCaptionText()
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to read Order Line data  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Skips the server call when dtLoc already holds the selected item's rows, leaving the store
    ''' combo and its selection as they were. Otherwise the combo is rebuilt from dtLoc in the same
    ''' order, which keeps cmbStoreName.SelectedIndex usable as a dtLoc row index.
    ''' </summary>
    Private Sub loadLocs()    'loads the stock locations of the selected item
        If dgvOutstanding.Rows.Count = 0 Then Exit Sub
        Try
            If dtLoc.Rows.Count > 0 Then    'has the data for the item already been loaded
                ' The cache key is the ItemNumber of the first cached row. An item with no
                ' locations leaves dtLoc empty, so it is queried again, and the message shown
                ' again, every time it is selected.
                If dtLoc.Rows(0)("ItemNumber") = dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value Then
                    Exit Sub
                End If
            End If
            dtLoc.Clear()
            Dim mypms As rem_gen.IInventoryForm
            mypms = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            Dim IntListEntity As Integer = 1 ' stock locations
            dtLoc = mypms.loadLocations(My.Settings.UserID, m_UserS, dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value, IntListEntity, 0, 0, 0).Copy
            cmbStoreName.Items.Clear()
            cmbStoreName.Text = ""
            If dtLoc.Rows.Count = 0 Then
                MessageBox.Show("No stock locations have been defined for this item.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                cmbStoreName.Items.Clear()
            End If
            For i As Integer = 0 To dtLoc.Rows.Count - 1       'add warehouse:location strings
                cmbStoreName.Items.Add(dtLoc.Rows(i)("PlantName") + ":  " + dtLoc.Rows(i)("Location"))
            Next
            ' A non-stock item only gets this text. If locations exist, the next line still
            ' selects the first one, and both Receive and Drop Ship need a selected location
            ' for a stock item before they go on.
            If dgvOutstanding.SelectedRows(0).Cells("NonStock").Value = True Then cmbStoreName.Text = "Non stock item"
            If cmbStoreName.Items.Count > 0 Then cmbStoreName.SelectedIndex = 0
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to load locations  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the location editor for the selected line's item, passing its item number into both
    ''' item boxes and its description; the dialog result is not used here.
    ''' </summary>
    Private Sub btnViewLocations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvOutstanding.Rows.Count = 0 Then Exit Sub
        Dim locDlg As New inv_locations_edit_dlg
        locDlg.txtNewItem.Text = dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value
        locDlg.txtNewItemLoc.Text = dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value
        locDlg.txtNewItemLocDesc.Text = dgvOutstanding.SelectedRows(0).Cells("Description").Value
        locDlg.UserS = m_UserS
        If locDlg.ShowDialog() = True Then
        End If

    End Sub
    ''' <summary>
    ''' Only marks the routed event handled; the chosen location is read when Receive or Drop Ship
    ''' is pressed.
    ''' </summary>
    Private Sub cmbStoreName_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Checks run in this order: a selected line, a selected location for a stock item, a delivery note, a
    ''' whole-number quantity, an over-receipt confirmation, one preview line per purchase order,
    ''' and a location that belongs to the same item. The line is moved to the preview only if every
    ''' check passes.
    ''' </summary>
    Private Sub btnLoadOrderLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim NewRow As DataRow
        Dim selIndex As Integer                     'slected index
        Dim strYN As String
        Try
            'check order details have been selected
            If dgvOutstanding.SelectedRows.Count = 0 Then Exit Sub
            selIndex = cmbStoreName.SelectedIndex
            ' A non-stock line may go without a location; a stock line needs one because its
            ' StoreID, warehouse and location come from the selected dtLoc row.
            If selIndex < 0 AndAlso Not dgvOutstanding.SelectedRows(0).Cells("NonStock").Value Then
                MessageBox.Show("Stock Location must be specified", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            'checks on acknowledgement / receving note
            txtAdviceNoteNo.Background = System.Windows.Media.Brushes.White      'reset background to correct colours
            ' The delivery note is only checked here; it is sent as the reference for all lines
            ' when the preview is posted.
            If txtAdviceNoteNo.Text = "" Then
                txtAdviceNoteNo.ToolTip = "Delivery note no. must be entered"
                txtAdviceNoteNo.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If
            If Not SharedFunctions.WholeNumber.valid(txtQtyReceived.Text) Then
                txtQtyReceived.ToolTip = "Enter a whole number. e.g.(1,2,3..)"
                txtQtyReceived.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If
            ' Over-receipt needs confirmation and is refused for user type 4: with OrderQty 10, a
            ' quantity of 12 shows the prompt, and OK still stops for that user type; equal or
            ' smaller quantities pass without a prompt.
            If CInt(txtQtyReceived.Text) > dgvOutstanding.SelectedRows(0).Cells("OrderQty").Value Then
                strYN = MessageBox.Show("Qty greater then order qty. Credit to Stock Anyway?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                If strYN = vbOK Then
                    'check they are allowed to receive
                    If My.Settings.UserType = 4 Then
                        MsgBox("You do not have permission for this", vbOKOnly, Title)
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            End If
            'check if line has been added to preview 
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                'check for duplicate codes
                If String.Compare(dgvOutstanding.SelectedRows(0).Cells("PurchaseOrder").Value, dtPreview.Rows(i)("PurchaseOrder"), True) = 0 Then
                    ' One preview line per purchase order, compared without regard to case, so
                    ' PO100 and po100 count as the same order.
                    MessageBox.Show("Purchase Order already loaded in Preview!", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Next i
            ' Guards against dtLoc holding another item's locations than the selected line, since
            ' loadLocs keeps the combo and dtLoc until it sees a new item number.
            If selIndex >= 0 AndAlso dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value <> dtLoc.Rows(selIndex)("ItemNumber") Then
                MessageBox.Show("ItemNumber - Location mismatch", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            'build new row then add row to preview grid 
            NewRow = dtPreview.NewRow()
            NewRow("PurchaseOrder") = dgvOutstanding.SelectedRows(0).Cells("PurchaseOrder").Value
            NewRow("ItemNumber") = dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value
            NewRow("Description") = dgvOutstanding.SelectedRows(0).Cells("Description").Value
            ' The quantity text goes into an Int32 column, so the DataRow converts it; it has
            ' already passed the whole-number check.
            NewRow("QtyReceived") = txtQtyReceived.Text
            NewRow("UnitQty") = dgvOutstanding.SelectedRows(0).Cells("UnitQty").Value
            NewRow("LotReference") = ""
            If Not dgvOutstanding.SelectedRows(0).Cells("NonStock").Value Then
                'don't add location info if it is a non stock item - this is needed so that the credit note line deducts nothing from stock
                NewRow("StoreID") = dtLoc.Rows(selIndex)("PlantID")
                NewRow("Warehouse") = dtLoc.Rows(selIndex)("PlantName")
                NewRow("Location") = dtLoc.Rows(selIndex)("Location")
            Else
                NewRow("StoreID") = 0
                NewRow("Warehouse") = "Non stock"
                NewRow("Location") = "Non stock"
            End If
            dtPreview.Rows.Add(NewRow)
            dtPreview.AcceptChanges()
            ' Removing the grid row deletes the bound order line, so it is no longer offered until
            ' loadLines reloads from the server. The grid then selects another row, and the two
            ' calls below refresh locations and quantity for it.
            dgvOutstanding.Rows.RemoveAt(dgvOutstanding.SelectedRows(0).Index)
            loadLocs()
            showSelectedOutstandingLine()
            'reset background to correct colours
            txtAdviceNoteNo.Background = System.Windows.Media.Brushes.White
            txtQtyReceived.Background = System.Windows.Media.Brushes.White
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load Line "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Checks and row building follow Receive, except that the location is not matched against the
    ''' item. The line is always stored with StoreID 0 and "Drop ship" as warehouse and location,
    ''' even though a location must still be selected for a stock item.
    ''' </summary>
    Private Sub btnDropShip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim NewRow As DataRow
        Dim selIndex As Integer                     'selected index
        Dim strYN As String
        Try
            'check order details have been selected
            If dgvOutstanding.SelectedRows.Count = 0 Then Exit Sub
            selIndex = cmbStoreName.SelectedIndex
            If selIndex < 0 AndAlso Not dgvOutstanding.SelectedRows(0).Cells("NonStock").Value Then
                MessageBox.Show("Stock Location must be specified", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            'checks on acknowledgement / receving note
            txtAdviceNoteNo.Background = System.Windows.Media.Brushes.White      'reset background to correct colours
            If txtAdviceNoteNo.Text = "" Then
                txtAdviceNoteNo.ToolTip = "Delivery note no. must be entered"
                txtAdviceNoteNo.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If
            If Not SharedFunctions.WholeNumber.valid(txtQtyReceived.Text) Then
                txtQtyReceived.ToolTip = "Enter a whole number. e.g.(1,2,3..)"
                txtQtyReceived.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If
            ' Same over-receipt prompt and user type 4 refusal as Receive.
            If CInt(txtQtyReceived.Text) > dgvOutstanding.SelectedRows(0).Cells("OrderQty").Value Then
                strYN = MessageBox.Show("Qty greater then order qty. Credit to Stock Anyway?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                If strYN = vbOK Then
                    'check they are allowed to receive
                    If My.Settings.UserType = 4 Then
                        MsgBox("You do not have permission for this", vbOKOnly, Title)
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            End If
            'check if line has been added to preview 
            For i As Integer = 0 To dtPreview.Rows.Count - 1
                'check for duplicate codes
                If String.Compare(dgvOutstanding.SelectedRows(0).Cells("PurchaseOrder").Value, dtPreview.Rows(i)("PurchaseOrder"), True) = 0 Then
                    MessageBox.Show("Purchase Order already loaded in Preview!", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Next i

            'build new row then add row to preview grid 
            NewRow = dtPreview.NewRow()
            NewRow("PurchaseOrder") = dgvOutstanding.SelectedRows(0).Cells("PurchaseOrder").Value
            NewRow("ItemNumber") = dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value
            NewRow("Description") = dgvOutstanding.SelectedRows(0).Cells("Description").Value
            NewRow("QtyReceived") = txtQtyReceived.Text
            NewRow("UnitQty") = dgvOutstanding.SelectedRows(0).Cells("UnitQty").Value
            NewRow("LotReference") = ""
            ' StoreID 0 is the value verifyDropShip looks for; non-stock receipts are stored with
            ' 0 as well.
            NewRow("StoreID") = 0
            NewRow("Warehouse") = "Drop ship"
            NewRow("Location") = "Drop ship"
            dtPreview.Rows.Add(NewRow)
            dtPreview.AcceptChanges()
            ' As with Receive, the order line leaves the Outstanding grid once it is in the
            ' preview.
            dgvOutstanding.Rows.RemoveAt(dgvOutstanding.SelectedRows(0).Index)
            loadLocs()
            showSelectedOutstandingLine()
            'reset background to correct colours
            txtAdviceNoteNo.Background = System.Windows.Media.Brushes.White
            txtQtyReceived.Background = System.Windows.Media.Brushes.White
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load Line "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the selected line to the returns list with the typed quantity and a note built from the
    ''' delivery note, then removes the order line or lowers its outstanding quantity. Unlike
    ''' Receive it needs no location and accepts the same purchase order more than once.
    ''' </summary>
    Private Sub btnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvOutstanding.SelectedRows.Count = 0 Then Exit Sub
        Dim strYN As String
        'checks on acknowledgement / receving note
        txtAdviceNoteNo.Background = System.Windows.Media.Brushes.White      'reset background to correct colours
        If txtAdviceNoteNo.Text = "" Then
            txtAdviceNoteNo.ToolTip = "Delivery note no. must be entered"
            txtAdviceNoteNo.Background = System.Windows.Media.Brushes.Yellow
            Exit Sub
        End If
        If Not SharedFunctions.WholeNumber.valid(txtQtyReceived.Text) Then
            txtQtyReceived.ToolTip = "Enter a whole number. e.g.(1,2,3..)"
            txtQtyReceived.Background = System.Windows.Media.Brushes.Yellow
            Exit Sub
        End If
        ' The same prompt and user type 4 refusal apply when more than the outstanding quantity is
        ' returned.
        If CInt(txtQtyReceived.Text) > dgvOutstanding.SelectedRows(0).Cells("OrderQty").Value Then
            strYN = MessageBox.Show("Qty greater then order qty. Credit to Stock Anyway?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
            If strYN = vbOK Then
                'check they are allowed to receive
                If My.Settings.UserType = 4 Then
                    MsgBox("You do not have permission for this", vbOKOnly, Title)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If
        'setup row to add to return data table
        Dim NewRow As DataRow = dtReturns.NewRow()
        NewRow("PurchaseOrder") = dgvOutstanding.SelectedRows(0).Cells("PurchaseOrder").Value
        NewRow("ItemNumber") = dgvOutstanding.SelectedRows(0).Cells("ItemNumber").Value
        NewRow("Description") = dgvOutstanding.SelectedRows(0).Cells("Description").Value
        ' Notes reads "Ref " plus the delivery note, e.g. "Ref DN123", and can be edited in the
        ' returns grid before saving.
        NewRow("Qty") = txtQtyReceived.Text
        NewRow("Notes") = "Ref " & txtAdviceNoteNo.Text
        NewRow("StoreID") = 0                   'need this value set otherwise binding of the DT to the DGV fails!
        NewRow("Warehouse") = ""                'need this value set otherwise binding of the DT to the DGV fails!
        NewRow("Location") = ""                'need this value set otherwise binding of the DT to the DGV fails!
        ' The newest return goes to the top of the list.
        dtReturns.Rows.InsertAt(NewRow, 0)
        dtReturns.AcceptChanges()
        ' Returning the whole outstanding quantity or more removes the line; a partial return
        ' lowers it, so OrderQty 10 and a return of 4 leave 6 on the line and move the selection
        ' to the next one.
        If CInt(txtQtyReceived.Text) >= dgvOutstanding.SelectedRows(0).Cells("OrderQty").Value Then
            dgvOutstanding.Rows.RemoveAt(dgvOutstanding.SelectedRows(0).Index)
            loadLocs()
            showSelectedOutstandingLine()
        Else        'reduce the qty in the dgv (datasource) - any manipulationof the dgv manipulates the underlying datasource
            dgvOutstanding.SelectedRows(0).Cells("OrderQty").Value -= CInt(txtQtyReceived.Text)
            moveOrderItemNext()
        End If
        'reset background to correct colours
        txtAdviceNoteNo.Background = System.Windows.Media.Brushes.White
        txtQtyReceived.Background = System.Windows.Media.Brushes.White


    End Sub
#End Region


#Region "preview tab"
    ''' <summary>
    ''' Clicking or sorting the preview can change the selected row, so the position label is
    ''' refreshed.
    ''' </summary>
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
        setTextPositionsPreview()
    End Sub
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        setTextPositionsPreview()
    End Sub
    ''' <summary>
    ''' Refreshes the preview position label, e.g. "Row 2 of 5"; with no row selected it reads "Row
    ''' 0 of N" and keeps the default tooltip. It always sets the caption to Preview, so callers
    ''' that want another caption set it afterwards, as btnPrintAll_Click does.
    ''' </summary>
    Private Sub setTextPositionsPreview()
        Try
            Dim indexpos As Integer = -1
            lblPreviewRow.ToolTip = "Preview orders index"
            txtCaptionText.Text = "Preview"
            If dgvPreview.SelectedRows.Count > 0 Then indexpos = dgvPreview.SelectedRows(0).Index
            lblPreviewRow.Text = "Row " & (indexpos + 1).ToString & " of " & dgvPreview.Rows.Count.ToString
            If indexpos < 0 Then Exit Sub
            'display the selected item in the tool tip
            lblPreviewRow.ToolTip = "Selected item: " & dgvPreview.Rows(indexpos).Cells("ItemNumber").Value.ToString
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to read preview list"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the preview selection up a row; nothing happens at the first row or with no selection.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count > 0 AndAlso dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
            setTextPositionsPreview()
        End If
    End Sub
    ''' <summary>
    ''' Moves the preview selection down a row; nothing happens at the last row or with no
    ''' selection.
    ''' </summary>
    Private Sub btnNextPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count > 0 AndAlso dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
            setTextPositionsPreview()
        End If
    End Sub
    ''' <summary>
    ''' Deleting through the grid marks the bound dtPreview row as deleted; AcceptChanges then drops
    ''' it from the table, so later loops over dtPreview.Rows, such as the duplicate check, never
    ''' meet a deleted row. The order line comes back to the Outstanding grid only once the preview
    ''' is empty and that tab reloads.
    ''' </summary>
    Private Sub btnRemovePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtPreview.AcceptChanges()
        setTextPositionsPreview()
    End Sub
    ''' <summary>
    ''' Posts the preview: optionally prints it first, then sends a copy of dtPreview with the
    ''' account, the delivery note and type 4 in one receiveOrderLines call. The preview and the
    ''' delivery note are cleared only after the call returns, so a server error leaves everything
    ''' in place to retry.
    ''' </summary>
    Private Sub btnPrintAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.Rows.Count = 0 Then Exit Sub
        Try
            Dim strdroplineRef As String                     'drop line order ref (if applicable)  
            ' With always-print on, an exception while printing stops the post; cancelling the
            ' print dialog does not.
            If chkAlwaysPrint.IsChecked Then If Not dgvPreviewPrint() Then Exit Sub
            Dim selIndex = cmbAccountIDs.SelectedIndex
            If selIndex < 0 Then Exit Sub
            Dim dtParam As New rem_gen.dtDSParameters
            dtParam.GeneralPurpose = dtPreview.Copy
            dtParam.AccountID = dtIndex.Rows(selIndex)("AccountID")
            strdroplineRef = ""
            ' Both reference fields are built the same way, from the delivery note followed by
            ' strdroplineRef.
            dtParam.strEntity = txtAdviceNoteNo.Text & strdroplineRef
            dtParam.strEntity2 = txtAdviceNoteNo.Text & strdroplineRef
            dtParam.m_UserS = m_UserS
            dtParam.intEntity = 4                       'inventory level adjust type required 
            Dim myPMS As rem_gen.IgoodsReceiving
            myPMS = CType(Activator.GetObject(GetType(rem_gen.IgoodsReceiving), locationURI), rem_gen.IgoodsReceiving)
            'adjust the prodCodestock levels and write a new transaction with the same code
            myPMS.receiveOrderLines(dtParam, My.Settings.UserID, m_UserS)
            dtPreview.Clear()                                   'remove all lines after crediting stock
            txtAdviceNoteNo.Text = ""                           'remove note value after crediting stock
            setTextPositionsPreview()                               'reset text location box after crediting stock
            txtCaptionText.Text = "Credited to Stock"
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to receive lines "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns "-" followed by a shipping reference from the server when any preview row has
    ''' StoreID 0, which covers drop-ship and non-stock lines alike, and an empty string otherwise.
    ''' It stops at the first such row, so one reference is fetched however many rows match.
    ''' </summary>
    Private Function verifyDropShip() As String
        'iterate through the datatable and find any rows with zero as store id
        For i As Integer = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(i)("StoreID") = 0 Then
                Return "-" & pickNoteRef()
            End If
        Next i
        Return ""           'no dropship items found
    End Function
    ''' <summary>
    ''' Asks the shipping service for a reference for the account held in settings, not the selected
    ''' supplier; on failure it reports the error and returns "n.a", so verifyDropShip would then
    ''' give "-n.a".
    ''' </summary>
    Private Function pickNoteRef() As String
        Try
            Dim mypms As rem_gen.Ishipping
            mypms = CType(Activator.GetObject(GetType(rem_gen.Ishipping), locationURI), rem_gen.Ishipping)
            Return mypms.shippinggetRefNo(My.Settings.AccountID, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to get drop ship ref "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return "n.a"
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Empties both the receipt preview and the returns list and refreshes the preview label;
    ''' indexBinding calls it whenever the selected account changes.
    ''' </summary>
    Private Sub clearPreview()
        dtPreview.Clear()         'clear preview of any old data
        dtReturns.Clear()
        setTextPositionsPreview()
    End Sub

#Region "History Tab"
    ''' <summary>
    ''' Any date change, from the picker or the day buttons, reloads the current tab, and loadpage
    ''' reloads history only when the History tab is showing.
    ''' </summary>
    Private Sub DateTimeDailySales_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        loadpage(selItem.Name.ToString)
    End Sub
    ''' <summary>
    ''' The day buttons only change Value; the ValueChanged handler above does the reload.
    ''' </summary>
    Private Sub btnPreviousShipped_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub
    Private Sub btnNextShipped_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(+1)
    End Sub
    ''' <summary>
    ''' Toggling all suppliers reloads the current tab so the history query and the Supplier column
    ''' follow the checkbox.
    ''' </summary>
    Private Sub chkViewAllSuppliers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selItem As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        loadpage(selItem.Name.ToString)
    End Sub
    ''' <summary>
    ''' Loads the picked day's deliveries: the range runs from 00:00:00 to 23:59:59 of the picker's
    ''' date, and account 0 is sent for the all-suppliers view. The Supplier column shows only in
    ''' that view, and the caption reports the date and line count, which the history print copies
    ''' into its status line.
    ''' </summary>
    Private Sub loadDailyPurchasing()
        If lf = 0 Then Exit Sub
        Dim AccntID As Integer
        Dim SelectedIndex As Integer
        Try
            If dtIndex.Rows.Count = 0 Then Exit Sub
            SelectedIndex = cmbAccountIDs.SelectedIndex
            If SelectedIndex < 0 Then Exit Sub
            Dim mypms As rem_gen.IreportsPlanning
            mypms = CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI), rem_gen.IreportsPlanning)
            Dim dtparam As New rem_gen.dtDSParameters
            dtparam.Date1 = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            dtparam.Date2 = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
            If chkViewAllSuppliers.IsChecked Then AccntID = 0 _
            Else AccntID = dtIndex.Rows(SelectedIndex)("AccountID")
            ' The server table is bound directly; only the declared history columns are shown.
            dgvHistory.DataSource = mypms.PurchasingPeriodload(dtparam, AccntID, "all", My.Settings.UserID, m_UserS)
            If chkViewAllSuppliers.IsChecked Then dgvHistory.Columns("Supplier").Visible = True _
            Else dgvHistory.Columns("Supplier").Visible = False

            txtCaptionText.Text = "Deliveries - " & wfdateTimePicker.Value.ToLongDateString & "   Order Lines: " & dgvHistory.Rows.Count.ToString
        Catch ex As Exception
            Dim strError As String = Title & " , Error - Unable to load Daily deliveries Report"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
#End Region

#Region "Returns"
    ''' <summary>
    ''' Saves the returns list for the selected supplier after an OK/Cancel confirmation and a
    ''' delivery note check, sending a copy of dtReturns with the note, account and type 2 to
    ''' rjJournalItemsInsert. The list is cleared only after that call succeeds, so a failure keeps
    ''' the returns for another try.
    ''' </summary>
    Private Sub btnSaveReturns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim SelectedIndex = cmbAccountIDs.SelectedIndex
        If SelectedIndex < 0 Then Exit Sub
        Dim varAnswer As String = MsgBox("Save returns details? ", vbOKCancel, Me.Title)
        Try
            If varAnswer = vbOK Then
                'check a delivery note has been entered
                If txtAdviceNoteNo.Text = "" Then
                    MsgBox("Delivery note must be specified", vbOKOnly)
                    Exit Sub
                End If
                Dim mypms As rem_gen.IreturnsJournal
                mypms = CType(Activator.GetObject(GetType(rem_gen.IreturnsJournal), locationURI), rem_gen.IreturnsJournal)
                Dim dtparam As New rem_gen.dtDSParameters
                dtReturns.AcceptChanges()                               'ensures row insertions are accepted and moved into the dt
                dtparam.GeneralPurpose = dtReturns.Copy
                dtparam.strEntity = txtAdviceNoteNo.Text
                dtparam.AccountID = dtIndex.Rows(SelectedIndex)("AccountID")
                dtparam.intEntity = 2           'delivery note has been issued - clear from journals
                dtparam.intEntity2 = 0
                dtparam.userID = My.Settings.UserID
                mypms.rjJournalItemsInsert(dtparam, My.Settings.UserID, m_UserS)
                dtReturns.Clear()
                txtCaptionText.Text = "Transaction Saved"
            End If
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to save returns details   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub
    ''' <summary>
    ''' Persists the search history and the two checkbox settings whenever the page is unloaded,
    ''' such as when the user navigates back.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Puts the selected account's ID or name at the top of the history, then writes at most 25
    ''' entries to the file read by loadSearchHistory. Afterwards the search-mode and always-print
    ''' checkboxes go to the per-user registry key read by Page_Loaded. Each part has its own empty
    ''' Catch, so a failure in one does not stop the others and nothing is reported.
    ''' </summary>
    Private Sub saveIndexes()
        Dim counter As Integer
        Dim FindString As String                'holds the current search string 
        Dim strRegText As String
        Dim iRow As Integer              'the current index
        Dim objWriter As System.IO.StreamWriter

        Try
            FindString = "0"        'clear the find string
            'save current index value to top of find box 
            iRow = cmbAccountIDs.SelectedIndex
            If iRow >= 0 Then
                ' The saved value matches what the next search expects: an ID in ID mode, a name
                ' in name mode.
                If chkSearchBy.IsChecked = False Then
                    FindString = dtIndex.Rows(iRow)("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    FindString = dtIndex.Rows(iRow)("AccountName")
                End If
                'remove duplicates
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
            End If
            counter = 0
            If cmbSearchIndex.Items.Count > 0 Then
                ' False opens the file for overwrite, so it holds only the current list.
                objWriter = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each strRegText In cmbSearchIndex.Items
                    ' Empty entries are skipped but still count toward the 25, so fewer lines may
                    ' be written.
                    If strRegText > "" Then objWriter.WriteLine(strRegText)
                    counter += 1
                    If counter = 25 Then Exit For       'limited to only save the last 25
                Next
                objWriter.Close()
            End If
        Catch
        End Try
        Dim regKey As RegistryKey
        Dim intValue As Integer
        Try
            ' CInt of a checked box gives -1 and of an unchecked one 0; the number is stored as
            ' text and read back by Page_Loaded.
            intValue = CInt(chkSearchBy.IsChecked)
            ' When the page's key does not exist yet, it is created under Software in the current
            ' user hive, along with its parent subkey, and the value is written there.
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If regKey IsNot Nothing Then
                regKey.SetValue("filter", intValue.ToString)
                regKey.Close()
            Else
                Dim SoftString As RegistryKey
                Dim appKey As RegistryKey
                SoftString = Registry.CurrentUser.OpenSubKey("Software", True)
                appKey = SoftString.CreateSubKey("Beltevex")
                regKey = appKey.CreateSubKey(Me.Name)
                regKey.SetValue("filter", intValue.ToString)
                regKey.Close()
                appKey.Close()
                SoftString.Close()
            End If
        Catch
        End Try
        Dim intPrintValue As Integer
        Try
            ' Same write for the always-print option, with the same key creation when the key is
            ' still missing.
            intPrintValue = CInt(chkAlwaysPrint.IsChecked)
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If regKey IsNot Nothing Then
                regKey.SetValue("print", intPrintValue.ToString)
                regKey.Close()
            Else
                Dim SoftString As RegistryKey
                Dim appKey As RegistryKey
                SoftString = Registry.CurrentUser.OpenSubKey("Software", True)
                appKey = SoftString.CreateSubKey("Beltevex")
                regKey = appKey.CreateSubKey(Me.Name)
                regKey.SetValue("print", intPrintValue.ToString)
                regKey.Close()
                appKey.Close()
                SoftString.Close()
            End If
        Catch
        End Try
    End Sub
#End Region
End Class
