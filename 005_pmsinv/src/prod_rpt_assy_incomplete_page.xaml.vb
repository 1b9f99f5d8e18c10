' Loads a customer back-order table from a remote service into a read-only grid, and lets the user
' filter it by build or buy, copy it to Excel or print it as a multi-page landscape report.
' Page_Loaded styles the grid, sets lf to 1 and then loads the data. The loader and the filter
' handler both exit while lf is 0, so filter changes made before the page has loaded do nothing.
' dtIndex keeps the full table that filters are built from, while printing and export read
' whatever dgv1 currently shows. Printing carries its row position and page count in lp and pc
' across PrintPage calls.
Imports rem_gen
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Navigation
Partial Public Class prod_rpt_assy_incomplete_page
    ''' <summary>
    ''' Set only through the write-only UserS property and passed as the second argument of the
    ''' back-order query, so it must be assigned before the page loads for the query to receive it.
    ''' </summary>
    Dim m_UserS As String
    WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString _
                          & "://" & My.Settings.ConnectServer.ToString & _
                            ":" & My.Settings.ConnectPort.ToString() & "/SrvMgr"
    ''' <summary>
    ''' Stays 0 until Page_Loaded sets it to 1. loadBackOrders and cmbFilter_SelectionChanged exit
    ''' while it is 0.
    ''' </summary>
    Dim lf As Integer = 0
    ''' <summary>
    ''' lp is the index of the next grid row to print and survives between PrintPage calls. pc
    ''' counts the pages printed so far. Both are reset in AssemblyStatus before each job.
    ''' </summary>
    Dim lp, pc As Integer

    ''' <summary>
    ''' Holds the full loaded table. Every filter branch builds its view from this table, never from
    ''' the grid.
    ''' </summary>
    Dim dtIndex As New DataTable

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Page Level"
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Styling runs before loading so that AutoGenerateColumns is already true when the
        ' DataSource is set. lf is raised just before the load because loadBackOrders exits while
        ' it is 0.
        statBarSettings()
        gridStyle()
        lf = 1
        loadBackOrders()
    End Sub

    Private Sub statBarSettings()
        '  this sub sets the status bar to 
        'display user information 
        Try
            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            ' The string comparison is true for any non-empty account name. An empty name takes
            ' the red warning branch instead.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim title As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(title, ex.Message, True)
        End Try
    End Sub
#End Region

#Region "mnu"
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim adminform As New frmAdmin
        ' The dialog result is not acted on, and the form is disposed either way.
        If adminform.ShowDialog() = Forms.DialogResult.OK Then

        End If
        adminform.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page in the navigation history when there is one, otherwise
            ' goes to the home page.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim msg As New frmAbout
        msg.Show()
    End Sub
#End Region

#Region "buttons"
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
            ' New Uri(string) rejects a relative string, so manualURL must be an absolute URL. A
            ' failure is caught and logged below.
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim title As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(title, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim title As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(title, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dc As pmsPrintFunctions.ExcelPrintData = New pmsPrintFunctions.ExcelPrintData
        Dim dt As DataTable = New DataTable
        ' Builds a string-typed copy of the grid with one column per grid column, named by column
        ' Name. Cells whose Value is Nothing become DBNull through the If coalesce.
        For Each col As Forms.DataGridViewColumn In dgv1.Columns
            dt.Columns.Add(col.Name, GetType(String))
        Next

        For i As Integer = 0 To dgv1.Rows.Count - 1
            Dim r As DataRow = dt.NewRow
            For j As Integer = 0 To dgv1.Columns.Count - 1
                r(j) = If(dgv1.Rows.Item(i).Cells(j).Value, DBNull.Value)
            Next
            dt.Rows.Add(r)
        Next
        dc.CopyToExcel(dt, "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        AssemblyStatus()

    End Sub
    Private Sub AssemblyStatus()
        Dim pd As New System.Drawing.Printing.PrintDocument
        ' A new PrintDocument is made on each call, so exactly one PrintPage handler is attached
        ' to it.
        pd.DefaultPageSettings.Landscape = True

        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf assyS_PrintPage
        Dim ppd As New Forms.PrintDialog
        ppd.Document = pd
        Dim result As Forms.DialogResult
        result = ppd.ShowDialog()
        If result = Forms.DialogResult.OK Then
            ' The counters are reset only when the user confirms, so each job starts at row 0 and
            ' page 1.
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub

    ''' <summary>
    ''' PrintDocument calls this once per page. It draws the header block, a rule and the column
    ''' headers, then as many rows as fit starting at lp, then the footer. It keeps HasMorePages set
    ''' while rows remain.
    ''' </summary>
    Private Sub assyS_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        'prints report with repeating headers
        Try
            Dim fontTitle As New System.Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold)
            Dim fontRegular As New System.Drawing.Font("Arial", 10)
            Dim fontSmall As New System.Drawing.Font("Arial", 7)

            Dim permW As Single = e.MarginBounds.Left
            Dim permHeight As Single = e.MarginBounds.Top

            Dim MrH As Single = fontSmall.GetHeight(e.Graphics)  'line height
            Dim MrHRegular As Single = fontRegular.GetHeight(e.Graphics)
            Dim colW As Integer

            e.Graphics.DrawString(My.Settings.AccountName, fontTitle, _
                             Brushes.Black, permW, permHeight)
            ' Two regular-line advances leave a blank line below the company name.
            permHeight += MrHRegular
            permHeight += MrHRegular
            e.Graphics.DrawString(Me.Title, fontRegular, Brushes.Black, permW, permHeight)
            permHeight += MrHRegular

            permHeight += MrH


            e.Graphics.DrawString("filter: " & cmbFilter.Text, fontSmall, Brushes.Black, permW, permHeight)
            permHeight += MrHRegular


            'print line at top of grid
            Dim TP1 As New Drawing.Point(e.MarginBounds.Left, permHeight)
            Dim TP2 As New Drawing.Point(e.MarginBounds.Right, permHeight)
            e.Graphics.DrawLine(Pens.Black, TP1, TP2)
            permHeight += MrH

            'print headers for grid
            colW = e.MarginBounds.Right - e.MarginBounds.Left
            ' Division runs before the subtraction, and assigning to an Integer rounds the result.
            ' For example, a width of 1000 with 7 columns gives 1000/7 - 1 = 141.86, stored as
            ' 142.
            colW = colW / dgv1.Columns.Count - 1
            For i As Integer = 0 To dgv1.Columns.Count - 1
                'print column headers
                e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, fontSmall, Brushes.Black, permW, permHeight)


                permW += colW
            Next
            permHeight += MrHRegular
            permW = e.MarginBounds.Left
            Dim s As New StringFormat

            'calculate maximum number of lines per page (rows)
            Dim maxLineCount As Single
            ' Each printed row uses two small-font line heights, and 25 units above the bottom
            ' margin are kept clear for the footer. For example, Bottom 750, permHeight 200 and
            ' MrH 11 give 525/22 = 23.86, which CInt makes 24 rows.
            maxLineCount = CInt((e.MarginBounds.Bottom - 25 - permHeight) / (MrH + MrH))

            'print detail lines
            Dim LineCount As Integer = 0
            While LineCount < maxLineCount
                ' On the last page this leaves the loop once every grid row has been printed. lp
                ' keeps its value for the next call.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                For i As Integer = 0 To dgv1.Columns.Count - 1
                    Dim r1 As New RectangleF(permW, permHeight, colW, MrH)
                    ' Every column except the last is cut off with an ellipsis when it does not
                    ' fit its rectangle. The last column is left untrimmed.
                    If i < dgv1.Columns.Count - 1 Then
                        s.Trimming = StringTrimming.EllipsisCharacter
                    Else
                        s.Trimming = StringTrimming.None
                    End If
                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, fontSmall, Brushes.Black, r1, s)
                    permW += colW
                Next
                permHeight += MrH
                permHeight += MrH
                permW = e.MarginBounds.Left
                LineCount += 1
                lp += 1
            End While

            'If more lines exist, print another page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'print bottom page line           
            Dim p1 As New Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)

            ' The footer rule sits 15 units above the bottom margin. The page number and print
            ' details are drawn at the margin itself, below the rule.
            Dim p2 As New Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p1, p2)

            ' Incremented once per page, so pages are numbered 1, 2, 3 and so on.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, fontSmall, Brushes.Black, (e.MarginBounds.Right - 50), e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " & CStr(Now()) & "  Printed by: " & _
                         My.Settings.UserName, fontSmall, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            s.Dispose()
            fontTitle.Dispose()
            fontRegular.Dispose()
            fontSmall.Dispose()
        Catch ex As Exception
            Dim title As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(title, ex.Message, True)
        End Try
    End Sub
#End Region

#Region "grid"
    Private Sub gridStyle()


        dgv1.SelectionMode = Forms.DataGridViewSelectionMode.FullRowSelect
        ' With the new-row placeholder turned off, Rows.Count equals the number of data rows.
        ' Printing and the caption both rely on that count.
        dgv1.AllowUserToAddRows = False
        dgv1.ScrollBars = Forms.ScrollBars.Both
        dgv1.AllowUserToDeleteRows = False
        dgv1.RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
        dgv1.AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
        dgv1.AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
        dgv1.BackgroundColor = System.Drawing.SystemColors.Window
        dgv1.BorderStyle = Forms.BorderStyle.None
        dgv1.ForeColor = Drawing.Color.Black

        dgv1.DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
        dgv1.DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue


        ' Columns are generated from whatever DataSource is assigned, so the filtered tables and
        ' views get their columns automatically.
        dgv1.AutoGenerateColumns = True
        dgv1.AutoSizeColumnsMode = Forms.DataGridViewAutoSizeColumnsMode.Fill
        dgv1.ReadOnly = True

        dgv1.RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
        dgv1.RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
        dgv1.RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

        dgv1.ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
        dgv1.ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

    End Sub

    Private Sub loadBackOrders()
        If lf = 0 Then Exit Sub
        Try
            System.Windows.Forms.Cursor.Current = Forms.Cursors.WaitCursor
            ' Activator.GetObject returns a remoting proxy for IreportsPlanning at locationURI.
            ' The remote call itself happens at the query below, and Copy keeps a local table.
            Dim d As IreportsPlanning = CType(Activator.GetObject(GetType(IreportsPlanning), locationURI), IreportsPlanning)

            dtIndex = d.ProductionReportCustomerBackOrder(My.Settings.UserID, m_UserS).Copy
            dgv1.DataSource = dtIndex

            System.Windows.Forms.Cursor.Current = Forms.Cursors.Default
            captionText()
        Catch ex As Exception
            Dim title As String = Me.Title & " , Error - Unable to load customer assembly back orders"
            ErrorMsgWrite.WriteMsg(title, ex.Message, True)
        End Try
    End Sub
    Private Sub captionText()

        ' Starts at -1 so that with no selection the caption reads "Row 0 of N". For example, a
        ' selected index of 4 among 20 rows gives "Row 5 of 20".
        Dim N As Integer = -1
        If dgv1.SelectedRows.Count > 0 Then
            N = dgv1.SelectedRows(0).Index
        End If

        lblCaptionText.Text = "Row " & CStr(N + 1) & " of " & dgv1.Rows.Count.ToString()
    End Sub


#End Region


    Private Sub cmbFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        filterByBuildBuy()
    End Sub
    Private Sub filterByBuildBuy()

        ' Clears the grid before rebinding. Index 0 shows everything, 1 shows Build and 2 shows
        ' Buy. Any other index, including -1 when nothing is selected, leaves the grid empty.
        dgv1.DataSource = Nothing
        If cmbFilter.SelectedIndex = 0 Then 'show all items
            dgv1.DataSource = dtIndex
        ElseIf cmbFilter.SelectedIndex = 1 Then 'build
            Dim dv As New DataView(dtIndex)
            ' The RowFilter expression needs a BuildBuy column in the loaded table.
            dv.RowFilter = "BuildBuy = 'Build'"
            dgv1.DataSource = dv.ToTable()

        ElseIf cmbFilter.SelectedIndex = 2 Then 'buy
            Dim dv As New DataView(dtIndex)
            dv.RowFilter = "BuildBuy = 'Buy'"
            ' Unlike the Build branch, which binds a ToTable copy, this binds the DataView itself
            ' over dtIndex.
            dgv1.DataSource = dv

        End If
        captionText()

    End Sub

    ''' <summary>
    ''' Refreshes the row caption whenever the grid is clicked, so it follows the selected row.
    ''' </summary>
    Private Sub dgOrders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        captionText()
    End Sub

End Class
