' Prints the dgvPreview and dgvCurrent grids as paged landscape reports, and builds the columns,
' table schema and lookup lists that those grids and combo boxes use. Printing of dgvCurrent
' starts in dgvCurrentPrint, which resets the shared row cursor lp and page counter pc and lets
' PrintDocument call a PrintPage handler once per page. Each handler call draws a header, the
' column titles and as many rows as fit from lp onward, then asks for another page while rows
' remain. The dgvPreview handler works the same way on the same lp and pc fields. Location-type
' lookups come from a local XML cache file when it exists, or else from a remote administration
' service, which also rewrites that file. Ship methods are fetched once and kept in
' dsoeAttributesCache for later calls.
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Draws one page of dgvPreview each time PrintDocument raises PrintPage. It relies on the
    ''' fields lp (next row index to print) and pc (pages printed so far) keeping their values
    ''' between calls, so whoever starts the job must set both to zero first. Each call resumes at
    ''' row lp, moves it forward, and sets HasMorePages while rows remain.
    ''' </summary>
    Private Sub dgvPreviewPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            Dim headerLineHeight As Single
            Dim myFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim printFont2 As New System.Drawing.Font("Arial", 10)
            Dim printFont As New System.Drawing.Font("Arial", 7)
            Dim printX As Single = e.MarginBounds.Left

            Dim printY As Single = e.MarginBounds.Top
            Dim lineHeight As Single
            Dim RowsPerPage As Single
            Dim intCols As Single

            ' Both heights are measured on the page's Graphics, so they are in the same units as
            ' MarginBounds. The 10 pt height sets the spacing between header lines and the 7 pt
            ' height sets the spacing between body rows.
            lineHeight = printFont.GetHeight(e.Graphics)
            headerLineHeight = printFont2.GetHeight(e.Graphics)

            Dim i As Integer
            Dim intVisColumns As Integer
            Dim intCellWidth As Integer

            ' print text header values now
            e.Graphics.DrawString(My.Settings.AccountName, myFont, Brushes.Black, printX, printY)
            ' Two header steps leave room under the account name, which is drawn in a 14 pt font
            ' taller than a single step.
            printY += headerLineHeight
            printY += headerLineHeight

            Dim ti As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(Title.ToString, printFont2, System.Drawing.Brushes.Black, printX, printY)
            printY += headerLineHeight
            printY += lineHeight
            ' The selected tab's header is printed as a subtitle so the report shows which view it
            ' came from.
            e.Graphics.DrawString(ti.Header.ToString, printFont, Brushes.Black, printX, printY)
            printY += headerLineHeight
            e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, printFont, Brushes.Black, printX, printY)

            printY += headerLineHeight
            ' A rule across the full margin width separates the header block from the column
            ' titles.
            Dim hLine_start As System.Drawing.Point = New Point(e.MarginBounds.Left, printY)
            Dim hLine_end As System.Drawing.Point = New Point(e.MarginBounds.Right, printY)
            e.Graphics.DrawLine(Pens.Black, hLine_start, hLine_end)
            printY += lineHeight

            ' Only visible columns share the width, so hidden grid columns neither print nor take
            ' space.
            For i = 0 To Me.dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    intVisColumns = intVisColumns + 1
                End If
            Next
            ' Example: a landscape margin 900 units wide with the seven visible columns set up by
            ' setdgvPreview_style gives 900 / 7 = 128.57, which CInt rounds to 129 per cell.
            intCellWidth = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / intVisColumns)
            ' print the column headers

            For i = 0 To Me.dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then

                    ' Titles are drawn at a point with no clipping, so a long title can run into
                    ' the next column. Body cells below are instead clipped to a rectangle.
                    e.Graphics.DrawString(Me.dgvPreview.Columns(i).HeaderText.ToString, printFont, Brushes.Black, printX, printY)

                    printX += intCellWidth

                End If
            Next

            printY += headerLineHeight

            ' printX returns to the left margin so the first data row lines up under the first
            ' title.
            printX = e.MarginBounds.Left


            ' One StringFormat is reused for every cell. Only its Trimming changes per column, and
            ' it is disposed with the fonts at the end of the page.
            Dim strFormat As New StringFormat

            ' calculate the number of rows to print
            RowsPerPage = CInt((e.MarginBounds.Bottom - 25 - printY) / (lineHeight + lineHeight))

            ' go through each row of the page
            Dim q As Integer = 0

            ' RowsPerPage keeps 25 units free above the bottom margin for the footer and gives
            ' each row two line heights. Example: bottom 750, rows starting at y 160 and
            ' lineHeight 11 give (750 - 25 - 160) / 22 = 25.7, which CInt rounds to 26 rows. The
            ' loop also stops early when lp reaches the row count.
            While q < RowsPerPage
                ' lp is checked against the row count before any cell is read. An empty grid
                ' therefore prints only the header and footer, and the last page stops at the
                ' final row.
                If lp = dgvPreview.Rows.Count Then
                    Exit While
                End If ' last row

                ' go through each cell and print
                For i = 0 To Me.dgvPreview.Columns.Count - 1

                    If dgvPreview.Columns(i).Visible Then
                        ' Each cell is one line high and one column wide. Text that wraps or
                        ' overflows is cut off at the cell's edge instead of spilling into the
                        ' next row or column.
                        Dim rect As New RectangleF(printX, printY, intCellWidth, lineHeight)

                        ' Trimming depends on the column index, not on visibility. Only the grid's
                        ' last column by index prints without an ellipsis, so if that column is
                        ' hidden, every printed cell is trimmed with an ellipsis.
                        If i < dgvPreview.Columns.Count - 1 Then
                            strFormat.Trimming = StringTrimming.EllipsisCharacter

                        Else
                            strFormat.Trimming = StringTrimming.None
                        End If

                        ' dates must be given a different format otherwise they will display a specific time that looks out of place

                        If dgvPreview.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(i).FormattedValue) <> "" Then

                            ' A date cell with a non-empty formatted value is parsed again and
                            ' printed as a short date, dropping the time part. Date.Parse reads
                            ' the formatted text in the current culture, so the grid's display
                            ' format must be parseable in that culture.
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rect, strFormat)

                        Else

                            ' Every other cell, including an empty date, prints its FormattedValue
                            ' as shown in the grid, so column formats such as N2 carry over to
                            ' paper.
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString, printFont, Brushes.Black, rect, strFormat)
                        End If
                        printX += intCellWidth


                    End If

                Next

                ' Two line heights per row leave a blank gap that matches the RowsPerPage divisor.
                ' Changing one without the other lets rows overrun the footer or leaves unused
                ' space at the bottom.
                printY += lineHeight
                printY += lineHeight

                printX = e.MarginBounds.Left
                q += 1

                ' lp moves forward after each row and is not reset in this method, which is how
                ' the next PrintPage call knows where to resume.
                lp += 1

            End While

            ' While rows remain, HasMorePages makes PrintDocument raise PrintPage again on a fresh
            ' page. Setting it to false ends the job.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' print footer
            ' print line
            Dim ptStart As System.Drawing.Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            ' The footer rule sits 15 units above the bottom margin, inside the 25 units kept free
            ' by RowsPerPage. The footer text is drawn at the margin bottom, below the rule.
            Dim ptEnd As System.Drawing.Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, ptStart, ptEnd)
            ' use the page counter var to record pages printed
            pc += 1

            ' pc is incremented before it is drawn, so the first page prints as Page: 1, provided
            ' pc started at zero.
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and StringFormat are disposed here, at the end of a normal page. The
            ' brushes and pens are shared system objects and are not disposed.
            strFormat.Dispose()
            myFont.Dispose()
            printFont2.Dispose()
            printFont.Dispose()


        Catch ex As Exception
            ' Any failure while drawing is logged rather than thrown. HasMorePages keeps its
            ' default of false unless it was already set, so in that case the job ends after this
            ' page.
            Dim ErrorMsg As String = Me.Title & " , " & "Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Starts a print of dgvCurrent. A landscape PrintDocument named after the page is wired to
    ''' dgvCurrentPrint_PrintPage and offered in a Windows Forms print dialog.
    ''' </summary>
    Private Sub dgvCurrentPrint()
        Dim myPrintDoc As New System.Drawing.Printing.PrintDocument
        myPrintDoc.DefaultPageSettings.Landscape = True
        myPrintDoc.DocumentName = Me.Title ' add name
        AddHandler myPrintDoc.PrintPage, AddressOf dgvCurrentPrint_PrintPage
        ' set up the dialog
        Dim pdPrintDlg As New System.Windows.Forms.PrintDialog
        pdPrintDlg.Document = myPrintDoc

        Dim dResult As DialogResult = pdPrintDlg.ShowDialog()
        If dResult = Windows.Forms.DialogResult.OK Then

            ' lp and pc are reset only after the user confirms, just before Print, so each job
            ' starts at row 0 and page 1. Cancelling leaves both unchanged.
            lp = 0
            pc = 0

            ' Print runs the page loop synchronously, calling dgvCurrentPrint_PrintPage until it
            ' reports no more pages.
            myPrintDoc.Print()
        End If

    End Sub
    ''' <summary>
    ''' Draws one page of dgvCurrent with the same layout, row cursor lp and page counter pc as the
    ''' dgvPreview handler. It adds an account line that reflects the all-suppliers check box and an
    ''' extra status line taken from txtCaptionText.
    ''' </summary>
    Private Sub dgvCurrentPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            Dim headerLineHeight As Single
            Dim myFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim printFont2 As New System.Drawing.Font("Arial", 10)
            Dim printFont As New System.Drawing.Font("Arial", 7)
            Dim printX As Single = e.MarginBounds.Left

            Dim printY As Single = e.MarginBounds.Top
            Dim lineHeight As Single
            Dim RowsPerPage As Single
            Dim intCols As Single

            lineHeight = printFont.GetHeight(e.Graphics)
            headerLineHeight = printFont2.GetHeight(e.Graphics)

            Dim i As Integer
            Dim intVisColumns As Integer
            Dim intCellWidth As Integer

            ' print text header values now
            e.Graphics.DrawString(My.Settings.AccountName, myFont, Brushes.Black, printX, printY)
            printY += headerLineHeight
            printY += headerLineHeight

            Dim ti As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)

            e.Graphics.DrawString(Title.ToString, printFont2, System.Drawing.Brushes.Black, printX, printY)
            printY += headerLineHeight ' skip a line
            printY += lineHeight
            e.Graphics.DrawString(ti.Header.ToString, printFont, Brushes.Black, printX, printY)
            printY += headerLineHeight
            ' IsChecked is a nullable Boolean, so comparing it with True sends both the unchecked
            ' and the indeterminate states to the single-account branch, which prints the combo
            ' text.
            If chkViewAllSuppliers.IsChecked = True Then
                e.Graphics.DrawString("account: All Suppliers", printFont, System.Drawing.Brushes.Black, printX, printY)
            Else
                e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, printFont, Brushes.Black, printX, printY)
            End If

            printY += headerLineHeight ' skip a line
            ' The extra status line pushes the rule and column titles one header step lower than
            ' on the preview printout, which leaves slightly less room for rows.
            e.Graphics.DrawString("status: " & txtCaptionText.Text, printFont, System.Drawing.Brushes.Black, printX, printY)

            printY += headerLineHeight
            Dim hLine_start As System.Drawing.Point = New Point(e.MarginBounds.Left, printY)
            Dim hLine_end As System.Drawing.Point = New Point(e.MarginBounds.Right, printY)
            e.Graphics.DrawLine(Pens.Black, hLine_start, hLine_end)
            printY += lineHeight

            For i = 0 To Me.dgvCurrent.Columns.Count - 1
                If dgvCurrent.Columns(i).Visible Then
                    intVisColumns = intVisColumns + 1
                End If
            Next
            ' The whole margin width is divided equally among the visible columns, so each printed
            ' column gets the same width whatever its size on screen.
            intCellWidth = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / intVisColumns)
            ' print the column headers

            For i = 0 To Me.dgvCurrent.Columns.Count - 1
                If dgvCurrent.Columns(i).Visible Then

                    e.Graphics.DrawString(Me.dgvCurrent.Columns(i).HeaderText.ToString, printFont, Brushes.Black, printX, printY)

                    printX += intCellWidth

                End If
            Next

            printY += headerLineHeight

            printX = e.MarginBounds.Left


            Dim strFormat As New StringFormat

            ' calculate the number of rows to print
            RowsPerPage = CInt((e.MarginBounds.Bottom - 25 - printY) / (lineHeight + lineHeight))

            ' go through each row of the page
            Dim q As Integer = 0

            ' Same row loop as the preview handler: at most RowsPerPage rows from lp onward,
            ' stopping early at the last row.
            While q < RowsPerPage
                If lp = dgvCurrent.Rows.Count Then
                    Exit While
                End If ' last row

                ' go through each cell and print
                For i = 0 To Me.dgvCurrent.Columns.Count - 1

                    If dgvCurrent.Columns(i).Visible Then
                        Dim rect As New RectangleF(printX, printY, intCellWidth, lineHeight)

                        If i < dgvCurrent.Columns.Count - 1 Then
                            strFormat.Trimming = StringTrimming.EllipsisCharacter

                        Else
                            strFormat.Trimming = StringTrimming.None
                        End If

                        ' dates must be given a different format otherwise they will display a specific time that looks out of place

                        If dgvCurrent.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvCurrent.Rows(lp).Cells(i).FormattedValue) <> "" Then

                            ' Dates print without their time part, parsed from the formatted text
                            ' as in the preview handler.
                            e.Graphics.DrawString(Date.Parse(dgvCurrent.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, rect, strFormat)

                        Else

                            e.Graphics.DrawString(dgvCurrent.Rows(lp).Cells(i).FormattedValue.ToString, printFont, Brushes.Black, rect, strFormat)
                        End If
                        printX += intCellWidth


                    End If

                Next

                printY += lineHeight
                printY += lineHeight

                printX = e.MarginBounds.Left
                q += 1

                lp += 1

            End While

            ' Rows left over after this page make PrintDocument call this handler again,
            ' continuing from the updated lp.
            If lp < dgvCurrent.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' print footer
            ' print line
            Dim ptStart As System.Drawing.Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim ptEnd As System.Drawing.Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, ptStart, ptEnd)
            ' use the page counter var to record pages printed
            pc += 1

            ' Page numbers count up from the pc reset done in dgvCurrentPrint, so the first page
            ' reads Page: 1.
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            strFormat.Dispose()
            myFont.Dispose()
            printFont2.Dispose()
            printFont.Dispose()


        Catch ex As Exception
            Dim ErrorMsg As String = Me.Title & " , " & "Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Fills cmbLocationType from the attribute cache and returns False if building the list fails.
    ''' The cache is read from inv_attributes.xml in the application folder when that file exists.
    ''' Otherwise, or when reading it throws, getItemValueRangesDB fetches the data from the server
    ''' and rewrites the file.
    ''' </summary>
    Private Function loadAttributes() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Try

                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                    ' The file holds an inline schema written by getItemValueRangesDB, so ReadXml
                    ' restores the tables with their column types.
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")

                Else

                    getItemValueRangesDB()
                End If

            Catch ex As Exception
                Dim ErrorMsg As String = Me.Title & " , " & "Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)

                ' A file that cannot be read falls back to the server, which also overwrites the
                ' file with fresh data.
                getItemValueRangesDB() 'get from database

            End Try

            Dim dtTemp As New DataTable

            ' Working on a copy of table 3 keeps the extra row out of the shared cache, so
            ' repeated calls never add a second All Location Types row.
            dtTemp = dsAttributesCache.Tables(3).Copy

            Dim dr As DataRow = dtTemp.NewRow

            ' LocationTypeID 0 stands for all location types. Table 3 must have LocationTypeID and
            ' Combined columns; otherwise these assignments throw and the method returns False.
            dr("LocationTypeID") = 0
            dr("Combined") = "All Location Types"


            dtTemp.Rows.InsertAt(dr, 0)

            ' AcceptChanges marks the inserted row as unchanged, so the bound table carries no
            ' pending edits.
            dtTemp.AcceptChanges()

            cmbLocationType.SelectedValuePath = "LocationTypeID"
            cmbLocationType.DisplayMemberPath = "Combined"

            cmbLocationType.ItemsSource = dtTemp.DefaultView
            ' Index 0 is the inserted row, so the combo starts on all location types.
            cmbLocationType.SelectedIndex = 0 ' all location types

        Catch ex As Exception
            Dim ErrorMsg As String = Me.Title & " , " & "Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Changing the location type reloads the currently selected tab by its Name. Marking the event
    ''' handled stops it from routing further up the element tree.
    ''' </summary>
    Private Sub cmbLocationType_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ti As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
        loadPage(ti.Name.ToString)

        e.Handled = True
    End Sub

    Private Function getItemValueRangesDB() As Boolean
        Try
            ' must clear previous data values if any - most recent is required
            dsAttributesCache.Clear()
            ' The service is reached through a .NET Remoting proxy at locationURI.
            ' Activator.GetObject does not contact the server, so connection errors surface at the
            ' method call below.
            Dim wsFunctions As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            ' The returned DataSet is copied and replaces the cache object, so loadAttributes then
            ' reads table 3 from this new set.
            dsAttributesCache = wsFunctions.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            ' save values in a file for future use
            Try

                ' Writing the schema with the data lets loadAttributes read the file back with its
                ' column types. A failed save is only logged, and the method still returns True
                ' because the in-memory cache is filled.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)

            Catch ex As Exception
                Dim ErrorMsg As String = "Refresh , " & "Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)


            End Try

        Catch ex As Exception
            Dim ErrorMsg As String = "Refresh , " & "Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Appends each line of a per-page history file, named after the page's Name followed by
    ''' index99.txt, to cmbSearchIndex. Items are added without clearing, so a second call lists
    ''' every entry twice. A missing file throws, and the error is logged without stopping the page.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try


            ' The True argument lets the reader detect the encoding from a byte order mark.
            Dim sr As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            ' Peek returns -1 at end of file, so an empty file adds nothing.
            While sr.Peek() <> -1
                cmbSearchIndex.Items.Add(sr.ReadLine())
            End While
            sr.Close()
        Catch ex As Exception
            Dim ErrorMsg As String = Title & " , " & "Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, False)


        End Try


    End Sub


    ''' <summary>
    ''' Binds cmbDefaultShipMethod to table 1 of dsoeAttributesCache. The set is fetched from the
    ''' server only while it has no tables, so later calls reuse the data already loaded.
    ''' </summary>
    Private Sub loadoeAttributes()
        Try

            If dsoeAttributesCache.Tables.Count = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim wsFunctions As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
                dsoeAttributesCache = wsFunctions.oeAttributesload(My.Settings.UserID, m_UserS).Copy
            End If

            cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView


        Catch ex As Exception
            Dim ErrorMsg As String = Me.Title & " , " & "Error  - unable to read ship methods "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Builds the columns of dtPreview. Their names match the DataPropertyName values in
    ''' setdgvPreview_style, so the preview grid binds to them. Columns.Add throws on a duplicate
    ''' name, so this must run only once per table.
    ''' </summary>
    Private Sub tableSchema()

        dtPreview.Columns.Add("StockOrder", GetType(String))
        dtPreview.Columns.Add("PurchaseOrder", GetType(String))
        dtPreview.Columns.Add("ContractNo", GetType(String))
        dtPreview.Columns.Add("ItemNumber", GetType(String))

        dtPreview.Columns.Add("Description", GetType(String))
        dtPreview.Columns.Add("UnitPrice", GetType(System.Decimal))

        dtPreview.Columns.Add("OrderQty", GetType(Integer))
        dtPreview.Columns.Add("UnitQty", GetType(Integer))
        dtPreview.Columns.Add("UnitDescription", GetType(String))

        dtPreview.Columns.Add("DateReq", GetType(Date))


        ' The Hidden mapping keeps StockOrder out of the table's XML output. StockOrder,
        ' PurchaseOrder and DateReq have no preview grid column, and with AutoGenerateColumns off
        ' they are not displayed.
        dtPreview.Columns("StockOrder").ColumnMapping = MappingType.Hidden


    End Sub


    ''' <summary>
    ''' Applies styling and a fixed column set to dgvPrint. With AutoGenerateColumns off, only the
    ''' columns added here appear, each bound by DataPropertyName, and any source field without a
    ''' column is not shown.
    ''' </summary>
    Private Sub setdgvPrint_style()


        With dgvPrint
            ' The grid as a whole is editable, while each column's ReadOnly decides which cells
            ' the user can change. EditOnEnter opens the editor as soon as a cell gets focus.
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False

            .ReadOnly = False
            ' grid style
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            'TABLE STYLE

            .AutoGenerateColumns = False
            ' Fill mode shares the width among visible columns by FillWeight. Example: the visible
            ' weights 75, 105, 170, 100 for LeadTime by default, 75, 70 and 70 sum to 665, so
            ' Description gets 170 / 665, about 26 percent.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            ' SUPPLIER
            Dim colSupplier As New DataGridViewTextBoxColumn()

            With colSupplier

                .DataPropertyName = "Supplier"
                .Name = "Supplier"
                .HeaderText = "Supplier"
                .FillWeight = 125
                .ReadOnly = True
                ' Supplier, UnitQty, UnitDescription and Source stay bound but hidden, so their
                ' values travel with the rows without taking screen width.
                .Visible = False
            End With
            .Columns.Add(colSupplier)
            ' Contractcode

            Dim colContractNo As New DataGridViewTextBoxColumn()
            With colContractNo
                .DataPropertyName = "ContractNo"

                .Name = "ContractNo"
                .HeaderText = "ContractNo"

                .ReadOnly = False
                .FillWeight = 75

            End With
            .Columns.Add(colContractNo)


            ' ITEM NUMBER
            Dim colItemNumber As New DataGridViewTextBoxColumn()
            With colItemNumber
                .DataPropertyName = "ItemNumber"
                .Name = "ItemNumber"
                .HeaderText = "ItemNumber"
                .ReadOnly = True
                .FillWeight = 105


            End With
            .Columns.Add(colItemNumber)

            ' DESCRIPTION
            Dim colDescription As New DataGridViewTextBoxColumn()
            With colDescription
                .DataPropertyName = "Description"
                .Name = "Description"
                .ReadOnly = False
                .HeaderText = "Description"
                .FillWeight = 170


            End With
            .Columns.Add(colDescription)

            Dim colLeadTime As New DataGridViewTextBoxColumn()
            With colLeadTime
                .DataPropertyName = "LeadTime"
                .Name = "LeadTime"

                .HeaderText = "Lead (days)"
                ' Under the grid's Fill mode this column is sized by its fill weight, so the width
                ' set here is recalculated by the grid.
                .Width = 55

            End With
            .Columns.Add(colLeadTime)

            ' UNIT PRICE
            Dim colUnitPrice As New DataGridViewTextBoxColumn()
            With colUnitPrice
                .DataPropertyName = "UnitPrice"
                .Name = "UnitPrice"
                .ReadOnly = False
                ' N2 displays two decimals with group separators; the stored cell value keeps its
                ' full precision.
                .DefaultCellStyle.Format = "N2"
                .HeaderText = "Unit Price"
                .FillWeight = 75

            End With
            .Columns.Add(colUnitPrice)

            ' MIN QTY
            Dim colMinQty As New DataGridViewTextBoxColumn()

            With colMinQty

                .DataPropertyName = "ReOrderLevel"

                .Name = "ReOrderLevel"
                .ReadOnly = False

                .HeaderText = "ReOrder @"
                .FillWeight = 70
            End With
            .Columns.Add(colMinQty)

            ' ReOrderqtY
            Dim colOrderQty As New DataGridViewTextBoxColumn()
            With colOrderQty

                .DataPropertyName = "ReOrderQty"

                .Name = "ReOrderQty"

                .ReadOnly = False

                .HeaderText = "Re-OrderQty"
                .FillWeight = 70

            End With
            .Columns.Add(colOrderQty)

            ' UNIT
            Dim colUnitQty As New DataGridViewTextBoxColumn()
            With colUnitQty

                .DataPropertyName = "UnitQty"
                .Name = "UnitQty"
                .HeaderText = "Unit"
                .Visible = False
                .FillWeight = 50

            End With
            .Columns.Add(colUnitQty)

            ' UNIT DESCRIPTION
            Dim colUnitDescription As New DataGridViewTextBoxColumn()
            With colUnitDescription
                .DataPropertyName = "UnitDescription"
                .Name = "UnitDescription"
                .HeaderText = "Unit Desc"
                .Visible = False
                .FillWeight = 50


            End With
            .Columns.Add(colUnitDescription)

            ' SOURCE
            Dim colSource As New DataGridViewTextBoxColumn()
            With colSource

                .DataPropertyName = "Source"
                .Name = "Source"
                .Visible = False


            End With
            .Columns.Add(colSource)


        End With


    End Sub

    ''' <summary>
    ''' Applies the same styling as dgvPrint to dgvPreview, with seven visible columns bound to the
    ''' dtPreview fields from tableSchema. ItemNumber and UnitQty are read-only, and the other
    ''' columns stay editable.
    ''' </summary>
    Private Sub setdgvPreview_style()


        With dgvPreview
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False

            .ReadOnly = False
            ' grid style
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            'TABLE STYLE

            .AutoGenerateColumns = False
            ' All seven columns are visible, so dgvPreviewPrint_PrintPage splits the page width
            ' into seven equal cells even though the screen widths follow the fill weights.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            ' Contractcode


            Dim colContractNo As New DataGridViewTextBoxColumn()
            With colContractNo
                .DataPropertyName = "ContractNo"

                .Name = "ContractNo"
                .HeaderText = "ContractNo"

                .FillWeight = 75

            End With
            .Columns.Add(colContractNo)


            ' ITEM NUMBER
            Dim colItemNumber As New DataGridViewTextBoxColumn()
            With colItemNumber
                .DataPropertyName = "ItemNumber"
                .Name = "ItemNumber"
                .ReadOnly = True
                .HeaderText = "ItemNumber"


                .FillWeight = 105


            End With
            .Columns.Add(colItemNumber)

            ' DESCRIPTION
            Dim colDescription As New DataGridViewTextBoxColumn()
            With colDescription
                .DataPropertyName = "Description"
                .Name = "Description"

                .HeaderText = "Description"


                .FillWeight = 170


            End With
            .Columns.Add(colDescription)

            Dim colOrderQty As New DataGridViewTextBoxColumn()
            With colOrderQty
                .DataPropertyName = "OrderQty"

                .Name = "OrderQty"
                .HeaderText = "Order Qty"

                .FillWeight = 50
            End With
            .Columns.Add(colOrderQty)

            Dim colUnitPrice As New DataGridViewTextBoxColumn()
            With colUnitPrice
                .DataPropertyName = "UnitPrice"
                .Name = "UnitPrice"

                .DefaultCellStyle.Format = "N2"
                .HeaderText = "Unit Price"
                .FillWeight = 75

            End With
            .Columns.Add(colUnitPrice)


            Dim colUnitQty As New DataGridViewTextBoxColumn()
            With colUnitQty

                .DataPropertyName = "UnitQty"
                .Name = "UnitQty"
                .ReadOnly = True
                .HeaderText = "Unit"


                .FillWeight = 50
            End With
            .Columns.Add(colUnitQty)

            Dim colUnitDescription As New DataGridViewTextBoxColumn()
            With colUnitDescription

                .DataPropertyName = "UnitDescription"
                .Name = "UnitDescription"
                .HeaderText = "Unit Desc"
                .Visible = True


            End With
            .Columns.Add(colUnitDescription)


        End With


    End Sub


    ''' <summary>
    ''' While lf is 0 this returns without marking the event handled, so the event keeps routing.
    ''' Otherwise it only marks the event handled.
    ''' </summary>
    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        e.Handled = True


    End Sub
End Class
