' Prints or exports to Excel the data behind whichever tab is selected on the sales order page,
' and imports order lines from a two-column comma-separated file. Printing uses a System.Drawing
' PrintDocument whose PrintPage handler runs once per page. The fields lp (next row to print) and
' pc (page number) carry state between those calls, so they must be zeroed before Print starts.
' stdprint fills dtPrint and the header strings before calling standardPrint, while the order
' history path reads dgvOrderHistory directly. The import appends rows to dtLines, prices them
' from dtContracts by contract number, and marks bad rows with column errors.
Imports System.IO
Imports System.Data.SqlClient
Imports rem_gen
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows
Imports pmsPrintFunctions
Imports System.Text.RegularExpressions
Imports SharedFunctions
Imports pms_inv.landetor
Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page



    ''' <summary>
    ''' Print button handler; all the work happens in stdprint.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'general print
        stdprint()
    End Sub

    ''' <summary>
    ''' Picks the rows and headings to print from the selected tab, then hands off to one of the
    ''' three print routines.
    ''' </summary>
    Private Sub stdprint()
        ' general print 
        Dim rvIndex As Integer

        rvIndex = cmbAccountIDs.SelectedIndex
        ' Example: with no account selected (rvIndex = -1), printing still proceeds on
        ' TabPageCurrentOrders when chkAllCust is checked. On any other tab it exits, because the
        ' remaining branches read dtIndex.Rows(rvIndex).
        If rvIndex < 0 AndAlso Not (chkAllCust.IsChecked = True AndAlso TabControl1.SelectedItem Is TabPageCurrentOrders) Then Exit Sub
        ' dtPrint is emptied and printheader2 blanked first, so a tab that sets neither cannot
        ' print the previous job's rows or account line.
        dtPrint.Clear()
        printheader2 = ""

        Dim tb As Windows.Controls.TabItem
        tb = TabControl1.SelectedItem
        ' Tabs are matched by their Name string, so renaming a TabItem makes both print and export
        ' silently do nothing for it.
        If tb.Name.ToString = "TabPageOrderPreview" Then
            'no options  ; can only print one page ( need to increase column width functionality in pdf code ) 
            dtPrint = dtLines.Copy
            printheader = "Sales Order Preview"
            printheader2 = "Account: " + dtIndex.Rows(rvIndex).Item("AccountName")
            standardPrint(True)
        ElseIf tb.Name.ToString = "TabPageQuote" Then
            dtPrint = dtQuotationsIndex.Copy
            printheader = "Quotations"
            printheader2 = "Account: " + dtIndex.Rows(rvIndex).Item("AccountName") + "   filter by status: " + cmbQuoteStatus.Text.ToString
            standardPrint(False)
        ElseIf tb.Name.ToString = "TabPageCurrentOrders" Then
            ' No print dialog appears when the acknowledged orders grid has no rows.
            If dgvAcknowledgedOrders.Rows.Count = 0 Then Exit Sub
            printGrid()                'standard printing cannot have multi columns with text warping
        ElseIf tb.Name.ToString = "TabPageOrderHistory" Then
            printheader = "Sales Order History"
            printheader2 = "Account: " + dtIndex.Rows(rvIndex).Item("AccountName") + "    " + lblStatus.Text
            ' Order history is drawn from the grid's visible columns and formatted cell values,
            ' not from dtPrint, which stays empty on this path.
            dgvSalesOrderhistoryPrint()                 ' printing with special datagrid
        ElseIf tb.Name.ToString = "TabPageContactLog" Then
            ' The grid's DataSource must be a DataTable, otherwise DirectCast throws before
            ' anything prints.
            dtPrint = DirectCast(dgvCRM.DataSource, DataTable).Copy
            printheader = "Contact History"
            printheader2 = "Account: " + dtIndex.Rows(rvIndex).Item("AccountName") + "    "
            standardPrint(True)
        End If
    End Sub
    ''' <summary>
    ''' Builds a PrintDocument wired to reserv_PrintPage and shows the Windows Forms print dialog;
    ''' nothing prints unless the user presses OK.
    ''' </summary>
    Private Sub standardPrint(ByVal landscape As Boolean)

        ' selects datatable to be printed using dtPrint variable
        ' if more page ( need landscape => true ) 

        Dim MyPrintDoc As New System.Drawing.Printing.PrintDocument

        MyPrintDoc.DefaultPageSettings.Landscape = landscape
        MyPrintDoc.DocumentName = printheader
        AddHandler MyPrintDoc.PrintPage, AddressOf reserv_PrintPage

        Dim dlgSettings As New System.Windows.Forms.PrintDialog
        dlgSettings.Document = MyPrintDoc
        Dim result As System.Windows.Forms.DialogResult = dlgSettings.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            ' lp and pc are reset only here. Without the reset, a second print would start at the
            ' last row and print headers only.
            lp = 0
            pc = 0
            MyPrintDoc.Print()

        End If
    End Sub
    ''' <summary>
    ''' Each call draws the title block, column headings and up to maxRows rows of dtPrint starting
    ''' at lp. It then advances lp and sets HasMorePages so the document calls it again for the next
    ''' page.
    ''' </summary>
    Private Sub reserv_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' needs global variables lp and pc
        Try
            ' With no rows the handler draws nothing, and because HasMorePages stays false the job
            ' ends after this page.
            If dtPrint.Rows.Count = 0 Then Return
            Dim headerfont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim regularfont As New System.Drawing.Font("Arial", 10)
            Dim smallfont As New System.Drawing.Font("Arial", 7)
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim rowHeight As Single = smallfont.GetHeight(e.Graphics)
            Dim rowHeightreg As Single = regularfont.GetHeight(e.Graphics)


            ' Print company title and header

            e.Graphics.DrawString(My.Settings.AccountName, headerfont, System.Drawing.Brushes.Black, leftMargin, yPos)
            yPos += rowHeightreg
            yPos += rowHeightreg
            e.Graphics.DrawString(printheader, regularfont, System.Drawing.Brushes.Black, leftMargin, yPos)
            yPos += rowHeightreg
            yPos += rowHeight  ' +10
            ' The filter line and its spacing are skipped when printheader2 is empty.
            If printheader2 > "" Then
                e.Graphics.DrawString(printheader2, smallfont, System.Drawing.Brushes.Black, leftMargin, yPos)
                yPos += rowHeightreg
            End If

            Dim pt1 As New System.Drawing.Point(e.MarginBounds.Left, CInt(yPos))
            Dim pt2 As New System.Drawing.Point(e.MarginBounds.Right, CInt(yPos))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pt1, pt2)
            yPos += rowHeight       ' + 10
            Dim j As Integer
            Dim columnwidth As Integer
            ' Columns get equal shares of the printable width. Example: landscape Letter with
            ' default one-inch margins gives 1100 - 200 = 900 hundredths of an inch; with 6
            ' non-hidden columns, each column is 150 wide.
            columnwidth = e.MarginBounds.Right - e.MarginBounds.Left
            Dim k As Integer = 0
            ' Only columns whose ColumnMapping is not Hidden are counted, and the same test below
            ' skips them when drawing.
            For j = 0 To dtPrint.Columns.Count - 1
                If dtPrint.Columns(j).ColumnMapping <> MappingType.Hidden Then
                    k += 1
                End If
            Next
            columnwidth = CInt(columnwidth / k)

            For j = 0 To dtPrint.Columns.Count - 1
                If dtPrint.Columns(j).ColumnMapping <> MappingType.Hidden Then

                    e.Graphics.DrawString(dtPrint.Columns(j).ColumnName.ToString, smallfont, System.Drawing.Brushes.Black, _
                                        leftMargin, yPos)
                    leftMargin += columnwidth
                End If
            Next
            yPos += rowHeightreg

            leftMargin = e.MarginBounds.Left

            ' Each data row uses two small-font line heights, hence the divisor. Example: Bottom
            ' 750, yPos 200, rowHeight 11 gives (750 - 25 - 200) / 22 = 23.86, and CInt rounds
            ' that to 24 rows.
            Dim maxRows As Single = CInt((e.MarginBounds.Bottom - 25 - yPos) / (rowHeight + rowHeight))
            Dim format As New System.Drawing.StringFormat
            Dim i As Integer = 0
            Do While i < maxRows
                ' Stops partway down the page once every row has been printed.
                If lp = dtPrint.Rows.Count Then Exit Do
                For j = 0 To dtPrint.Columns.Count - 1
                    If dtPrint.Columns(j).ColumnMapping <> MappingType.Hidden Then
                        Dim rec As New System.Drawing.RectangleF(leftMargin, yPos, columnwidth, rowHeight)

                        ' Only the table's last column (counting hidden ones) is drawn without
                        ' ellipsis trimming. If that column is hidden, every visible column is
                        ' trimmed.
                        If j < dtPrint.Columns.Count - 1 Then
                            format.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            format.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Cells are read by the table column index j, so skipping hidden columns
                        ' keeps each value under its own heading.
                        e.Graphics.DrawString(dtPrint.Rows(lp)(j).ToString, smallfont, System.Drawing.Brushes.Black, rec, format)
                        leftMargin += columnwidth
                    End If
                Next

                ' The two advances here match the 2 × rowHeight divisor used for maxRows.
                yPos += rowHeight
                '                ****************************************************
                yPos += rowHeight
                '                ****************************************************
                leftMargin = e.MarginBounds.Left

                i += 1
                ' lp is a field, not a local, so the next PrintPage call resumes at the first
                ' unprinted row.
                lp += 1
            Loop

            ' End loop 
            If lp < dtPrint.Rows.Count Then
                ' Setting this to true makes the PrintDocument raise PrintPage again for another
                ' page.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            '''************************************************************************
            Dim pt2_1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pt2_2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pt2_1, pt2_2)
            ' pc counts pages across calls and is shown bottom right.
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, smallfont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            '*******************************************************************
            Dim trxIndex As Integer
            trxIndex = cmbAccountIDs.SelectedIndex
            ' The footer shows the account ID only when an account is selected. It reads dtIndex
            ' at the combo's index, relying on the combo items following dtIndex row order.
            If trxIndex >= 0 Then e.Graphics.DrawString(dtIndex.Rows(trxIndex).Item("AccountID").ToString & _
                                  "     Date Printed: " & Now & _
                                  "  Printed by: " & My.Settings.UserName, smallfont, System.Drawing.Brushes.Black, _
                                  e.MarginBounds.Left, e.MarginBounds.Bottom)
            ''*************************************************************************
            format.Dispose()
            headerfont.Dispose()
            regularfont.Dispose()
            smallfont.Dispose()
        Catch ex As Exception
            Dim errmsg As String
            errmsg = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)


        End Try
    End Sub

    ''' <summary>
    ''' Export button handler; all the work happens in stdexcel.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Sends the selected tab's table to ExcelPrintData.CopyToExcel. Unlike printing, this needs no
    ''' selected account and passes the live table rather than a copy.
    ''' </summary>
    Private Sub stdexcel()

        Dim tb As Windows.Controls.TabItem
        tb = TabControl1.SelectedItem
        If tb.Name.ToString = "TabPageOrderPreview" Then
            Dim x As New ExcelPrintData
            x.CopyToExcel(dtLines, "")
        ElseIf tb.Name.ToString = "TabPageQuote" Then
            Dim x As New ExcelPrintData
            x.CopyToExcel(dtQuotationsIndex, "")
        ElseIf tb.Name.ToString = "TabPageCurrentOrders" Then
            Dim x As New ExcelPrintData
            ' The current orders and history tabs export their grid's DataSource, which must be a
            ' DataTable for the cast to succeed.
            x.CopyToExcel(DirectCast(dgvAcknowledgedOrders.DataSource, DataTable), "")
        ElseIf tb.Name.ToString = "TabPageOrderHistory" Then
            Dim x As New ExcelPrintData
            x.CopyToExcel(DirectCast(dgvOrderHistory.DataSource, DataTable), "")
        ElseIf tb.Name.ToString = "TabPageContactLog" Then
            Dim x As New ExcelPrintData
            x.CopyToExcel(DirectCast(dgvCRM.DataSource, DataTable), "")

        End If

    End Sub

    ''' <summary>
    ''' Same dialog and lp/pc reset as standardPrint, but always landscape, titled with the page
    ''' title, and wired to the grid-based handler. stdprint sets printheader and printheader2
    ''' before calling this.
    ''' </summary>
    Private Sub dgvSalesOrderhistoryPrint()
        ' printing using the dgvOrderHistory datagrid format ( any extra columns not displayed need to be added at the end )
        Dim MyPrintDoc As New System.Drawing.Printing.PrintDocument()
        MyPrintDoc.DefaultPageSettings.Landscape = True
        MyPrintDoc.DocumentName = Me.Title
        AddHandler MyPrintDoc.PrintPage, AddressOf dgvSalesOrderhistoryPrint_PrintPage
        Dim dlgSettings As New System.Windows.Forms.PrintDialog
        dlgSettings.Document = MyPrintDoc
        Dim result As System.Windows.Forms.DialogResult = dlgSettings.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            MyPrintDoc.Print()


        End If

    End Sub
    ''' <summary>
    ''' Paginates dgvOrderHistory the same way reserv_PrintPage paginates dtPrint. It uses the
    ''' grid's Visible flags, header texts and formatted values, so the printout matches what is on
    ''' screen.
    ''' </summary>
    Private Sub dgvSalesOrderhistoryPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        'needs global variables lp and pc

        Try
            If dgvOrderHistory.Rows.Count = 0 Then Return


            Dim headerfont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim regularfont As New System.Drawing.Font("Arial", 10)
            Dim smallfont As New System.Drawing.Font("Arial", 7)

            Dim yPos, xPos As Single
            xPos = e.MarginBounds.Left
            yPos = e.MarginBounds.Top
            Dim columnWidth As Integer
            Dim rowHeight As Single = smallfont.GetHeight(e.Graphics)
            Dim rowHeightreg As Single = regularfont.GetHeight(e.Graphics)
            Dim j, cc As Integer


            ' Print company title and header and datagrid filters

            e.Graphics.DrawString(My.Settings.AccountName, headerfont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += rowHeightreg
            yPos += rowHeightreg
            e.Graphics.DrawString(printheader, regularfont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += rowHeightreg
            yPos += rowHeight  ' +10
            ' The filter line is always drawn here, with a "filter: " prefix, even when
            ' printheader2 is empty.
            e.Graphics.DrawString("filter: " + printheader2, smallfont, System.Drawing.Brushes.Black, xPos, yPos)

            yPos += rowHeightreg
            Dim pt1 As New System.Drawing.Point(e.MarginBounds.Left, CInt(yPos))
            Dim pt2 As New System.Drawing.Point(e.MarginBounds.Right, CInt(yPos))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pt1, pt2)
            yPos += rowHeight       ' + 10
            ' cc counts visible grid columns; the printable width is split evenly among them.
            For j = 0 To dgvOrderHistory.Columns.Count - 1
                If dgvOrderHistory.Columns(j).Visible Then

                    cc += 1
                End If
            Next

            columnWidth = e.MarginBounds.Right - e.MarginBounds.Left
            columnWidth = CInt(columnWidth / (cc))
            Dim format As New System.Drawing.StringFormat
            format.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

            For j = 0 To dgvOrderHistory.Columns.Count - 1
                If dgvOrderHistory.Columns(j).Visible Then
                    Dim rec As New System.Drawing.RectangleF(xPos, yPos, columnWidth, rowHeight)
                    ' The ItemNumber column is widened by 20. Because xPos advances by rec.Width,
                    ' every later column shifts right by 20 too. Example: with 150-wide columns,
                    ' ItemNumber is 170 and the next column starts 20 further right.
                    If dgvOrderHistory.Columns(j).HeaderText = "ItemNumber" Then rec.Width = columnWidth + 20
                    e.Graphics.DrawString(dgvOrderHistory.Columns(j).HeaderText.ToString, smallfont, System.Drawing.Brushes.Black, _
                                        rec, format)      'xPos, yPos
                    xPos += rec.Width

                End If
            Next
            yPos += rowHeightreg


            xPos = e.MarginBounds.Left

            ' Same row-capacity formula as reserv_PrintPage: the space left above the footer area
            ' divided by two small line heights.
            Dim maxRows As Single = CInt((e.MarginBounds.Bottom - 25 - yPos) / (rowHeight + rowHeight))
            Dim i As Integer = 0

            Do While i < maxRows
                If lp = dgvOrderHistory.Rows.Count Then Exit Do
                For j = 0 To dgvOrderHistory.Columns.Count - 1
                    If dgvOrderHistory.Columns(j).Visible Then

                        Dim rec As New System.Drawing.RectangleF(xPos, yPos, columnWidth, rowHeight)
                        ' As in reserv_PrintPage, only the grid's last column by index is drawn
                        ' without ellipsis trimming.
                        If j < dgvOrderHistory.Columns.Count - 1 Then
                            format.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            format.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Date cells are parsed back from their formatted text and drawn as short
                        ' dates, dropping the time. Empty date cells skip the parse and fall
                        ' through to the plain text branch.
                        If dgvOrderHistory.Rows(lp).Cells(j).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvOrderHistory.Rows(lp).Cells(j).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvOrderHistory.Rows(lp).Cells(j).FormattedValue.ToString).ToShortDateString, smallfont, System.Drawing.Brushes.Black, rec, format)

                        Else
                            If dgvOrderHistory.Columns(j).HeaderText = "ItemNumber" Then
                                ' ItemNumber cells get the same extra 20 width as the heading,
                                ' keeping data aligned with headers.
                                rec.Width = CInt(columnWidth + 20)
                                e.Graphics.DrawString(dgvOrderHistory.Rows(lp).Cells(j).FormattedValue.ToString, smallfont, System.Drawing.Brushes.Black, rec, format)
                            Else
                                e.Graphics.DrawString(dgvOrderHistory.Rows(lp).Cells(j).FormattedValue.ToString, smallfont, System.Drawing.Brushes.Black, rec, format)
                            End If
                        End If
                        xPos += rec.Width
                    End If
                Next
                '*********************************************
                yPos += rowHeight
                '*********************************************
                yPos += rowHeight
                xPos = e.MarginBounds.Left

                i += 1
                ' Advances the shared row cursor so the next page continues from here.
                lp += 1
            Loop

            ' End loop 
            If lp < dgvOrderHistory.Rows.Count Then
                ' Set to true while dgvOrderHistory still has unprinted rows, so another page
                ' follows.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            Dim pt2_1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pt2_2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pt2_1, pt2_2)
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, smallfont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            Dim trxIndex As Integer
            trxIndex = cmbAccountIDs.SelectedIndex
            ' Same footer as the dtPrint path: account ID, print time and user, shown only when an
            ' account is selected.
            If trxIndex >= 0 Then e.Graphics.DrawString(dtIndex.Rows(trxIndex).Item("AccountID").ToString & _
                                  "     Date Printed: " & Now & _
                                  "  Printed by: " & My.Settings.UserName, smallfont, System.Drawing.Brushes.Black, _
                                  e.MarginBounds.Left, e.MarginBounds.Bottom)
            format.Dispose()
            headerfont.Dispose()
            regularfont.Dispose()
            smallfont.Dispose()
        Catch ex As Exception
            Dim errmsg As String
            errmsg = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)


        End Try

    End Sub






    ' read contracts from file which has fixed file structure and load data table 
    ' file type can be txt , csv , xls  , file should be sorted by FieldNo 

    Private Sub mnuContractNoQty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' These are zero-based field positions. Regex group n+1 holds field n because group 0 is
        ' the whole matched line.
        Const contractNo As Integer = 0        ' Int32 value of contractNo
        Const orderQty As Integer = 1    ' Int32 value of orderQty 

        ' The import is refused when there are no accounts loaded.
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim ofd As New System.Windows.Forms.OpenFileDialog()
        ofd.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
        ' FilterIndex is 1-based, so 2 preselects the csv filter.
        ofd.FilterIndex = 2

        Dim m As Match
        Dim found As Boolean
        Dim dr As DataRow
        Dim dtcheck As DataTable
        Dim dv As DataView
        Dim strAllGridFile As String
        Dim i As Integer
        Dim itm As IitemIndex
        If ofd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                Dim sr As IO.StreamReader
                sr = New IO.StreamReader(ofd.OpenFile())

                If sr Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' The whole file is read into memory and the reader closed before any parsing.
                strAllGridFile = sr.ReadToEnd()
                sr.Close()

                ' take this out so load all invoice lines within file - managed by total amount of invoice at end 
                Dim strPattern As String = ""                                                     ' regex code to pick up the fields needed
                ' With Multiline, each line containing exactly one comma becomes a match; lines
                ' with more or fewer commas are skipped. Example: for "C100,5" followed by CR LF,
                ' group 2 is "5" plus the CR, which the Trim calls below remove.
                strPattern = "^([^,]*),([^,]*)$"
                ' No matching line at all means the file is rejected without touching dtLines.
                If Regex.Matches(strAllGridFile, strPattern, RegexOptions.Multiline).Count = 0 Then
                    System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' commence copy of characters from file to data table 
                Dim firstNewLine As Integer = dtLines.Rows.Count
                ' BeginLoadData suspends notifications, index maintenance and constraints until
                ' EndLoadData.
                dtLines.BeginLoadData()
                For Each m In Regex.Matches(strAllGridFile, strPattern, RegexOptions.Multiline)       ' this part gets the fields required
                    ' first element is the pattern that matches the entire file and is not when row value = contractNo 
                    If m.Groups(contractNo + 1).Value <> "ContractNo" Then
                        ' LoadDataRow fills columns by position. The contract and quantity text
                        ' therefore land in the fifth and sixth columns of dtLines, and changing
                        ' that table's column order breaks the import.
                        Dim x() As Object = {"", "", 0, "", m.Groups(contractNo + 1).Value, m.Groups(orderQty + 1).Value}
                        ' Passing False leaves new rows pending until the AcceptChanges call at
                        ' the end.
                        dtLines.LoadDataRow(x, False)
                    End If
                Next
                dtLines.EndLoadData()


                '   _______________________________________________________________________________
                '   do item type defaults

                dv = New DataView(dsoeAttributesCache.Tables(0))
                ' The Contract order type is looked up in a view sorted by OrderType. If the
                ' lookup returns a negative index, the first entry is used so a type is always
                ' selected.
                dv.Sort = "OrderType"
                cmbLineOrderType.SelectedIndex = orderTypeRow(dv, "Contract")          ' cannot combobox.text as may not be unique text
                If cmbLineOrderType.SelectedIndex < 0 Then       ' make sure a row is selected
                    cmbLineOrderType.SelectedIndex = 0
                End If

                '   _____________________________________________________________________
                ' need to validate contract no 

                ' load current contracts for this account

                itm = DirectCast(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
                dtcheck = New DataTable
                '************************************************************************
                '    start check of itemnumber with items already in database
                '    need to check  ( osoh )
                '       items selected from item index based on trans type , why need to reselect items here ???  
                '       may have changed quantities independent of trans type, especially with the import from file option  
                '***********************************************************************
                ' check if dr("ItemNumber") exists in datatable dtcheck() 
                ' trim the itemNumber string  
                ' think need same date else cannot add second record to list ( compensation transaction )
                For importIndex As Integer = firstNewLine To dtLines.Rows.Count - 1
                    dr = dtLines.Rows(importIndex)
                    ' if item is already in orders datatable 
                    ' if already in table
                    found = False
                    ' A missing contract number becomes an empty string and is trimmed, so padded
                    ' values still match.
                    If IsDBNull(dr("ContractNo")) Then dr("ContractNo") = ""
                    Dim strContract As String
                    strContract = dr("ContractNo")
                    strContract = strContract.Trim
                    For i = 0 To dtContracts.Rows.Count - 1
                        ' Case-insensitive and first match wins. Example: "c100 " trims to "c100"
                        ' and matches "C100", copying its price, item, description, lead time and
                        ' unit.
                        If String.Compare(strContract, dtContracts.Rows(i).Item("ContractNo"), True) = 0 Then
                            dr("UnitPrice") = dtContracts.Rows(i).Item("UnitPrice")
                            dr("ItemNumber") = dtContracts.Rows(i).Item("ItemNumber")
                            dr("Description") = dtContracts.Rows(i).Item("Description")
                            dr("LeadTime") = dtContracts.Rows(i).Item("LeadTime")
                            dr("UnitQty") = dtContracts.Rows(i).Item("Unit")
                            dr("TaxcodeID") = 0
                            found = True
                            Exit For
                        End If
                    Next
                    ' Unmatched rows stay in the table flagged with a column error, with price,
                    ' unit quantity and lead time zeroed.
                    If Not found Then
                        dr.SetColumnError("ContractNo", "Invalid Contract No")
                        dr("UnitQty") = 0
                        dr("LeadTime") = 0
                        dr("UnitPrice") = 0
                    End If
                    '************************************
                    ' copy defaults from ItemGrid
                    ' check for valid quantities
                    ''''   special case of file load record may miss qty field if  still ok  
                    If IsDBNull(dr("OrderQty")) Then dr("OrderQty") = 0
                    Dim x As String
                    x = dr("OrderQty")
                    x = x.Trim                                             ' trim
                    ' A non-whole quantity is flagged but left as typed. A valid one is written
                    ' back trimmed.
                    If WholeNumber.valid(x) = False Then           ' check if integer value
                        dr.SetColumnError("OrderQty", " Qty not a whole number")
                    Else
                        dr("OrderQty") = x                            '  redo conversion as may end up with long if regex did not find the field
                    End If
                    ' Applied whether or not the contract matched. The type name is read from
                    ' table 0 at the combo's index, relying on the combo items following that
                    ' table's row order.
                    dr("OrderType") = dsoeAttributesCache.Tables(0).Rows(cmbLineOrderType.SelectedIndex).Item("OrderType")
                    dr("OrderTypeID") = cmbLineOrderType.SelectedValue
                    dr("Notes") = ""
                    dr("UnitDescription") = ""
                    dr("PriceType") = "Contract"
                Next
                ' Commits every row in dtLines, earlier lines included, so all of them lose their
                ' Added or Modified state.
                dtLines.AcceptChanges()
            Catch ex As System.Exception
                Dim errmsg As String = "Unable to read file. Check if used by another application   "
                ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
                Exit Sub
            End Try

        End If
        ' Runs after the dialog closes whether or not a file was chosen, but not after the early
        ' exits inside the Try.
        setLineEditTextPositions()
    End Sub
End Class
