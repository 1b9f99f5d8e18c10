' Records a supplier debit note and a separate list of returned items for one supplier. findIndex
' and loadNext use remote index services to fill dtIndex and cmbAccountIDs, which stay
' row-aligned. Selecting an account triggers indexBinding: it loads the balance and supplier
' taxes, then linesTotals and getTaxes rebuild dtInvoiceTaxCodes from the net value. btnPost_Click
' posts journal, ledger and tax rows through glTransactions and then prints the note. The items
' tab gathers rows in dtPreview from dialogs or CSV import, validates them against stores and
' plant data, saves them through a returns journal service and prints them across pages. The lf
' flag mutes selection handlers while lists are refilled, and page settings persist in the
' registry and a search history file.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text.RegularExpressions

Imports SharedFunctions
Imports rem_gen


Partial Public Class acc_debitnote_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Fetched by getJournalNo in btnPost_Click; the "Dr-" note number and the "PL" and "PR"
    ''' journal references are all built from it.
    ''' </summary>
    Dim JournalNo As String
    Dim creditValuePrev As Decimal = 0
    ''' <summary>
    ''' Row indexes of the "Accounts" address in dtBadr and dtSadr. printLoadData sets them and
    ''' ReturnNote_PrintPage reads them, so they only mean something after printLoadData returned
    ''' True.
    ''' </summary>
    Dim adrFr, adrTo As Integer
    ''' <summary>
    ''' Company (dtBadr) and supplier (dtSadr) address tables, replaced with fresh copies by
    ''' printLoadData each time a debit note is posted or reprinted.
    ''' </summary>
    Dim dtSadr As New DataTable, dtBadr As New DataTable
    ''' <summary>
    ''' "Dr-" plus the journal number; stays empty until a post has fetched a journal number.
    ''' </summary>
    Dim DebitNoteNo As String = ""
    ''' <summary>
    ''' Account ID of the last fully posted note; btnPost_Click pairs it with the caption text to
    ''' choose between posting again and reprinting.
    ''' </summary>
    Dim DebitNoteAccountID As String = ""
    ''' <summary>
    ''' Session value passed with the user ID to every remote call and to the dialogs that make
    ''' their own calls; set through the UserS property.
    ''' </summary>
    Dim m_UserS As String
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"

    ''' <summary>
    ''' Load flag. While it is 0 the SelectionChanged handlers return at once, so clearing and
    ''' refilling combo boxes does not start searches or reloads. The start-up timer and each list
    ''' refill set it back to 1.
    ''' </summary>
    Dim lf As Integer = 0
    ''' <summary>
    ''' Cache of all tax codes. taxCodeRowIndex fills it on first use when it has no rows, and
    ''' nothing else on the page reloads it.
    ''' </summary>
    Dim dtCodes As New DataTable
    ''' <summary>
    ''' Tax lines of the current note. getTaxes rebuilds it, totalTax sums its Tax column, and
    ''' cmbAddTaxes shows its Total column.
    ''' </summary>
    Dim dtInvoiceTaxCodes As New DataTable
    ''' <summary>
    ''' Extra taxes for the selected supplier. loadAccountBalance copies it from the balance call
    ''' and btnAdditionalTaxes_Click appends to it; getTaxes turns each row into a tax line.
    ''' </summary>
    Dim dtSupplierCodes As New DataTable
    ''' <summary>
    ''' Current page of supplier index rows. Row n matches item n of cmbAccountIDs, so SelectedIndex
    ''' is used directly as a row index throughout the page.
    ''' </summary>
    Dim dtIndex As New DataTable

    ''' <summary>
    ''' Paging state shared across PrintPage events of the items printout: lp is the next dtPreview
    ''' row to draw and pc the page number. printReturnNoteItems resets both before printing.
    ''' </summary>
    Dim lp, pc As Integer
    ''' <summary>
    ''' Rounding places for posted amounts and the matching format for printed amounts;
    ''' setDecimalPoints changes both together.
    ''' </summary>
    Dim decimalsInv As Integer = 2
    Dim strRoundDec As String = "N2"

    ''' <summary>
    ''' Result of AdditionalTaxesBalance. Table 0 holds the supplier's extra taxes, and row 0 of
    ''' table 1 holds the balance Bal with its Dr or Cr Prefix.
    ''' </summary>
    Dim dsBalance As New DataSet
    Dim Balance As Decimal

    ''' <summary>
    ''' Returned-item rows behind dgvPreview. Its columns come from setdgvPreview_Style, and it is
    ''' shared by the import, validation, saving and item printing code.
    ''' </summary>
    Dim dtPreview As New DataTable

    ''' <summary>
    ''' Write-only; only stores the session value that remote calls and dialogs receive.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. tableSchema binds cmbAddTaxes, loadSearchHistory fills the search history
    ''' read below, and setdgvPreview_Style creates the columns the grid and import rely on.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        tableSchema()

        loadSearchHistory()

        setdgvPreview_Style()

        ' Each block below reopens the page's key under HKEY_CURRENT_USER and falls back when the
        ' key is missing or reading fails. A nonzero "filter" ticks chkSearchBy for search by
        ' name; 0 means search by account ID.
        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If key IsNot Nothing Then
                Dim int_check As Integer = key.GetValue("filter", 0)
                chkSearchBy.IsChecked = int_check
                key.Close()

            End If
        Catch ex As Exception
        End Try

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If key IsNot Nothing Then
                ' Copies defaults to 1 when the value is absent or reading throws. A missing key
                ' leaves the text as set in the markup.
                NumericPrintCopies.Text = key.GetValue("copies", 1)
                key.Close()
            End If
        Catch ex As Exception
            NumericPrintCopies.Text = 1
        End Try

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If key IsNot Nothing Then
                ' Only the combo index is restored here. lf is still 0, so
                ' cmbDecimals_SelectionChanged does not run setDecimalPoints. decimalsInv and
                ' strRoundDec keep 2 and "N2" until the user changes the combo after start-up.
                cmbDecimals.SelectedIndex = key.GetValue("decimals", 0)
                key.Close()
            End If
        Catch ex As Exception
            cmbDecimals.SelectedIndex = 0
        End Try

        'search value
        Dim searchValue As String = "0"
        ' The start-up search uses the newest history entry, or the literal "0" when
        ' loadSearchHistory found no history.
        If cmbSearchIndex.Items.Count > 0 Then
            searchValue = cmbSearchIndex.Items.Item(0).ToString
        End If

        ' The search runs on a one-shot DispatcherTimer 300 ms later, after Page_Loaded has
        ' returned. The tick disables the timer so it fires once, then sets lf to 1 so selection
        ' handlers work from then on, and then calls findIndex.
        Dim time As System.TimeSpan = System.TimeSpan.FromMilliseconds(300)

        Dim timer = New System.Windows.Threading.DispatcherTimer() With {
                .Interval = time
            }
        AddHandler timer.Tick, Sub(ss, ee)
                                   timer.IsEnabled = False
                                   lf = 1
                                   findIndex(searchValue)
                               End Sub
        timer.IsEnabled = True

    End Sub

    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim strError As String = Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the admin dialog modally and disposes it afterwards; nothing on the page is refreshed
    ''' from its result.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        Dim frmAdmin As New frmAdmin()

        If frmAdmin.ShowDialog() = Forms.DialogResult.OK Then
        End If
        frmAdmin.Dispose()

    End Sub

    ''' <summary>
    ''' Goes back in the navigation journal when possible, otherwise navigates to HomePage.xaml. Any
    ''' failure is logged rather than thrown.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim myservice As System.Windows.Navigation.NavigationService
                myservice = Windows.Navigation.NavigationService.GetNavigationService(CType(Me, DependencyObject))
                myservice.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        ' Ends the whole application, not only this page.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        getHelpFile()

    End Sub

    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim frmAbout As New frmAbout()
        frmAbout.Show()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Navigates this page's navigation service to the manual URL from settings. An invalid URL or
    ''' missing service is caught and logged.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim myservice As System.Windows.Navigation.NavigationService
            myservice = System.Windows.Navigation.NavigationService.GetNavigationService(CType(Me, DependencyObject))
            myservice.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same close behaviour as mnuClose_Click: back when possible, else the home page.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try

            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim myservice As System.Windows.Navigation.NavigationService
                myservice = Windows.Navigation.NavigationService.GetNavigationService(CType(Me, DependencyObject))
                myservice.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
        ' With no installed printer nothing is printed; stdprint only acts on the items tab.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Title)
            Exit Sub
        End If

        stdprint()
    End Sub
    ''' <summary>
    ''' Prints the returned-items list only while TabPageInv is selected; other tabs print nothing
    ''' from this button.
    ''' </summary>
    Private Sub stdprint()
        Dim Item1 As TabItem
        Item1 = CType(TabControl1.SelectedItem, TabItem)

        If Item1.Name.ToString = "TabPageInv" Then
            printReturnNoteItems()
        End If

    End Sub
    ''' <summary>
    ''' Loads the company addresses (entity type 1) and the selected supplier's addresses (entity
    ''' type 2), then finds the "Accounts" address in each. It returns False with a message when
    ''' either is missing, and btnPost_Click then stops before posting.
    ''' </summary>
    Private Function printLoadData() As Boolean

        Dim i As Integer

        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Return False
        End If

        Dim badd As New Bse
        dtBadr.Clear()
        dtBadr = badd.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy

        Dim BaView As New DataView(dtBadr)
        BaView.Sort = "AddressType"
        ' DataView.Find searches the sort column, so sorting on AddressType lets Find look up the
        ' "Accounts" row. The result is an index into the sorted view, not the table.
        adrFr = BaView.Find("Accounts")
        If adrFr = -1 Then
            Forms.MessageBox.Show("Company accounts address not defined.", "Document create", _
                     MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        ' Maps the view index back to a table row index, because ReturnNote_PrintPage reads
        ' dtBadr.Rows directly. Example: Find gives 0 when the Accounts row sorts first, while
        ' IndexOf gives 2 when it is the table's third row.
        adrFr = dtBadr.Rows.IndexOf(BaView(adrFr).Row)

        dtSadr.Clear()
        ' Row i of dtIndex is the supplier selected in cmbAccountIDs.
        dtSadr = badd.loadAddress(dtIndex.Rows(i).Item("AccountID"), 2, My.Settings.UserID, m_UserS).Copy  'supplier adress
        Dim SaView As New DataView(dtSadr)
        SaView.Sort = "AddressType"
        adrTo = SaView.Find("Accounts")
        If adrTo = -1 Then
            Forms.MessageBox.Show("Supplier accounts address not defined.", "Document create", _
                                     MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        adrTo = dtSadr.Rows.IndexOf(SaView(adrTo).Row)

        Return True

    End Function
    ''' <summary>
    ''' Builds the debit note document with the copy count from NumericPrintCopies and prints only
    ''' when the dialog returns OK. Cancelling still returns True. False comes only from an
    ''' exception, for example copies text that CInt cannot convert.
    ''' </summary>
    Private Function printReturnNote() As Boolean
        Try

            Dim docPR As New PrintDocument()
            docPR.DocumentName = "Supplier Debit Note"
            docPR.PrinterSettings.Copies = CInt(NumericPrintCopies.Text)
            AddHandler docPR.PrintPage, AddressOf ReturnNote_PrintPage

            Dim dialog As New System.Windows.Forms.PrintDialog()
            dialog.Document = docPR
            Dim result As DialogResult = dialog.ShowDialog()

            If result = System.Windows.Forms.DialogResult.OK Then
                docPR.Print()
            End If
            Return True

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to print debit note  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Draws the whole debit note on one page, since HasMorePages is never set. It shows the header
    ''' and logo, the company and supplier Accounts addresses, the description, the net/tax/total
    ''' summary, and the balance before and after. It relies on printLoadData for adrFr and adrTo,
    ''' on loadAccountBalance for dsBalance, and on dtInvoiceTaxCodes for the tax figure.
    ''' </summary>
    Private Sub ReturnNote_PrintPage(ByVal sender As Object, _
                ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim i As Integer

        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub

        Dim catHead As Font = New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
        Dim catBody As Font = New System.Drawing.Font("Arial", 10)
        Dim catSub As Font = New System.Drawing.Font("Arial", 7)
        Dim catSubSmall As Font = New System.Drawing.Font("Arial", 7)

        Dim cat As Integer

        Dim xpos, ypos, xposp3, xposp4 As Single
        Dim lnHeightSm As Single
        Dim lnHeight As Single

        xpos = e.MarginBounds.Left
        ypos = e.MarginBounds.Top

        lnHeightSm = catSub.GetHeight(e.Graphics)
        lnHeight = catBody.GetHeight(e.Graphics)

        ypos += lnHeight

        e.Graphics.DrawString(My.Settings.AccountName, catHead, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight
        ypos += lnHeight

        ' xposp4 is half the printable width plus 65, and the logo is drawn 75 further right at
        ' xposp3, on the same line as the note number.
        xposp4 = CSng((e.MarginBounds.Right - e.MarginBounds.Left) / 2) 'center - mid point on a landscape
        xposp4 += 65

        ypos += lnHeight
        e.Graphics.DrawString("Debit Note:  " + DebitNoteNo, catBody, System.Drawing.Brushes.Black, xpos, ypos)

        xposp3 = xposp4 + 75

        Dim dtSLTransLog As New DataTable
        Dim bse As New Bse
        dtSLTransLog = bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

        ' The logo comes from the Logo byte column and is drawn at its own pixel size. It is
        ' skipped when no row comes back or the column is DBNull.
        If dtSLTransLog.Rows.Count > 0 Then
            If Not IsDBNull(dtSLTransLog.Rows(0).Item("Logo")) Then
                Dim photo_Raw As Byte() = dtSLTransLog.Rows(0).Item("Logo")
                Dim mspic As New MemoryStream(photo_Raw)
                mspic.Position = 0

                Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(mspic)

                e.Graphics.DrawImage(img, xposp3, ypos, img.Width, img.Height)
                img.Dispose()
                mspic.Dispose()
            End If
        End If

        ypos += lnHeight
        ypos += lnHeightSm
        e.Graphics.DrawString("Accounts", catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm
        ' Address fields are read by column position. Items 1 and 2 print on their own lines, 3
        ' and 4 share a line, and 5 prints only when non-empty; the code later labels 6 "tel:", 8
        ' "fax:", 7 "email:" and 9 "contact:".
        e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(1), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm
        e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(2), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm
        e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm

        ' The > "" comparison means the string is non-empty; an empty item 5 takes no line.
        If dtBadr.Rows(adrFr).Item(5) > "" Then
            e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(5), catSub, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += lnHeightSm
        End If

        ypos += lnHeightSm
        If dtBadr.Rows(adrFr).Item(6) > "" Then
            ' The prefixes are written into the loaded address row itself. printLoadData loads a
            ' fresh dtBadr before each print from btnPost_Click, so each print starts from
            ' unprefixed values.
            dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
        End If
        If dtBadr.Rows(adrFr).Item(8) > "" Then
            dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
        End If

        e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(6) + "  " + dtBadr.Rows(adrFr).Item(8), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm

        If dtBadr.Rows(adrFr).Item(7) > "" Then
            dtBadr.Rows(adrFr).Item(7) = "    email: " + dtBadr.Rows(adrFr).Item(7)
        End If

        e.Graphics.DrawString("contact: " + dtBadr.Rows(adrFr).Item(9) + dtBadr.Rows(adrFr).Item(7), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight

        e.Graphics.DrawString("Date: " + Now.ToShortDateString, catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight

        Dim start As System.Drawing.Point
        Dim last As System.Drawing.Point
        start = New System.Drawing.Point(e.MarginBounds.Left, CInt(ypos))
        last = New System.Drawing.Point(e.MarginBounds.Right, CInt(ypos))

        Dim p As System.Drawing.Pen
        Dim p2 As System.Drawing.Pen

        p = New System.Drawing.Pen(Brushes.Black, CInt(1))
        e.Graphics.DrawLine(p, start, last)
        ypos += lnHeight

        e.Graphics.DrawString("Supplier:   " + dtIndex.Rows(i).Item("AccountName"), catBody, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight
        ypos += lnHeightSm

        e.Graphics.DrawString("Sales   ", catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight
        e.Graphics.DrawString(dtSadr.Rows(adrTo).Item(1), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm
        e.Graphics.DrawString(dtSadr.Rows(adrTo).Item(2), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm
        e.Graphics.DrawString(dtSadr.Rows(adrTo).Item(3) + "  " + dtSadr.Rows(adrTo).Item(4), catSub, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeightSm
        If dtSadr.Rows(adrTo).Item(5) > "" Then
            e.Graphics.DrawString(dtSadr.Rows(adrTo).Item(5), catSub, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += lnHeightSm
        End If

        ypos += lnHeightSm
        ' The supplier's phone and fax share one line, printed only when a phone number is
        ' present.
        If dtSadr.Rows(adrTo).Item(6) > "" Then
            e.Graphics.DrawString("tel: " + dtSadr.Rows(adrTo).Item(6) + " fax: " + dtSadr.Rows(adrTo).Item(8), catSub, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += lnHeightSm
        End If

        If dtSadr.Rows(adrTo).Item(7) > "" Then
            dtSadr.Rows(adrTo).Item(7) = "    email: " + dtSadr.Rows(adrTo).Item(7)
        End If
        e.Graphics.DrawString("contact: " + dtSadr.Rows(adrTo).Item(9) + dtSadr.Rows(adrTo).Item(7), catSub, System.Drawing.Brushes.Black, xpos, ypos)

        ypos += lnHeightSm
        ypos += lnHeight

        Dim startTx As System.Drawing.Point
        Dim lastTx As System.Drawing.Point
        startTx = New System.Drawing.Point(e.MarginBounds.Left, CInt(ypos))
        lastTx = New System.Drawing.Point(e.MarginBounds.Right, CInt(ypos))

        p2 = New System.Drawing.Pen(Brushes.Black, CInt(2))
        e.Graphics.DrawLine(p2, startTx, lastTx)
        ypos += lnHeight

        cat = e.MarginBounds.Right - e.MarginBounds.Left
        cat = CInt(CDbl(cat / 2))
        e.Graphics.DrawString("Description", catSub, Brushes.Black, xpos, ypos)
        xpos += cat + 200

        ypos += lnHeight
        xpos = e.MarginBounds.Left

        ' The description from txtNotes is drawn as a single string at one position, without a
        ' bounding rectangle.
        e.Graphics.DrawString(txtNotes.Text, catSub, Brushes.Black, xpos, ypos)

        xpos = e.MarginBounds.Left

        ypos += lnHeight
        ypos += lnHeight

        Dim startsumm As System.Drawing.Point
        Dim lastsumm As System.Drawing.Point
        startsumm = New System.Drawing.Point(e.MarginBounds.Left, CInt(ypos))
        lastsumm = New System.Drawing.Point(e.MarginBounds.Right, CInt(ypos))

        e.Graphics.DrawLine(p2, startsumm, lastsumm)
        ypos += lnHeight

        e.Graphics.DrawString("Net Value:", catSub, Brushes.Black, xpos, ypos)
        ' Net value and total are re-read from the text boxes and formatted with strRoundDec, so
        ' they follow the decimals setting. The balance lines below always use N2.
        e.Graphics.DrawString(dtIndex.Rows(i).Item("CurrencySymbol") + " " + CDec(txtNetValue.Text).ToString(strRoundDec), catSub, Brushes.Black, xpos + 100, ypos)
        ypos += lnHeight
        e.Graphics.DrawString("Tax:", catSub, Brushes.Black, xpos, ypos)
        ' totalTax sums the current dtInvoiceTaxCodes, so the printed tax is whatever the last
        ' getTaxes, or a chkNoTax click, left there.
        e.Graphics.DrawString(dtIndex.Rows(i).Item("CurrencySymbol") + " " + totalTax().ToString(strRoundDec), catSub, Brushes.Black, xpos + 100, ypos)
        ypos += lnHeight
        e.Graphics.DrawString("Total:", catSub, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString(dtIndex.Rows(i).Item("CurrencySymbol") + " " + CDec(txtTotalInvoiceValue.Text).ToString(strRoundDec), catSub, Brushes.Black, xpos + 100, ypos)

        ypos += lnHeightSm
        ypos += lnHeightSm
        ' Previous balance is row 0 of dsBalance table 1, as last loaded by loadAccountBalance for
        ' the selected supplier.
        e.Graphics.DrawString("Previous Balance: " + dtIndex.Rows(i).Item("CurrencySymbol") + " " + dsBalance.Tables(1).Rows(0).Item("Prefix") + " " + CDec(dsBalance.Tables(1).Rows(0).Item("Bal")).ToString("N2"), catSub, Brushes.Black, xpos, ypos)
        ypos += lnHeight

        ' Subtracts the note total from Bal. A negative result prints with "Dr", zero or more with
        ' "Cr", and the absolute value is shown. Example: Bal 100 and total 150 give -50, printed
        ' as "Dr" and 50.00.
        Dim bal As Decimal = dsBalance.Tables(1).Rows(0).Item("Bal") - CDec(txtTotalInvoiceValue.Text)
        Dim prf As String = ""
        If bal < 0 Then
            prf = "Dr"
        Else
            prf = "Cr"
        End If
        e.Graphics.DrawString("Balance: " + prf + " " + dtIndex.Rows(i).Item("CurrencySymbol") + " " + Math.Abs(bal).ToString("N2"), catSub, Brushes.Black, xpos, ypos)

        'fixed at the bottom

        xpos = e.MarginBounds.Left
        ' Footer at the bottom margin: the account ID, plus Reg No when one is set, on the left,
        ' and the tax number one third of the width plus 75 across.
        ypos = e.MarginBounds.Bottom
        cat = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / 3)
        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(dtIndex.Rows(i).Item("AccountID").ToString + "   Reg No: " + My.Settings.RegNo, catSubSmall, Brushes.Black, xpos, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(dtIndex.Rows(i).Item("AccountID").ToString, catSubSmall, Brushes.Black, xpos, e.MarginBounds.Bottom)
        End If

        xpos += cat + 75
        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " + My.Settings.VatNo, catSubSmall, Brushes.Black, xpos, ypos)
        End If

        ' Fonts and pens are created and disposed on each PrintPage call.
        catHead.Dispose()
        catBody.Dispose()
        catSub.Dispose()
        catSubSmall.Dispose()
        p.Dispose()
        p2.Dispose()


    End Sub

    ''' <summary>
    ''' Exports the grid's data source, dtPreview, to a spreadsheet through ExcelPrintData, and only
    ''' from the items tab.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        stdexcel()
    End Sub
    Private Sub stdexcel()
        Dim Item1 As TabItem
        Item1 = CType(TabControl1.SelectedItem, TabItem)

        If Item1.Name.ToString = "TabPageInv" Then
            Dim printData As New pmsPrintFunctions.ExcelPrintData
            printData.CopyToExcel(dgvPreview.DataSource, "")
        End If

    End Sub


    ''' <summary>
    ''' Landscape printout of dtPreview. lp and pc are reset only when the dialog returns OK, so
    ''' each print starts at row 0 and page 1. Returns False only on an exception.
    ''' </summary>
    Private Function printReturnNoteItems() As Boolean
        Try

            Dim docPR As New PrintDocument()
            docPR.DocumentName = "Returns Note Items"
            docPR.DefaultPageSettings.Landscape = True
            docPR.PrinterSettings.Copies = CInt(NumericPrintCopies.Text)
            AddHandler docPR.PrintPage, AddressOf ReturnNoteItems_PrintPage

            Dim dialog As New System.Windows.Forms.PrintDialog()
            dialog.Document = docPR
            Dim result As DialogResult = dialog.ShowDialog()

            If result = System.Windows.Forms.DialogResult.OK Then
                lp = 0
                pc = 0
                docPR.Print()
            End If
            Return True

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to print return note  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Draws one page of returned items per PrintPage event and repeats the header on every page.
    ''' Rows continue from the shared lp counter, and HasMorePages stays True while rows remain, so
    ''' the printing system calls back for the next page.
    ''' </summary>
    Private Sub ReturnNoteItems_PrintPage(ByVal sender As Object, _
                ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim i, a As Integer

        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub

        Dim catHead As Font = New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
        Dim catBody As Font = New System.Drawing.Font("Arial", 10)
        Dim catSub As Font = New System.Drawing.Font("Arial", 7)
        Dim catBody1 As Font = New System.Drawing.Font("Arial", 7)

        Dim xpos, ypos, xposp4, lnHeightSm, lnHeight, linesPerPage As Single
        Dim cat, colCount As Integer

        xpos = e.MarginBounds.Left
        ypos = e.MarginBounds.Top

        lnHeightSm = catSub.GetHeight(e.Graphics)
        lnHeight = catBody.GetHeight(e.Graphics)

        e.Graphics.DrawString(My.Settings.AccountName, catHead, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight
        ypos += lnHeightSm

        xposp4 = CSng((e.MarginBounds.Right - e.MarginBounds.Left) / 2) 'center - mid point on a landscape
        xposp4 += 65
        ypos += lnHeight
        e.Graphics.DrawString("Supplier Items Returned", catBody, System.Drawing.Brushes.Black, xpos, ypos)
        e.Graphics.DrawString("Date: " + Now.ToLongDateString, catBody, System.Drawing.Brushes.Black, xposp4, ypos)

        ypos += lnHeight
        ypos += lnHeightSm
        e.Graphics.DrawString("Reference:   " + txtItemsReference.Text, catSub, System.Drawing.Brushes.Black, xpos, ypos)

        ypos += lnHeight

        Dim start As System.Drawing.Point
        Dim last As System.Drawing.Point
        start = New System.Drawing.Point(e.MarginBounds.Left, CInt(ypos))
        last = New System.Drawing.Point(e.MarginBounds.Right, CInt(ypos))

        Dim p As System.Drawing.Pen

        p = New System.Drawing.Pen(Brushes.Black, CInt(1))
        e.Graphics.DrawLine(p, start, last)
        ypos += lnHeightSm

        e.Graphics.DrawString("Supplier:   " + dtIndex.Rows(i).Item("AccountName"), catBody, System.Drawing.Brushes.Black, xpos, ypos)
        ypos += lnHeight
        ypos += lnHeightSm

        Dim startTx As System.Drawing.Point
        Dim lastTx As System.Drawing.Point
        startTx = New System.Drawing.Point(e.MarginBounds.Left, CInt(ypos))
        lastTx = New System.Drawing.Point(e.MarginBounds.Right, CInt(ypos))

        Dim p1 As System.Drawing.Pen

        p1 = New System.Drawing.Pen(Brushes.Black, CInt(1))
        e.Graphics.DrawLine(p1, startTx, lastTx)
        ypos += lnHeightSm

        cat = e.MarginBounds.Right - e.MarginBounds.Left
        Dim col As DataColumn
        ' The column width cat is the printable width divided by the number of non-hidden columns;
        ' all six dtPreview columns are shown. Example: a 1000-wide area gives CInt(166.67) = 167,
        ' Description takes 197 and Qty only 75.
        For Each col In dtPreview.Columns

            If Not col.ColumnMapping = MappingType.Hidden Then
                colCount += 1
            End If

        Next

        cat = CInt(CDbl(cat / (colCount)))

        'print column heading
        For Each col In dtPreview.Columns
            ' Headings and cells use the same name chain and the same advances, so they line up. A
            ' column with any other name would print nothing and take no width.
            If Not col.ColumnMapping = MappingType.Hidden Then
                If col.ColumnName.ToString = "ItemNumber" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, catSub, Brushes.Black, xpos, ypos)
                    xpos += cat
                ElseIf col.ColumnName.ToString = "Description" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, catSub, Brushes.Black, xpos, ypos)
                    xpos += cat + 30
                ElseIf col.ColumnName.ToString = "Warehouse" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, catSub, Brushes.Black, xpos, ypos)
                    xpos += cat
                ElseIf col.ColumnName.ToString = "Location" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, catSub, Brushes.Black, xpos, ypos)
                    xpos += cat
                ElseIf col.ColumnName.ToString = "Qty" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, catSub, Brushes.Black, xpos, ypos)
                    xpos += 75
                ElseIf col.ColumnName.ToString = "Notes" Then
                    e.Graphics.DrawString(col.ColumnName.ToString, catSub, Brushes.Black, xpos, ypos)
                    xpos += cat
                End If
            End If
        Next

        'print rows

        xpos = e.MarginBounds.Left
        ypos += lnHeightSm
        ypos += lnHeightSm

        ' Rows per page is the space from here to 40 above the bottom margin divided by twice the
        ' body line height, rounded by CInt. Example: 500 units free with a line height of 16
        ' gives CInt(15.625) = 16 rows, each advancing one line height.
        linesPerPage = CInt((e.MarginBounds.Bottom - 40 - ypos) / (lnHeight + lnHeight))

        Dim nextline As Integer = 0

        While nextline < linesPerPage

            ' lp is not reset per page, so this test stops at the end of the table on whichever
            ' page it falls.
            If lp = (dtPreview.Rows.Count) Then
                Exit While
            End If


            For a = 0 To dtPreview.Columns.Count - 1
                If Not dtPreview.Columns(a).ColumnMapping = MappingType.Hidden Then
                    If dtPreview.Columns(a).ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(a), catSub, Brushes.Black, xpos, ypos)
                        xpos += cat
                    ElseIf dtPreview.Columns(a).ColumnName.ToString = "Description" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(a), catSub, Brushes.Black, xpos, ypos)
                        xpos += cat + 30
                    ElseIf dtPreview.Columns(a).ColumnName.ToString = "Warehouse" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(a), catSub, Brushes.Black, xpos, ypos)
                        xpos += cat
                    ElseIf dtPreview.Columns(a).ColumnName.ToString = "Location" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(a), catSub, Brushes.Black, xpos, ypos)
                        xpos += cat
                    ElseIf dtPreview.Columns(a).ColumnName.ToString = "Qty" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(a), catSub, Brushes.Black, xpos, ypos)
                        xpos += 75
                    ElseIf dtPreview.Columns(a).ColumnName.ToString = "Notes" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(a), catSub, Brushes.Black, xpos, ypos)
                        xpos += cat
                    End If
                End If
            Next

            ypos += lnHeight
            xpos = e.MarginBounds.Left


            nextline += 1
            lp = lp + 1


        End While

        ' Requests another PrintPage event while rows remain, and that event resumes at row lp.
        If lp < dtPreview.Rows.Count Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

        'fixed at the bottom

        ypos += lnHeightSm
        Dim startsumm As System.Drawing.Point
        Dim lastsumm As System.Drawing.Point
        startsumm = New System.Drawing.Point(e.MarginBounds.Left, CInt(ypos))
        lastsumm = New System.Drawing.Point(e.MarginBounds.Right, CInt(ypos))

        e.Graphics.DrawLine(p1, startsumm, lastsumm)
        ypos += lnHeight

        xpos = e.MarginBounds.Left
        xpos = e.MarginBounds.Left
        ' Footer at the bottom margin, as on the debit note, plus a page number near the right
        ' edge.
        ypos = e.MarginBounds.Bottom
        cat = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / 3)

        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(dtIndex.Rows(i).Item("AccountID").ToString + "   Reg No: " + My.Settings.RegNo, catBody1, System.Drawing.Brushes.Black, xpos, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(dtIndex.Rows(i).Item("AccountID").ToString, catBody1, System.Drawing.Brushes.Black, xpos, e.MarginBounds.Bottom)
        End If

        xpos += cat + 75
        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " + My.Settings.VatNo, catBody1, System.Drawing.Brushes.Black, xpos, ypos)
        End If

        xpos += cat
        ' pc increases once per page across events, giving 1, 2, 3 and so on.
        pc += 1
        e.Graphics.DrawString("Page: " + pc.ToString, catBody1, System.Drawing.Brushes.Black, e.MarginBounds.Right - 40, ypos)
        xpos += cat
        catHead.Dispose()
        catBody.Dispose()
        catSub.Dispose()
        catBody1.Dispose()
        p.Dispose()
        p1.Dispose()

    End Sub


    ''' <summary>
    ''' Only marks the event handled, so it does not bubble to parent handlers.
    ''' </summary>
    Private Sub NumericPrintCopies_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only cmbDecimals index 0 (2 places) or 1 (4 places) changes the pair; any other value keeps
    ''' the current one.
    ''' </summary>
    Private Sub setDecimalPoints()
        If cmbDecimals.SelectedIndex = 0 Then
            decimalsInv = 2
            strRoundDec = "N2"
        ElseIf cmbDecimals.SelectedIndex = 1 Then
            decimalsInv = 4
            strRoundDec = "N4"
        End If
    End Sub


    Private Sub cmbDecimals_SelectionChanged(sender As Object, e As RoutedEventArgs)
        ' Ignored while lf is 0, so restoring the combo at start-up does not apply the setting;
        ' only later user changes update decimalsInv and strRoundDec.
        If lf = 0 Then Exit Sub
        setDecimalPoints()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Fills cmbSearchIndex from "&lt;page name&gt;index99.txt" in the application folder, one
    ''' entry per line, newest first as saveIndexes wrote them. A missing file is logged with False
    ''' as the last argument, unlike most errors on this page.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim file As System.IO.StreamReader
            file = New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\" & Name & "index99.txt", True)
            While file.Peek <> -1
                cmbSearchIndex.Items.Add(file.ReadLine)
            End While
            file.Close()

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, False)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the index of the dtCodes row whose TaxCodeID matches, loading the codes from the
    ''' remote service only while the cache is empty. When nothing matches or loading throws, it
    ''' shows "Tax code not defined" and returns -1.
    ''' </summary>
    Private Function taxCodeRowIndex(taxCodeID As Integer) As Integer

        Try
            If dtCodes.Rows.Count = 0 Then
                Dim Bse As IBse = CType(Activator.GetObject( _
                   GetType(IBse), locationURI _
                                        ), IBse)
                dtCodes = Bse.loadTxCodes(My.Settings.UserID, m_UserS).Copy
            End If

            Dim i As Integer
            For i = 0 To dtCodes.Rows.Count - 1
                If dtCodes.Rows(i).Item("TaxCodeID") = taxCodeID Then
                    Return i
                End If
            Next

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable load rates"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        Forms.MessageBox.Show("Tax code not defined", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return -1

    End Function

    ''' <summary>
    ''' Defines the tax line columns and binds cmbAddTaxes to the table's default view with Total as
    ''' the display text. Rows that getTaxes and addTaxCode add therefore appear in the combo
    ''' without rebinding.
    ''' </summary>
    Private Sub tableSchema()
        dtInvoiceTaxCodes.Columns.Add("TaxShipping", GetType(Boolean))
        dtInvoiceTaxCodes.Columns.Add("Accum", GetType(Boolean))
        dtInvoiceTaxCodes.Columns.Add("Standard", GetType(Integer))
        dtInvoiceTaxCodes.Columns.Add("TaxCodeID", GetType(Integer))
        dtInvoiceTaxCodes.Columns.Add("TaxCode", GetType(String))
        dtInvoiceTaxCodes.Columns.Add("TaxRate", GetType(Decimal))
        dtInvoiceTaxCodes.Columns.Add("Tax", GetType(Decimal))
        dtInvoiceTaxCodes.Columns.Add("Total", GetType(String))
        dtInvoiceTaxCodes.Columns.Add("ReCalc", GetType(Integer))

        cmbAddTaxes.DisplayMemberPath = "Total"
        cmbAddTaxes.ItemsSource = dtInvoiceTaxCodes.DefaultView

    End Sub
    ''' <summary>
    ''' Creates the six dtPreview columns and matching grid columns. AutoGenerateColumns is off, so
    ''' only these columns appear, bound by DataPropertyName. Their order matters:
    ''' dgvPreview_EditingControlShowing treats column index 3 as Location.
    ''' </summary>
    Private Sub setdgvPreview_Style()

        dtPreview.Columns.Add("ItemNumber", GetType(String))
        dtPreview.Columns.Add("Description", GetType(String))
        dtPreview.Columns.Add("Warehouse", GetType(String))
        dtPreview.Columns.Add("Location", GetType(String))
        dtPreview.Columns.Add("Qty", GetType(Integer))
        dtPreview.Columns.Add("Notes", GetType(String))

        With dgvPreview
            .EditMode = Forms.DataGridViewEditMode.EditOnEnter
            .BorderStyle = Windows.Forms.BorderStyle.None
            .SelectionMode = Forms.DataGridViewSelectionMode.FullRowSelect

            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            'columns
            Dim dgc As New DataGridViewTextBoxColumn()

            ' ItemNumber, Description and Warehouse are read-only, while Location, Qty and Notes
            ' can be edited. Warehouse is filled from the location lookups in CellValidating and
            ' EditingControlShowing.
            dgc.DataPropertyName = "ItemNumber"
            dgc.HeaderText = "ItemNumber"
            dgc.Name = "ItemNumber"
            dgc.ReadOnly = True
            dgc.FillWeight = 85
            .Columns.Add(dgc)

            Dim strDesc As New DataGridViewTextBoxColumn()
            strDesc.DataPropertyName = "Description"
            strDesc.HeaderText = "Description"
            strDesc.Name = "Description"
            strDesc.FillWeight = 100
            strDesc.ReadOnly = True
            .Columns.Add(strDesc)

            Dim strWarehouse As New DataGridViewTextBoxColumn()
            strWarehouse.DataPropertyName = "Warehouse"
            strWarehouse.HeaderText = "Warehouse"
            strWarehouse.Name = "Warehouse"
            strWarehouse.FillWeight = 85
            strWarehouse.ReadOnly = True
            .Columns.Add(strWarehouse)

            Dim StrLocation As New DataGridViewTextBoxColumn()
            StrLocation.DataPropertyName = "Location"
            StrLocation.HeaderText = "Location"
            StrLocation.FillWeight = 100
            StrLocation.Name = "Location"
            .Columns.Add(StrLocation)

            Dim dgcl As New DataGridViewTextBoxColumn()
            dgcl.DataPropertyName = "Qty"
            dgcl.HeaderText = "Qty"
            dgcl.FillWeight = "75"
            dgcl.Name = "Qty"
            .Columns.Add(dgcl)

            Dim qty As New DataGridViewTextBoxColumn()
            qty.DataPropertyName = "Notes"
            qty.Name = "Notes"
            qty.FillWeight = 200
            qty.HeaderText = "Notes"
            .Columns.Add(qty)

        End With

        ' The table is bound after the explicit columns exist, so the grid uses them instead of
        ' generating its own.
        dgvPreview.DataSource = dtPreview

    End Sub

    Private Sub cmbSearchFilter_SelectionChanged(sender As Object, e As RoutedEventArgs)
        ' Ignored while lists are being refilled; otherwise it only marks the event handled.
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Shows the server-supplied Row and Count for the selected account, then reloads the balance
    ''' and recomputes totals. The order matters: getTaxes, called by linesTotals, reads
    ''' dtSupplierCodes, which loadAccountBalance has just replaced for this supplier.
    ''' </summary>
    Private Function indexBinding() As Boolean

        lblRowCount.Text = "Row 0 of 0"

        Dim i As Integer

        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then Return False


        Try
            lblRowCount.Text = "Row " + dtIndex.Rows(i).Item("Row").ToString + " of " + dtIndex.Rows(i).Item("Count").ToString

            loadAccountBalance()
            linesTotals()

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Fetches the neighbouring page of index rows when navigation passes either end of
    ''' cmbAccountIDs. dir 0 comes from Previous and sends the first listed row's key; dir 1 comes
    ''' from Next and sends the last row's key. The key is AccountID in mode 0 or AccountName in
    ''' mode 1, following chkSearchBy.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim adminSupplier As IadminSupplier = CType(Activator.GetObject( _
                  GetType(IadminSupplier), locationURI), IadminSupplier)

            Dim dt As New DataTable

            Dim i As Integer

            i = cmbAccountIDs.SelectedIndex
            ' An empty list stops here even though i is replaced just below.
            If i < 0 Then Return False
            If dir = 0 Then
                i = 0
            Else
                i = cmbAccountIDs.Items.Count - 1
            End If


            If chkSearchBy.IsChecked = False Then
                dt = adminSupplier.indexNext(dtIndex.Rows(i).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dt = adminSupplier.indexNext(dtIndex.Rows(i).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If

            ' An empty result leaves the list and selection as they were, so the user simply stays
            ' at the end.
            If dt.Rows.Count > 0 Then
                Dim row As DataRow
                Dim cnt As Integer
                ' lf is 0 while the combo is cleared and refilled, so
                ' cmbAccountIDs_SelectionChanged does not run against a list being rebuilt.
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema; the ImportRow loop then adds rows in the same
                ' order as the combo items.
                dtIndex = dt.Clone
                cmbAccountIDs.Items.Clear()

                For Each row In dt.Rows
                    dtIndex.ImportRow(row)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(cnt, row("AccountID"), row("AccountName"), ""))
                    cnt = cnt + 1
                Next

                ' Selecting with lf back at 1 fires cmbAccountIDs_SelectionChanged, which loads
                ' the balance and totals. Next lands on the new page's first row and Previous on
                ' its last, so the movement continues in the same direction.
                lf = 1
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If

                dtIndex.AcceptChanges()
            End If

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    Private Sub btnIndexFind_Click(sender As Object, e As EventArgs)
        ' Searches with whatever text is typed in the search box.
        findIndex(cmbSearchIndex.Text)
    End Sub
    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        ' Escape or Return runs the search with the typed text and stops the key from going
        ' further.
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If

    End Sub
    Private Sub cmbSearchIndex_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Picking a history entry runs a search with it. findIndex sets lf to 0 before reordering
        ' this list, so its own insert does not start another search.
        If lf = 0 Then Exit Sub

        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems.Item(0).ToString)
        End If

        e.Handled = True

    End Sub
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As RoutedEventArgs)
        ' A user selection refreshes balance, taxes and totals, then the tab view. Programmatic
        ' refills are skipped through lf.
        If lf = 0 Then Exit Sub

        indexBinding()

        Dim Item1 As TabItem
        Item1 = CType(TabControl1.SelectedItem, TabItem)

        loadPage(Item1.Name.ToString)
        e.Handled = True

    End Sub
    Private Sub btnGo_Click(sender As Object, e As EventArgs)

        ' Searches with the combo's text, so a typed account can be looked up directly.
        findIndex(cmbAccountIDs.Text)

    End Sub

    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Searches the supplier index by name when chkSearchBy is checked, otherwise by numeric
    ''' account ID. On a hit it replaces dtIndex, moves the search text to the top of the history,
    ''' refills cmbAccountIDs with lf at 0, and selects the first account. It then calls
    ''' indexBinding and loadPage itself, because that selection change was muted.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim adminSupplier As IadminSupplier = CType(Activator.GetObject( _
              GetType(IadminSupplier), locationURI), IadminSupplier)
            Dim dt As New DataTable

            ' Mode 1 is passed with name search and mode 0 with ID search; loadNext pairs these
            ' modes with AccountName and AccountID.
            If chkSearchBy.IsChecked = True Then
                dt = adminSupplier.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If Not IsNumeric(FindString) Then
                    Forms.MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dt = adminSupplier.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                ' Copy keeps the rows, so row n matches the combo item added for it below.
                dtIndex = dt.Copy
                Dim i As Integer
                lf = 0

                ' Removing before inserting at 0 keeps one copy of each search string, newest
                ' first; saveIndexes later writes at most 25 of them.
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""

                cmbAccountIDs.Items.Clear()
                For i = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(i, dtIndex.Rows(i).Item("AccountID"), dtIndex.Rows(i).Item("AccountName"), "Index"))
                Next

                If cmbAccountIDs.Items.Count > 0 Then
                    cmbAccountIDs.SelectedIndex = 0
                End If

                lf = 1
                indexBinding()   'display numbers

                Dim Item1 As TabItem
                Item1 = CType(TabControl1.SelectedItem, TabItem)

                loadPage(Item1.Name.ToString)

            Else
                ' When nothing is found, the current list, selection and totals are left as they
                ' were.
                Forms.MessageBox.Show("Account not found.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Exit Sub
        End Try
    End Sub
    Private Sub btnIndexPrevious_Click(sender As Object, e As EventArgs)
        ' Moves up within the list, or at the first item asks loadNext for the previous page.
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If

    End Sub
    Private Sub btnIndexNext_Click(sender As Object, e As EventArgs)

        ' Moves down within the list, or at the last item asks loadNext for the next page. With an
        ' empty list both sides equal -1, and loadNext returns early.
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If

    End Sub

    ''' <summary>
    ''' Fetches the supplier's balance and extra taxes (entity type 2). The label shows Bal rounded
    ''' to 4 places, formatted N2, with its Dr or Cr prefix and the currency symbol. Table 0
    ''' replaces dtSupplierCodes. If the call or the row access throws, dtSupplierCodes keeps its
    ''' previous rows.
    ''' </summary>
    Private Sub loadAccountBalance()

        Try
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then Exit Sub

            Dim glGet As New glGetData

            dsBalance.Clear()
            dsBalance = glGet.AdditionalTaxesBalance(dtIndex.Rows(i).Item("AccountID"), 2, My.Settings.UserID, m_UserS).Copy 'supplier taxes balance

            Dim prf As String = dsBalance.Tables(1).Rows(0).Item("Prefix")
            Dim bal1 As Decimal = Decimal.Round(CDec(dsBalance.Tables(1).Rows(0).Item("Bal")), 4)

            lblBalance.Text = "Balance: " + prf + " " + dtIndex.Rows(i).Item("CurrencySymbol") + " " + bal1.ToString("N2")
            If prf = "Dr" Then
                bal1 = -bal1
            End If

            dtSupplierCodes.Clear()
            dtSupplierCodes = dsBalance.Tables(0).Copy   'supplier taxes

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to get supplier balance "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the address editor for the selected supplier as entity type 2. Nothing here is
    ''' reloaded afterwards, because printLoadData reads addresses fresh on each post.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(sender As Object, e As EventArgs)
        Dim i As Integer

        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If

        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub

        Dim frmAdrD As New frmAdrDetailsDLG
        frmAdrD.UserID = My.Settings.UserID
        frmAdrD.UserS = m_UserS
        frmAdrD.AccountID = dtIndex.Rows(i).Item("AccountID")
        frmAdrD.AccountName = dtIndex.Rows(i).Item("AccountName")
        frmAdrD.EntityType = 2

        frmAdrD.ShowDialog()

        If frmAdrD.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        frmAdrD.Dispose()

    End Sub


    Private Sub TabControl1_SelectionChanged(sender As Object, e As RoutedEventArgs)
        ' Tab changes only reach loadPage once the page has finished its start-up search.
        If lf = 0 Then Exit Sub

        Dim Item1 As TabItem
        Item1 = CType(TabControl1.SelectedItem, TabItem)

        loadPage(Item1.Name.ToString)
        e.Handled = True

    End Sub
    ''' <summary>
    ''' tabname is not used. It only shows lblNoteReference, setting the wait cursor around the
    ''' change.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        lblNoteReference.Visibility = Windows.Visibility.Visible

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub cmbAddTaxes_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbDefaultCodes_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Rebuilds dtInvoiceTaxCodes from scratch. First the supplier's default code is applied to the
    ''' net value, then addTaxCode adds one line per dtSupplierCodes row. accum keeps a running
    ''' total of those supplier lines only, so Accum rows are taxed on net plus earlier extra taxes.
    ''' Example: net 100, default rate 20, row A at 10% and row B at 5% with Accum give 20, 10 and
    ''' 5.5, totalling 35.5.
    ''' </summary>
    Private Function getTaxes(taxcodeID As Integer) As Decimal
        Try
            dtInvoiceTaxCodes.Clear()
            Dim netVal As Decimal
            Dim taxableVal As Decimal
            Dim i As Integer
            Dim accum As Decimal

            i = cmbAccountIDs.SelectedIndex
            ' An early exit returns the Function's default of 0. After a caught exception,
            ' execution falls through to the final Return and gives the sum of the lines built so
            ' far.
            If i < 0 Then Exit Function

            ' taxCodeRowIndex returns a row index into dtCodes, not a rate. -1 means the code is missing,
            ' and taxCodeRowIndex has already shown its own message.
            Dim rate As Integer = taxCodeRowIndex(taxcodeID)
            If rate = -1 Then
                Forms.MessageBox.Show("Default supplier tax code not found", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            ' CDec throws on non-numeric text; linesTotals normalises the text to "0.00" before
            ' calling here.
            netVal = CDec(txtNetValue.Text)  'normal rate
            If dtCodes.Rows(rate).Item("TaxShipping") Then
                taxableVal = netVal + 0
            Else
                taxableVal = netVal
            End If

            Dim rowD As DataRow = dtInvoiceTaxCodes.NewRow
            ' The default line is marked Standard 1 and inserted at position 0, so it shows first
            ' in cmbAddTaxes.
            rowD("ReCalc") = 1
            rowD("Standard") = 1
            rowD("TaxCode") = dtCodes.Rows(rate).Item("TaxCode")
            rowD("TaxCodeID") = dtCodes.Rows(rate).Item("TaxCodeID")
            rowD("TaxRate") = dtCodes.Rows(rate).Item("TaxRate")
            ' Tax is stored rounded to 4 places, and the label shows the same product formatted
            ' N4. Example: rate 20 on net 12.345 gives 2.469.
            rowD("Tax") = Decimal.Round((dtCodes.Rows(rate).Item("TaxRate") * taxableVal / 100), 4)
            rowD("Accum") = 0
            rowD("TaxShipping") = dtCodes.Rows(rate).Item("TaxShipping")
            rowD("Total") = dtCodes.Rows(rate).Item("TaxCode") + "  Tax: " + (dtCodes.Rows(rate).Item("TaxRate") * taxableVal / 100).ToString("N4")

            dtInvoiceTaxCodes.Rows.InsertAt(rowD, 0)
            dtInvoiceTaxCodes.AcceptChanges()

            ' Each row starts from the bare net value; only rows flagged Accum add the running
            ' total of the supplier taxes before them.
            For i = 0 To dtSupplierCodes.Rows.Count - 1   'generate taxes from supplier tax code
                taxableVal = netVal
                If dtSupplierCodes.Rows(i).Item("TaxShipping") = True Then
                    taxableVal = netVal + 0
                End If
                If dtSupplierCodes.Rows(i).Item("Accum") = True Then
                    taxableVal = taxableVal + accum
                End If

                ' ReCalc 1 taxes the net value (plus accum). Any other ReCalc charges the row's
                ' stored Tax as entered.
                If dtSupplierCodes.Rows(i).Item("ReCalc") = 1 Then
                    accum = accum + addTaxCode(taxableVal, dtSupplierCodes.Rows(i).Item("TaxCodeID"), dtSupplierCodes.Rows(i).Item("TaxShipping"), dtSupplierCodes.Rows(i).Item("Accum"), dtSupplierCodes.Rows(i).Item("Standard"))
                Else
                    accum = accum + addTaxCode(CDec(dtSupplierCodes.Rows(i).Item("Tax")), dtSupplierCodes.Rows(i).Item("TaxCodeID"), dtSupplierCodes.Rows(i).Item("TaxShipping"), dtSupplierCodes.Rows(i).Item("Accum"), dtSupplierCodes.Rows(i).Item("Standard"), True)
                End If

            Next

            ' Selects the first line so the combo shows a tax line rather than nothing.
            If cmbAddTaxes.Items.Count > 0 Then
                cmbAddTaxes.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to calculate taxes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

        Return (Decimal.Round(totalTax(), 4))

    End Function
    ''' <summary>
    ''' Sum of the Tax column over all lines, rounded to 4 places. It returns 0 for an empty table,
    ''' for example after a chkNoTax click.
    ''' </summary>
    Private Function totalTax() As Decimal
        Dim i As Integer
        Dim tx As Decimal
        For i = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            tx = dtInvoiceTaxCodes.Rows(i).Item("Tax") + tx
        Next
        Return (Decimal.Round(tx, 4))
    End Function

    ''' <summary>
    ''' Appends one tax line and returns its tax so getTaxes can keep its running total. Normally
    ''' val is the taxable amount and tax is rate times val over 100, rounded to 4 places. Standard
    ''' 99 labels the line "Item", and 299, set on rows from btnAdditionalTaxes_Click, labels it
    ''' "Add". Added lines are stored with ReCalc 0.
    ''' </summary>
    Private Function addTaxCode(ByVal val As Decimal, ByVal taxCodeID As Integer, ByVal taxShipping As Boolean, ByVal accum As Boolean, ByVal standard As Integer, Optional ByVal asEntered As Boolean = False) As Decimal

        ' rate here is a dtCodes row index, not a percentage.
        Dim rate As Integer = taxCodeRowIndex(taxCodeID)
        ' With asEntered, val is the tax amount itself and is charged as entered.
        Dim tax As Decimal = If(asEntered, Decimal.Round(val, 4), Decimal.Round((dtCodes.Rows(rate).Item("TaxRate") * val / 100), 4))

        Dim rowTx As DataRow = dtInvoiceTaxCodes.NewRow
        rowTx("Standard") = standard
        rowTx("Accum") = accum  ' sum tax value so far
        rowTx("TaxShipping") = taxShipping
        rowTx("TaxCodeID") = dtCodes.Rows(rate).Item("TaxCodeID")
        rowTx("TaxRate") = dtCodes.Rows(rate).Item("TaxRate")
        rowTx("ReCalc") = 0
        rowTx("Tax") = tax

        If standard = 99 Then
            ' The "####.00" format drops the leading zero for amounts under 1, for example 0.5
            ' shows as ".50", while getTaxes labels its default line with N4.
            rowTx("Total") = "Item " + dtCodes.Rows(rate).Item("TaxCode") + " Tax: " + Format(tax, "####.00")
            rowTx("TaxCode") = "Item " + dtCodes.Rows(rate).Item("TaxCode")
        ElseIf standard = 299 Then
            rowTx("Total") = "Add " + dtCodes.Rows(rate).Item("TaxCode") + " Tax: " + Format(tax, "####.00")
            rowTx("TaxCode") = "Add " + dtCodes.Rows(rate).Item("TaxCode")
        Else
            rowTx("Total") = dtCodes.Rows(rate).Item("TaxCode") + " Tax: " + Format(tax, "####.00")
            rowTx("TaxCode") = dtCodes.Rows(rate).Item("TaxCode")
        End If

        dtInvoiceTaxCodes.Rows.Add(rowTx)
        dtInvoiceTaxCodes.AcceptChanges()

        If cmbAddTaxes.Items.Count > 0 Then
            cmbAddTaxes.SelectedIndex = 0
        End If

        Return tax
    End Function

    ''' <summary>
    ''' Replaces a non-numeric net value with "0.00" even when no account is selected, then computes
    ''' taxes from the supplier's default TaxCodeID. It writes the total as net plus tax in N2.
    ''' Example: net 100 with tax 35.5 shows 135.50, and the tooltip shows the tax as 35.50.
    ''' </summary>
    Private Sub linesTotals()
        Try

            If Not IsNumeric(txtNetValue.Text) Then
                txtNetValue.Text = "0.00"
            End If

            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then
                Exit Sub
            End If

            ' Row i of dtIndex is the selected supplier; its currency symbol labels the net, tax
            ' and total fields.
            Dim cur As String = dtIndex.Rows(i).Item("CurrencySymbol")

            lblNetValue.Text = "Net Value " + cur

            Dim totalTx As Decimal
            totalTx = getTaxes(dtIndex.Rows(i).Item("TaxCodeID"))

            lblTotalValue.Text = "Total " + cur
            txtTotalInvoiceValue.Text = (totalTx + CDec(txtNetValue.Text)).ToString("N2")

            lblTax.Text = "Tax " + cur
            lblTax.ToolTip = "Total Tax " + cur + " " + totalTx.ToString("N2")

        Catch ex As Exception
            Dim strError As String = Title + ",  Error - unable to get lines totals."
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub txtNetValue_KeyDown(sender As Object, e As Input.KeyEventArgs)
        ' Enter or Escape in the net value box recalculates taxes and totals.
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Return Then
            linesTotals()
        End If
    End Sub
    Private Sub btnClear_Click(sender As Object, e As EventArgs)
        clearNote()
    End Sub

    Private Sub chkNoTax_Click(sender As Object, e As EventArgs)
        ' Runs on every click, checking or unchecking, and drops all tax lines so the total equals
        ' the net text. The next linesTotals, from an account change, Enter in the net value or an
        ' added tax, rebuilds the lines whatever the box shows.
        dtInvoiceTaxCodes.Clear()
        txtTotalInvoiceValue.Text = txtNetValue.Text

    End Sub

    ''' <summary>
    ''' Clears the form for a new note. The caption goes back to "Status", so the next Post takes a
    ''' new journal number. Added taxes in dtSupplierCodes are dropped until the account is
    ''' reselected and loadAccountBalance reloads them.
    ''' </summary>
    Private Sub clearNote()

        txtNotes.Background = Media.Brushes.White
        txtNetValue.Background = Media.Brushes.White

        txtNetValue.Text = "0.00"
        txtNotes.Text = ""
        txtCaptionText.Text = "Status"
        dtSupplierCodes.Clear()

        txtTotalInvoiceValue.Text = "0.00"
        lblTax.Text = "Tax:"
        chkNoTax.IsChecked = False
        dtInvoiceTaxCodes.Clear()

        lblNoteReference.Text = "Reference"
    End Sub

    Private Function returnNetValue() As Decimal
        ' Net value rounded to 4 places; CDec throws when the text is not numeric.
        Return (Decimal.Round(CDec(txtNetValue.Text), 4))
    End Function

    ''' <summary>
    ''' dtCodes stays empty until taxCodeRowIndex has loaded it once, so this button does nothing before the
    ''' first tax calculation.
    ''' </summary>
    Private Sub btnAdditionalTaxes_Click(sender As Object, e As EventArgs)
        Try
            Using frmTxAdd As New frmAddTaxesDLG()

            ' The dialog gets a copy of the code cache, so its changes do not reach dtCodes.
            frmTxAdd.dtTaxes = dtCodes.Copy
            If dtCodes.Rows.Count = 0 Then
                Exit Sub
            End If

            If Not IsNumeric(txtNetValue.Text) Then Exit Sub

            frmTxAdd.netValue = CDec(txtNetValue.Text)
            frmTxAdd.TotalValue = CDec(txtTotalInvoiceValue.Text)
            frmTxAdd.taxTillNow = totalTax()

            If (frmTxAdd.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                If frmTxAdd.Cancel Then
                    Exit Sub
                End If

                If Not verifyDecimal.valid(frmTxAdd.txtTaxCharged.Text) Then
                    Forms.MessageBox.Show("Tax code not selected", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The new row takes the schema that the balance service gave dtSupplierCodes.
                ' Standard 299 makes addTaxCode label the line "Add".
                Dim row As DataRow = dtSupplierCodes.NewRow
                row.Item("TaxCodeID") = frmTxAdd.TaxCodeID
                row.Item("TaxRate") = frmTxAdd.TaxRate
                row.Item("TaxCode") = frmTxAdd.TaxCode
                row.Item("TaxShipping") = frmTxAdd.TaxShipping
                row.Item("Standard") = 299
                row.Item("Tax") = Decimal.Round(CDec(frmTxAdd.txtTaxCharged.Text), 4)
                row.Item("Accum") = frmTxAdd.chkTaxTotal.Checked 'only used with line items

                ' Unchecked, the tax is recomputed from the net value on every recalculation
                ' (ReCalc 1). Checked, the stored Tax is charged as entered (ReCalc 0).
                If frmTxAdd.chkReCalc.Checked = False Then
                    row.Item("ReCalc") = 1
                Else
                    row.Item("ReCalc") = 0
                End If

                dtSupplierCodes.Rows.Add(row)
                dtSupplierCodes.AcceptChanges()
                ' linesTotals rebuilds every tax line, including this one, and refreshes the
                ' total.
                linesTotals()
            End If
            End Using

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to edit tax codes  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Validates the description and net value, checks for a printer and addresses, and then posts
    ''' the note: journal entry, supplier ledger debit and one tax row per positive tax line. After
    ''' a full post it records the account, so a second click for the same supplier only reprints.
    ''' </summary>
    Private Sub btnPost_Click(sender As Object, e As EventArgs)
        Dim i As Integer
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If

        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub

        Dim result As String = Forms.MessageBox.Show("Save debit note details?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result <> Forms.DialogResult.OK Then
            Exit Sub
        Else
            ' Both fields are reset to white first, so highlights from an earlier failed attempt
            ' clear when the input is now correct.
            txtNotes.Background = Media.Brushes.White
            txtNetValue.Background = Media.Brushes.White

            ' Each failed check marks its field yellow with a tooltip and stops before anything is
            ' posted.
            If txtNotes.Text = "" Then
                txtNotes.ToolTip = "Description must be provided"
                txtNotes.Background = Media.Brushes.Yellow

                Exit Sub
            ElseIf Not IsNumeric(txtNetValue.Text) Then
                txtNetValue.ToolTip = "Value must be entered in a ##.00 format"
                txtNetValue.Background = Media.Brushes.Yellow
                Exit Sub

            ElseIf CDec(txtNetValue.Text) <= 0 Then
                txtNetValue.ToolTip = "Value cannot be negative or zero"
                txtNetValue.Background = Media.Brushes.Yellow
                Exit Sub
            End If
        End If

        ' Checked before posting, so a note is not posted when no printer exists to print it.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Title)
            Exit Sub
        End If

        Dim gL As glTransactions
        Dim dtJournal As DataTable
        Dim j As Integer

        Try
            ' Missing Accounts addresses stop the post as well as the print, since this runs
            ' first.
            If Not printLoadData() Then
                Exit Sub
            End If

            ' The caption doubles as the posted flag. Once it reads "Debit Note Saved", Post only
            ' reprints while the same supplier is selected. clearNote resets it to "Status". A
            ' failure before the end leaves it
            ' unchanged, so the next Post takes a new journal number and posts from the start.
            If txtCaptionText.Text <> "Debit Note Saved" OrElse DebitNoteAccountID <> dtIndex.Rows(i).Item("AccountID").ToString Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim jp As New getJournalNo
                ' A False from fetch stops the post before any journal number is used.
                If jp.fetch(My.Settings.UserID, m_UserS) = False Then
                    Exit Sub
                End If

                JournalNo = jp.JournalNo
                DebitNoteNo = "Dr-" + JournalNo

                lblNoteReference.Text = "Debit Note: " + DebitNoteNo

                gL = New glTransactions
                ' The journal's net is the total minus tax, and its tax is totalTax, both rounded
                ' to decimalsInv. Example: total 135.50 and tax 35.5 give 100.00 and 35.50.
                gL.addJournalPostPJR(dtIndex.Rows(i).Item("AccountID"), DebitNoteNo, "PL" + JournalNo, Decimal.Round(CDec(txtTotalInvoiceValue.Text) - totalTax(), decimalsInv), Decimal.Round(totalTax(), decimalsInv), 0, txtNotes.Text, dtIndex.Rows(i).Item("CurrencyID"), 0, 0, My.Settings.UserID, m_UserS)

                ' The supplier ledger is debited with net plus tax under the "PR" reference,
                ' rounded to decimalsInv.
                If Not gL.addLedgerPostPL(dtIndex.Rows(i).Item("AccountID"), Decimal.Round(CDec(txtNetValue.Text) + totalTax(), decimalsInv), "Debit Note: " + DebitNoteNo, "Debit", "PR" + JournalNo, My.Settings.UserID, m_UserS) Then
                    Exit Sub
                End If

                dtJournal = New DataTable
                ' Clone takes only the column layout of gL.dtTransactions; the rows are built
                ' below.
                dtJournal = gL.dtTransactions.Clone
                For j = 0 To dtInvoiceTaxCodes.Rows.Count - 1
                    ' Only positive tax lines become rows, each divided by the supplier's
                    ' ConversionRate and rounded to decimalsInv. Example: tax 35.5 at rate 1.25
                    ' gives 28.40.
                    If dtInvoiceTaxCodes.Rows(j).Item("Tax") > 0 Then
                        Dim row As DataRow = dtJournal.NewRow
                        row.Item("Tax") = Decimal.Round((dtInvoiceTaxCodes.Rows(j).Item("Tax") / dtIndex.Rows(i).Item("ConversionRate")), decimalsInv)
                        row.Item("TaxCodeID") = dtInvoiceTaxCodes.Rows(j).Item("TaxCodeID")
                        row.Item("Reference") = "Dr-" + JournalNo
                        row.Item("JournalNo") = "PR" + JournalNo
                        row.Item("InputOutput") = 0
                        row.Item("DebitCredit") = "Credit"
                        row.Item("CurrencyID") = dtIndex.Rows(i).Item("CurrencyID")
                        row.Item("AccountID") = dtIndex.Rows(i).Item("AccountID")

                        dtJournal.Rows.Add(row)
                    End If
                Next

                dtJournal.AcceptChanges()

                If Not gL.postToJournalTax(dtJournal, My.Settings.UserID, m_UserS) Then
                    Exit Sub
                End If
                ' Set only after all posting steps, together with the account ID that the reprint
                ' check compares.
                txtCaptionText.Text = "Debit Note Saved"
                DebitNoteAccountID = dtIndex.Rows(i).Item("AccountID").ToString
            End If

            ' Runs both after a new post and as a reprint of an already saved note.
            printReturnNote()

        Catch ex As Exception
            Dim strError As String = Title + " ,  Error - unable to save debit note details.  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    Private Sub btnGoItem_Click(sender As Object, e As EventArgs)
        ' Looks up the typed item; no warehouse or location is passed, so loadItem flags Location
        ' as missing.
        getItem(txtItemNo.Text, "", "")
    End Sub

    Private Sub btnAddNewItem_Click(sender As Object, e As EventArgs)

        ' The selection dialog returns an item together with a store and location, so the row it
        ' adds can pass validation without further edits.
        Using frmfs As New frmSelectItemIndexOEDialog
        frmfs.UserID = My.Settings.UserID
        frmfs.UserS = m_UserS
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        frmfs.ShowDialog()
        If frmfs.DialogResult = Windows.Forms.DialogResult.OK Then
            If frmfs.cancel Then
                Exit Sub
            End If
            ' lf is 0 while the item number box is set programmatically, then restored.
            lf = 0
            txtItemNo.Text = frmfs.ItemNo
            lf = 1
            loadItem(frmfs.ItemNo, frmfs.ItemDesc, "", frmfs.StoreName, frmfs.StoreLocation)

        End If
        End Using
    End Sub

    Private Sub btnViewAdditionalSearch_Click(sender As Object, e As EventArgs)
        ' Search dialog; the chosen item number goes through getItem, which verifies it and adds a
        ' row without location.
        Using frmf As New frmInvSearch1
        frmf.UserID = My.Settings.UserID
        frmf.UserS = m_UserS
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        frmf.ShowDialog()
        If frmf.DialogResult = Windows.Forms.DialogResult.OK Then
            If frmf.Cancel Then
                Exit Sub
            End If
            lf = 0
            txtItemNo.Text = frmf.findItem
            lf = 1
            getItem(frmf.findItem, "", "")
        End If
        End Using
    End Sub

    Private Sub txtItemNo_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        ' Escape or Return adds the typed item through getItem.
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Return Then
            getItem(txtItemNo.Text, "", "")
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Verifies the item number remotely. When it is unknown, it lets the user pick from findItem's
    ''' results and verifies that choice. A verified item is added through loadItem; an empty choice
    ''' adds nothing, and errors are logged.
    ''' </summary>
    Private Function getItem(ByVal ItemNo As String, ByVal StoreName As String, ByVal StoreLocation As String) As Boolean
        If ItemNo Is Nothing Then
            ItemNo = ""
        End If

        Try
            Dim ii As IitemIndex = CType(Activator.GetObject( _
                GetType(IitemIndex), locationURI), IitemIndex)
            Dim dtItemsArdays As New DataTable

            dtItemsArdays = ii.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy

            If dtItemsArdays.Rows.Count = 0 Then
                ItemNo = findItem(ItemNo)
                If ItemNo = "" Then
                    Exit Function
                Else
                    dtItemsArdays = ii.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
                End If
            End If
            loadItem(dtItemsArdays.Rows(0).Item("ItemNumber"), dtItemsArdays.Rows(0).Item("ItemDesc"), dtItemsArdays.Rows(0).Item("SupplierDesc"), StoreName, StoreLocation)

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to get item data (2)  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists items matching findString in frmFindItem and returns the first column of the chosen
    ''' row. It returns "" when nothing matches, the dialog is not confirmed (Exit Try falls through
    ''' to the final Return), no row is current, or an error occurs.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        ' search items
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim ii As IitemIndex = CType(Activator.GetObject( _
                               GetType(IitemIndex), locationURI), IitemIndex)
            Dim dtItemsFind As New DataTable

            dtItemsFind = ii.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy

            If dtItemsFind.Rows.Count > 0 Then
                Using frmf As New frmFindItem
                frmf.DataGrid1.DataSource = dtItemsFind
                If frmf.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    Exit Try
                End If

                Dim rowIndex As Integer
                rowIndex = frmf.DataGrid1.CurrentRowIndex
                If rowIndex < 0 Then
                    Return ""
                Else
                    Return frmf.DataGrid1.Item(rowIndex, 0)
                End If
                End Using
            Else
                Forms.MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return ""
            End If

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return ""
        End Try
        Return ""


    End Function

    ''' <summary>
    ''' Inserts a new row at the top of dtPreview with Qty 0 and column errors on Qty, and on
    ''' Location when it is empty. These errors keep dtPreview.HasErrors True until validateDebits
    ''' clears and rechecks each row.
    ''' </summary>
    Private Function loadItem(ByVal ItemNumber As String, ByVal ItemDesc As String, ByVal Desc2 As String, ByVal StoreName As String, ByVal StoreLocation As String) As Boolean

        Dim row As DataRow = dtPreview.NewRow
        row.Item("ItemNumber") = ItemNumber
        row.Item("Description") = ItemDesc
        row.Item("Notes") = ""

        row.Item("Warehouse") = StoreName
        row.Item("Location") = StoreLocation

        If row.Item("Location") = "" Then
            row.SetColumnError("Location", "Location not selected")
        End If
        row.Item("Qty") = 0
        row.SetColumnError("Qty", "Qty must be specified")

        dtPreview.Rows.InsertAt(row, 0)
        dtPreview.AcceptChanges()

        ' Makes the new top row current, then refreshes the row label.
        dgvPreview.CurrentCell = dgvPreview.Rows(0).Cells(0)
        setTextPositionItem()

        Return True
    End Function

    ''' <summary>
    ''' Shows the 1-based position of the current grid row, for example index 2 of 5 rows gives "Row
    ''' 3 of 5". It shows 0 when no row is selected. With an empty table it returns after resetting
    ''' the tooltip and leaves the previous text.
    ''' </summary>
    Private Sub setTextPositionItem()
        lblRowItem.ToolTip = "Index"

        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If

        ' index
        Dim rowIndex As Integer = -1

        If dgvPreview.SelectedRows.Count > 0 Then
            rowIndex = dgvPreview.CurrentRow.Index()
        End If

        lblRowItem.Text = "Row " + (rowIndex + 1).ToString + " of " + dtPreview.Rows.Count.ToString

        If rowIndex >= 0 Then
            lblRowItem.ToolTip = "Index - selected item:  " + dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        End If

        txtCurrentRowItem.Text = (rowIndex + 1).ToString

    End Sub
    Private Sub btnNextItem_Click(sender As Object, e As EventArgs)
        ' Moves the current cell one row down; with full-row selection this also selects that row.
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows((dgvPreview.CurrentCell.RowIndex + 1)).Cells(0)
            setTextPositionItem()
        End If
    End Sub

    Private Sub btnPrevItem_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        ' Moves the current cell one row up; at the first row nothing changes.
        If dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows((dgvPreview.CurrentCell.RowIndex - 1)).Cells(0)
            setTextPositionItem()
        End If
    End Sub

    Private Sub btnFindItem_Click(sender As Object, e As EventArgs)

        ' Jumps to a 1-based row number, scrolling it to the top of the grid; numbers above the
        ' row count are ignored.
        If WholeNumber.valid(txtCurrentRowItem.Text) Then
            Dim index As Integer = CInt(txtCurrentRowItem.Text)

            If index <= dgvPreview.Rows.Count Then
                dgvPreview.FirstDisplayedScrollingRowIndex = (index - 1)

                dgvPreview.CurrentCell = dgvPreview.Rows((index - 1)).Cells(0)

                setTextPositionItem()
            End If
        End If
    End Sub
    Private Sub dgvPreview_Click(sender As Object, e As EventArgs) Handles dgvPreview.Click
        ' Refreshes the position label after a click, but only when there are rows.
        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If

        setTextPositionItem()
    End Sub
    Private Sub dgvPreview_Sorted(sender As Object, e As EventArgs) Handles dgvPreview.Sorted
        ' Sorting changes which row is current, so the position label is refreshed.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        setTextPositionItem()
    End Sub

    ''' <summary>
    ''' Checks Qty and Location as they are edited, using remote calls. Qty must parse as a
    ''' non-negative integer and must not exceed LocStock for the row's item and location. Location
    ''' must exist for the item, and its warehouse is then copied into the row. Problems appear only
    ''' as cell ErrorText; the edit itself is never cancelled.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(sender As Object, e As Forms.DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        dgvPreview.Rows(e.RowIndex).ErrorText = ""
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Try
        If dgvPreview.Columns(e.ColumnIndex).Name = "Qty" Then

            Dim newInteger As Integer
            If Not Integer.TryParse(e.FormattedValue.ToString(), newInteger) OrElse newInteger < 0 Then
                dgvPreview.CurrentCell.ErrorText = "Qty must be a number"
            Else
                ' service call to check qty available

                Dim stores As IStores = CType(Activator.GetObject(GetType(IStores), locationURI), IStores)
                Dim dtStores As New DataTable

                dtStores = stores.verifyStoreLocation(dgvPreview.CurrentRow.Cells("ItemNumber").Value, dgvPreview.CurrentRow.Cells("Location").Value, My.Settings.UserID, m_UserS).Copy

                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""

                If dtStores.Rows.Count = 1 Then
                    If e.FormattedValue.ToString > dtStores.Rows(0).Item("LocStock") Then
                        dgvPreview.CurrentRow.Cells("Qty").ErrorText = "Debit Qty unavailable"
                    End If
                Else
                    ' When the item and location do not resolve to exactly one stores row, the
                    ' quantity cannot be checked and is flagged as unavailable.
                    dgvPreview.CurrentRow.Cells("Qty").ErrorText = "Debit Qty unavailable"
                End If

            End If

        ElseIf dgvPreview.Columns(e.ColumnIndex).Name = "Location" Then
            Dim stores As IStores = CType(Activator.GetObject(GetType(IStores), locationURI), IStores)
            Dim dtStores As New DataTable

            dtStores = stores.verifyStoreLocation(dgvPreview.CurrentRow.Cells("ItemNumber").Value, e.FormattedValue.ToString, My.Settings.UserID, m_UserS).Copy

            If dtStores.Rows.Count = 0 Then
                dgvPreview.CurrentCell.ErrorText = "Item - location does not exist"
            Else
                ' Warehouse is taken from the stores row, so it matches the location just entered.
                dgvPreview.CurrentRow.Cells("Warehouse").Value = dtStores.Rows(0).Item("Warehouse")
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
            End If

        End If
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Dim strError As String = Title + " , Error  - unable to verify item location  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try


    End Sub

    ''' <summary>
    ''' Raised when the grid cannot convert or commit a cell value, for example text typed into the
    ''' Integer Qty column.
    ''' </summary>
    Private Sub dgvPreview_DataError(sender As Object, e As Forms.DataGridViewDataErrorEventArgs) Handles dgvPreview.DataError
        If dgvPreview.SelectedRows.Count > 0 Then
            dgvPreview.CurrentCell.ErrorText = "Input Error"
        End If
        Forms.MessageBox.Show("Data entry error ", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Column index 3 is Location in the order set by setdgvPreview_Style. Unless
    ''' chkDoNotDisplayLocSel is checked, starting an edit there opens the location picker for the
    ''' selected row's item. A confirmed choice fills Location and Warehouse; otherwise the cell is
    ''' flagged.
    ''' </summary>
    Private Sub dgvPreview_EditingControlShowing(sender As Object, e As Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvPreview.EditingControlShowing
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If dgvPreview.CurrentCell.ColumnIndex = 3 And e.Control IsNot Nothing Then
            If chkDoNotDisplayLocSel.IsChecked = False Then
                If dgvPreview.SelectedRows.Count = 0 Then
                    Exit Sub
                End If

                Dim invFLDLG As New inv_find_location_win_dlg()

                invFLDLG.m_ItemNumber = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value

                invFLDLG.UserS = m_UserS

                If (invFLDLG.ShowDialog() = True) Then
                    dgvPreview.SelectedRows(0).Cells("Location").Value = invFLDLG.returnLoc
                    dgvPreview.SelectedRows(0).Cells("Warehouse").Value = invFLDLG.returnWarehouse

                    dgvPreview.CurrentCell.ErrorText = "--"
                    dgvPreview.CurrentCell.ErrorText = ""

                    dgvPreview.CurrentRow.Cells("Warehouse").ErrorText = "-"
                    dgvPreview.CurrentRow.Cells("Warehouse").ErrorText = ""

                Else
                    dgvPreview.CurrentCell.ErrorText = "No location selected"

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the location editor for the selected item, putting the item number in both of its
    ''' boxes.
    ''' </summary>
    Private Sub btnViewLocationsItem_Click(sender As Object, e As EventArgs)
        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If

        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Dim locs As New inv_locations_edit_dlg
        locs.txtNewItem.Text = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        locs.txtNewItemLoc.Text = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        locs.UserS = m_UserS
        If locs.ShowDialog = 1 Then
            Exit Sub
        End If

    End Sub

    Private Sub btnRemoveItem_Click(sender As Object, e As EventArgs)
        ' With no rows, the button instead resets the caption through cmdItemsClear.
        If dtPreview.Rows.Count = 0 Then
            cmdItemsClear()
            Exit Sub
        End If

        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        ' Removing the grid row deletes the bound row from dtPreview.
        dgvPreview.Rows.RemoveAt((dgvPreview.SelectedRows(0).Index))
        dtPreview.AcceptChanges()

        setTextPositionItem()

    End Sub
    ''' <summary>
    ''' Empties the item list and resets the caption to "Status", which also lets btnItemsSave_Click
    ''' save again.
    ''' </summary>
    Private Sub cmdItemsClear()
        txtCaptionText.Text = "Status"
        dtPreview.Clear()
        setTextPositionItem()
    End Sub
    ''' <summary>
    ''' After confirmation, validates every row and refuses to save while any row still has an
    ''' error. It then sends dtPreview with the reference and supplier to the returns journal
    ''' service and sets the caption to "Saved". While the caption reads "Saved", later clicks only
    ''' print. This caption is separate from "Debit Note Saved", so the two save flags do not block
    ''' each other.
    ''' </summary>
    Private Sub btnItemsSave_Click(sender As Object, e As EventArgs)

        Dim result As String = Forms.MessageBox.Show("Save preview ? ", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If result = Forms.DialogResult.OK Then

            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then Exit Sub

            If dtPreview.Rows.Count = 0 Then Exit Sub ' nothing set in grid

            If txtCaptionText.Text <> "Saved" Then
                dtPreview.AcceptChanges()

                ' validateDebits returns False only for an empty table or a failed remote call. It
                ' returns True even after flagging rows, which is why HasErrors is checked next.
                If validateDebits() = False Then
                    Exit Sub
                End If

                If dtPreview.HasErrors = True Then
                    Forms.MessageBox.Show("Import errors must be cleared before saving", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtPreview.AcceptChanges()

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Try
                    Dim returnsJournal As IreturnsJournal = CType(Activator.GetObject(GetType(IreturnsJournal), locationURI), IreturnsJournal)
                    Dim dt As New rem_gen.dtDSParameters

                    dt.GeneralPurpose = dtPreview.Copy     'return items
                    dt.strEntity = txtItemsReference.Text
                    dt.AccountID = dtIndex.Rows(i).Item("AccountID")
                    dt.intEntity = 1 'debit 
                    dt.userID = My.Settings.UserID
                    dt.intEntity2 = 7 'audit type 7 (note OE type is 5 and account types are 1 customers, 2suppliers)

                    returnsJournal.rjJournalItemsInsert(dt, My.Settings.UserID, m_UserS)
                Catch ex As Exception
                    ' On failure the caption stays unchanged, so the next click validates and
                    ' sends the list again.
                    ErrorMsgWrite.WriteMsg(Title + " , Error  - unable to save returned items  ", ex.Message, True)
                    Exit Sub
                End Try

                txtCaptionText.Text = "Saved"

            End If

            ' Prints both after a new save and when the list was already saved.
            printReturnNoteItems()

        End If

    End Sub

    Private Sub mnuImportNoLoc_Click(sender As Object, e As EventArgs)
        selectfile("csvNoLocations")
    End Sub
    Private Sub mnuImport_Loc_Qty(sender As Object, e As EventArgs)
        selectfile("csv")
    End Sub

    ''' <summary>
    ''' Appends CSV rows to dtPreview. "csv" takes five fields per line: ItemNumber, Description,
    ''' Warehouse, Location and Qty. "csvNoLocations" takes three, ItemNumber, Description and Qty,
    ''' and leaves Warehouse and Location empty. A line whose first field is "ItemNumber" is skipped
    ''' as a header. Lines with a different number of commas do not match and are skipped without
    ''' notice.
    ''' </summary>
    Private Sub selectfile(ByVal filetype As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim strfile As String
        Try
            If filetype = "csv" Then
                Dim ofdJPG As New OpenFileDialog()
                ofdJPG.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofdJPG.FilterIndex = 2

                If ofdJPG.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim reader As New StreamReader(ofdJPG.OpenFile)

                    If reader Is Nothing Then
                        Forms.MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    strfile = reader.ReadToEnd()
                    reader.Close()

                    dtPreview.BeginLoadData()
                    Dim r1 As New Regex("^([^,]+),([^,]\s*)$")
                    ' Multiline makes ^ and $ work per line, and $ matches before "\n". With
                    ' Windows line endings the "\r" stays in the last field, and TrimEnd removes
                    ' it. Example: "A100,Widget,Main,B2,5" fills all five columns.
                    Dim strPattern As String = "^([^,]+),([^,]*),([^,]*),([^,]*),([^,]*)$"

                    Dim m As Match

                    ' With no matching line at all, nothing is loaded and EndLoadData balances the
                    ' earlier BeginLoadData.
                    If Regex.Matches(strfile, strPattern, RegexOptions.Multiline).Count = 0 Then
                        Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtPreview.EndLoadData()
                        Exit Sub
                    End If

                    For Each m In Regex.Matches(strfile, strPattern, RegexOptions.Multiline)

                        If Not m.Groups(1).Value.ToString = "ItemNumber" Then
                            Dim dr() As Object = {m.Groups(1).Value.ToString, m.Groups(2).Value.ToString.TrimEnd(), m.Groups(3).Value.TrimEnd(), m.Groups(4).Value.TrimEnd(), m.Groups(5).Value.TrimEnd()}
                            ' dtPreview has no primary key, so LoadDataRow appends each row. A Qty
                            ' that cannot convert to Integer makes it throw, which ends the import
                            ' with the file-read error message; rows loaded before that stay.
                            dtPreview.LoadDataRow(dr, False)
                        End If
                    Next

                    Try
                        ' EndLoadData resumes the notifications suspended by BeginLoadData; its
                        ' exceptions are ignored.
                        dtPreview.EndLoadData()
                    Catch
                    End Try

                End If

            ElseIf filetype = "csvNoLocations" Then
                Dim ofdJPG As New OpenFileDialog()
                ofdJPG.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofdJPG.FilterIndex = 2

                If ofdJPG.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim reader As New StreamReader(ofdJPG.OpenFile)

                    If reader Is Nothing Then
                        Forms.MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    strfile = reader.ReadToEnd()
                    reader.Close()

                    dtPreview.BeginLoadData()
                    Dim r1 As New Regex("^([^,]+),([^,]\s*)$")
                    Dim strPattern As String = "^([^,]*),([^,]*),([^,]*)$"

                    Dim m As Match

                    If Regex.Matches(strfile, strPattern, RegexOptions.Multiline).Count = 0 Then
                        Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtPreview.EndLoadData()
                        Exit Sub
                    End If

                    For Each m In Regex.Matches(strfile, strPattern, RegexOptions.Multiline)

                        If Not m.Groups(1).Value.ToString = "ItemNumber" Then
                            ' Field 3 of this format goes into the Qty position, with empty
                            ' Warehouse and Location; validateDebits then flags the missing
                            ' location.
                            Dim dr() As Object = {m.Groups(1).Value.ToString, m.Groups(2).Value.ToString.TrimEnd(), "", "", m.Groups(3).Value.TrimEnd()}
                            dtPreview.LoadDataRow(dr, False)
                        End If
                    Next

                    Try
                        dtPreview.EndLoadData()
                    Catch
                    End Try

                End If

            End If
            ' Runs after either import, even when the file dialog was cancelled, and flags problem
            ' rows on the grid.
            validateDebits()

            setTextPositionItem()
        Catch ex As Exception
            Dim strError As String = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' For each row it clears old errors, replaces DBNull with "" or "0", then checks four things.
    ''' The item must exist, Qty must be whole and no more than LocStock, the item must exist at
    ''' that location, and Warehouse must be a known plant name whose PlantID matches the
    ''' location's. Each problem becomes a column error. The function returns True even when rows
    ''' were flagged.
    ''' </summary>
    Private Function validateDebits() As Boolean
        Try
            If dtPreview.Rows.Count = 0 Then
                Return False
            End If

            Dim dr As DataRow

            Dim dtPlant As New DataTable
            Dim plant As IPlant = CType(Activator.GetObject( _
                                  GetType(IPlant), locationURI), IPlant)

            dtPlant = plant.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
            Dim pView As New DataView(dtPlant)
            ' Sorting on PlantName makes Find look up by warehouse name; the view index it returns
            ' is used with pView(pAdd).Row.
            pView.Sort = "PlantName"

            Dim ii As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim stores As IStores = CType(Activator.GetObject(GetType(IStores), locationURI), IStores)
            Dim dtStores As New DataTable

            Dim rc As Integer = 0

            For Each dr In dtPreview.Rows
                dr.ClearErrors()
                If IsDBNull(dr.Item("ItemNumber")) Then
                    dr.Item("ItemNumber") = ""
                End If
                If IsDBNull(dr.Item("Description")) Then
                    dr.Item("Description") = ""
                End If
                If IsDBNull(dr.Item("Location")) Then
                    dr.Item("Location") = ""
                End If
                If IsDBNull(dr.Item("Qty")) Then
                    dr.Item("Qty") = "0"
                End If
                If IsDBNull(dr.Item("Warehouse")) Then
                    dr.Item("Warehouse") = ""
                End If

                dtStores.Clear()
                ' Each row makes two remote calls, one for the item and one for the item and
                ' location.
                dtStores = ii.verifyItemNumber(dr.Item("ItemNumber"), My.Settings.UserID, m_UserS).Copy
                If dtStores.Rows.Count = 0 Then
                    dr.SetColumnError("ItemNumber", "Invalid Item")
                End If

                If Not WholeNumber.valid(dr.Item("Qty")) Then
                    dr.SetColumnError("Qty", "Stock Qty must be a whole number ")
                End If

                dtStores.Clear()

                dtStores = stores.verifyStoreLocation(dr.Item("ItemNumber"), dr.Item("Location"), My.Settings.UserID, m_UserS).Copy
                If dtStores.Rows.Count = 0 Then
                    dr.SetColumnError("Location", "Item - location does not exist")
                End If

                If dtStores.Rows.Count = 1 And WholeNumber.valid(dr.Item("Qty")) Then
                    ' Example: Qty 8 at a location with LocStock 5 is flagged "Debit Qty
                    ' unavailable"; Qty 5 passes.
                    If dr.Item("Qty") > dtStores.Rows(0).Item("LocStock") Then
                        dr.SetColumnError("Qty", "Debit Qty unavailable")
                    End If
                End If

                If IsDBNull(dr.Item("Warehouse")) Then
                    dr.Item("Warehouse") = ""
                End If
                Dim pAdd As Integer = pView.Find(dr.Item("Warehouse"))

                If pAdd < 0 Then
                    dr.SetColumnError("Warehouse", "Invalid Warehouse ")
                Else
                    Dim pLoc As Integer = pView(pAdd).Row.Item("PlantID")
                    If dtStores.Rows.Count > 0 Then
                        ' Flags a warehouse name that maps to a different plant than the stores
                        ' row for the item and location.
                        If Not pLoc = dtStores.Rows(0).Item("PlantID") Then
                            dr.SetColumnError("Warehouse", "Warehouse - location mismatch")
                        End If
                    End If
                End If

                rc += 1

            Next

        Catch ex As Exception
            Dim strError As String = "Unable to validate stock credits"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

        Return True
    End Function

    Private Sub Page_UnLoaded(sender As Object, e As EventArgs)
        ' Saves search history and settings whenever the page is unloaded.
        saveIndexes()

    End Sub
    ''' <summary>
    ''' Puts the selected account's key, its ID or name as chkSearchBy decides, at the top of the
    ''' history. It then rewrites the history file and stores the filter, copies and decimals under
    ''' the page's registry key, creating the Software subkeys when the key is missing. Each block
    ''' swallows its own exceptions, so one failure does not stop the others.
    ''' </summary>
    Private Sub saveIndexes()
        'Saving parameters
        Try
            Dim i As Integer
            Dim searchValue As String = "0"

            i = cmbAccountIDs.SelectedIndex
            If i >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    searchValue = dtIndex.Rows(i).Item("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    searchValue = dtIndex.Rows(i).Item("AccountName")
                End If

                If cmbSearchIndex.Items.Contains(searchValue) Then
                    cmbSearchIndex.Items.Remove(searchValue)
                End If
                cmbSearchIndex.Items.Insert(0, searchValue)

            End If

            i = 0
            If cmbSearchIndex.Items.Count > 0 Then
                ' False overwrites the file, so it holds only the entries written below.
                Dim file As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Name & "index99.txt", False)

                ' i counts every entry, blank ones included, so at most the first 25 list items
                ' are looked at.
                For Each searchValue In cmbSearchIndex.Items
                    If searchValue > "" Then
                        file.WriteLine(searchValue)
                    End If
                    i = i + 1
                    If i = 25 Then
                        Exit For
                    End If
                Next
                file.Close()

            End If

        Catch ex As Exception
        End Try

        Try
            ' In Visual Basic CInt(True) is -1, so the negation stores "1" for name search and "0"
            ' for ID search, the values Page_Loaded reads back as "filter".
            Dim i As Integer = -CInt(chkSearchBy.IsChecked)

            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If key IsNot Nothing Then
                key.SetValue("filter", i.ToString)
                key.Close()
            Else
                Dim skey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key1 As Microsoft.Win32.RegistryKey = skey.CreateSubKey("Beltevex")
                Dim key2 As Microsoft.Win32.RegistryKey = key1.CreateSubKey(Name)
                key2.SetValue("filter", i.ToString)
                key2.Close()
                key1.Close()
                skey.Close()
            End If

        Catch ex As Exception
        End Try

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If key IsNot Nothing Then
                ' Copies is stored as text and assigned back to the text box by Page_Loaded.
                key.SetValue("copies", NumericPrintCopies.Text)
                key.Close()
            Else
                Dim skey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key1 As Microsoft.Win32.RegistryKey = skey.CreateSubKey("Beltevex")
                Dim key2 As Microsoft.Win32.RegistryKey = key1.CreateSubKey(Name)
                key2.SetValue("copies", NumericPrintCopies.Text)
                key2.Close()
                key1.Close()
                skey.Close()
            End If

        Catch ex As Exception
        End Try

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Name, True)
            If key IsNot Nothing Then
                ' Stores the combo index, 0 for 2 places and 1 for 4, which Page_Loaded restores
                ' on the next visit.
                key.SetValue("decimals", cmbDecimals.SelectedIndex)
                key.Close()
            Else
                Dim skey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key1 As Microsoft.Win32.RegistryKey = skey.CreateSubKey("Beltevex")
                Dim key2 As Microsoft.Win32.RegistryKey = key1.CreateSubKey(Name)
                key2.SetValue("decimals", cmbDecimals.SelectedIndex)
                key2.Close()
                key1.Close()
                skey.Close()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Marks Backspace handled for the element this handler is attached to, so later handlers
        ' and the default Backspace behaviour do not see it.
        If e.Key = Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

End Class
