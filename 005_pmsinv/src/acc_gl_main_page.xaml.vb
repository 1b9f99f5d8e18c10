' Shows general-ledger transactions or sent documents for one day or one whole month in a WinForms
' grid hosted on a WPF page, loading the rows from a remoting server. The user can also print
' them, copy them to Excel or open one account's transactions. Page_Loaded styles the grid, sets
' the lf flag and loads the selected tab. After that, the date picker, the previous/next buttons,
' the month checkbox and tab changes all go through loadPage. loadPage builds the date range,
' calls the remote service, binds the result and formats date columns, then readDataset writes the
' caption and blanks zero sums. Printing shares the lp and pc counters across PrintPage events, so
' setdgv1_Print must reset them before each job.
Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Windows.Controls
Imports rem_gen
Imports SharedFunctions
Imports pmsPrintFunctions
Imports System.Drawing.Printing
Imports System.Windows.Documents

Public Class acc_gl_main_page

    ''' <summary>
    ''' Session value passed with every remote call in loadPage and handed on to
    ''' GeneralLedgerWindow; it can only be set from outside, presumably by whoever navigates here.
    ''' </summary>
    Dim m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    '-- use the following to load data with remoting
    Dim locationURI As String = (My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr")
    ''' <summary>
    ''' Load flag: it starts at 0 and only Page_Loaded sets it to 1. loadPage and every reload
    ''' handler return at once while it is 0, so events raised while the page is still being built
    ''' cause no remote call before the grid is styled.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print; it persists between PrintPage events so each page
    ''' continues where the previous one stopped.
    ''' </summary>
    Dim lp As Integer 'for printing purposes
    ''' <summary>
    ''' Page counter, increased once per printed page and drawn in the footer.
    ''' </summary>
    Dim pc As Integer 'page counter
    ''' <summary>
    ''' gridStyle must run before lf is set to 1, and lf must be 1 before loadPage, because loadPage
    ''' does nothing while lf is 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        lf = 1
        Dim tb As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tb.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try
            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            ' A non-empty company name is shown normally; an empty one switches the label to red
            ' with a warning text.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim myTitle As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The admin dialog's result is not used; the form is only shown modally and then disposed.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frm As New frmAdmin
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back in navigation history when possible, otherwise navigates to the home page;
    ''' btnOK_Click follows the same path.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim nav As System.Windows.Navigation.NavigationService
                nav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim hlp As New frmHelpDLG
        hlp.Show()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAbout As New frmAbout
        frmAbout.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's navigation service to the absolute manualURL from settings; a
    ''' malformed or unreachable URL ends in the catch block and is reported.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As System.Windows.Navigation.NavigationService
            nav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim myTitle As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim nav As System.Windows.Navigation.NavigationService
                nav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim myTitle As String = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Printing only starts when at least one printer is installed, so the print dialog never
        ' opens without one.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0 Then
            stdprint()
        Else
            MsgBox("No installed printers found", , Me.Title)
        End If
    End Sub
    Private Sub stdprint()
        setdgv1_Print()
    End Sub
    ''' <summary>
    ''' Sets up a portrait PrintDocument whose pages are drawn by dgv1_Print.
    ''' </summary>
    Private Sub setdgv1_Print()
        Dim pd As New PrintDocument()
        pd.DefaultPageSettings.Landscape = False
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf Me.dgv1_Print
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog
        PrintDialog1.Document = pd
        Dim dr As System.Windows.Forms.DialogResult = PrintDialog1.ShowDialog()
        If dr = System.Windows.Forms.DialogResult.OK Then
            ' Reset only when the user confirms, so each job starts at grid row 0 and page 1
            ' instead of continuing from an earlier job.
            lp = 0 'initialize print lines counter
            pc = 0 'initialize page count
            pd.Print()
        End If
    End Sub


    ''' <summary>
    ''' Runs once per printed page. It draws the company name, title and caption filter, a rule and
    ''' the visible column headers. It then prints as many rows as fit, starting at lp, and ends
    ''' with a footer. All fonts and the format are disposed at the end of each page.
    ''' </summary>
    Private Sub dgv1_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim perColumn, noColumns, counter, rc As Integer
            Dim textFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim captionFont As New System.Drawing.Font("Arial", 10)
            Dim smFont As New System.Drawing.Font("Arial", 7)
            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim sh, sw As Single
            sh = smFont.GetHeight(e.Graphics)
            sw = captionFont.GetHeight(e.Graphics)
            'draw company name
            e.Graphics.DrawString(My.Settings.AccountName, textFont, System.Drawing.Brushes.Black, xPos, yPos)
            ' The caption font height serves as the standard line advance; the small-font height
            ' gives half-line gaps.
            yPos += sw
            yPos += sw
            e.Graphics.DrawString("General Ledger Tranactions", captionFont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += sw
            yPos += sh 'give some space
            e.Graphics.DrawString("filter: " & txtCaptionText.Text, smFont, System.Drawing.Brushes.Black, xPos, yPos)
            yPos += sw
            'print line
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, yPos)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            yPos += sh
            ' Counts visible columns so the margin width can be split evenly. For example, a
            ' 650-unit margin width with 5 visible columns gives each column 130 units.
            For counter = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(counter).Visible Then
                    noColumns += 1
                End If
            Next
            perColumn = e.MarginBounds.Right - e.MarginBounds.Left
            ' The division yields a Double that is rounded into the Integer. With no visible
            ' columns, the conversion throws and the catch block reports the error.
            perColumn = perColumn / noColumns
            'draw column headers
            Dim sf As New System.Drawing.StringFormat
            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            Dim r1 As System.Drawing.RectangleF
            For counter = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(counter).Visible Then
                    r1 = New System.Drawing.RectangleF(xPos, yPos, perColumn, sh)
                    e.Graphics.DrawString(dgv1.Columns(counter).HeaderText.ToString, smFont, System.Drawing.Brushes.Black, r1, sf)
                    xPos += r1.Width
                End If
            Next
            yPos = yPos + sw
            xPos = e.MarginBounds.Left
            ' noColumns is reused here as the number of rows that fit. It is the height left
            ' between yPos and 25 units above the bottom margin, divided by two small-font lines
            ' per row. For example, 600 units left with a line height of 10 gives 30 rows.
            noColumns = (((e.MarginBounds.Bottom - 25) - yPos) / (sh + sh))
            'draw grid data
            Dim r2 As System.Drawing.RectangleF
            For rc = 0 To noColumns - 1
                ' Stops early once every grid row has been printed, so the last page may hold
                ' fewer rows.
                If lp = dgv1.Rows.Count Then
                    Exit For
                Else
                    For counter = 0 To dgv1.Columns.Count - 1
                        If dgv1.Columns(counter).Visible Then
                            r2 = New System.Drawing.RectangleF(xPos, yPos, perColumn, sh)
                            ' Every column but the grid's last one is cut with an ellipsis when
                            ' too wide; this index test counts hidden columns as well.
                            If counter < dgv1.Columns.Count - 1 Then
                                sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                            Else
                                sf.Trimming = System.Drawing.StringTrimming.None
                            End If
                            ' Date cells are re-parsed from their displayed text and printed as
                            ' short dates; empty date cells take the plain branch and print as
                            ' shown.
                            If dgv1.Rows(lp).Cells(counter).ValueType.ToString = "System.DateTime" AndAlso dgv1.Rows(lp).Cells(counter).FormattedValue.ToString <> "" Then
                                e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(counter).FormattedValue.ToString).ToShortDateString, smFont, System.Drawing.Brushes.Black, r2, sf)
                            Else
                                e.Graphics.DrawString(dgv1.Rows(lp).Cells(counter).FormattedValue.ToString, smFont, System.Drawing.Brushes.Black, r2, sf)
                            End If
                            xPos += r2.Width
                        End If
                    Next
                    yPos += sh
                    yPos += sh
                    xPos = e.MarginBounds.Left
                    lp += 1
                End If
            Next
            ' Setting HasMorePages makes PrintDocument raise PrintPage again, and the next call
            ' resumes at lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ''print second line
            Dim sp1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim sp2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, sp1, sp2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, smFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, smFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            textFont.Dispose()
            captionFont.Dispose()
            smFont.Dispose()
            sf.Dispose()
        Catch ex As Exception
            Dim myTitle As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Casts the bound data source to a DataTable and hands it to ExcelPrintData with an empty
    ''' second argument.
    ''' </summary>
    Private Sub stdexcel()
        Dim p As New ExcelPrintData
        Dim tb As System.Data.DataTable
        tb = CType(dgv1.DataSource, System.Data.DataTable)
        p.CopyToExcel(tb, "")
    End Sub
    Private Sub gridStyle()
        With dgv1
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With
    End Sub
    ''' <summary>
    ''' Any date change reloads the selected tab, including changes made by the previous/next
    ''' buttons.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        If lf = 0 Then
            Exit Sub
        Else
            Dim tb As TabItem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(tb.Name.ToString)
        End If
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Assigning the value raises ValueChanged, which performs the reload; these buttons never
        ' call loadPage themselves.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub
    ''' <summary>
    ''' Toggling the checkbox switches between single-day and whole-month ranges and reloads at
    ''' once.
    ''' </summary>
    Private Sub ChkMonth_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        Else
            Dim tb As TabItem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(tb.Name.ToString)
            e.Handled = True
        End If
    End Sub
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        Else
            Dim tb As TabItem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(tb.Name.ToString)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid for the given tab over the current date range. Its last step, readDataset,
    ''' reads the new rows.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then
            Exit Sub
        End If
        ' The cursor is restored after the Try block, so it returns to normal even when loading
        ' fails.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
        Dim i As Integer
        Dim sDate, eDate As DateTime
        ' A single day runs from 00:00:00 to 23:59:59. A whole month uses DaysInMonth for the last
        ' day, so a 30-day month spans the 1st at 00:00:00 to the 30th at 23:59:59.
        If ChkMonth.IsChecked = False Then
            sDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            eDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
        Else
            Dim y As Integer = wfdateTimePicker.Value.Year
            Dim m As Integer = wfdateTimePicker.Value.Month
            Dim d As Integer = DateTime.DaysInMonth(y, m)
            sDate = New DateTime(y, m, 1, 0, 0, 0)
            eDate = New DateTime(y, m, d, 23, 59, 59)
        End If
        dgv1.Columns.Clear()
        ' Activator.GetObject creates a proxy to the server object at locationURI. The first table
        ' of the returned DataSet is bound to the grid.
        If tabName = "TabPageGeneralLedger" Then
            '--Use the Remoting Client Class Object
            'now use rem_gen to call a service
            Dim myObj As Iaccounts_rpt = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            Dim glData As New glExtTransactionsdata
            glData.fromDate = sDate
            glData.tillDate = eDate
            dgv1.DataSource = myObj.glStatus(glData, My.Settings.UserID, m_UserS).Tables(0)
        ElseIf tabName = "TabPageDocuments" Then
            ' The documents tab uses the same proxy pattern with a different interface. After
            ' binding, the result must contain a column named "Date", which is then hidden.
            Dim myObj As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
            Dim glData As New glExtTransactionsdata
            glData.fromDate = sDate
            glData.tillDate = eDate
            glData.intEntity2 = 7
            dgv1.DataSource = myObj.loadDocsSent(glData, My.Settings.UserID, m_UserS) 'load docs sent
            dgv1.Columns("Date").Visible = False
        End If

        ' Every DateTime column is shown in the short date format "d".
        For i = 0 To dgv1.Columns.Count - 1
            If dgv1.Columns(i).ValueType.ToString = "System.DateTime" Then
                dgv1.Columns(i).DefaultCellStyle.Format = "d"
            End If
        Next

        ' Runs after binding, so the caption's row count and the zero blanking act on the new
        ' data.
        readDataset()
        Catch ex As Exception
            Dim myTitle As String = Me.Title + " , Error - unable to load transactions "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Builds the caption from the long date, or from the month name and year in month mode, plus
    ''' the row count. The printout repeats this caption as its filter line.
    ''' </summary>
    Private Sub readDataset()
        Dim tb As TabItem = CType(TabControl1.SelectedItem, TabItem)
        Dim r As Integer
        Try
            If ChkMonth.IsChecked = False Then
                txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString & "   Transactions: " & dgv1.Rows.Count.ToString
            Else
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) & " " & wfdateTimePicker.Value.Year.ToString & "   Transactions: " & dgv1.Rows.Count.ToString
            End If
            ' On the ledger tab, debit or credit cells whose value equals "0" or "0.00" are
            ' emptied, so each row shows only its non-zero side.
            If tb.Name = "TabPageGeneralLedger" Then
                For r = 0 To dgv1.Rows.Count - 1
                    If dgv1.Rows(r).Cells("Sum Cr").Value = "0" Then
                        dgv1.Rows(r).Cells("Sum Cr").Value = ""
                    End If
                    If dgv1.Rows(r).Cells("Sum Dr").Value = "0" Then
                        dgv1.Rows(r).Cells("Sum Dr").Value = ""
                    End If
                    If dgv1.Rows(r).Cells("Sum Cr").Value = "0.00" Then
                        dgv1.Rows(r).Cells("Sum Cr").Value = ""
                    End If
                    If dgv1.Rows(r).Cells("Sum Dr").Value = "0.00" Then
                        dgv1.Rows(r).Cells("Sum Dr").Value = ""
                    End If
                Next
            End If
        Catch ex As Exception
            ' The error title includes the current tab's header to show which view failed.
            Dim myTitle As String = Me.Title + " , Error - Unable to read transactions - " + tb.Header
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
            Exit Sub
        End Try
    End Sub
    Private Sub btnViewAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        viewAccountTrans()
    End Sub
    Private Sub dgv1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.DoubleClick
        viewAccountTrans()
    End Sub
    ''' <summary>
    ''' Needs a selected row and does nothing on the documents tab. On the ledger tab it opens
    ''' GeneralLedgerWindow modally for the first selected row's account.
    ''' </summary>
    Private Sub viewAccountTrans()
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim tb As TabItem = CType(TabControl1.SelectedItem, TabItem)
            If tb.Name = "TabPageGeneralLedger" Then
                ' Create an instance of the form
                Dim myFrmgl As New GeneralLedgerWindow
                'Assign the parameters:
                myFrmgl.UserS = m_UserS
                ' The grid must have "AccountID" and "Account" columns. Any failure here is
                ' reported below.
                myFrmgl.m_AccountID = dgv1.SelectedRows(0).Cells("AccountID").Value()
                myFrmgl.m_AccountName = dgv1.SelectedRows(0).Cells("Account").Value()
                myFrmgl.ShowDialog()
                ' The dialog's result is not acted on.
                If myFrmgl.DialogResult = True Then
                End If
            End If
        Catch ex As Exception
            Dim myTitle As String = Me.Title + " , Error - unable to open account transactions "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Marks Backspace as handled so it goes no further, for example to the navigation host's back
    ''' command.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Unloading calls saveIndexes, whose body is empty.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    Private Sub saveIndexes()

    End Sub

End Class
