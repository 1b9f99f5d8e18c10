''' <summary>
''' Dialog that loads a work order's sub-assembly raw material requirements from a remote planning
''' service and shows them in a grid. The user can copy the grid's table to the clipboard or Excel,
''' or print it. Before the form is shown, the caller must set m_ItemNumber, m_OrderQty, m_TotalDesc
''' and UserS, because Load reads them. Printing keeps its state in the fields dt, lp and pc:
''' cmdPrint_Click fills dt, printGrid resets lp and pc, and printDoc_PrintPage advances them page
''' by page.
''' </summary>
Public Class frmOperationsCentreSubAssyDialog
    Inherits System.Windows.Forms.Form
    Private m_UserID As Integer
    Private m_UserS As String
    Public m_ItemNumber As String
    Public m_OrderQty As String
    Public m_Description As String
    Public m_TotalDesc As String
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            Me.m_UserID = Value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            Me.m_UserS = Value
        End Set
    End Property

    Private Sub frmOperationsCentreSubAssyDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen. The "/" yields a Double that is rounded into the
        ' Integer property, so a 1920-wide screen and a 600-wide form give a Left of 660.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        loadSubAssemblyItemsStatus()
    End Sub

    Private Sub loadSubAssemblyItemsStatus()
        Try
            dgSubAssemblyItems.CaptionText = "JobNo: " & Me.m_TotalDesc
            ' Activator.GetObject only creates a proxy; any connection failure surfaces on the
            ' first remote call below, which is still inside this Try.
            Dim uP As rem_gen.IplanningUpdates = CType(Activator.GetObject(GetType( _
            rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)
            ' CInt throws if m_OrderQty is not numeric; the Catch then logs the error and the grid
            ' stays unbound. The UserID passed comes from settings, alongside m_UserS.
            dgSubAssemblyItems.DataSource = uP.loadWorkOrderSubAssembly(Me.m_ItemNumber, CInt(Me.m_OrderQty), My.Settings.UserID, m_UserS)
            ' CurrentRowIndex is -1 when the bound table has no rows, so an empty result turns the
            ' caption red and appends the notice.
            If dgSubAssemblyItems.CurrentRowIndex < 0 Then
                dgSubAssemblyItems.CaptionForeColor = Color.DarkRed
                dgSubAssemblyItems.CaptionText = "JobNo: " & Me.m_TotalDesc & ":     No raw material requirements"
            End If

        Catch ex As Exception
            Dim errLog As String = Me.Text & " , Error  - unable to load work order subassembly details.  - " & " "
            ErrorMsgWrite.WriteMsg(errLog, ex.Message, True)
        End Try

    End Sub
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim copyClipB As New pmsPrintFunctions.CopyToClipBoard
        ' Passing True to SetDataObject keeps the copied data on the clipboard after the
        ' application exits.
        Windows.Forms.Clipboard.SetDataObject(copyClipB.CopyToClipBoard(CType(dgSubAssemblyItems.DataSource, DataTable)), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim copyExcel As New pmsPrintFunctions.ExcelPrintData
        copyExcel.CopyToExcel(CType(dgSubAssemblyItems.DataSource, DataTable), "")
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        ' dt is shared with printDoc_PrintPage, so it is taken from the grid just before printing.
        dt = CType(dgSubAssemblyItems.DataSource, DataTable)
        ' Printing needs at least one row; otherwise nothing is printed and no dialog appears.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub
    Private Sub printGrid()
        Dim printD As New System.Drawing.Printing.PrintDocument
        printD.DefaultPageSettings.Landscape = False
        printD.DocumentName = "Raw Materials"
        ' The handler is attached to a fresh PrintDocument on each call, so repeated prints never
        ' stack handlers.
        AddHandler printD.PrintPage, AddressOf printDoc_PrintPage
        Dim printDlg As New Windows.Forms.PrintDialog
        printDlg.Document = printD
        Dim result As DialogResult = printDlg.ShowDialog()
        If result = DialogResult.OK Then
            ' lp and pc persist between print jobs. Without this reset, a second print would start
            ' past the last row and continue the page count.
            lp = 0
            pc = 0
            printD.Print()
        End If
    End Sub
    Dim dt As New DataTable
    ''' <summary>
    ''' lp is the index of the next DataTable row to print across pages; pc is the number of pages
    ''' printed so far.
    ''' </summary>
    Dim lp, pc As Integer
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Try
            Using fontM As New System.Drawing.Font("Times New Roman", 14, FontStyle.Bold), _
            font As New System.Drawing.Font("Arial", 10), _
            sFont As New System.Drawing.Font("Arial", 7)
            Dim leftM As Single = e.MarginBounds.Left
            Dim topM As Single = e.MarginBounds.Top
            ' The 7pt font's height sets the row pitch; each data row advances two lineHeights.
            Dim lineHeight As Single = sFont.GetHeight(e.Graphics)
            Dim rfontHeight As Single = font.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fontM, Brushes.Black, leftM, topM)
            topM += rfontHeight
            topM += lineHeight
            e.Graphics.DrawString("Production Raw Material Requirements", font, Brushes.Black, leftM, topM)
            topM += rfontHeight
            topM += lineHeight
            e.Graphics.DrawString(dgSubAssemblyItems.CaptionText & "    Date: " & Now.ToShortDateString, sFont, Brushes.Black, leftM, topM)
            topM += rfontHeight

            Dim p1 As New Point(e.MarginBounds.Left, topM)
            Dim P2 As New Point(e.MarginBounds.Right, topM)
            e.Graphics.DrawLine(Pens.Black, p1, P2)

            topM += lineHeight
            ' The base column width is one sixth of the printable width. With a width of 650,
            ' CInt(108.33) gives 108, and the six columns then use 108+108+138+158+75+108 = 695.
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = CInt(colWidth / 6)
            Dim column As DataColumn
            ' Only these six named columns are printed, in the DataTable's column order; any other
            ' column is skipped. The width added here for each column must match the rectangle
            ' widths used for the data rows below, or the headings will not line up.
            For Each column In dt.Columns
                If column.ColumnName.ToString = "Category" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, sFont, Brushes.Black, leftM, topM)
                    leftM += colWidth
                ElseIf column.ColumnName.ToString = "RawMaterial" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, sFont, Brushes.Black, leftM, topM)
                    leftM += colWidth
                ElseIf column.ColumnName.ToString = "ItemNumber" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, sFont, Brushes.Black, leftM, topM)
                    leftM += colWidth + 30
                ElseIf column.ColumnName.ToString = "ItemDescription" Then
                    e.Graphics.DrawString("Description", sFont, Brushes.Black, leftM, topM)
                    leftM += colWidth + 50
                ElseIf column.ColumnName.ToString = "Qty" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, sFont, Brushes.Black, leftM, topM)
                    leftM += 75
                ElseIf column.ColumnName.ToString = "TotalQty" Then
                    e.Graphics.DrawString(column.ColumnName.ToString, sFont, Brushes.Black, leftM, topM)
                    leftM += colWidth
                End If

            Next

            topM += rfontHeight
            leftM = e.MarginBounds.Left
            ' Counts how many double-height rows fit between the current position and 25 units
            ' above the bottom margin. With a bottom of 1050, topM of 200 and lineHeight of 11,
            ' (825)/22 = 37.5, which CInt rounds to 38.
            Dim linesPerP As Single = CInt((e.MarginBounds.Bottom - 25 - topM) / (lineHeight + lineHeight))
            Dim lineCnt As Integer = 0
            Using strFormat As New StringFormat()
            While lineCnt < linesPerP
                ' Stops the page early once every row has been printed, since lp carries over from
                ' earlier pages.
                If lp = dt.Rows.Count Then Exit While
                Dim i As Integer
                For i = 0 To dt.Columns.Count - 1
                    ' Every column but the last is clipped with an ellipsis, so long text stays
                    ' inside its rectangle; the last column is left untrimmed.
                    If i < dt.Columns.Count - 1 Then
                        strFormat.Trimming = StringTrimming.EllipsisCharacter
                    Else
                        strFormat.Trimming = StringTrimming.None
                    End If
                    ' Each cell is drawn into a rectangle whose width matches the heading offset
                    ' for that column, and leftM moves by the same amount.
                    If dt.Columns(i).ColumnName.ToString = "Category" Then
                        Dim cdb As New System.Drawing.RectangleF(leftM, topM, colWidth, lineHeight)
                        e.Graphics.DrawString(dt.Rows(lp)(i), sFont, Brushes.Black, cdb, strFormat)
                        leftM += cdb.Width
                    ElseIf dt.Columns(i).ColumnName.ToString = "RawMaterial" Then
                        Dim cdb2 As New System.Drawing.RectangleF(leftM, topM, colWidth, lineHeight)
                        e.Graphics.DrawString(dt.Rows(lp)(i), sFont, Brushes.Black, cdb2, strFormat)
                        leftM += cdb2.Width
                    ElseIf dt.Columns(i).ColumnName.ToString = "ItemNumber" Then
                        Dim cdb3 As New System.Drawing.RectangleF(leftM, topM, colWidth + 30, lineHeight)
                        e.Graphics.DrawString(dt.Rows(lp)(i), sFont, Brushes.Black, cdb3, strFormat)
                        leftM += cdb3.Width
                    ElseIf dt.Columns(i).ColumnName.ToString = "ItemDescription" Then
                        Dim cdb4 As New System.Drawing.RectangleF(leftM, topM, colWidth + 50, lineHeight)
                        e.Graphics.DrawString(dt.Rows(lp)(i), sFont, Brushes.Black, cdb4, strFormat)
                        leftM += cdb4.Width
                    ElseIf dt.Columns(i).ColumnName.ToString = "Qty" Then
                        Dim cdb6 As New System.Drawing.RectangleF(leftM, topM, 75, lineHeight)
                        e.Graphics.DrawString(dt.Rows(lp)(i).ToString, sFont, Brushes.Black, cdb6, strFormat)
                        leftM += 75
                    ElseIf dt.Columns(i).ColumnName.ToString = "TotalQty" Then
                        Dim cdb5 As New System.Drawing.RectangleF(leftM, topM, colWidth, lineHeight)
                        e.Graphics.DrawString(dt.Rows(lp)(i).ToString, sFont, Brushes.Black, cdb5, strFormat)
                        leftM += colWidth
                    End If

                Next
                topM += lineHeight
                topM += lineHeight
                leftM = e.MarginBounds.Left
                lineCnt += 1
                lp += 1
            End While
            End Using
            ' Setting HasMorePages raises PrintPage again, which redraws the whole header block
            ' and resumes at row lp.
            If lp < dt.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule, page number and printed-by line sit at or just above the bottom
            ' margin edge, below the area the row loop fills.
            Dim p7 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim P8 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p7, P8)
            ' pc is incremented before it is drawn, so the first page reads "Page: 1".
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, sFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & CStr(Now) & "  Printed by: " & My.Settings.UserName, sFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            End Using
        Catch ex As Exception
            ' An exception here is logged and ends the current page's drawing; HasMorePages keeps
            ' whatever value it had at that point.
            Dim errLog As String = Me.Text & " , Error  - unable to print raw material requirements  "
            ErrorMsgWrite.WriteMsg(errLog, ex.Message, True)
        End Try
    End Sub
End Class
