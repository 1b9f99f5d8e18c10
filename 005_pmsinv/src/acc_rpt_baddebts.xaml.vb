' Shows a monthly bad-debts report in a hosted WinForms grid and lets the user step between
' months, export the grid to Excel and print it across several pages. Page_Loaded styles the grid,
' sets the lf gate and calls loadPage. loadPage turns the picker's month into a first-to-last-day
' range, asks the remote Iaccounts_rpt service at locationURI for rows, binds the first table to
' dgv1, then calls readDataset to write the count and total into txtCaptionText. Printing keeps
' its place in the lp and pc fields, which printGrid resets before each print so that every
' PrintPage call continues from the previous page.
Imports System.Drawing
Imports System.Windows.Forms
Imports rem_gen
Imports rems = System.Drawing.Printing
Imports SharedFunctions
Imports pmsPrintFunctions
Partial Public Class acc_rpt_baddebts
    Inherits System.Windows.Controls.Page

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Fields so that each PrintPage call resumes at the first row not yet printed; printGrid sets
    ''' it back to 0.
    ''' </summary>
    Private lp As Integer     'printing rows count
    ''' <summary>
    ''' Shown in each page footer; it is incremented once per PrintPage call and reset in printGrid.
    ''' </summary>
    Private pc As Integer     'printing page count 
    ''' <summary>
    ''' Filled only through the write-only UserS property and passed to rptBD as its third argument.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Load gate: while it is 0, loadPage and the picker's ValueChanged handler do nothing, so
    ''' picker changes made before Page_Loaded never reach the service.
    ''' </summary>
    Private lf As Integer
    Private currSymbol As String = My.Settings.CurrencySymbol

    ''' <summary>
    ''' Must be set before the page loads for the value to reach the first query, since Page_Loaded
    ''' calls loadPage right away.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The grid is styled before any data is bound, and lf is raised before loadPage because
    ''' loadPage returns at once while lf is 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()

        lf = 1

        loadPage()
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            WriteMsg(Me.Title & "  Error - unable to apply settngs  ", ex.Message, True)
            Exit Sub
        End Try
    End Sub
#Region "menu"
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As New frmAdmin()
        Dim result As System.Windows.Forms.DialogResult = dlg.ShowDialog()
        If (result = System.Windows.Forms.DialogResult.OK) Then
        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Goes back in the navigation history when possible, otherwise navigates to HomePage.xaml;
    ''' btnOK_Click does the same.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
#Disable Warning BC42016 ' Conversion from 'Boolean' to 'Object' is implicit.
            If NavigationService.CanGoBack Then
#Enable Warning BC42016 ' Conversion from 'Boolean' to 'Object' is implicit.
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = _
   System.Windows.Navigation.NavigationService.GetNavigationService(Me)

                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
            Exit Sub
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newWin As New frmAbout
        newWin.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's navigation service to the absolute manualURL setting; a malformed or
    ''' missing URL is reported through WriteMsg instead of thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As System.Windows.Navigation.NavigationService = _
              System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), _
     UriKind.Absolute, True)
        Catch ex As Exception
            WriteMsg(Me.Title & " , Error  - unable to load help file url ", ex.Message, True)
            Exit Sub
        End Try

    End Sub
#End Region

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
#Disable Warning BC42016 ' Conversion from 'Boolean' to 'Object' is implicit.
            If NavigationService.CanGoBack Then
#Enable Warning BC42016 ' Conversion from 'Boolean' to 'Object' is implicit.
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = _
   System.Windows.Navigation.NavigationService.GetNavigationService(Me)

                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Hands the DataTable bound in loadPage to ExcelPrintData, so the export holds the rows of the
    ''' month currently shown.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ep As New ExcelPrintData()
        ep.CopyToExcel(dgv1.DataSource, "")

    End Sub

#Region "print"
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()

    End Sub
    ''' <summary>
    ''' Counters are reset only when the user confirms the dialog, so a cancelled dialog prints
    ''' nothing and changes no state.
    ''' </summary>
    Private Sub printGrid()
        Dim pd As New System.Drawing.Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Me.Title

        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim dialog1 As System.Windows.Forms.PrintDialog = New System.Windows.Forms.PrintDialog()
        dialog1.Document = pd

        Dim result As System.Windows.Forms.DialogResult = dialog1.ShowDialog()
        If (result = System.Windows.Forms.DialogResult.OK) Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub

    ''' <summary>
    ''' Raised once per page by PrintDocument: draws the account name, title, the caption as a
    ''' filter line and the column headers, then as many rows as fit, then the footer, and sets
    ''' HasMorePages from lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            ' declare printing variables
            Dim colWidth As Integer         ' column width based on number of columns
            Dim colCount As Integer         ' number of columns
            Dim cellHeight As Single        ' Printing cell height for Font ft7
            Dim dgHeight As Single          '  Printing cell height for Font ft10
            Dim numLinesPerPage As Single   'number of lines that fit on a page
            'set up the print fonts
            Using ft11 As New Font("Times New Roman", 14, FontStyle.Bold), _
                ft10 As New Font("Arial", 10), _
                ft7 As New Font("Arial", 7)

            'set up x and y coordinates for start printing point
            Dim printX As Single = e.MarginBounds.Left
            Dim printY As Single = e.MarginBounds.Top

            'set up cell height and dg height
            cellHeight = ft7.GetHeight(e.Graphics)
            dgHeight = ft10.GetHeight(e.Graphics)

            'print the client name
            e.Graphics.DrawString(My.Settings.AccountName, ft11, Brushes.Black, printX, printY)
            printY += dgHeight
            printY += dgHeight

            '	  'print the main header 
            e.Graphics.DrawString(Me.Title, ft10, Brushes.Black, printX, printY)
            printY += dgHeight
            printY += cellHeight

            'print the filter
            e.Graphics.DrawString("filter:  " & txtCaptionText.Text, _
             ft7, Brushes.Black, printX, printY)
            printY += dgHeight
            '	  'draw line under header
            ' line coordinates iX and iY for Left and Right
            Dim iX As New Point(e.MarginBounds.Left, printY)
            Dim iY As New Point(e.MarginBounds.Right, printY)
            'draw the line
            e.Graphics.DrawLine(System.Drawing.Pens.Black, iX, iY)
            printY += cellHeight

            'count printing columns
            Dim r As Integer
            ' Only visible columns are counted, and only they are drawn below, so hidden grid
            ' columns take no page width.
            For r = 0 To dgv1.Columns.Count - 1
                'only select visible columns
                If (dgv1.Columns(r).Visible = True) Then
                    colCount += 1 ' Number of printable columns
                End If
            Next
            'calculate printing column width
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' The margin width is shared equally among visible columns, and the result of "/" is
            ' rounded back to Integer: a 1000-unit width over 3 columns gives 333. With no visible
            ' columns the division gives infinity, the conversion throws and the Catch reports it.
            colWidth = colWidth / colCount

            'print the headers 
            Dim colPrintX As Single
            Using sf As New StringFormat()

            ' Header text longer than its column is cut and ends with an ellipsis.
            sf.Trimming = StringTrimming.EllipsisCharacter
            For c = 0 To dgv1.Columns.Count - 1
                If (dgv1.Columns(c).Visible = True) Then    'only select visible columns
                    Dim rectangle As New RectangleF(printX, printY, colWidth, _
                     cellHeight)
                    e.Graphics.DrawString(dgv1.Columns(c).HeaderText.ToString(), _
                     ft7, _
                     Brushes.Black, _
                     rectangle, _
                     sf)
                    printX += rectangle.Width
                End If
            Next
            printY += dgHeight

            'reset the X couordinate to leftmost point
            printX = e.MarginBounds.Left

            'calculate and save the number of lines that fits on a page
            numLinesPerPage = CInt((e.MarginBounds.Bottom - 25 - printY) / (cellHeight + cellHeight))

            ' numLinesPerPage, set just above, divides the space left above a 25-unit footer band
            ' by two cell heights, because each row moves down by two cellHeights; for example 500
            ' units and a cellHeight of 11 give 500/22 = 22.7, which CInt rounds to 23.
            Dim lineNumber As Integer = 0
            Do While lineNumber < numLinesPerPage
                ' lp can reach Rows.Count in the middle of a page; since AllowUserToAddRows is
                ' False, no empty new-row entry is counted.
                If lp = dgv1.Rows.Count Then   ' check whether we are finished with the datagridview rows 
                    Exit Do
                End If
                For j = 0 To dgv1.Columns.Count - 1
                    If (dgv1.Columns(j).Visible = True) Then    'only select visible columns
                        'Print the cells of the datagridview columns
                        Dim rectangle As New RectangleF(printX, printY, _
                         colWidth, cellHeight)
                        ' Trimming is turned off only for the column with the highest index, even
                        ' when that column is hidden; all other columns keep the ellipsis.
                        If j < dgv1.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = StringTrimming.None
                        End If
                        ' Date cells are parsed back from their formatted text with the current
                        ' culture and drawn as a short date; a date cell with empty text falls
                        ' through to the plain branch.
                        If dgv1.Rows(lp).Cells(j).ValueType.ToString = "System.DateTime" AndAlso dgv1.Rows(lp).Cells(j).FormattedValue.ToString <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(j).FormattedValue.ToString).ToShortDateString(), _
                              ft7, _
                              Brushes.Black, _
                              rectangle, _
                              sf)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(j).FormattedValue.ToString, _
                           ft7, _
                           Brushes.Black, _
                           rectangle, _
                           sf)
                        End If

                        printX += rectangle.Width
                    End If
                Next
                ' The two steps match the two cellHeights per row used in the numLinesPerPage
                ' calculation.
                printY += cellHeight
                printY += cellHeight

                'reset the X couordinate to leftmost point
                printX = e.MarginBounds.Left

                'increment the lineNumber
                lineNumber += 1
                lp += 1            '	 printed rows
            Loop

            ' Setting HasMorePages to True makes PrintDocument raise PrintPage again, and the next
            ' call starts at the row stored in lp.
            If lp < dgv1.Rows.Count Then   ' check whether we are finished with the datagridview rows 
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            '	  ' line coordinates jX and jY for Left and Right
            Dim jX As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim jY As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            'draw the line
            e.Graphics.DrawLine(System.Drawing.Pens.Black, jX, jY)
            pc += 1   'increment page count

            e.Graphics.DrawString("Page: " & pc.ToString, ft7, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, ft7, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            End Using
            End Using
        Catch ex As Exception
            WriteMsg(Me.Title & " , Error  - unable to print transactions  ", ex.Message, True)
            Exit Sub
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Columns are generated from whatever table loadPage binds, and the grid is read-only with
    ''' whole-row selection, so it only displays data.
    ''' </summary>
    Private Sub gridStyle()
        With dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter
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
    ''' Reloads the report for the newly chosen month, except while lf is still 0.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        If lf = 0 Then
            Exit Sub
        Else
            loadPage()
        End If

    End Sub

    ''' <summary>
    ''' AddMonths keeps the day in range (the 31st becomes the last day of a shorter month), and
    ''' only the month and year are used; setting Value raises ValueChanged, which reloads the data.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(+1)

    End Sub
    ''' <summary>
    ''' The wait cursor is restored after both success and failure, because the Catch does not leave
    ''' the method.
    ''' </summary>
    Private Sub loadPage()
        If lf = 0 Then
            Exit Sub
        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim daysCount As Integer
            Dim monthSD As DateTime
            Dim reps As Iaccounts_rpt
            Dim year1, month1 As Integer
            Dim ac As New glExtTransactionsdata
            Dim monthED As DateTime

            Try

                year1 = wfdateTimePicker.Value.Year
                month1 = wfdateTimePicker.Value.Month
                ' In February of a leap year DaysInMonth returns 29, so the range runs from the
                ' 1st at 00:00:00 to the 29th at 23:59:59.
                daysCount = DateTime.DaysInMonth(year1, month1)
                monthSD = New DateTime(year1, month1, 1, 0, 0, 0)

                monthED = New DateTime(year1, month1, daysCount, 23, 59, 59)
                ' Activator.GetObject only builds a remoting proxy; the server is first contacted
                ' when rptBD is called.
                reps = CType(Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), _
            locationURI), Iaccounts_rpt)

                ac.fromDate = monthSD
                ac.tillDate = monthED

                ' Only the first table of the returned DataSet is shown; readDataset needs it to
                ' contain BadDebt and ConversionRate columns.
                dgv1.DataSource = reps.rptBD(ac, My.Settings.UserID, m_UserS).Tables(0)
                readDataset(month1, year1)

            Catch ex As Exception
                WriteMsg(Me.Title & " , Error - Unable to load transactions", ex.Message, True)
            End Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        End If
    End Sub
    ''' <summary>
    ''' mm and yy come from the picker and are used only for the caption text.
    ''' </summary>
    Private Sub readDataset(ByVal mm As Integer, ByVal yy As Integer)
        Dim r As Integer
        Dim bdTotal As Decimal

        Try
            For r = 0 To dgv1.Rows.Count - 1
                ' Each bad-debt amount is divided by its own conversion rate before it is added,
                ' for example 150 at a rate of 1.5 adds 100; an exception in this loop leaves the
                ' previous caption text in place.
                bdTotal += dgv1.Rows(r).Cells("BadDebt").Value / dgv1.Rows(r).Cells("ConversionRate").Value
            Next
            ' The caption reads like "March 2024   Bad Debts: 3   Total: $ 1,234.50" and is also
            ' printed as the filter line at the top of each page.
            txtCaptionText.Text = glPeriods.returnMonthName(mm) & " " & yy.ToString & "   Bad Debts: " & dgv1.Rows.Count.ToString & _
                       "   Total: " & My.Settings.CurrencySymbol & " " & bdTotal.ToString("N2")
        Catch ex As Exception
            WriteMsg(Me.Title & " , Error - Unable to read transactions", ex.Message, True)
            Exit Sub
        End Try
    End Sub

End Class
