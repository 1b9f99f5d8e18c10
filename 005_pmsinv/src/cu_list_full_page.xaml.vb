' Shows customers filtered by status, or addresses filtered by address type, in one grid, dgv1,
' and lets the user act on the selected row. Data comes from remoting proxies at locationURI, and
' each call passes the user ID and m_UserS. Page_Loaded fills both filter combos, opens the lf
' gate and loads the current tab. After that, any tab or filter change goes through loadPage,
' which swaps the toolbar and rebuilds the grid's columns and data source. Row moves, find and the
' caption all meet in setCaptionText, printing carries lp and pc across PrintPage calls, and the
' selected row's cells feed the attribute, address-print and address-details dialogs.
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting
Imports System.Data.OleDb
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports Forms = System.Windows.Forms
Imports TabItem = System.Windows.Controls.TabItem
Imports System.Windows.Navigation

Class cu_list_full_page
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & _
    "://" & My.Settings.ConnectServer.ToString & ":" & _
     My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Index of the next grid row to print; printGrid zeroes it and each PrintPage call advances
    ''' it, so a page begins where the previous one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Printed page counter, zeroed together with lp and incremented once per PrintPage call for
    ''' the footer.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Set through the UserS property and passed unchanged to each remote call and to the
    ''' attributes dialog; it has to be set before the page loads because Page_Loaded's loaders
    ''' already use it.
    ''' </summary>
    Dim m_UserS As String

    ''' <summary>
    ''' Load gate that stays at the Integer default 0 until Page_Loaded sets it to 1; loadPage,
    ''' loadFullSalesList and loadAdrList return at once while it is 0.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Attribute tables fetched from the server once; table 1 feeds the status filter and table 4
    ''' supplies the tax code lookup in btnAttributes_Click.
    ''' </summary>
    Dim dsDetails As New DataSet
    ''' <summary>
    ''' Write-only, so the page never hands the value back; callers set it after constructing the
    ''' page.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Order matters: both combos get their item sources before lf opens the gate, and then the
    ''' selected tab is loaded once explicitly.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        detailsSectionLoad()
        loadAddressTypes()
        lf = 1
        Dim page As TabItem
        ' SelectedItem is cast to a TabItem, and its Name, not its Header, picks the list in
        ' loadPage.
        page = TabControlCompany.SelectedItem
        loadPage(page.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strError As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the admin dialog modally; the result is not acted on, and the form is disposed
        ' either way.
        Dim frm As New frmAdmin
        If frm.ShowDialog() = Forms.DialogResult.OK Then

        End If
        frm.Dispose()
    End Sub
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page when navigation history exists; otherwise falls through
            ' to the home page below.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
                Exit Sub
            End If

            Dim _service As NavigationService = NavigationService.GetNavigationService(Me)

            _service.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ends the whole application, not just this page.
        Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frm As New frmAbout
        frm.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try

            Dim _service As NavigationService = NavigationService.GetNavigationService(Me)

            ' Uses the Navigate overload that takes extra data and a sandbox flag, so
            ' UriKind.Absolute travels as navigation extra data and True asks for external content
            ' to be sandboxed.
            _service.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Same close logic as mnuClose_Click: go back when possible, otherwise open the home
            ' page.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
                Exit Sub
            End If

            Dim _service As NavigationService = NavigationService.GetNavigationService(Me)

            _service.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x As New pmsPrintFunctions.ExcelPrintData
        ' Hands the grid's bound data source, which is the customer or address list of the current
        ' tab, to the exporter with an empty second argument.
        x.CopyToExcel(dgv1.DataSource, "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Nothing is printed for an empty grid, which also keeps PrintPage from drawing a page
        ' with headers only.
        If dgv1.Rows.Count = 0 Then Exit Sub

        printGrid()
    End Sub
    Private Sub printGrid()


        'Printing Process 
        Dim pd As New PrintDocument

        ' Landscape gives the wide column sets more room, because each column gets an equal share
        ' of the margin width in printDoc_PrintPage.
        pd.DefaultPageSettings.Landscape = True

        Dim page As TabItem
        page = TabControlCompany.SelectedItem
        pd.DocumentName = Me.Title


        ' PrintPage is raised once per physical page until the handler sets HasMorePages to False.
        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim ppd As New PrintDialog
        ppd.Document = pd


        Dim result As DialogResult = ppd.ShowDialog
        If result = Forms.DialogResult.OK Then
            ' lp and pc are reset only when the user confirms, so a cancelled dialog leaves them
            ' alone; they must be zero before Print or the job would start partway through the
            ' list.
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Draws one page: the account name, the tab header and the filter caption, a rule, the visible
    ''' column headers, then as many grid rows as fit starting at lp, then a footer with page
    ''' number, print time and user name.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        'Printing Code
        Try
            Dim iWidth As Integer
            Dim colCount As Integer
            'Write to printer
            Dim fontHead As New Drawing.Font("Times New Roman", 14, FontStyle.Bold)
            Dim font As New Drawing.Font("Arial", 10)
            Dim font7 As New Drawing.Font("Arial", 7)
            Dim left As Single = e.MarginBounds.Left
            Dim top As Single = e.MarginBounds.Top
            Dim cmH As Single = font7.GetHeight(e.Graphics)
            Dim nH As Single = font.GetHeight(e.Graphics)
            Dim page As TabItem

            e.Graphics.DrawString(My.Settings.AccountName, fontHead, System.Drawing.Brushes.Black, _
                                   left, top)
            ' Two normal line heights separate the title from the tab header.
            top += nH
            top += nH

            page = TabControlCompany.SelectedItem
            e.Graphics.DrawString(page.Header.ToString, font, System.Drawing.Brushes.Black, _
                                  left, top)
            top += nH
            top += cmH
            ' The caption set by the list loaders, such as "Status: All Status", records which
            ' filter produced the printed rows.
            e.Graphics.DrawString("filter: " & txtCaptionText.Text, font7, System.Drawing.Brushes.Black, _
                                  left, top)
            top += nH

            Dim p1 As New Point(e.MarginBounds.Left, top)
            Dim p2 As New Point(e.MarginBounds.Right, top)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            top += cmH
            ' Counts only the visible columns, so hidden ones take no width.
            For colCount = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(colCount).Visible Then
                    iWidth += 1
                End If
            Next
            Dim nwidth As Integer
            Dim i As Integer
            nwidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' Gives every column an equal width. nwidth is an Integer, so the quotient is rounded:
            ' a 1000-unit margin and 13 visible columns give 76.9, stored as 77, so a row can run
            ' a few units past the right margin.
            nwidth /= iWidth
            Dim rectf As RectangleF
            Dim format As New StringFormat

            ' Header text that does not fit its cell is cut with an ellipsis.
            format.Trimming = StringTrimming.EllipsisCharacter
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    rectf = New RectangleF(left, top, nwidth, cmH)
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, font7, Drawing.Brushes.Black, rectf, format)
                    left += nwidth
                End If
            Next
            top += nH
            left = e.MarginBounds.Left

            Dim rowsPerPage As Single

            Dim a As Integer
            ' Each row takes two small-font line heights, and 25 units are kept clear above the
            ' footer; e.g. Bottom 1000, top 175 and cmH 10 give (1000 - 25 - 175) / 20 = 40 rows.
            rowsPerPage = CInt((e.MarginBounds.Bottom - 25 - top) / (cmH + cmH))

            a = 0
            While a < rowsPerPage
                ' On the last page the loop stops early, once every row has been drawn.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If



                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).Visible Then
                        rectf = New RectangleF(left, top, nwidth, cmH)
                        ' Every column but the last is trimmed with an ellipsis; the last one is
                        ' drawn untrimmed.
                        If i < dgv1.Columns.Count - 1 Then
                            format.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            format.Trimming = StringTrimming.None
                        End If

                        ' Non-empty date cells are reparsed and printed as a short date, which
                        ' drops any time part; empty dates and other types print their formatted
                        ' text as it is.
                        If dgv1.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, font7, Drawing.Brushes.Black, rectf, format)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).FormattedValue.ToString, font7, Drawing.Brushes.Black, rectf, format)
                        End If

                        ' Moves right by the same nwidth used for the headers, so each cell lines
                        ' up under its header.
                        left += rectf.Width
                    End If
                Next i
                top += cmH
                top += cmH
                left = e.MarginBounds.Left

                'Increment Args
                'Jump the Pointer

                a = a + 1
                ' lp is a field, so the position carries over into the next PrintPage call.
                lp = lp + 1
            End While
            ' A further page is requested while rows remain; e.g. 95 rows at 40 per page print as
            ' pages of 40, 40 and 15.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            'Draw a Boundary line
            Dim p3 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            ' The footer rule sits 15 units above the bottom margin and the footer text sits on
            ' the margin line, both inside the 25 units that rowsPerPage keeps clear.
            Dim p4 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p3, p4)

            ' pc counts the pages of this job, starting from the zero set in printGrid.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, font7, System.Drawing.Brushes.Black, _
                                   CType(e.MarginBounds.Right - 50, Single), e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, font7, _
            System.Drawing.Brushes.Black, e.MarginBounds.Left, _
            CType(e.MarginBounds.Bottom, Single))
            ' The fonts and the format are created for each page and released at the end of each
            ' call.
            fontHead.Dispose()
            font.Dispose()
            font7.Dispose()
            format.Dispose()
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Jumps to a 1-based row number typed into txtCurrentRow; e.g. 5 scrolls to and selects index
    ''' 4. Text that fails the whole-number check, or a number above the row count, is ignored.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If SharedFunctions.WholeNumber.valid(txtCurrentRow.Text) = False Then
            Exit Sub
        End If

        Dim rowNumb As Integer = CInt(txtCurrentRow.Text)

        If rowNumb > dgv1.Rows.Count Then
            Exit Sub
        End If


        Me.dgv1.FirstDisplayedScrollingRowIndex = rowNumb - 1
        ' Setting CurrentCell in full-row selection mode selects that row, which setCaptionText
        ' then reads.
        dgv1.CurrentCell = dgv1.Rows(rowNumb - 1).Cells(0)
        setCaptionText()
    End Sub
    ''' <summary>
    ''' Shows the 1-based position of the first selected row and the row count; with nothing
    ''' selected, currentRow stays -1, so the label reads "Row 0 of N" and the box shows 0.
    ''' </summary>
    Private Sub setCaptionText()
        Try
            Dim currentRow As Integer
            currentRow = -1
            If dgv1.SelectedRows.Count > 0 Then
                currentRow = dgv1.SelectedRows(0).Index

            End If

            lblRow.Text = "Row " & (currentRow + 1).ToString & " of " _
                        & dgv1.Rows.Count.ToString
            ' Writes the same number back into the find box, which keeps btnFind_Click and the
            ' caption in step.
            txtCurrentRow.Text = (currentRow + 1).ToString
        Catch ex As Exception
            Dim strError As String = Title & "   Error - unable to read errors "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on grid clicks so the row caption follows a row picked with the mouse.
    ''' </summary>
    Private Sub dgvTotals_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click

        setCaptionText()
    End Sub
    ''' <summary>
    ''' Also attached to dgv1's Click event, so a click refreshes the caption through this handler
    ''' as well.
    ''' </summary>
    Private Sub dgv1_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        setCaptionText()
    End Sub
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Moves down one row only when a row is selected and it is not the last; the target row is
        ' taken from CurrentCell's row index.
        If dgv1.SelectedRows.Count > 0 AndAlso _
      dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
            dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
            setCaptionText()
        End If

    End Sub
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Mirror of btnNext_Click: moves up one row unless the selected row is the first.
        If dgv1.SelectedRows.Count > 0 AndAlso _
            dgv1.SelectedRows(0).Index > 0 Then
            dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)

            setCaptionText()
        End If
    End Sub
    ''' <summary>
    ''' Fetches the attribute tables from the remote admin-customer service on first use only, adds
    ''' a catch-all status row and binds table 1 to the status filter; later calls only rebind the
    ''' cached view.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try

            If dsDetails.Tables.Count = 0 Then
                Dim rc As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), _
                                   Me.locationURI), rem_gen.IadminCustomer)
                ' The returned DataSet is copied, so the added row and AcceptChanges affect only
                ' this page's copy.
                dsDetails = rc.Attributes(My.Settings.UserID, m_UserS).Copy

                'add blank row
                Dim rowTat As DataRow = dsDetails.Tables(1).NewRow
                rowTat("CustomerStatus") = "All Status"
                rowTat("CustomerStatusID") = 0
                dsDetails.Tables(1).Rows.Add(rowTat)
                ' AcceptChanges marks the added row as unchanged, so it is not treated as a
                ' pending insert.
                dsDetails.AcceptChanges()
            End If

            cmbStatusList.DisplayMemberPath = "CustomerStatus"
            cmbStatusList.SelectedValuePath = "CustomerStatusID"
            ' The combo shows CustomerStatus and yields CustomerStatusID as its SelectedValue,
            ' which loadFullSalesList reads back.
            cmbStatusList.ItemsSource = dsDetails.Tables(1).DefaultView


        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to load attributes "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            ' On failure the status combo stays unbound, so loadFullSalesList then exits because
            ' no status is selected.
            Return False

        End Try


    End Function
    ''' <summary>
    ''' Binds the address type filter to the table returned by Addresses.loadAddressTypes; returns
    ''' True on success and False after reporting an error.
    ''' </summary>
    Private Function loadAddressTypes() As Boolean
        Try
            Dim Adr As New Addresses
            cmbAddressType.SelectedValuePath = "AddressTypeID"
            cmbAddressType.DisplayMemberPath = "AddressType"

            ' The combo yields AddressTypeID as its SelectedValue, which loadAdrList reads back.
            cmbAddressType.ItemsSource = Adr.loadAddressTypes(My.Settings.UserID, m_UserS).DefaultView


        Catch ex As Exception
            Dim strError As String = Title & ",  Error - unable to load Address Types  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Reloads the list for the newly selected tab; the handler does nothing until Page_Loaded has
    ''' set lf.
    ''' </summary>
    Private Sub TabControlCompany_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If lf = 0 Then Exit Sub

        Dim page As TabItem
        page = TabControlCompany.SelectedItem
        loadPage(page.Name.ToString)
    End Sub
    ''' <summary>
    ''' Resets the toolbar to the customer-list layout, switches to the address layout only for the
    ''' address tab, loads the matching list and refreshes the caption; any other tab name gets the
    ''' customer toolbar but no reload.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        btnPrintAddress.Visibility = Visibility.Collapsed
        btnAddressDetails.Visibility = Visibility.Collapsed
        sep3.Visibility = Visibility.Collapsed
        cmbAddressType.Visibility = Visibility.Collapsed
        lblAddressType.Visibility = Visibility.Collapsed
        btnAttributes.Visibility = Visibility.Visible
        cmbStatusList.Visibility = Visibility.Visible
        lblStatusList.Visibility = Visibility.Visible
        sepStatus.Visibility = Visibility.Visible
        ' Tab names are the TabItem Name values.
        If tabName = "TabPageCustList" Then
            loadFullSalesList()
        ElseIf tabName = "TabPageAdrList" Then
            sepStatus.Visibility = Visibility.Collapsed
            lblStatusList.Visibility = Visibility.Collapsed
            cmbStatusList.Visibility = Visibility.Collapsed
            btnPrintAddress.Visibility = Visibility.Visible
            btnAddressDetails.Visibility = Visibility.Visible
            sep3.Visibility = Visibility.Visible
            cmbAddressType.Visibility = Visibility.Visible
            lblAddressType.Visibility = Visibility.Visible
            btnAttributes.Visibility = Visibility.Collapsed
            loadAdrList()
        End If
        ' The caption is refreshed after the reload because the grid's rows have been replaced.
        setCaptionText()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    Private Sub cmbStatusList_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim page As TabItem
        page = TabControlCompany.SelectedItem
        loadPage(page.Name.ToString)
        ' Marking the event handled stops the combo's SelectionChanged from bubbling up to
        ' ancestors such as the tab control, which would otherwise see a second selection change.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Opens the attributes dialog with the selected customer's current values and, on OK, copies
    ''' the edited values back into the grid row without reloading from the server.
    ''' </summary>
    Private Sub btnAttributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Dim frm As New cu_admin_attribute_dlg_win
        frm.UserS = m_UserS
        ' Cells are read by column Name, so these names must match the ones set in
        ' loadFullSalesList; the address list has no Type, Region or other customer columns, and
        ' loadPage hides this button there.
        frm.AccountID = CInt(dgv1.SelectedRows.Item(0).Cells("AccountID").Value)
        frm.AccountName = dgv1.SelectedRows.Item(0).Cells("AccountName").Value
        frm.strTypeID = dgv1.SelectedRows.Item(0).Cells("Type").Value
        frm.strRegionID = dgv1.SelectedRows.Item(0).Cells("Region").Value
        frm.Title = "Customer Attributes: " + dgv1.SelectedRows.Item(0).Cells("AccountName").Value + "  AccountID: " + _
                                dgv1.SelectedRows.Item(0).Cells("AccountID").Value.ToString
        frm.strShipMethodID = dgv1.SelectedRows.Item(0).Cells("ShipMethod").Value
        frm.strStatusID = dgv1.SelectedRows.Item(0).Cells("Status").Value
        frm.txtTaxNo.Text = dgv1.SelectedRows.Item(0).Cells("TaxNo").Value
        frm.strTaxCodeID = dgv1.SelectedRows.Item(0).Cells("TaxCode").Value
        ' The dialog saves intTaxCodeID; the list names the code, so its ID comes from the tax
        ' codes in dsDetails table 4.
        Dim dvTax As New DataView(dsDetails.Tables(4), "", "TaxCode", DataViewRowState.CurrentRows)
        ' Find searches on the view's sort key, TaxCode, and returns -1 when the row's tax code
        ' name is not in the table; intTaxCodeID is then left as the dialog already has it.
        Dim iTax As Integer = dvTax.Find(frm.strTaxCodeID)
        If iTax >= 0 Then frm.intTaxCodeID = dvTax(iTax).Item("TaxCodeID")
        ' "##.00" keeps two decimals; e.g. 1500 shows as "1500.00" and 0.5 as ".50".
        frm.txtDiscount.Text = Format(dgv1.SelectedRows.Item(0).Cells("Discount").Value, "##.00")
        frm.txtCreditLimit.Text = Format(dgv1.SelectedRows.Item(0).Cells("CreditLimit").Value, "##.00")

        If frm.ShowDialog = True Then
            ' A positive AccountIDNew leaves the grid row untouched.
            If frm.AccountIDNew > 0 Then Exit Sub
            ' Values are written back as display text, taken from the combo texts and text boxes,
            ' to match the name columns the list shows.
            dgv1.SelectedRows.Item(0).Cells("Type").Value = frm.cmbType.Text
            dgv1.SelectedRows.Item(0).Cells("Region").Value = frm.cmbRegion.Text
            dgv1.SelectedRows.Item(0).Cells("ShipMethod").Value = frm.cmbDefaultShipMethod.Text
            dgv1.SelectedRows.Item(0).Cells("Status").Value = frm.cmbStatus.Text
            dgv1.SelectedRows.Item(0).Cells("TaxNo").Value = frm.txtTaxNo.Text
            dgv1.SelectedRows.Item(0).Cells("Discount").Value = frm.txtDiscount.Text
            dgv1.SelectedRows.Item(0).Cells("CreditLimit").Value = frm.txtCreditLimit.Text
            ' The tax code cell takes strTaxCodeID as the dialog holds it after editing.
            dgv1.SelectedRows.Item(0).Cells("TaxCode").Value = frm.strTaxCodeID
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the customer grid. It exits while lf is 0 or no status is chosen, defines 13 bound
    ''' columns by hand, binds the remote index for the selected status and sets the caption that
    ''' the printout shows as its filter.
    ''' </summary>
    Private Sub loadFullSalesList()
        If lf = 0 Then Exit Sub

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Exiting here inside Try leaves the wait cursor for loadPage to reset.
            If cmbStatusList.SelectedIndex < 0 Then Exit Sub

            Dim rc As rem_gen.IcustReports = CType(Activator.GetObject(GetType(rem_gen.IcustReports), _
                               Me.locationURI), rem_gen.IcustReports)


            ' Columns are cleared first because both list loaders share dgv1 and each defines its
            ' own set.
            dgv1.Columns.Clear()

            With dgv1
                .EditMode = DataGridViewEditMode.EditOnEnter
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
                ' With AutoGenerateColumns off, only the columns added below appear, each bound
                ' through DataPropertyName to a field of the returned table.
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' Cells stay editable, which lets btnAttributes_Click write changed values into
                ' the row; the address list sets ReadOnly instead.
                .ReadOnly = False
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

                Dim AccountIDColumn As New DataGridViewTextBoxColumn
                With AccountIDColumn
                    .DataPropertyName = "AccountID"
                    ' Name is how code reaches cells, e.g. Cells("AccountID") in
                    ' btnAttributes_Click.
                    .Name = "AccountID"
                    .HeaderText = "AccountID"
                    .Width = 65

                End With
                dgv1.Columns.Add(AccountIDColumn)

                Dim AccountNameColumn As New DataGridViewTextBoxColumn()
                With AccountNameColumn
                    .DataPropertyName = "AccountName"

                    .Name = "AccountName"
                    .HeaderText = "Name"
                    .Width = 115

                End With
                dgv1.Columns.Add(AccountNameColumn)

                Dim TypeColumn As New DataGridViewTextBoxColumn()
                With TypeColumn
                    .DataPropertyName = "Type"
                    .Name = "Type"
                    .HeaderText = "Type"
                    .Width = 85
                End With
                dgv1.Columns.Add(TypeColumn)

                Dim StatusColumn As New DataGridViewTextBoxColumn()
                With StatusColumn
                    .DataPropertyName = "Status"
                    .Name = "Status"
                    .HeaderText = "Status"
                    .Width = 75

                End With
                dgv1.Columns.Add(StatusColumn)

                Dim RegionColumn As New DataGridViewTextBoxColumn()
                With RegionColumn
                    .DataPropertyName = "Region"
                    .Name = "Region"
                    .HeaderText = "Region"
                    .Width = 85

                End With
                dgv1.Columns.Add(RegionColumn)


                Dim ShipMethodColumn As New DataGridViewTextBoxColumn()
                With ShipMethodColumn
                    .DataPropertyName = "ShipMethod"
                    .Name = "ShipMethod"
                    .HeaderText = "ShipMethod"
                    .Width = 90

                End With
                dgv1.Columns.Add(ShipMethodColumn)
                Dim cLimit As New DataGridViewTextBoxColumn()
                With cLimit
                    .DataPropertyName = "CreditLimit"
                    .Name = "CreditLimit"
                    .HeaderText = "Credit Limit"
                    ' N2 shows two decimals with group separators; e.g. 12500 shows as 12,500.00
                    ' under an English culture.
                    .DefaultCellStyle.Format = "N2"

                    .Width = 90

                End With
                dgv1.Columns.Add(cLimit)

                Dim disc As New DataGridViewTextBoxColumn()
                With disc
                    .DataPropertyName = "Discount"
                    .Name = "Discount"
                    .HeaderText = "Discount"
                    .DefaultCellStyle.Format = "N2"

                    .Width = 90

                End With
                dgv1.Columns.Add(disc)

                Dim BalanceColumn As New DataGridViewTextBoxColumn()
                ' Balance and Created get no Name, so unlike the other columns they cannot be
                ' looked up by name.
                With BalanceColumn
                    .DataPropertyName = "Balance"
                    .HeaderText = "Balance"

                    .Width = 85

                End With
                dgv1.Columns.Add(BalanceColumn)

                Dim Currency As New DataGridViewTextBoxColumn()
                With Currency
                    .DataPropertyName = "Currency"
                    .Name = "Currency"
                    .HeaderText = "Currency"
                    .Width = 40

                End With
                dgv1.Columns.Add(Currency)

                Dim TaxNo As New DataGridViewTextBoxColumn()
                With TaxNo
                    .DataPropertyName = "TaxNo"
                    .Name = "TaxNo"
                    .HeaderText = "TaxNo"
                    .Width = 50

                End With
                dgv1.Columns.Add(TaxNo)

                Dim TaxCode As New DataGridViewTextBoxColumn()
                With TaxCode
                    .DataPropertyName = "TaxCode"
                    .Name = "TaxCode"
                    .HeaderText = "TaxCode"
                    .Width = 70

                End With
                dgv1.Columns.Add(TaxCode)

                Dim CreatedColumn As New DataGridViewTextBoxColumn()
                With CreatedColumn
                    .DataPropertyName = "DateRaised"

                    .HeaderText = "Created"
                    ' "d" is the short date pattern; the printout also reduces dates to short
                    ' form.
                    .DefaultCellStyle.Format = "d"
                    .Width = 75

                End With
                dgv1.Columns.Add(CreatedColumn)

            End With
            ' SelectedValue is the CustomerStatusID of the chosen row, which is 0 for the added
            ' All Status row.
            Dim statusID As Integer = cmbStatusList.SelectedValue

            ' indexFull receives the status ID, a fixed 1, the user ID and m_UserS, and its result
            ' becomes the grid's data source.
            dgv1.DataSource = rc.indexFull(statusID, 1, My.Settings.UserID, m_UserS)
            txtCaptionText.Text = "Status: " & cmbStatusList.Text

        Catch ex As Exception
            Dim strError As String = Title & ",unable to load customer index details."
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub cmbAddressType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim page As TabItem
        page = TabControlCompany.SelectedItem
        loadPage(page.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Rebuilds the grid as a read-only address list for the chosen address type, following the
    ''' same steps as loadFullSalesList.
    ''' </summary>
    Private Sub loadAdrList()
        If lf = 0 Then Exit Sub
        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' No address type selected means there is nothing to load.
            If cmbAddressType.SelectedIndex < 0 Then Exit Sub

            Dim rc As rem_gen.Iaddresses = CType(Activator.GetObject(GetType(rem_gen.Iaddresses), _
                               Me.locationURI), rem_gen.Iaddresses)

            With Me.dgv1
                .EditMode = DataGridViewEditMode.EditOnEnter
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
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' Read-only, unlike the customer list, because nothing writes back into address
                ' rows.
                .ReadOnly = True
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

                Dim AccountIDColumn As New DataGridViewTextBoxColumn()
                With AccountIDColumn
                    .DataPropertyName = "AccountID"
                    .HeaderText = "AccountID"
                    .Name = "AccountID"

                    .Width = 65
                End With
                dgv1.Columns.Add(AccountIDColumn)

                Dim AccountNameColumn As New DataGridViewTextBoxColumn()
                With AccountNameColumn
                    .DataPropertyName = "AccountName"
                    .Name = "AccountName"
                    .HeaderText = "Name"
                    .Width = 115
                End With
                dgv1.Columns.Add(AccountNameColumn)

                Dim StreetColumn As New DataGridViewTextBoxColumn()
                With StreetColumn

                    .DataPropertyName = "Street"
                    .Name = "Street"
                    .HeaderText = "Street"
                    .Width = 95
                End With
                dgv1.Columns.Add(StreetColumn)
                Dim Line2 As New DataGridViewTextBoxColumn()
                With Line2
                    .DataPropertyName = "Line2"
                    .Name = "Line2"
                    .HeaderText = "Line2"
                    .Width = 95

                End With
                dgv1.Columns.Add(Line2)

                Dim Line3 As New DataGridViewTextBoxColumn()
                With Line3
                    .DataPropertyName = "Line3"
                    .Name = "Line3"
                    .HeaderText = "Line3"
                    .Width = 95

                End With
                dgv1.Columns.Add(Line3)
                Dim PostCode As New DataGridViewTextBoxColumn()
                With PostCode
                    .DataPropertyName = "PostCode"
                    .Name = "PostCode"
                    .HeaderText = "Code"
                    .Width = 90
                End With
                dgv1.Columns.Add(PostCode)
                Dim CountryColumn As New DataGridViewTextBoxColumn()
                With CountryColumn

                    .DataPropertyName = "Country"
                    .Name = "Country"
                    .HeaderText = "Country"
                    .Width = 50
                End With
                dgv1.Columns.Add(CountryColumn)
                Dim TelNoColumn As New DataGridViewTextBoxColumn()
                With TelNoColumn
                    .DataPropertyName = "TelNo"
                    .Name = "TelNo"
                    .HeaderText = "TelNo"
                    .Width = 95

                End With
                dgv1.Columns.Add(TelNoColumn)

                Dim EMailColumn As New DataGridViewTextBoxColumn()
                With EMailColumn
                    .DataPropertyName = "eMail"
                    .Name = "eMail"
                    .HeaderText = "eMail"
                    .Width = 105

                End With
                dgv1.Columns.Add(EMailColumn)
                Dim FaxColumn As New DataGridViewTextBoxColumn()
                With FaxColumn
                    .DataPropertyName = "FaxNo"
                    .Name = "FaxNo"
                    .HeaderText = "FaxNo"
                    .Width = 85

                End With
                dgv1.Columns.Add(FaxColumn)

                Dim ContactColumn As New DataGridViewTextBoxColumn()
                With ContactColumn
                    .DataPropertyName = "Contact"
                    .Name = "Contact"
                    .HeaderText = "Contact"
                    .Width = 105
                End With
                dgv1.Columns.Add(ContactColumn)
            End With
            Dim addressTypeID As Integer = cmbAddressType.SelectedValue
            ' loadList receives a fixed 3, the type ID, a 0, the user ID and m_UserS; the same 3
            ' is passed as EntityType in btnAddressDetails_Click.
            dgv1.DataSource = rc.loadList(3, addressTypeID, 0, My.Settings.UserID, m_UserS)
            txtCaptionText.Text = "Address Type: " & cmbAddressType.Text

        Catch ex As Exception
            Dim strError As String = Title & ",unable to load addresses"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnPrintAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PrintAdr()
    End Sub
    ''' <summary>
    ''' Passes the selected row's account and address fields to the address print dialog by column
    ''' Name, so it relies on the columns set in loadAdrList; the dialog result is not used, and the
    ''' form is disposed afterwards.
    ''' </summary>
    Private Sub PrintAdr()
        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        Dim frm As New frmAdrPrintDLG
        frm.AccountID = CInt(dgv1.SelectedRows.Item(0).Cells("AccountID").Value)
        frm.AccountName = dgv1.SelectedRows.Item(0).Cells("AccountName").Value
        frm.Line1 = dgv1.SelectedRows.Item(0).Cells("Street").Value
        frm.Line2 = dgv1.SelectedRows.Item(0).Cells("Line2").Value
        frm.Line3 = dgv1.SelectedRows.Item(0).Cells("Line3").Value

        frm.Country = dgv1.SelectedRows.Item(0).Cells("Country").Value
        frm.PostCode = dgv1.SelectedRows.Item(0).Cells("PostCode").Value
        frm.Contact = dgv1.SelectedRows.Item(0).Cells("Contact").Value

        frm.ShowDialog()

        If frm.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the address details dialog for the selected account with EntityType 3, then disposes
    ''' it; its result is not acted on.
    ''' </summary>
    Private Sub btnAddressDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        Dim frm As New frmAdrDetailsDLG

        frm.AccountID = dgv1.SelectedRows.Item(0).Cells("AccountID").Value
        frm.AccountName = dgv1.SelectedRows.Item(0).Cells("AccountName").Value

        frm.EntityType = 3
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub

End Class
