' Shows the tax codes fetched from a remote service in a list, and lets the user step through
' them, edit them or map rates in dialogs, export them to Excel and print them. When the page
' loads it fills the status bar, then loadpage calls loadTaxCode, which replaces dtTaxcode with a
' fresh server copy and rebinds the list. Each dialog gets a copy of dtTaxcode, and the list is
' reloaded only after a confirmed edit. Printing shares the lp and pc fields across PrintPage
' calls; printGrid resets them before each print job.
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Drawing

Public Class cmp_tax_admin_page
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & _
                                                My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Current tax code table. Each load replaces it rather than merging into it, and the list,
    ''' both dialogs, the Excel export and printing all read it.
    ''' </summary>
    Private dtTaxcode As New DataTable
    ''' <summary>
    ''' lp is the index of the next data row to print and pc is the count of pages printed so far.
    ''' Both carry over between PrintPage calls.
    ''' </summary>
    Private lp, pc As Integer
    Private m_UserS As String
    Private lf As Integer
    Private dtdata As New DataTable


    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        loadpage()

    End Sub
    ''' <summary>
    ''' Passed as the second argument of loadTxCodes, so it must be set before the page loads.
    ''' </summary>
    WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value

        End Set
    End Property
    Private Sub statBarSettings()
        Try

            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            ' Any non-empty name sorts after "", so this branch means the name is set. A Nothing
            ' name compares equal to "" in VB and takes the red branch.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            End If

        Catch ex As Exception
            Dim strError As String = Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try


    End Sub

    ''' <summary>
    ''' Opens the admin dialog modally and disposes it afterwards. The tax code list is not reloaded
    ''' after it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frmConnect As New frmAdmin
        Dim res As DialogResult = frmConnect.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then

        End If
        frmConnect.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'CHECK IF FORMS IS CALLED BY THE HOME PAGE OR EXTERNAL MODULE
        'EXTERNAL MODULE CALL WILL NOT HAVE NAVIGATION SERVICE TO GO BACK ONLY NAVIGATETO

        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()

            ElseIf NavigationService.CanGoBack = False Then

                ' With no back history, the page asks for the navigation service hosting it and
                ' moves forward to the home page instead.
                Dim _navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                _navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try


    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim AppAbout As New frmAbout
        AppAbout.Show()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim _navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' The Uri constructor parses manualURL by itself. UriKind.Absolute is passed as the
            ' navigationState argument, and True asks for sandboxed hosting of external content. A
            ' malformed URL throws and is logged.
            _navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same go-back-or-home logic as the Close menu.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            'CHECK IF FORMS IS CALLED BY THE HOME PAGE OR EXTERNAL MODULE
            'EXTERNAL MODULE CALL WILL NOT HAVE NAVIGATION SERVICE TO GO BACK ONLY NAVIGATETO
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()

            ElseIf NavigationService.CanGoBack = False Then

                Dim _navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                _navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If
        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    Private Sub loadpage()
        loadTaxCode()

    End Sub
    Private Sub loadTaxCode()
        Try

            Dim srvMgr As rem_gen.IBse
            ' Activator.GetObject only builds a remoting proxy, so an unreachable server first
            ' fails on the call below.
            srvMgr = DirectCast(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)


            ' The server's table is copied, so the page works on a detached table.
            Dim dtNewTaxcode As DataTable = srvMgr.loadTxCodes(My.Settings.UserID, m_UserS).Copy
            dtTaxcode.Clear()
            ' Copy replaces the table object, so the list is rebound below. If the server call
            ' fails, the old table is kept and the list still shows its rows.
            dtTaxcode = dtNewTaxcode
            ' Printing skips columns mapped Hidden when counting, heading and filling columns, so
            ' these two never reach paper.
            dtTaxcode.Columns.Item("TaxCodeID").ColumnMapping = _
          System.Data.MappingType.Hidden
            dtTaxcode.Columns.Item("TaxType").ColumnMapping = _
          System.Data.MappingType.Hidden


            ' A Binding with no Path binds to the DataContext itself, so the list's ItemsSource
            ' becomes the table.
            Dim tcodeBind As New System.Windows.Data.Binding()
            lvTaxCodes.DataContext = dtTaxcode
            lvTaxCodes.SetBinding(System.Windows.Controls.ItemsControl.ItemsSourceProperty, tcodeBind)
            ' Read after binding, so the count reflects the new table.
            lbltaxIndex.Text = "Records " & lvTaxCodes.Items.Count.ToString

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to load tax codes "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    Private Sub btnUpdateTaxCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmTaxCodesModify
        ' The dialog edits a copy, so the displayed table only changes through a server reload
        ' when the dialog returns OK and reports Updated.
        frm.dtTaxCode = dtTaxcode.Copy
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            If frm.Updated = True Then
                loadTaxCode()
            End If
        End If
        frm.Dispose()

    End Sub

    Private Sub btnTaxMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Dim frm As New frmInvRatesDLG
        frm.dtItemTaxCodes = dtTaxcode.Copy
        frm.taxTypeID = 1
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        frm.Dispose()

    End Sub

    Private Sub lvTaxCodesSelectionChanged(ByVal Sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' SelectedIndex is zero-based. Index 2 of 5 shows "Row 3 of 5", and no selection (-1)
        ' shows "Row 0 of 5".
        lbltaxIndex.Text = "Row " & (lvTaxCodes.SelectedIndex + 1).ToString & " of " & lvTaxCodes.Items.Count.ToString

        ' Previous is enabled only when a row above the current one exists. With no selection (-1)
        ' it stays disabled.
        If lvTaxCodes.SelectedIndex > 0 Then
            btnPreviousTaxcode.IsEnabled = True
        Else
            btnPreviousTaxcode.IsEnabled = False
        End If

        ' Next is disabled on the last row. With 0 items, -1 < -1 is false, so it is disabled too.
        If lvTaxCodes.SelectedIndex < lvTaxCodes.Items.Count - 1 Then
            btnNextTaxCode.IsEnabled = True
        Else
            btnNextTaxCode.IsEnabled = False
        End If


        ' Marks the event handled so the selection change does not bubble further up the element
        ' tree.
        e.Handled = True
    End Sub

    Private Sub btnPreviousTaxCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Keeps the index at 0 or above.
        If lvTaxCodes.SelectedIndex > 0 Then
            lvTaxCodes.SelectedIndex -= 1
        End If
    End Sub

    Private Sub btnNextTaxCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        ' Stops at the last row. With no selection and at least one item, -1 + 1 selects the first
        ' row. With an empty list, -1 equals Count - 1, so nothing happens.
        If lvTaxCodes.SelectedIndex = lvTaxCodes.Items.Count - 1 Then
            Return
        Else
            lvTaxCodes.SelectedIndex += 1
        End If
    End Sub

    Private Sub btnExcelTaxCodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Nothing is exported when there are no rows.
        If dtTaxcode.Rows.Count = 0 Then Return

        Dim obj As New pmsPrintFunctions.ExcelPrintData

        obj.CopyToExcel(dtTaxcode, "")

    End Sub

    Private Sub btnPrintTaxCodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtTaxcode.Rows.Count = 0 Then Return
        printGrid()
    End Sub


    Private Sub printGrid()

        Dim MyPrintDocument As New PrintDocument
        MyPrintDocument.DefaultPageSettings.Landscape = False
        MyPrintDocument.DocumentName = Title

        ' PrintDocument raises PrintPage once per page until the handler sets HasMorePages to
        ' False.
        AddHandler MyPrintDocument.PrintPage, AddressOf printDoc_PrintPage

        Dim MyPrintDialog As New PrintDialog
        Dim result As DialogResult

        MyPrintDialog.Document = MyPrintDocument

        result = MyPrintDialog.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            ' Reset only when the user confirms, so each job starts at row 0 and page 1.
            lp = 0
            pc = 0
            MyPrintDocument.Print()
        End If

    End Sub

    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Try
            Dim fontHead As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFont As New Font("Arial", 10)
            Dim prntFont7 As New Font("Arial", 7)
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            'calculate the number of lines per page
            Dim linesPerPage As Single = 0
            Dim yPos As Single = 0
            Dim colCount As Integer = 0
            Dim x As Integer
            Dim colWidth As Integer
            Dim frmat As StringFormat
            Dim prntFontHieght, prntFont10Hieght As Single
            prntFontHieght = prntFont7.GetHeight(e.Graphics)
            prntFont10Hieght = printFont.GetHeight(e.Graphics)

            ' Header layout: account name, two 10pt lines of space, the page title, then a 10pt
            ' plus 7pt gap before the rule.
            e.Graphics.DrawString(My.Settings.AccountName, fontHead, Brushes.Black, leftMargin, topMargin)
            topMargin += prntFont10Hieght
            topMargin += prntFont10Hieght
            e.Graphics.DrawString(Title, printFont, Brushes.Black, leftMargin, topMargin)
            topMargin += prntFont10Hieght
            topMargin += prntFontHieght
            'draw a line to separate the header area below
            Dim linePos1, linePos2 As Point

            linePos1 = New Point(e.MarginBounds.Left, topMargin)
            linePos2 = New Point(e.MarginBounds.Right, topMargin)

            e.Graphics.DrawLine(Pens.Black, linePos1, linePos2)
            topMargin += prntFontHieght

            ''''print column headings
            ' Determine the column width
            colWidth = (e.MarginBounds.Right - e.MarginBounds.Left)
            ' Margin width is split equally among visible columns. 650 units over 4 columns gives
            ' 162.5, which is stored as 162. With no visible columns the division gives infinity,
            ' and the Integer conversion throws into the Catch.
            For x = 0 To dtTaxcode.Columns.Count - 1
                If Not (dtTaxcode.Columns(x).ColumnMapping = System.Data.MappingType.Hidden) Then
                    colCount += 1
                End If
            Next
            colWidth = (colWidth) / colCount

            frmat = New StringFormat()
            For x = 0 To dtTaxcode.Columns.Count - 1
                If Not (dtTaxcode.Columns(x).ColumnMapping = System.Data.MappingType.Hidden) Then
                    e.Graphics.DrawString(dtTaxcode.Columns(x).ColumnName.ToString, prntFont7, _
                       Brushes.Black, leftMargin, topMargin)
                    leftMargin += colWidth
                End If
            Next

            topMargin += prntFont10Hieght
            leftMargin = e.MarginBounds.Left

            ' Each row uses two 7pt line heights, and 25 units above the bottom margin are kept
            ' for the footer. With bottom 1000, top 200 and height 11: (975 - 200) / 22 = 35.2, so
            ' 35 rows.
            linesPerPage = CInt(((e.MarginBounds.Bottom - 25) _
                        - topMargin) / (prntFontHieght + prntFontHieght))

            Dim column As Integer
            Dim rowCount As Integer = 0
            Dim printrect As RectangleF

            While rowCount < linesPerPage
                ' lp continues from the previous page and ends the loop once every row has been
                ' printed.
                If lp = dtTaxcode.Rows.Count Then
                    Exit While

                End If

                For column = 0 To dtTaxcode.Columns.Count - 1
                    If Not (dtTaxcode.Columns(column).ColumnMapping = System.Data.MappingType.Hidden) Then
                        printrect = New RectangleF(leftMargin, topMargin, _
                                                       colWidth, prntFontHieght)
                        ' Every column except the table's last is cut with an ellipsis at its cell
                        ' width. If the last table column is hidden, all printed columns are
                        ' trimmed.
                        If Not (column = dtTaxcode.Columns.Count - 1) Then
                            frmat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            frmat.Trimming = StringTrimming.None
                        End If

                        e.Graphics.DrawString(dtTaxcode.Rows(lp).Item(column).ToString, prntFont7, _
                                                      Brushes.Black, printrect, frmat)
                        leftMargin += colWidth

                    End If
                Next

                topMargin += prntFontHieght
                topMargin += prntFontHieght

                leftMargin = e.MarginBounds.Left

                rowCount += 1
                lp += 1
            End While

            ' True makes PrintDocument call this handler again, resuming at row lp.
            If lp < dtTaxcode.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            Dim linePosf1, linePosf2 As Point

            ' Footer rule 15 units above the bottom margin. The page number and the date/user line
            ' are drawn starting at the margin edge, below the printed rows.
            linePosf1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            linePosf2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(Pens.Black, linePosf1, linePosf2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, prntFont7, Brushes.Black, _
                                  e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, prntFont7, Brushes.Black, _
                        e.MarginBounds.Left, e.MarginBounds.Bottom)
            fontHead.Dispose()
            printFont.Dispose()
            prntFont7.Dispose()
            frmat.Dispose()


        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
End Class
