' Shows item selling prices in an editable grid and turns them into a printed sheet, an Excel copy
' or a PDF price list. Item categories and price types come from an attribute cache, read from a
' local XML file or from the server, and fill two combo boxes. Changing the category refetches
' prices from the remote inventory service into dtIndex. Changing the price type only refilters
' that table locally, and the grid is bound to the result. Saving, deleting, printing and PDF
' output all work on the selected or displayed grid rows, and the PDF step needs addressData to
' run first to find the sales address. The output folder, the note and both combo selections are
' kept in the current user's registry between visits.
Imports System.Windows.Controls
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Drawing

Imports System.Windows.Navigation
Imports SharedFunctions
Imports pmsPrintFunctions


Imports Microsoft.Win32.Registry
Imports System.ComponentModel
Imports System.Drawing.Text

Imports Siberix
Imports Siberix.Drawing
Imports Siberix.Drawing.Layout
Imports Siberix.PDF
Imports System.IO

Imports System.Drawing.Imaging

Partial Public Class inv_saleprice_page
    Inherits System.Windows.Controls.Page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Gate for the combo handlers and loadIndex: while it is 0 they return at once, so the
    ''' selections made during Page_Loaded do not each start a server load. Page_Loaded sets it to 1
    ''' just before its single loadPage call.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print; it carries over between PrintPage calls so each page
    ''' continues where the last one stopped, and printGrid resets it to 0.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Printed page counter, reset by printGrid and raised once per PrintPage call for the footer.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' Session value sent with the user ID on every server call here; it is set only through the
    ''' write-only UserS property, so it must be assigned before the page loads.
    ''' </summary>
    Dim m_UserS As String

    ''' <summary>
    ''' Address rows loaded by addressData; its row at csales supplies the sales address block that
    ''' PriceListPDF draws.
    ''' </summary>
    Dim dtBadr As New DataTable

    ''' <summary>
    ''' Row index in dtBadr of the Sales address, set by addressData and read by PriceListPDF.
    ''' </summary>
    Dim csales As Integer

    ''' <summary>
    ''' Attribute cache: table 0 holds item types (ItemType, ItemTypeID) and table 4 holds price
    ''' types (PriceType, PriceTypeID); other tables are not read on this page.
    ''' </summary>
    Public dsAttributesCache As New DataSet

    ''' <summary>
    ''' Loaded from the registry on load, changed by btnFilePath_Click and written back by
    ''' saveIndexes; while it is empty, addressData refuses to build a PDF.
    ''' </summary>
    Dim filepath As String = "" ' store common path for file save

    ''' <summary>
    ''' Full path of the last PDF written by PriceListPDF; it stays empty until a PDF has been
    ''' saved, which btnPDFOpenPriceList_Click checks.
    ''' </summary>
    Dim fullpath As String = "" ' store common path for file save

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Price rows for the selected category as returned by the server; filterData binds either this
    ''' table or a price-type view of it to the grid.
    ''' </summary>
    Private dtIndex As New DataTable

    ''' <summary>
    ''' Order matters here: loadValueRanges fills both combos before the stored indexes are applied,
    ''' and gridStyle adds the columns before any data is bound. Each stored value is read in its
    ''' own Try, so a missing or bad value only leaves its default in place.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)

        statBarSettings()
        loadValueRanges()
        gridStyle()

        Try
            Dim dkey As Microsoft.Win32.RegistryKey
            ' Opened read-only; when the key does not exist yet, as on a first visit, filepath
            ' stays empty.
            dkey = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, False)
            If dkey IsNot Nothing Then
                filepath = dkey.GetValue("filepath", "")
                dkey.Close()
            End If

        Catch ex As Exception
            filepath = ""
        End Try
        lblpdfFilepath.Text = "filepath: " & filepath
        btnFilePath.ToolTip = "filepath: " & filepath


        ' Default note, kept when the registry key is missing; when the key exists but has no
        ' plText value, the note becomes empty.
        txtNote.Text = "Prices are Net Values"
        Try
            Dim dkey As Microsoft.Win32.RegistryKey
            dkey = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, False)
            If dkey IsNot Nothing Then
                txtNote.Text = dkey.GetValue("plText", "")
                dkey.Close()
            End If

        Catch ex As Exception

        End Try

        Try
            Dim dkey As Microsoft.Win32.RegistryKey
            dkey = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, False)
            If dkey IsNot Nothing Then
                ' Stored as text by saveIndexes and assigned to SelectedIndex through implicit
                ' conversion; any failure is swallowed, which leaves the 'All Categories'
                ' selection made by loadValueRanges.
                Dim catValue As Object = dkey.GetValue("cat", "0")
                dkey.Close()
                cmbFilter.SelectedIndex = catValue
            End If
        Catch ex As Exception

        End Try

        Try
            Dim dkey As Microsoft.Win32.RegistryKey
            dkey = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, False)
            If dkey IsNot Nothing Then
                ' Same for the price type combo; the restored index is what loadPage and
                ' filterData read next.
                Dim priceValue As Object = dkey.GetValue("price", "0")
                dkey.Close()
                cmbPriceType.SelectedIndex = priceValue
            End If
        Catch ex As Exception

        End Try

        ' Enable the handlers and load once, now that both combos hold their restored selections.
        lf = 1
        loadPage()

        setCaptionText()

    End Sub

    Private Sub statBarSettings()

        Try

        Catch ex As Exception
            Dim strM As String = Title & "  Error - unable to apply settngs  "
            WriteMsg(strM, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the admin dialog modally and disposes it when it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmADM As New frmAdmin
        Dim dRslt As DialogResult
        dRslt = frmADM.ShowDialog
        If dRslt = DialogResult.OK Then
        End If
        frmADM.Dispose()

    End Sub

    ''' <summary>
    ''' Returns to the previous page in the navigation journal, or goes to HomePage.xaml when there
    ''' is none, as when this page was opened directly.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navService = NavigationService.GetNavigationService(Me)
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

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim frm As New frmAbout
        frm.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Both help entries land here; this page's navigation service is pointed at the manual URL
    ''' held in settings, and a failure is reported through WriteMsg.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navService = NavigationService.GetNavigationService(Me)
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to load help file url "
            WriteMsg(strM, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same back-or-home navigation as mnuClose_Click.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navService = NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to close"
            WriteMsg(strM, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every grid column, hidden ID columns included, into a new DataTable with only string
    ''' columns, in display order, and hands it to ExcelPrintData. Rows are read from the grid, so
    ''' only the rows shown after price-type filtering are exported.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ept As New ExcelPrintData()

        Dim dtp As New DataTable
        For Each column As DataGridViewColumn In dgv1.Columns
            dtp.Columns.Add(column.Name, GetType(String))
        Next

        Dim rw As DataRow
        ' Values are read by column position c, which matches the order in which the columns were
        ' added to dtp.
        For d = 0 To dgv1.Rows.Count - 1
            rw = dtp.NewRow()
            For c = 0 To dgv1.Columns.Count - 1
                rw(c) = dgv1.Rows(d).Cells(c).Value
            Next
            dtp.Rows.Add(rw)
        Next

        ept.CopyToExcel(dtp, "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub

    ''' <summary>
    ''' Sets up a landscape print job titled after the page, and prints only when the user confirms
    ''' the dialog. lp and pc restart at 0, so a second print begins again at row 0 and page 1.
    ''' </summary>
    Private Sub printGrid()

        Dim printDoc As New System.Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Title
        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog
        PrintDialog1.Document = printDoc
        Dim dgr As DialogResult

        dgr = PrintDialog1.ShowDialog
        If dgr = DialogResult.OK Then
            lp = 0
            pc = 0
            printDoc.Print()
        End If

    End Sub

    ''' <summary>
    ''' Called once per printed page. It draws a header and the column titles, then as many grid
    ''' rows as fit, continuing from lp. It sets HasMorePages while rows remain, which makes the
    ''' print system call it again for the next page.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)


        Try

            Dim font1 As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim font2 As New Font("Arial", 10)
            Dim font3 As New Font("Arial", 7)
            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim cmWidth As Integer
            ' Each data row takes two font3 heights: one for the text and one as spacing.
            Dim rHeight As Single = font3.GetHeight(e.Graphics)
            Dim th As Single = font2.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, font1, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += th

            yPos += th

            e.Graphics.DrawString(Title, font2, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += th
            yPos += rHeight
            e.Graphics.DrawString("Item Category: " & cmbFilter.Text & "  Price Type: " & cmbPriceType.Text, font3, System.Drawing.Brushes.Black, xPos, yPos)

            yPos += th
            Dim p1 As New Point(e.MarginBounds.Left, yPos)
            Dim p2 As New Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            yPos += rHeight
            ' The printable width is split into 11 equal columns, one for each visible column that
            ' gridStyle sets up; for example, a margin width of 900 gives 900 / 11 = 81.8, stored
            ' as 82.
            cmWidth = e.MarginBounds.Right - e.MarginBounds.Left
            cmWidth = cmWidth / 11

            For c = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(c).Visible Then
                    ' The money columns get the currency symbol in their header.
                    If dgv1.Columns(c).Name = "UnitPrice" Or dgv1.Columns(c).Name = "AvgInvValue" Then
                        e.Graphics.DrawString(dgv1.Columns(c).HeaderText.ToString() & " " & My.Settings.CurrencySymbol, font3, System.Drawing.Brushes.Black, xPos, yPos)
                    Else
                        e.Graphics.DrawString(dgv1.Columns(c).HeaderText.ToString(), font3, System.Drawing.Brushes.Black, xPos, yPos)
                    End If
                    xPos += cmWidth
                End If
            Next
            yPos += th

            xPos = e.MarginBounds.Left
            Dim drawRowFormat As New StringFormat
            ' Number of rows that fit below the headers, leaving 25 units for the footer; for
            ' example, bottom 750, yPos 160 and rHeight 11 give (750 - 25 - 160) / 22 = 25.7,
            ' rounded to 26 rows.
            Dim vLines As Single = CInt((e.MarginBounds.Bottom - 25 - yPos) / (rHeight + rHeight))
            Dim vc As Integer

            'print all details lines one page at a time
            vc = 0
            While vc < vLines
                ' Stops early on the last page once every grid row has been drawn.
                If (lp = dgv1.Rows.Count) Then
                    Exit While
                Else

                    For c = 0 To dgv1.Columns.Count - 1
                        If dgv1.Columns(c).Visible Then
                            Dim fullColWidthBounds As New RectangleF(xPos, yPos, cmWidth, rHeight)
                            ' Columns before the last grid column trim overflowing text with an
                            ' ellipsis inside their cell rectangle; the last two grid columns are
                            ' hidden, so every printed column is trimmed this way.
                            If c < dgv1.Columns.Count - 1 Then
                                drawRowFormat.Trimming = StringTrimming.EllipsisCharacter
                            Else
                                drawRowFormat.Trimming = StringTrimming.None
                            End If
                            ' LastUpdated is parsed again and printed as a short date, so the
                            ' printed value has no time part.
                            If dgv1.Columns(c).Name.ToString() = "LastUpdated" Then
                                e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(c).Value).ToShortDateString(), font3, System.Drawing.Brushes.Black, fullColWidthBounds, drawRowFormat)
                            Else
                                e.Graphics.DrawString(dgv1.Rows(lp).Cells(c).Value.ToString(), font3, System.Drawing.Brushes.Black, fullColWidthBounds, drawRowFormat)
                            End If
                            xPos += cmWidth
                        End If
                    Next
                    yPos += rHeight
                    yPos += rHeight
                    xPos = e.MarginBounds.Left
                    vc += 1
                    lp += 1
                End If
            End While

            ' More pages are requested while unprinted rows remain; lp keeps its value for the
            ' next call.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' Footer rule 15 units above the bottom margin, with the page number and the print
            ' stamp drawn at the margin edge below it.
            Dim pl1 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pl2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, pl1, pl2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, font3, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, font3, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            drawRowFormat.Dispose()
            font1.Dispose()
            font2.Dispose()
            font3.Dispose()

        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to print transactions  "
            WriteMsg(strM, ex.Message, True)

        End Try


    End Sub

    ''' <summary>
    ''' Fills dsAttributesCache and both combo boxes, and sets each combo to its 'All' entry. The
    ''' local file inv_attributes.xml is used when it exists; otherwise, or if reading it fails, the
    ''' attributes come from the server, which also writes the file for next time. Returns False
    ''' after reporting any failure.
    ''' </summary>
    Private Function loadValueRanges() As Boolean

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try

                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml")
                Else
                    getItemValueRangesDB()
                End If
            Catch ex As Exception
                Dim strMsg1 As String = Title & " , Error  - unable to read attributes file  "
                WriteMsg(strMsg1, ex.Message, True)
                ' Fallback when the cached file cannot be read; getItemValueRangesDB replaces the
                ' cache and rewrites the file.
                getItemValueRangesDB()
            End Try

            ' The "All" rows are inserted at position 0 of tables 0 and 4, so a combo's
            ' SelectedIndex is also the row index in its table. loadIndex, filterData,
            ' setCaptionText and PriceListPDF rely on this. Each call inserts another such row.
            Dim drAll As DataRow
            drAll = dsAttributesCache.Tables(0).NewRow()
            drAll("ItemType") = "All Categories"
            drAll("ItemTypeID") = 0
            dsAttributesCache.Tables(0).Rows.InsertAt(drAll, 0)
            cmbFilter.Items.Clear()
            For i = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
                cmbFilter.Items.Add(dsAttributesCache.Tables(0).Rows(i).Item("ItemType"))
            Next

            ' Index 0 is the 'All Categories' row just inserted; Page_Loaded may then replace it
            ' with the stored index.
            cmbFilter.SelectedIndex = 0

            Dim drAll2 As DataRow
            drAll2 = dsAttributesCache.Tables(4).NewRow()
            drAll2("PriceType") = "All Prices"
            drAll2("PriceTypeID") = 0
            dsAttributesCache.Tables(4).Rows.InsertAt(drAll2, 0)
            ' Commits the inserted rows, so the cache holds no pending changes.
            dsAttributesCache.AcceptChanges()

            cmbPriceType.Items.Clear()
            For i = 0 To dsAttributesCache.Tables(4).Rows.Count - 1
                cmbPriceType.Items.Add(dsAttributesCache.Tables(4).Rows(i).Item("PriceType"))
            Next
            ' Starts on 'All Prices', so filterData shows every price type until the user or the
            ' stored index picks one.
            cmbPriceType.SelectedIndex = 0

        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to load attributes"
            WriteMsg(strM, ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Replaces dsAttributesCache with a copy of the server's item type and price type data and
    ''' saves it with its schema to inv_attributes.xml, so the next load can read the file with the
    ''' same column types. A failed save is only reported; a failed fetch is reported and returns
    ''' False.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean

        Try
            dsAttributesCache.Clear()
            Dim objBo As rem_gen.Iadministration = Activator.GetObject(GetType(rem_gen.Iadministration), locationURI)
            dsAttributesCache = objBo.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strM As String = "Refresh , Error  - unable to save attributes locally  "
                WriteMsg(strM, ex.Message, True)
            End Try

        Catch ex As Exception
            Dim strM As String = "Refresh , Error  - unable to load attributes"
            WriteMsg(strM, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Defines the grid's fixed column set. With AutoGenerateColumns off, only these columns
    ''' appear, and each binds to the dtIndex column named in DataPropertyName. MinQty, UnitPrice,
    ''' LeadTime and UnitQty are left editable and the rest are read-only. The two hidden ID columns
    ''' carry the keys that the save and delete handlers send to the server.
    ''' </summary>
    Private Sub gridStyle()

        With dgv1
            ' EditOnEnter starts editing as soon as a cell gets focus; dgvItems_CellValidating
            ' then checks the value.
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black

            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = False

            ' With Fill sizing, each column's FillWeight sets its share of the grid width; for
            ' example, Description at 105 gets a little more room than ItemNumber at 90.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill


            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver


            Dim dcCategory As New DataGridViewTextBoxColumn
            dcCategory.DataPropertyName = "Category"
            dcCategory.Name = "Category"
            dcCategory.ReadOnly = True
            dcCategory.HeaderText = "Category"

            dcCategory.FillWeight = 75
            .Columns.Add(dcCategory)

            Dim dcItemNumber As New DataGridViewTextBoxColumn
            dcItemNumber.DataPropertyName = "ItemNumber"
            dcItemNumber.Name = "ItemNumber"
            dcItemNumber.ReadOnly = True
            dcItemNumber.HeaderText = "ItemNumber"

            dcItemNumber.FillWeight = 90
            .Columns.Add(dcItemNumber)

            Dim dcDescription As New DataGridViewTextBoxColumn
            dcDescription.DataPropertyName = "Description"
            dcDescription.Name = "Description"
            dcDescription.HeaderText = "Description"
            dcDescription.ReadOnly = True
            dcDescription.FillWeight = 105
            .Columns.Add(dcDescription)

            Dim dcPriceType As New DataGridViewTextBoxColumn
            dcPriceType.DataPropertyName = "PriceType"
            dcPriceType.Name = "PriceType"
            dcPriceType.HeaderText = "Price Type"
            dcPriceType.ReadOnly = True
            dcPriceType.FillWeight = 75
            .Columns.Add(dcPriceType)

            Dim dcMinQty As New DataGridViewTextBoxColumn
            dcMinQty.DataPropertyName = "MinQty"
            dcMinQty.Name = "MinQty"
            dcMinQty.HeaderText = "Min Qty"

            dcMinQty.FillWeight = 55
            .Columns.Add(dcMinQty)

            Dim dcUnitPrice As New DataGridViewTextBoxColumn
            dcUnitPrice.DataPropertyName = "UnitPrice"
            dcUnitPrice.Name = "UnitPrice"
            ' N2 shows two decimals on screen only; the PDF and markup code read the raw cell
            ' value, not this display format.
            dcUnitPrice.DefaultCellStyle.Format = "N2"
            dcUnitPrice.HeaderText = "Unit Price"
            dcUnitPrice.FillWeight = 90
            .Columns.Add(dcUnitPrice)

            Dim dcLastUpdated As New DataGridViewTextBoxColumn
            dcLastUpdated.DataPropertyName = "LastUpdated"
            dcLastUpdated.Name = "LastUpdated"
            dcLastUpdated.ReadOnly = True
            dcLastUpdated.DefaultCellStyle.Format = "d"
            dcLastUpdated.HeaderText = "Last Updated"
            dcLastUpdated.FillWeight = 80
            .Columns.Add(dcLastUpdated)

            Dim dcLeadTime As New DataGridViewTextBoxColumn
            dcLeadTime.DataPropertyName = "LeadTime"
            dcLeadTime.Name = "LeadTime"
            dcLeadTime.HeaderText = "Lead"

            dcLeadTime.FillWeight = 55
            .Columns.Add(dcLeadTime)

            Dim dcUnitQty As New DataGridViewTextBoxColumn
            dcUnitQty.DataPropertyName = "UnitQty"
            dcUnitQty.Name = "UnitQty"
            dcUnitQty.HeaderText = "Unit"

            dcUnitQty.FillWeight = 55
            .Columns.Add(dcUnitQty)

            Dim dcUnitDescription As New DataGridViewTextBoxColumn
            dcUnitDescription.DataPropertyName = "UnitDescription"
            dcUnitDescription.Name = "UnitDescription"
            dcUnitDescription.ReadOnly = True

            dcUnitDescription.HeaderText = "Unit Desc"
            dcUnitDescription.FillWeight = 85
            .Columns.Add(dcUnitDescription)

            Dim dcAvgInvValue As New DataGridViewTextBoxColumn
            dcAvgInvValue.DataPropertyName = "AvgInvValue"
            dcAvgInvValue.Name = "AvgInvValue"
            dcAvgInvValue.ReadOnly = True
            dcAvgInvValue.HeaderText = "Inv Value"
            dcAvgInvValue.DefaultCellStyle.Format = "N2"
            dcAvgInvValue.FillWeight = 65
            .Columns.Add(dcAvgInvValue)

            ' Hidden columns are skipped when printing but still go into the Excel export.
            Dim dcPriceTypeID As New DataGridViewTextBoxColumn
            dcPriceTypeID.DataPropertyName = "PriceTypeID"
            dcPriceTypeID.Name = "PriceTypeID"
            dcPriceTypeID.Visible = False
            .Columns.Add(dcPriceTypeID)

            Dim dcPriceBreakID As New DataGridViewTextBoxColumn
            dcPriceBreakID.DataPropertyName = "PriceBreakID"
            dcPriceBreakID.Name = "PriceBreakID"
            dcPriceBreakID.Visible = False
            .Columns.Add(dcPriceBreakID)
        End With

    End Sub

    ''' <summary>
    ''' A new category needs a new server fetch, so this handler reloads through loadPage. The
    ''' caption is cleared first and rebuilt by setCaptionText once the data is bound.
    ''' </summary>
    Private Sub cmbFilter_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If lf = 0 Then Exit Sub

        txtCaptionText.Text = ""

        loadPage()

    End Sub

    ''' <summary>
    ''' Loads prices for the selected category; the price-type selection is applied afterwards by
    ''' filterData.
    ''' </summary>
    Private Sub loadPage()

        loadIndex("no", dsAttributesCache.Tables(4).Rows(cmbPriceType.SelectedIndex).Item("PriceTypeID"))


    End Sub

    ''' <summary>
    ''' Fetches all prices for the category selected in cmbFilter, passing that row's ItemTypeID
    ''' from table 0 (0 for 'All Categories'), then rebinds the grid through filterData. Any
    ''' failure, including an unreachable server, is reported and leaves the previous dtIndex in
    ''' place.
    ''' </summary>
    Private Sub loadIndex(ByVal SearchAttribute As String, ByVal ItemTypeID As Integer)

        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim objBo As rem_gen.IInventoryForm = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
            dtIndex = objBo.loadPrices("", "no", dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemTypeID"), My.Settings.UserID, m_UserS).Copy
            dtIndex.Columns.Item("PriceBreakID").ColumnMapping = MappingType.Hidden
            dtIndex.Columns.Item("PriceTypeID").ColumnMapping = MappingType.Hidden

            filterData()
        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to load index"
            WriteMsg(strM, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' A price type change only refilters the rows already in dtIndex; no server call is made.
    ''' </summary>
    Private Sub cmbPriceType_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub

        filterData()

    End Sub

    ''' <summary>
    ''' Index 0 is 'All Prices' and binds the whole table. Any other index binds a DataView filtered
    ''' on the PriceTypeID from the same row of table 4; for example, index 2 whose row holds ID 7
    ''' gives the filter 'PriceTypeID = 7'.
    ''' </summary>
    Private Sub filterData()
        dgv1.DataSource = Nothing
        If cmbPriceType.SelectedIndex > 0 Then
            Dim dvp As New DataView(dtIndex)
            dvp.RowFilter = "PriceTypeID = " & dsAttributesCache.Tables(4).Rows(cmbPriceType.SelectedIndex).Item("PriceTypeID").ToString
            dgv1.DataSource = dvp
        Else
            dgv1.DataSource = dtIndex
        End If

        setCaptionText()
    End Sub

    ''' <summary>
    ''' Jumps to the 1-based row number typed in txtCurrentRow: entering 5 scrolls to grid index 4
    ''' and selects it. Numbers above the row count are ignored.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If WholeNumber.valid(txtCurrentRow.Text) Then
            Dim targetRow As Integer = CInt(txtCurrentRow.Text)

            If targetRow <= dgv1.Rows.Count Then
                dgv1.FirstDisplayedScrollingRowIndex = targetRow - 1
                dgv1.CurrentCell = dgv1.Rows(targetRow - 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub

    Private Sub dgv1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Moves the selection one row down, and does nothing on the last row or when no row is
    ''' selected; in full-row selection mode, setting CurrentCell selects the whole row.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnNext_Click, stopping at the first row.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the category caption, the 'Row n of m' label, the row box and the markup line for
    ''' the selected row. With no selection, rc stays -1, the label reads 'Row 0 of m' and the
    ''' markup line is left as it was.
    ''' </summary>
    Private Sub setCaptionText()

        Try
            txtCaptionText.Text = "Category - " + dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemType")

            Dim rc As Integer = -1
            If dgv1.SelectedRows.Count > 0 Then
                rc = dgv1.SelectedRows.Item(0).Index
            End If
            lblRow.Text = "Row " & (rc + 1).ToString & " of " & dgv1.Rows.Count.ToString()
            txtCurrentRow.Text = (rc + 1).ToString

            If rc < 0 Then Exit Sub

            ' Markup is the unit price as a percentage of the average inventory value: a price of
            ' 15.00 on a value of 10.00 gives 100 * 15 / 10 = 150.00%. A zero or negative value
            ' skips the division and is shown in red as unspecified.
            If dgv1.SelectedRows.Item(0).Cells("AvgInvValue").Value > 0.0 Then
                txtMarkup.Foreground = System.Windows.Media.Brushes.Blue
                txtMarkup.Text = "Markup (Avg Inv): " & Format((100.0 * dgv1.SelectedRows.Item(0).Cells("UnitPrice").Value) / dgv1.SelectedRows.Item(0).Cells("AvgInvValue").Value, "####.00") & "%"
            Else
                txtMarkup.Text = "Markup (Avg Inv):  Unspecified%"
                txtMarkup.Foreground = System.Windows.Media.Brushes.Red
            End If

        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to read item price data  "
            WriteMsg(strM, ex.Message, True)
        End Try


    End Sub

    ''' <summary>
    ''' Checks an edited cell before it is committed: MinQty and LeadTime must parse as whole
    ''' numbers of 0 or more, and UnitPrice as a decimal of 0 or more. A failing value cancels the
    ''' edit, so the cell keeps focus and shows an error. A valid value that differs from the stored
    ''' one is flagged 'not saved' until a save clears it. Other columns are not checked.
    ''' </summary>
    Private Sub dgvItems_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim i As Integer
        Dim d As Decimal

        If dgv1.Columns(e.ColumnIndex).Name = "MinQty" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), i) OrElse i < 0 Then
                dgv1.CurrentCell.ErrorText = "value must be a number"
                e.Cancel = True
            ElseIf dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> e.FormattedValue Then
                dgv1.CurrentCell.ErrorText = "not saved"
            End If

        ElseIf dgv1.Columns(e.ColumnIndex).Name = "LeadTime" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), i) OrElse i < 0 Then
                dgv1.CurrentCell.ErrorText = "value must be a number"
                e.Cancel = True
            ElseIf dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> e.FormattedValue Then
                dgv1.CurrentCell.ErrorText = "not saved"
            End If

        ElseIf dgv1.Columns(e.ColumnIndex).Name = "UnitPrice" Then
            If Not Decimal.TryParse(e.FormattedValue.ToString(), d) OrElse d < 0 Then
                dgv1.CurrentCell.ErrorText = "value must be in a ##.00 format"
                e.Cancel = True
            ElseIf dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> e.FormattedValue Then
                dgv1.CurrentCell.ErrorText = "not saved"
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sends the selected row's price break to the server. When the percentage box is ticked, the
    ''' unit price is first raised by that percentage: 20.00 with 5 gives 20 + 20 * 5 / 100 = 21.00.
    ''' A bad percentage turns the box yellow and nothing is sent.
    ''' </summary>
    Private Sub btnSaveUpdates_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        Dim blnOK As Boolean = True

        txtPercentIncrease.Background = System.Windows.Media.Brushes.White

        If chkPercentageIncrease.IsChecked Then
            If Not verifyDecimalPercentage.valid(txtPercentIncrease.Text) Then
                txtPercentIncrease.ToolTip = "Value must in a ##.00 format"
                txtPercentIncrease.Background = System.Windows.Media.Brushes.Yellow
                blnOK = False
            End If
            If blnOK Then
                dgv1.SelectedRows(0).Cells("UnitPrice").Value = CDec(dgv1.SelectedRows(0).Cells("UnitPrice").Value) + (CDec(dgv1.SelectedRows(0).Cells("UnitPrice").Value) * CDec(txtPercentIncrease.Text)) / 100.0
            End If
        End If
        If blnOK Then
            Try
                Dim objBo As rem_gen.IInventoryForm = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
                ' PriceBreakID identifies the row on the server; the unit price, price type, lead
                ' time and minimum quantity are taken from the grid as they stand after any edits.
                objBo.updatePrices(CLng(dgv1.SelectedRows(0).Cells("PriceBreakID").Value), CDec(dgv1.SelectedRows(0).Cells("UnitPrice").Value), CInt(dgv1.SelectedRows(0).Cells("PriceTypeID").Value), CInt(dgv1.SelectedRows(0).Cells("LeadTime").Value), CInt(dgv1.SelectedRows(0).Cells("MinQty").Value), My.Settings.UserID, m_UserS)
                Dim r As Integer = dgv1.SelectedRows(0).Index
                ' Reached only when the server call returns. The grid then shows today's date and
                ' marks LastUpdated 'updated', and the three editable cells lose the 'not saved'
                ' marker set during validation.
                dgv1.Rows(r).Cells("LastUpdated").Value = Now().ToShortDateString()
                dgv1.Rows(r).Cells("LastUpdated").ErrorText = "updated"
                dgv1.Rows(r).Cells("UnitPrice").ErrorText = "-"
                dgv1.Rows(r).Cells("UnitPrice").ErrorText = ""
                dgv1.Rows(r).Cells("LeadTime").ErrorText = "-"
                dgv1.Rows(r).Cells("LeadTime").ErrorText = ""
                dgv1.Rows(r).Cells("MinQty").ErrorText = "-"
                dgv1.Rows(r).Cells("MinQty").ErrorText = ""

            Catch ex As Exception
                Dim strM As String = Title & " , Error  - unable to update new item price data "
                WriteMsg(strM, ex.Message, True)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Removes the selected row from the grid and commits the removal in dtIndex, so the row drops
    ''' out of later print, Excel and PDF output. The server is not told.
    ''' </summary>
    Private Sub btnRemovePreview_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
        dtIndex.AcceptChanges()

        setCaptionText()

    End Sub

    ''' <summary>
    ''' Deletes the selected price break on the server after confirmation, then drops its row from
    ''' the grid; OK in the message box has the value 1, which is what the comparison tests.
    ''' </summary>
    Private Sub btnDeletePrice_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If dgv1.SelectedRows.Count = 0 Then Exit Sub
            Dim ans As String = System.Windows.Forms.MessageBox.Show("Delete price?", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If ans = 1 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim objBo As rem_gen.IInventoryForm = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
                objBo.deletePrices(CInt(dgv1.SelectedRows(0).Cells("PriceBreakID").Value), My.Settings.UserID, m_UserS)
                dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
                setCaptionText()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            End If
        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to delete price "
            WriteMsg(strM, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the price dialog for the selected row's item number, with the add-item button hidden,
    ''' and passes it the user ID and session value.
    ''' </summary>
    Private Sub btnNewPrice_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If dgv1.SelectedRows.Count = 0 Then
            System.Windows.Forms.MessageBox.Show("An existing item-price must be selected, or a new item entry made", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim frm As New frmInvPricesDLG
        frm.btnAddNewItem.Visible = False
        frm.ToolStripSeparator6.Visible = False
        frm.Text = "Item selling prices for " + dgv1.SelectedRows(0).Cells("ItemNumber").Value

        frm.ItemNumber = dgv1.SelectedRows(0).Cells("ItemNumber").Value

        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS

        frm.lblUnitPrice.Text = "Unit Price " & My.Settings.CurrencySymbol

        frm.loadUserPer(153)   'enable grid add and save buttons based on user permissions

        frm.ShowDialog()

        If frm.DialogResult = DialogResult.OK Then

        End If
        frm.Dispose()

    End Sub

    ''' <summary>
    ''' Lets the user pick the PDF output folder, starting from the current one when it still
    ''' exists. The new folder takes effect at once and is saved to the registry on unload; errors
    ''' from the dialog are ignored.
    ''' </summary>
    Private Sub btnFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fdlg As New FolderBrowserDialog()
        Try
            If My.Computer.FileSystem.DirectoryExists(filepath) Then
                fdlg.SelectedPath = filepath
            End If
            Dim dResult As DialogResult = fdlg.ShowDialog
            If dResult = DialogResult.OK Then
                filepath = fdlg.SelectedPath()
                lblpdfFilepath.Text = "filepath: " & filepath
                btnFilePath.ToolTip = "filepath: " & filepath
            End If
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' A PDF is built only after addressData has found the sales address and confirmed that a
    ''' folder is set.
    ''' </summary>
    Private Sub btnPriceListPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not addressData() Then
            Exit Sub
        Else
            PriceListPDF()
        End If

    End Sub

    ''' <summary>
    ''' Checks that a price type is selected and an output folder is set, then loads the account's
    ''' addresses and finds the one of type Sales, whose row index goes to csales. When filepath is
    ''' empty the message is shown, and since that branch has no Return the function yields the
    ''' default False. The contact fields get labels here so PriceListPDF can print them as they
    ''' are.
    ''' </summary>
    Private Function addressData() As Boolean

        If cmbPriceType.SelectedIndex < 0 Then Return False

        If filepath = "" Then
            System.Windows.Forms.MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim badr As New Addresses
            dtBadr.Clear()

            ' A fresh copy on each call, so the labels added below never pile up on a previous
            ' run's values.
            dtBadr = badr.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy

            Dim dv As New DataView(dtBadr)
            ' Find searches on the sort key, so the view must be sorted on AddressType first.
            dv.Sort = "AddressType"

            ' Returns the row's position in the view, not in the table, or -1 when there is no
            ' Sales row.
            csales = dv.Find("Sales")

            If csales = -1 Then
                MsgBox("Company sales address not defined.")
                Return False
            End If
            ' Maps the view position back to the table row index that PriceListPDF uses.
            csales = dtBadr.Rows.IndexOf(dv(csales).Row)

            ' Only non-empty fields get a label; for example, a phone value becomes 'tel: '
            ' followed by the number, while an empty fax stays empty.
            If dtBadr.Rows(csales).Item(6) > "" Then dtBadr.Rows(csales).Item(6) = "tel: " + dtBadr.Rows(csales).Item(6)
            If dtBadr.Rows(csales).Item(8) > "" Then dtBadr.Rows(csales).Item(8) = "fax: " + dtBadr.Rows(csales).Item(8)
            If dtBadr.Rows(csales).Item(7) > "" Then dtBadr.Rows(csales).Item(7) = "email: " + dtBadr.Rows(csales).Item(7)
            If dtBadr.Rows(csales).Item(9) > "" Then dtBadr.Rows(csales).Item(9) = "contact: " + dtBadr.Rows(csales).Item(9)

            Return True

        End If

    End Function

    ''' <summary>
    ''' Writes a PDF price list of the rows now in the grid to filepath. Page one carries a boxed
    ''' header with the account name, sales address, optional logo, selection and note. The rows
    ''' follow in a table that is split across pages, and every page gets a footer with the
    ''' registration and tax numbers and 'Page n of m'. Returns False after reporting any failure.
    ''' </summary>
    Private Function PriceListPDF() As Boolean
        Dim bg As MemoryStream = Nothing
        Dim logoImage As System.Drawing.Image = Nothing

        Try

            Dim pdfTitle = ""
            ' The account name is cut to 30 characters for the file name, so a 45-character name
            ' keeps only its first 30.
            If My.Settings.AccountName.Length > 30 Then
                pdfTitle = My.Settings.AccountName.Substring(0, 30)
            Else
                pdfTitle = My.Settings.AccountName
            End If
            ' The file name joins the shortened account name, the selected category and the price
            ' type, each passed through StripWhiteSpace.stripped, and the whole is then passed
            ' through safeFileName.clean.
            Dim inFile As String = "PriceList-" & StripWhiteSpace.stripped(pdfTitle) & "-" & StripWhiteSpace.stripped(dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemType")) & "-" & StripWhiteSpace.stripped(dsAttributesCache.Tables(4).Rows(cmbPriceType.SelectedIndex).Item("PriceType"))
            inFile = SharedFunctions.safeFileName.clean(inFile)

            ' Create Document
            Dim doc As New PDF.Document()
            doc.Options.Compress = True
            doc.Options.Encode = True
            doc.Info.Title = "PriceList"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.rendabex-systems.com)"

            ' Create text styles
            Dim TimesRomanBold As New Layout.Style()
            TimesRomanBold.Font = New Font("Times New Roman", 16, System.Drawing.FontStyle.Bold)
            TimesRomanBold.Brush = New SolidBrush(Color.Black)

            Dim Arial5 As New Layout.Style()
            Arial5.Font = New Font("Arial", 10, System.Drawing.FontStyle.Regular)
            Arial5.Brush = New SolidBrush(Color.DarkBlue)

            Dim Arial2 As New Layout.Style()
            Arial2.Font = New Font("Arial", 7)
            Arial2.Brush = New SolidBrush(Color.Black)

            Dim Arial2b As New Layout.Style()
            Arial2b.Font = New Font("Arial", 7, System.Drawing.FontStyle.Bold)
            Arial2b.Brush = New SolidBrush(Color.Black)


            Dim tableroot As Table.Table = Nothing

            Dim rw As Table.Row = Nothing

            Dim cll As Layout.Table.Cell = Nothing

            Dim txt As Layout.Text.Text = Nothing

            Dim pg As PDF.Page = Nothing

            pg = doc.Pages.AddPage()

            pg.Graphics.Brush = New SolidBrush(System.Drawing.Color.FromArgb(250, 250, 250))
            pg.Graphics.Pen = New Pen(Color.Black)

            ' Header box from (20, 35), 570 wide and 140 high; the text block is drawn inside it
            ' at (25, 45), and the first table starts just below it at 177.5.
            pg.Graphics.DrawRoundRect(20, 35, 570, 140, 5, 5, 2)

            txt = New Layout.Text.Text()
            txt.Style = TimesRomanBold
            txt.AddContent(My.Settings.AccountName & Chr(13))

            Dim tbl As New DataTable
            Dim objBse As New Bse
            tbl = objBse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            ' The logo is drawn only when the account has a non-null Logo value; its stream and
            ' image are kept until the Finally block disposes them.
            If tbl.Rows.Count > 0 AndAlso Not IsDBNull(tbl.Rows(0).Item("Logo")) Then
                Dim aBytes As Byte() = tbl.Rows(0).Item("Logo")
                bg = New MemoryStream(aBytes)

                bg.Position = 0
                logoImage = System.Drawing.Image.FromStream(bg)
                pg.Graphics.DrawImage(logoImage, 75, 385, 45, logoImage.Width, logoImage.Height)
            End If

            txt.Style = Arial2
            txt.AddContent(Chr(13))
            ' Address columns of the Sales row, with the labels added by addressData; column 5 and
            ' the tel/fax line appear only when they hold text.
            txt.AddContent(dtBadr.Rows(csales).Item(1))
            txt.AddContent(Chr(13))
            txt.AddContent(dtBadr.Rows(csales).Item(2))
            txt.AddContent(Chr(13))
            txt.AddContent(dtBadr.Rows(csales).Item(3) + "  " + dtBadr.Rows(csales).Item(4))
            txt.AddContent(Chr(13))
            If dtBadr.Rows(csales).Item(5) > "" Then
                txt.AddContent(dtBadr.Rows(csales).Item(5))
                txt.AddContent(Chr(13))
            End If
            txt.AddContent(Chr(13))
            If dtBadr.Rows(csales).Item(6) > "" Then
                txt.AddContent(dtBadr.Rows(csales).Item(6) + "   " + dtBadr.Rows(csales).Item(8))
                txt.AddContent(Chr(13))
            End If
            txt.AddContent(dtBadr.Rows(csales).Item(7) + "   " + dtBadr.Rows(csales).Item(9))
            txt.AddContent(Chr(13))
            txt.AddContent(Chr(13))

            txt.Alignment = Layout.TextAlignment.Left

            ' Arial5 is passed for this line only; the note line after it goes back to Arial2.
            txt.AddContent("Price List - Category: " + dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemType") + "  Price Type: " + dsAttributesCache.Tables(4).Rows(cmbPriceType.SelectedIndex).Item("PriceType"), Arial5)

            txt.AddContent(Chr(13))
            txt.AddContent(Chr(13))

            txt.AddContent("Prices in " & My.Settings.CurrencySymbol & "   " & txtNote.Text, Arial2)

            txt.Width = 570
            ' Measure lays out the text at the 570 width before it is positioned and drawn.
            txt.Measure(pg.Graphics)
            txt.Left = 25
            txt.Top = 45
            txt.Draw(pg.Graphics)

            Dim firstPg As Boolean = True
            ' Usable page height for the table: a row stays on the page only while the table's top
            ' plus its height plus 60 stays within 700.
            Dim hgtPage100 As Single = 700

            Dim tbpg As Integer = 0

            Dim fstTbl As Boolean = True

            ' Values from the previous row, used to blank repeated category, item and price type
            ' cells. The prev copies taken at the top of each pass let a row that moves to a new
            ' page be rebuilt from the same state.
            Dim curCategoryID As String = ""
            Dim curItemNumber As String = ""
            Dim curPriceType As String = ""

            'process all row in dgv1
            Dim ir As Integer
            ' Walks the grid rather than dtIndex, so the list holds only the rows shown after
            ' price-type filtering and preview removals, in grid order.
            For ir = 0 To dgv1.Rows.Count - 1
                Dim prevCategoryID As String = curCategoryID
                Dim prevItemNumber As String = curItemNumber
                Dim prevPriceType As String = curPriceType

                ' fstTbl is set at the start and after each page break; a new table with its own
                ' header row is then started, at 177.5 on the first page and at 45 on later pages.
                If fstTbl Then
                    tableroot = New Table.Table()
                    tableroot.Borders = New Borders(0.5F, Color.Black, DashStyle.Solid)

                    tableroot.CellPaddings = New Paddings(5)
                    tableroot.CellBorders = New Borders(0.5F, Color.Black, DashStyle.Solid)
                    tableroot.Left = 20
                    If firstPg Then
                        tableroot.Top = 177.5
                        firstPg = False
                    Else
                        tableroot.Top = 45
                    End If

                    rw = tableroot.AddRow()

                    ' The Category column exists only for 'All Categories' and the PriceType
                    ' column only for 'All Prices'; with one of each chosen, the heading line
                    ' already names them. Header and data rows test the same conditions, so their
                    ' cell counts match.
                    If cmbFilter.SelectedIndex = 0 Then
                        cll = rw.AddCell()
                        cll.WidthPercentage = 10
                        cll.BackColor = Color.FromArgb(250, 250, 250)
                        txt = cll.AddText
                        txt.Style = Arial2
                        txt.AddContent("Category")
                        cll.VerticalAlignment = Layout.VerticalAlignment.Middle
                    End If
                    cll = rw.AddCell()
                    cll.WidthPercentage = 10
                    cll.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cll.AddText
                    txt.Style = Arial2
                    txt.AddContent("Item")
                    cll.VerticalAlignment = Layout.VerticalAlignment.Middle

                    cll = rw.AddCell()
                    cll.WidthPercentage = 20
                    cll.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cll.AddText
                    txt.Style = Arial2
                    txt.AddContent("Description")
                    cll.VerticalAlignment = Layout.VerticalAlignment.Middle

                    If cmbPriceType.SelectedIndex = 0 Then
                        cll = rw.AddCell()
                        cll.WidthPercentage = 8
                        cll.BackColor = Color.FromArgb(250, 250, 250)
                        txt = cll.AddText
                        txt.Style = Arial2
                        txt.AddContent("PriceType")
                        cll.VerticalAlignment = Layout.VerticalAlignment.Middle
                    End If
                    cll = rw.AddCell()
                    cll.WidthPercentage = 5
                    cll.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cll.AddText
                    txt.Style = Arial2
                    txt.AddContent("Min Qty")
                    cll.VerticalAlignment = Layout.VerticalAlignment.Middle

                    cll = rw.AddCell()
                    cll.WidthPercentage = 7
                    cll.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cll.AddText
                    txt.Style = Arial2
                    txt.AddContent("Unit Price")
                    cll.VerticalAlignment = Layout.VerticalAlignment.Middle

                    cll = rw.AddCell()
                    cll.WidthPercentage = 5
                    cll.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cll.AddText
                    txt.Style = Arial2
                    txt.AddContent("Unit Qty")
                    cll.VerticalAlignment = Layout.VerticalAlignment.Middle

                    cll = rw.AddCell()
                    cll.WidthPercentage = 8
                    cll.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cll.AddText
                    txt.Style = Arial2
                    txt.AddContent("Unit Description")
                    cll.VerticalAlignment = Layout.VerticalAlignment.Middle

                    fstTbl = False
                End If

                rw = tableroot.AddRow()


                If cmbFilter.SelectedIndex = 0 Then
                    cll = rw.AddCell()
                    cll.WidthPercentage = 10
                    cll.BackColor = System.Drawing.Color.White
                    txt = cll.AddText
                    txt.Style = Arial2
                    ' The category is printed only when it differs from the row above, so a run of
                    ' one category shows its name once.
                    If curCategoryID <> dgv1.Rows(ir).Cells("Category").Value Then
                        txt.AddContent(dgv1.Rows(ir).Cells("Category").Value)
                    Else
                        txt.AddContent("")
                    End If
                    txt.Alignment = Layout.TextAlignment.Left
                    curCategoryID = dgv1.Rows(ir).Cells("Category").Value
                End If

                cll = rw.AddCell()
                cll.WidthPercentage = 10
                txt = cll.AddText
                txt.Style = Arial2
                ' Repeated item rows, such as several price breaks of one item, print a ditto mark
                ' ('') in place of the number and the description.
                If curItemNumber <> dgv1.Rows(ir).Cells("ItemNumber").Value Then
                    txt.AddContent(dgv1.Rows(ir).Cells("ItemNumber").Value)
                    cll.BackColor = System.Drawing.Color.White
                Else
                    txt.AddContent("''")
                    cll.BackColor = System.Drawing.Color.White
                End If

                txt.Alignment = Layout.TextAlignment.Left

                cll = rw.AddCell()
                cll.WidthPercentage = 20
                txt = cll.AddText
                txt.Style = Arial2
                If curItemNumber <> dgv1.Rows(ir).Cells("ItemNumber").Value Then
                    txt.AddContent(dgv1.Rows(ir).Cells("Description").Value)
                    cll.BackColor = System.Drawing.Color.White
                Else
                    txt.AddContent("''")
                    cll.BackColor = System.Drawing.Color.White
                End If

                txt.Alignment = Layout.TextAlignment.Left
                ' Updated only after both item cells, because both compare against the previous
                ' row's item.
                curItemNumber = dgv1.Rows(ir).Cells("ItemNumber").Value

                If cmbPriceType.SelectedIndex = 0 Then

                    cll = rw.AddCell()
                    cll.WidthPercentage = 8
                    If curItemNumber <> dgv1.Rows(ir).Cells("ItemNumber").Value Then
                        cll.BackColor = System.Drawing.Color.White
                    Else
                        cll.BackColor = System.Drawing.Color.White
                    End If

                    txt = cll.AddText
                    txt.Style = Arial2
                    ' Same ditto rule for the price type.
                    If curPriceType <> dgv1.Rows(ir).Cells("PriceType").Value Then
                        txt.AddContent(dgv1.Rows(ir).Cells("PriceType").Value)
                    Else
                        txt.AddContent("''")
                    End If
                    curPriceType = dgv1.Rows(ir).Cells("PriceType").Value
                    txt.Alignment = Layout.TextAlignment.Left
                End If


                cll = rw.AddCell()
                cll.WidthPercentage = 5
                txt = cll.AddText
                txt.Style = Arial2
                txt.AddContent(dgv1.Rows(ir).Cells("MinQty").Value.ToString)
                txt.Alignment = Layout.TextAlignment.Left

                cll = rw.AddCell()
                cll.WidthPercentage = 7
                txt = cll.AddText
                txt.Style = Arial2
                ' The unit price is printed with two decimals, right-aligned.
                txt.AddContent(CDec(dgv1.Rows(ir).Cells("UnitPrice").Value).ToString("N2"))
                txt.Alignment = Layout.TextAlignment.Right

                cll = rw.AddCell()
                cll.WidthPercentage = 5
                If curItemNumber <> dgv1.Rows(ir).Cells("ItemNumber").Value.ToString Then
                    cll.BackColor = System.Drawing.Color.White
                Else
                    cll.BackColor = System.Drawing.Color.White
                End If
                txt = cll.AddText
                txt.Style = Arial2

                txt.AddContent(dgv1.Rows(ir).Cells("UnitQty").Value.ToString)
                txt.Alignment = Layout.TextAlignment.Center

                cll = rw.AddCell()
                cll.WidthPercentage = 8
                If curItemNumber <> dgv1.Rows(ir).Cells("ItemNumber").Value Then
                    cll.BackColor = System.Drawing.Color.White
                Else
                    cll.BackColor = System.Drawing.Color.White
                End If

                txt = cll.AddText
                txt.Style = Arial2
                txt.AddContent(dgv1.Rows(ir).Cells("UnitDescription").Value.ToString)
                txt.Alignment = Layout.TextAlignment.Left

                ' The layout is dropped and measured again after each row, so Height includes the
                ' new row.
                tableroot.DropLayout()

                tableroot.Width = 570
                tableroot.Measure(pg.Graphics)

                ' Page break test: on page one, a table 470 high gives 177.5 + 470 + 60 = 707.5 >
                ' 700, so the row just added is removed, the table is drawn as it is and a new
                ' page begins. ir is stepped back so the For loop's increment returns to the same
                ' row, and the ditto state is rolled back so that row is rebuilt as the first data
                ' row under a new header.
                If tableroot.Top + tableroot.Height + 60 > hgtPage100 Then
                    ir = ir - 1
                    curCategoryID = prevCategoryID
                    curItemNumber = prevItemNumber
                    curPriceType = prevPriceType
                    tableroot.Rows.Remove(tableroot.Rows.Size - 1)
                    tableroot.DropLayout()
                    tableroot.Width = 570
                    tableroot.Measure(pg.Graphics)
                    tableroot.Draw(pg.Graphics)
                    pg = doc.Pages.AddPage()

                    fstTbl = True
                End If

            Next

            ' Draws the last table. With no grid rows no table is created, so this call raises and
            ' the Catch reports it.
            tableroot.Draw(pg.Graphics)

            Dim yposFt As Integer = CInt(tableroot.Top + tableroot.Height + 5)

            pg.Graphics.Font = New Font("Arial", 7)
            pg.Graphics.Brush = New SolidBrush(Color.Black)

            pg.Graphics.DrawString(20, yposFt, "Date: " & Now.ToLongDateString)

            ' Footer pass over every page, made once the page count is final so that 'Page n of m'
            ' is correct.
            tbpg = 0

            Dim tpgs As Integer = doc.Pages.Content.Size
            While tbpg < tpgs

                pg = doc.Pages.Content(tbpg)
                ' Holds a third of the page width; the tax number starts 100 units to the right of
                ' it, so a page 612 wide gives 204 and x = 304.
                Dim hgtHalf As Integer = CInt(pg.Width / 3)
                tbpg += 1
                pg.Graphics.Font = New Font("Arial", 7)
                pg.Graphics.Brush = New SolidBrush(Color.Black)

                ' The registration and tax numbers are printed only when they are set.
                If My.Settings.RegNo > "" Then
                    pg.Graphics.DrawString(50, pg.Height - 20, "Reg No: " & My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    pg.Graphics.DrawString(hgtHalf + 100, pg.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                pg.Graphics.DrawString(pg.Width - 80, pg.Height - 20, "Page " & tbpg.ToString & " of " & tpgs.ToString)
                pg.Graphics.Flush()
            End While

            fullpath = filepath & "\" & inFile & ".pdf"

            ' FileMode.Create replaces an existing file of the same name, so a new run for the
            ' same selection overwrites the old list; the Finally closes the stream even when
            ' generation fails.
            Dim stream As New FileStream(fullpath, FileMode.Create, FileAccess.Write)

            Try
                doc.Generate(stream)
            Finally
                stream.Close()
            End Try

            lblPDFfilename.Text = "file: " & inFile & ".pdf"

        Catch ex As Exception
            Dim strM As String = Title & " , Error  - unable to generate pdf  "
            WriteMsg(strM, ex.Message, True)
            Return False
        Finally
            ' The logo image and its stream are released whether or not the PDF was written.
            If logoImage IsNot Nothing Then logoImage.Dispose()
            If bg IsNot Nothing Then bg.Dispose()
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Opens the last PDF written during this visit through the shell's file association. Before
    ''' one is written, fullpath is empty and a message is shown instead.
    ''' </summary>
    Private Sub btnPDFOpenPriceList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If fullpath = "" Then
            System.Windows.Forms.MessageBox.Show("Save as PDF file before opening", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Dim prc As New Process()
            Dim info As New ProcessStartInfo(fullpath)
            prc.StartInfo = info
            prc.Start()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Unable to open PDF file: " & ex.Message, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Marks Backspace as handled so it goes no further up the element tree, where it could act as
    ''' a back navigation.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Saving on unload lets Page_Loaded restore the folder, the note and both selections next
    ''' time.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    Private Sub saveIndexes()

        ' Each value is written in its own Try, so one failure does not stop the others.
        ' Software\Beltevex\<page name> is created when it does not exist yet.
        Try
            'write the current filepath
            Dim upkey3 As Microsoft.Win32.RegistryKey
            upkey3 = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If upkey3 IsNot Nothing Then
                upkey3.SetValue("filepath", filepath)
                upkey3.Close()
            Else
                Dim parentKey = CurrentUser.OpenSubKey("Software", True)
                Dim newKey = parentKey.CreateSubKey("Beltevex")
                Dim newSubkey = newKey.CreateSubKey(Name)
                newSubkey.SetValue("filepath", filepath)
                newSubkey.Close()
                newKey.Close()
                parentKey.Close()
            End If
        Catch ex As Exception

        End Try
        'write the current note
        Try
            Dim upkey3 As Microsoft.Win32.RegistryKey
            upkey3 = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If upkey3 IsNot Nothing Then
                ' The note is saved as typed, so an empty note is restored as empty rather than as
                ' the default text.
                upkey3.SetValue("plText", txtNote.Text)
                upkey3.Close()
            Else
                Dim parentKey = CurrentUser.OpenSubKey("Software", True)
                Dim newKey = parentKey.CreateSubKey("Beltevex")
                Dim newSubkey = newKey.CreateSubKey(Name)
                newSubkey.SetValue("plText", txtNote.Text)
                newSubkey.Close()
                newKey.Close()
                parentKey.Close()
            End If
        Catch ex As Exception

        End Try
        'write the current Category selection
        Try
            Dim upkey3 As Microsoft.Win32.RegistryKey
            upkey3 = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If upkey3 IsNot Nothing Then
                ' The index is stored as text and counts the 'All' row at 0, matching what
                ' Page_Loaded assigns back.
                upkey3.SetValue("cat", cmbFilter.SelectedIndex.ToString)
                upkey3.Close()
            Else
                Dim parentKey = CurrentUser.OpenSubKey("Software", True)
                Dim newKey = parentKey.CreateSubKey("Beltevex")
                Dim newSubkey = newKey.CreateSubKey(Name)
                newSubkey.SetValue("cat", cmbFilter.SelectedIndex.ToString)
                newSubkey.Close()
                newKey.Close()
                parentKey.Close()
            End If
        Catch ex As Exception

        End Try
        'write the current price type selection
        Try
            Dim upkey3 As Microsoft.Win32.RegistryKey
            upkey3 = CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If upkey3 IsNot Nothing Then
                upkey3.SetValue("price", cmbPriceType.SelectedIndex.ToString)
                upkey3.Close()
            Else
                Dim parentKey = CurrentUser.OpenSubKey("Software", True)
                Dim newKey = parentKey.CreateSubKey("Beltevex")
                Dim newSubkey = newKey.CreateSubKey(Name)
                newSubkey.SetValue("price", cmbPriceType.SelectedIndex.ToString)
                newSubkey.Close()
                newKey.Close()
                parentKey.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub


End Class
