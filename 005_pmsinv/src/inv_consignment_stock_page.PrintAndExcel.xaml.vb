' Sends this page's data to paper and to Excel. standard_PrintPage draws the non-hidden columns of
' dtPrint under printheader and printheader2, history_PrintPage draws the visible columns of
' dgvHistory, and stdexcel passes the data behind the selected tab to ExcelPrintData. Both print
' handlers are PrintPage callbacks that share the lp row cursor and the pc page counter, so each
' call draws one page starting at row lp, advances lp, and sets HasMorePages while rows remain.
' historyPrint zeroes lp and pc before printing, and whatever starts a standard print must do the
' same or the job resumes where the last one stopped. Each page carries the account name, a title,
' a rule, column headings, double-spaced rows, and a footer with page number, selected consignment
' customer, print time and user.
Imports System.Drawing
Imports System.Windows.Controls
Imports pmsPrintFunctions

Partial Public Class inv_consignment_stock_page
    Inherits System.Windows.Controls.Page

#Region "hardcopy print"

    'variables used for printing

#Region "reserv print a2"
    ''' <summary>
    ''' Draws one page of dtPrint; the print system calls it again while HasMorePages is true, and
    ''' lp carries the next row to print between calls.
    ''' </summary>
    Private Sub standard_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            ' With no rows nothing is drawn and HasMorePages keeps its default of False, so the
            ' job ends after one blank page.
            If dtPrint.Rows.Count = 0 Then Exit Sub

            Dim pagetitlefont = New Font("Times New Roman", 14, FontStyle.Bold)
            Dim pagetextfont = New Font("Arial", 10)
            Dim sfontcourier7 = New Font("Arial", 7)
            Dim nCount As Int32
            Dim sName As String
            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim fontHeight As Single = sfontcourier7.GetHeight(e.Graphics)
            ' fontHeightpagetitle comes from the 10pt text font, not pagetitlefont, and spaces the
            ' title block; fontHeight (7pt) spaces the small header and each data row.
            Dim fontHeightpagetitle As Single = pagetextfont.GetHeight(e.Graphics)
            Dim stringForPrinting As String
            Dim nColumnWidth As Int32

            stringForPrinting = My.Settings.AccountName
            e.Graphics.DrawString(stringForPrinting, pagetitlefont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos = yPos + fontHeightpagetitle
            yPos = yPos + fontHeightpagetitle
            e.Graphics.DrawString(printheader, pagetextfont, System.Drawing.Brushes.Black, xPos, yPos)

            yPos = yPos + fontHeightpagetitle
            yPos = yPos + fontHeight

            ' In VB string comparison Nothing counts as empty, so the second header line prints
            ' only when printheader2 has text.
            If printheader2 > "" Then
                e.Graphics.DrawString(printheader2, sfontcourier7, System.Drawing.Brushes.Black, xPos, yPos)
                yPos = yPos + fontHeightpagetitle
            End If

            Dim ptStartLine As Point = New Point(e.MarginBounds.Left, CInt(yPos))
            Dim ptEndLine As Point = New Point(e.MarginBounds.Right, CInt(yPos))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, ptStartLine, ptEndLine)
            yPos = yPos + fontHeight

            'Compute the column width by taking the width available on the page and divide by # of columns included
            'so spaces are distbuted between columns change variable nColumnWidth
            nColumnWidth = e.MarginBounds.Right - e.MarginBounds.Left

            'use this routine to calculate, and save, the total number that will print
            Dim numberincluded As Integer = 0
            'loop through columns and get name (columnname), 
            For nCount = 0 To dtPrint.Columns.Count - 1
                If dtPrint.Columns(nCount).ColumnMapping <> Data.MappingType.Hidden Then
                    numberincluded = numberincluded + 1
                End If
            Next
            ' nColumnWidth is Int32, so the Double quotient is rounded when stored; e.g. a
            ' 900-unit margin width over 4 included columns gives 225 per column, the same for
            ' every column whatever its content.
            nColumnWidth = nColumnWidth / numberincluded

            'Print the Column Headings 
            'loop through columns and get name (columnname), f
            'or the headers use name replacing underscore with space
            For nCount = 0 To dtPrint.Columns.Count - 1
                If dtPrint.Columns(nCount).ColumnMapping <> Data.MappingType.Hidden Then
                    ' Headings are drawn at a point rather than into a column rectangle, so
                    ' ColumnName is printed unchanged and is not trimmed to the column width.
                    sName = dtPrint.Columns.Item(nCount).ColumnName.ToString
                    e.Graphics.DrawString(sName, sfontcourier7, System.Drawing.Brushes.Black, xPos, yPos)
                    xPos = xPos + nColumnWidth
                End If
            Next
            yPos = yPos + fontHeightpagetitle
            xPos = e.MarginBounds.Left

            ' Print each line of the file by passing the appropriate substrings to
            ' DrawString
            Dim nNumberOfLinesPerPage As Single
            ' Space left between the headings and 25 units above the bottom margin, divided by the
            ' double-spaced row height; e.g. Bottom 750, yPos 200 and fontHeight 11 give 525 / 22
            ' ≈ 23.9, which CInt rounds to 24 rows. The 25-unit reserve keeps rows clear of the
            ' footer rule at Bottom - 15.
            nNumberOfLinesPerPage = CInt((e.MarginBounds.Bottom - 25 - yPos) / (fontHeight + fontHeight))
            Dim strFormat = New StringFormat()
            Dim nCount2 As Integer = 0
            While nCount2 < nNumberOfLinesPerPage
                ' lp persists across pages, so this stops at the end of the table even partway
                ' down a page.
                If lp = dtPrint.Rows.Count Then Exit While
                'loop through columns and get value for row,
                For nCount = 0 To dtPrint.Columns.Count - 1
                    If dtPrint.Columns(nCount).ColumnMapping <> Data.MappingType.Hidden Then
                        Dim rectf As RectangleF = New RectangleF(xPos, yPos, nColumnWidth, fontHeight)
                        ' The test uses the table's last column index, not the last included
                        ' column, so if the final column is hidden every printed column ends
                        ' clipped text with an ellipsis.
                        If nCount < dtPrint.Columns.Count - 1 Then strFormat.Trimming = StringTrimming.EllipsisCharacter _
    Else strFormat.Trimming = StringTrimming.None
                        ' Drawing into a one-line-high rectangle keeps each value inside its
                        ' column cell.
                        e.Graphics.DrawString(dtPrint.Rows(lp).Item(nCount).ToString, sfontcourier7, System.Drawing.Brushes.Black, rectf, strFormat)
                        xPos = xPos + nColumnWidth
                    End If
                Next
                ' Two advances per row double-space the rows, which is why the lines-per-page
                ' divisor uses two font heights.
                yPos = yPos + fontHeight
                yPos = yPos + fontHeight
                xPos = e.MarginBounds.Left
                nCount2 = nCount2 + 1
                lp = lp + 1
            End While

            ' True makes the print system raise PrintPage again, and the next call continues from
            ' the current lp.
            If lp < dtPrint.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            Dim ptStartLine2 As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim ptEndLine2 As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, ptStartLine2, ptEndLine2)
            ' pc counts pages across calls, so the page number only restarts when the print
            ' starter zeroes it.
            pc = pc + 1

            Dim s As String
            s = ""
            ' The customer name comes from the dtIndex row at the combo box's selected index, so
            ' dtIndex rows must stay in the same order as the combo items; with nothing selected
            ' the name is empty.
            If cmbSearchIndex.SelectedIndex >= 0 Then s = dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer").ToString
            e.Graphics.DrawString("Page: " & pc.ToString, sfontcourier7, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(s & "      Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, _
                                  sfontcourier7, System.Drawing.Brushes.Black, _
                                  e.MarginBounds.Left _
                                  , e.MarginBounds.Bottom)
            strFormat.Dispose()
            pagetitlefont.Dispose()
            pagetextfont.Dispose()
            sfontcourier7.Dispose()
        Catch ex As Exception
            ' Any failure while drawing is reported through ErrorMsgWrite with the page title and
            ' does not reach the print system.
            Dim msg As String
            msg = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
#End Region 'a2

#Region "printing grid"
    ''' <summary>
    ''' Sets up a landscape print of the history grid; nothing prints unless the user confirms the
    ''' WinForms print dialog.
    ''' </summary>
    Private Sub historyPrint()
        Dim docToPrint As New Printing.PrintDocument

        docToPrint.DefaultPageSettings.Landscape = True
        docToPrint.DocumentName = Me.Title
        AddHandler docToPrint.PrintPage, AddressOf history_PrintPage
        Dim pd As New System.Windows.Forms.PrintDialog()

        pd.Document = docToPrint

        Dim dr As System.Windows.Forms.DialogResult

        dr = pd.ShowDialog()

        If dr = System.Windows.Forms.DialogResult.OK Then
            ' lp and pc are shared with standard_PrintPage, so they are zeroed here; without this
            ' a second job would start at the last printed row and continue the old page numbers.
            lp = 0
            pc = 0
            docToPrint.Print()
        End If

    End Sub

    ''' <summary>
    ''' Prints the visible columns of dgvHistory under their header text, with the same paging rules
    ''' as standard_PrintPage.
    ''' </summary>
    Private Sub history_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim pagetitlefont = New Font("Times New Roman", 14, FontStyle.Bold)
            Dim pagetextfont = New Font("Arial", 10)
            Dim sfontcourier7 = New Font("Arial", 7)
            Dim nCount, nColCount As Int32
            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim fontHeight As Single = sfontcourier7.GetHeight(e.Graphics)
            Dim fontHeightpagetitle As Single = pagetextfont.GetHeight(e.Graphics)
            Dim stringForPrinting As String
            Dim nColumnWidth As Int32

            stringForPrinting = My.Settings.AccountName
            e.Graphics.DrawString(stringForPrinting, pagetitlefont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos = yPos + fontHeightpagetitle
            yPos = yPos + fontHeightpagetitle
            e.Graphics.DrawString(Me.Title, pagetextfont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos = yPos + fontHeightpagetitle
            yPos = yPos + fontHeight
            ' The filter line shows whatever txtCaptionText currently holds.
            e.Graphics.DrawString("Warehouse Transaction History - filter: " & txtCaptionText.Text, sfontcourier7, System.Drawing.Brushes.Black, xPos, yPos)
            yPos = yPos + fontHeightpagetitle

            Dim ptStartLine As Point = New Point(e.MarginBounds.Left, CInt(yPos))
            Dim ptEndLine As Point = New Point(e.MarginBounds.Right, CInt(yPos))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, ptStartLine, ptEndLine)
            yPos = yPos + fontHeight

            ' Figure out how many pixels each column can be (note:
            ' some couldn't take up the full space, but this is not
            ' dealt with in this example).
            For nCount = 0 To dgvHistory.Columns.Count - 1
                If dgvHistory.Columns(nCount).Visible Then
                    nColCount = nColCount + 1
                End If
            Next

            nColumnWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' nColCount starts at 0 and counts only visible grid columns; the width is split and
            ' rounded as in standard_PrintPage.
            nColumnWidth = nColumnWidth / nColCount

            ' Print the Column Headings
            'loop through columns and get name (columnname), 
            Dim strFormat = New StringFormat()
            ' Unlike standard_PrintPage, headings go into column rectangles with ellipsis
            ' trimming, so long header text is cut at the column width.
            strFormat.Trimming = StringTrimming.EllipsisCharacter
            For nCount = 0 To dgvHistory.Columns.Count - 1

                If dgvHistory.Columns(nCount).Visible Then

                    Dim rectf As RectangleF = New RectangleF(xPos, yPos, nColumnWidth, fontHeight)
                    e.Graphics.DrawString(dgvHistory.Columns(nCount).HeaderText.ToString, sfontcourier7, System.Drawing.Brushes.Black, rectf, strFormat)
                    xPos = xPos + nColumnWidth
                End If

            Next
            yPos = yPos + fontHeightpagetitle
            xPos = e.MarginBounds.Left


            ' Print each line of the file by passing the appropriate substrings to
            ' DrawString
            Dim nNumberOfLinesPerPage As Single
            nNumberOfLinesPerPage = CInt((e.MarginBounds.Bottom - 25 - yPos) / (fontHeight + fontHeight))

            Dim nCount2 As Integer = 0

            While nCount2 < nNumberOfLinesPerPage
                If lp = dgvHistory.Rows.Count Then Exit While
                'loop through columns and get value for row,

                For nCount = 0 To dgvHistory.Columns.Count - 1
                    If dgvHistory.Columns(nCount).Visible Then
                        Dim rectf As RectangleF = New RectangleF(xPos, yPos, nColumnWidth, fontHeight)
                        If nCount < dgvHistory.Columns.Count - 1 Then strFormat.Trimming = StringTrimming.EllipsisCharacter _
                            Else strFormat.Trimming = StringTrimming.None
                        ' DateTime cells are re-parsed from their formatted text and printed as a
                        ' short date, dropping any time the grid shows; the parse relies on that
                        ' text being readable as a date in the current culture. Empty formatted
                        ' dates take the plain branch and print blank.
                        If dgvHistory.Rows(lp).Cells(nCount).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvHistory.Rows(lp).Cells(nCount).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvHistory.Rows(lp).Cells(nCount).FormattedValue.ToString).ToShortDateString, sfontcourier7, System.Drawing.Brushes.Black, rectf, strFormat)
                        Else
                            e.Graphics.DrawString(dgvHistory.Rows(lp).Cells(nCount).FormattedValue.ToString, sfontcourier7, System.Drawing.Brushes.Black, rectf, strFormat)
                        End If

                        xPos = xPos + nColumnWidth
                    End If

                Next
                yPos = yPos + fontHeight
                yPos = yPos + fontHeight
                xPos = e.MarginBounds.Left

                nCount2 = nCount2 + 1
                lp = lp + 1

            End While


            ' Same continuation rule as the standard print: remaining grid rows request another
            ' page.
            If lp < dgvHistory.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            Dim ptStartLine2 As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim ptEndLine2 As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, ptStartLine2, ptEndLine2)
            pc = pc + 1

            Dim s As String
            s = ""
            ' The footer repeats the standard print's customer, time and user line with wider
            ' spacing before the date.
            If cmbSearchIndex.SelectedIndex >= 0 Then s = dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer").ToString
            e.Graphics.DrawString("Page: " & pc.ToString, sfontcourier7, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(s & "          Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, _
                                  sfontcourier7, System.Drawing.Brushes.Black, _
                                  e.MarginBounds.Left _
                                  , e.MarginBounds.Bottom)
            strFormat.Dispose()
            pagetitlefont.Dispose()
            pagetextfont.Dispose()
            sfontcourier7.Dispose()

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub


#End Region

#End Region

#Region "Excel export"

    ''' <summary>
    ''' Excel button handler; all export logic lives in stdexcel.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        stdexcel()
    End Sub
    Private Sub stdexcel()
        ' SelectedItem is cast to TabItem, so the selected item must be a TabItem. Its Name picks
        ' the data: the warehouse status tab exports dtStatus, the history tab exports the grid's
        ' source, and any other tab exports nothing.
        Dim tab As TabItem = TabControl1.SelectedItem
        If tab.Name.ToString = "TabPageWarehouseStatus" Then
            Dim xlsprint As New ExcelPrintData
            xlsprint.CopyToExcel(dtStatus, "")
        ElseIf tab.Name.ToString = "TabPageHistory" Then
            Dim xlsprint As New ExcelPrintData
            ' DataSource is the grid's bound object, so CopyToExcel gets the underlying data
            ' rather than the displayed cells and their formatting.
            xlsprint.CopyToExcel(dgvHistory.DataSource, "")
        End If
    End Sub

#End Region
End Class
