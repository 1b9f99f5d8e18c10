' Shows the application's users in a Windows Forms grid hosted on this WPF page, and lets a type-2
' user add, update and remove users through a remote IUserMgt object; the grid can also be printed
' or exported. On load the page reads the saved search history, builds the grid columns, fetches
' the user table into dtIndex and binds it to the grid. Selecting a row fills the edit fields
' through setCaptionText. Each edit goes to the remote object first, and only after that call
' returns is the change copied into dtIndex and the grid. Search history is kept in a text file in
' the application directory and rewritten on unload. Printing keeps its place in the fields lp and
' pc across PrintPage calls.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports rem_gen
Imports System.IO
Imports System.Windows.Navigation
Imports System.Drawing.Printing
Imports System.Windows.Input
Imports SharedFunctions
Partial Public Class cmp_usermgt_page

    ''' <summary>
    ''' The user rows bound to dgv1. loadUserIndex replaces this table completely, and
    ''' setCaptionText and verifyMinAdministrator count rows from it.
    ''' </summary>
    Private dtIndex As New DataTable
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & _
        My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Passed unchanged as the last argument of every IUserMgt call. It must be set through UserS
    ''' before Page_Loaded, because the first loadUserIndex call already sends it.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' lf controls cmbSearchIndex_SelectionChanged: 0 ignores selections and 1 runs a search. It
    ''' keeps its default of 0 until the end of Page_Loaded. lp is the index of the next grid row to
    ''' print, and pc is the page counter; printGrid resets both.
    ''' </summary>
    Private lf, lp, pc As Integer

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. setdgvIndex_Style must run before loadUserIndex, because
    ''' AutoGenerateColumns is False and binding only fills the predefined columns. lf becomes 1
    ''' only after the history combo has been filled.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()

        ' The wait cursor stays until loadUserIndex sets it back to Default after a successful
        ' load.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        loadSearchHistory()
        setdgvIndex_Style()
        loadUserIndex()
        lf = 1
        setCaptionText()

    End Sub

    Private Sub statBarSettings()

        Try
            lblStatus.Foreground = Brushes.DarkBlue
            ' The role text comes from UserRole.Name, indexed by the logged-in user's numeric
            ' type.
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            ' A non-empty account name shows in dark blue. An empty one switches the label to red
            ' with a warning. Both branches show the database file name in the tooltip.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB


            End If


        Catch ex As Exception
            Dim ErrorString As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' The admin form is shown modally and disposed afterwards, whatever the dialog result.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myForm = New frmAdmin
        If myForm.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' Goes back through the navigation journal when there is an entry. Otherwise it navigates to
    ''' HomePage.xaml, so the page never ends up with nowhere to go.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navService As NavigationService = NavigationService.GetNavigationService(Me)
                navService.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shuts down the whole application, not just this page.
        Application.Current.Shutdown()

    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The About form opens modeless, so the page stays usable while it is shown.
        Dim myAbout As New frmAbout
        myAbout.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Navigates this page's navigation host to the manualURL setting. A value that cannot be
    ''' parsed as a Uri throws inside the Try, so the error is logged and the page stays where it
    ''' is.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navService As NavigationService = NavigationService.GetNavigationService(Me)
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim ErrorString As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Works the same way as mnuClose_Click: back if the journal allows it, otherwise to the home
    ''' page.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navService As NavigationService = NavigationService.GetNavigationService(Me)
                navService.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim ErrorString As String = Me.Title & " , Error  - unable to close company details "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Passes the grid's DataSource, which is dtIndex after loading, to ExcelPrintData with an
    ''' empty second argument.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim grdCSV As New pmsPrintFunctions.ExcelPrintData
        grdCSV.CopyToExcel(dgv1.DataSource, "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        printGrid()

    End Sub

    ''' <summary>
    ''' Sets up a landscape PrintDocument whose pages are drawn by printDoc_PrintPage. lp and pc are
    ''' reset only when the user confirms the dialog, and before Print, because every page continues
    ''' from lp.
    ''' </summary>
    Private Sub printGrid()
        Dim fDoc As New System.Drawing.Printing.PrintDocument
        fDoc.DefaultPageSettings.Landscape = True
        fDoc.DocumentName = Me.Title
        AddHandler fDoc.PrintPage, AddressOf Me.printDoc_PrintPage

        Dim fPD As New Windows.Forms.PrintDialog
        fPD.Document = fDoc

        Dim result As System.Windows.Forms.DialogResult = fPD.ShowDialog

        If result = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            fDoc.Print()
        End If

    End Sub

    ''' <summary>
    ''' PrintDocument calls this once per page. Each call draws the company and title header, the
    ''' visible column headings, and as many rows as fit starting at lp. It then sets HasMorePages
    ''' so the next call continues from the same lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            Dim rowH, colCount, i As Integer
            Dim printFontH As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim printFont As New System.Drawing.Font("Arial", 10)
            Dim tFont As New System.Drawing.Font("Arial", 7)
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            Dim rowHeightT As Single = tFont.GetHeight(e.Graphics)
            Dim rowHeightP As Single = printFont.GetHeight(e.Graphics)
            Dim cLeft As Integer

            e.Graphics.DrawString(My.Settings.AccountName, printFontH, System.Drawing.Brushes.Black, leftMargin, topMargin)
            ' Two regular-font lines of space separate the company name from the page title.
            topMargin += rowHeightP
            topMargin += rowHeightP

            e.Graphics.DrawString(Me.Title, printFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += rowHeightP
            topMargin += rowHeightT


            Dim TLeft As New System.Drawing.Point(e.MarginBounds.Left, topMargin)
            Dim Tright As New System.Drawing.Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, TLeft, Tright)
            topMargin += rowHeightT

            ' Counts only visible columns, so the hidden UserType and UserID columns get no share
            ' of the width. With the columns built in setdgvIndex_Style, seven columns are
            ' printed.
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    colCount += 1
                End If

            Next

            ' All visible columns get an equal width. For example, a margin width of 900 divided
            ' by 7 is 128.57, and assigning that to the Integer cLeft stores 129.
            cLeft = e.MarginBounds.Right - e.MarginBounds.Left
            cLeft = cLeft / colCount

            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, tFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
                    leftMargin += cLeft
                End If
            Next

            topMargin += rowHeightP
            leftMargin = e.MarginBounds.Left

            Dim stringFormat As New System.Drawing.StringFormat
            ' Each printed row uses two small-font line heights, so that is the divisor. For
            ' example, bottom 750, top 200 and rowHeightT 11 give (750 - 25 - 200) / 22 = 23.86,
            ' which CInt rounds to 24 rows. The 25 units keep room for the footer.
            Dim rowCount As Single = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (rowHeightT + rowHeightT))
            Dim rectF As System.Drawing.RectangleF

            rowH = 0

            While rowH < rowCount


                ' lp equal to the row count means every row has been printed, even if space is
                ' left on this page.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If

                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).Visible Then
                        rectF = New System.Drawing.RectangleF(leftMargin, topMargin, cLeft, rowHeightT)

                        ' Cells in any column other than the collection's last one get ellipsis
                        ' trimming when their text is wider than cLeft.
                        If i < dgv1.Columns.Count - 1 Then
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = System.Drawing.StringTrimming.None
                        End If

                        ' DateTime cells are parsed back from their formatted text and printed as
                        ' short dates. An empty formatted value takes the plain branch, so
                        ' Date.Parse never sees an empty string.
                        If dgv1.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, _
                                tFont, System.Drawing.Brushes.Black, rectF, stringFormat)

                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).FormattedValue.ToString, tFont, _
                                System.Drawing.Brushes.Black, rectF, stringFormat)
                        End If

                        leftMargin += cLeft

                    End If

                Next

                ' Advances two line heights per row, which matches the divisor used for rowCount.
                topMargin += rowHeightT
                topMargin += rowHeightT
                leftMargin = e.MarginBounds.Left

                rowH = rowH + 1
                lp = lp + 1

            End While

            ' HasMorePages = True makes PrintDocument raise PrintPage again, and the next page
            ' continues at the current lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin. The page number and the print
            ' date and user are drawn at the bottom margin line.
            Dim Bleft As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim BRight As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, Bleft, BRight)
            pc += 1

            e.Graphics.DrawString("Page: " & pc.ToString, tFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, tFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            printFontH.Dispose()
            printFont.Dispose()
            tFont.Dispose()
            stringFormat.Dispose()

        Catch ex As Exception
            Dim ErrorString As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads one history entry per line from a file named after the page's Name plus "index99.txt"
    ''' in the application directory. If the file is missing, the read error is logged and False is
    ''' returned; Page_Loaded does not check the result.
    ''' </summary>
    Private Function loadSearchHistory() As Boolean

        Try
            Dim strmR As StreamReader
            strmR = New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)

            While strmR.Peek <> -1
                cmbSearchIndex.Items.Add(strmR.ReadLine)
            End While

            strmR.Close()

        Catch ex As Exception
            Dim ErrorString As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, False)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Configures the grid as read-only and full-row-select, and adds nine columns bound by
    ''' DataPropertyName. Names are set only on columns that other methods look up through
    ''' Cells(name). In Fill mode the FillWeight values share the width in proportion among the
    ''' visible columns.
    ''' </summary>
    Private Sub setdgvIndex_Style()

        With dgv1
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .TopLeftHeaderCell.Value = "Index"
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows() = False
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
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

            ' The visible weights add up to 105+160+170+105+105+105+100 = 850. UserName therefore
            ' gets 105/850, about 12 percent of the grid width.
            Dim UserName As New System.Windows.Forms.DataGridViewTextBoxColumn
            With UserName
                .DataPropertyName = "UserName"
                .Name = "UserName"
                .HeaderText = "UserName"
                .FillWeight = 105
            End With
            .Columns.Add(UserName)

            Dim FirstName As New System.Windows.Forms.DataGridViewTextBoxColumn
            With FirstName
                .DataPropertyName = "FirstName"
                .Name = "FirstName"
                .HeaderText = "FirstName"
                .FillWeight = 160
            End With
            .Columns.Add(FirstName)

            Dim LastName As New System.Windows.Forms.DataGridViewTextBoxColumn
            With LastName
                .DataPropertyName = "LastName"
                .Name = "LastName"
                .HeaderText = "LastName"
                .FillWeight = 170
            End With
            .Columns.Add(LastName)

            Dim DateCreated As New System.Windows.Forms.DataGridViewTextBoxColumn
            With DateCreated
                .DataPropertyName = "DateCreated"
                .HeaderText = "Date Created"
                ' Format "d" shows only the short date part of the DateTime.
                .DefaultCellStyle.Format = "d"
                .FillWeight = 105
            End With
            .Columns.Add(DateCreated)

            Dim LastUpdated As New System.Windows.Forms.DataGridViewTextBoxColumn
            With LastUpdated
                .DataPropertyName = "LastUpdated"
                .HeaderText = "Last Updated"
                .DefaultCellStyle.Format = "d"
                .FillWeight = 105
            End With
            .Columns.Add(LastUpdated)

            Dim LastLogin As New System.Windows.Forms.DataGridViewTextBoxColumn
            With LastLogin
                .DataPropertyName = "LastLogin"
                .HeaderText = "Last Login"
                .FillWeight = 105
            End With
            .Columns.Add(LastLogin)

            ' Inside this method, the local variable UserRole hides the UserRole type used in
            ' statBarSettings and btnUserInsert_Click.
            Dim UserRole As New System.Windows.Forms.DataGridViewTextBoxColumn
            With UserRole
                .DataPropertyName = "UserRole"
                .Name = "UserRole"
                .HeaderText = "UserRole"
                .FillWeight = 100
            End With
            .Columns.Add(UserRole)

            ' UserType and UserID are hidden from the user. Their cells are still read by
            ' btnSaveUpdates_Click and btnDeleteUser_Click to find the user's type and key.
            Dim UserType As New System.Windows.Forms.DataGridViewTextBoxColumn
            With UserType
                .DataPropertyName = "UserType"
                .Name = "UserType"
                .Visible() = False
            End With
            .Columns.Add(UserType)

            Dim UserID As New System.Windows.Forms.DataGridViewTextBoxColumn
            With UserID
                .DataPropertyName = "UserID"
                .Name = "UserID"
                .Visible() = False
            End With
            .Columns.Add(UserID)

        End With


    End Sub

    ''' <summary>
    ''' Any click on the grid refreshes the row counter and edit fields from the selected row.
    ''' </summary>
    Private Sub DataGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        setCaptionText()

    End Sub

    ''' <summary>
    ''' Fetches the user table from the remote object, fills in the UserRole text from the numeric
    ''' type, commits, and binds the table to the grid. On failure the error is logged and the grid
    ''' keeps its previous DataSource.
    ''' </summary>
    Private Sub loadUserIndex()
        dtIndex.Clear()

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim Obj As IUserMgt = Activator.GetObject(GetType(IUserMgt), locationURI)
            ' Copy gives a local table that is independent of the object returned by the remote
            ' call.
            dtIndex = Obj.loadUserIndex(My.Settings.UserID, m_UserS).Copy

            ' Sets the table's column mapping for the two key columns. The grid hides them
            ' separately through Visible = False in setdgvIndex_Style.
            dtIndex.Columns("UserType").ColumnMapping = MappingType.Hidden
            dtIndex.Columns("UserID").ColumnMapping = MappingType.Hidden

            Dim i As Integer
            For i = 0 To dtIndex.Rows.Count - 1
                ' Type 4 becomes Inventory, 3 becomes Sales-Purchasing and 2 becomes
                ' Administrator. Any other type keeps the UserRole value the server sent.
                If dtIndex.Rows(i).Item("UserType") = 4 Then
                    dtIndex.Rows(i).Item("UserRole") = "Inventory"

                ElseIf dtIndex.Rows(i).Item("UserType") = 3 Then
                    dtIndex.Rows(i).Item("UserRole") = "Sales-Purchasing"

                ElseIf dtIndex.Rows(i).Item("UserType") = 2 Then
                    dtIndex.Rows(i).Item("UserRole") = "Administrator"

                End If
            Next

            ' Commits the rewritten UserRole values so they do not sit in the table as pending row
            ' changes.
            dtIndex.AcceptChanges()
            dgv1.DataSource = dtIndex
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            Dim ErrorString As String = Me.Title & " ,  Error - unable to load users.   "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Moves one row down only when the selection is not already on the last row. With
    ''' FullRowSelect, setting CurrentCell also selects that row.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index < (dgv1.Rows.Count - 1) Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves one row up only when the selection is not already on the first row.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows "Row n of N" and loads the selected user into the edit fields. With no selection, sr
    ''' stays -1 and the label reads "Row 0 of N". For example, selected index 4 in 12 rows gives
    ''' "Row 5 of 12".
    ''' </summary>
    Private Sub setCaptionText()
        Dim sr As Integer

        Try
            sr = -1

            If dgv1.SelectedRows.Count > 0 Then
                sr = dgv1.SelectedRows(0).Index
            End If

            lblRowCount.Text = "Row " & (sr + 1).ToString & " of " & dtIndex.Rows.Count.ToString
            lblSelectedItem.Text = "Selected User: "

            If sr < 0 Then
                Exit Sub
            End If
            ' Goes through DataBoundItem to reach the DataRow, so the correct row is read even
            ' when the grid is sorted differently from dtIndex.
            Dim dr As DataRow = CType(dgv1.Rows(sr).DataBoundItem, DataRowView).Row

            ' Clears the password box on every selection, so a save always needs the password
            ' typed again.
            txtUserPassWord.Password = ""
            lblSelectedItem.Text = "Selected User: " + dr.Item("UserName")

            txtUserName.Text = dr.Item("UserName")
            txtFirstName.Text = dr.Item("FirstName")
            txtLastName.Text = dr.Item("LastName")
            ' UserType is used directly as the combo index, so the combo's item order must match
            ' the type numbers; for example, index 2 must be Administrator.
            cmbUserType.SelectedIndex = dr.Item("UserType")

        Catch ex As Exception
            Dim ErrorString As String = Me.Title & " ,  Error - unable to read index"
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Runs a search for the picked history entry only when lf is 1. This skips the selection
    ''' changes findItem causes while it edits the list.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If

        If e.AddedItems.Count > 0 Then
            findItem(e.AddedItems(0).ToString)
        End If

    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        findItem(cmbSearchIndex.Text)

    End Sub

    ''' <summary>
    ''' Return runs a search with the typed text. Setting Handled stops the key from being processed
    ''' further.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findItem(cmbSearchIndex.Text)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' cmbItemFilter index 0, 1 or 2 selects the UserName, FirstName or LastName column. For any
    ''' other index, i keeps its default of 0 and the first row is selected.
    ''' </summary>
    Private Sub findItem(ByVal itemno As String)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim i As Integer
        If cmbItemFilter.SelectedIndex = 0 Then
            i = indexSearch(itemno, "UserName")

        ElseIf cmbItemFilter.SelectedIndex = 1 Then
            i = indexSearch(itemno, "FirstName")

        ElseIf cmbItemFilter.SelectedIndex = 2 Then
            i = indexSearch(itemno, "LastName")

        End If

        If i >= 0 Then
            dgv1.CurrentCell = dgv1.Rows(i).Cells(0)

            setCaptionText()
            ' lf stays 0 while the history items change, so cmbSearchIndex_SelectionChanged does
            ' not call findItem again. It returns to 1 afterwards.
            lf = 0

            ' Search text not already in the history is inserted at the front. Entries that are
            ' already there are not moved.
            If itemno > "" Then
                If cmbSearchIndex.Items.Contains(itemno) Then
                    cmbSearchIndex.Items.MoveCurrentToFirst()
                Else
                    cmbSearchIndex.Items.Insert(0, itemno)
                End If
            End If

            setCaptionText()
            lf = 1
        End If

    End Sub

    ''' <summary>
    ''' Returns the index of the first grid row, in display order, whose value in colName starts
    ''' with str, ignoring case. For example, "sm" matches "Smith". An empty str and a failed search
    ''' each show a message and return -1.
    ''' </summary>
    Private Function indexSearch(ByVal str As String, ByVal colName As String) As Integer
        Dim orgValue As String
        Dim i As Integer = -1
        Dim lenSearchStr As Integer

        If str = "" Then
            MsgBox("Enter a Search Value.", MsgBoxStyle.Exclamation, "Find")
            Return -1
        End If

        lenSearchStr = str.Length

        For i = 0 To (dgv1.Rows.Count - 1)
            orgValue = dgv1.Rows(i).Cells(colName).Value
            ' The length check keeps Substring within the cell text. For example, searching
            ' "Smithers" skips a cell holding "Smit" instead of throwing.
            If lenSearchStr <= orgValue.Length Then
                If String.Compare(str, orgValue.Substring(0, lenSearchStr), True) = 0 Then
                    Return i
                End If
            End If
        Next

        i = -1

        MsgBox("Record not found ", MsgBoxStyle.Exclamation, "Find")

        Return i

    End Function

    ''' <summary>
    ''' Marking the event handled stops it from bubbling to parent elements.
    ''' </summary>
    Private Sub cmbItemFilter_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only a user of type 2 may delete. After confirmation, the user is removed remotely by the
    ''' hidden UserID, and the local row is removed only if that call succeeds.
    ''' </summary>
    Private Sub btnDeleteUser_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If My.Settings.UserType <> 2 Then
            System.Windows.Forms.MessageBox.Show("You do not have permission for this action", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        ' The name is captured before the row is removed so the status message can still show it.
        Dim delStr As String = dgv1.SelectedRows(0).Cells("UserName").Value
        Dim bResult As String = System.Windows.Forms.MessageBox.Show("Remove user?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)

        If bResult = Windows.Forms.DialogResult.OK Then

            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim Obj As IUserMgt = Activator.GetObject(GetType(IUserMgt), locationURI)
                Obj.removeUser(dgv1.SelectedRows(0).Cells("UserID").Value, My.Settings.UserID, m_UserS)
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            Catch ex As Exception
                Dim ErrorString As String = Me.Title & " ,  Error - unable to remove user."
                ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
                Exit Sub

            End Try

            ' Removing the bound grid row marks the underlying DataRow as deleted. AcceptChanges
            ' then drops it, so dtIndex.Rows.Count in setCaptionText is one lower.
            dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
            dtIndex.AcceptChanges()
            setCaptionText()
            lblStatus.Text = delStr & " deleted"
        End If

    End Sub

    ''' <summary>
    ''' Updates the selected user from the edit fields. Every check runs, so each bad field is
    ''' highlighted at once; the yellow background and tooltip are the only feedback on failure. A
    ''' change to type 2 status also goes through verifyMinAdministrator.
    ''' </summary>
    Private Sub btnSaveUpdates_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        If My.Settings.UserType <> 2 Then
            System.Windows.Forms.MessageBox.Show("You do not have permission for this action", "User Update", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Clears highlights from a previous attempt before the checks run again.
        txtUserName.Background = Brushes.White
        txtUserPassWord.Background = Brushes.White
        cmbUserType.Background = Brushes.White

        Dim j, iRow As Integer
        Dim cellVal As String

        Dim bVerify As Boolean = True

        If cmbUserType.SelectedIndex < 0 Then
            cmbUserType.ToolTip = "User type must be selected"
            cmbUserType.Background = Brushes.Yellow
            bVerify = False
        End If

        ' The name must be 1 to 25 characters and pass hasNoWhiteSpace. The password must be at
        ' least six characters, so for example "abc12" fails.
        If txtUserName.Text.Length > 25 Then
            txtUserName.ToolTip = "Username greater then 25 characters "
            txtUserName.Background = Brushes.Yellow
            bVerify = False
        End If

        If txtUserName.Text = "" Then
            txtUserName.ToolTip = "User Name must be entered"
            txtUserName.Background = Brushes.Yellow
            bVerify = False
        End If

        If Not verifyWhiteSpace.hasNoWhiteSpace(txtUserName.Text) Then
            txtUserName.ToolTip = "Username must not have any space "
            txtUserName.Background = Brushes.Yellow
            bVerify = False
        End If

        If txtUserPassWord.Password.Length < 6 Then
            txtUserPassWord.ToolTip = "Password must be at least 6 characters"
            txtUserPassWord.Background = Brushes.Yellow
            bVerify = False
        End If

        If Not verifyWhiteSpace.hasNoWhiteSpace(txtUserPassWord.Password) Then
            txtUserPassWord.ToolTip = "Password must not have any space"
            txtUserPassWord.Background = Brushes.Yellow
            bVerify = False
        End If

        ' iRow is the selected row's display index. The duplicate check skips this row so a user
        ' can keep the same name. The comparison ignores case, so "Admin" clashes with an existing
        ' "admin".
        iRow = dgv1.SelectedRows(0).Index

        For j = 0 To (dgv1.Rows.Count - 1)
            If j <> iRow Then

                cellVal = dgv1.Rows(j).Cells("UserName").Value

                If String.Compare(txtUserName.Text, cellVal, True) = 0 Then
                    txtUserName.ToolTip = "User Name exists"
                    txtUserName.Background = Brushes.Yellow
                    bVerify = False
                    Exit For
                End If

            End If
        Next

        If bVerify Then

            Try
                Dim userStr As String = dgv1.SelectedRows(0).Cells("UserName").Value
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' The user type is read from the grid row, since the grid may be sorted. Demoting
                ' a user who is currently type 2 is allowed only if verifyMinAdministrator finds
                ' another type-2 user.
                If dgv1.Rows(iRow).Cells("UserType").Value = 2 And cmbUserType.SelectedIndex <> 2 Then

                    If Not verifyMinAdministrator(cmbUserType.SelectedIndex) Then
                        Exit Sub
                    End If

                End If

                ' AS1 comes from Auth.slt(AC) and is combined with the typed password by Auth.pwh.
                ' Only that result, not the password box text, is placed in userdata.Password.
                Dim AC As Integer = 5
                Dim AS1 As String = Auth.slt(AC)
                Dim Obj As IUserMgt = Activator.GetObject(GetType(IUserMgt), locationURI)

                Dim userdata As New userMgtdata
                userdata.UserID = dgv1.Rows(iRow).Cells("UserID").Value
                userdata.UserName = txtUserName.Text
                userdata.Password = Auth.pwh(txtUserPassWord.Password, AS1)
                userdata.FirstName = txtFirstName.Text
                userdata.LastName = txtLastName.Text

                ' UpdateUser receives the combo index as the user type. The grid is changed only
                ' after this call returns without an exception.
                Obj.UpdateUser(userdata, cmbUserType.SelectedIndex, My.Settings.UserID, m_UserS)

                ' These writes go through the bound cells into the dtIndex rows, so later searches
                ' and verifyMinAdministrator see the new values.
                dgv1.Rows(iRow).Cells("UserName").Value = txtUserName.Text
                dgv1.Rows(iRow).Cells("FirstName").Value = txtFirstName.Text
                dgv1.Rows(iRow).Cells("LastName").Value = txtLastName.Text
                dgv1.Rows(iRow).Cells("UserType").Value = cmbUserType.SelectedIndex
                dgv1.Rows(iRow).Cells("UserRole").Value = cmbUserType.Text

                txtUserName.Background = Brushes.White
                txtUserPassWord.Background = Brushes.White
                cmbUserType.Background = Brushes.White
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                txtUserName.Focus()
                txtUserName.SelectionLength = 0
                lblStatus.Text = userStr & " updated"

            Catch ex As Exception
                Dim ErrorString As String = Me.Title & " ,  Error - unable to update user details"
                ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Counts rows in dtIndex whose UserType is 2. It returns True only when there are at least
    ''' two, so demoting one still leaves one. With a count of 1, it shows a stop message and
    ''' returns False.
    ''' </summary>
    Private Function verifyMinAdministrator(ByVal userType As Integer) As Boolean

        Dim i, c As Integer

        For i = 0 To dtIndex.Rows.Count - 1
            If dtIndex.Rows(i).Item("UserType") = 2 Then
                c = c + 1
            End If
        Next

        If c > 1 Then
            Return True

        Else
            System.Windows.Forms.MessageBox.Show("At least one 'Administrator' user type is required", "User Update", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
            Return False

        End If

    End Function

    ''' <summary>
    ''' Adds a user from the "New" fields. The same name and password rules as the update apply, and
    ''' the duplicate check runs against every row. Any failure shows a "Verify values" message
    ''' after all fields are highlighted.
    ''' </summary>
    Private Sub btnUserInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If My.Settings.UserType <> 2 Then
            System.Windows.Forms.MessageBox.Show("You do not have permission for this action", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        txtNewUserName.Background = Brushes.White
        txtNewUserPassWord.Background = Brushes.White
        cmbNewUserType.Background = Brushes.White

        Dim j As Integer
        Dim cellVal As String
        Dim bVerify As Boolean = True

        If cmbNewUserType.SelectedIndex < 0 Then
            cmbNewUserType.ToolTip = "User type must be selected"
            cmbNewUserType.Background = Brushes.Yellow
            bVerify = False
        End If

        If txtNewUserName.Text.Length > 25 Then
            txtNewUserName.ToolTip = "Username greater then 25 characters "
            txtNewUserName.Background = Brushes.Yellow
            bVerify = False
        End If


        If txtNewUserName.Text = "" Then
            txtNewUserName.ToolTip = "User Name must be entered"
            txtNewUserName.Background = Brushes.Yellow
            bVerify = False
        End If

        If Not verifyWhiteSpace.hasNoWhiteSpace(txtNewUserName.Text) Then
            txtNewUserName.ToolTip = "Username must not have any space "
            txtNewUserName.Background = Brushes.Yellow
            bVerify = False
        End If

        If txtNewUserPassWord.Password.Length < 6 Then
            txtNewUserPassWord.ToolTip = "Password must be at least 6 characters"
            txtNewUserPassWord.Background = Brushes.Yellow
            bVerify = False
        End If

        If Not verifyWhiteSpace.hasNoWhiteSpace(txtNewUserPassWord.Password) Then
            txtNewUserPassWord.ToolTip = "Password must not have any space"
            txtNewUserPassWord.Background = Brushes.Yellow
            bVerify = False
        End If

        For j = 0 To (dgv1.Rows.Count - 1)
            cellVal = dgv1.Rows(j).Cells("UserName").Value

            If String.Compare(txtNewUserName.Text, cellVal, True) = 0 Then
                txtNewUserName.ToolTip = "User Name exists"
                txtNewUserName.Background = Brushes.Yellow
                bVerify = False
                Exit For
            End If
        Next

        If Not bVerify Then
            System.Windows.Forms.MessageBox.Show("Verify values", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim newid As Integer
        Dim r As DataRow

        If bVerify Then

            Try
                Dim AC As Integer = 5
                Dim AS1 As String = Auth.slt(AC)
                Dim Obj As IUserMgt = Activator.GetObject(GetType(IUserMgt), locationURI)

                Dim userData As New userMgtdata
                userData.UserName = txtNewUserName.Text
                userData.Password = Auth.pwh(txtNewUserPassWord.Password, AS1)
                userData.FirstName = txtNewFirstName.Text
                userData.LastName = txtNewLastName.Text
                ' The combo index is mapped through UserRole.RoleID, and the same mapped value is
                ' stored in the new local row's UserType.
                userData.UserTypeID = UserRole.RoleID(cmbNewUserType.SelectedIndex)

                ' The key returned by the server goes into the local row, so later updates and
                ' deletes on that row reach the new server record.
                newid = Obj.insertUser(userData, My.Settings.UserID, m_UserS).UserID

            Catch ex As Exception
                Dim ErrorString As String = Me.Title & " ,  Error - unable to insert new user."
                ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
                Exit Sub

            End Try

            ' The grid is updated from a locally built row instead of a reload. Its three dates
            ' are the local time now, not values read from the server.
            r = dtIndex.NewRow

            r("UserID") = newid
            r("UserName") = txtNewUserName.Text
            r("FirstName") = txtNewFirstName.Text
            r("LastName") = txtNewLastName.Text
            r("UserType") = UserRole.RoleID(cmbNewUserType.SelectedIndex)
            r("DateCreated") = Now()
            r("LastUpdated") = Now()
            r("LastLogin") = Now()
            r("UserRole") = cmbNewUserType.Text

            ' The row is placed first in dtIndex and committed so it does not count as a pending
            ' addition.
            dtIndex.Rows.InsertAt(r, 0)
            dtIndex.AcceptChanges()

            txtNewUserName.Background = Brushes.White
            txtNewUserPassWord.Background = Brushes.White
            cmbNewUserType.Background = Brushes.White
            ' The grid may be sorted, so the new row is found by matching its bound DataRow
            ' instead of assuming index 0.
            For Each gr As System.Windows.Forms.DataGridViewRow In dgv1.Rows
                If CType(gr.DataBoundItem, DataRowView).Row Is r Then
                    dgv1.CurrentCell = gr.Cells(0)
                    Exit For
                End If
            Next
            txtNewUserName.Focus()
            txtNewUserName.SelectionLength = 0
            lblStatus.Text = txtNewUserName.Text & " added"

        End If

    End Sub

    ''' <summary>
    ''' Unloading the page saves the search history for the next visit.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        saveIndex()

    End Sub

    ''' <summary>
    ''' Moves the selected user's name to the front of the history, then overwrites the file with at
    ''' most 25 entries in list order. For example, 30 items write only the first 25. Errors are
    ''' ignored so that unloading carries on.
    ''' </summary>
    Private Sub saveIndex()

        Try
            Dim cmbStr As String
            Dim sr As Integer
            cmbStr = ""

            If dgv1.SelectedRows.Count > 0 Then
                cmbStr = dgv1.SelectedRows(0).Cells("UserName").Value

                If cmbSearchIndex.Items.Contains(cmbStr) Then
                    cmbSearchIndex.Items.Remove(cmbStr)
                End If

                cmbSearchIndex.Items.Insert(0, cmbStr)

            End If

            sr = 0
            If cmbSearchIndex.Items.Count > 0 Then

                Dim strmW As StreamWriter = New StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each strW As String In cmbSearchIndex.Items
                    ' Blank entries are not written but still count toward the 25-entry limit.
                    If strW > "" Then
                        strmW.WriteLine(strW)
                    End If
                    sr += 1
                    If sr = 25 Then
                        Exit For
                    End If
                Next

                strmW.Close()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Marks Backspace as handled so handlers further along the event route do not receive it. All
    ''' other keys pass through unchanged.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Back Then
            e.Handled = True
        End If
    End Sub

End Class
