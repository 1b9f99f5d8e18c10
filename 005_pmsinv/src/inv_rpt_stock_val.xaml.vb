' Shows a stock valuation report in a WinForms DataGridView, fetched from a remote report service,
' and lets the user print or export it to Excel. On load, the saved valuation method setting picks
' a radio button. The selected tab's name then chooses a grouping ("None", "Type" or "Material"),
' which is sent with a lower-case method name to the remote Valuation call, and the result
' replaces the grid's data source. Radio clicks and tab changes run the same loadpage path, but
' tab changes do nothing until the lf flag is set. Printing pages through the grid rows using the
' lp row cursor and the pc page counter, and both are reset before each print job.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Controls
Imports System.Windows.Forms

Imports SharedFunctions

Partial Public Class inv_rpt_stock_val
    Inherits System.Windows.Controls.Page
    Dim locationURI2 As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Set only through the write-only UserS property and passed as the last argument of every
    ''' Valuation call; it stays Nothing if the property is never assigned.
    ''' </summary>
    Dim m_UserS As String
    Dim Per As New Permissions
    Dim valMethod As String
    ''' <summary>
    ''' Index of the next grid row to print; it persists across PrintPage calls so each page
    ''' continues where the previous one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Running page number for the footer, reset to 0 with lp before each print job.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Stays 0 until Page_Loaded has styled the grid and set the radio buttons; while it is 0,
    ''' TabControl1_SelectionChanged returns without loading.
    ''' </summary>
    Dim lf As Integer
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Public Sub New()

        ' This call is required by Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call if needed.

    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()

        Try
            dgvIndex_Style()
            ' The setting must match "FIFO", "LIFO" or "AVG" exactly; any other value leaves every
            ' radio unchecked, and loadpage then sends an empty method string.
            If My.Settings.ValMethod = "FIFO" Then RadioFifo.IsChecked = True
            If My.Settings.ValMethod = "LIFO" Then RadioLifo.IsChecked = True
            If My.Settings.ValMethod = "AVG" Then RadioAverageCosts.IsChecked = True
            ' Set before the first load so that later tab changes reload the grid; Page_Loaded
            ' itself loads the current tab directly.
            lf = 1
            ' If no tab is selected, tbc is Nothing, and reading its Name throws into the handler
            ' below.
            Dim tbc As TabItem = TabControl1.SelectedItem
            loadpage(tbc.Name.ToString)

        Catch ex As Exception
            Dim msg As String = Title & " ,  Error - unable to load form.  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try


    End Sub

    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim msg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim adminLog As New frmAdmin

        ' Shows the admin dialog modally; nothing is done with its result, and the form is
        ' disposed whichever button closes it.
        If adminLog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

        End If
        adminLog.Dispose()

    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' Returns to the previous page in the navigation history when there is one; otherwise
            ' it navigates to the home page.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                Dim NavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                NavigationService.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()

    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim about As New frmAbout
        about.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try

            Dim NavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' The manual address comes straight from settings; a relative or malformed value makes
            ' the Uri constructor throw, which is reported below.
            NavigationService.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Same close behaviour as mnuClose_Click: go back if possible, else go to
            ' HomePage.xaml.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                Dim NavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                NavigationService.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim objPD As New pmsPrintFunctions.ExcelPrintData
        ' Exports whatever is currently bound to the grid, so it matches the last tab and method
        ' that loaded.
        objPD.CopyToExcel(dgv1.DataSource, "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub

    ''' <summary>
    ''' Builds a landscape print job named after the page title. lp and pc are reset only when the
    ''' user confirms the dialog, just before Print, which raises PrintPage once per page for as
    ''' long as HasMorePages stays True.
    ''' </summary>
    Private Sub printGrid()
        Dim prnStockCount As New PrintDocument
        prnStockCount.DefaultPageSettings.Landscape = True
        Dim tbc As TabItem = TabControl1.SelectedItem
        prnStockCount.DocumentName = Me.Title
        AddHandler prnStockCount.PrintPage, AddressOf printDoc_PrintPage

        Dim PrintDlg As New System.Windows.Forms.PrintDialog
        PrintDlg.Document = prnStockCount
        Dim printRes As System.Windows.Forms.DialogResult

        printRes = PrintDlg.ShowDialog()
        'Do we print
        If printRes = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            prnStockCount.Print()
        End If


    End Sub

    ''' <summary>
    ''' Draws one page: account name, the selected tab's header, a rule, column headers, then as
    ''' many rows as fit, then a footer rule with the page number, print time and user name. Any
    ''' failure is logged, and the page ends at that point.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            Dim myFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim prnFont As New System.Drawing.Font("Arial", 10)
            Dim prnSmFont As New System.Drawing.Font("Arial", 7)

            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top
            Dim colWidth As Integer
            Dim i As Integer
            Dim smLinesPerPage As Single
            Dim count As Integer
            Dim sfmt As StringFormat

            Dim smHeight As Single = prnSmFont.GetHeight(e.Graphics)
            Dim myHeight As Single = prnFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, myFont, Brushes.Black, x, y)
            y += myHeight
            y += myHeight

            Dim tbc As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(tbc.Header.ToString, prnFont, Brushes.Black, x, y)
            y += myHeight
            y += smHeight

            'columns??

            Dim point1 As New Point(e.MarginBounds.Left, y)
            Dim point2 As New Point(e.MarginBounds.Right, y)
            e.Graphics.DrawLine(Pens.Black, point1, point2)
            y += smHeight

            colWidth = (e.MarginBounds.Right - e.MarginBounds.Left)
            ' Division binds before the subtraction, so a 900-unit margin width with 6 columns
            ' gives 900/6 - 1 = 149. With no columns, the division gives infinity and the
            ' conversion to Integer throws.
            colWidth = colWidth / dgv1.Columns.Count - 1


            For i = 0 To dgv1.Columns.Count - 1
                e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, prnSmFont, Brushes.Black, x, y)
                x = x + colWidth

            Next

            'data???
            y += myHeight
            x = e.MarginBounds.Left

            sfmt = New StringFormat()
            ' Each printed row advances y by two small-font heights, so the space left above a
            ' point 25 units over the bottom margin is divided by twice smHeight. For example, 500
            ' units with smHeight 11 gives 500/22 ≈ 22.7, which CInt rounds to 23 rows.
            smLinesPerPage = CInt((e.MarginBounds.Bottom - 25 - y) / (smHeight + smHeight))
            count = 0

            Do While count < smLinesPerPage

                ' lp carries over between pages, so this stops both at the end of the data and at
                ' the end of a page that holds the last rows.
                If lp = dgv1.Rows.Count Then Exit Do
                For i = 0 To dgv1.Columns.Count - 1

                    Dim r As RectangleF = New RectangleF(x, y, colWidth, smHeight)

                    ' Every column except the last is cut off with an ellipsis at its rectangle's
                    ' width, and the last column's text is drawn untrimmed.
                    If i < dgv1.Columns.Count - 1 Then
                        sfmt.Trimming = StringTrimming.EllipsisCharacter
                    Else
                        sfmt.Trimming = StringTrimming.None
                    End If

                    ' Cells are read as row lp, column i, so the printed column order follows the
                    ' grid's column collection.
                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, prnSmFont, Brushes.Black, r, sfmt)
                    x = x + colWidth

                Next

                y += smHeight

                y += smHeight
                x = e.MarginBounds.Left

                count += 1
                lp = lp + 1

            Loop

            'more pages???
            If lp < dgv1.Rows.Count Then
                ' True makes the PrintDocument call this handler again for another page, which
                ' starts at the unchanged lp.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'footers.
            Dim point3 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim point4 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, point3, point4)
            ' Incremented before drawing, so the first page reads "Page: 1".
            pc = pc + 1

            e.Graphics.DrawString("Page: " & pc.ToString, prnSmFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            ' The footer text sits on the bottom margin line, below the rule drawn 15 units above
            ' it.
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, prnSmFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sfmt.Dispose()
            myFont.Dispose()
            prnFont.Dispose()
            prnSmFont.Dispose()

        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub

    Private Sub dgvIndex_Style()

        With dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False    'to remove the empty first row.
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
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
    ''' Maps the tab name to the grouping argument: TabPageAvailStock to "None", TabPageItemType to
    ''' "Type" and TabPageMaterial to "Material". Any other tab name loads nothing. The method is
    ''' taken from the radios in the order LIFO, FIFO, average, and is empty if none is checked. The
    ''' wait cursor is shown around the load.
    ''' </summary>
    Private Sub loadpage(ByVal tabname As String)
        Dim m As String = ""

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Select Case tabname
            Case "TabPageAvailStock"

                If RadioLifo.IsChecked Then
                    m = "lifo"
                ElseIf RadioFifo.IsChecked Then
                    m = "fifo"
                ElseIf RadioAverageCosts.IsChecked Then
                    m = "avg"
                End If
                loadStockValuationSummaryByItemtypeClass(m, "None")

            Case "TabPageItemType"

                If RadioLifo.IsChecked Then
                    m = "lifo"
                ElseIf RadioFifo.IsChecked Then
                    m = "fifo"
                ElseIf RadioAverageCosts.IsChecked Then
                    m = "avg"
                End If
                loadStockValuationSummaryByItemtypeClass(m, "Type")

            Case "TabPageMaterial"

                If RadioLifo.IsChecked Then
                    m = "lifo"
                ElseIf RadioFifo.IsChecked Then
                    m = "fifo"
                ElseIf RadioAverageCosts.IsChecked Then
                    m = "avg"
                End If
                loadStockValuationSummaryByItemtypeClass(m, "Material")

        End Select
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub


    ''' <summary>
    ''' Each method radio reloads the currently selected tab with the newly checked method.
    ''' </summary>
    Private Sub RadioLifo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tbc As TabItem = TabControl1.SelectedItem
        loadpage(tbc.Name.ToString)
    End Sub

    Private Sub RadioFifo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tbc As TabItem = TabControl1.SelectedItem
        loadpage(tbc.Name.ToString)
    End Sub

    Private Sub RadioAverageCosts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tbc As TabItem = TabControl1.SelectedItem
        loadpage(tbc.Name.ToString)
    End Sub

    ''' <summary>
    ''' Gets a fresh remote proxy on every call and binds the Copy of the Valuation result, with the
    ''' grouping, method, UserID setting and m_UserS as arguments. The caption changes only on
    ''' success, so a failure leaves the previous grid and caption in place.
    ''' </summary>
    Private Sub loadStockValuationSummaryByItemtypeClass(ByVal method As String, ByVal TypeClassBM As String)
        Try

            Dim RepServ As rem_gen.IinvReports = Activator.GetObject(GetType(rem_gen.IinvReports), locationURI2)
            dgv1.DataSource = RepServ.Valuation(TypeClassBM, method, My.Settings.UserID, m_UserS).Copy

            lblCaptionText.Text = "Items Stock Valuation - method " & method
        Catch ex As Exception
            Dim msg As String = "InventoryStockReports ,  Error - unable to load Stock Valuation - method   " & method & "sort by " & TypeClassBM
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the newly selected tab with the current method, once Page_Loaded has set lf.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        Dim tbc As TabItem = TabControl1.SelectedItem
        loadpage(tbc.Name.ToString)
    End Sub
End Class
