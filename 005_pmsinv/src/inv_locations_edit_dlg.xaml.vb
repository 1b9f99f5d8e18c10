' A WPF dialog for browsing and maintaining which inventory items are assigned to which warehouse
' locations, shown in a hosted WinForms DataGridView named dgv1. Three tabs (by item, by location,
' new) all funnel through loadPage, which reshapes the grid and rebinds it to data from remote
' service proxies. Each proxy is created with Activator.GetObject against locationURI, and each
' call passes My.Settings.UserID and m_UserS. Shared fields coordinate the work: lf blocks the
' selection-change handlers while lists are being filled, position and dtpltCache make the
' warehouse list load once, and lp and pc carry state between printed pages. Page_Loaded must
' build the grid columns before the first loadPage, because loadPage looks columns up by name, and
' unloading saves the warehouse choice to the registry for the next session.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports rem_gen

''' <summary>
''' Interaction logic for inv_locations_edit_dlg.xaml
''' </summary>
Public Class inv_locations_edit_dlg
    Inherits Window

    ''' <summary>
    ''' Warehouse (plant) rows fetched once by loadPlantIndex; the combobox items are added in this
    ''' table's row order, so cmbWarehouseIndex.SelectedIndex is also a row index here. Because it
    ''' is public and loadPlantIndex only fetches when it is empty, a caller can fill it before the
    ''' window loads and the service call is skipped.
    ''' </summary>
    Public dtpltCache As New DataTable
    ''' <summary>
    ''' When greater than zero, loadPlantIndex selects the warehouse whose PlantID matches,
    ''' overriding both the registry value and position.
    ''' </summary>
    Private m_PlantID As Integer
    Private m_OpNo As String
    ''' <summary>
    ''' Sent with My.Settings.UserID on every remote call in this class.
    ''' </summary>
    Private m_UserS As String

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' After the warehouse list has been filled, loadPlantIndex sets this to 99, so later tab
    ''' visits do not add the warehouse names a second time.
    ''' </summary>
    Public position As Integer = -1 'encode position in the warehouse index (-1 means position has not been set and to use the registry value)
    ''' <summary>
    ''' While this is 0, the tab and combobox SelectionChanged handlers return at once. It starts at
    ''' 0, becomes 1 at the end of Page_Loaded, and is held at 0 while loadPlantIndex fills and
    ''' selects the warehouse combobox.
    ''' </summary>
    Private lf As Integer
    Private lp As Integer
    Private pc As Integer

    Public returnLoc As String = "No location"
    Public returnItem As String = ""
    Public returnWarehouse As String = ""

    Private indexLoaded As Boolean = False


    ''' <summary>
    ''' Set before the window loads so that loadPlantIndex can preselect this warehouse.
    ''' </summary>
    Public WriteOnly Property PlantID() As Integer
        Set(ByVal Value As Integer)
            m_PlantID = Value
        End Set
    End Property

    ''' <summary>
    ''' Value forwarded to the service calls and to the item search dialogs.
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
    ''' Order matters: the grid columns must exist before loadPage toggles them by name, and the
    ''' location types must be loaded before the New tab can validate them. lf is set to 1 only
    ''' after that setup is done, so tab events raised earlier are ignored.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()
        setdgv1_Style()
        loadValueRanges()
        lf = 1

        loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
        ' Seeds the location search box with the first row's location, so that a later search by
        ' location starts from a real value.
        If dgv1.Rows.Count > 0 Then 'display first location in the tract box
            Me.txtLocationFind.Text = dgv1.Rows(0).Cells("Location").Value
        End If

    End Sub

    Private Sub statBarSettings()
        ' ******************************************************
        ' ** intializes the status bar
        ' ******************************************************
        Try

        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
        End Try

    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' When no navigation service hosts this element, the manual URL is handed to the shell, which
    ''' opens it with the default handler; otherwise the host navigates to it.
    ''' </summary>
    Private Sub getHelpFile()
        ' ******************************************************
        ' ** Loads the manual
        ' ******************************************************
        Try
            'Service.urls can be added directly but store here for quick access
            Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
            If nav Is Nothing Then
                System.Diagnostics.Process.Start(My.Settings.manualURL)
            Else
                nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
            End If
        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' On a window opened with ShowDialog, setting DialogResult closes it and returns True to the
    ''' caller. If the window was not shown as a dialog, WPF throws, and the error is logged here.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ******************************************************
        ' ** ok button
        ' ******************************************************
        Try
            DialogResult = True
        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Passes the DataTable bound to the grid (not the grid's visible columns) to
    ''' ExcelPrintData.CopyToExcel with an empty second argument.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ExcelPrintData As New pmsPrintFunctions.ExcelPrintData

        ExcelPrintData.CopyToExcel(DirectCast(dgv1.DataSource, DataTable), "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub
    ''' <summary>
    ''' Builds a portrait PrintDocument titled after the window and lets the user pick a printer.
    ''' Only when the print dialog returns OK are the row and page counters reset and Print started.
    ''' Print then raises PrintPage once per page until HasMorePages is False.
    ''' </summary>
    Private Sub printGrid()

        Dim pd As New PrintDocument

        pd.DefaultPageSettings.Landscape = False

        Dim tbi As TabItem
        tbi = TabControl1.SelectedItem

        Dim strTitle As String = Title
        pd.DocumentName = strTitle
        ' A new PrintDocument is created on each call, so handlers never pile up across print
        ' jobs.
        AddHandler pd.PrintPage, New PrintPageEventHandler(AddressOf Me.printDoc_PrintPage)

        Dim pdialog As New System.Windows.Forms.PrintDialog()
        pdialog.Document = pd
        Dim dr As System.Windows.Forms.DialogResult = pdialog.ShowDialog()

        If dr = System.Windows.Forms.DialogResult.OK Then
            ' Without this reset, a second print job would start after the last row printed by the
            ' previous job.
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub

    ''' <summary>
    ''' Runs once per printed page. lp carries the next row to print from one page to the next and
    ''' pc carries the page number; only printGrid resets them.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim noCols As Integer

            ' The fonts are created on each page and disposed at the end of the page.
            Dim namefont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim generalFont As New Font("Arial", 10)
            Dim font As New Font("Arial", 7)

            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            Dim i As Integer

            Dim fontHeight As Single = font.GetHeight(e.Graphics)
            Dim generalHeight As Single = generalFont.GetHeight(e.Graphics)

            ' Print name and report details
            e.Graphics.DrawString(My.Settings.AccountName, namefont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            ' Two general-font line heights leave a gap under the account name.
            topMargin = topMargin + generalHeight
            topMargin = topMargin + generalHeight
            e.Graphics.DrawString(Title, generalFont, System.Drawing.Brushes.Black, leftMargin, topMargin)

            topMargin = topMargin + generalHeight
            topMargin = topMargin + fontHeight

            Dim tbi As TabItem
            tbi = TabControl1.SelectedItem
            Dim filterString As String = ""
            ' The filter line describes what the grid currently shows: the item search text, the
            ' location search text, or the selected warehouse, depending on the active tab.
            If tbi.Name.ToString = "TabPageByItemNo" Then
                filterString = "filter: " & tbi.Header.ToString & " - " & txtNewItem.Text
            ElseIf tbi.Name.ToString = "TabPageByLoc" Then
                filterString = "filter: " & tbi.Header.ToString & " - " & txtLocationFind.Text
            ElseIf tbi.Name.ToString = "TabPageNew" Then
                filterString = "Warehouse: " & cmbWarehouseIndex.Text
            End If
            e.Graphics.DrawString(filterString, font, System.Drawing.Brushes.Black, leftMargin, topMargin)

            ' Draw a line
            topMargin = topMargin + generalHeight
            ' A rule across the full margin width separates the header block from the column
            ' headings.
            Dim Left As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, CInt(topMargin))
            Dim Right As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, Left, Right)
            topMargin = topMargin + fontHeight



            ' Calculate the nubmer of visible columns
            noCols = 0
            ' ColWidth splits the margin width evenly across visible columns. On the New tab only
            ' ItemNumber, Description, Location and LocationCode are visible, so a 650-unit margin
            ' width gives CInt(650 / 4) = 163 (162.5 rounds to the even number 162 under banker's
            ' rounding, so the result is 162).
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    noCols = noCols + 1
                End If
            Next

            Dim ColWidth As Integer
            ColWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ColWidth = CInt(ColWidth / noCols)

            ' Print colim headers
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    ' Write Text data to column

                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, font, System.Drawing.Brushes.Black, leftMargin, topMargin)
                    ' Header offsets use the same widths as the data cells below: Description gets
                    ' ColWidth plus 60 and Code gets a fixed 50. With those two adjustments the
                    ' total width can differ from the margin width.
                    If dgv1.Columns(i).HeaderText.ToString = "Description" Then
                        leftMargin = leftMargin + ColWidth + 60
                    ElseIf dgv1.Columns(i).HeaderText.ToString = "Code" Then
                        leftMargin = leftMargin + 50
                    Else
                        leftMargin = leftMargin + ColWidth
                    End If

                End If
            Next
            ' Data rows start one general-font line below the headings.
            topMargin = topMargin + generalHeight  'start a new line

            ' Print values
            leftMargin = e.MarginBounds.Left
            Dim strFormat As New StringFormat()

            ' Calculate the number of lines per page.
            Dim linesPerPage As Single = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (fontHeight + fontHeight))

            ' Print each line of the file.
            Dim count As Integer = 0

            ' linesPerPage is the space left above the bottom margin (less 25 for the footer)
            ' divided by two font heights, since each row advances by two font heights. For
            ' example, 1000 − 25 − 200 = 775 units divided by 2 × 11 gives 35 rows.
            While (count < linesPerPage)
                ' The check runs before anything is drawn, so an empty grid, or a page that starts
                ' after the last row, prints only the headings.
                If lp = dgv1.Rows.Count Then Exit While ' no more rows to be printed
                ' Cells are read by column index and hidden columns are skipped, so the row text
                ' stays aligned with the headings printed above.
                For i = 0 To dgv1.Columns.Count - 1

                    If dgv1.Columns(i).Visible Then
                        ' Write Text data to column

                        ' Set the layout rectangle.
                        Dim Rect As New RectangleF(leftMargin, topMargin, ColWidth, fontHeight)
                        If dgv1.Columns(i).HeaderText.ToString = "Description" Then
                            Rect.Width = ColWidth + 60
                        ElseIf dgv1.Columns(i).HeaderText.ToString = "Code" Then
                            Rect.Width = 50
                        Else
                            Rect.Width = ColWidth
                        End If

                        ' only trim the text for the last column
                        If i < (dgv1.Columns.Count - 1) Then
                            strFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            strFormat.Trimming = StringTrimming.None
                        End If

                        ' A DBNull cell prints as an empty string, because DBNull.ToString returns
                        ' "".
                        e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, font, System.Drawing.Brushes.Black, Rect, strFormat)

                        leftMargin = leftMargin + Rect.Width
                    End If
                Next
                ' The two font heights per row must match the divisor used for linesPerPage, or
                ' rows would spill past the footer.
                topMargin = topMargin + fontHeight
                topMargin = topMargin + fontHeight
                leftMargin = e.MarginBounds.Left
                count += 1
                ' lp keeps its value after this call returns, so the next PrintPage call resumes
                ' at the first row not yet printed.
                lp = lp + 1
            End While
            ' If more lines exist, print another page.
            If lp < dgv1.Rows.Count Then
                ' Setting HasMorePages to True makes the PrintDocument raise PrintPage again for
                ' another page.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' Draw a line

            Dim TotLeft As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            ' The footer rule sits 15 units above the bottom margin, and the page number and print
            ' details are drawn at the bottom margin line, that is, inside the margin area.
            Dim TotRight As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(Pens.Black, TotLeft, TotRight)

            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, font, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + CStr(Now) + "  Printed by: " & My.Settings.UserName, font, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            strFormat.Dispose()
            namefont.Dispose()
            generalFont.Dispose()
            font.Dispose()
        Catch ex As Exception
            ' If an exception is thrown before HasMorePages is set, it keeps its default False and
            ' the job ends after this page.
            Dim Msg As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' AutoGenerateColumns is False, so only the seven columns defined here appear.
    ''' DataPropertyName binds each column to a column of the service's table, while Name is the key
    ''' used by loadPage, setText and the button handlers. In Fill mode, FillWeight shares the width
    ''' relative to the default of 100: Description gets 1.5 times the share and Qty and Code get
    ''' 0.4 times.
    ''' </summary>
    Private Sub setdgv1_Style()
        ' Define the style for the search grid

        With dgv1
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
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
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver



            Dim tcItemNumber = New DataGridViewTextBoxColumn()
            tcItemNumber.DataPropertyName = "ItemNumber"
            tcItemNumber.HeaderText = "ItemNumber"
            tcItemNumber.Name = "ItemNumber"
            tcItemNumber.ReadOnly = True
            .Columns.Add(tcItemNumber)

            Dim tcDescription = New DataGridViewTextBoxColumn()
            tcDescription.DataPropertyName = "Description"
            tcDescription.HeaderText = "Description"
            tcDescription.Name = "Description"
            tcDescription.FillWeight = 150
            tcDescription.ReadOnly = True
            .Columns.Add(tcDescription)

            Dim tcWarehouse = New DataGridViewTextBoxColumn()
            tcWarehouse.DataPropertyName = "Warehouse"
            tcWarehouse.HeaderText = "Warehouse"
            tcWarehouse.Name = "Warehouse"
            tcWarehouse.ReadOnly = True
            .Columns.Add(tcWarehouse)

            Dim tcLocation = New DataGridViewTextBoxColumn()
            tcLocation.DataPropertyName = "Location"
            tcLocation.HeaderText = "Location"
            tcLocation.ReadOnly = True
            tcLocation.Name = "Location"
            .Columns.Add(tcLocation)

            Dim tcQty = New DataGridViewTextBoxColumn()
            tcQty.DataPropertyName = "Qty"
            tcQty.HeaderText = "Qty"
            tcQty.FillWeight = 40
            tcQty.Name = "Qty"
            tcQty.ReadOnly = True
            .Columns.Add(tcQty)

            ' ReadOnly is left unset, so with EditOnEnter this is the only editable column;
            ' btnUpdateRef_Click sends its value back to the service.
            Dim tcLotReference = New DataGridViewTextBoxColumn()
            tcLotReference.DataPropertyName = "LotReference"
            tcLotReference.Name = "LotReference"
            tcLotReference.HeaderText = "Reference"
            .Columns.Add(tcLotReference)


            Dim tcLocationCode = New DataGridViewTextBoxColumn()
            tcLocationCode.DataPropertyName = "LocationCode"
            tcLocationCode.Name = "LocationCode"
            ' Printing matches the header text "Code" (not the column name) to give this column
            ' its fixed 50-unit width.
            tcLocationCode.HeaderText = "Code"
            tcLocationCode.FillWeight = 40
            tcLocationCode.ReadOnly = True
            .Columns.Add(tcLocationCode)


        End With
    End Sub

    ''' <summary>
    ''' The order of these entries is significant: btnNewLoc_Click turns index 0, 1 and 2 into
    ''' LocationTypeID 1, 2 and 3, and requires index 2 for one warehouse type. Exit Function leaves
    ''' the default return value of False.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        ' ******************************************************
        ' ** load location types
        ' ******************************************************
        Try
            cmbLocationType.Items.Add("Inventory (Inv)")
            cmbLocationType.Items.Add("Quality (QA)")
            cmbLocationType.Items.Add("Consignment (VMI)")
        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
            Exit Function
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Return (and Escape) act like pressing the Go button.
    ''' </summary>
    Private Sub txtNewItem_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            btnGo_Click(sender, e)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' If the typed item number does not verify, it is treated as a partial string and the user
    ''' picks a match through findItem, whose result (possibly "") replaces the text. The current
    ''' tab is then reloaded. If verification itself fails, the handler returns without reloading.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Activator.GetObject only builds a remoting proxy; no network traffic happens until a
        ' method is called on it.
        Dim itemIndex As IitemIndex = DirectCast(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
        Dim isVerified As New DataTable
        Try
            ' The returned table is copied, so later work uses a local copy.
            isVerified = itemIndex.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to verify item ", ex.Message, True)
            Exit Sub
        End Try
        If isVerified.Rows.Count = 0 Then 'item number is not verified and could be partial on search on the itemIndex
            txtNewItem.Text = findItem(txtNewItem.Text)
        End If
        loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)

    End Sub

    ''' <summary>
    ''' Searches the item index with findString and shows the matches in frmFindItem. It returns the
    ''' first cell of the chosen row when the user confirms, and "" when nothing matches, nothing is
    ''' chosen, the dialog is cancelled or the call fails. The form is disposed in Finally on every
    ''' path.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        ' ******************************************************
        ' ** Returns the itemnumber
        ' ******************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim frm As frmFindItem = Nothing
        Try
            Dim itemIndex As IitemIndex = DirectCast(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim tItemSearch As New DataTable
            tItemSearch = itemIndex.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy
            If tItemSearch.Rows.Count > 0 Then

                frm = New frmFindItem
                frm.DataGrid1.DataSource = tItemSearch

                Dim drs As System.Windows.Forms.DialogResult = frm.ShowDialog()
                If drs = Windows.Forms.DialogResult.OK Then
                    ' CurrentRowIndex is negative when no row is current, and this returns an
                    ' empty string.
                    Dim iRow As Integer = frm.DataGrid1.CurrentRowIndex
                    If iRow < 0 Then
                        Return ""
                    End If
                    Return CType(frm.DataGrid1.Item(iRow, 0), String)

                End If


            Else
                System.Windows.Forms.MessageBox.Show("Item not found.", "Inventory Search", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                Return ""
            End If
        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
            Return ""
        Finally
            If frm IsNot Nothing Then frm.Dispose()
        End Try
        ' Reached when the search finds rows but the picker is closed without OK.
        Return ""

    End Function

    ''' <summary>
    ''' Lets the user pick any item through frmSelectItemIndexOEDialog, puts its number into the
    ''' search box and reloads the current tab. The dialog's DialogResult must be OK and its cancel
    ''' flag must be False before anything changes.
    ''' </summary>
    Private Sub btnAddNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ******************************************************
        ' ** add a new item not previously used
        ' ******************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using dlg As New frmSelectItemIndexOEDialog
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.cancel Then
                Return
            End If
            Try
                txtNewItem.Text = dlg.ItemNo
                loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
            Catch ex As Exception
                Dim ErrMsg As String = Me.Title & " , Error  - unable to add item "
                ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
                Exit Sub
            End Try

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Same flow as btnAddNewItem_Click, but through frmInvSearch1, taking the item number from its
    ''' findItem property.
    ''' </summary>
    Private Sub btnViewAdditionalSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        '*********************************************************
        'Load additional inventory search screen
        '*********************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using dlg As New frmInvSearch1
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.Cancel Then
                Return
            End If
            Try
                txtNewItem.Text = dlg.findItem
                loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
            Catch ex As Exception
                Dim ErrMsg As String = Me.Title & " , Error  - unable to add item "
                ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
            End Try

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Binds the grid to the store-location rows for the item in txtNewItem, using the "itemno"
    ''' search mode. If the call fails, the grid keeps its previous binding.
    ''' </summary>
    Public Sub loadLocationsByItem()
        '*********************************************************
        'Load locations by item
        '*********************************************************

        Try
            Dim ColumnsToInclude As Integer = 1
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim locsDa As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            dgv1.DataSource = locsDa.storesLocationIndexload(txtNewItem.Text, True, txtNewItem.Text, 1, "itemno", My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to load locations search by item "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Ignored while lf is 0, so tab changes during XAML initialization or while the warehouse list
    ''' is being filled do not trigger a reload. Setting e.Handled stops this routed event from
    ''' bubbling further up the element tree.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Warehouse and Qty are made visible first because only the New tab hides them; each branch
    ''' then sets the toolbars and LotReference. For example, moving from New to By Item restores
    ''' Warehouse and Qty here and LotReference in the branch. A tab name that matches no branch
    ''' changes nothing except the cursor.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        '*********************************************************
        'Load page based on the tab selected
        '*********************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        dgv1.Columns("Warehouse").Visible = True
        dgv1.Columns("Qty").Visible = True

        If tabname = "TabPageByItemNo" Then
            ToolBar1.Visibility = Windows.Visibility.Visible
            ToolBar2.Visibility = Windows.Visibility.Collapsed
            dgv1.Columns("LotReference").Visible = True
            loadLocationsByItem()
            ' Refreshes the row count caption and copies the selected row's location into
            ' txtNewLocation.
            setText()
        ElseIf tabname = "TabPageByLoc" Then
            ToolBar1.Visibility = Windows.Visibility.Visible
            ToolBar2.Visibility = Windows.Visibility.Collapsed
            dgv1.Columns("LotReference").Visible = True
            loadLocationsByLoc()
            setText()
        ElseIf tabname = "TabPageNew" Then
            ToolBar1.Visibility = Windows.Visibility.Collapsed
            ToolBar2.Visibility = Windows.Visibility.Visible
            dgv1.Columns("LotReference").Visible = False
            dgv1.Columns("Qty").Visible = False
            dgv1.Columns("Warehouse").Visible = False
            ' loadPlantIndex has to run first, because LoadLocationsByWarehouse reads the combobox
            ' selection as a row index into dtpltCache.
            loadPlantIndex()
            LoadLocationsByWarehouse()
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' With FullRowSelect, moving CurrentCell also selects that row, so setText then reads the new
    ''' row. Nothing happens on the last row.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count <= 0 Then
            Exit Sub
        End If
        If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
            dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
            setText()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors btnNext_Click: it does nothing on the first row and otherwise selects the row above.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count <= 0 Then
            Exit Sub
        End If
        If dgv1.SelectedRows(0).Index > 0 Then
            dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
            setText()
        End If
    End Sub

    ''' <summary>
    ''' txtNewLocation, filled here from the selected row, is the location that btnNewLoc_Click
    ''' inserts.
    ''' </summary>
    Private Sub setText()
        If dgv1.Rows.Count = 0 Then
            lblCaptionText.Text = "No locations defined"
        Else
            lblCaptionText.Text = "Item - Locations: " & dgv1.Rows.Count.ToString
            txtNewLocation.Text = dgv1.SelectedRows(0).Cells("Location").Value
        End If
    End Sub
    ''' <summary>
    ''' Wired through Handles because dgv1 is a WinForms control declared WithEvents; clicking a row
    ''' refreshes the caption and the location text.
    ''' </summary>
    Private Sub DataGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        setText()
    End Sub

    ''' <summary>
    ''' Sends the selected row's item, location and current LotReference cell value to updateRef;
    ''' the grid itself is not reloaded.
    ''' </summary>
    Private Sub btnUpdateRef_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If dgv1.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            Dim locsDa As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            locsDa.updateRef(dgv1.SelectedRows(0).Cells("ItemNumber").Value, dgv1.SelectedRows(0).Cells("Location").Value, dgv1.SelectedRows(0).Cells("LotReference").Value, My.Settings.UserID, m_UserS)
            lblCaptionText.Text = "Updated"
        Catch ex As Exception
            Dim Msg As String = Me.Title & " , Error  - unable to update lot reference  "
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' After confirmation, the item-location is deleted only if the service reports no stock there.
    ''' The grid is not reloaded: the row stays, marked with a leading "*", until the next loadPage
    ''' replaces it.
    ''' </summary>
    Private Sub btnDeleteItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Deletes an item - location
        Dim mrs As String = MsgBox("Delete Item - Location ? ", MsgBoxStyle.OkCancel, Me.Title)
        If mrs <> MsgBoxResult.Ok Then
            Exit Sub
        End If

        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim tstocks As New DataTable
            Dim locsDa As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            tstocks = locsDa.verifyStoreLocation(dgv1.SelectedRows(0).Cells("ItemNumber").Value, dgv1.SelectedRows(0).Cells("Location").Value, My.Settings.UserID, m_UserS).Copy
            If tstocks.Rows.Count > 0 Then
                ' Only the first returned row is checked. If no rows come back, the delete goes
                ' ahead.
                Dim locQty As Integer = tstocks.Rows(0)("LocStock")
                If locQty > 0 Then
                    MsgBox("Stock at this location must be removed first", MsgBoxStyle.Exclamation, Me.Title)
                    lblCaptionText.Text = "Stock at this location must be removed first"
                    Exit Sub
                End If
            End If

            Dim del As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            del.delLoc(dgv1.SelectedRows(0).Cells("ItemNumber").Value, dgv1.SelectedRows(0).Cells("Location").Value, My.Settings.UserID, m_UserS)

            ' The "*" prefix marks the row as deleted in the current view; the values sent to
            ' delLoc were read before this change.
            dgv1.SelectedRows(0).Cells("ItemNumber").Value = "*" + dgv1.SelectedRows(0).Cells("ItemNumber").Value
            dgv1.SelectedRows(0).Cells("Location").Value = "*" + dgv1.SelectedRows(0).Cells("Location").Value
            lblCaptionText.Text = "Deleted"

        Catch ex As Exception
            Dim Msg As String = Me.Title & "  Error - unable to delete item - location "
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the selected row's location, code, item, description and warehouse to the label print
    ''' dialog. Nothing is done with its result, and the dialog is disposed explicitly.
    ''' </summary>
    Private Sub btnPrintLoc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Dim dlg As New frmStoresLocPrintDLG

        dlg.locLocation = dgv1.SelectedRows(0).Cells("Location").Value
        dlg.locCode = dgv1.SelectedRows(0).Cells("LocationCode").Value
        dlg.locItemNumber = dgv1.SelectedRows(0).Cells("ItemNumber").Value
        dlg.locDescription = dgv1.SelectedRows(0).Cells("Description").Value
        dlg.StoreName = dgv1.SelectedRows(0).Cells("Warehouse").Value
        dlg.ShowDialog()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Return (and Escape) reload the current tab using the location search text.
    ''' </summary>
    Private Sub txtLocationFind_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
            e.Handled = True
        End If
    End Sub

    Private Sub btnGoLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
    End Sub

    ''' <summary>
    ''' Same as loadLocationsByItem, but searching on txtLocationFind with the "loc" mode.
    ''' </summary>
    Public Sub loadLocationsByLoc()
        '*********************************************************
        'Load locations by location
        '*********************************************************

        Try
            Dim ColumnsToInclude As Integer = 1
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim locsDa As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            dgv1.DataSource = locsDa.storesLocationIndexload(txtLocationFind.Text, True, txtLocationFind.Text, 1, "loc", My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to load locations search by location "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' lf is 0 while loadPlantIndex fills and selects this combobox. Without that guard, setting
    ''' the selection would re-enter loadPage and loadPlantIndex. Once loading is finished, a new
    ''' warehouse choice reloads the current tab.
    ''' </summary>
    Private Sub cmbWarehouseIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        loadPage(CType(TabControl1.SelectedItem, TabItem).Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only marks the event handled, so a cmbType change triggers no reload and does not bubble on.
    ''' </summary>
    Private Sub cmbType_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If

        e.Handled = True
    End Sub
    ''' <summary>
    ''' Fills the New tab's item number and description from the picker without reloading the grid;
    ''' btnNewLoc_Click reads these boxes.
    ''' </summary>
    Private Sub btnAddNewItemNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ******************************************************
        ' ** add a new item not previously used
        ' ******************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using dlg As New frmSelectItemIndexOEDialog
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.cancel Then
                Return
            End If
            Try
                txtNewItemLoc.Text = dlg.ItemNo
                txtNewItemLocDesc.Text = dlg.ItemDesc
            Catch ex As Exception
                Dim ErrMsg As String = Me.Title & " , Error  - unable to add item "
                ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
                Exit Try
            End Try

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Same as btnAddNewItemNew_Click, but through frmInvSearch1.
    ''' </summary>
    Private Sub btnViewAdditionalSearchNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        '*********************************************************
        'Load additional inventory search screen
        '*********************************************************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using dlg As New frmInvSearch1
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.Cancel Then
                Return
            End If
            Try
                txtNewItemLoc.Text = dlg.findItem
                txtNewItemLocDesc.Text = dlg.ItemDesc
            Catch ex As Exception
                Dim ErrMsg As String = Me.Title & " , Error  - unable to add item "
                ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
            End Try

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Fetches the plant table once, then on the first call only fills the combobox and chooses its
    ''' selection. The starting choice comes from the registry when position is -1, otherwise from
    ''' position, and a matching m_PlantID then overrides either. For example, a registry Position
    ''' of 3 and an m_PlantID found in row 1 end with index 1 selected.
    ''' </summary>
    Private Function loadPlantIndex() As Boolean
        ' *************************************************************
        ' ** Load the warehouse index
        ' ** dtCache can only be populated once
        ' *************************************************************

        Try
            If dtpltCache.Rows.Count = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' load plant using service call
                Dim obj As IPlant = DirectCast(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
                ' The copied table stays cached in dtpltCache for the lifetime of this window.
                dtpltCache = obj.loadPlantIndex(My.Settings.UserID, m_UserS).Copy

            End If

            ' On later calls the combobox already holds the list; returning here avoids duplicate
            ' names and keeps the user's current choice.
            If position = 99 Then 'has been already encoded
                Exit Function
            End If
            ' Changing the selection below raises SelectionChanged; with lf at 0 those handlers
            ' return without reloading.
            lf = 0 ' stops OnLoad event in combobox
            Dim i As Integer

            For i = 0 To dtpltCache.Rows.Count - 1
                cmbWarehouseIndex.Items.Add(dtpltCache.Rows(i)("PlantName"))
            Next

            If position = -1 Then ' has not been set yet

                Try
                    'read registry for setting  warehouse index
                    Dim warehouseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvLoc1", False)
                    If Not warehouseKey Is Nothing Then
                        Dim positionValue As Object = warehouseKey.GetValue("Position", 0)
                        warehouseKey.Close()
                        ' A stored index outside the list makes SelectedIndex throw; the empty
                        ' Catch below swallows it, and the selection stays as it was.
                        cmbWarehouseIndex.SelectedIndex = CInt(positionValue)
                    End If
                Catch ex As Exception
                End Try
            Else
                ' Lets a caller choose the starting warehouse by index before the window loads.
                cmbWarehouseIndex.SelectedIndex = position 'reset back to the original index if different plant
            End If

            If m_PlantID > 0 Then ' value was loaded in the main form and should be used in the first instance
                For i = 0 To dtpltCache.Rows.Count - 1
                    ' The first row with a matching PlantID wins.
                    If m_PlantID = dtpltCache.Rows(i)("PlantID") Then
                        cmbWarehouseIndex.SelectedIndex = i
                        Exit For
                    End If
                Next

            End If

            ' These two lines run only when the whole method succeeds: they mark the list as
            ' loaded and re-enable the selection handlers.
            position = 99 ' has been encoded 
            lf = 1

        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error - unable to load index "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Resolves the selected warehouse to a PlantID, falling back to the first cached row when
    ''' nothing is selected, and shows that warehouse's PlantType in cmbType. It then binds the grid
    ''' to that warehouse's locations. With no cached warehouses, it shows a message and makes no
    ''' service call.
    ''' </summary>
    Private Function LoadLocationsByWarehouse() As Boolean
        ' *************************************************************
        ' ** load locations
        ' ** position is the index position 
        ' *************************************************************

        Dim lnPLantID As Integer

        Try
            lnPLantID = 0
            If cmbWarehouseIndex.SelectedIndex < 0 Then
                If dtpltCache.Rows.Count > 0 Then
                    cmbWarehouseIndex.SelectedIndex = 0
                    lnPLantID = CInt(dtpltCache.Rows(0)("PlantID"))
                    cmbType.Text = dtpltCache.Rows(0)("PlantType")
                Else

                    System.Windows.Forms.MessageBox.Show("No warehouse selected", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    lblCaptionText.Text = "No warehouse selected"
                    Exit Try
                End If
            Else
                ' The combobox index is also the dtpltCache row index, because loadPlantIndex adds
                ' the names in row order.
                lnPLantID = CInt(dtpltCache.Rows(cmbWarehouseIndex.SelectedIndex)("PlantID"))
                cmbType.Text = dtpltCache.Rows(cmbWarehouseIndex.SelectedIndex)("PlantType")
            End If

            Dim locs As IInventoryForm = DirectCast(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            '199 = have stock in any location
            dgv1.DataSource = locs.loadLocations(My.Settings.UserID, m_UserS, "", 199, 1, lnPLantID, 1)
            lblCaptionText.Text = "Item - Locations: " & dgv1.Rows.Count.ToString

        Catch ex As Exception
            Dim Msg As String = Me.Title & " , Error  - unable to load warehouse locations"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Validates the warehouse, the location type, the type rule for cmbType's second entry, the
    ''' location text and the item number, in that order. It then refuses duplicates and finally
    ''' sends a one-row table to insertLoc. Each failed check shows a message and leaves through
    ''' Exit Try, so nothing is inserted.
    ''' </summary>
    Private Sub btnNewLoc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' inserts a new item-location combination

        Try
            If cmbWarehouseIndex.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Warehouse must be specified", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                lblCaptionText.Text = "Warehouse must be specified"
                Exit Try
            End If
            Dim PlantIndex As Integer = cmbWarehouseIndex.SelectedIndex

            If cmbLocationType.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Location type must be specified", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If
            Dim LocationTypeIndex As Integer = cmbLocationType.SelectedIndex

            ' When cmbType is on its second entry, only the third location type (Consignment) is
            ' accepted. The check on LocationTypeIndex always passes here, because a negative
            ' index has already been rejected above.
            If cmbType.SelectedIndex = 1 AndAlso LocationTypeIndex >= 0 Then
                If cmbLocationType.SelectedIndex <> 2 Then
                    System.Windows.Forms.MessageBox.Show("Location type must be Consignment (VMI)", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    lblCaptionText.Text = "Location type must be Consignment (VMI)"
                    Exit Try
                End If
            End If

            ' This text comes from setText (the selected grid row) or from the user typing it.
            If txtNewLocation.Text = "" Then
                System.Windows.Forms.MessageBox.Show("An item-location must be loaded.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                lblCaptionText.Text = "An item-location must be loaded."
                Exit Try
            End If

            If txtNewItemLoc.Text = "" Then
                System.Windows.Forms.MessageBox.Show("Item Number must be selected.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                lblCaptionText.Text = "Item Number must be selected."
                Exit Try
            End If

            '''''''''''''''''''''''''''
            ' Check if item-location is already present
            '''''''''''''''''''''''''''
            ' Load the table with result
            Dim tstocks As New DataTable
            Dim locsDa As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            tstocks = locsDa.verifyStoreLocation(txtNewItemLoc.Text, txtNewLocation.Text, My.Settings.UserID, m_UserS).Copy
            ' Any row returned means the item is already assigned to this location.
            If tstocks.Rows.Count > 0 Then
                System.Windows.Forms.MessageBox.Show("The item-location is already loaded.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                lblCaptionText.Text = "The item-location is already loaded."
                Exit Try
            End If

            ' Create a temporary table for insert
            Dim dtaddstock As New DataTable
            dtaddstock.Columns.Add("ItemNumber", GetType(String))
            dtaddstock.Columns.Add("Description", GetType(String))
            dtaddstock.Columns.Add("Warehouse", GetType(String))
            dtaddstock.Columns.Add("Location", GetType(String))
            dtaddstock.Columns.Add("CreditQty", GetType(String))
            dtaddstock.Columns.Add("UnitValue", GetType(String))
            dtaddstock.Columns.Add("StoreID", GetType(Integer))
            dtaddstock.Columns.Add("LocationTypeID", GetType(Integer))

            ' Hidden mapping keeps these two ID columns out of the table's XML form, while they
            ' stay readable in code.
            dtaddstock.Columns("StoreID").ColumnMapping = MappingType.Hidden
            dtaddstock.Columns("LocationTypeID").ColumnMapping = MappingType.Hidden

            ' Define the row
            Dim drv As DataRow
            drv = dtaddstock.NewRow

            ' PlantIndex equals the dtpltCache row index, as in LoadLocationsByWarehouse.
            drv("StoreID") = dtpltCache.Rows(PlantIndex)("PlantID")
            drv("ItemNumber") = txtNewItemLoc.Text
            drv("Location") = txtNewLocation.Text
            ' For example, Consignment at index 2 is stored as LocationTypeID 3.
            drv("LocationTypeID") = cmbLocationType.SelectedIndex + 1 ' Base 0 to Base 1
            drv("CreditQty") = 0
            drv("UnitValue") = 0
            ' Description and Warehouse are left null. AcceptChanges marks the row Unchanged, so
            ' the receiving side must read the rows whatever their row state.
            dtaddstock.Rows.InsertAt(drv, 0)
            dtaddstock.AcceptChanges()

            Dim locsInsert As IStores = DirectCast(Activator.GetObject(GetType(IStores), locationURI), IStores)
            locsInsert.insertLoc(dtaddstock, 0, My.Settings.UserID, m_UserS)
            lblCaptionText.Text = "Saved"

        Catch ex As Exception
            Dim ErrMsg As String = Me.Title & " , Error  - unable to insert new location "
            ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Saves the warehouse choice whenever the window unloads.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes the combobox index (-1 if nothing is selected) as Position under the current user's
    ''' key, creating the key path under Software if it does not exist yet. Any error is ignored, so
    ''' a failure only means the next load starts from a default selection.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvLoc1", True)
            If key IsNot Nothing Then
                key.SetValue("Position", cmbWarehouseIndex.SelectedIndex)
                key.Close()
            Else
                Dim key1 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key2 As Microsoft.Win32.RegistryKey = key1.CreateSubKey("Beltevex")
                key = key2.CreateSubKey("InvLoc1")
                key.SetValue("Position", cmbWarehouseIndex.SelectedIndex)
                key.Close()
                key2.Close()
                key1.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
