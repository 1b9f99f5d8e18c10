' Builds a grid of item sale prices (price type, item number, description, unit price, quantity
' break and lead time), checks each row against the server and sends the whole set to the server
' in one bulk insert. Rows come from CSV text matched by regular expressions, from an Excel
' worksheet read through OLE DB, from item search dialogs or from typing in the grid. All of them
' land in the single DataTable dtRecords, which the grid, the printout, the Excel copy and the XML
' preview file share. Price types come from Tables(4) of dsAttributesCache, loaded from a local
' XML copy or from the server, and they must be loaded before tableSchema builds the grid's combo
' column. Each file import ends in validate, whose column errors setCaptionText counts and which
' block saving. The grid and the chosen price-type index are kept across visits in an XML file and
' a registry value, both written on unload.
Imports System.Drawing.Printing ' used for print
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Data
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Data
Imports System.Windows.Documents


Partial Public Class import_items_saleprices_page
    Inherits System.Windows.Controls.Page
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/" & "SrvMgr"
    ''' <summary>
    ''' Single store behind the grid, the printout, the Excel copy, the template headings and the
    ''' preview file. Its column order is PriceType, ItemNumber, Description, UnitPrice, QtyBreak,
    ''' LeadTime and then the hidden PriceTypeID, and the positional arrays passed to LoadDataRow in
    ''' selectfile rely on that order.
    ''' </summary>
    Dim dtRecords As New DataTable("records") ' datatable for the data grid
    ''' <summary>
    ''' Attribute tables from the local inv_attributes.xml or from the server. Only Tables(4) is
    ''' read here, through its PriceType and PriceTypeID columns. Its row order is also the order of
    ''' cmbPriceType's items, so a combo index doubles as a row index into that table.
    ''' </summary>
    Private dsAttributesCache As New DataSet
    Private itemError As Integer

    ''' <summary>
    ''' Passed as the last argument of every server call on this page; it is set through UserS.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Sits between dtRecords and dgv1, so grid edits and grid row removals reach the DataRows
    ''' directly.
    ''' </summary>
    Private binding As New System.Windows.Forms.BindingSource

    ''' <summary>
    ''' user term combination
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            ' Page_Loaded may already call the server with this value (when no local attribute
            ' file exists), so it has to be set before the page loads.
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. loadAttributes fills the price-type cache, which tableSchema needs for
    ''' the grid's combo column. tableSchema defines the columns and the binding before readData
    ''' fills dtRecords from the saved preview. The saved combo index is applied last, over the
    ''' index 0 that loadAttributes has already selected.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        loadAttributes()
        tableSchema()
        readData()
        Try
            ' get last selectedindex for transference code
            Dim rkSubKey As RegistryKey
            ' OpenSubKey returns Nothing until saveIndexes has run once for this page, so the
            ' first visit keeps index 0.
            rkSubKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not rkSubKey Is Nothing Then
                ' saveIndexes writes the index as a string, e.g. "3", and 0 is used when the value
                ' is absent. The assignment below relies on late conversion, and any exception
                ' while restoring is ignored by the empty Catch.
                Dim savedType As Object = rkSubKey.GetValue("ty", 0)
                rkSubKey.Close()
                cmbPriceType.SelectedIndex = savedType
            End If

        Catch sEx As Exception
        End Try
    End Sub


    Private Sub statBarSettings()
        ' ********************************************************************************
        ' no status bar
        ' ********************************************************************************
        Try

        Catch ex As Exception
            Dim strMsg As String = Me.Title & "  Error - unable to apply settngs  "
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub


#Region " All Menu related events "

    ''' <summary>
    ''' Shows frmAdmin modally and disposes it once it closes; the dialog result is not acted on.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAdmin As New frmAdmin
        If frmAdmin.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

        End If
        frmAdmin.Dispose()
    End Sub

    ''' <summary>
    ''' Goes back through the navigation journal when there is history, and otherwise opens
    ''' HomePage.xaml relative to the application.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' close win form and delete session variables
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the whole application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' exit
        Application.Current.Shutdown() ' takes care of closing all windows
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()

    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAbout As New frmAbout
        frmAbout.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        'navigate to larger document view
        Try
            Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' New Uri(String) accepts only an absolute address, so a relative manualURL throws and
            ' is reported through WriteMsg. This Navigate overload takes (Uri, navigationState,
            ' sandboxExternalContent), so UriKind.Absolute travels as the navigation state and
            ' True asks for external content to be sandboxed.
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load help file url "
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub


#End Region

#Region "Navigation"
    ''' <summary>
    ''' OK only leaves the page the same way the Close menu does; nothing is sent to the server.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mnuClose_Click(sender, e)
    End Sub

#End Region

#Region " Administration Functions "
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' for easy reporting / popping out into other apps e.g. Access / Excel
        Dim x As New pmsPrintFunctions.ExcelPrintData
        ' Hands the table as it stands, including rows with errors, to ExcelPrintData.CopyToExcel
        ' with an empty second argument; nothing is validated first.
        x.CopyToExcel(dtRecords, "")
    End Sub

    ''' <summary>
    ''' An empty table prints nothing, and no print dialog appears.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' print grid report
        If dtRecords.Rows.Count = 0 Then Exit Sub
        Me.printGrid()
    End Sub

    ''' <summary>
    ''' Print state shared across PrintPage calls: lp is the next dtRecords row to print and pc is
    ''' the number of pages printed so far. printGrid zeroes both before each Print, so a second
    ''' printout starts again at row 0 and page 1.
    ''' </summary>
    Dim lp As Integer
    Dim pc As Integer

    Private Sub printGrid()
        ' ********************************************************************************
        ' event to print current recrods displayed in jobs records based on wil; cared filters - simple version 2
        ' ********************************************************************************

        Dim PD As New PrintDocument
        ' Landscape widens MarginBounds, so each column's share in printDoc_PrintPage is wider.
        PD.DefaultPageSettings.Landscape = True
        PD.DocumentName = Me.Title
        ' PrintPage fires once per page until the handler sets HasMorePages to False.
        AddHandler PD.PrintPage, AddressOf printDoc_PrintPage
        Dim dialog As New System.Windows.Forms.PrintDialog
        dialog.Document = PD
        Dim result As System.Windows.Forms.DialogResult = dialog.ShowDialog
        If result = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            PD.Print()
        End If

    End Sub

    ''' <summary>
    ''' Draws one page. The header holds the account name, the page title, a rule and the visible
    ''' column names. As many double-spaced data rows follow as fit, starting at row lp, and then a
    ''' footer. Rows continue on the next call through lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim xFont As New Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold) ' for title and pageon header
            Dim sFont As New Drawing.Font("Arial", 10) ' for other headings
            Dim cFont As New Drawing.Font("Arial", 7) ' smallfont for table content
            Dim L As Single = e.MarginBounds.Left
            Dim T As Single = e.MarginBounds.Top
            Dim cellWidth As Integer
            Dim numbercols As Integer
            Dim c As Integer
            Dim cellHeight As Single = cFont.GetHeight(e.Graphics)
            Dim captionheight As Single = sFont.GetHeight(e.Graphics)
            Dim count As Integer
            Dim maxRows As Single
            ' start rows
            ' draw title heading
            e.Graphics.DrawString(My.Settings.AccountName, xFont, Brushes.Black, L, T)
            ' Two caption heights after the account name leave a blank line before the page title.
            T += captionheight
            T += captionheight

            ' draw caption top left - heading name
            e.Graphics.DrawString(Me.Title, sFont, Brushes.Black, L, T)
            T += captionheight
            'draw separator line
            T += cellHeight
            Dim p1 As New Drawing.Point(e.MarginBounds.Left, T)
            Dim p2 As New Drawing.Point(e.MarginBounds.Right, T)
            e.Graphics.DrawLine(Pens.Black, p1, p2)

            T += cellHeight
            ' write out headings
            cellWidth = CInt((e.MarginBounds.Right - e.MarginBounds.Left))
            For c = 0 To dtRecords.Columns.Count - 1
                If dtRecords.Columns(c).ColumnMapping <> MappingType.Hidden Then numbercols += 1
            Next
            ' For example, a margin width of 900 over six visible columns gives CInt(900 / 6) =
            ' 150 per column. numbercols is a local, so it starts at 0 again on each page.
            cellWidth = CInt(cellWidth / numbercols)
            For c = 0 To dtRecords.Columns.Count - 1
                If dtRecords.Columns(c).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtRecords.Columns(c).ColumnName.ToString, cFont, Brushes.Black, L, T)
                    L += cellWidth
                End If
            Next
            T += captionheight
            L = e.MarginBounds.Left
            Dim format As New StringFormat()

            ' Each row takes two cell heights, and 25 units above the bottom margin stay free for
            ' the footer. With Bottom 750, T 200 and cellHeight 11: (750 - 25 - 200) / 22 = 23.86,
            ' which CInt rounds to 24 rows on this page.
            maxRows = CInt((e.MarginBounds.Bottom - 25 - T) / (cellHeight + cellHeight))
            count = 0
            While count < maxRows

                ' Stops once the shared row index reaches the row count, so the last page can hold
                ' fewer rows.
                If lp = dtRecords.Rows.Count Then
                    Exit While
                End If

                For c = 0 To dtRecords.Columns.Count - 1
                    If dtRecords.Columns(c).ColumnMapping <> MappingType.Hidden Then
                        ' Each cell is clipped to its rectangle, and ellipsis trimming ends long
                        ' text in "..." instead of letting it run into the next column.
                        Dim r0 As New RectangleF(L, T, cellWidth, cellHeight)
                        If c < (dtRecords.Columns.Count - 1) Then
                            format.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            format.Trimming = StringTrimming.None
                        End If
                        ' Reads by column position c, so each cell lines up under the heading
                        ' drawn for the same column.
                        e.Graphics.DrawString(dtRecords.Rows(lp)(c).ToString(), cFont, Brushes.Black, r0, format)
                        L += cellWidth
                    End If
                Next
                T += cellHeight
                T += cellHeight
                L = e.MarginBounds.Left
                count += 1
                lp += 1
            End While

            ' More pages are asked for only while unprinted rows remain; the next call redraws the
            ' full header before going on from lp.
            If lp < dtRecords.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin, and the page number and print
            ' details are drawn at the margin edge itself.
            p1 = New Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            ' pc keeps counting across calls, so the first page reads Page: 1 and the second Page:
            ' 2.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, cFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, cFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the StringFormat are created for each page and released at the end of that
            ' page.
            format.Dispose()
            xFont.Dispose()
            sFont.Dispose()
            cFont.Dispose()
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to print transactions  "
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

#End Region

#Region "Grid Set up etc"

    ''' <summary>
    ''' Defines dtRecords' columns and builds the grid's columns by hand. With AutoGenerateColumns
    ''' off, only the six columns added here appear, and DataPropertyName ties each one to a table
    ''' column.
    ''' </summary>
    Private Sub tableSchema()

        '---------------------------------------------------------------------
        ' Set columns/rows for table schema
        '---------------------------------------------------------------------

        Try

            ' All six visible values are strings, so imported text of any form can load and then
            ' be checked by validate. The order here is the order that the LoadDataRow arrays
            ' follow.
            dtRecords.Columns.Add("PriceType", GetType(String)) ' code
            dtRecords.Columns.Add("ItemNumber", GetType(String))
            dtRecords.Columns.Add("Description", GetType(String))
            dtRecords.Columns.Add("UnitPrice", GetType(String))
            dtRecords.Columns.Add("QtyBreak", GetType(String))
            dtRecords.Columns.Add("LeadTime", GetType(String))

            ' Integer key of the price type, filled by validate, NewItemEntry or an import. Hidden
            ' keeps it out of the printout and the Excel template.
            dtRecords.Columns.Add("PriceTypeID", GetType(Integer))
            dtRecords.Columns("PriceTypeID").ColumnMapping = MappingType.Hidden ' hides column


            With dgv1
                .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
                .BorderStyle = System.Windows.Forms.BorderStyle.None
                .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                ' A blank row at the bottom lets users type new rows. Its defaults come from
                ' dataGridView1_DefaultValuesNeeded, and it is counted in dgv1.Rows.Count.
                .AllowUserToAddRows = True
                .ScrollBars = System.Windows.Forms.ScrollBars.Both
                ' Rows are removed through btnRemove_Click instead, which also commits the
                ' deletion in dtRecords.
                .AllowUserToDeleteRows = False
                .RowsDefaultCellStyle.BackColor = Drawing.Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
                .BackgroundColor = Drawing.SystemColors.Window
                .ForeColor = Drawing.Color.Black
                .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
                .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue

                .AutoGenerateColumns = False

                .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
                .ReadOnly = False

                .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
                ' The combo choices are the PriceType values in Tables(4), read once here; later
                ' reloads of the cache through btnRefresh_Click leave this list as it is. A cell
                ' value that is not among the choices is reported through the grid's DataError
                ' event, handled in dgv1_DataError.
                Dim emailStyleCombo As New System.Windows.Forms.DataGridViewComboBoxColumn
                For i As Integer = 0 To dsAttributesCache.Tables(4).Rows.Count - 1
                    emailStyleCombo.Items.Add(dsAttributesCache.Tables(4).Rows(i).Item("PriceType"))
                Next
                emailStyleCombo.DataPropertyName = "PriceType"
                emailStyleCombo.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
                emailStyleCombo.Name = "PriceType"
                emailStyleCombo.HeaderText = "Price Type"
                .Columns.Add(emailStyleCombo)


                Dim txtItemNo As New System.Windows.Forms.DataGridViewTextBoxColumn()
                txtItemNo.DataPropertyName = "ItemNumber"
                txtItemNo.Name = "ItemNumber"
                txtItemNo.HeaderText = "ItemNumber"
                .Columns.Add(txtItemNo)

                Dim txtDesc As New System.Windows.Forms.DataGridViewTextBoxColumn()
                txtDesc.DataPropertyName = "Description"
                txtDesc.Name = "Description"
                txtDesc.HeaderText = "Description"
                txtDesc.Width = 175
                .Columns.Add(txtDesc)

                Dim txtUnitPrice As New System.Windows.Forms.DataGridViewTextBoxColumn()
                txtUnitPrice.DataPropertyName = "UnitPrice"
                txtUnitPrice.Name = "UnitPrice"
                txtUnitPrice.HeaderText = "UnitPrice"
                .Columns.Add(txtUnitPrice)

                Dim txtQtyBreak As New System.Windows.Forms.DataGridViewTextBoxColumn()
                txtQtyBreak.DataPropertyName = "QtyBreak"
                txtQtyBreak.Name = "QtyBreak"
                txtQtyBreak.HeaderText = "QtyBreak"
                .Columns.Add(txtQtyBreak)

                Dim txtLeadTime As New System.Windows.Forms.DataGridViewTextBoxColumn()
                txtLeadTime.DataPropertyName = "LeadTime"
                txtLeadTime.Name = "LeadTime"
                txtLeadTime.HeaderText = "LeadTime"
                .Columns.Add(txtLeadTime)


                ' Binding goes through the BindingSource, so grid edits write straight into
                ' dtRecords rows.
                binding.DataSource = dtRecords
                dgv1.DataSource = binding
            End With

            setCaptionText()
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to set table schema details."
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

#End Region

#Region "Attributes defaults"
    ''' <summary>
    ''' Fills dsAttributesCache from the local inv_attributes.xml, and falls back to the server when
    ''' the file is missing or cannot be read. It then lists the PriceType values of Tables(4) in
    ''' cmbPriceType in row order. Selecting index 0 gives later steps a price type even before the
    ''' saved index is restored.
    ''' </summary>
    Private Sub loadAttributes()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Both the data and the table definitions are cleared, so ReadXml rebuilds the tables from
        ' the schema stored with the file.
        dsAttributesCache.Clear()
        dsAttributesCache.Tables.Clear()
        ' try reading from file - reads a xml copy of the category / classes etc
        Try
            ' try loading from file first
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
            Else
                getItemValueRangesDB()
            End If
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to read attributes file  "
            WriteMsg(strMsg, ex.Message, True)
            ' An unreadable file is left in place; getItemValueRangesDB overwrites it when the
            ' server call succeeds.
            getItemValueRangesDB()
        End Try

        ' load price types 
        cmbPriceType.Items.Clear()
        Try
            ' If the cache has fewer than five tables, Tables(4) throws, the combo stays empty and
            ' the error goes to WriteMsg.
            For i As Integer = 0 To dsAttributesCache.Tables(4).Rows.Count - 1
                cmbPriceType.Items.Add(dsAttributesCache.Tables(4).Rows(i).Item("PriceType"))
            Next
            If cmbPriceType.Items.Count > 0 Then cmbPriceType.SelectedIndex = 0
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to set attributes"
            WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Fetches the attribute DataSet from the server and makes it the cache, then writes it beside
    ''' the application with its schema so the next load can use the file. A failure to write the
    ''' file is reported, and the fetched data is kept. A server failure leaves the cache cleared.
    ''' </summary>
    Private Sub getItemValueRangesDB()
        Try
            ' creates copy in a dataset
            dsAttributesCache.Clear()
            Dim srvAdmin As rem_gen.Iadministration
            ' Activator.GetObject only builds a remoting proxy at locationURI; the server is first
            ' contacted by loadItemTypeClass on the next line.
            srvAdmin = DirectCast(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            ' Copy makes the cache a separate DataSet instead of the object the proxy call
            ' returned.
            dsAttributesCache = srvAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            ' write file for item options / categories 
            Try
                ' WriteSchema stores column types with the data, so ReadXml in loadAttributes
                ' restores the same table layout.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strMsg As String = "Refresh , Error  - unable to save attributes locally  "
                WriteMsg(strMsg, ex.Message, True)
            End Try

        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to load attributes"
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub


#End Region

#Region "utility"
    ''' <summary>
    ''' Restores the grid from the preview file that saveData writes on unload, named after the
    ''' page's Name, then refreshes the counts. With no file the grid stays empty. Rows come back as
    ''' they were saved and are not revalidated here.
    ''' </summary>
    Private Sub readData()
        ' reads data from xml file
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml") Then
                dtRecords.ReadXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml")
                setCaptionText()
            End If
        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to read saved preview file"
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' resetValueRangesDB writes a fresh server copy to inv_attributes.xml, and loadAttributes then
    ''' reads that file back. The Boolean result is not checked, so after a server failure the old
    ''' file is simply reread. The grid's combo column list built in tableSchema stays as it was.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' get options from database
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        resetValueRangesDB()
        loadAttributes()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Unlike getItemValueRangesDB, this leaves dsAttributesCache alone and only replaces the local
    ''' file. Returns False when the server call fails and True otherwise, including when only the
    ''' file write failed.
    ''' </summary>
    Private Function resetValueRangesDB() As Boolean
        Try
            Dim srvAdmin As rem_gen.Iadministration
            srvAdmin = DirectCast(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            Dim dsAttributes As New DataSet
            dsAttributes = srvAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            ' write file for item options / categories 
            Try
                dsAttributes.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strMsg As String = "Refresh , Error  - unable to save attributes locally  "
                WriteMsg(strMsg, ex.Message, True)
            End Try

        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to load attributes"
            WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Moves to a 1-based row number typed in txtCurrentRow, scrolls it to the top and makes its
    ''' first cell current. Text that fails the whole-number check is ignored.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ********************************************************************************
        ' change to selected index and top of display for entered row number
        ' ********************************************************************************
        ' verify numeric entry
        If SharedFunctions.WholeNumber.valid(txtCurrentRow.Text) Then ' is integer
            Dim selrow As Integer = CInt(txtCurrentRow.Text)
            ' The accepted range is 1 to dgv1.Rows.Count, which includes the blank new row; with 5
            ' data rows, entering 6 selects that blank row.
            If selrow > 0 AndAlso selrow <= dgv1.Rows.Count Then
                dgv1.FirstDisplayedScrollingRowIndex = selrow - 1
                dgv1.CurrentCell = dgv1.Rows(selrow - 1).Cells(0)
                ' setCaptionText then rewrites txtCurrentRow from the grid's selection.
                setCaptionText()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Counts the rows that have column errors and shows the 1-based position of the first selected
    ''' row out of dtRecords' row count.
    ''' </summary>
    Private Sub setCaptionText()
        ' sets the caption top left
        ' error count
        ' row count x of y
        Try
            lblEmailStatus.Text = "Status: New"
            Dim rowc As Integer = 0
            Dim errc As Integer = 0

            ' count errors
            For i As Integer = 0 To dtRecords.Rows.Count - 1
                ' HasErrors is true for any row that validate gave a column error, so this counts
                ' rows, not individual errors.
                If dtRecords.Rows(i).HasErrors Then errc += 1
            Next
            txtCaptionErrors.Text = "Error lines: " & errc.ToString

            rowc = -1
            ' calculate selected row
            If dgv1.SelectedRows.Count > 0 Then
                rowc = dgv1.SelectedRows(0).Index

            End If
            ' For example, the third row selected out of 10 reads Row 3 of 10. With no selection
            ' rowc stays -1, so the label reads Row 0 of 10. The total comes from the table, so
            ' the grid's blank new row is not counted.
            lblRow.Text = "Row " & (rowc + 1).ToString & " of " & dtRecords.Rows.Count.ToString
            txtCurrentRow.Text = (rowc + 1).ToString

        Catch ex As Exception
            Dim strMsg As String = Me.Title & "   Error - unable to read errors "
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub


#End Region

#Region "Data entry and import"

    ''' <summary>
    ''' The full layout needs six comma-separated fields per line, in table column order.
    ''' </summary>
    Private Sub mnuFullTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csv")
    End Sub

    ''' <summary>
    ''' Three-field layout: ItemNumber, Description and UnitPrice; the price type comes from the
    ''' combo during validate.
    ''' </summary>
    Private Sub mnuImportItemNo_Desc_Price_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csvPriceOnly")
    End Sub

    ''' <summary>
    ''' The OLE DB query must name a sheet, so the import is refused while the name is blank.
    ''' </summary>
    Private Sub mnuImport_Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' needs worksheet
        If txtWorkSheetName.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Worksheet name must be specified", "Excel Import", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        Else
            selectfile("xls")
        End If
    End Sub

    ''' <summary>
    ''' Replaces dtRecords with rows from a chosen file. filetype picks the layout: csv (six
    ''' fields), csvNoLTQtyBreak (four), csvPriceOnly (three) or xls (a named worksheet). Once the
    ''' table has been cleared, every outcome, including a cancelled dialog, ends with changes
    ''' accepted, validate run and the captions refreshed.
    ''' </summary>
    Private Sub selectfile(ByVal filetype As String)
        ' load price types
        If Me.dsAttributesCache.Tables.Count < 4 Then
            System.Windows.Forms.MessageBox.Show("Price types must be specified'", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        ' load price type attributes
        Dim dvPriceTypes As New DataView(Me.dsAttributesCache.Tables(4)) ' errors always linked to selected combobox code
        With dvPriceTypes
            .Sort = "PriceType"
        End With
        Dim priceLine As Integer
        Dim pricetype As String = ""

        ' A price type must be chosen before anything is cleared, because validate fills empty
        ' PriceType cells from it.
        If cmbPriceType.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Price type must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        ' set pricetype and id for error rows
        pricetype = Me.dsAttributesCache.Tables(4).Rows(Me.cmbPriceType.SelectedIndex).Item("PriceType")
        priceLine = CInt(Me.dsAttributesCache.Tables(4).Rows(Me.cmbPriceType.SelectedIndex).Item("PriceTypeID"))


        ' for import
        Try

            ' clear existing grid ??
            dtRecords.Clear()

            ' reload grid
            If filetype = "csv" Then

                ' The whole file is read as text, and a regular expression, not a CSV parser,
                ' decides which text becomes rows.
                Dim openfile As New System.Windows.Forms.OpenFileDialog()
                openfile.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openfile.FilterIndex = 2
                If openfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim reader = New StreamReader(openfile.OpenFile)
                    If reader Is Nothing Then
                        System.Windows.Forms.MessageBox.Show("No data loaded ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    Dim content As String = reader.ReadToEnd()
                    reader.Close()
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' until EndLoadData, so the table is not updated row by row during the load.
                    dtRecords.BeginLoadData()
                    Dim r As New System.Text.RegularExpressions.Regex("^([^,]+),([^,]\s*)$")

                    ' Six fields, none of which may contain a comma, with no handling of quotes.
                    ' Multiline makes ^ and $ work per line. $ matches before \n, so a \r from
                    ' Windows line ends stays in the last group, which is why the values are
                    ' trimmed at the end.
                    Dim pattern As String = "^([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    Dim matches As MatchCollection = Regex.Matches(content, pattern, RegexOptions.Multiline)
                    ' No match at all means the file has another layout; the load is ended and
                    ' dtRecords is left empty.
                    If matches.Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    ' For example, the line Retail,A100,Widget,12.50,10,3 loads as PriceType
                    ' Retail, ItemNumber A100, Description Widget, UnitPrice 12.50, QtyBreak 10
                    ' and LeadTime 3. LoadDataRow with False adds rows in the Added state.
                    ' dtRecords has no primary key, so every match adds a new row, duplicates
                    ' included.
                    For Each match As Match In matches
                        ' The header row is recognised by its third field being exactly
                        ' Description, so a data row whose description is Description is skipped
                        ' too.
                        If Not match.Groups(3).Value.ToString = "Description" Then
                            ' ignore header row
                            Dim row As DataRow = dtRecords.LoadDataRow(New Object() {match.Groups(1).Value.ToString, match.Groups(2).Value.ToString.TrimEnd, _
                                                                                     match.Groups(3).Value.TrimEnd, match.Groups(4).Value.TrimEnd, _
                                                                                     match.Groups(5).Value.TrimEnd, match.Groups(6).Value.TrimEnd}, False)
                        End If
                    Next
                    Try
                        ' EndLoadData turns constraints back on, and any error it raises is
                        ' ignored so the rows already loaded stay.
                        Me.dtRecords.EndLoadData() ' to stop possible error while deleting excel hyperlinks
                    Catch
                    End Try

                End If

            ElseIf filetype = "csvNoLTQtyBreak" Then

                Dim openfile As New System.Windows.Forms.OpenFileDialog()
                openfile.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openfile.FilterIndex = 2
                If openfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim reader = New StreamReader(openfile.OpenFile)
                    If reader Is Nothing Then
                        System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    Dim content As String = reader.ReadToEnd()
                    reader.Close()
                    dtRecords.BeginLoadData()
                    Dim r As New System.Text.RegularExpressions.Regex("^([^,]+),([^,]\s*)$")

                    ' Four fields map to PriceType, ItemNumber, Description and UnitPrice;
                    ' QtyBreak and LeadTime are both set to 1.
                    Dim pattern As String = "^([^,]*),([^,]*),([^,]*),([^,]*)$"

                    Dim matches As MatchCollection = Regex.Matches(content, pattern, RegexOptions.Multiline)
                    If matches.Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each match As Match In matches
                        ' Here the header is recognised by its second field being ItemNumber.
                        If Not match.Groups(2).Value.ToString = "ItemNumber" Then
                            ' ignore header row
                            Dim row As DataRow = dtRecords.LoadDataRow(New Object() {match.Groups(1).Value.ToString, match.Groups(2).Value.ToString.TrimEnd, _
                                                                                     match.Groups(3).Value.TrimEnd, match.Groups(4).Value.TrimEnd, _
                                                                                     1, 1}, False)
                        End If
                    Next
                    Try
                        Me.dtRecords.EndLoadData() ' to stop possible error while deleting excel hyperlinks
                    Catch
                    End Try

                End If

            ElseIf filetype = "csvPriceOnly" Then

                Dim openfile As New System.Windows.Forms.OpenFileDialog()
                openfile.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openfile.FilterIndex = 2
                If openfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim reader = New StreamReader(openfile.OpenFile)
                    If reader Is Nothing Then
                        System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    Dim content As String = reader.ReadToEnd()
                    reader.Close()
                    dtRecords.BeginLoadData()
                    Dim r As New System.Text.RegularExpressions.Regex("^([^,]+),([^,]\s*)$")

                    ' Three fields map to ItemNumber, Description and UnitPrice. PriceType is left
                    ' empty so validate sets the combo's type and ID, and QtyBreak and LeadTime
                    ' start at 1.
                    Dim pattern As String = "^([^,]*),([^,]*),([^,]*)$"

                    Dim matches As MatchCollection = Regex.Matches(content, pattern, RegexOptions.Multiline)
                    If matches.Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each match As Match In matches
                        ' Here the header is recognised by its first field being ItemNumber.
                        If Not match.Groups(1).Value.ToString = "ItemNumber" Then
                            ' ignore header row
                            Dim row As DataRow = dtRecords.LoadDataRow(New Object() {"", match.Groups(1).Value.ToString, match.Groups(2).Value.ToString.TrimEnd, _
                                                                                     match.Groups(3).Value.TrimEnd, 1, 1}, False)
                        End If
                    Next
                    Try
                        Me.dtRecords.EndLoadData() ' to stop possible error while deleting excel hyperlinks
                    Catch
                    End Try

                End If


            ElseIf filetype = "xls" Then

                Dim openfile As New System.Windows.Forms.OpenFileDialog()
                openfile.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                openfile.FilterIndex = 2
                If openfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' Jet 4.0 with Excel 8.0 reads .xls workbooks. HDR=YES treats the first sheet
                    ' row as column names, which Fill matches against dtRecords' column names, and
                    ' sheet columns with other names are added to dtRecords as new columns.
                    ' MAXSCANROWS=16 sets how many rows are scanned to decide each column's type.
                    Dim pStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & openfile.FileName & ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    Dim objConn As New OleDbConnection(pStr)
                    ' worksheet names cannot contain brackets
                    Dim sheetName As String = txtWorkSheetName.Text.Replace("[", "").Replace("]", "")
                    ' The $ suffix selects a worksheet by name; e.g. Prices becomes [Prices$].
                    Dim objCmd As New OleDbDataAdapter("Select * from [" & sheetName & "$]", pStr)
                    ' The adapter was built from the connection string, so it manages its own
                    ' connection during Fill; objConn is opened and closed around it.
                    objConn.Open()
                    Try
                        objCmd.Fill(dtRecords)
                    Finally
                        objConn.Close()
                    End Try
                End If
            End If

        Catch ex As Exception
            ' The message appears only while no row carries errors. The Catch does not end the
            ' method, so validate still runs on whatever was loaded.
            If Not dtRecords.HasErrors Then MsgBox("Unable to read file. Check if used by another application  - " & ex.Message.ToString)
        End Try
        ' Marks the loaded rows as Unchanged before validation.
        dtRecords.AcceptChanges()

        validate()
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Revalidates every row on demand, e.g. after edits in the grid.
    ''' </summary>
    Private Sub btnValidateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        validate()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Checks and normalises every row in place, calling the server once per row to confirm the
    ''' item number. Problems are attached with SetColumnError instead of removing rows, so they
    ''' show in the grid and btnImportSave_Click refuses to save while any remain. Returns True when
    ''' the loop finishes. The early exits for missing price types end the function without setting
    ''' a result, so they return False, and so does any exception.
    ''' </summary>
    Private Function validate() As Boolean

        Try
            ' load price types
            If Me.dsAttributesCache.Tables.Count < 4 Then
                System.Windows.Forms.MessageBox.Show("Price types must be specified'", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Function
            End If

            ' load price type atttributes
            Dim dvPriceTypes As New DataView(Me.dsAttributesCache.Tables(4)) ' errors always linked to selected combobox code
            With dvPriceTypes
                .Sort = "PriceType"
            End With
            Dim priceRow As Integer
            Dim itemError As Integer ' 1 if item number is missing
            Dim priceLine As Integer
            Dim pricetype As String = ""

            If cmbPriceType.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Price type must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Function
            End If

            ' set pricetype and id for error rows
            pricetype = Me.dsAttributesCache.Tables(4).Rows(Me.cmbPriceType.SelectedIndex).Item("PriceType")
            priceLine = CInt(Me.dsAttributesCache.Tables(4).Rows(Me.cmbPriceType.SelectedIndex).Item("PriceTypeID"))

            ' for import
            Dim itemOut As rem_gen.IitemIndex
            ' One proxy is reused for every row's verifyItemNumber call.
            itemOut = DirectCast(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim itmtbl As New DataTable

            Dim drHeader As DataRow
            For Each drHeader In dtRecords.Rows ' was errors

                ' Errors from an earlier run are cleared first, so each run shows only current
                ' problems.
                drHeader.ClearErrors()
                ' Nulls, e.g. from blank grid or Excel cells, become values the checks below can
                ' compare: empty strings, and 2 for LeadTime.
                If IsDBNull(drHeader("ItemNumber")) Then drHeader("ItemNumber") = "" ' sets any null fields to zero
                If IsDBNull(drHeader("LeadTime")) Then drHeader("LeadTime") = 2 ' sets any null fields to zero
                If IsDBNull(drHeader("Description")) Then drHeader("Description") = ""
                If IsDBNull(drHeader("QtyBreak")) Then drHeader("QtyBreak") = "" ' verify leader zeros not a problem
                If IsDBNull(drHeader("PriceType")) Then drHeader("PriceType") = ""
                ' don't permit null value - update only
                If IsDBNull(drHeader("UnitPrice")) Then
                    drHeader("UnitPrice") = ""
                End If

                ' verify item number and populate with current if not specified
                itmtbl = itemOut.verifyItemNumber(drHeader("ItemNumber"), My.Settings.UserID, m_UserS).Copy
                ' When the server returns no row, the item number is marked invalid. Otherwise the
                ' server's ItemNumber and ItemDesc overwrite the imported values, so descriptions
                ' in a file only matter for rows that fail this check.
                If itmtbl.Rows.Count = 0 Then
                    ' dont add to datarow
                    drHeader.SetColumnError("ItemNumber", "Invalid Item Number")
                Else
                    drHeader("ItemNumber") = itmtbl.Rows(0).Item("ItemNumber")
                    drHeader("Description") = itmtbl.Rows(0).Item("ItemDesc")
                End If
                ' Empties the copy before the next row's call replaces it.
                itmtbl.Clear()

                ' if not specifed - set to selected combo type
                If drHeader("PriceType") = "" Then
                    ' set to current display one default 
                    drHeader("PriceType") = pricetype
                    ' An empty PriceType takes both the name and the ID from the combo's selected
                    ' row in Tables(4).
                    drHeader("PriceTypeID") = priceLine
                Else
                    ' Find looks up the exact value on the view's sort key PriceType and returns a
                    ' row position in the sorted view, or -1. A value not among Tables(4)'s price
                    ' types gets the error and keeps whatever PriceTypeID it already had.
                    priceRow = dvPriceTypes.Find(drHeader("PriceType"))
                    If priceRow < 0 Then
                        ' check price type
                        drHeader.SetColumnError("PriceType", "Price Type not defined")
                        itemError = CInt(itemError = 1) ' was outparams(15)
                    Else
                        ' The ID is read from the sorted view row that Find returned, not from
                        ' Tables(4) at that position.
                        drHeader("PriceTypeID") = dvPriceTypes(priceRow).Item("PriceTypeID")
                    End If ' error check
                End If ' item attribute check

                ' qty break
                If Not SharedFunctions.WholeNumber.valid(drHeader("QtyBreak")) Then
                    ' An invalid quantity break is replaced by 1 without raising an error.
                    drHeader("QtyBreak") = 1
                End If

                ' leadtime
                If Not SharedFunctions.WholeNumber.valid(drHeader("LeadTime")) Then
                    ' An invalid lead time is replaced by 2, also without an error.
                    drHeader("LeadTime") = 2
                End If


                ' price
                If Not (SharedFunctions.WholeNumber.valid(drHeader("UnitPrice"))) AndAlso (Not SharedFunctions.verifyDecimal.valid(drHeader("UnitPrice"))) Then
                    ' UnitPrice is the only numeric field that can fail a row: it must pass either
                    ' the whole-number check or the decimal check in SharedFunctions.
                    drHeader.SetColumnError("UnitPrice", "Price must be in ##.00 format")
                End If

            Next ' row
        Catch ex As Exception
            Dim strMsg As String = "Unable to validate preview "
            WriteMsg(strMsg, ex.Message.ToString, True)
            ' An exception, e.g. from a server call, stops the loop, so later rows keep their
            ' earlier values and errors.
            Return False
        End Try

        ' push any changes back to the datatable
        dtRecords.AcceptChanges()
        setCaptionText()
        Return True
    End Function
    ''' <summary>
    ''' Collects the names of the columns not mapped Hidden, in table order, and hands them to
    ''' ExcelPrintData.ImportTemplate. These are the same names that the xls import matches sheet
    ''' headings against.
    ''' </summary>
    Private Sub btnTemplateExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' dump out a blank inv (stock out) sheet for filling in
        Dim x As New pmsPrintFunctions.ExcelPrintData
        Dim c As Integer
        Dim columnArray As New ArrayList

        For c = 0 To dtRecords.Columns.Count - 1
            If dtRecords.Columns(c).ColumnMapping <> MappingType.Hidden Then
                columnArray.Add(dtRecords.Columns(c).ColumnName)
            End If
        Next
        x.ImportTemplate(columnArray)

    End Sub

    ''' <summary>
    ''' Clicking the grid refreshes the error count and the row position shown.
    ''' </summary>
    Private Sub dgv1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        ' display current product by UoM
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Steps the current cell one row down. The bound uses dgv1.Rows.Count, which includes the
    ''' blank new row, so the last step can land on that row.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            ' increment down the index
            If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Steps one row up and stops at the first row.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then ' error checking
            If dgv1.SelectedRows(0).Index > 0 Then ' increment down the index
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the grid without asking; the preview file keeps its old contents until saveData runs
    ''' on unload.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        dtRecords.Clear()
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Removing the grid row deletes the bound DataRow through the BindingSource, and AcceptChanges
    ''' then drops the deleted row from dtRecords, so the counts and the printout no longer include
    ''' it. The blank new row cannot be removed.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 OrElse dgv1.SelectedRows(0).IsNewRow Then Exit Sub ' need to select a row
        'remove row from datatable - ignoring FFU and linecount
        dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
        dtRecords.AcceptChanges()
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Enter or Escape in the new-item box acts like the Go button, and the key is marked handled.
    ''' </summary>
    Private Sub txtNewItem_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' add new item to grid

        If e.Key = Key.Escape = True Or e.Key = Key.Escape = True Or e.Key = Key.Return = True Then
            btnGo_Click(sender, e)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Adds a typed item number once the server confirms it. An unknown number goes to findItem,
    ''' whose pick, or an empty string, replaces the text, and empty text stops here. A failed
    ''' server call stops without adding. The description is passed empty, and validate later fills
    ''' it from the server.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' verify item number
        Dim itemOut As rem_gen.IitemIndex

        itemOut = DirectCast(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
        Dim tbl As New DataTable
        Try
            tbl = itemOut.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to verify item "
            WriteMsg(strMsg, ex.Message, True)
            Exit Sub
        End Try

        If tbl.Rows.Count = 0 Then
            txtNewItem.Text = findItem(txtNewItem.Text)
            If txtNewItem.Text = "" Then Exit Sub

        End If
        NewItemEntry(txtNewItem.Text, "")
        txtNewItem.Focus()
    End Sub

    ''' <summary>
    ''' Searches the item index for findString and, when something is found, lets the user pick a
    ''' row in frmFindItem. Returns the first column of the picked row as text. Returns an empty
    ''' string when nothing is found, the dialog is not confirmed, no row is current or the call
    ''' fails. Finally disposes the dialog on every path.
    ''' </summary>
    Function findItem(ByVal findString As String) As String
        ' returns new item for adding to grid - uses search control
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim frmFindItem As frmFindItem = Nothing
        Try

            Dim obj As rem_gen.IitemIndex

            obj = DirectCast(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim tbl As New DataTable

            tbl = obj.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy

            If tbl.Rows.Count > 0 Then ' remcat table empty for no stock out data on error
                ' bring up search page
                frmFindItem = New frmFindItem
                frmFindItem.DataGrid1.DataSource = tbl
                ' Exit Try still runs Finally, then falls through to the last Return of an empty
                ' string.
                If frmFindItem.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Try
                Dim rowindex As Integer = frmFindItem.DataGrid1.CurrentRowIndex
                If rowindex < 0 Then Return ""
                Return CType(frmFindItem.DataGrid1.Item(rowindex, 0), String)

            Else
                System.Windows.Forms.MessageBox.Show("Item not found.", "Inventory Search", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return ""
            End If ' no data
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to find item "
            WriteMsg(strMsg, ex.Message, True)
            Return ""
        Finally
            If frmFindItem IsNot Nothing Then frmFindItem.Dispose()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Lets the user pick an item in frmSelectItemIndexOEDialog. The dialog gets its own copy of
    ''' the attribute cache, so changes made there do not reach this page's dsAttributesCache. Exit
    ''' Sub inside Using still disposes the dialog.
    ''' </summary>
    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' load item
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using frmSel As New frmSelectItemIndexOEDialog
        frmSel.dsAttributesCache = Me.dsAttributesCache.Copy
        frmSel.UserID = My.Settings.UserID
        frmSel.UserS = m_UserS
        frmSel.ShowDialog()
        If frmSel.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If frmSel.cancel = True Then Exit Sub
            Try
                NewItemEntry(frmSel.ItemNo, frmSel.ItemDesc)
            Catch ex As Exception
                Dim strMsg As String = Me.Title & " , Error  - unable to add item "
                WriteMsg(strMsg, ex.Message, True)
                Exit Sub
            End Try
        End If

        ' clean up
        End Using


    End Sub

    ''' <summary>
    ''' Same flow through frmInvSearch1, taking its found item number and description. An error
    ''' while adding is reported, and Using still disposes the dialog.
    ''' </summary>
    Private Sub btnViewAdditionalSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' call find cat no
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Using frmCatSearch As New frmInvSearch1
        frmCatSearch.UserID = My.Settings.UserID
        frmCatSearch.UserS = m_UserS
        frmCatSearch.ShowDialog()
        If frmCatSearch.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If frmCatSearch.Cancel = True Then Exit Sub
            Try
                NewItemEntry(frmCatSearch.findItem, frmCatSearch.ItemDesc)
            Catch ex As Exception
                Dim strMsg As String = Me.Title & " , Error  - unable to add item "
                WriteMsg(strMsg, ex.Message, True)
            End Try
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Appends one row for itemno with the selected price type and its ID, a price of 0, lead time
    ''' 2 and quantity break 1. An empty item number adds nothing. The row is accepted at once and
    ''' is not checked here; validate checks it on Validate All or on save.
    ''' </summary>
    Private Sub NewItemEntry(ByVal itemno As String, ByVal itemdesc As String)
        ' ********************************************************************************
        ' insert a new row into the transaction data table for production allocation
        ' ********************************************************************************
        Try
            ' load supplier records table for new items item number is "" FFU
            If itemno = "" Then Exit Sub

            ' get selected pricetype
            Dim selectVar As Integer = Me.cmbPriceType.SelectedIndex

            If selectVar < 0 Then
                System.Windows.Forms.MessageBox.Show("Price code must be selected", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            End If
            ' add a row into the datatable
            Dim newRow As DataRow = dtRecords.NewRow
            newRow("ItemNumber") = itemno
            newRow("Description") = itemdesc
            newRow("PriceType") = Me.dsAttributesCache.Tables(4).Rows(selectVar).Item("PriceType")
            newRow("PriceTypeID") = Me.dsAttributesCache.Tables(4).Rows(selectVar).Item("PriceTypeID")
            newRow("UnitPrice") = 0.0
            newRow("LeadTime") = 2
            newRow("QtyBreak") = 1
            dtRecords.Rows.Add(newRow)
            dtRecords.AcceptChanges()
            ' Moves the current cell to the first grid row, not to the row just added at the end.
            dgv1.CurrentCell = dgv1.Rows(0).Cells(0)

            setCaptionText()
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load single item."
            WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sorting can change which row is selected, so the row caption is refreshed.
    ''' </summary>
    Private Sub dgv1_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Sorted
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Fills the grid's blank new row when the user starts typing in it: lead time 2, the combo's
    ''' price type and quantity break 1. PriceTypeID and UnitPrice are not set here; validate sets
    ''' the ID from the price type.
    ''' </summary>
    Private Sub dataGridView1_DefaultValuesNeeded(ByVal sender As Object, _
     ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgv1.DefaultValuesNeeded
        ' set default load up row data values
        Dim selectVar As Integer = cmbPriceType.SelectedIndex
        If selectVar < 0 Then Exit Sub
        With e.Row
            .Cells("LeadTime").Value = 2
            .Cells("PriceType").Value = dsAttributesCache.Tables(4).Rows(selectVar).Item("PriceType")
            .Cells("QtyBreak").Value = 1
        End With
    End Sub

    ''' <summary>
    ''' Handling DataError stops the grid's default error dialog. This marks the failing cell and,
    ''' outside painting, shows a short message instead.
    ''' </summary>
    Private Sub dgv1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv1.DataError
        ' display invalid data errors in red
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "Input Error"
        If (e.Context And System.Windows.Forms.DataGridViewDataErrorContexts.Display) = 0 Then
            System.Windows.Forms.MessageBox.Show("Data entry error ", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Never cancels, so focus can always leave a cell; format checks are left to validate.
    ''' </summary>
    Private Sub dgv1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating

        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Saves to the server only after validate has run and no row has errors, and only after the
    ''' user confirms. The whole table then goes in one SPInsertBulk call. On a failed save the rows
    ''' stay in the grid.
    ''' </summary>
    Private Sub btnImportSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' put data into data table
        If dtRecords.Rows.Count = 0 Then Exit Sub

        If validate() = False Then Exit Sub ' inconsistant error fixing data

        If dtRecords.HasErrors = True Then
            System.Windows.Forms.MessageBox.Show("Error lines must be removed before the records can be saved.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        ' *************************************************************************************************************************************************
        ' after validation

        Dim ans As String = CType(System.Windows.Forms.MessageBox.Show("Save new item-prices?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question), String)
        ' The DialogResult was converted to a string above and is compared back to OK through late
        ' conversion; only OK goes on to save.
        If ans = System.Windows.Forms.DialogResult.OK Then
            ' do insert into database queries
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                ' inv table - with id as identity in reverse order
                dtRecords.AcceptChanges()
                Dim srvInventory As rem_gen.IInventoryForm
                srvInventory = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
                dtRecords.AcceptChanges()
                ' Rows are accepted first, so every row reaches SPInsertBulk in the Unchanged
                ' state.
                srvInventory.SPInsertBulk(dtRecords, My.Settings.UserID, m_UserS)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Catch ex As Exception
                Dim strMsg As String = Me.Title & "   Error - unable to save new item records to database "
                WriteMsg(strMsg, ex.Message, True)
                Exit Sub
            End Try
            lblEmailStatus.Text = "Saved"
        End If ' ans datasave
        setCaptionText()
    End Sub

#End Region

#Region " Save datasets and application settings - options - on close "
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveData()
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes dtRecords with its schema to the preview file that readData loads next time. Cancel
    ''' at the prompt clears the table, so an empty table is written and the next visit starts
    ''' empty. An empty table is written without asking.
    ''' </summary>
    Private Sub saveData()
        ' saves everything apart from the prices and the something else

        ' items data to xml file
        If dtRecords.Rows.Count > 0 Then
            Dim ans As String = CStr(System.Windows.Forms.MessageBox.Show("Save preview?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question))
            If ans = System.Windows.Forms.DialogResult.Cancel Then
                dtRecords.Clear()
            End If
        End If
        dtRecords.WriteXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml", XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Keeps cmbPriceType.SelectedIndex as a string value named ty, under a key named after the
    ''' page in the current user's registry, for Page_Loaded to restore. A selection of -1 is stored
    ''' as "-1". Any registry error is ignored.
    ''' </summary>
    Private Sub saveIndexes()
        ' save last current index values based on datatable - so not out of bounds on restart

        Try
            Dim rkSubKey As RegistryKey
            rkSubKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If Not rkSubKey Is Nothing Then
                ' Set key's value.
                rkSubKey.SetValue("ty", cmbPriceType.SelectedIndex.ToString)
                ' Close key.
                rkSubKey.Close()
            Else
                ' On the first save for this page, creates Software\Beltevex and the page's key
                ' under it.
                Dim swSource As RegistryKey
                Dim swBeltevex As RegistryKey
                ' CreateSubKey opens a key that already exists instead of failing, so this works
                ' whether or not the parent key is present.
                swSource = Registry.CurrentUser.OpenSubKey("Software", True)
                swBeltevex = swSource.CreateSubKey("Beltevex")
                'Create a new key. MySubKey is the keyname. 
                rkSubKey = swBeltevex.CreateSubKey(Name)
                ' Set key's value.
                rkSubKey.SetValue("ty", cmbPriceType.SelectedIndex.ToString)
                ' Close key.
                rkSubKey.Close()
                swBeltevex.Close()
                swSource.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "Keydown events"
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' stops backspace key causing navigate back to thepage
        If e.Key = Key.Back = True Then
            e.Handled = True
        End If
    End Sub

#End Region

End Class
