' Draws the inventory search results held in dtIndex onto printed pages as a PrintPage handler.
' Each call prints a title block, a ruled header row of up to eight named columns and as many
' detail rows as fit, then a page footer. The form-level row counter lp carries the position
' across calls, so each page resumes where the previous one stopped. HasMorePages is set from that
' counter so the print engine keeps calling the handler until every row has been drawn.
Option Strict Off

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices.Marshal

Partial Public Class frmInvSearch1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called once per page. Fonts are created on each call and disposed in the Finally block, so
    ''' nothing leaks when a page fails partway.
    ''' </summary>
    Private Sub searchResults_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim btf As Font = New Font("Times New Roman", 14, FontStyle.Bold)
        Dim bf As Font = New Font("Arial", 10)
        Dim sf As Font = New Font("Arial", 7)
        Try


            Dim xPos, yPos As Single
            Dim colWidth As Integer
            xPos = e.MarginBounds.Left
            yPos = e.MarginBounds.Top
            Dim lineHeight, rowHeight As Single
            ' The small font's height spaces the header and detail lines, and the body font's
            ' height spaces the title lines. For example, an 11-unit lineHeight gives 22 units per
            ' detail row.
            lineHeight = sf.GetHeight(e.Graphics)
            rowHeight = bf.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, btf, Brushes.Black, xPos, yPos)
            yPos += rowHeight
            yPos += lineHeight

            e.Graphics.DrawString("Search Results  ", bf, Brushes.Black, xPos, yPos)
            yPos += rowHeight
            yPos += lineHeight

            e.Graphics.DrawString(DataGrid1.CaptionText, bf, Brushes.Black, xPos, yPos)
            yPos += rowHeight

            ' The rule under the caption is drawn at the current yPos, so it sits directly below
            ' the caption text.
            Dim upperLeft As Point = New Point(e.MarginBounds.Left, yPos)
            Dim upperRight As Point = New Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, upperLeft, upperRight)


            yPos += lineHeight
            ' One eighth of the printable width, truncated to an integer. For a 650-unit margin,
            ' 650 / 8 = 81.25, which becomes 81. Most columns then add a fixed extra width, so
            ' Category takes 101 and Description takes 141.
            colWidth = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / 8)

            ' Headers follow dtIndex's own column order, not a fixed order. Columns whose names
            ' are not among the eight handled here print nothing and take no width. The offsets
            ' must match the detail loop below or the cells will not line up under their headers.
            For Each dc As DataColumn In dtIndex.Columns
                If dc.ColumnName.ToString = "Category" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += colWidth + 20
                ElseIf dc.ColumnName.ToString = "ItemNumber" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += colWidth + 10
                ElseIf dc.ColumnName.ToString = "Description" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += colWidth + 60
                ElseIf dc.ColumnName.ToString = "Description2" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += colWidth + 10
                ElseIf dc.ColumnName.ToString = "Material" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += colWidth
                ElseIf dc.ColumnName.ToString = "BillofMaterial" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += colWidth
                ElseIf dc.ColumnName.ToString = "BuildBuy" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += 75
                ElseIf dc.ColumnName.ToString = "Unit" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, sf, Brushes.Black, xPos, yPos)
                    xPos += 50

                End If
            Next

            yPos += rowHeight
            'Column header lines

            xPos = e.MarginBounds.Left

            ' Each detail row uses two lineHeights, so this is the number of rows that fit above a
            ' 25-unit footer gap. For example, Bottom 1050, yPos 200 and lineHeight 11 give 825 /
            ' 22 = 37.5, and CInt rounds this to 38 rows.
            Dim linesPerPage As Single = CInt(((e.MarginBounds.Bottom - 25) - yPos) / (lineHeight + lineHeight))

            Dim count As Integer = 0
            Do While count < linesPerPage
                '----------------
                'get detail line
                '----------------

                If lp = dtIndex.Rows.Count Then
                    ' Stops early on the last page. If dtIndex is empty, the page prints only
                    ' headers and a footer.
                    Exit Do
                End If

                ' Uses the same name tests and width steps as the header loop, so each cell lands
                ' under its header.
                For i As Integer = 0 To dtIndex.Columns.Count - 1
                    If dtIndex.Columns(i).ColumnName.ToString = "Category" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += colWidth + 20
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += colWidth + 10
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "Description" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += colWidth + 60
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "Description2" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += colWidth + 10
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "Material" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += colWidth
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "BillofMaterial" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += colWidth
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "BuildBuy" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += 75
                    ElseIf dtIndex.Columns(i).ColumnName.ToString = "Unit" Then
                        e.Graphics.DrawString(dtIndex.Rows(lp).Item(i).ToString, sf, Brushes.Black, xPos, yPos)
                        xPos += 50

                    End If

                Next

                ' Two lineHeights per row matches the divisor used for linesPerPage.
                yPos += lineHeight
                yPos += lineHeight
                xPos = e.MarginBounds.Left
                count += 1
                ' Advances the shared row position. Because lp is not local, the next call
                ' continues from the first row not yet printed.
                lp += 1

            Loop

            ' While rows remain, the print engine raises PrintPage again for another page.
            If lp < dtIndex.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'do footer
            Dim lowerLeft As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            ' The footer rule sits 15 units above the bottom margin, and the footer text prints at
            ' the margin line itself.
            Dim lowerRight As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, lowerLeft, lowerRight)
            ' The page count is kept at form level, so it increases across successive PrintPage
            ' calls.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, sf, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, sf, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)

        Catch ex As Exception
            ' Failures are reported through ErrorMsgWrite rather than raised to the print engine.
            Dim msg As String = Me.Text + " , Error  - unable to print assembly status note  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        Finally
            ' Runs whether or not drawing succeeded, releasing the three fonts created for this
            ' page.
            btf.Dispose()
            bf.Dispose()
            sf.Dispose()
        End Try
    End Sub

End Class
