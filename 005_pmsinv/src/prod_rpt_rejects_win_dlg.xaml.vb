' Shows one month of production rejects in a grid hosted on this window, and lets the user step
' through months, switch to item-code totals, copy the grid to Excel or print it. loadMonthly is
' the single loading path: it turns the picker's month into a full-month date range, calls
' loadPeriodRJ on the remote reports service at locationURI, and binds the first returned table to
' dgv1. The Previous and Next buttons only move the picker, and its ValueChanged handler does the
' reload. Printing reads dgv1 one page at a time and keeps its row and page position in lp and pc
' between PrintPage calls.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms
Imports rem_gen
Partial Public Class prod_rpt_rejects_win_dlg
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc is the number of pages printed so far;
    ''' both persist across PrintPage calls and are reset in printGrid.
    ''' </summary>
    Dim lp, pc As Integer
    Dim m_UserS As String
    ''' <summary>
    ''' Load gate that starts at 0, so picker events raised before Page_Loaded sets it to 1 do not
    ''' start a remote load.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Passed unchanged as the last argument of loadPeriodRJ.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Centres the window on the primary screen using its designed Width and Height.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As EventArgs)

        statBarSettings()
        gridStyle()
        lf = 1
        ' Loads the month that the picker shows when the window opens, now that lf allows it.
        loadMonthly()
    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting DialogResult closes a window that was opened with ShowDialog.
        Me.DialogResult = True
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim q As New pmsPrintFunctions.ExcelPrintData
        ' The grid's source is the DataTable bound by the last successful loadMonthly.
        q.CopyToExcel(CType(dgv1.DataSource, DataTable), "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub
    Private Sub printGrid()
        Dim p1 As New Printing.PrintDocument

        p1.DefaultPageSettings.Landscape = False

        p1.DocumentName = Me.Title
        AddHandler p1.PrintPage, AddressOf printDoc_PrintPage

        Dim PrintDialog1 As New PrintDialog
        PrintDialog1.Document = p1

        Dim result As DialogResult = PrintDialog1.ShowDialog
        ' Any choice other than OK prints nothing.
        If result = System.Windows.Forms.DialogResult.OK Then
            ' Restarts pagination at the first row and page 1, because values left over from an
            ' earlier print would skip rows.
            lp = 0
            pc = 0

            p1.Print()
        End If
    End Sub
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            Dim mFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim prnttFontEnc As New Font("Arial", 10)

            Dim prnFontEnc As New Font("Arial", 7)

            ' Header block: account name, window title, the month caption shown as the filter,
            ' then a rule across the margins.
            Dim x As Single = e.MarginBounds.Left

            Dim y As Single = e.MarginBounds.Top
            Dim fontHeightEnc As Single = prnFontEnc.GetHeight(e.Graphics)
            Dim prnFontEncHeight As Single = prnttFontEnc.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, mFont, Brushes.Black, x, y)
            y += prnFontEncHeight
            y += prnFontEncHeight
            e.Graphics.DrawString(Me.Title, prnttFontEnc, Brushes.Black, x, y)
            y += prnFontEncHeight
            y += fontHeightEnc
            e.Graphics.DrawString("filter: " + lblCaptionText.Text, prnFontEnc, Brushes.Black, x, y)
            y += prnFontEncHeight

            Dim fL As New Point(e.MarginBounds.Left, CInt(y))
            Dim fR As New Point(e.MarginBounds.Right, CInt(y))
            e.Graphics.DrawLine(Pens.Black, fL, fR) 'DRAW LINE
            y += fontHeightEnc

            Dim colwidth As Integer
            colwidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' This evaluates as (width / column count) - 1; for example, a 650-unit margin width
            ' with 5 columns gives 130 - 1 = 129 per column.
            colwidth = colwidth / dgv1.Columns.Count - 1

            For i As Integer = 0 To dgv1.Columns.Count - 1

                e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, prnFontEnc, Brushes.Black, x, y)

                x += colwidth
            Next
            y += prnFontEncHeight

            x = e.MarginBounds.Left
            Dim format As New StringFormat 'STRING LINE FROMATING

            Dim cnt As Single
            ' Each data row takes two small-font line heights, and 25 units are kept clear above
            ' the footer; for example, with a line height of 11 and y at 200 on a 1050 bottom
            ' margin, (1050 - 25 - 200) / 22 = 37.5, which CInt rounds to 38 rows.
            cnt = CInt((e.MarginBounds.Bottom - 25 - y) / (fontHeightEnc + fontHeightEnc)) ' 1 LINE

            Dim c As Integer = 0
            While (c < cnt)

                ' Stops early on the last page, once every grid row has been drawn.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                For i As Integer = 0 To dgv1.Columns.Count - 1

                    Dim rec As New RectangleF(x, y, colwidth, fontHeightEnc)
                    ' Cells are clipped to their column rectangle with an ellipsis, except in the
                    ' last column, where no trimming is applied.
                    If Not (i = dgv1.Columns.Count - 1) Then
                        format.Trimming = StringTrimming.EllipsisCharacter

                    Else
                        format.Trimming = StringTrimming.None
                    End If

                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, prnFontEnc, Brushes.Black, rec, format)

                    x += colwidth

                Next
                y += fontHeightEnc
                y += fontHeightEnc

                x = e.MarginBounds.Left

                c += 1
                lp += 1
            End While

            'PRINTED LAY OUT AND PAGE NUMBERING
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer line sits 15 units above the bottom margin, and the page number, print
            ' time and user name are drawn at the margin itself.
            Dim PrntL As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim PrntR As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, PrntL, PrntR) 'DRAW LINE

            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, prnFontEnc, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            'PRINT DATE HOR 
            e.Graphics.DrawString(" Date Printed: " + CStr(Now()) + "  Printed by: " + My.Settings.UserName, prnFontEnc, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            format.Dispose()
            mFont.Dispose()
            prnttFontEnc.Dispose()
            prnFontEnc.Dispose()


        Catch ex As Exception
            Dim msexp As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msexp, ex.Message, True)
        End Try
    End Sub
    Private Sub gridStyle()

        With dgv1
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

            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With

    End Sub
    
    ''' <summary>
    ''' Also fires when Previous or Next changes the value, so those buttons reload through here.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub

        loadMonthly()
    End Sub


    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' AddMonths clamps the day, so 31 March becomes 28 or 29 February; only the month and year
        ' are used afterwards.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(1)
    End Sub

    Private Sub chkItemCodeTotals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        loadMonthly()
    End Sub
    Private Sub loadMonthly()
        If lf = 0 Then Exit Sub
        Dim daysInM, currentMonth, currentYear As Integer

        currentYear = wfdateTimePicker.Value.Year
        currentMonth = wfdateTimePicker.Value.Month

        ' The end date uses the month's real length; for example, February 2024 gives 29, so the
        ' range is 1 Feb 00:00:00 to 29 Feb 23:59:59.
        daysInM = System.DateTime.DaysInMonth(currentYear, currentMonth)
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim iReport As rem_gen.IreportsPlanning
            ' Gets a proxy for the remote reports interface at locationURI; the service itself is
            ' reached only when a method is called on it.
            iReport = CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI), rem_gen.IreportsPlanning)

            Dim it As New rem_gen.glExtTransactionsdata
            it.fromDate = New DateTime(currentYear, currentMonth, 1, 0, 0, 0)
            it.tillDate = New DateTime(currentYear, currentMonth, daysInM, 23, 59, 59)

            ' Requests item-code totals with flag 1 only when the box is checked; both unchecked
            ' and indeterminate send 0.
            If chkItemCodeTotals.IsChecked = True Then
                it.intEntity2 = 1
            Else
                it.intEntity2 = 0
            End If

            dgv1.DataSource = iReport.loadPeriodRJ(it, My.Settings.UserID, m_UserS).Tables(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Dim msExcept As String = Me.Title + " , Error - Unable to load production discrepancies"
            ErrorMsgWrite.WriteMsg(msExcept, ex.Message, True)
            Exit Sub
        End Try
        ' Updated only after a successful load, because the catch block exits first; printGrid
        ' uses this caption as the filter line.
        lblCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(currentMonth) + " " + currentYear.ToString
    End Sub

End Class
