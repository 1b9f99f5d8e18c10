' Prints two WinForms grids hosted on a WPF page, defines their columns and looks, and keeps an
' account list in step with its backing table. dgvCurrentPrint shows a print dialog, resets lp and
' pc, then lets PrintDocument raise dgvCurrentPrint_PrintPage once per page until HasMorePages is
' false. dgvPreviewPrint_PrintPage draws pages the same way from dgvPreview. loadNext refills
' dtIndex and cmbAccountIDs together in the same row order, because indexBinding reads dtIndex at
' the combo's SelectedIndex. The grid columns come only from the two style methods, since both set
' AutoGenerateColumns to False.
Option Explicit On

Imports System
Imports System.Data
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Drawing
Imports System.Windows.Forms
Imports rem__Gen = rem_gen


Imports rem_gen
Imports SharedFunctions
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography

Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page

#Region "PrintDgvPreview"

    ''' <summary>
    ''' Draws one landscape or portrait page of dgvPreview: a heading block, a rule, the visible
    ''' column titles, as many rows as fit, then a footer. It starts at row lp, adds one to lp for
    ''' each row drawn and one to pc for the page, so these must be reset before the first page.
    ''' </summary>
    Private Sub dgvPreviewPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim iWidth As Integer
            Dim b As Integer
            Dim h As Integer
            Dim fNormalFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim fAddressFont As New System.Drawing.Font("Arial", 10)
            Dim fItemFont As New System.Drawing.Font("Arial", 7)


            ' Positions are in the page's own units. iTopMargin moves down as each heading line is
            ' drawn, and iLeftMargin moves across as each column is drawn.
            Dim iLeftMargin As Single = e.MarginBounds.Left
            Dim iTopMargin As Single = e.MarginBounds.Top
            Dim fHeight As Single = fItemFont.GetHeight(e.Graphics)
            Dim addressHeight As Single = fAddressFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fNormalFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            iTopMargin = iTopMargin + addressHeight
            ' The header of the selected tab is printed as the third heading line. The cast fails
            ' if SelectedItem is not a TabItem, and the Catch below then logs the error.
            Dim tabDesc As TabItem = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(Me.Title.ToString, fAddressFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            iTopMargin = iTopMargin + fHeight
            e.Graphics.DrawString(tabDesc.Header.ToString, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            ' The rule spans the full margin width at the current vertical position, truncated to
            ' Integer because Point takes whole numbers.
            Dim left_point As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, CType(iTopMargin, Integer))
            Dim right_point As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, CType(iTopMargin, Integer))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, left_point, right_point)

            iTopMargin = iTopMargin + fHeight
            Dim x As Integer
            ' Counts the visible columns so the usable width can be shared equally among them.
            ' Hidden columns take no space on paper.
            For x = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns.Item(x).Visible Then


                    b = b + 1

                End If

            Next
            iWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' The quotient is rounded to Integer on assignment. For example, a 900-unit margin
            ' width shared by 8 visible columns gives 112.5, which rounds to 112.
            iWidth = iWidth / b
            ' Column titles are drawn in grid index order, so the order in which the style method
            ' adds the columns is the printed order.
            For a = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns.Item(a).Visible Then


                    e.Graphics.DrawString(dgvPreview.Columns.Item(a).HeaderText.ToString, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
                    iLeftMargin = iLeftMargin + iWidth
                End If
            Next

            iTopMargin = iTopMargin + addressHeight

            iLeftMargin = e.MarginBounds.Left
            Dim sf As New StringFormat
            ' Sets how many rows fit on the page: the space left above a 25-unit footer band,
            ' divided by two item-font heights per row. For example, with Bottom 750, top at 200
            ' and fHeight 11, (750 - 25 - 200) / 22 = 23.86, which rounds to 24 rows.
            h = CType((((e.MarginBounds.Bottom - 25) - iTopMargin) / (fHeight + fHeight)), Single)

            x = 0
            While x < h
                ' Stops early on the last page once every grid row has been drawn, so h is only an
                ' upper bound.
                If lp = dgvPreview.Rows.Count Then Exit While
                For a = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns.Item(a).Visible Then
                        ' Each cell is clipped to a rectangle one column wide and one line high,
                        ' so long text does not spill into the next column.
                        Dim rec As New System.Drawing.RectangleF(iLeftMargin, iTopMargin, iWidth, fHeight)
                        ' The check uses the index of the last column, hidden ones included. If
                        ' that last column is hidden, as ItemOrderSourceID is in dgvPreview, every
                        ' visible column is trimmed with an ellipsis.
                        If a < dgvPreview.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = StringTrimming.None
                        End If
                        ' Date cells whose formatted text is not empty are parsed back and printed
                        ' as a short date, so any time part is dropped. Empty dates fall through
                        ' and print as blank text.
                        If dgvPreview.Rows(lp).Cells(a).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(a).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(a).FormattedValue.ToString).ToShortDateString, fItemFont, Brushes.Black, rec, sf)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(a).FormattedValue.ToString, fItemFont, Brushes.Black, rec, sf)
                        End If

                        iLeftMargin = iLeftMargin + iWidth
                    End If
                Next
                ' Each row advances by two line heights while its cell is only one line high,
                ' which leaves a blank line between printed rows. This matches the divisor used
                ' for h.
                iTopMargin = iTopMargin + fHeight
                iTopMargin = iTopMargin + fHeight
                iLeftMargin = e.MarginBounds.Left
                x = x + 1
                lp = lp + 1
            End While


            ' PrintDocument raises PrintPage again only while HasMorePages is True. The value
            ' depends only on whether rows remain after this page.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin. The page number and the print
            ' stamp are drawn at the margin edge itself, so they extend into the bottom margin.
            Dim left_pointf As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim right_pointf As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, left_pointf, right_pointf)
            ' The page number shown counts the pages drawn since pc was last reset.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fItemFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, fItemFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            fNormalFont.Dispose()
            fAddressFont.Dispose()
            fItemFont.Dispose()
        Catch ex As Exception

            ' Any error while drawing is logged with the page title. HasMorePages keeps its
            ' default, so the print job ends after this page.
            Dim msg As String
            msg = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
       
        End Try
    End Sub


#End Region


#Region "PrintDgvCurrent"
    ''' <summary>
    ''' Sends dgvCurrent to the printer, laid out in landscape, after the user confirms the print
    ''' dialog. Cancelling prints nothing and leaves lp and pc unchanged.
    ''' </summary>
    Private Sub dgvCurrentPrint()

        Dim myPrintDocument As New System.Drawing.Printing.PrintDocument
        myPrintDocument.DefaultPageSettings.Landscape = True
        myPrintDocument.DocumentName = Me.Title
        ' The handler is attached to this new document only, so each call prints with its own
        ' document and handler.
        AddHandler myPrintDocument.PrintPage, AddressOf dgvCurrentPrint_PrintPage
        Dim Ok As DialogResult
        Dim myPrintDialog As New System.Windows.Forms.PrintDialog
        myPrintDialog.Document = myPrintDocument

        Ok = myPrintDialog.ShowDialog()

        If Ok = Windows.Forms.DialogResult.OK Then
            ' Both counters must start at zero before Print, because the PrintPage handler
            ' continues from lp and adds to pc on each page.
            lp = 0
            pc = 0
            myPrintDocument.Print()
        End If
    End Sub
    ''' <summary>
    ''' Follows the same layout and paging as dgvPreviewPrint_PrintPage, but draws from dgvCurrent.
    ''' The heading adds a supplier line and a status line, which pushes the column titles two lines
    ''' lower, less one, than in the preview layout.
    ''' </summary>
    Private Sub dgvCurrentPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim iWidth As Integer
            Dim b As Integer
            Dim h As Integer
            Dim fNormalFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim fAddressFont As New System.Drawing.Font("Arial", 10)
            Dim fItemFont As New System.Drawing.Font("Arial", 7)


            Dim iLeftMargin As Single = e.MarginBounds.Left
            Dim iTopMargin As Single = e.MarginBounds.Top
            Dim fHeight As Single = fItemFont.GetHeight(e.Graphics)
            Dim addressHeight As Single = fAddressFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fNormalFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            iTopMargin = iTopMargin + addressHeight
            Dim tabDesc As TabItem = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(Me.Title.ToString, fAddressFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            iTopMargin = iTopMargin + fHeight
            e.Graphics.DrawString(tabDesc.Header.ToString, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            ' When every supplier is shown, the account line prints the words All Suppliers
            ' instead of the combo text.
            If chkViewAllSuppliers.IsChecked Then
                e.Graphics.DrawString("account: " & "All Suppliers", fItemFont, Brushes.Black, iLeftMargin, iTopMargin)

            Else
                e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
            End If
          
            iTopMargin = iTopMargin + addressHeight

            ' The status line takes its text from txtCaptionText, so the printout shows whatever
            ' that caption reads when printing starts.
            e.Graphics.DrawString("status: " & txtCaptionText.Text, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
            iTopMargin = iTopMargin + addressHeight
            Dim left_point As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, CType(iTopMargin, Integer))
            Dim right_point As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, CType(iTopMargin, Integer))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, left_point, right_point)

            iTopMargin = iTopMargin + fHeight
            Dim x As Integer
            For x = 0 To Me.dgvCurrent.Columns.Count - 1
                If Me.dgvCurrent.Columns.Item(x).Visible Then


                    b = b + 1

                End If

            Next
            iWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' As in the preview handler, the usable width is shared equally among the visible
            ' columns, with the quotient rounded to Integer.
            iWidth = iWidth / b
            For a = 0 To Me.dgvCurrent.Columns.Count - 1
                If Me.dgvCurrent.Columns.Item(a).Visible Then


                    e.Graphics.DrawString(dgvCurrent.Columns.Item(a).HeaderText.ToString, fItemFont, Brushes.Black, iLeftMargin, iTopMargin)
                    iLeftMargin = iLeftMargin + iWidth
                End If
            Next

            iTopMargin = iTopMargin + addressHeight

            iLeftMargin = e.MarginBounds.Left
            Dim sf As New StringFormat
            ' This row capacity is smaller than in the preview for the same paper, because the
            ' extra status line moves iTopMargin down before the rows start.
            h = CType((((e.MarginBounds.Bottom - 25) - iTopMargin) / (fHeight + fHeight)), Single)

            x = 0
            While x < h
                If lp = Me.dgvCurrent.Rows.Count Then Exit While
                For a = 0 To Me.dgvCurrent.Columns.Count - 1
                    If Me.dgvCurrent.Columns.Item(a).Visible Then
                        Dim rec As New System.Drawing.RectangleF(iLeftMargin, iTopMargin, iWidth, fHeight)
                        If a < Me.dgvCurrent.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = StringTrimming.None
                        End If
                        ' Date cells are shortened to a short date here too. Trimming again
                        ' follows the last column index, hidden or not.
                        If Me.dgvCurrent.Rows(lp).Cells(a).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(Me.dgvCurrent.Rows(lp).Cells(a).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvCurrent.Rows(lp).Cells(a).FormattedValue.ToString).ToShortDateString, fItemFont, Brushes.Black, rec, sf)
                        Else
                            e.Graphics.DrawString(dgvCurrent.Rows(lp).Cells(a).FormattedValue.ToString, fItemFont, Brushes.Black, rec, sf)
                        End If

                        iLeftMargin = iLeftMargin + iWidth
                    End If
                Next
                iTopMargin = iTopMargin + fHeight
                iTopMargin = iTopMargin + fHeight
                iLeftMargin = e.MarginBounds.Left
                x = x + 1
                lp = lp + 1
            End While


            ' Printing continues onto a new page until lp has passed the last row of dgvCurrent.
            If lp < dgvCurrent.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            Dim left_pointf As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim right_pointf As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, left_pointf, right_pointf)
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fItemFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, fItemFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            fNormalFont.Dispose()
            fAddressFont.Dispose()
            fItemFont.Dispose()
        Catch ex As Exception

            Dim msg As String
            msg = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub
#End Region


#Region "LoadStatusCodes"

    ''' <summary>
    ''' Appends each line of the user's saved search file to cmbSearchIndex. The items are not
    ''' cleared first, so a second call lists the lines twice. If the file is missing or cannot be
    ''' read, the error is logged and the combo keeps what it already had.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try

            Dim appPath As String = My.Application.Info.DirectoryPath
            Dim fileReader As System.IO.StreamReader
            ' The file name is built from the page Name and the user (spaces and dots stripped), as
            ' saveIndexes writes it. The True argument lets the reader detect the encoding from a
            ' byte order mark.
            fileReader = New System.IO.StreamReader(appPath & "\" & Me.Name & "index" & Replace(Replace(m_UserS, " ", ""), ".", "") & ".txt", True)
            Do While fileReader.Peek() <> -1
                'The Do While loop will continue to run, so long as there are more lines
                'to read. The Peek() method of the StreamReader object will indicate
                'whether there are more lines to read. 

                'The ReadLine method chews up another line from the stream and returns
                'its value
                Me.cmbSearchIndex.Items.Add(fileReader.ReadLine())
            Loop
            fileReader.Close()


        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
        End Try

    End Sub



#End Region

#Region "Tools"
    ''' <summary>
    ''' Binds cmbDefaultShipMethod to the ship methods, fetching them from the remote service only
    ''' while dsoeAttributesCache has no tables. Later calls reuse the cached copy.
    ''' </summary>
    Private Sub loadoeAttributes()
        Try

            If Me.dsoeAttributesCache.Tables.Count = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim R As Iadministration
                ' Activator.GetObject returns a proxy for the remote object at locationURI, and
                ' the call that follows goes over that proxy.
                R = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
                ' Copy keeps a local copy of the returned DataSet in the cache, so later binding
                ' reads that copy.
                Me.dsoeAttributesCache = R.oeAttributesload(My.Settings.UserID, m_UserS).Copy
            End If
            Me.cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            Me.cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"

            ' The second table of the cache supplies the ship methods. The combo shows ShipMethod
            ' and uses ShipMethodID as its value, which is what indexBinding assigns to
            ' SelectedValue.
            Me.cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error  - unable to read ship methods "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
#End Region

#Region "ViewStyles"

    ''' <summary>
    ''' Defines the columns of dgvPrint and its colours. It adds columns each time it runs, so it
    ''' must be called only once per grid.
    ''' </summary>
    Private Sub setdgvPrint_style()


        With dgvPrint
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            ' The grid as a whole is editable, but columns marked ReadOnly stay locked. That
            ' leaves ContractNo, Description, OrderQty and UnitPrice open to editing.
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


            ' In Fill mode the width is shared by FillWeight. For example, Description at 170 is
            ' 3.4 times as wide as Qty at 50.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver


            ' Each column reads the data field named by its DataPropertyName. This is the only way
            ' fields reach the grid, because AutoGenerateColumns is False.
            Dim TextBoxColumn As New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "Supplier"
            TextBoxColumn.ReadOnly = True
            TextBoxColumn.Name = "Supplier"
            TextBoxColumn.HeaderText = "Supplier"
            TextBoxColumn.FillWeight = 125
            ' Supplier is kept hidden: its value stays available in each row but is neither shown
            ' nor printed.
            TextBoxColumn.Visible = False
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "PurchaseOrder"
            TextBoxColumn.ReadOnly = True
            TextBoxColumn.Name = "PurchaseOrder"
            TextBoxColumn.HeaderText = "Order No"
            TextBoxColumn.FillWeight = 89
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "ContractNo"
            TextBoxColumn.Name = "ContractNo"
            TextBoxColumn.HeaderText = "ContractNo"
            TextBoxColumn.FillWeight = 75
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "ItemNumber"
            TextBoxColumn.Name = "ItemNumber"
            TextBoxColumn.ReadOnly = True
            TextBoxColumn.HeaderText = "ItemNumber"
            TextBoxColumn.FillWeight = 105
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "Description"
            TextBoxColumn.Name = "Description"
            TextBoxColumn.HeaderText = "Description"
            TextBoxColumn.FillWeight = 170
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "OrderQty"
            TextBoxColumn.Name = "OrderQty"
            TextBoxColumn.HeaderText = "Qty"
            TextBoxColumn.FillWeight = 50
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "UnitPrice"
            TextBoxColumn.Name = "UnitPrice"
            ' N2 shows the price with thousands separators and two decimals. For example, 1234.5
            ' shows as 1,234.50.
            TextBoxColumn.DefaultCellStyle.Format = "N2"
            TextBoxColumn.HeaderText = "UnitPrice"
            TextBoxColumn.FillWeight = 75
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "UnitQty"
            TextBoxColumn.Name = "UnitQty"
            TextBoxColumn.ReadOnly = True
            TextBoxColumn.HeaderText = "Unit"
            TextBoxColumn.FillWeight = 50
            .Columns.Add(TextBoxColumn)



            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "DateReq"
            TextBoxColumn.Name = "DateReq"
            TextBoxColumn.ReadOnly = True
            TextBoxColumn.HeaderText = "Date Required"
            ' The d format shows only the short date part of DateReq.
            TextBoxColumn.DefaultCellStyle.Format = "d"
            TextBoxColumn.FillWeight = 85

            .Columns.Add(TextBoxColumn)


            ' These last three columns stay hidden, so they carry data in the rows without taking
            ' printed width.
            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "UnitDescription"
            TextBoxColumn.Name = "UnitDescription"
            TextBoxColumn.Visible = False
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "ItemOrderSourceID"
            TextBoxColumn.Name = "ItemOrderSourceID"
            TextBoxColumn.Visible = False
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "Source"
            TextBoxColumn.Name = "Source"
            TextBoxColumn.Visible = False
            .Columns.Add(TextBoxColumn)

        End With
    End Sub
    ''' <summary>
    ''' Defines the read-only columns of dgvPreview. dgvPreviewPrint_PrintPage prints the visible
    ''' ones in this order, with UnitDescription visible and ItemOrderSourceID hidden as the last
    ''' column.
    ''' </summary>
    Private Sub setdgvPreview_style()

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

            Dim TextBoxColumn As New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "PurchaseOrder"
            TextBoxColumn.Name = "PurchaseOrder"
            TextBoxColumn.HeaderText = "Order No"
            TextBoxColumn.FillWeight = 89
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "ContractNo"
            TextBoxColumn.Name = "ContractNo"
            TextBoxColumn.HeaderText = "ContractNo"
            TextBoxColumn.FillWeight = 75
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "ItemNumber"
            TextBoxColumn.Name = "ItemNumber"
            TextBoxColumn.HeaderText = "ItemNumber"
            TextBoxColumn.FillWeight = 105
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "Description"
            TextBoxColumn.Name = "Description"
            TextBoxColumn.HeaderText = "Description"
            TextBoxColumn.FillWeight = 170
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "OrderQty"
            TextBoxColumn.Name = "OrderQty"
            TextBoxColumn.HeaderText = "Qty"
            TextBoxColumn.FillWeight = 50
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "UnitPrice"
            TextBoxColumn.Name = "UnitPrice"
            TextBoxColumn.DefaultCellStyle.Format = "N2"
            TextBoxColumn.HeaderText = "Unit Price"
            TextBoxColumn.FillWeight = 75
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "UnitQty"
            TextBoxColumn.Name = "UnitQty"
            TextBoxColumn.HeaderText = "Unit"
            TextBoxColumn.FillWeight = 50
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "UnitDescription"
            ' The column is named with a space, so code that looks it up by name must use Unit
            ' Description, not the field name.
            TextBoxColumn.Name = "Unit Description"
            TextBoxColumn.Visible = True
            .Columns.Add(TextBoxColumn)

            TextBoxColumn = New DataGridViewTextBoxColumn
            TextBoxColumn.DataPropertyName = "ItemOrderSourceID"
            TextBoxColumn.Name = "ItemOrderSourceID"
            TextBoxColumn.Visible = False
            .Columns.Add(TextBoxColumn)

        End With
    End Sub

    ''' <summary>
    ''' While lf is 0 the event is left to bubble up. Otherwise it is marked handled, so routed
    ''' handlers further up do not see it. loadNext sets lf to 0 while it refills the account list.
    ''' </summary>
    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub

#End Region

#Region "Tools"


    'loads Order
    Private Function indexBinding() As Boolean

        ' Shows zero counts first, so the label already reads Row 0 of 0 when no account is
        ' selected or the lookup fails.
        Me.lblRowCount.Text = "Row 0" & " of 0"
        Dim intCur As Integer
        intCur = Me.cmbAccountIDs.SelectedIndex
        ' Returns False and leaves the balance and ship method unchanged when nothing is selected,
        ' since SelectedIndex is -1.
        If intCur < 0 Then Return False
        Try
            ' The dtIndex row is found by the combo's position, which holds only while dtIndex and
            ' cmbAccountIDs are filled in the same order, as loadNext does.
            Me.lblRowCount.Text = "Row " & Me.dtIndex.Rows(intCur).Item("Row").ToString & " of " & Me.dtIndex.Rows(intCur).Item("Count").ToString
            ' Formats the balance with the pattern ####.00. For example, 1234.5 gives 1234.50 and
            ' 0.5 gives .50, with no leading zero.
            lblBalance.Text = "Balance: " + Me.dtIndex.Rows(intCur).Item("Prefix") + " " + Me.dtIndex.Rows(intCur).Item("CurrencySymbol") + " " + Format(Me.dtIndex.Rows(intCur).Item("Bal"), "####.00")

            ' Selects the account's default ship method by its ID in the list bound by
            ' loadoeAttributes, then clears the preview.
            cmbDefaultShipMethod.SelectedValue = Me.dtIndex.Rows(intCur).Item("ShipMethodID")
            clearPreview()
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try


        Return True


    End Function


    ''' <summary>
    ''' Pages the account list through the remote indexNext call. A dir of 0 uses the first listed
    ''' account as the key, and any other value uses the last. It returns False if nothing is
    ''' selected or the call fails, and True otherwise, including when no rows come back and the
    ''' list is left as it was.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        'loads previous or next index
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


            Dim R As IadminSupplier
            R = CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
            Dim dt As New DataTable
            Dim I As Integer

            Dim cnt As Integer

            I = Me.cmbAccountIDs.SelectedIndex

            ' Exit Function with no selected account returns the default value, False, and makes
            ' no remote call.
            If I < 0 Then Exit Function


            If dir = 0 Then
                I = 0
            Else
                I = cmbAccountIDs.Items.Count - 1
            End If
            'load next index
            If chkSearchBy.IsChecked = False Then
                dt = R.indexNext(Me.dtIndex.Rows(I).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dt = R.indexNext(Me.dtIndex.Rows(I).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy

            End If

            If dt.Rows.Count > 0 Then
                ' lf stays 0 while the list is rebuilt and becomes 1 afterwards.
                ' cmbSearchFilter_SelectionChanged reads this flag.
                Me.lf = 0

                Me.dtIndex.Clear()
                ' Clone copies only the schema, so the rows are brought in one by one with
                ' ImportRow. This keeps each dtIndex row at the same position as its combo item.
                Me.dtIndex = dt.Clone
                Me.cmbAccountIDs.Items.Clear()
                'load combobox
                For Each Dr As DataRow In dt.Rows


                    dtIndex.ImportRow(Dr)
                    ' cnt gives each combo item its position in the new list, counting from 0.
                    Me.cmbAccountIDs.Items.Add(cmbStringFormat.getItem(cnt, Dr.Item("AccountID"), Dr.Item("AccountName"), ""))
                    cnt = cnt + 1
                Next

                Me.lf = 1

                'move to first record in refreshed recordset
                If dir = 1 Then

                    Me.cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    Me.cmbAccountIDs.SelectedIndex = Me.cmbAccountIDs.Items.Count - 1
                End If

                ' ImportRow keeps each row's state, and AcceptChanges then marks all the imported
                ' rows as Unchanged.
                Me.dtIndex.AcceptChanges()

            End If
        Catch ex As Exception

            Dim msg As String
            msg = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

#End Region



#Region "FindIndex"
    ''' <summary>
    ''' Passes the text typed or chosen in cmbSearchIndex to findIndex and ignores its result.
    ''' </summary>
    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call findIndex(cmbSearchIndex.Text)

    End Sub

#End Region

End Class
