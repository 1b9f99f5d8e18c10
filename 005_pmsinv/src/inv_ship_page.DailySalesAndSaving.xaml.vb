' Loads one day's shipped order lines from a remote reporting service into a grid, prints that
' grid as a paged landscape report, and, when the page unloads, saves pick-list tables to XML and
' user choices to a text file and the current user's registry. loadDailySales fills dgvDailySales,
' which PrintShipping and shipments_PrintPage then read. Printing needs lp and pc set to zero
' before Print is called, and both keep their values from one PrintPage call to the next.
' Page_UnLoaded runs savePickList, which chooses whether saveAsXML keeps or discards pick-list
' rows, and then saveIndexes. Throughout, the selected index of cmbAccountIDs is used as a row
' index into dtIndex, so the two must list accounts in the same order.
Imports System
Imports System.ComponentModel
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Forms.DataGridView
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.IO
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports System.Windows.Documents
Imports rem_gen

Partial Public Class inv_ship_page   ' procedures continued
    Inherits System.Windows.Controls.Page

    Private Sub loadDailySales()

        ' Returns without touching the grid while lf is zero.
        If lf = 0 Then Exit Sub

        Dim selectedRowCount As Integer
        Dim datStart, datEnd As Date
        Dim ir As IreportsPlanning
        Dim pDsParams As dtDSParameters
        Try
            selectedRowCount = cmbAccountIDs.SelectedIndex
            ' A customer is required unless the all-customers box is ticked. With nothing selected
            ' and the box clear, the grid keeps whatever it showed before.
            If selectedRowCount < 0 AndAlso chkAllCustomers.IsChecked <> True Then Exit Sub
            ' The range runs from 00:00:00 to 23:59:59 on the picked day, whatever time the picker
            ' holds. A value of 14:30 still gives the whole day.
            datStart = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            datEnd = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
            ' Activator.GetObject only builds a remoting proxy for locationURI. No call reaches
            ' the server until SalesPeriodload is called, so a bad address fails there and is
            ' logged by the Catch.
            ir = DirectCast(Activator.GetObject(GetType(IreportsPlanning), locationURI), IreportsPlanning)
            pDsParams = New dtDSParameters()
            pDsParams.Date1 = datStart
            pDsParams.Date2 = datEnd
            ' Clearing the columns makes AutoGenerateColumns rebuild them from the new table, so
            ' no columns are left over from a previous load.
            If chkAllCustomers.IsChecked Then
                dgvDailySales.Columns.Clear()
            End If
            If chkAllCustomers.IsChecked <> True Then
                ' AccountID is set only for a single customer. When all customers are ticked it is
                ' left unset in the parameters.
                pDsParams.AccountID = dtIndex.Rows(selectedRowCount)("AccountID")
            End If
            dgvDailySales.DataSource = ir.SalesPeriodload(pDsParams, My.Settings.UserID, m_UserS).Tables(0)
            ' Hiding by name needs each of these columns in the returned table. If one is missing,
            ' the lookup yields no column, the Visible call throws and the Catch logs it. Hidden
            ' columns are also left out of the printout.
            dgvDailySales.Columns("Date").Visible = False
            dgvDailySales.Columns("UnitPrice").Visible = False
            dgvDailySales.Columns("Discount").Visible = False
            dgvDailySales.Columns("SalesUserName").Visible = False
            dgvDailySales.Columns("OrderType").Visible = False
            dgvDailySales.Columns("LotReference").Visible = False
            dgvDailySales.Columns("ConversionRate").Visible = False
            dgvDailySales.Columns("InvoiceNo").Visible = False
            With dgvDailySales
                .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                ' Turning off the new-row placeholder before the count below keeps it from adding
                ' one blank row to the shipped-lines total.
                .AllowUserToAddRows = False
                .ScrollBars = System.Windows.Forms.ScrollBars.Both
                .AllowUserToDeleteRows = False
                .RowsDefaultCellStyle.BackColor = Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
                .BackgroundColor = SystemColors.Window
                .BorderStyle = System.Windows.Forms.BorderStyle.None
                .ForeColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.SelectionBackColor = Color.LightBlue
                .AutoGenerateColumns = True
                .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
                ' A read-only grid means EditOnEnter above never opens an editor.
                .ReadOnly = True
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
            End With
            txtCaptionText.Text = "Order Lines Shipped: " & dgvDailySales.Rows.Count.ToString
        Catch ex As Exception
            ' Errors are logged through ErrorMsgWrite instead of being rethrown, so a failed load
            ' leaves the grid as it was.
            Dim strError As String = Me.Title + " , Error - Unable to load shipments reports"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub PrintShipping()
        ' A new document is built on each call, so the PrintPage handler is attached to it only
        ' once.
        Dim shipmentsDoc As New System.Drawing.Printing.PrintDocument()

        shipmentsDoc.DefaultPageSettings.Landscape = True
        shipmentsDoc.DocumentName = "Shipments"
        AddHandler shipmentsDoc.PrintPage, AddressOf shipments_PrintPage
        Dim printDlg As PrintDialog
        printDlg = New PrintDialog
        printDlg.Document = shipmentsDoc
        Dim result As DialogResult = printDlg.ShowDialog()
        ' The counters are reset only when the user confirms. Each printout then starts from the
        ' first grid row and page 1, even after a cancelled or earlier print.
        If result = DialogResult.OK Then
            lp = 0
            pc = 0
            shipmentsDoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Called once per page by PrintDocument. It draws a header, as many grid rows as fit, and a
    ''' footer. lp carries the next row to print from one call to the next, and HasMorePages asks
    ''' for another call.
    ''' </summary>
    Private Sub shipments_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            ' With no rows it draws nothing. HasMorePages keeps its default of False, so the job
            ' ends after one blank page.
            If dgvDailySales.Rows.Count = 0 Then Exit Sub
            Dim titleFont As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim textFont As New Font("Arial", 10)
            Dim smallFont As New Font("Arial", 7)
            Dim xPos As Single
            xPos = e.MarginBounds.Left
            Dim charHeight As Single
            Dim lineHeight As Single
            Dim yPos As Single
            yPos = e.MarginBounds.Top
            Dim lineCount As Single ' Used to keep track of the line count
            ' Rows and header lines step by the small-font height. The title block uses the larger
            ' text-font height.
            charHeight = smallFont.GetHeight(e.Graphics)
            lineHeight = textFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, titleFont, Brushes.Black, xPos, yPos)
            yPos += lineHeight
            yPos += lineHeight
            e.Graphics.DrawString("Shipments On:  " & wfdateTimePicker.Value.ToLongDateString, textFont, Brushes.Black, xPos, yPos)
            yPos += lineHeight
            yPos += charHeight
            If chkAllCustomers.IsChecked Then
                e.Graphics.DrawString("All Customers", smallFont, Brushes.Black, xPos, yPos)
            Else
                Dim selectedRowCount = cmbAccountIDs.SelectedIndex
                ' The header looks up the customer name through the combo index, so it reflects
                ' the combo as it is at print time.
                e.Graphics.DrawString("Customer: " + dtIndex.Rows(selectedRowCount).Item("AccountName"), smallFont, Brushes.Black, xPos, yPos)
            End If
            yPos += charHeight
            Dim pointTopLeft As New System.Drawing.Point(e.MarginBounds.Left, yPos)
            Dim pointTopRight As New System.Drawing.Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(Pens.Black, pointTopLeft, pointTopRight)
            yPos += charHeight
            ' Implement a for loop to calculate number of visible columns
            Dim numberVisibleColumns As Integer
            For j As Integer = 0 To dgvDailySales.Columns.Count - 1
                If dgvDailySales.Columns.Item(j).Visible Then
                    numberVisibleColumns = numberVisibleColumns + 1
                End If
            Next
            ' Use the number of visible columns to calculate the width of each cell
            Dim cellWidth As Integer
            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' The printable width is shared evenly among visible columns. For example, 900 units
            ' over 7 columns gives 128.57, which is rounded to 129 when stored in an Integer.
            cellWidth = cellWidth / numberVisibleColumns
            Dim stringAlignment As New StringFormat
            stringAlignment.Trimming = StringTrimming.EllipsisCharacter
            ' Put the column headers across before we print rows
            For i As Integer = 0 To dgvDailySales.Columns.Count - 1
                ' For the visible columns, place the text in the right part of the
                ' print page bounds, using the calculated cell size
                If dgvDailySales.Columns.Item(i).Visible Then
                    Dim cellRectangle As New RectangleF(xPos, yPos, cellWidth, charHeight)
                    e.Graphics.DrawString(dgvDailySales.Columns.Item(i).HeaderText.ToString, smallFont, Brushes.Black, cellRectangle, stringAlignment)
                    xPos = xPos + cellWidth
                End If
            Next
            yPos += lineHeight
            xPos = e.MarginBounds.Left
            Dim printRows As Integer
            ' Calculate how many rows of the datagridview will fit on the page
            ' For each row, print the values of the cells in the row
            printRows = (e.MarginBounds.Bottom - 25 - yPos) / (charHeight + charHeight)
            lineCount = 0
            While lineCount < printRows
                ' Stops mid-page once every grid row has been drawn, so the last page can be
                ' short.
                If lp = dgvDailySales.Rows.Count Then
                    Exit While
                End If
                ' Use a for loop to run through the cells in every row
                For x As Integer = 0 To dgvDailySales.Columns.Count - 1
                    If dgvDailySales.Columns.Item(x).Visible Then
                        ' The cell rectangle is used to calculate a location
                        Dim cellRectangle As New RectangleF(xPos, yPos, cellWidth, charHeight)
                        ' For the first cells in the row, use "..." as necessary 
                        If x < dgvDailySales.Columns.Count - 1 Then
                            ' Cells are cut with an ellipsis when too wide, except the column at
                            ' the final column index, which is drawn untrimmed. This test uses the
                            ' column index, not the last visible column.
                            stringAlignment.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            stringAlignment.Trimming = StringTrimming.None
                        End If
                        ' Date cells that are not empty are parsed back from their display text
                        ' and drawn as a short date, so time parts are dropped. Other cells are
                        ' drawn with their formatted text.
                        If dgvDailySales.Rows(lp).Cells(x).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvDailySales.Rows(lp).Cells(x).FormattedValue) <> "" Then ' check for date type
                            e.Graphics.DrawString(Date.Parse(dgvDailySales.Rows(lp).Cells(x).FormattedValue.ToString).ToShortDateString, smallFont, Brushes.Black, cellRectangle, stringAlignment)
                        Else
                            ' The current cell value is used to create the 
                            ' next cell text
                            Dim cellText As String
                            cellText = dgvDailySales.Rows(lp).Cells(x).FormattedValue.ToString
                            e.Graphics.DrawString(cellText, smallFont, Brushes.Black, cellRectangle, stringAlignment)
                        End If
                        ' The width of the cell just printed is added to 
                        ' the left part of the next cell printed
                        xPos = xPos + cellRectangle.Width
                    End If
                Next
                ' New line and restore X coordinate to start position
                yPos = yPos + charHeight
                ' Adding charHeight twice matches the 2 x charHeight per row used to compute
                ' printRows.
                yPos = yPos + charHeight
                xPos = e.MarginBounds.Left
                lineCount = lineCount + 1
                ' lp only grows here. Because it is not reset between pages, the next PrintPage
                ' call resumes at the first row not yet drawn.
                lp = lp + 1
            End While
            ' If there are more lines to print HasMorePages will be True so
            ' that we run this event again 
            If lp < dgvDailySales.Rows.Count Then
                ' True makes PrintDocument raise PrintPage again for the remaining rows. False
                ' ends the job.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin. The page number and print
            ' details are drawn at the margin line itself, in the space kept free by the 25 units
            ' taken off in printRows.
            pointTopLeft = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            pointTopRight = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, pointTopLeft, pointTopRight)
            ' pc keeps its value between PrintPage calls, so pages are numbered 1, 2, 3 within one
            ' print job.
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString(), smallFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now.ToString & "    Printed By:  " & My.Settings.UserName, smallFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the format object are disposed here at the end of each page and created
            ' again on the next call.
            stringAlignment.Dispose()
            titleFont.Dispose()
            textFont.Dispose()
            smallFont.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to print details   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Pick lists are saved before indexes. A failure inside savePickList is logged there and does
    ''' not stop saveIndexes.
    ''' </summary>
    Private Sub Page_UnLoaded(sender As Object, e As System.EventArgs)
        savePickList()
        saveIndexes()
    End Sub
    Private Sub savePickList()
        ' save pick list data to file
        Dim res As String
        ' If anything in this block throws, including the saveAsXML call inside the loop, the
        ' Catch logs the error and returns without saving, so the tables are not cleared.
        Try
            Dim i As Integer = 0
            For i = 0 To dtPickListCustomers.Rows.Count - 1
                ' One row with an AddressID above zero is enough to prompt once. The answer
                ' decides whether saveAsXML keeps those rows, and the loop then ends.
                If dtPickListCustomers.Rows(i).Item("AddressID") > 0 Then
                    res = MsgBox("Some pick lists have not been shipped. Save Data ?", MsgBoxStyle.YesNo, Title)
                    If res = vbNo Then
                        saveAsXML(False)
                    Else
                        saveAsXML(True)
                    End If
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error - Unable to save pick lists"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Exit Sub
        End Try
        ' Reached only when no row has an AddressID above zero, and after the empty-table loop.
        ' Both tables are cleared and then written out empty.
        saveAsXML(False)
    End Sub
    ''' <summary>
    ''' When data is True it keeps only pick-list customers with a non-zero AddressID. Otherwise it
    ''' empties both tables. It then refills the customer combo and writes each table, with its
    ''' schema, to an XML file in the application folder.
    ''' </summary>
    Private Sub saveAsXML(ByVal data As Boolean)
        Dim dataSet1 As DataSet
        Dim dataSet2 As DataSet
        Dim i As Integer
        If data Then
            ' The loop runs backwards so removing a row does not shift the index of rows not yet
            ' checked.
            For i = dtPickListCustomers.Rows.Count - 1 To 0 Step -1
                'Check to  see if the data has not been shipped - if not delete from DataSet 
                If dtPickListCustomers.Rows(i).Item("AddressID") = 0 Then
                    dtPickListCustomers.Rows(i).Delete()
                End If
            Next
            dtLinesPB.AcceptChanges()
            ' AcceptChanges removes rows marked as deleted, so the combo loop and the XML output
            ' below see only the kept rows.
            dtPickListCustomers.AcceptChanges()
        Else
            dtLinesPB.Clear()
            dtPickListCustomers.Clear()
        End If
        For i = 0 To dtPickListCustomers.Rows.Count - 1
            ' Items are appended without clearing the combo first, so entries already in it stay.
            cmbStockPickCustomers.Items.Add(dtPickListCustomers.Rows(i).Item("Customer"))
        Next
        If dtPickListCustomers.Rows.Count > 0 Then
            cmbStockPickCustomers.SelectedIndex = 0
        End If
        dtLinesPB.AcceptChanges()
        dtPickListCustomers.AcceptChanges()
        dataSet1 = New DataSet()
        ' Tables.Add throws if the table already belongs to another DataSet. Each table is
        ' therefore added to a new DataSet of its own.
        dataSet1.Tables.Add(dtLinesPB)
        ' WriteSchema stores the column types with the rows, so the file can be read back with the
        ' same structure. Any existing file is replaced.
        dataSet1.WriteXml(My.Application.Info.DirectoryPath + "\sh_lines.xml", XmlWriteMode.WriteSchema)
        dataSet2 = New DataSet
        dataSet2.Tables.Add(dtPickListCustomers)
        dataSet2.WriteXml(My.Application.Info.DirectoryPath + "\sh_ref_index.xml", XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Keeps a most-recently-used list of searched accounts in a text file and stores four UI
    ''' settings under the application's registry key for this page. Each block has its own Try, so
    ''' one failure does not stop the rest.
    ''' </summary>
    Private Sub saveIndexes()
        Dim searchEntry As String
        Try
            searchEntry = "0"
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            ' The checkbox chooses whether the account ID or the account name is remembered. If
            ' neither branch runs, the entry stays "0".
            If i >= 0 Then   ' add the account selected to the combo list
                If chkSearchBy.IsChecked = False Then
                    searchEntry = dtIndex.Rows(i).Item("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    searchEntry = dtIndex.Rows(i).Item("AccountName")
                End If
                If cmbSearchIndex.Items.Contains(searchEntry) Then
                    cmbSearchIndex.Items.Remove(searchEntry)  ' remove duplicates from the list
                End If
                ' Removing a matching entry and inserting it again at index 0 moves the current
                ' account to the top without a duplicate.
                cmbSearchIndex.Items.Insert(0, searchEntry)
            End If
            i = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim file As System.IO.StreamWriter   ' create a file to write to.
                ' False overwrites the file each time. The name includes the page's Name, so each
                ' page keeps its own list.
                file = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                Dim savedEntry As String
                For Each savedEntry In cmbSearchIndex.Items
                    If savedEntry > "" Then
                        file.WriteLine(savedEntry)   ' write to the file  ,the values in the accountsID combo box.
                    End If
                    i = i + 1
                    ' i counts every item, written or not, so at most the first 25 combo entries
                    ' are written.
                    If i = 25 Then
                        Exit For
                    End If
                Next
                file.Close()   ' close the file
            End If
        Catch ex As Exception
        End Try
        Try   ' save settings back to registry
            Dim filter As Integer
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim key As Microsoft.Win32.RegistryKey
            Dim key1 As Microsoft.Win32.RegistryKey
            Dim subKey As Microsoft.Win32.RegistryKey
            filter = chkSearchBy.IsChecked  ' True = -1 and False = 0
            ' The key is opened for writing if it exists. Otherwise it is created under Software.
            ' CreateSubKey also opens a key that already exists, so both paths end by writing the
            ' same value.
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not (regKey Is Nothing) Then
                regKey.SetValue("filter", filter.ToString)
                regKey.Close()
            Else
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                key = key1.CreateSubKey("Beltevex")
                subKey = key.CreateSubKey(Me.Name)
                subKey.SetValue("filter", filter.ToString)
                subKey.Close()
                key.Close()
                key1.Close()
            End If
        Catch
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim key2 As Microsoft.Win32.RegistryKey
            Dim key3 As Microsoft.Win32.RegistryKey
            Dim subKey1 As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not (regKey Is Nothing) Then
                ' The numeric shipping view is stored as its selected index in text form, so -1 is
                ' written when nothing is selected.
                regKey.SetValue("view", cmbNumericShippingView.SelectedIndex.ToString)
                regKey.Close()
            Else
                key2 = Registry.CurrentUser.OpenSubKey("Software", True)
                key3 = key2.CreateSubKey("Beltevex")
                subKey1 = key3.CreateSubKey(Me.Name)
                subKey1.SetValue("view", cmbNumericShippingView.SelectedIndex.ToString)
                subKey1.Close()
                key3.Close()
                key2.Close()
            End If
        Catch
        End Try

        Try
            Dim filter As Integer
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim key As Microsoft.Win32.RegistryKey
            Dim key1 As Microsoft.Win32.RegistryKey
            Dim subKey As Microsoft.Win32.RegistryKey
            ' Stored as "-1" or "0" under allwo, the same way as the filter value above.
            filter = chkBoxShowAllWorkOrders.IsChecked   ' True = -1 and False = 0
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not (regKey Is Nothing) Then
                regKey.SetValue("allwo", filter.ToString)
                regKey.Close()
            Else
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                key = key1.CreateSubKey("Beltevex")
                subKey = key.CreateSubKey(Me.Name)
                subKey.SetValue("allwo", filter.ToString)
                subKey.Close()
                key.Close()
                key1.Close()
            End If
        Catch
        End Try

        Try
            Dim filter As Integer
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim key As Microsoft.Win32.RegistryKey
            Dim key1 As Microsoft.Win32.RegistryKey
            Dim subKey As Microsoft.Win32.RegistryKey
            ' Stored under allcust, so the all-customers choice can be read back on a later load.
            filter = chkAllCustomers.IsChecked   ' True = -1 and False = 0
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not (regKey Is Nothing) Then
                regKey.SetValue("allcust", filter.ToString)
                regKey.Close()
            Else
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                key = key1.CreateSubKey("Beltevex")
                subKey = key.CreateSubKey(Me.Name)
                subKey.SetValue("allcust", filter.ToString)
                subKey.Close()
                key.Close()
                key1.Close()
            End If
        Catch
        End Try
    End Sub

End Class
