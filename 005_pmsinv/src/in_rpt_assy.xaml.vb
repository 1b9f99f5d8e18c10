' Shows inventory assembly items for a chosen category in an index grid, and lets the user view,
' print, export and edit the bill of material (child items) of the selected assembly. On load it
' fills the category list from a local XML cache, or from the remote administration service if
' that fails. It then loads the index through the remote reports service and the selected
' assembly's children through the remote BOM service, all reached at the single address in
' locationURI. Selecting, stepping or jumping in the index grid reloads the child grid. Adding,
' removing or re-quantifying a child calls the BOM service first and then patches the local
' dtChild table, so AssyValue can recompute the cost total without a reload. Both print routines
' page through rows with the shared counters lp and pc, which are reset before each print job.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports rem_gen
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports SharedFunctions.WholeNumber
Imports pmsPrintFunctions.ExcelPrintData
Imports System.IO

Imports System.Net.Mail
Imports System.Web

Public Partial Class in_rpt_assy
    Inherits Page
    ''' <summary>
    ''' Passed along with My.Settings.UserID to every remote call on the page, so it has to be
    ''' assigned before the page loads; Page_Loaded already sends it.
    ''' </summary>
    Private m_UserS As String = Nothing
    Public WriteOnly Property UserS() As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' lf starts at 0, which makes loadIndex and cmbCategory_SelectionChanged return at once until
    ''' Page_Loaded sets it to 1. dtIndex holds the assembly index bound to dgvIndex and dtChild the
    ''' children bound to dgvItems; both are replaced wholesale by copies of service results.
    ''' </summary>
    Dim lf As Integer, dtIndex As New DataTable, dtChild As New DataTable
    ''' <summary>
    ''' Table 0 lists item types in the same order as the items added to cmbCategory, so a combo
    ''' index doubles as a row index into it.
    ''' </summary>
    Public dsAttributesCache As New DataSet
    ''' <summary>
    ''' Shared by both print routines: lp is the next data row to print and pc the last page number
    ''' drawn; both carry over between PrintPage events of one job.
    ''' </summary>
    Dim lp, pc As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString() + "://" + My.Settings.ConnectServer.ToString() + ":" + My.Settings.ConnectPort.ToString() + "/SrvMgr"

    ''' <summary>
    ''' Order matters: categories must be in the combo before loadIndex reads it, the grid is styled
    ''' before data is bound, lf is raised before loadIndex because it returns while lf is 0, and
    ''' getchildItems reads the selection of the freshly bound index.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        loadAttributes()
        lf = 1
        dgvIndex_Style()
        loadIndex()
        IndexCaptionText()
        getchildItems()
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim msg As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens frmAdmin modally and disposes it afterwards; the dialog result does not change
    ''' anything on this page.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myform As New frmAdmin
        Dim frmres As System.Windows.Forms.DialogResult
        frmres = myform.ShowDialog()
        If frmres = Windows.Forms.DialogResult.OK Then
        End If
        myform.Dispose()
    End Sub
    ''' <summary>
    ''' Returns to the previous page when the journal has one, otherwise navigates to HomePage.xaml,
    ''' so the page can always be left; btnOK_Click repeats the same logic.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim myNav As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                myNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shuts down the whole application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myform As New frmAbout
        myform.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' manualURL must hold an absolute URI; a relative or malformed value makes the Uri constructor
    ''' throw, which is reported through ErrorMsgWrite.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim myNav As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            myNav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim myNav As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                myNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdprint()
    End Sub
    Private Sub stdprint()
        standardPrint(False)
    End Sub
    ''' <summary>
    ''' A new PrintDocument is built per call, so the PrintPage handler is attached exactly once per
    ''' job. lp and pc are reset only when the user confirms the dialog, just before Print starts
    ''' raising PrintPage events.
    ''' </summary>
    Private Sub standardPrint(ByVal landscape As Boolean)
        Dim pd As New PrintDocument
        pd.DefaultPageSettings.Landscape = landscape
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf reserv_PrintPage
        Dim printDlg As New System.Windows.Forms.PrintDialog
        printDlg.Document = pd
        Dim result As System.Windows.Forms.DialogResult = printDlg.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            lp = 0 : pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Called once per page by PrintDocument. Draws the header, the column names and as many
    ''' dtIndex rows as fit, starting at row lp, and sets HasMorePages while rows remain so the
    ''' framework calls it again for the next page.
    ''' </summary>
    Private Sub reserv_PrintPage(ByVal sender As System.Object, ByVal e As PrintPageEventArgs)
        Try
            Dim titlefont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim subtitlefont As New System.Drawing.Font("Arial", 10)
            Dim printfont As New System.Drawing.Font("Arial", 7)
            Dim leftmargin As Single = e.MarginBounds.Left
            Dim topmargin As Single = e.MarginBounds.Top
            Dim printFontH As Single = printfont.GetHeight(e.Graphics)
            Dim printSubFontH As Single = subtitlefont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, titlefont, System.Drawing.Brushes.Black, leftmargin, topmargin)
            ' The vertical cursor advances by the subtitle or body font height after each header
            ' line, leaving a blank band under the account name.
            topmargin = topmargin + printSubFontH : topmargin = topmargin + printSubFontH
            e.Graphics.DrawString("Inventory Reports - Assembly Items ", printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + printSubFontH
            topmargin = topmargin + printFontH
            e.Graphics.DrawString("Filtered by Category : " + cmbCategory.Text, printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + printSubFontH
            Dim LeftPt As New System.Drawing.Point(e.MarginBounds.Left, topmargin)
            Dim RightPt As New System.Drawing.Point(e.MarginBounds.Right, topmargin)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, LeftPt, RightPt)
            topmargin = topmargin + printFontH

            ' Width is split evenly among columns whose ColumnMapping is not Hidden; hidden
            ' columns are skipped in the header and the rows alike. E.g. a 650-unit margin width
            ' and 4 visible columns give 162.5, which assignment to Integer rounds to even, 162.
            Dim colwidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            Dim cnt As Integer : Dim visiblecols As Integer
            Dim copycols As Integer = 0
            For cnt = 0 To dtIndex.Columns.Count - 1
                If dtIndex.Columns(cnt).ColumnMapping <> MappingType.Hidden Then copycols += 1
            Next
            colwidth = colwidth / copycols
            For cnt = 0 To dtIndex.Columns.Count - 1
                If dtIndex.Columns(cnt).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtIndex.Columns(cnt).ColumnName.ToString(), printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                    leftmargin = leftmargin + colwidth
                End If
            Next
            topmargin = topmargin + printSubFontH : leftmargin = e.MarginBounds.Left
            ' Each data row takes two body-font heights, and 25 units are kept free above the
            ' bottom margin for the footer. E.g. bottom 1050, cursor at 200 and font height 11
            ' give 825 / 22 = 37.5, which CInt rounds to 38 rows.
            Dim linesperpage As Single = CInt((e.MarginBounds.Bottom - 25 - topmargin) / (printFontH + printFontH))
            Dim strFormat As New System.Drawing.StringFormat
            Dim lineCtr As Integer = 0 'Counts the lines per page.
            ' lp is a field, so the next PrintPage call resumes at the first row this page did not
            ' reach.
            While lineCtr < linesperpage 'Print until the lines per page are reached.
                If lp = dtIndex.Rows.Count Then 'All data rows have been printed.
                    Exit While
                End If
                For cnt = 0 To dtIndex.Columns.Count - 1
                    If dtIndex.Columns(cnt).ColumnMapping <> MappingType.Hidden Then
                        ' Each cell is laid out in a box one column wide and one line high, so a
                        ' long value stays inside its column.
                        Dim rectPrintRect As New System.Drawing.RectangleF(leftmargin, topmargin, colwidth, printFontH)
                        ' The ellipsis applies to every column except the table's last one; the
                        ' test uses the column index in dtIndex, not the count of visible columns.
                        If cnt < dtIndex.Columns.Count - 1 Then
                            strFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            strFormat.Trimming = System.Drawing.StringTrimming.None
                        End If
                        e.Graphics.DrawString(dtIndex.Rows(lp)(cnt).ToString(), printfont, System.Drawing.Brushes.Black, rectPrintRect, strFormat)
                        leftmargin = leftmargin + colwidth
                    End If
                Next

                ' Advances two font heights per row, matching the divisor used for linesperpage,
                ' and returns x to the left margin for the next row.
                topmargin = topmargin + printFontH : topmargin = topmargin + printFontH : leftmargin = e.MarginBounds.Left
                lineCtr = lineCtr + 1 : lp = lp + 1
            End While
            ' HasMorePages is what makes PrintDocument raise PrintPage again; once lp reaches the
            ' row count the job ends.
            If lp < dtIndex.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin and the page number and print
            ' stamp are drawn on the margin line, inside the space linesperpage keeps free.
            Dim BottomLeftPt As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim BottomRightPt As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, BottomLeftPt, BottomRightPt)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString(), printfont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, printfont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            titlefont.Dispose()
            subtitlefont.Dispose()
            printfont.Dispose()
            strFormat.Dispose()

        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Passes the whole dtIndex table to ExcelPrintData.CopyToExcel.
    ''' </summary>
    Private Sub stdexcel()
        Dim pms As New pmsPrintFunctions.ExcelPrintData
        pms.CopyToExcel(dtIndex, "")
    End Sub
    ''' <summary>
    ''' Categories come from inv_attributes.xml in the application folder when it exists; if it is
    ''' missing or cannot be read, they are fetched from the server, which also rewrites the file.
    ''' Items are appended in table-0 row order, which loadIndex relies on to map SelectedIndex to
    ''' ItemTypeID.
    ''' </summary>
    Private Sub loadAttributes()
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Clear empties the rows and Tables.Clear removes the tables themselves, so ReadXml starts
        ' from an empty schema.
        dsAttributesCache.Clear()
        dsAttributesCache.Tables.Clear()
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\inv_attributes.xml") = True Then
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml")
            Else
                getItemValueRangesDB()
            End If
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to read attributes file  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            getItemValueRangesDB()
        End Try
        Dim row As DataRow
        ' When both the file and the server fail there is no table, and the combo stays empty.
        If dsAttributesCache.Tables.Count = 0 Then Exit Sub
        For Each row In dsAttributesCache.Tables(0).Rows
            cmbCategory.Items.Add(row("ItemType"))
        Next
    End Sub
    ''' <summary>
    ''' Replaces dsAttributesCache with a copy of the service result and caches it together with its
    ''' schema, so later ReadXml calls restore column types as well as values.
    ''' </summary>
    Private Sub getItemValueRangesDB()
        Try
            dsAttributesCache.Clear()
            ' Activator.GetObject only creates a remoting proxy; the network call happens at
            ' loadItemTypeClass.
            Dim InvAdm As Iadministration = Activator.GetObject(GetType(rem_gen.Iadministration), locationURI)
            dsAttributesCache = InvAdm.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            Try
                ' A failure writing the cache is reported on its own and does not discard the data
                ' already loaded.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim msg As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim msg As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The index grid is read-only, selects whole rows and generates its columns from dtIndex, so
    ''' its columns follow whatever the reports service returns.
    ''' </summary>
    Private Sub dgvIndex_Style()
        With dgvIndex
            .EditMode = DataGridViewEditMode.EditOnEnter
            .TopLeftHeaderCell.Value = "Index"
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With
    End Sub
    ''' <summary>
    ''' Returns without change when lf is 0, or when Show All is off and no category is chosen,
    ''' leaving the previous index in place.
    ''' </summary>
    Private Sub loadIndex()
        If lf = 0 Then Exit Sub
        Try
            Dim iCat As Integer = 0
            If chkShowAll.IsChecked <> True Then
                If cmbCategory.SelectedIndex < 0 Then Exit Sub
                ' The combo's SelectedIndex is used as the row index into table 0 of the
                ' attributes cache, matching the order in which loadAttributes added the items.
                iCat = dsAttributesCache.Tables(0).Rows(cmbCategory.SelectedIndex)("ItemTypeID")
            End If
            ' Show All sends 0 in place of a category ID in the assyIndex call; the row lookup
            ' above is skipped then.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim pmsRemoting As IinvReports = Activator.GetObject(GetType(IinvReports), locationURI)
            ' The bound table is emptied before the remote call, so if assyIndex fails the grid
            ' keeps showing the emptied table.
            dtIndex.Clear()
            dtIndex = pmsRemoting.assyIndex(iCat, 0, My.Settings.UserID, m_UserS).Copy
            ' AcceptChanges marks the fresh copy as unchanged before it is bound.
            dtIndex.AcceptChanges()
            dgvIndex.DataSource = dtIndex
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Toggling Show All reloads the index, then the caption and the children of whatever row is
    ''' selected after rebinding.
    ''' </summary>
    Private Sub chkShowAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        loadIndex()
        IndexCaptionText()
        getchildItems()
    End Sub
    ''' <summary>
    ''' Ignored until Page_Loaded sets lf; afterwards a new category reloads the index, the caption
    ''' and the children of the selected row.
    ''' </summary>
    Private Sub cmbCategory_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        loadIndex()
        IndexCaptionText()
        getchildItems()
    End Sub
    ''' <summary>
    ''' A click anywhere in the index grid refreshes the row caption and reloads the children of the
    ''' selected assembly.
    ''' </summary>
    Private Sub dgAssyItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvIndex.Click
        IndexCaptionText()
        getchildItems()
    End Sub
    ''' <summary>
    ''' Shows the 1-based position of the first selected row; with no selection idxSel stays -1, so
    ''' the text reads Row 0 of N and the row box shows 0.
    ''' </summary>
    Private Sub IndexCaptionText()
        Dim idxSel As Integer = -1
        If dgvIndex.SelectedRows.Count > 0 Then
            idxSel = dgvIndex.SelectedRows.Item(0).Index
        End If
        lblRow.Text = "Row " + (idxSel + 1).ToString + " of " + dgvIndex.Rows.Count.ToString
        txtCurrentRow.Text = (idxSel + 1).ToString
    End Sub
    ''' <summary>
    ''' Jumps to a 1-based row number typed by the user; text that valid rejects or a number past
    ''' the last row is ignored. E.g. 5 scrolls row index 4 to the top and makes it current.
    ''' Children are not reloaded here.
    ''' </summary>
    Private Sub btnGetRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If valid(txtCurrentRow.Text) = False Then Exit Sub
        Dim itm As Integer = txtCurrentRow.Text
        If itm > dgvIndex.Rows.Count Then Exit Sub
        dgvIndex.FirstDisplayedScrollingRowIndex = itm - 1
        dgvIndex.CurrentCell = dgvIndex.Rows(itm - 1).Cells(0)
        IndexCaptionText()
    End Sub
    ''' <summary>
    ''' Moves one row up from the current cell; the bound check uses the selected row, so at the
    ''' first row nothing happens. The children of the new row are reloaded.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvIndex.SelectedRows.Count > 0 Then
            If dgvIndex.SelectedRows.Item(0).Index <= 0 Then Exit Sub
            dgvIndex.CurrentCell = dgvIndex.Rows(dgvIndex.CurrentCell.RowIndex - 1).Cells(0)
            IndexCaptionText()
            getchildItems()
        End If
    End Sub
    ''' <summary>
    ''' Moves one row down; at the last row, Rows.Count - 1, nothing happens, otherwise the caption
    ''' and the children follow the new row.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvIndex.SelectedRows.Count > 0 Then
            If dgvIndex.SelectedRows.Item(0).Index >= dgvIndex.Rows.Count - 1 Then Exit Sub
            dgvIndex.CurrentCell = dgvIndex.Rows(dgvIndex.CurrentCell.RowIndex + 1).Cells(0)
            IndexCaptionText()
            getchildItems()
        End If
    End Sub
    ''' <summary>
    ''' Loads the bill of material of the selected index row from the BOM service into dtChild and
    ''' binds it to dgvItems; with no selection it empties dtChild and only refreshes the labels.
    ''' The label is reset first, so a failed load shows no stale assembly number.
    ''' </summary>
    Private Sub getchildItems()
        Try
            txtSelectedAssy.Text = "Assembly: "
            If dgvIndex.SelectedRows.Count = 0 Then
                dtChild.Clear()
                AssyValue()
                Exit Sub
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim pmsRemoting As Ibom = Activator.GetObject(GetType(rem_gen.Ibom), locationURI)
            ' The selected row's ItemNumber cell is sent as the parent item, and the returned
            ' table is copied before it is kept.
            dtChild = pmsRemoting.loadChildItems(dgvIndex.SelectedRows(0).Cells("ItemNumber").Value, 1, My.Settings.UserID, m_UserS).Copy
            txtSelectedAssy.Text = "Assembly: " + dgvIndex.SelectedRows(0).Cells("ItemNumber").Value
            ' Columns are built only on the first load; AutoGenerateColumns is off, so only these
            ' eight columns show and later loads just rebind. Qty is the only editable column, and
            ' the names ChildItem and Qty are looked up by the handlers below.
            If dgvItems.Columns.Count = 0 Then
                With dgvItems
                    .EditMode = DataGridViewEditMode.EditOnEnter
                    .BorderStyle = Windows.Forms.BorderStyle.None
                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    .AllowUserToAddRows = False
                    .ScrollBars = System.Windows.Forms.ScrollBars.Both
                    .AllowUserToDeleteRows = False
                    .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
                    .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
                    .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                    .BackgroundColor = System.Drawing.SystemColors.Window
                    .ForeColor = System.Drawing.Color.Black
                    .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                    .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                    .AutoGenerateColumns = False
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .ReadOnly = False
                    .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                    .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                    .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                    .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                    .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                    Dim Column4 As New DataGridViewTextBoxColumn
                    Column4.DataPropertyName = "Category"
                    Column4.HeaderText = "Category"
                    Column4.ReadOnly = True
                    .Columns.Add(Column4)

                    Dim Column6 As New DataGridViewTextBoxColumn
                    Column6.DataPropertyName = "ChildItem"
                    Column6.HeaderText = "ChildItem"
                    Column6.Name = "ChildItem"
                    Column6.ReadOnly = True
                    .Columns.Add(Column6)

                    Dim Column1 As New DataGridViewTextBoxColumn
                    Column1.DataPropertyName = "Description"
                    Column1.HeaderText = "Description"
                    ' FillWeight sets relative width under Fill sizing: Description gets 200, Qty
                    ' 50 and the other columns the default 100.
                    Column1.FillWeight = 200
                    Column1.ReadOnly = True
                    .Columns.Add(Column1)

                    Dim Column5 As New DataGridViewTextBoxColumn
                    Column5.DataPropertyName = "Qty"
                    Column5.HeaderText = "Qty"
                    Column5.FillWeight = 50
                    Column5.Name = "Qty"
                    Column5.ReadOnly = False
                    .Columns.Add(Column5)

                    Dim Column7 As New DataGridViewTextBoxColumn
                    Column7.DataPropertyName = "Bom"
                    Column7.HeaderText = "Bill of Material"
                    Column7.ReadOnly = True
                    .Columns.Add(Column7)

                    Dim Column2 As New DataGridViewTextBoxColumn
                    Column2.DataPropertyName = "Material"
                    Column2.HeaderText = "Material"
                    Column2.ReadOnly = True
                    .Columns.Add(Column2)

                    Dim Column3 As New DataGridViewTextBoxColumn
                    Column3.DataPropertyName = "BuildBuy"
                    Column3.HeaderText = "BuildBuy"
                    Column3.ReadOnly = True
                    .Columns.Add(Column3)
                    Dim column8 As New DataGridViewTextBoxColumn
                    column8.DataPropertyName = "UnitValue"
                    column8.HeaderText = "Unit Value"
                    ' N2 shows two decimals, matching the rounding AssyValue writes back into
                    ' dtChild.
                    column8.DefaultCellStyle.Format = "N2"
                    column8.ReadOnly = True
                    .Columns.Add(column8)
                End With
            End If
            dgvItems.DataSource = dtChild
            AssyValue()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to load assy "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Scrolls the child grid so the typed 1-based row is at the top; unlike btnGetRow_Click it
    ''' does not change the current row, so AssyValue still reports the selected one.
    ''' </summary>
    Private Sub btnGetRowItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If valid(txtCurrentRowItems.Text) = False Then Exit Sub
        Dim itm As Integer = txtCurrentRowItems.Text
        If itm > dgvItems.Rows.Count Then Exit Sub
        dgvItems.FirstDisplayedScrollingRowIndex = itm - 1
        AssyValue()
    End Sub
    Private Sub btnPreviousItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvItems.SelectedRows.Count > 0 Then
            If dgvItems.SelectedRows.Item(0).Index <= 0 Then Exit Sub
            dgvItems.CurrentCell = dgvItems.Rows(dgvItems.CurrentCell.RowIndex - 1).Cells(0)
            AssyValue()
        End If
    End Sub
    Private Sub btnNextItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvItems.SelectedRows.Count > 0 Then
            If dgvItems.SelectedRows.Item(0).Index >= dgvItems.Rows.Count - 1 Then Exit Sub
            dgvItems.CurrentCell = dgvItems.Rows(dgvItems.CurrentCell.RowIndex + 1).Cells(0)
            AssyValue()
        End If
    End Sub
    ''' <summary>
    ''' Rounds each child's UnitValue to two decimals in dtChild itself and sums Qty times the
    ''' rounded value for the cost caption. Decimal.Round rounds halves to even: Qty 3 and UnitValue
    ''' 2.345 store 2.34 and add 7.02. It runs after every change to dtChild or to the child
    ''' selection, to refresh these labels.
    ''' </summary>
    Private Function AssyValue() As Decimal
        Dim cnt As Integer = 0
        Dim idxSel As Integer = -1
        Dim total As Decimal = 0
        For cnt = 0 To dtChild.Rows.Count - 1
            dtChild.Rows(cnt).Item("UnitValue") = Decimal.Round(dtChild.Rows(cnt).Item("UnitValue"), 2)
            total = total + (dtChild.Rows(cnt).Item("Qty") * dtChild.Rows(cnt).Item("UnitValue"))
        Next
        If dgvItems.SelectedRows.Count > 0 Then
            idxSel = dgvItems.SelectedRows.Item(0).Index
        End If
        ' With no selected child idxSel stays -1, so the caption reads Row 0 of N.
        lblChildItemsIndex.Text = "Row " + (idxSel + 1).ToString + " of " + dtChild.Rows.Count.ToString
        txtCaptionText.Text = "Child Items Cost (Average Inventory): " + My.Settings.CurrencySymbol + " " + total.ToString("N2")
        txtCurrentRowItems.Text = (idxSel + 1).ToString
    End Function
    ''' <summary>
    ''' Opens the item picker for the selected assembly and, when it is confirmed and not cancelled,
    ''' links the chosen item as a child through loadChild. The Using block disposes the dialog on
    ''' every exit path, the early Exit Sub calls included.
    ''' </summary>
    Private Sub btnAddChildItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using myform As New frmSelectItemIndexDialogBM
        If dgvIndex.SelectedRows.Count = 0 Then Exit Sub
        myform.ParentChildItem = dgvIndex.SelectedRows(0).Cells("ItemNumber").Value
        myform.ParentChildIndex = False
        myform.UserID = My.Settings.UserID
        myform.UserS = m_UserS
        myform.LevelsID = 0
        Dim frmres As System.Windows.Forms.DialogResult
        frmres = myform.ShowDialog()
        If frmres = Windows.Forms.DialogResult.OK Then
            If myform.cancel = True Then Exit Sub
            loadChild(myform.ItemNo, myform.ItemDesc, dgvIndex.SelectedRows(0).Cells("ItemNumber").Value, myform.ProcessID)
        End If
        End Using
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Rejects an item already listed in dtChild's ChildItem column, compared case-sensitively with
    ''' String.Compare, before any remote call. On success the server link is created with quantity
    ''' 1, and a matching row goes to the top of dtChild so the grid and total update without a
    ''' reload; its other columns stay blank and UnitValue 0 until the next getchildItems.
    ''' </summary>
    Private Sub loadChild(ByVal ItemNo As String, ByVal ItemDesc As String, ByVal ParentItem As String, ByVal ProcessID As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If dgvIndex.SelectedRows.Count = 0 Then Exit Sub
        Dim i As Integer = 0
        For i = 0 To dtChild.Rows.Count - 1
            If String.Compare(ItemNo, dtChild.Rows(i).Item("ChildItem")) = 0 Then
                System.Windows.Forms.MessageBox.Show("Child item assigned!", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If
        Next
        Try
            Dim pmsRemoting As Ibom = Activator.GetObject(GetType(rem_gen.Ibom), locationURI)
            ' The server insert comes first, so a failure leaves dtChild unchanged.
            pmsRemoting.pcInsert(ParentItem, ItemNo, 1, My.Settings.UserID, m_UserS)
            Dim row As DataRow = dtChild.NewRow
            row("ChildItem") = ItemNo
            row("Description") = ItemDesc
            row("Material") = ""
            row("Category") = ""
            row("BuildBuy") = ""
            row("Bom") = ""
            row("Qty") = 1
            row("UnitValue") = 0.0
            dtChild.Rows.InsertAt(row, 0)
            ' AcceptChanges keeps the new row from counting as a pending addition.
            dtChild.AcceptChanges()
            AssyValue()
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to assign an child item "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Exit Sub
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Needs both an assembly and a child selected, and the user's OK. The server link is deleted
    ''' before the grid row is removed, so if pcDelete fails the row stays visible.
    ''' </summary>
    Private Sub btnRemoveChildItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If dgvIndex.SelectedRows.Count = 0 Then Exit Sub
        If dgvItems.SelectedRows.Count = 0 Then Exit Sub
        Dim msgres As String = CInt(System.Windows.Forms.MessageBox.Show("Remove child item?", Me.Title, Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question))
        If msgres = System.Windows.Forms.DialogResult.OK Then
            Try
                Dim pmsRemoting As Ibom = Activator.GetObject(GetType(rem_gen.Ibom), locationURI)
                pmsRemoting.pcDelete(dgvIndex.SelectedRows(0).Cells("ItemNumber").Value, dgvItems.SelectedRows(0).Cells("ChildItem").Value, My.Settings.UserID, m_UserS)
                ' Removing the bound grid row deletes the underlying dtChild row; AcceptChanges
                ' then drops it for good, so AssyValue no longer counts it.
                dgvItems.Rows.RemoveAt(dgvItems.SelectedRows(0).Index)
                dtChild.AcceptChanges()
                AssyValue()
            Catch ex As Exception
                Dim msg As String = Me.Title + " , Error - unable to remove the Item from the BOM "
                ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
                Exit Sub
            End Try
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Raised when a grid edit cannot be written to dtChild, such as text that does not convert to
    ''' the column's type; the cell is flagged and the user is told.
    ''' </summary>
    Private Sub dgvItems_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvItems.DataError
        dgvItems.CurrentCell.ErrorText = "Input Error"
        System.Windows.Forms.MessageBox.Show("Data entry error ", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Saves the Qty of the selected child row to the server. The value must pass valid, and the
    ''' message calls for a whole number. After the update the cell's ErrorText ends empty, clearing
    ''' the not saved mark from dgvItems_CellValidating, and AcceptChanges commits the edit in
    ''' dtChild before the total is recomputed.
    ''' </summary>
    Private Sub btnChildQtyChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If dtChild.Rows.Count = 0 Then Exit Sub
        If dgvIndex.SelectedRows.Count = 0 Then Exit Sub
        Dim row As DataGridViewRow
        row = dgvItems.SelectedRows(0)
        If valid(row.Cells("Qty").Value) = False Then
            System.Windows.Forms.MessageBox.Show("Qty relationship must be a whole number", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Dim pmsRemoting As Ibom = Activator.GetObject(GetType(rem_gen.Ibom), locationURI)
            pmsRemoting.pcQtyUpdate(dgvIndex.SelectedRows(0).Cells("ItemNumber").Value, row.Cells("ChildItem").Value, row.Cells("Qty").Value, My.Settings.UserID, m_UserS)
            dgvItems.CurrentCell.ErrorText = "-"
            dgvItems.CurrentCell.ErrorText = ""
            dtChild.AcceptChanges()
            AssyValue()
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to update child qty  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Exit Sub
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Only marks the Qty cell and never cancels the edit: a non-integer or negative value gets Qty
    ''' must be a number, any other value not saved, which stays until btnChildQtyChange_Click sends
    ''' it. E.g. 0 and 12 pass; -1 and 2.5 are flagged.
    ''' </summary>
    Private Sub dgvItems_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvItems.CellValidating
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If dgvItems.Columns(e.ColumnIndex).Name = "Qty" Then
            Dim temp As Integer = 0
            If Integer.TryParse(e.FormattedValue.ToString(), temp) = False OrElse temp < 0 Then
                dgvItems.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvItems.CurrentCell.ErrorText = "not saved"
            End If
        End If
    End Sub
    Private Sub btnPrintItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AssemblyStatus()
    End Sub
    ''' <summary>
    ''' Same paging scheme as standardPrint, but always landscape and drawing dtChild through
    ''' assyS_PrintPage; lp and pc are reset so a previous job's position does not carry over.
    ''' </summary>
    Private Sub AssemblyStatus()
        Dim pd As New PrintDocument
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = "Assembly Items"
        AddHandler pd.PrintPage, AddressOf assyS_PrintPage
        Dim printDlg As New System.Windows.Forms.PrintDialog
        printDlg.Document = pd
        Dim result As System.Windows.Forms.DialogResult = printDlg.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            lp = 0 : pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Prints the children of the selected index row, resuming at row lp of dtChild. With no
    ''' selected assembly it returns before drawing, so the job ends with one blank page. Unlike
    ''' reserv_PrintPage, cells are drawn at a point without a bounding box, so long values are not
    ''' limited to the column width.
    ''' </summary>
    Private Sub assyS_PrintPage(ByVal sender As System.Object, ByVal e As PrintPageEventArgs)
        Try
            If dgvIndex.SelectedRows.Count = 0 Then Exit Sub
            Dim titlefont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim subtitlefont As New System.Drawing.Font("Arial", 10)
            Dim printfont As New System.Drawing.Font("Arial", 7)
            Dim leftmargin As Single = e.MarginBounds.Left
            Dim topmargin As Single = e.MarginBounds.Top
            Dim printFontH As Single = printfont.GetHeight(e.Graphics)
            Dim printSubFontH As Single = subtitlefont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, titlefont, System.Drawing.Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + printSubFontH : topmargin = topmargin + printSubFontH
            e.Graphics.DrawString("Item Assembly", subtitlefont, System.Drawing.Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + printSubFontH
            topmargin = topmargin + printFontH
            ' The header reads the ItemNumber and ItemDesc cells of the selected index row, so
            ' dtIndex must contain both columns.
            e.Graphics.DrawString("Assembly No: " + dgvIndex.SelectedRows(0).Cells("ItemNumber").Value + " - " + dgvIndex.SelectedRows(0).Cells("ItemDesc").Value, printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + printSubFontH
            Dim LeftPt As New System.Drawing.Point(e.MarginBounds.Left, topmargin)
            Dim RightPt As New System.Drawing.Point(e.MarginBounds.Right, topmargin)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, LeftPt, RightPt)
            topmargin = topmargin + printFontH
            Dim colwidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            Dim cnt As Integer : Dim visiblecols As Integer
            Dim copycols As Integer = 0
            For cnt = 0 To dtChild.Columns.Count - 1
                If dtChild.Columns(cnt).ColumnMapping <> MappingType.Hidden Then copycols += 1
            Next
            ' Same even split as in reserv_PrintPage, counting every non-hidden column of dtChild,
            ' including any the child grid does not show.
            colwidth = colwidth / copycols
            For cnt = 0 To dtChild.Columns.Count - 1
                If dtChild.Columns(cnt).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtChild.Columns(cnt).ColumnName.ToString(), printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                    leftmargin = leftmargin + colwidth
                End If
            Next
            topmargin = topmargin + printSubFontH : leftmargin = e.MarginBounds.Left
            Dim linesperpage As Single = CInt((e.MarginBounds.Bottom - 25 - topmargin) / (printFontH + printFontH))
            Dim lineCtr As Integer = 0 'Counts the lines per page.
            While lineCtr < linesperpage 'Print until the lines per page are reached.
                If lp = dtChild.Rows.Count Then 'All data rows have been printed.
                    Exit While
                End If
                For cnt = 0 To dtChild.Columns.Count - 1
                    If dtChild.Columns(cnt).ColumnMapping <> MappingType.Hidden Then
                        e.Graphics.DrawString(dtChild.Rows(lp)(cnt).ToString(), printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                        leftmargin = leftmargin + colwidth
                    End If
                Next
                topmargin = topmargin + printFontH : topmargin = topmargin + printFontH : leftmargin = e.MarginBounds.Left
                lineCtr = lineCtr + 1 : lp = lp + 1
            End While
            If lp < dtChild.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim BottomLeftPt As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim BottomRightPt As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, BottomLeftPt, BottomRightPt)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString(), printfont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, printfont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            titlefont.Dispose()
            subtitlefont.Dispose()
            printfont.Dispose()

        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the whole dtChild table to CopyToExcel, not only the columns the child grid displays.
    ''' </summary>
    Private Sub btnExcelItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim pms As New pmsPrintFunctions.ExcelPrintData
        pms.CopyToExcel(dtChild, "")
    End Sub
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub
End Class
