' Shows inventory cost rows in a Windows Forms DataGridView on a WPF page, filtered by item
' category or by bill-of-material level depending on the selected tab, and lets the user edit,
' delete, add, print or export them. Filter choices come from an attribute DataSet that
' loadValueRanges reads from a local XML file or, failing that, from the remote administration
' service. loadFilter fills the combo from that cache, and loadPage maps the chosen index back to
' an ID for loadDetails, which fetches rows from the remote inventory service. The lf flag must be
' 1 before the selection handlers reload anything, and loadFilter holds it at 0 while it refills
' the combo. Saves and deletes act on the first selected grid row.
Imports rem_gen
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Drawing
Imports System.Drawing.Printing
Imports pmsPrintFunctions
Imports SharedFunctions

Public Class inv_rpt_bc_page
Inherits Page

    ''' <summary>
    ''' Passed with My.Settings.UserID to every remote call on this page; it is set from outside
    ''' through the write-only UserS property.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)

            m_UserS = value

        End Set
    End Property

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Reload gate: 0 makes the tab, combo and loadDetails handlers return at once. It stays 0 if
    ''' the attribute load fails in Page_Loaded, so the page then never queries cost rows.
    ''' </summary>
    Private lf As Integer = 0

    ''' <summary>
    ''' Index of the next grid row to print; it carries over between PrintPage calls so each page
    ''' continues where the last one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Running page number for the footer; printGrid resets it together with lp before each print
    ''' job.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Table 0 holds item types (ItemType, ItemTypeID) and table 6 holds BOM levels (Levels,
    ''' LevelsID), as read by loadFilter and loadPage.
    ''' </summary>
    Dim dsAttributesCache As New DataSet  'caches item attributes for duration of visit to page

    Private Sub Page_Loaded(sender As Object, e As System.EventArgs)

        ' The grid is styled even when the attributes fail to load, so the page still looks
        ' complete before the early exit.
        statBarSettings()
        Dim attributesLoaded As Boolean = loadValueRanges()
        gridStyle()
        If Not attributesLoaded Then Exit Sub

        ' Set here, but loadFilter drops it to 0 and raises it again, so the later loadPage call
        ' runs with lf at 1.
        lf = 1

        Dim t As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadFilter(t.Name.ToString)
        loadPage(t.Name.ToString)

    End Sub

    Private Sub statBarSettings()

        Try

            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            ' An empty AccountName turns the company label red with a warning; a Nothing value
            ' compares as empty in VB, so it takes the same branch.
            If My.Settings.AccountName > "" Then

                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            ElseIf My.Settings.AccountName = "" Then

                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            End If

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The dialog result is not acted on, so nothing on this page is refreshed after the admin
        ' form closes.
        Dim f As New frmAdmin
        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then

        End If
        f.Dispose()

    End Sub

    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)

        Try

            ' Returns to the previous page when there is history; otherwise it goes to
            ' HomePage.xaml so the user is never left without a way out.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim hp As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                hp.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        Dim f As New frmAbout
        f.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()

        Try

            Dim hp As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' The manual setting must hold an absolute URI, because the single-argument Uri
            ' constructor rejects relative strings; the true argument asks WPF to sandbox external
            ' content.
            hp.Navigate(New System.Uri(My.Settings.manualURL), System.UriKind.Absolute, True)

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As System.EventArgs)

        Try

            ' Same navigation as mnuClose_Click: back when possible, otherwise HomePage.xaml.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim hp As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                hp.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    Private Sub btnExcelDatatable_Click(sender As Object, e As System.EventArgs)

        Dim PDE As New pmsPrintFunctions.ExcelPrintData
        Dim dt As New DataTable

        ' This is the grid's own bound table, not a copy, so the hidden mappings set below remain
        ' on it after the export.
        dt = CType(dgv1.DataSource, DataTable)
        dt.Columns("CostID").ColumnMapping = MappingType.Hidden
        dt.Columns("TypeID").ColumnMapping = MappingType.Hidden
        PDE.CopyToExcel(CType(dgv1.DataSource, DataTable), "")

    End Sub

    Private Sub btnPrintDatatable_Click(sender As Object, e As System.EventArgs)
        printGrid()
    End Sub

    Private Sub printGrid()

        Dim myPD As New PrintDocument
        ' Portrait is forced; the column width in printDoc_PrintPage is derived from whatever
        ' margin width the chosen printer then gives.
        myPD.DefaultPageSettings.Landscape = False

        Dim t As TabItem = CType(TabControl1.SelectedItem, TabItem)

        myPD.DocumentName = Me.Title
        AddHandler myPD.PrintPage, AddressOf printDoc_PrintPage
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog()
        PrintDialog1.Document = myPD

        Dim DialogResult As DialogResult = PrintDialog1.ShowDialog()

        If DialogResult = Windows.Forms.DialogResult.OK Then
            ' Both counters are reset only when the user confirms, since PrintPage relies on them
            ' starting at zero for row 0 and page 1.
            lp = 0
            pc = 0
            myPD.Print()
        End If

    End Sub

    ''' <summary>
    ''' Draws one page for each call: a header, visible column headings, as many double-spaced rows
    ''' as fit starting at row lp, and a footer. HasMorePages asks the PrintDocument to call it
    ''' again until every grid row has been printed.
    ''' </summary>
    Private Sub printDoc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            ' Fonts and the StringFormat are created per page and disposed at the end; an
            ' exception skips the disposal and is only logged.
            Dim fT As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim f14 As New Font("Arial", 10) '10 point Arial
            Dim f10 As New Font("Arial", 7) ' 7 point Arial
            Dim c As Integer
            Dim cw As Integer

            Dim startingPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim LineHeight10 As Single = f10.GetHeight(e.Graphics)
            Dim LineHeight14 As Single = f14.GetHeight(e.Graphics)

            ' print the account 
            e.Graphics.DrawString(My.Settings.AccountName, fT, Brushes.Black, startingPos, yPos)
            ' The account line advances by the 10-point height even though it is drawn in the
            ' 14-point title font.
            yPos = yPos + LineHeight14

            ' print the title
            yPos = yPos + LineHeight14
            e.Graphics.DrawString(Me.Title, f14, Brushes.Black, startingPos, yPos)
            yPos = yPos + LineHeight14

            yPos += LineHeight10

            Dim t As TabItem = CType(TabControl1.SelectedItem, TabItem)
            ' Records which tab and which combo entry produced the rows, so the printout shows its
            ' filter.
            e.Graphics.DrawString("filter: " & t.Header.ToString & " - " & cmbFilter.Text, f10, Brushes.Black, startingPos, yPos)
            yPos = yPos + LineHeight14

            'print the starting page data - datatable headings  --------------------------------------

            ' draw a line
            Dim pointTopLine As New Point(e.MarginBounds.Left, yPos)
            Dim pointBottomLine As New Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(Pens.Black, pointTopLine, pointBottomLine)

            yPos = yPos + LineHeight10


            cw = e.MarginBounds.Right - e.MarginBounds.Left
            ' Width is split over all grid columns, hidden ones included, minus 3; for example, a
            ' 650-unit margin width and 5 columns give 650 / 5 - 2 - 1 = 127 per visible column,
            ' leaving the two hidden columns' share unused.
            cw = CType(CType(cw, Double) / dgv1.Columns.Count - 2 - 1, Integer)

            For c = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(c).Visible = True Then
                    e.Graphics.DrawString(dgv1.Columns(c).HeaderText.ToString, f10, Brushes.Black, startingPos, yPos)
                    startingPos = startingPos + cw
                End If
            Next

            yPos = yPos + LineHeight14
            startingPos = e.MarginBounds.Left

            Dim myformat As New StringFormat()


            ' calc no of rows that can be fitted  ---------------------------
            Dim PageNoRows As Single = CType((e.MarginBounds.Bottom - 25 - yPos) / (LineHeight10 + LineHeight10), Integer)



            Dim i As Integer = 0

            Do While i < PageNoRows
                ' Stops mid-page once the last grid row has been printed, so the final page can be
                ' short.
                If lp = dgv1.Rows.Count Then Exit Do

                For c = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(c).Visible = True Then
                        Dim rec As New RectangleF(startingPos, yPos, cw, LineHeight10)
                        ' The last column by index is drawn untrimmed, and all other columns get
                        ' an ellipsis when their text overflows the cell rectangle.
                        If c < dgv1.Columns.Count - 1 Then
                            myformat.Trimming = StringTrimming.EllipsisCharacter
                        Else : myformat.Trimming = StringTrimming.None
                        End If
                        e.Graphics.DrawString(dgv1.Rows(lp).Cells(c).Value.ToString, f10, Brushes.Black, rec, myformat)
                        startingPos = startingPos + cw
                    End If
                Next

                ' down a line and back acros
                yPos = yPos + LineHeight10
                yPos = yPos + LineHeight10
                startingPos = e.MarginBounds.Left
                i = i + 1
                lp = lp + 1

            Loop
            ' More rows to print

            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'print footer

            ' draw a line
            pointTopLine = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            pointBottomLine = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, pointTopLine, pointBottomLine)
            ' account for page no
            pc = pc + 1
            ' The footer text sits at the bottom margin edge, under the separator line drawn 15
            ' units above it.
            e.Graphics.DrawString("Page: " & pc.ToString, f10, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, f10, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            myformat.Dispose()
            fT.Dispose()
            f14.Dispose()
            f10.Dispose()

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False only when no attribute data could be obtained. An existing inv_attributes.xml
    ''' is always preferred over the server, so the server is queried only when the file is missing
    ''' or cannot be read.
    ''' </summary>
    Private Function loadValueRanges() As Boolean

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Try

                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
                Else
                    If Not getItemValueRangesDB() Then Return False
                End If

            Catch ex As Exception
                Dim myErrorString As String = Me.Title & " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
                ' An unreadable local file falls back to the server, which also rewrites the file.
                If Not getItemValueRangesDB() Then Return False
            End Try

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
            Return False
        End Try

        Return True
    End Function

    Private Function getItemValueRangesDB() As Boolean

        Try

            ' Cleared first so a failed server call does not leave stale rows from an earlier
            ' read. On success the reference is replaced by a copy of the server result.
            dsAttributesCache.Clear()

            Dim m As Iadministration
            ' Activator.GetObject builds a .NET Remoting proxy for the object at locationURI; no
            ' connection is made until a method is called.
            m = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsAttributesCache = m.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            Try
                ' Written with its schema so a later ReadXml restores the same tables and column
                ' types. A failed write is only logged, and the method still returns True.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim myErrorString As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
            End Try

        Catch ex As Exception
            Dim myErrorString As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    Private Sub gridStyle()

        With Me.dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter
            ' Full-row selection is what the save, delete, next, previous and caption code rely on
            ' when they read SelectedRows(0).
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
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
            ' Columns are generated from whatever table loadCosts returns, which is why
            ' loadDetails hides the ID columns by name afterwards.
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

        End With

    End Sub

    Private Sub TabControl1_SelectionChanged(sender As Object, e As System.EventArgs)
        'loads new filter

        If lf = 0 Then Exit Sub

        ' A tab change rebuilds the combo first, because the combo index is only meaningful
        ' against the table for the active tab.
        Dim t As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadFilter(t.Name.ToString)
        loadPage(t.Name.ToString)

    End Sub

    Private Sub cmbFilter_SelectionChanged(sender As Object, e As System.EventArgs)

        If lf = 0 Then Exit Sub
        Dim t As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(t.Name.ToString)

    End Sub

    Private Sub loadPage(ByVal tabname As String)
        ' Nothing is loaded when the combo is empty, for example when the cached table has no
        ' rows.
        If cmbFilter.SelectedIndex < 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If tabname = "TabPageCat" Then
            ' The combo was filled in table-row order, so its SelectedIndex is also the row index
            ' in the matching cache table; for example, index 2 reads ItemTypeID from row 2 of
            ' table 0.
            loadDetails("cat", CInt(dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemTypeID")), "")
        ElseIf tabname = "TabPageBOM" Then
            loadDetails("bom", CInt(dsAttributesCache.Tables(6).Rows(cmbFilter.SelectedIndex).Item("LevelsID")), "")
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    Private Sub loadFilter(ByVal tabname As String)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Held at 0 so that clearing the items and setting SelectedIndex below do not make
        ' cmbFilter_SelectionChanged reload the grid halfway through.
        lf = 0

        cmbFilter.Items.Clear()
        Dim i As Integer

        If tabname = "TabPageCat" Then
            For i = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
                cmbFilter.Items.Add(dsAttributesCache.Tables(0).Rows(i).Item("ItemType"))
            Next
            cmbFilter.ToolTip = "filter by selected item category"
        ElseIf tabname = "TabPageBOM" Then
            For i = 0 To dsAttributesCache.Tables(6).Rows.Count - 1
                cmbFilter.Items.Add(dsAttributesCache.Tables(6).Rows(i).Item("Levels"))
            Next
            cmbFilter.ToolTip = "filter by selected bill of material level"
        End If

        ' Selects the first entry by default so loadPage has an index to work with.
        If cmbFilter.Items.Count > 0 Then cmbFilter.SelectedIndex = 0

        lf = 1

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    Private Sub loadDetails(ByVal SearchAttribute As String, ByVal SearchID As Integer, ByVal ItemNumber As String)

        ' Returns without loading while a filter rebuild is in progress.
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Try

            Dim m As IInventoryForm
            m = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            ' A copy of the returned table is bound. The item number is passed empty from
            ' loadPage, so only the attribute name and ID select the rows.
            dgv1.DataSource = (m.loadCosts(ItemNumber, "no", SearchID, SearchAttribute, My.Settings.UserID, m_UserS)).Copy

            ' hide columns
            Dim i As Integer
            For i = 0 To dgv1.Columns.Count - 1
                ' CostID and TypeID stay in the bound table, because save and delete read them
                ' from the selected row, but they are hidden from view.
                If dgv1.Columns(i).Name = "CostID" Or dgv1.Columns(i).Name = "TypeID" Then
                    dgv1.Columns(i).Visible = False
                End If
            Next

            ' Shows row 0 first; setCaptionText then overwrites this if the grid has a selected
            ' row.
            lblRow.Text = "Row 0 of " & dgv1.Rows.Count.ToString
            setCaptionText()

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to load details"
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    Private Sub dgvItems_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'validate a unit value
        If dgv1.Columns(e.ColumnIndex).Name = "Units" Then

            ' Validation never sets e.Cancel, so a bad value is still accepted. The error text
            ' only marks the cell, and a valid edit is flagged "not saved" until
            ' btnSaveUpdates_Click clears it.
            If verifyDecimal.valid(e.FormattedValue.ToString) = False Then
                dgv1.CurrentCell.ErrorText = "value must be in a ##.00 format"
            Else : dgv1.CurrentCell.ErrorText = "not saved"
            End If

        ElseIf dgv1.Columns(e.ColumnIndex).Name = "UnitValue" Then

            If verifyDecimal.valid(e.FormattedValue.ToString) = False Then
                dgv1.CurrentCell.ErrorText = "value must be a number"
            Else : dgv1.CurrentCell.ErrorText = "not saved"
            End If

        End If

    End Sub

    Private Sub btnFind_Click(sender As Object, e As System.EventArgs)

        ' The text box holds a 1-based row number; for example, "3" scrolls to and selects the row
        ' at index 2. Values outside 1 to Rows.Count are ignored.
        If WholeNumber.valid(txtCurrentRow.Text) Then
            Dim No As Integer = CType(txtCurrentRow.Text, Integer)
            If No >= 1 AndAlso No <= dgv1.Rows.Count Then
                dgv1.FirstDisplayedScrollingRowIndex = No - 1
                dgv1.CurrentCell = dgv1.Rows(No - 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub

    Private Sub dgv1_Click(sender As Object, e As System.EventArgs) Handles dgv1.Click
        setCaptionText()
    End Sub

    Private Sub btnNext_Click(sender As Object, e As System.EventArgs)

        If dgv1.SelectedRows.Count > 0 Then
            ' Moves only when the selected row is not the last one.
            If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
                ' With FullRowSelect, moving CurrentCell also selects its row, so SelectedRows(0)
                ' follows it for the next click and for setCaptionText.
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As System.EventArgs)

        If dgv1.SelectedRows.Count > 0 Then
            ' Moves only when the selected row is not the first one.
            If dgv1.SelectedRows(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub

    Private Sub setCaptionText()

        ' With no selected row, the text box and label keep their previous text.
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        txtCurrentRow.Text = (dgv1.SelectedRows(0).Index + 1).ToString
        lblRow.Text = "Row " & (dgv1.SelectedRows(0).Index + 1).ToString & " of " & dgv1.Rows.Count.ToString

    End Sub

    Private Sub btnSaveUpdates_Click(sender As Object, e As System.EventArgs)

        Try

            If dgv1.SelectedRows.Count = 0 Then Exit Sub
            ' increase value by percentage ?
            If chkPercentageIncrease.IsChecked = True Then

                ' The percentage must pass the decimal check before anything is changed; on
                ' failure the box is highlighted and nothing is sent to the server.
                If verifyDecimalPercentage.valid(txtPercentIncrease.Text) = False Then
                    txtPercentIncrease.ToolTip = "Value must in a ##.00 format"
                    txtPercentIncrease.Background = System.Windows.Media.Brushes.Yellow
                    Exit Sub
                End If

                ' Applies the increase in the grid before saving; for example, a unit value of
                ' 20.00 with 10 gives 20 + 20 × 10 / 100 = 22.
                dgv1.SelectedRows(0).Cells("UnitValue").Value = CDec(dgv1.SelectedRows(0).Cells("UnitValue").Value) + ((CDec(dgv1.SelectedRows(0).Cells("UnitValue").Value) * CDec(txtPercentIncrease.Text)) / 100.0)

            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim m As IInventoryForm
            m = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            ' Sends the selected row's IDs and its current UnitValue and Units, converted to
            ' strings. The grid itself is the source of the saved values.
            m.updateCosts(CInt(dgv1.SelectedRows(0).Cells("CostID").Value), CInt(dgv1.SelectedRows(0).Cells("TypeID").Value), CStr(dgv1.SelectedRows(0).Cells("UnitValue").Value), CStr(dgv1.SelectedRows(0).Cells("Units").Value), My.Settings.UserID, m_UserS)

            ' Set only if updateCosts returned without throwing, so the timestamp shows a
            ' successful save.
            dgv1.SelectedRows(0).Cells("LastUpdated").Value = Now
            System.Windows.Forms.Cursor.Current = Cursors.Default

            dgv1.SelectedRows(0).Cells("LastUpdated").ErrorText = "updated"
            ' Each error text is set to "-" and then cleared, which removes the "not saved" marker
            ' left by cell validation.
            dgv1.SelectedRows(0).Cells("UnitValue").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("UnitValue").ErrorText = ""
            dgv1.SelectedRows(0).Cells("Units").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("Units").ErrorText = ""

        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to update item cost code "
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    Private Sub btnDeleteCode_Click(sender As Object, e As System.EventArgs)

        Try
            Dim msg As String
            msg = MessageBox.Show("Delete cost?", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            ' OK converts to 1, so only the OK button proceeds. With no row selected,
            ' SelectedRows(0) throws and the Catch logs it.
            If msg = 1 Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                Dim m As IInventoryForm
                m = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
                m.deleteCosts(CInt(dgv1.SelectedRows(0).Cells("CostID").Value), My.Settings.UserID, m_UserS)

                ' The row is removed only after the remote delete succeeds, keeping the grid in
                ' step with the server without a reload.
                dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
                setCaptionText()

            End If
        Catch ex As Exception
            Dim myErrorString As String = Me.Title & " , Error  - unable to delete data "
            ErrorMsgWrite.WriteMsg(myErrorString, ex.Message, True)
        End Try

    End Sub

    Private Sub btnNewCode_Click(sender As Object, e As System.EventArgs)

        ' The dialog needs an existing row for its item number and description.
        If dgv1.SelectedRows.Count = 0 Then
            MessageBox.Show("An existing item-code must be selected, or a new item entry made", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim f As New frmInvProCostsDLG
        f.UserID = My.Settings.UserID
        f.UserS = m_UserS
        f.btnAddNewItem.Visible = False
        f.ToolStripSeparator3.Visible = False
        ' A copy is passed, so the dialog cannot change this page's cache.
        f.dsAttributesCache = dsAttributesCache.Copy
        f.lblFixedCostValue.Text = "Unit Value " & My.Settings.CurrencySymbol
        f.m_ItemNumber = dgv1.SelectedRows(0).Cells("ItemNumber").Value
        f.m_ItemDescription = dgv1.SelectedRows(0).Cells("Description").Value
        f.ShowDialog()
        ' The grid is not reloaded here, whatever the dialog returns.
        If f.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        f.Dispose()

    End Sub

    Private Sub btnNewItem_Click(sender As Object, e As System.EventArgs)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim f As New frmInvProCostsDLG
        f.UserID = My.Settings.UserID
        f.UserS = m_UserS
        ' Same dialog as btnNewCode_Click, but with empty item fields and the add-new-item
        ' controls left visible.
        f.dsAttributesCache = dsAttributesCache.Copy
        f.lblFixedCostValue.Text = "Unit Value " & My.Settings.CurrencySymbol
        f.m_ItemNumber = ""
        f.m_ItemDescription = ""
        f.ShowDialog()
        If f.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        f.Dispose()

    End Sub

    Private Sub BackKey_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Back Then
            ' Marking Backspace handled stops it from routing further up the element tree, so
            ' ancestors such as the hosting navigation window do not act on it.
            e.Handled = True
        End If
    End Sub

End Class
