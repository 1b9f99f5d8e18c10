' A customer credit note page with two tabs. The user finds a customer account, enters a net value
' and notes, and gets tax lines built from the account's default tax code, its saved codes and any
' added codes. Posting writes the journal, ledger and tax entries through remote services and then
' prints a one-page note. The items tab holds a grid of returned items, filled by item search or
' CSV import, checked against item, location and warehouse services, saved as a returns journal
' and printed as a paged landscape list. Most handlers read the current account as dtIndex row N,
' where N is cmbAccountIDs.SelectedIndex, and the lf flag mutes selection handlers while code
' refills the combos. Page_Loaded must build the table schemas before the first search, and
' printLoadData must succeed before a credit note prints because it sets the address row
' positions.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Input
Imports Microsoft.Win32
Partial Public Class acc_creditnote_page

    ''' <summary>
    ''' Set by btnPost from getJournalNo. CreditNoteNo ("Cr-" prefix) and the posted journal
    ''' references ("SL" and "SR" prefixes) are all built from this one number.
    ''' </summary>
    Dim JournalNo As String
    ''' <summary>
    ''' Account ID of the last note that btnPost posted. Together with the caption text it decides
    ''' whether a click posts a new note or only reprints the last one.
    ''' </summary>
    Dim CreditNoteAccountID As String = ""
    Dim creditValuePrev As Decimal = 0.0
    ''' <summary>
    ''' Session string sent with every service call on this page. Page_Loaded already makes service
    ''' calls through findIndex with m_UserS, so a value set after loading only reaches later calls.
    ''' </summary>
    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Row positions, in dtBadr and dtCadr, of the company and customer "Accounts" address rows.
    ''' printLoadData sets them and ReturnNote_PrintPage reads them, so printLoadData must run
    ''' before each credit note print.
    ''' </summary>
    Private adrFr, adrTo As Integer
    ''' <summary>
    ''' dtCadr holds the selected customer's addresses (entity type 3) and dtBadr holds the
    ''' company's addresses (entity type 1). printLoadData replaces both with fresh copies on every
    ''' call.
    ''' </summary>
    Dim dtCadr As New DataTable
    Dim dtBadr As New DataTable
    ''' <summary>
    ''' Printed on the credit note and shown in the reference labels. It holds "Cr-" plus the
    ''' journal number once a note has been posted, and is empty until then.
    ''' </summary>
    Dim CreditNoteNo As String = ""
    Dim m_UserS As String
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Guard flag for the selection handlers. While it is 0, cmbAccountIDs, cmbSearchIndex,
    ''' cmbDecimals, the tab control and the search filter handlers return at once. findIndex and
    ''' loadNext set it to 0 while they rebuild the account combo and back to 1 afterwards, and it
    ''' stays 0 through loading until Page_Loaded sets it just before the first search.
    ''' </summary>
    Dim lf As Integer = 0
    ''' <summary>
    ''' Loaded once by taxCodeRowIndex; other code keeps row positions into this table.
    ''' </summary>
    Private dtCodes As New DataTable ' tax codes
    ''' <summary>
    ''' Tax lines of the note being captured. getTaxes clears and rebuilds it on every totals
    ''' calculation, totalTax sums its Tax column, btnPost posts its positive lines, and cmbAddTaxes
    ''' shows its Total column through tableSchema's binding.
    ''' </summary>
    Private dtInvoiceTaxCodes As New DataTable
    ''' <summary>
    ''' The account's previously applied tax codes, taken from table 0 of the balance data set, plus
    ''' any rows added through btnAdditionalTaxes. getTaxes adds one tax line per row here after the
    ''' default code.
    ''' </summary>
    Private dtCustomerCodes As New DataTable  'codes saved
    ''' <summary>
    ''' One page of accounts returned by the index service. Row N matches item N of cmbAccountIDs,
    ''' and that positional match is how every handler finds the current account's ID, name,
    ''' currency and tax code.
    ''' </summary>
    Dim dtIndex As New DataTable  'saved accounts
    ''' <summary>
    ''' lp is the next dtPreview row to print and carries over from one printed page to the next. pc
    ''' is the page number printed in the footer. printReturnNoteItems resets both before each print
    ''' job.
    ''' </summary>
    Dim lp As Integer
    Dim pc As Integer
    ''' <summary>
    ''' decimalsInv sets the rounding places for posted amounts and strRoundDec sets the display
    ''' format for net and total values on the printed note. setDecimalPoints always changes the two
    ''' together.
    ''' </summary>
    Private decimalsInv As Integer = 2
    Private strRoundDec As String = "N2"
    ''' <summary>
    ''' Order matters here. tableSchema and setdgvPreview_Style create the columns that later code
    ''' fills and binds to, and loadSearchHistory must fill cmbSearchIndex before its first entry is
    ''' used as the opening search. Each registry read sits in its own Try, so a missing or bad
    ''' value affects only that one setting. Because lf is still 0 while cmbDecimals is set,
    ''' setDecimalPoints does not run at load, and decimalsInv keeps 2 until the user changes the
    ''' combo.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        tableSchema()
        loadSearchHistory()
        setdgvPreview_Style()

        Dim val As String
        '' registry
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            If regKey IsNot Nothing Then
                ' saveIndexes stores the check box as a converted Boolean, so a checked box is
                ' saved as "-1" and an unchecked one as "0". CInt("-1") gives -1, which is not 0,
                ' so the box is checked again.
                Dim x As Integer = CInt(regKey.GetValue("filter", 0))
                chkSearchBy.IsChecked = (x <> 0)
                regKey.Close()

            End If

        Catch ex As Exception
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            If regKey IsNot Nothing Then
                ' Falls back to 1 copy when the key exists but has no "copies" value.
                NumericPrintCopies.Text = (CStr(regKey.GetValue("copies", 1)))
                regKey.Close()

            End If
        Catch ex As Exception
            NumericPrintCopies.Text = (1)

        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            If regKey IsNot Nothing Then
                cmbDecimals.SelectedIndex = (CInt(regKey.GetValue("decimals", 0)))   ' CInt
                regKey.Close()

            End If
        Catch ex As Exception
            cmbDecimals.SelectedIndex = 0

        End Try

        ' With no search history the opening search is for "0", which findIndex treats as a number
        ' unless search-by-name is checked.
        val = "0"
        If cmbSearchIndex.Items.Count > 0 Then
            val = cmbSearchIndex.Items(0).ToString
        End If
        ' lf must be 1 here. findIndex sets it to 0 itself while it refills the combos and
        ' restores it before calling indexBinding.
        lf = 1
        findIndex(val)
    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim val As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAdmin
        If frm.ShowDialog = Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Leaves the page by going back in the navigation journal when there is an entry, and
    ''' otherwise by navigating to the home page, so the page is left either way. btnOK_Click
    ''' follows the same path.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()

            Else
                Dim navi As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navi.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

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
        Dim frm As New frmAbout
        frm.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Opens the manual URL from settings in this page's navigation service as an absolute URI. Any
    ''' failure, such as a malformed setting, is logged instead of thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navi As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            navi.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)

        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()

            Else
                Dim navi As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navi.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Datatable print
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Me.Title)
            Exit Sub
        End If

        stdprint()

    End Sub
    ''' <summary>
    ''' Only the items tab prints from the toolbar. The credit note itself is printed by btnPost
    ''' after posting, and any other tab does nothing.
    ''' </summary>
    Private Sub stdprint()
        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        If ti.Name.ToString = "TabPageInv" Then
            printReturnNoteItems()
        Else
        End If
    End Sub
    ''' <summary>
    ''' Loads the company and customer address tables and finds the row of address type "Accounts"
    ''' in each. Returns False, after an error box, when there is no selection or either address is
    ''' missing, and btnPost then stops before posting. On success adrFr and adrTo hold table row
    ''' positions for ReturnNote_PrintPage.
    ''' </summary>
    Private Function printLoadData() As Boolean
        Dim adIndex, I As Integer
        Dim bseAdr As Bse

        adIndex = cmbAccountIDs.SelectedIndex
        'indexrow
        If adIndex < 0 Then
            Return False
        End If

        bseAdr = New Bse
        dtBadr.Clear()
        dtBadr = bseAdr.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy   ' accounts add

        Dim dv As New DataView(dtBadr)
        dv.Sort = "AddressType"
        ' Find returns a position in the sorted view, not in the table. For example, with table
        ' rows Delivery then Accounts, the view puts Accounts at position 0 while its table row is
        ' 1, so the next line converts through IndexOf.
        adrFr = dv.Find("Accounts")

        If adrFr = -1 Then
            Forms.MessageBox.Show("Company accounts address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        adrFr = dtBadr.Rows.IndexOf(dv(adrFr).Row)

        dtCadr.Clear()
        ' The customer is the account at the combo's selected index. The entity type here is 3,
        ' the same type used for the balance and the address dialog.
        dtCadr = bseAdr.loadAddress(CInt(dtIndex.Rows(adIndex).Item("AccountID")), 3, My.Settings.UserID, m_UserS).Copy   ' customer add

        Dim dv1 As New DataView(dtCadr)
        dv1.Sort = "AddressType"
        adrTo = dv1.Find("Accounts")

        If adrTo = -1 Then
            Forms.MessageBox.Show("Customer accounts address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        adrTo = dtCadr.Rows.IndexOf(dv1(adrTo).Row)

        Return True

    End Function
    ''' <summary>
    ''' Prints the credit note in portrait. CInt on the copies text throws for non-numeric input,
    ''' and that exception is caught, logged and returns False. Cancelling the print dialog still
    ''' returns True.
    ''' </summary>
    Private Function printReturnNote() As Boolean
        'Purchase  po
        Try
            Dim pd As New Printing.PrintDocument()
            pd.DocumentName = "Customer Credit Note"
            pd.PrinterSettings.Copies = CInt(NumericPrintCopies.Text)
            AddHandler pd.PrintPage, AddressOf ReturnNote_PrintPage
            Dim printDialog1 As New Forms.PrintDialog()
            printDialog1.Document = pd
            Dim result As DialogResult = printDialog1.ShowDialog()
            If (result = DialogResult.OK) Then
                pd.Print()
            End If

            Return True

        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to print credit note  "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Draws the whole credit note on one page. It never sets HasMorePages, so the note is always a
    ''' single page. Layout runs top to bottom by adding font line heights to currentY. The header
    ''' has the company name, logo and note number, then the company and customer address blocks,
    ''' the notes text, the totals, the previous and new balance, and a footer at the bottom margin.
    ''' </summary>
    Private Sub ReturnNote_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim pfont, adrfont, invfont, ifont, fBal, lnfont As Font
        Dim adrFactor, LineFactor As Single
        Dim leftmargin As Single
        Dim currentY As Single
        Dim Ybase As Single
        Dim startPrice As Integer
        Dim p1, p2, pt As Drawing.Point
        Dim myPen, dPen As Pen
        Dim msg, pb As String
        Dim Pbal As Decimal
        Dim cellFactor As Integer

        Dim i As Integer
        i = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Exit Sub
        End If

        pfont = New Font("Times New Roman", 14, Drawing.FontStyle.Bold)
        invfont = New Font("Arial", 10)
        adrfont = New Font("Arial", 7)
        ifont = New Font("Arial", 7)
        leftmargin = e.MarginBounds.Left
        currentY = e.MarginBounds.Top
        adrFactor = adrfont.GetHeight(e.Graphics)
        LineFactor = invfont.GetHeight(e.Graphics)
        currentY = currentY + LineFactor
        e.Graphics.DrawString(My.Settings.AccountName, pfont, Brushes.Black, leftmargin, currentY)


        currentY = currentY + LineFactor
        currentY = currentY + LineFactor

        ' logo
        Dim rightmargin As Single
        ' The logo's x position is measured from the page origin, not from MarginBounds.Left. For
        ' example, a margin width of 650 gives 325 + 65 = 390 here, and the logo is drawn at 465.
        rightmargin = CInt(e.MarginBounds.Right - e.MarginBounds.Left) / 2
        rightmargin = rightmargin + 65
        Dim logoleft As Single
        logoleft = rightmargin + 75
        Dim dtLogo As New DataTable
        Dim bse1 As New Bse
        dtLogo = bse1.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
        If dtLogo.Rows.Count > 0 Then
            If Not IsDBNull(dtLogo.Rows(0).Item("Logo")) Then
                Dim logoBytes As Byte() = DirectCast(dtLogo.Rows(0).Item("Logo"), Byte())

                ' Image.FromStream needs its stream to stay open while the image is in use, so the
                ' MemoryStream is left open until the image has been drawn.
                Dim strmBLOB As New MemoryStream(logoBytes)
                strmBLOB.Position = 0

                Dim bm As Drawing.Image = Drawing.Image.FromStream(strmBLOB)
                e.Graphics.DrawImage(bm, logoleft, currentY, bm.Width, bm.Height)
                bm.Dispose()
                strmBLOB.Dispose()


            End If
        End If


        currentY = currentY + LineFactor
        e.Graphics.DrawString("Credit Note:  " & CreditNoteNo, invfont, Brushes.Black, leftmargin, currentY)

        currentY = currentY + LineFactor
        currentY = currentY + adrFactor
        e.Graphics.DrawString("Accounts", adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        ' adrFr and adrTo are the table row indexes of the rows that printLoadData found. Address
        ' fields are read by column position 1 to 9, so the column order of
        ' the address tables is relied on.
        e.Graphics.DrawString(CStr(dtBadr.Rows(adrFr).Item(1)), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        e.Graphics.DrawString(CStr(dtBadr.Rows(adrFr).Item(2)), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        ' Optional fifth address line. It takes a line of height only when it has text, so the
        ' lines below move up when it is empty.
        If dtBadr.Rows(adrFr).Item(5) > "" Then
            e.Graphics.DrawString(CStr(dtBadr.Rows(adrFr).Item(5)), adrfont, Brushes.Black, leftmargin, currentY)
            currentY = currentY + adrFactor
        End If
        currentY = currentY + adrFactor
        If dtBadr.Rows(adrFr).Item(6) > "" Then
            ' The "tel:", "fax:" and "email:" prefixes are written into the dtBadr row itself, not
            ' just into the printed text. printLoadData reloads dtBadr before each print, so the
            ' prefixes are added only once per print.
            dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
        End If
        If dtBadr.Rows(adrFr).Item(8) > "" Then
            dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
        End If
        e.Graphics.DrawString(dtBadr.Rows(adrFr).Item(6) + "  " + dtBadr.Rows(adrFr).Item(8), adrfont, Brushes.Black, leftmargin, currentY)

        currentY = currentY + adrFactor
        If dtBadr.Rows(adrFr).Item(7) > "" Then
            dtBadr.Rows(adrFr).Item(7) = "    email: " + dtBadr.Rows(adrFr).Item(7)

        End If
        ' Column 9 is printed as the contact, directly followed by column 7, which now carries its
        ' own "email:" prefix when it is not empty.
        e.Graphics.DrawString("contact: " + dtBadr.Rows(adrFr).Item(9) + dtBadr.Rows(adrFr).Item(7), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor

        e.Graphics.DrawString("Date: " & Now.ToShortDateString, adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor
        p1 = New Drawing.Point(e.MarginBounds.Left, currentY)
        p2 = New Drawing.Point(e.MarginBounds.Right, currentY)
        myPen = New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(myPen, p1, p2)
        currentY = currentY + LineFactor
        ' invoice details
        e.Graphics.DrawString("Customer:   " + dtIndex.Rows(i).Item("AccountName"), invfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor
        currentY = currentY + adrFactor
        e.Graphics.DrawString("Accounts   ", adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor

        e.Graphics.DrawString(CStr(dtCadr.Rows(adrTo).Item(1)), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        e.Graphics.DrawString(CStr(dtCadr.Rows(adrTo).Item(2)), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        e.Graphics.DrawString(dtCadr.Rows(adrTo).Item(3) + "  " + dtCadr.Rows(adrTo).Item(4), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        If dtCadr.Rows(adrTo).Item(5) > "" Then
            e.Graphics.DrawString(CStr(dtCadr.Rows(adrTo).Item(5)), adrfont, Brushes.Black, leftmargin, currentY)
            currentY = currentY + adrFactor
        End If
        currentY = currentY + adrFactor
        If dtCadr.Rows(adrTo).Item(6) > "" Then
            ' For the customer, the phone and fax share one line that appears only when a phone
            ' number exists. Unlike the company block, the prefixes are built in the drawn string
            ' and not stored in the row.
            e.Graphics.DrawString("tel: " + dtCadr.Rows(adrTo).Item(6) + " fax: " + dtCadr.Rows(adrTo).Item(8), adrfont, Brushes.Black, leftmargin, currentY)
            currentY = currentY + adrFactor
        End If
        If dtCadr.Rows(adrTo).Item(7) > "" Then
            dtCadr.Rows(adrTo).Item(7) = "    email: " + dtCadr.Rows(adrTo).Item(7)
        End If
        e.Graphics.DrawString("contact: " + dtCadr.Rows(adrTo).Item(9) + dtCadr.Rows(adrTo).Item(7), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + adrFactor
        currentY = currentY + LineFactor
        p1 = New Drawing.Point(e.MarginBounds.Left, currentY)
        p2 = New Drawing.Point(e.MarginBounds.Right, currentY)
        dPen = New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(dPen, p1, p2)
        currentY = currentY + LineFactor
        cellFactor = e.MarginBounds.Right - e.MarginBounds.Left
        cellFactor = cellFactor / 2
        e.Graphics.DrawString("Description", adrfont, Brushes.Black, leftmargin, currentY)
        leftmargin = leftmargin + cellFactor + 200


        ' notes
        currentY = currentY + LineFactor
        leftmargin = e.MarginBounds.Left
        e.Graphics.DrawString(txtNotes.Text, adrfont, Brushes.Black, leftmargin, currentY)
        leftmargin = e.MarginBounds.Left
        currentY = currentY + LineFactor
        currentY = currentY + LineFactor
        p1 = New Drawing.Point(e.MarginBounds.Left, currentY)
        p2 = New Drawing.Point(e.MarginBounds.Right, currentY)
        e.Graphics.DrawLine(dPen, p1, p2)

        currentY = currentY + LineFactor

        e.Graphics.DrawString("Net Value:", adrfont, Brushes.Black, leftmargin, currentY)
        ' Net and total use the user-chosen decimal format. The values come straight from the text
        ' boxes, so they show what linesTotals last computed, and CDec throws on non-numeric text.
        e.Graphics.DrawString(dtIndex.Rows(i)("CurrencySymbol") + " " + CDec(txtNetValue.Text).ToString(strRoundDec), adrfont, Brushes.Black, leftmargin + 100, currentY)
        currentY = currentY + LineFactor
        e.Graphics.DrawString("Tax:", adrfont, Brushes.Black, leftmargin, currentY)
        ' Tax is recomputed here from the current tax lines, not read from a text box.
        e.Graphics.DrawString(dtIndex.Rows(i)("CurrencySymbol") + " " + totalTax().ToString(strRoundDec), adrfont, Brushes.Black, leftmargin + 100, currentY)
        currentY = currentY + LineFactor
        e.Graphics.DrawString("Total:", adrfont, Brushes.Black, leftmargin, currentY)
        e.Graphics.DrawString(dtIndex.Rows(i)("CurrencySymbol") + " " + CDec(txtTotalInvoiceValue.Text).ToString(strRoundDec), adrfont, Brushes.Black, leftmargin + 100, currentY)
        currentY = currentY + adrFactor
        currentY = currentY + adrFactor
        ' Table 1 of dsBalance is the single balance row loaded by loadAccountBalance for the
        ' selected account. Its prefix and amount are printed as stored, always with two decimals.
        e.Graphics.DrawString("Previous Balance: " + dsBalance.Tables(1).Rows(0).Item("Prefix") + " " + dtIndex.Rows(i)("CurrencySymbol") + " " + CDec(dsBalance.Tables(1).Rows(0).Item("Bal")).ToString("N2"), adrfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor
        ' The new balance adds the note total to the stored balance, and its sign picks the label.
        ' For example, Bal 100 with a total of 23.00 gives 123, printed "Cr", while Bal -200 with
        ' a total of 50 gives -150, printed "Dr".
        Pbal = dsBalance.Tables(1).Rows(0).Item("Bal") + CDec(txtTotalInvoiceValue.Text)
        msg = ""
        If Pbal < 0 Then
            msg = "Dr"
        Else
            msg = "Cr"
        End If

        e.Graphics.DrawString("Balance: " + msg + " " + dtIndex.Rows(i)("CurrencySymbol") + " " + Pbal.ToString("N2"), adrfont, Brushes.Black, leftmargin, currentY)

        ' bottom of page

        leftmargin = e.MarginBounds.Left
        ' The footer sits at the bottom margin. The account ID and the optional registration
        ' number are on the left, and the tax number starts a third of the width plus 75 to the
        ' right.
        currentY = e.MarginBounds.Bottom
        cellFactor = (e.MarginBounds.Right - e.MarginBounds.Left) / 3
        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(dtIndex.Rows(i)("AccountID").ToString & "   Reg No: " & My.Settings.RegNo, ifont, Brushes.Black, leftmargin, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(dtIndex.Rows(i)("AccountID").ToString, ifont, Brushes.Black, leftmargin, e.MarginBounds.Bottom)
        End If
        leftmargin = leftmargin + cellFactor + 75
        If My.Settings.VatNo > "" Then

            e.Graphics.DrawString("Tax No:  " & My.Settings.VatNo, ifont, Brushes.Black, leftmargin, currentY)
        End If
        pfont.Dispose()
        invfont.Dispose()
        adrfont.Dispose()
        ifont.Dispose()
        myPen.Dispose()
        dPen.Dispose()


    End Sub
    ''' <summary>
    ''' Prints the returned-items list in landscape. lp and pc are reset only after the dialog
    ''' returns OK and before Print, so every print job starts at the first grid row and page 1.
    ''' Cancelling returns True and prints nothing.
    ''' </summary>
    Private Function printReturnNoteItems() As Boolean
        'Purchase  po items
        Try
            Dim pd As New Printing.PrintDocument()
            pd.DocumentName = "Returns Note Items"
            pd.DefaultPageSettings.Landscape = True
            pd.PrinterSettings.Copies = CInt(NumericPrintCopies.Text)
            AddHandler pd.PrintPage, AddressOf ReturnNoteItems_PrintPage
            Dim printDialog1 As New Forms.PrintDialog()
            printDialog1.Document = pd
            Dim result As DialogResult = printDialog1.ShowDialog()
            If (result = DialogResult.OK) Then
                lp = 0
                pc = 0
                pd.Print()

            End If

            Return True

        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to print return note  "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Called once per printed page. Every page repeats the company header, reference, customer and
    ''' column captions. It then prints rows from lp onward until the page's row budget is used or
    ''' the rows run out, and sets HasMorePages while rows remain.
    ''' </summary>
    Private Sub ReturnNoteItems_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim pfont, adrfont, invfont, cfont, ifont, fBal, fInv, lnfont As Font
        Dim leftmargin As Single
        Dim currentY As Single
        Dim l As Integer
        l = cmbAccountIDs.SelectedIndex
        If l < 0 Then
            Exit Sub
        End If
        pfont = New Font("Times New Roman", 14, Drawing.FontStyle.Bold)
        invfont = New Font("Arial", 10)
        cfont = New Font("Arial", 7)
        lnfont = New Font("Arial", 7)
        leftmargin = e.MarginBounds.Left
        currentY = e.MarginBounds.Top
        Dim llineFactor As Single = cfont.GetHeight(e.Graphics)
        Dim LineFactor As Single = invfont.GetHeight(e.Graphics)


        Dim p1, p2 As Drawing.Point
        Dim myPen As Pen


        e.Graphics.DrawString(My.Settings.AccountName, pfont, Brushes.Black, leftmargin, currentY)

        currentY = currentY + LineFactor
        currentY = currentY + llineFactor

        ' logo?
        Dim rightmargin As Single
        rightmargin = CInt(e.MarginBounds.Right - e.MarginBounds.Left) / 2
        rightmargin = rightmargin + 65
        currentY = currentY + LineFactor
        e.Graphics.DrawString("Customer Items Returned", invfont, Brushes.Black, leftmargin, currentY)
        e.Graphics.DrawString("Date: " & Now.ToShortDateString, invfont, Brushes.Black, rightmargin, currentY)
        currentY = currentY + LineFactor
        currentY = currentY + LineFactor
        e.Graphics.DrawString("Reference:   " & txtItemsReference.Text, cfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor
        p1 = New Drawing.Point(e.MarginBounds.Left, currentY)
        p2 = New Drawing.Point(e.MarginBounds.Right, currentY)
        myPen = New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(myPen, p1, p2)
        currentY = currentY + llineFactor


        e.Graphics.DrawString("Customer:   " + dtIndex.Rows(l).Item("AccountName"), invfont, Brushes.Black, leftmargin, currentY)
        currentY = currentY + LineFactor
        currentY = currentY + llineFactor
        p1 = New Drawing.Point(e.MarginBounds.Left, currentY)
        p2 = New Drawing.Point(e.MarginBounds.Right, currentY)
        myPen.Dispose()
        myPen = New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(myPen, p1, p2)
        currentY = currentY + llineFactor
        Dim cellfactor, ci As Integer
        cellfactor = e.MarginBounds.Right - e.MarginBounds.Left
        ' Counts the visible columns to share the margin width between them. With all six
        ' dtPreview columns visible and a width of 1000, cellfactor becomes 1000 / 6 = 166.67,
        ' stored as 167.
        For Each cc As DataColumn In dtPreview.Columns
            If cc.ColumnMapping <> MappingType.Hidden Then
                ci = ci + 1
            End If
        Next
        cellfactor = cellfactor / ci
        ' Column x positions advance by cellfactor, with 30 extra after Description and only 75
        ' after Qty. The data loop below uses the same steps so the values line up under the
        ' captions.
        For Each clCols As DataColumn In dtPreview.Columns
            If clCols.ColumnMapping <> System.Data.MappingType.Hidden Then
                If clCols.ColumnName.ToString = "ItemNumber" Then
                    e.Graphics.DrawString(clCols.ColumnName.ToString, cfont, Brushes.Black, leftmargin, currentY)
                    leftmargin = leftmargin + cellfactor
                ElseIf clCols.ColumnName.ToString = "Description" Then
                    e.Graphics.DrawString(clCols.ColumnName.ToString, cfont, Brushes.Black, leftmargin, currentY)
                    leftmargin = leftmargin + cellfactor + 30
                ElseIf clCols.ColumnName.ToString = "Warehouse" Then
                    e.Graphics.DrawString(clCols.ColumnName.ToString, cfont, Brushes.Black, leftmargin, currentY)
                    leftmargin = leftmargin + cellfactor
                ElseIf clCols.ColumnName.ToString = "Location" Then
                    e.Graphics.DrawString(clCols.ColumnName.ToString, cfont, Brushes.Black, leftmargin, currentY)
                    leftmargin = leftmargin + cellfactor
                ElseIf clCols.ColumnName.ToString = "Qty" Then
                    e.Graphics.DrawString(clCols.ColumnName.ToString, cfont, Brushes.Black, leftmargin, currentY)
                    leftmargin = leftmargin + 75
                ElseIf clCols.ColumnName.ToString = "Notes" Then
                    e.Graphics.DrawString(clCols.ColumnName.ToString, cfont, Brushes.Black, leftmargin, currentY)
                    leftmargin = leftmargin + cellfactor
                End If

            End If

        Next
        leftmargin = e.MarginBounds.Left
        currentY = currentY + llineFactor

        currentY = currentY + llineFactor

        '''''''''''''''' lines
        Dim linesPerPage As Single
        Dim pcount As Integer

        ' Row budget for this page: the space left above the bottom margin less 40, divided by
        ' twice the line height. For example, bottom 1000, currentY 300 and LineFactor 16 give
        ' (1000 - 40 - 300) / 32 = 20.6, so 21 rows.
        linesPerPage = CInt((e.MarginBounds.Bottom - 40 - currentY) / (LineFactor + LineFactor))

        pcount = 0

        While pcount < linesPerPage

            ' lp is a field, so on the next page this loop carries on from the first row not yet
            ' printed. Reaching the row count ends the page early.
            If lp = dtPreview.Rows.Count Then
                Exit While

            End If
            For I As Integer = 0 To dtPreview.Columns.Count - 1
                If dtPreview.Columns.Item(I).ColumnMapping <> System.Data.MappingType.Hidden Then
                    If dtPreview.Columns(I).ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(I), cfont, Brushes.Black, leftmargin, currentY)
                        leftmargin = leftmargin + cellfactor
                    ElseIf dtPreview.Columns(I).ColumnName.ToString = "Description" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(I), cfont, Brushes.Black, leftmargin, currentY)
                        leftmargin = leftmargin + cellfactor + 30
                    ElseIf dtPreview.Columns(I).ColumnName.ToString = "Warehouse" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(I), cfont, Brushes.Black, leftmargin, currentY)
                        leftmargin = leftmargin + cellfactor
                    ElseIf dtPreview.Columns(I).ColumnName.ToString = "Location" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(I), cfont, Brushes.Black, leftmargin, currentY)
                        leftmargin = leftmargin + cellfactor
                    ElseIf dtPreview.Columns(I).ColumnName.ToString = "Qty" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(I), cfont, Brushes.Black, leftmargin, currentY)
                        leftmargin = leftmargin + 75
                    ElseIf dtPreview.Columns(I).ColumnName.ToString = "Notes" Then
                        e.Graphics.DrawString(dtPreview.Rows(lp).Item(I), cfont, Brushes.Black, leftmargin, currentY)
                        leftmargin = leftmargin + cellfactor
                    End If

                End If
            Next
            currentY = currentY + LineFactor
            leftmargin = e.MarginBounds.Left
            pcount = pcount + 1
            lp = lp + 1
        End While
        ' Asks the print engine for another PrintPage call while rows remain. lp is not reset
        ' here, so the next call continues from the next unprinted row.
        If lp < dtPreview.Rows.Count Then
            e.HasMorePages = True

        Else
            e.HasMorePages = False

        End If

        currentY = currentY + llineFactor
        p1 = New Drawing.Point(e.MarginBounds.Left, currentY)
        p2 = New Drawing.Point(e.MarginBounds.Right, currentY)

        e.Graphics.DrawLine(myPen, p1, p2)
        currentY = currentY + LineFactor
        leftmargin = e.MarginBounds.Left

        leftmargin = e.MarginBounds.Left
        currentY = e.MarginBounds.Bottom
        cellfactor = (e.MarginBounds.Right - e.MarginBounds.Left) / 3
        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(dtIndex.Rows(l).Item("AccountID").ToString & "   Reg No: " & My.Settings.RegNo, lnfont, Brushes.Black, leftmargin, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(dtIndex.Rows(l).Item("AccountID").ToString, lnfont, Brushes.Black, leftmargin, e.MarginBounds.Bottom)
        End If

        leftmargin = leftmargin + cellfactor + 75
        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " & My.Settings.VatNo, lnfont, Brushes.Black, leftmargin, currentY)
        End If

        leftmargin = leftmargin + cellfactor
        ' pc counts PrintPage calls within the current job, which gives page numbers 1, 2, 3 and
        ' so on.
        pc = pc + 1
        e.Graphics.DrawString("Page: " & pc.ToString, lnfont, Brushes.Black, e.MarginBounds.Right - 40, currentY)
        leftmargin = leftmargin + cellfactor
        pfont.Dispose()
        invfont.Dispose()
        cfont.Dispose()
        lnfont.Dispose()
        myPen.Dispose()

    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()

    End Sub
    ''' <summary>
    ''' Exports dgvPreview's bound DataTable, dtPreview, only when the items tab is selected. On any
    ''' other tab the button does nothing.
    ''' </summary>
    Private Sub stdexcel()
        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        If ti.Name.ToString = "TabPageInv" Then
            Dim p As New pmsPrintFunctions.ExcelPrintData
            p.CopyToExcel(DirectCast(dgvPreview.DataSource, DataTable), "")
        Else
        End If

    End Sub
    Private Sub NumericPrintCopies_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Only cmbDecimals index 0 (2 places) or 1 (4 places) changes the pair; any other value keeps
    ''' the current one.
    ''' </summary>
    Private Sub setDecimalPoints()
        ' constant accross all currencies!!
        If cmbDecimals.SelectedIndex = 0 Then
            decimalsInv = 2
            strRoundDec = "N2"
        ElseIf cmbDecimals.SelectedIndex = 1 Then
            decimalsInv = 4
            strRoundDec = "N4"
        Else

        End If
    End Sub
    ''' <summary>
    ''' Ignored while lf is 0, so the value set from the registry during loading does not change
    ''' decimalsInv or strRoundDec.
    ''' </summary>
    Private Sub cmbDecimals_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        setDecimalPoints()
        e.Handled = True
    End Sub
    'combo load stat 99
    Private Sub loadSearchHistory()
        Try

            Dim sr As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            While sr.Peek <> -1
                cmbSearchIndex.Items.Add(sr.ReadLine)
            End While
            sr.Close()
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(val, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the row position of a tax code ID in dtCodes. The first call fetches the tax codes
    ''' from the service, and later calls search the cached table from the top. When the ID is not
    ''' found, or the load or comparison fails, it shows "Tax code not defined" and returns -1.
    ''' getTaxes checks for -1.
    ''' </summary>
    Private Function taxCodeRowIndex(ByVal taxCodeID As Integer) As Integer
        Try
            If dtCodes.Rows.Count = 0 Then
                Dim mg As rem_gen.IBse = CType(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
                dtCodes = mg.loadTxCodes(My.Settings.UserID, m_UserS).Copy
            End If
            For I As Integer = 0 To dtCodes.Rows.Count - 1
                If dtCodes.Rows(I).Item("TaxCodeID") = taxCodeID Then
                    Return I
                End If
            Next
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable load rates"
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
        Forms.MessageBox.Show("Tax code not defined", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return -1 ' error
    End Function
    ' invoice preview
    Private Sub tableSchema()
        ' dtInvoiceTaxCodes per invoice capture
        dtInvoiceTaxCodes.Columns.Add("TaxShipping", GetType(Boolean))
        dtInvoiceTaxCodes.Columns.Add("Accum", GetType(Boolean))
        dtInvoiceTaxCodes.Columns.Add("Standard", GetType(Integer))
        dtInvoiceTaxCodes.Columns.Add("TaxCodeID", GetType(Integer))
        dtInvoiceTaxCodes.Columns.Add("TaxCode", GetType(String))
        dtInvoiceTaxCodes.Columns.Add("TaxRate", GetType(Decimal))
        dtInvoiceTaxCodes.Columns.Add("Tax", GetType(Decimal))
        dtInvoiceTaxCodes.Columns.Add("Total", GetType(String))
        dtInvoiceTaxCodes.Columns.Add("ReCalc", GetType(Integer))

        '' tax code display
        cmbAddTaxes.DisplayMemberPath = "Total"
        cmbAddTaxes.ItemsSource = dtInvoiceTaxCodes.DefaultView

    End Sub
    ''' <summary>
    ''' The column order here (ItemNumber, Description, Warehouse, Location, Qty, Notes) is relied
    ''' on elsewhere. The CSV import builds its value arrays in this order, and the grid's editing
    ''' handler treats column index 3 as Location. AutoGenerateColumns is off, so the grid shows
    ''' only the six columns added below. ItemNumber, Description and Warehouse are read-only, while
    ''' Location, Qty and Notes can be edited.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        dtPreview.Columns.Add("ItemNumber", GetType(String))
        dtPreview.Columns.Add("Description", GetType(String))
        dtPreview.Columns.Add("Warehouse", GetType(String))
        dtPreview.Columns.Add("Location", GetType(String))
        dtPreview.Columns.Add("Qty", GetType(Integer))
        dtPreview.Columns.Add("Notes", GetType(String))

        With dgvPreview
            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = Drawing.SystemColors.Window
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
            'dgv columns
            Dim txtItemNumber As New DataGridViewTextBoxColumn
            txtItemNumber.DataPropertyName = "ItemNumber"
            txtItemNumber.HeaderText = "ItemNumber"
            txtItemNumber.Name = "ItemNumber"
            txtItemNumber.ReadOnly = True
            txtItemNumber.FillWeight = 85
            .Columns.Add(txtItemNumber)

            Dim txtDesc As New DataGridViewTextBoxColumn
            txtDesc.DataPropertyName = "Description"
            txtDesc.HeaderText = "Description"
            txtDesc.Name = "Description"
            txtDesc.FillWeight = 100
            txtDesc.ReadOnly = True
            .Columns.Add(txtDesc)

            Dim txtWarehouse As New DataGridViewTextBoxColumn
            txtWarehouse.DataPropertyName = "Warehouse"
            txtWarehouse.HeaderText = "Warehouse"
            txtWarehouse.Name = "Warehouse"
            txtWarehouse.FillWeight = 85
            txtWarehouse.ReadOnly = True
            .Columns.Add(txtWarehouse)

            Dim txtLocation As New DataGridViewTextBoxColumn
            txtLocation.DataPropertyName = "Location"
            txtLocation.HeaderText = "Location"
            txtLocation.FillWeight = 100
            txtLocation.Name = "Location"
            .Columns.Add(txtLocation)

            Dim txtQty As New DataGridViewTextBoxColumn
            txtQty.DataPropertyName = "Qty"
            txtQty.HeaderText = "Qty"
            txtQty.FillWeight = "75"
            txtQty.Name = "Qty"
            .Columns.Add(txtQty)

            Dim txtNotes As New DataGridViewTextBoxColumn
            txtNotes.DataPropertyName = "Notes"
            txtNotes.Name = "Notes"
            txtNotes.FillWeight = 200
            txtNotes.HeaderText = "Notes"
            .Columns.Add(txtNotes)
        End With
        dgvPreview.DataSource = dtPreview
    End Sub
#Region "rowIndex"
    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Refreshes everything that depends on the selected account. The row label comes from the
    ''' service's Row and Count columns. loadAccountBalance must run before linesTotals because it
    ''' replaces dtCustomerCodes, which getTaxes reads. Returns Nothing, not True, when no account
    ''' is selected.
    ''' </summary>
    Private Function indexBinding() As Boolean
        Dim i As Integer
        lblRowCount.Text = "Row 0 of 0"
        i = cmbAccountIDs.SelectedIndex
        'indexrow
        If i < 0 Then
            Exit Function
        End If
        Try
            lblRowCount.Text = "Row " & dtIndex.Rows(i)("Row").ToString & " of " & dtIndex.Rows(i)("Count").ToString
            loadAccountBalance()
            linesTotals()
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Fetches the neighbouring page of accounts from the current one, forward when dir is 1 and
    ''' backward when dir is 0, keyed by ID or by name according to chkSearchBy. An empty result
    ''' leaves the current page as it is. The new page is selected with lf already back at 1, so the
    ''' selection handler runs indexBinding and loadPage. Going forward selects the first account
    ''' and going back selects the last.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            Dim mg As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dtOE As New DataTable
            Dim I As Integer
            I = cmbAccountIDs.SelectedIndex
            If I < 0 Then
                Exit Function
            End If
            If chkSearchBy.IsChecked = False Then
                dtOE = mg.indexNext(dtIndex.Rows(I).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy

            ElseIf chkSearchBy.IsChecked = True Then
                dtOE = mg.indexNext(dtIndex.Rows(I).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy

            End If

            If dtOE.Rows.Count > 0 Then
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema. ImportRow then copies each row while the combo
                ' item for the same position is added, which keeps row N and item N in step.
                dtIndex = dtOE.Clone
                cmbAccountIDs.Items.Clear()
                Dim ct As Integer
                For Each iRow As DataRow In dtOE.Rows
                    dtIndex.ImportRow(iRow)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(ct, CInt(iRow("AccountID")), CStr(iRow("AccountName")), ""))
                    ct = ct + 1
                Next

                lf = 1
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = (cmbAccountIDs.Items.Count - 1)

                End If
                dtIndex.AcceptChanges()
            End If
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' A new account selection recomputes balance and totals, then reloads the current tab. On the
    ''' items tab loadPage clears the returned-items grid, so unsaved item rows are dropped when the
    ''' account changes.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)

        If lf = 0 Then
            Exit Sub
        End If
        indexBinding()


        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
        e.Handled = True
        Exit Sub

    End Sub
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
        Exit Sub

    End Sub
    Private Sub cmbAccountIDs_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Escape or Enter runs the search with the typed text.
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
        Exit Sub
    End Sub
    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
        Exit Sub
    End Sub
    Private Sub cmbSearchIndex_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
        Exit Sub
    End Sub
    Private Sub cmbSearchIndex_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems(0).ToString)
        End If

        e.Handled = True
        Exit Sub

    End Sub
    ''' <summary>
    ''' Searches accounts by name (mode 1) or by number (mode 0, which needs numeric text). On a hit
    ''' it replaces dtIndex, moves the search text to the top of the history without duplicates, and
    ''' rebuilds the account combo as "ID  -  Name". It selects the first account while lf is 0 so
    ''' no handler fires, then calls indexBinding and loadPage itself. With no hit only a message is
    ''' shown and the current account stays.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Try
            Dim mg As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dtOE As New DataTable
            Dim I As Integer
            If chkSearchBy.IsChecked = True Then
                dtOE = mg.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    Forms.MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtOE = mg.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dtOE.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dtOE.Copy
                ' Set after the search history changes are planned, but before the combos are
                ' touched, so the Insert, the Text reset and the account selection below do not
                ' start nested searches.
                lf = 0
                ' populate search combo
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)

                End If
                cmbSearchIndex.Items.Insert(0, FindString)

                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()

                For I = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(dtIndex.Rows(I)("AccountID").ToString & "  -  " + dtIndex.Rows(I)("AccountName"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then
                    cmbAccountIDs.SelectedIndex = 0
                End If
                lf = 1
                indexBinding()
                '' reload form if selecting book account
                Dim ti As TabItem
                ti = TabControl1.SelectedItem
                loadPage(ti.Name.ToString)


                Exit Sub
            Else
                Forms.MessageBox.Show("Account not found.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Moves up within the loaded page. At the first account it asks the service for the previous
    ''' page instead. With no selection (-1) neither branch runs.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If
    End Sub
    ''' <summary>
    ''' Moves down within the loaded page, and at the last account asks for the next page. With an
    ''' empty combo SelectedIndex and Items.Count - 1 are both -1, so loadNext(1) is called and
    ''' returns at once because nothing is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If
    End Sub
    'balance
    Dim dsBalance As New DataSet
    Dim Balance As Decimal
    ''' <summary>
    ''' Data source of dgvPreview holding the returned item rows. Its columns are added in
    ''' setdgvPreview_Style.
    ''' </summary>
    Dim dtPreview As New DataTable
    ''' <summary>
    ''' Loads the balance and saved tax codes of the selected account (entity type 3). The balance
    ''' is rounded to 4 places and shown with 2, with the service's prefix in front. Any failure,
    ''' such as a missing balance row, is logged and leaves dtCustomerCodes as it was.
    ''' </summary>
    Private Sub loadAccountBalance()
        Try
            Dim i As Integer
            Dim Pbal As Decimal
            Dim msg As String
            i = cmbAccountIDs.SelectedIndex
            If i < 0 Then
                Exit Sub
            End If
            Dim mg As New glGetData
            dsBalance.Clear()
            dsBalance = mg.AdditionalTaxesBalance(CInt(dtIndex.Rows(i).Item("AccountID")), 3, My.Settings.UserID, m_UserS).Copy
            msg = dsBalance.Tables(1).Rows(0).Item("Prefix")
            Pbal = dsBalance.Tables(1).Rows(0).Item("Bal")
            Pbal = Decimal.Round(Pbal, 4)
            lblBalance.Text = "Balance: " + msg + " " + dtIndex.Rows(i)("CurrencySymbol") + " " + Pbal.ToString("N2")
            If msg = "Dr" Then
                Pbal = -Pbal
            End If
            'prev applied tax codes
            dtCustomerCodes.Clear()
            dtCustomerCodes = dsBalance.Tables(0).Copy
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to get customer balance "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the address editor for the selected customer. Edits are read at the next print,
    ''' because printLoadData reloads the addresses each time.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx < 0 Then
            Exit Sub
        End If
        Dim frmAdrDetails As New frmAdrDetailsDLG
        frmAdrDetails.UserID = My.Settings.UserID
        frmAdrDetails.UserS = m_UserS
        frmAdrDetails.AccountID = dtIndex.Rows(indx).Item("AccountID")
        frmAdrDetails.AccountName = dtIndex.Rows(indx).Item("AccountName")
        frmAdrDetails.EntityType = 3

        frmAdrDetails.ShowDialog()

        If frmAdrDetails.DialogResult = Forms.DialogResult.OK Then
        End If
        frmAdrDetails.Dispose()


    End Sub
#End Region
#Region "tabs"
    ''' <summary>
    ''' Switching tabs reloads the newly selected tab. This is skipped while lf is 0, for example
    ''' during loading.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Only the items tab needs a reset when it is (re)loaded, and cmdItemsClear empties its grid.
    ''' Other tab names only flash the wait cursor.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If tabname = "TabPageInv" Then
            cmdItemsClear()
        End If
        Forms.Cursor.Current = Forms.Cursors.Default
    End Sub
#End Region
#Region "invoice load"
    'attach addit tax codes or recalc
    Private Sub cmbAddTaxes_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbDefaultCodes_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Rebuilds all tax lines for the current net value and returns their rounded sum. Row 0 is the
    ''' account's default code charged on the net value. Then every dtCustomerCodes row adds a line
    ''' through addTaxCode. tl adds up only the customer-code taxes, so an Accum code is charged on
    ''' the net value plus the customer taxes before it, not the default tax. For example, net 100
    ''' with a 15% default gives 15, code A at 2% gives 2 (tl 2), and an Accum code B at 1% is
    ''' charged on 102, giving 1.02, for a total of 18.02. An early exit returns 0 after the lines
    ''' have already been cleared.
    ''' </summary>
    Private Function getTaxes(ByVal taxcodeID As Integer) As Decimal
        Try
            dtInvoiceTaxCodes.Clear()
            Dim indx As Integer = cmbAccountIDs.SelectedIndex
            If indx < 0 Then
                Exit Function
            End If
            Dim tcode As Integer = taxCodeRowIndex(taxcodeID)
            If tcode = -1 Then
                Forms.MessageBox.Show("Default customer tax code not found", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            Dim drValue As Decimal
            ' Converts the text implicitly. linesTotals resets non-numeric text to "0.00" before
            ' calling here, so this conversion does not fail on that path.
            Dim value As Decimal = txtNetValue.Text
            If dtCodes.Rows(tcode)("TaxShipping") Then
                drValue = System.Convert.ToDecimal(value + 0.0)
            Else
                drValue = value
            End If
            Dim drTaxadd As DataRow
            drTaxadd = dtInvoiceTaxCodes.NewRow
            drTaxadd("ReCalc") = 1
            drTaxadd("Standard") = 1
            drTaxadd("TaxCode") = dtCodes.Rows(tcode)("TaxCode")
            drTaxadd("TaxCodeID") = dtCodes.Rows(tcode)("TaxCodeID")
            drTaxadd("TaxRate") = dtCodes.Rows(tcode)("TaxRate")
            ' The stored tax is rounded to 4 places, while the display text on the next line uses
            ' the unrounded product formatted with N4.
            drTaxadd("Tax") = Decimal.Round(dtCodes.Rows(tcode)("TaxRate") * drValue / 100, 4)
            drTaxadd("Accum") = 0
            drTaxadd("TaxShipping") = dtCodes.Rows(tcode)("TaxShipping")
            drTaxadd("Total") = dtCodes.Rows(tcode)("TaxCode") & "  Tax: " & (dtCodes.Rows(tcode)("TaxRate") * drValue / 100).ToString("N4")
            ' InsertAt 0 keeps the default code as the first line, so cmbAddTaxes index 0 shows
            ' it.
            dtInvoiceTaxCodes.Rows.InsertAt(drTaxadd, 0)
            dtInvoiceTaxCodes.AcceptChanges()
            Dim tl As Decimal
            'customer default codes
            Dim K As Integer
            For K = 0 To dtCustomerCodes.Rows.Count - 1
                drValue = value
                If (dtCustomerCodes.Rows(K)("TaxShipping") = True) Then
                    drValue = System.Convert.ToDecimal(value + 0.0)

                End If
                If dtCustomerCodes.Rows(K)("Accum") = True Then
                    drValue = drValue + tl
                End If
                ' ReCalc 1 recomputes the tax from the net value. Otherwise the row's saved Tax
                ' amount is charged as entered.
                If dtCustomerCodes.Rows(K)("ReCalc") = 1 Then '-1 recal else apply
                    tl = tl + addTaxCode(drValue, CInt(dtCustomerCodes.Rows(K)("TaxCodeID")), CBool(dtCustomerCodes.Rows(K)("TaxShipping")), CBool(dtCustomerCodes.Rows(K)("Accum")), CInt(dtCustomerCodes.Rows(K)("Standard")))
                Else
                    tl = tl + addTaxCode(CDec(dtCustomerCodes.Rows(K)("Tax")), CInt(dtCustomerCodes.Rows(K)("TaxCodeID")), CBool(dtCustomerCodes.Rows(K)("TaxShipping")), CBool(dtCustomerCodes.Rows(K)("Accum")), CInt(dtCustomerCodes.Rows(K)("Standard")), True)
                End If
            Next
            If cmbAddTaxes.Items.Count > 0 Then
                cmbAddTaxes.SelectedIndex = 0
            End If

        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to calculate taxes"
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
        Return Decimal.Round(totalTax(), 4)

    End Function
    ''' <summary>
    ''' Sums the Tax column of all current tax lines and rounds to 4 places. An empty table gives 0,
    ''' for example after chkNoTax or clearNote.
    ''' </summary>
    Private Function totalTax() As Decimal

        Dim tt As Decimal

        For K As Integer = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            tt = tt + dtInvoiceTaxCodes.Rows(K)("Tax")
        Next
        Return Decimal.Round(tt, 4)
    End Function
    'if taxcode attached and standart code recalc?
    Private Function isTaxCodeLoaded(ByVal val As Decimal, ByVal taxcodeID As Integer, ByVal standard As Integer) As Boolean
        Dim I, tcode As Integer
        Dim tx, drValue As Decimal
        For I = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            If (dtInvoiceTaxCodes.Rows(I)("TaxCodeID") = taxcodeID And dtInvoiceTaxCodes.Rows(I)("Standard") = standard And dtInvoiceTaxCodes.Rows(I)("ReCalc") = 1) Then
                tcode = taxCodeRowIndex(taxcodeID)
                drValue = val
                tx = Decimal.Round(dtCodes.Rows(tcode)("TaxRate") * drValue / 100, 4)
                dtInvoiceTaxCodes.Rows(I)("Tax") = dtInvoiceTaxCodes.Rows(I)("Tax") + tx
                dtInvoiceTaxCodes.Rows(I)("Total") = dtInvoiceTaxCodes.Rows(I)("TaxCode") + " Tax: " + Format(dtInvoiceTaxCodes.Rows(I)("Tax"), "####.00")
                Return True
            End If
        Next
        Return False


    End Function
    ''' <summary>
    ''' Appends one tax line and returns its tax amount so getTaxes can add it to tl. Standard 99
    ''' labels the line "Item", Standard 299 (the value btnAdditionalTaxes saves) labels it "Add",
    ''' and other values leave the code text bare. Format "####.00" always shows two decimals and
    ''' drops a leading zero, so 1.5 shows as "1.50" and 0.5 as ".50".
    ''' </summary>
    Private Function addTaxCode(ByVal val As Decimal, ByVal taxCodeID As Integer, ByVal taxShipping As Boolean, ByVal accum As Boolean, ByVal standard As Integer, Optional ByVal asEntered As Boolean = False) As Decimal

        Dim tcode As Integer
        Dim drTax As DataRow
        Dim tx As Decimal
        tcode = taxCodeRowIndex(taxCodeID)
        ' taxCodeRowIndex returns the row position in dtCodes, not the ID. That position stays valid because
        ' dtCodes is loaded only once per page instance.
        ' With asEntered, val is the tax amount itself and is charged as entered.
        tx = If(asEntered, Decimal.Round(val, 4), Decimal.Round(dtCodes.Rows(tcode)("TaxRate") * val / 100, 4))
        drTax = dtInvoiceTaxCodes.NewRow
        drTax("Standard") = standard
        drTax("Accum") = accum
        drTax("TaxShipping") = taxShipping
        drTax("TaxCodeID") = dtCodes.Rows(tcode)("TaxCodeID")
        drTax("TaxRate") = dtCodes.Rows(tcode)("TaxRate")
        drTax("ReCalc") = 0
        drTax("Tax") = tx
        If standard = 99 Then
            drTax("Total") = "Item " + dtCodes.Rows(tcode)("TaxCode") + " Tax: " + Format(tx, "####.00")
            drTax("TaxCode") = "Item " + dtCodes.Rows(tcode)("TaxCode")
        ElseIf standard = 299 Then
            drTax("Total") = "Add " + dtCodes.Rows(tcode)("TaxCode") + " Tax: " + Format(tx, "####.00")
            drTax("TaxCode") = "Add " + dtCodes.Rows(tcode)("TaxCode")
        Else
            drTax("Total") = dtCodes.Rows(tcode)("TaxCode") + " Tax: " + Format(tx, "####.00")
            drTax("TaxCode") = dtCodes.Rows(tcode)("TaxCode")
        End If
        dtInvoiceTaxCodes.Rows.Add(drTax)
        dtInvoiceTaxCodes.AcceptChanges()
        If cmbAddTaxes.Items.Count > 0 Then
            cmbAddTaxes.SelectedIndex = 0
        End If

        Return tx
    End Function
    ''' <summary>
    ''' Recomputes the tax lines and totals for the selected account. It resets non-numeric net text
    ''' to "0.00", takes the account's currency symbol for the labels, and gets the tax from
    ''' getTaxes with the account's default tax code. The total text is tax plus net, always shown
    ''' with two decimals. For example, net 100 and tax 15.5 give "115.50".
    ''' </summary>
    Private Sub linesTotals()
        Try
            If Not IsNumeric(txtNetValue.Text) Then
                txtNetValue.Text = "0.00"
            End If
            Dim Currsymbol As String
            Dim value As Decimal
            Dim indx As Integer = cmbAccountIDs.SelectedIndex
            If indx < 0 Then
                Exit Sub
            End If
            Currsymbol = dtIndex.Rows(indx).Item("CurrencySymbol")
            lblNetValue.Text = "Net Value " & Currsymbol
            value = getTaxes(CInt(dtIndex.Rows(indx).Item("TaxCodeID")))
            lblTotalValue.Text = "Total " & Currsymbol
            txtTotalInvoiceValue.Text = (value + CDec(txtNetValue.Text)).ToString("N2")
            lblTax.Text = "Tax " & Currsymbol
            lblTax.ToolTip = "Total Tax " & Currsymbol & " " & value.ToString("N2")

            Exit Sub
        Catch ex As Exception
            Dim val As String = Me.Title & ",  Error - unable to get lines totals."
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Exit Sub
        End Try



    End Sub
    ''' <summary>
    ''' Enter or Escape in the net value box recalculates taxes and the total.
    ''' </summary>
    Private Sub txtNetValue_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            linesTotals()
        End If
        Exit Sub
    End Sub
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        clearNote()
        Exit Sub

    End Sub
    ''' <summary>
    ''' Empties the tax lines so the total equals the net value. getTaxes does not read this check
    ''' box, so any later linesTotals call (a new account, Enter in the net box, an added tax)
    ''' builds the tax lines again.
    ''' </summary>
    Private Sub chkNoTax_Click(sender As Object, e As System.EventArgs)

        dtInvoiceTaxCodes.Clear()

        txtTotalInvoiceValue.Text = txtNetValue.Text
        Exit Sub
    End Sub
    ''' <summary>
    ''' Resets the credit note inputs and the caption. It also clears dtCustomerCodes, so the
    ''' account's saved codes stay out of the tax until loadAccountBalance runs again when an
    ''' account is selected.
    ''' </summary>
    Private Sub clearNote()
        txtNotes.Background = System.Windows.Media.Brushes.White
        txtNetValue.Background = System.Windows.Media.Brushes.White

        txtNetValue.Text = "0.00"
        txtNotes.Text = ""
        txtCaptionText.Text = "Status"
        dtCustomerCodes.Clear()
        txtTotalInvoiceValue.Text = "0.00"
        lblTax.Text = "Tax:"
        chkNoTax.IsChecked = False
        dtInvoiceTaxCodes.Clear()
        lblNoteReference.Text = "Reference"

        Exit Sub

    End Sub
    Private Function returnNetValue() As Decimal

        Return Decimal.Round(CDec(txtNetValue.Text), 4)

    End Function
    ''' <summary>
    ''' Lets the user add one extra tax code for this note. The dialog gets a copy of the cached
    ''' codes, the net and total values and the tax so far. On OK with a valid tax amount, a row
    ''' with Standard 299 is added to dtCustomerCodes and the totals are recalculated. The row
    ''' exists only in memory and is lost when clearNote runs or the account's codes are reloaded.
    ''' </summary>
    Private Sub btnAdditionalTaxes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'edit add tax codes windows

        Try
            Using frm As New frmAddTaxesDLG
            ' dtCodes is filled lazily by taxCodeRowIndex. Until totals have been calculated once it is
            ' empty, and the dialog is not opened.
            frm.dtTaxes = dtCodes.Copy
            ' has to be gl codes only
            ' remove tax ir read only
            If dtCodes.Rows.Count = 0 Then
                Exit Sub
            End If
            If IsNumeric(txtNetValue.Text) = False Then
                Exit Sub
            End If
            frm.netValue = CDec(txtNetValue.Text)
            frm.TotalValue = CDec(txtTotalInvoiceValue.Text)

            frm.taxTillNow = totalTax()
            If frm.ShowDialog = Forms.DialogResult.OK Then
                If frm.Cancel = True Then
                    Exit Sub
                Else
                    If Not SharedFunctions.verifyDecimal.valid(frm.txtTaxCharged.Text) Then
                        Forms.MessageBox.Show("Tax code not selected", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        Exit Sub
                    Else
                        ' if recalc - check if exist then dont add
                        Dim drNew As DataRow = dtCustomerCodes.NewRow
                        drNew("TaxCodeID") = frm.TaxCodeID
                        drNew("TaxRate") = frm.TaxRate
                        drNew("TaxCode") = frm.TaxCode
                        drNew("TaxShipping") = frm.TaxShipping
                        drNew("Standard") = 299
                        drNew("Tax") = Decimal.Round(CDec(frm.txtTaxCharged.Text), 4)
                        drNew("Accum") = frm.chkTaxTotal.Checked
                        ' The mapping is inverted. A checked chkReCalc stores ReCalc 0, so
                        ' getTaxes charges the entered amount. An unchecked one stores ReCalc 1,
                        ' so the tax is recomputed from the code's rate on each calculation.
                        If Not frm.chkReCalc.Checked Then
                            drNew("ReCalc") = 1
                        Else
                            drNew("ReCalc") = 0
                        End If
                        dtCustomerCodes.Rows.Add(drNew)
                        dtCustomerCodes.AcceptChanges()

                        linesTotals()
                    End If
                End If
            End If
            End Using

        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to edit tax codes  "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Posts and prints a credit note for the selected account. After the confirmation it checks in
    ''' this order: notes are not empty, the net value is numeric, the net value is above zero, a
    ''' printer exists, and both Accounts addresses exist. A failed check marks the field yellow or
    ''' shows a message and stops before anything is posted. Posting then takes a journal number,
    ''' writes the journal, the ledger and the tax postings in that order, and stops at the first
    ''' one that reports failure.
    ''' </summary>
    Private Sub btnPost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Save invoice and print
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim I As Integer
        I = cmbAccountIDs.SelectedIndex
        If I < 0 Then
            Exit Sub
        End If

        Dim msg As String = Forms.MessageBox.Show("Save credit note details?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If msg = vbOK Then
            txtNotes.Background = System.Windows.Media.Brushes.White
            txtNetValue.Background = System.Windows.Media.Brushes.White

            If txtNotes.Text = "" Then
                txtNotes.ToolTip = "Description must be provided"
                txtNotes.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If
            If Not IsNumeric(txtNetValue.Text) Then
                txtNetValue.ToolTip = "Value must be entered in a ##.00 format"
                txtNetValue.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If

            If CDec(txtNetValue.Text) <= 0 Then

                txtNetValue.ToolTip = "Value cannot be negative or zero"
                txtNetValue.Background = System.Windows.Media.Brushes.Yellow
                Exit Sub
            End If
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", , Me.Title)
                Exit Sub
            End If

            Try

                If Not printLoadData() Then
                    ' invalid data
                    Exit Sub
                End If

                ' Only this caption records that the note has been posted. Any code that sets
                ' txtCaptionText.Text to another value lets the next click take a new journal
                ' number and post again. That includes clearNote, cmdItemsClear and the items
                ' save. While the caption reads "Credit Note Saved", a click for the same
                ' customer only reprints.
                If txtCaptionText.Text <> "Credit Note Saved" OrElse CreditNoteAccountID <> dtIndex.Rows(I).Item("AccountID").ToString Then ' third call = cancel
                    Forms.Cursor.Current = Forms.Cursors.WaitCursor
                    Dim glx As New getJournalNo
                    If Not glx.fetch(My.Settings.UserID, m_UserS) Then
                        ' test return for error.  
                        Exit Sub
                    End If
                    JournalNo = glx.JournalNo
                    CreditNoteNo = "Cr-" & JournalNo
                    lblNoteReference.Text = "Credit Note: " & CreditNoteNo
                    txtItemsReference.Text = "Credit Note: " & CreditNoteNo

                    '  posting transCredit as positive, ledger as negative//
                    Dim trax As New glTransactions
                    '  adds new gldata
                    trax.addJournalPostSJR(CInt(dtIndex.Rows(I).Item("AccountID")), "Cr-" & JournalNo, "SL" & JournalNo, Decimal.Round(CDec(txtTotalInvoiceValue.Text) - totalTax(), decimalsInv), Decimal.Round(totalTax(), decimalsInv), txtNotes.Text, 0, CInt(dtIndex.Rows(I).Item("CurrencyID")), 0, 0, My.Settings.UserID, m_UserS)
                    '  addledger
                    If Not trax.addLedgerPostSL(dtIndex.Rows(I).Item("AccountID"), Decimal.Round(CDec(txtNetValue.Text) + totalTax(), decimalsInv), "Cr-" & JournalNo, "Credit", "SR" & JournalNo, My.Settings.UserID, m_UserS) Then
                        Exit Sub
                    End If

                    '  addJournal tax postings
                    Dim TaxTrans As New DataTable
                    TaxTrans = trax.dtTransactions.Clone
                    Dim drtax As DataRow
                    Dim K As Integer
                    For K = 0 To dtInvoiceTaxCodes.Rows.Count - 1
                        ' Only tax lines above zero are posted. Each amount is divided by the
                        ' account's ConversionRate, so tax 15 at rate 1.5 posts 10.00 with two
                        ' decimals.
                        If dtInvoiceTaxCodes.Rows(K)("Tax") > 0 Then ' greater than zero
                            drtax = TaxTrans.NewRow
                            drtax("Tax") = Decimal.Round(dtInvoiceTaxCodes.Rows(K)("Tax") / dtIndex.Rows(I)("ConversionRate"), decimalsInv)
                            drtax("TaxCodeID") = dtInvoiceTaxCodes.Rows(K)("TaxCodeID")
                            drtax("Reference") = "Cr-" & JournalNo
                            drtax("JournalNo") = "SR" & JournalNo
                            drtax("InputOutput") = 1
                            drtax("DebitCredit") = "Debit"
                            drtax("CurrencyID") = dtIndex.Rows(I)("CurrencyID")
                            drtax("AccountID") = dtIndex.Rows(I).Item("AccountID")
                            TaxTrans.Rows.Add(drtax)

                        End If
                    Next
                    TaxTrans.AcceptChanges()

                    If Not trax.postToJournalTax(TaxTrans, My.Settings.UserID, m_UserS) Then
                        Exit Sub
                    End If

                    ' Set only after all three postings succeed, so a failed step leaves the
                    ' caption unchanged.
                    txtCaptionText.Text = "Credit Note Saved"
                    CreditNoteAccountID = dtIndex.Rows(I).Item("AccountID").ToString
                End If
                ' Runs after a new posting and also on the reprint path, where the caption already
                ' reads "Credit Note Saved" for this account.
                printReturnNote()

            Catch ex As Exception
                Dim val As String = Me.Title & " ,  Error - unable to save credit note details.  "
                ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            End Try

        End If
        Exit Sub
    End Sub

#End Region
#Region "dgvPreview"

    ' inventory item search
    Private Sub btnGoItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getItem(txtItemNo.Text, "", "")
        Exit Sub
    End Sub
    ''' <summary>
    ''' The selection dialog returns both the item and its store, so loadItem receives a warehouse
    ''' and location and skips the "Location not selected" error when the location is set.
    ''' Cancelling or closing the dialog adds nothing.
    ''' </summary>
    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmSelectItemIndexOEDialog
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        frm.ShowDialog()
        If frm.DialogResult = Forms.DialogResult.OK Then
            If frm.cancel = True Then
                frm.Dispose()
                Exit Sub
            Else
                lf = 0
                txtItemNo.Text = frm.ItemNo
                lf = 1
                loadItem(frm.ItemNo, frm.ItemDesc, "", frm.StoreName, frm.StoreLocation)
            End If

        End If
        frm.Dispose()

    End Sub
    ''' <summary>
    ''' The search dialog returns only an item number. getItem then checks it and adds it with no
    ''' warehouse or location.
    ''' </summary>
    Private Sub btnViewAdditionalSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmindex As New frmInvSearch1
        frmindex.UserID = My.Settings.UserID
        frmindex.UserS = m_UserS
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        frmindex.ShowDialog()
        If frmindex.DialogResult = Forms.DialogResult.OK Then
            If frmindex.Cancel = True Then
                frmindex.Dispose()
                Exit Sub
            Else
                lf = 0
                txtItemNo.Text = frmindex.findItem
                lf = 1
                getItem(frmindex.findItem, "", "")
            End If

        End If
        frmindex.Dispose()
    End Sub
    Private Sub txtItemNo_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            getItem(txtItemNo.Text, "", "")
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Adds an item row by number. If the service does not know the number, findItem opens a search
    ''' dialog on it and the chosen number is checked again. An empty result from that dialog adds
    ''' nothing. The row is built from the first verified row, and service errors are logged.
    ''' </summary>
    Private Function getItem(ByVal ItemNo As String, ByVal StoreName As String, ByVal StoreLocation As String) As Boolean
        If ItemNo Is Nothing Then
            ItemNo = ""
        End If
        Try
            Dim mg As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim drItemNumber As New DataTable
            drItemNumber = mg.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
            If drItemNumber.Rows.Count = 0 Then
                ItemNo = findItem(ItemNo)
                If ItemNo = "" Then
                    Exit Function
                End If
                drItemNumber = mg.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
            End If
            loadItem(CStr(drItemNumber.Rows(0).Item("ItemNumber")), CStr(drItemNumber.Rows(0).Item("ItemDesc")), CStr(drItemNumber.Rows(0).Item("SupplierDesc")), StoreName, StoreLocation)
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to get item data (2)  "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
        End Try
    End Function
    ''' <summary>
    ''' Searches the item index for the text and lets the user pick from a grid. It returns the
    ''' first column of the chosen row, or an empty string when nothing matches, the dialog is
    ''' cancelled, no row is current, or the search fails.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Try
            Dim mg As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)

            Dim dtItemsFind As New DataTable
            dtItemsFind = mg.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy
            If dtItemsFind.Rows.Count > 0 Then
                Using frmItem As New frmFindItem
                frmItem.DataGrid1.DataSource = dtItemsFind
                If frmItem.ShowDialog = Forms.DialogResult.OK Then
                    Dim I As Integer = frmItem.DataGrid1.CurrentRowIndex
                    If I < 0 Then

                        Return ""
                    End If
                    Return frmItem.DataGrid1.Item(I, 0)
                End If
                End Using
            Else
                Forms.MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return ""
            End If
        Catch ex As Exception
            Dim val As String = Me.Title & " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Return ""
        End Try

        Return "" ' invalid selection
    End Function
    ''' <summary>
    ''' Inserts the new row at the top of the grid and selects it. The column errors set here make
    ''' dtPreview.HasErrors true, and they stay until validateCredits clears and re-checks every
    ''' row, which btnItemsSave does before it tests HasErrors.
    ''' </summary>
    Private Function loadItem(ByVal ItemNumber As String, ByVal ItemDesc As String, ByVal Desc2 As String, ByVal StoreName As String, ByVal StoreLocation As String) As Boolean

        Dim drPreview As DataRow = dtPreview.NewRow

        drPreview("ItemNumber") = ItemNumber
        drPreview("Description") = ItemDesc
        drPreview("Notes") = ""
        drPreview("Warehouse") = StoreName
        drPreview("Location") = StoreLocation
        If drPreview("Location") = "" Then
            drPreview.SetColumnError("Location", "Location not selected")
        End If
        drPreview("Qty") = 0
        drPreview.SetColumnError("Qty", "Qty must be specified")
        dtPreview.Rows.InsertAt(drPreview, 0)
        dtPreview.AcceptChanges()
        dgvPreview.CurrentCell = dgvPreview.Rows(0).Cells(0)
        setTextPositionItem() ' set cursor
        Return True
    End Function
    ''' <summary>
    ''' Shows the selected row as a 1-based position. With rows present but none selected it shows
    ''' "Row 0 of N" and leaves the plain tooltip.
    ''' </summary>
    Private Sub setTextPositionItem()
        lblRowItem.ToolTip = "Index"
        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim intCurrentRow As Integer = -1
        If dgvPreview.SelectedRows.Count > 0 Then
            intCurrentRow = dgvPreview.CurrentRow.Index
        End If
        lblRowItem.Text = "Row " & (intCurrentRow + 1).ToString & " of " & dtPreview.Rows.Count.ToString
        If intCurrentRow >= 0 Then
            lblRowItem.ToolTip = "Index - selected item:  " + dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        End If
        txtCurrentRowItem.Text = (intCurrentRow + 1).ToString
    End Sub
    Private Sub btnNextItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
            setTextPositionItem()
        End If
        Exit Sub

    End Sub
    Private Sub btnPrevItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
            setTextPositionItem()
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Jumps to a 1-based row number typed by the user. For example, 3 scrolls to and selects grid
    ''' row index 2. Numbers past the last row are ignored.
    ''' </summary>
    Private Sub btnFindItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not SharedFunctions.WholeNumber.valid(txtCurrentRowItem.Text) Then Exit Sub
        Dim RowNumber As Integer = CInt(txtCurrentRowItem.Text)
        If RowNumber <= dgvPreview.Rows.Count Then
            dgvPreview.FirstDisplayedScrollingRowIndex = RowNumber - 1
            dgvPreview.CurrentCell = dgvPreview.Rows(RowNumber - 1).Cells(0)
            setTextPositionItem()
        End If
        Exit Sub

    End Sub
    Private Sub dgvPreview_Click(sender As System.Object, e As System.EventArgs) Handles dgvPreview.Click

        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If
        setTextPositionItem()
        Exit Sub

    End Sub
    Private Sub dgvPreview_Sorted(sender As System.Object, e As System.EventArgs) Handles dgvPreview.Sorted
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        setTextPositionItem()
        Exit Sub

    End Sub
    ''' <summary>
    ''' Only sets error text and never cancels, so invalid input stays in the cell and shows as an
    ''' error. A Qty is accepted when it parses as a whole number of zero or more. A Location is
    ''' looked up for the row's item, and when found its Warehouse is filled from the service
    ''' result.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        dgvPreview.Rows(e.RowIndex).ErrorText = ""
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If dgvPreview.Columns(e.ColumnIndex).Name = "Qty" Then
            Dim qty As Integer
            If Not Integer.TryParse(e.FormattedValue.ToString, qty) OrElse qty < 0 Then
                dgvPreview.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvPreview.Columns(e.ColumnIndex).Name = "Location" Then

            Dim mg As rem_gen.IStores = CType(Activator.GetObject(GetType(rem_gen.IStores), locationURI), rem_gen.IStores)
            Dim dtLoc As New DataTable
            Try
                dtLoc = mg.verifyStoreLocation(CStr(dgvPreview.CurrentRow.Cells("ItemNumber").Value), e.FormattedValue.ToString, My.Settings.UserID, m_UserS).Copy
            Catch ex As Exception
                Dim val As String = Me.Title & " , Error  - unable to verify location "
                ErrorMsgWrite.WriteMsg(val, ex.Message, True)
                Exit Sub
            End Try
            If dtLoc.Rows.Count = 0 Then
                dgvPreview.CurrentCell.ErrorText = "Item - location does not exist"
            Else
                dgvPreview.CurrentRow.Cells("Warehouse").Value = dtLoc.Rows(0).Item("Warehouse")
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
            End If
        End If

    End Sub
    ''' <summary>
    ''' Raised when the grid cannot store an edited value in dtPreview, for example letters typed
    ''' into the Integer Qty column.
    ''' </summary>
    Private Sub dgvPreview_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvPreview.DataError

        If dgvPreview.SelectedRows.Count > 0 Then
            dgvPreview.CurrentCell.ErrorText = "Input Error"
        End If

        Forms.MessageBox.Show("Data entry error ", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Column index 3 is Location in the order set by setdgvPreview_Style. Unless
    ''' chkDoNotDisplayLocSel is checked, starting an edit there opens the location picker for the
    ''' selected item. Its choice fills Location and Warehouse and clears their error texts, while
    ''' cancelling marks the cell "No location selected".
    ''' </summary>
    Private Sub dgvPreview_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvPreview.EditingControlShowing
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If dgvPreview.CurrentCell.ColumnIndex = 3 And Not e.Control Is Nothing Then
            If chkDoNotDisplayLocSel.IsChecked = False Then
                If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
                Dim frm As New inv_find_location_win_dlg
                frm.m_ItemNumber = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
                frm.UserS = m_UserS
                If frm.ShowDialog() = True Then
                    dgvPreview.SelectedRows(0).Cells("Location").Value = frm.returnLoc
                    dgvPreview.SelectedRows(0).Cells("Warehouse").Value = frm.returnWarehouse
                    dgvPreview.CurrentCell.ErrorText = "--"
                    dgvPreview.CurrentCell.ErrorText = ""
                    dgvPreview.CurrentRow.Cells("Warehouse").ErrorText = "-"
                    dgvPreview.CurrentRow.Cells("Warehouse").ErrorText = ""

                    Exit Sub

                Else
                    dgvPreview.CurrentCell.ErrorText = "No location selected"
                    Exit Sub
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the location editor with the selected item number filled into both of its item fields.
    ''' The result does not change the grid.
    ''' </summary>
    Private Sub btnViewLocationsItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim dlg As New inv_locations_edit_dlg
        dlg.txtNewItem.Text = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        dlg.txtNewItemLoc.Text = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        dlg.UserS = m_UserS

        Select Case dlg.ShowDialog
            Case 1
                Exit Sub
            Case 0

        End Select
        Exit Sub
    End Sub
    Private Sub btnRemoveItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then
            cmdItemsClear()
            Exit Sub
        End If
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' Removing the grid row also deletes the bound dtPreview row, and AcceptChanges below
        ' commits that deletion.
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index) ' mark for delete remove at run time
        dtPreview.AcceptChanges()
        setTextPositionItem()
        Exit Sub

    End Sub
    ''' <summary>
    ''' Empties the returned-items grid and resets the caption to "Status", which also ends the
    ''' "Saved" state that stops btnItemsSave from saving twice.
    ''' </summary>
    Private Sub cmdItemsClear()
        txtCaptionText.Text = "Status"
        dtPreview.Clear()
        setTextPositionItem()

    End Sub
#End Region
    ''' <summary>
    ''' Saves the returned items for the selected account and prints them. While the caption reads
    ''' "Saved", a click only reprints. Otherwise validateCredits refreshes every row's errors, any
    ''' remaining error stops the save, and the rows go to the returns journal service with
    ''' txtItemsReference as their reference. A save error is logged and leaves the caption
    ''' unchanged so the user can try again.
    ''' </summary>
    Private Sub btnItemsSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim msg As String = Forms.MessageBox.Show("Save preview ? ", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If msg = vbOK Then
            Dim l As Integer
            l = cmbAccountIDs.SelectedIndex
            If l < 0 Then
                Exit Sub
            End If

            If dtPreview.Rows.Count = 0 Then
                Exit Sub
            End If
            If txtCaptionText.Text <> "Saved" Then ' third call = cancel
                dtPreview.AcceptChanges()
                If Not validateCredits() Then
                    Exit Sub
                End If
                If dtPreview.HasErrors Then
                    Forms.MessageBox.Show("Import errors must be cleared before saving", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtPreview.AcceptChanges()

                Forms.Cursor.Current = Forms.Cursors.WaitCursor
                Try
                    Dim cr As rem_gen.IreturnsJournal = CType(Activator.GetObject(GetType(rem_gen.IreturnsJournal), locationURI), rem_gen.IreturnsJournal)

                    Dim dtdsp As New rem_gen.dtDSParameters
                    dtdsp.GeneralPurpose = dtPreview.Copy
                    dtdsp.strEntity = txtItemsReference.Text
                    dtdsp.AccountID = CInt(dtIndex.Rows(l).Item("AccountID"))
                    dtdsp.intEntity = 1 '  'ReturnMode
                    dtdsp.userID = My.Settings.UserID
                    dtdsp.intEntity2 = 7
                    cr.rjJournalItemsInsert(dtdsp, My.Settings.UserID, m_UserS)
                Catch ex As Exception
                    Dim val As String = Me.Title & " , Error  - unable to save returned items  "
                    ErrorMsgWrite.WriteMsg(val, ex.Message, True)
                    Exit Sub
                End Try

                txtCaptionText.Text = "Saved"
            End If
            printReturnNoteItems()
        End If
        Exit Sub

    End Sub
    Private Sub mnuImportNoLoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csvNoLocations")
        Exit Sub
    End Sub
    Private Sub mnuImport_Loc_Qty(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csv")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Imports rows from a CSV file into dtPreview in one of two layouts. The whole file is read
    ''' and each line is matched separately with a Multiline regex. A line whose first field is
    ''' "ItemNumber" is treated as a header and skipped. Values are placed in dtPreview column
    ''' order, and with no primary key LoadDataRow appends them after the existing rows. After
    ''' either import, validateCredits marks bad rows.
    ''' </summary>
    Private Sub selectfile(ByVal filetype As String)
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Dim myStreamReader As StreamReader
        Try

            Dim ln As String
            Dim csvMatch As Match
            Dim myData As New DataTable
            Dim values As Object()
            Dim regexObjParameters As Regex
            Dim txt As String
            If filetype = "csv" Then
                Dim myOpenFileDialog As New Forms.OpenFileDialog()
                myOpenFileDialog.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                myOpenFileDialog.FilterIndex = 2
                If myOpenFileDialog.ShowDialog() = Forms.DialogResult.OK Then
                    ' Insert code to read the stream here.
                    myStreamReader = New System.IO.StreamReader(myOpenFileDialog.OpenFile())
                    If myStreamReader Is Nothing Then
                        Forms.MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    txt = myStreamReader.ReadToEnd
                    myStreamReader.Close()


                    dtPreview.BeginLoadData()
                    regexObjParameters = New Regex("^([^,]+),([^,]\s*)$")
                    ' Five fields, Item, Qty, Warehouse, Location and Notes as the menu names them:
                    ' the first must be non-empty, the others may be empty.
                    ln = "^([^,]+),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    ' In Multiline mode $ matches before "\n" but not before "\r", so on files
                    ' with "\r\n" line endings the last field keeps a trailing "\r". The TrimEnd
                    ' calls below remove it. A file with no matching line is rejected before any
                    ' row is added.
                    If Regex.Matches(txt, ln, RegexOptions.Multiline).Count = 0 Then
                        Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtPreview.EndLoadData()
                        Exit Sub
                    End If
                    For Each csvMatch In Regex.Matches(txt, ln, RegexOptions.Multiline)
                        If csvMatch.Groups(1).Value.ToString <> "ItemNumber" Then
                            ' For example, the line "A100,5,Main,B2,damaged" becomes ItemNumber
                            ' A100, an empty Description, Warehouse Main, Location B2, Qty "5" and
                            ' Notes damaged.
                            values = New Object() {csvMatch.Groups(1).Value.ToString, "", csvMatch.Groups(3).Value.TrimEnd, csvMatch.Groups(4).Value.TrimEnd, csvMatch.Groups(2).Value.ToString.TrimEnd, csvMatch.Groups(5).Value.TrimEnd}
                            dtPreview.LoadDataRow(values, False)
                        End If
                    Next
                    Try
                        dtPreview.EndLoadData()
                    Catch ex As Exception
                    End Try

                End If
            ElseIf filetype = "csvNoLocations" Then
                'csvNoLocations - "ItemNumber","Qty","Notes"
                Dim myOpenFileDialog As New Forms.OpenFileDialog()
                myOpenFileDialog.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                myOpenFileDialog.FilterIndex = 2
                If myOpenFileDialog.ShowDialog() = Forms.DialogResult.OK Then
                    ' Insert code to read the stream here.
                    myStreamReader = New System.IO.StreamReader(myOpenFileDialog.OpenFile())
                    If myStreamReader Is Nothing Then
                        Forms.MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    txt = myStreamReader.ReadToEnd
                    myStreamReader.Close()

                    dtPreview.BeginLoadData()
                    regexObjParameters = New Regex("^([^,]+),([^,]\s*)$")
                    ' Three fields: item, quantity and notes. Here even the item may be empty. For
                    ' example, "A100,3,broken" gives Qty 3 and Notes broken with no warehouse or
                    ' location, so validateCredits then flags the Location and Warehouse columns.
                    ln = "^([^,]*),([^,]*),([^,]*)$"
                    If Regex.Matches(txt, ln, RegexOptions.Multiline).Count = 0 Then
                        Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtPreview.EndLoadData()
                        Exit Sub
                    End If
                    For Each csvMatch In Regex.Matches(txt, ln, RegexOptions.Multiline)
                        If csvMatch.Groups(1).Value.ToString <> "ItemNumber" Then
                            values = New Object() {csvMatch.Groups(1).Value.ToString, "", "", "", csvMatch.Groups(2).Value.ToString.TrimEnd, csvMatch.Groups(3).Value.TrimEnd}
                            dtPreview.LoadDataRow(values, False)
                        End If
                    Next
                    Try
                        dtPreview.EndLoadData()
                    Catch ex As Exception
                    End Try

                End If
            End If

            validateCredits()
            setTextPositionItem()
        Catch ex As Exception
            Dim val As String = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Checks every grid row against the services and records problems as column errors instead of
    ''' stopping. Nulls become empty text, or "0" for Qty. The item must exist, Qty must be a whole
    ''' number, and the item must have the given location. The warehouse name must be in the plant
    ''' index, and that plant must be the plant of the location found. It returns False only for an
    ''' empty table or a service failure, so callers test dtPreview.HasErrors for bad rows.
    ''' </summary>
    Private Function validateCredits() As Boolean

        Try
            If dtPreview.Rows.Count = 0 Then
                Return False
            End If
            Dim dt As New DataTable
            Dim dv As DataView
            Dim pntr As Integer
            Dim Plants As rem_gen.IPlant = CType(Activator.GetObject(GetType(rem_gen.IPlant), locationURI), rem_gen.IPlant)
            dt = Plants.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
            dv = New DataView(dt)
            ' Sorting the view by PlantName lets Find below look up a warehouse by name and return
            ' its view position.
            dv.Sort = "PlantName"
            Dim cIndex As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim cStores As rem_gen.IStores = CType(Activator.GetObject(GetType(rem_gen.IStores), locationURI), rem_gen.IStores)
            Dim dtcat As New DataTable
            Dim ln As Integer = 0
            For Each drow As DataRow In dtPreview.Rows
                drow.ClearErrors()

                If IsDBNull(drow.Item("ItemNumber")) Then
                    drow.Item("ItemNumber") = ""
                End If
                If IsDBNull(drow.Item("Description")) Then
                    drow.Item("Description") = ""
                End If
                If IsDBNull(drow.Item("Location")) Then
                    drow.Item("Location") = ""
                End If
                If IsDBNull(drow.Item("Qty")) Then
                    drow.Item("Qty") = "0"
                End If
                If IsDBNull(drow.Item("Warehouse")) Then
                    drow.Item("Warehouse") = ""
                End If

                dtcat.Clear()
                dtcat = cIndex.verifyItemNumber(CStr(drow.Item("ItemNumber")), My.Settings.UserID, m_UserS).Copy

                If dtcat.Rows.Count = 0 Then
                    drow.SetColumnError("ItemNumber", "Invalid Item")
                End If
                If Not SharedFunctions.WholeNumber.valid(drow.Item("Qty")) Then
                    drow.SetColumnError("Qty", "Stock Qty must be a whole number ")
                End If
                dtcat.Clear()
                dtcat = cStores.verifyStoreLocation(CStr(drow.Item("ItemNumber")), CStr(drow.Item("Location")), My.Settings.UserID, m_UserS).Copy
                If dtcat.Rows.Count = 0 Then
                    drow.SetColumnError("Location", "Item - location does not exist")
                End If
                If IsDBNull(drow.Item("Warehouse")) Then
                    drow.Item("Warehouse") = ""
                End If
                pntr = dv.Find(drow.Item("Warehouse"))
                If pntr < 0 Then
                    drow.SetColumnError("Warehouse", "Invalid Warehouse ")
                Else
                    Dim plntID As Integer
                    plntID = dv(pntr)("PlantID")
                    If dtcat.Rows.Count > 0 Then
                        ' Only checked when the location lookup above found a row. A missing
                        ' location is already flagged, so no mismatch is added for it.
                        If (plntID <> dtcat.Rows(0)("PlantID")) Then
                            drow.SetColumnError("Warehouse", "Warehouse - location mismatch")

                        End If
                    End If
                End If
                ln = ln + 1
            Next

        Catch ex As Exception
            Dim val As String = "Unable to validate stock credits"
            ErrorMsgWrite.WriteMsg(val, ex.Message, True)
            Return False

        End Try

        Return True
    End Function
#Region "unload"
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Saves the page's settings when it unloads. The current account's ID or name, depending on
    ''' search mode, moves to the top of the search history, and the first 25 entries are written to
    ''' the history file. The search mode, print copies and decimal choice go to the registry, and
    ''' the key is created if it is missing. Each part has its own Try, and failures are swallowed
    ''' so unloading continues.
    ''' </summary>
    Private Sub saveIndexes()
        Dim I As Integer
        Dim val, strIndex As String
        Dim FILE_NAME As String

        Try

            val = "0"
            I = cmbAccountIDs.SelectedIndex

            If I >= 0 Then

                If chkSearchBy.IsChecked = False Then
                    val = dtIndex.Rows(I).Item("AccountID")

                ElseIf chkSearchBy.IsChecked = True Then
                    val = dtIndex.Rows(I).Item("AccountName")

                End If
                If cmbSearchIndex.Items.Contains(val) Then
                    cmbSearchIndex.Items.Remove(val)
                End If
                cmbSearchIndex.Items.Insert(0, val)
            End If


            I = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim indx As String
                ' This is the file loadSearchHistory reads. Me.Name comes from x:Name in the XAML, so
                ' renaming the page changes both this file name and the registry key.
                Dim objWriter As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)

                For Each indx In cmbSearchIndex.Items
                    If indx > "" Then
                        objWriter.WriteLine(indx)
                    End If
                    I = I + 1
                    ' The counter also counts empty entries that are not written, so only the
                    ' first 25 combo items are considered. For example, 30 history entries leave
                    ' the last 5 unsaved.
                    If I = 25 Then
                        Exit For
                    End If

                Next
                objWriter.Close()
            End If


        Catch ex As Exception

        End Try

        Try
            Dim chk As Integer


            chk = 0
            ' Converting a checked Boolean to Integer gives -1 and an unchecked one gives 0, so
            ' the registry gets "-1" or "0". Page_Loaded reads any non-zero value as checked.
            chk = chkSearchBy.IsChecked
            Dim regKey As Microsoft.Win32.RegistryKey

            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            If regKey IsNot Nothing Then
                regKey.SetValue("filter", chk.ToString)
                regKey.Close()
            Else
                Dim myreg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sSubKey As Microsoft.Win32.RegistryKey = myreg.CreateSubKey("Beltevex")
                Dim newkey As Microsoft.Win32.RegistryKey = sSubKey.CreateSubKey(Me.Name)
                newkey.SetValue("filter", chk.ToString)
                newkey.Close()
                sSubKey.Close()
                myreg.Close()
            End If

        Catch ex As Exception
        End Try

        Try

            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            If regKey IsNot Nothing Then
                regKey.SetValue("copies", NumericPrintCopies.Text)
                regKey.Close()
            Else
                Dim myreg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sSubKey As Microsoft.Win32.RegistryKey = myreg.CreateSubKey("Beltevex")
                Dim newkey As Microsoft.Win32.RegistryKey = sSubKey.CreateSubKey(Me.Name)
                newkey.SetValue("copies", NumericPrintCopies.Text)
                newkey.Close()
                sSubKey.Close()
                myreg.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)

            ' Only when the decimals combo has no selection is the stored value read back into it,
            ' so the write below does not save -1 over an earlier choice.
            If regKey IsNot Nothing AndAlso cmbDecimals.SelectedIndex < 0 Then
                cmbDecimals.SelectedIndex = (CInt(regKey.GetValue("decimals", 0)))   ' CInt

            End If
            If regKey IsNot Nothing Then regKey.Close()


        Catch ex As Exception

        End Try

        Try

            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            If regKey IsNot Nothing Then
                regKey.SetValue("decimals", cmbDecimals.SelectedIndex)
                regKey.Close()
            Else

                Dim myreg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sSubKey As Microsoft.Win32.RegistryKey = myreg.CreateSubKey("Beltevex")

                Dim newkey As Microsoft.Win32.RegistryKey = sSubKey.CreateSubKey(Me.Name)
                newkey.SetValue("decimals", cmbDecimals.SelectedIndex)
                newkey.Close()
                sSubKey.Close()
                myreg.Close()
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Marks Backspace as handled so the key goes no further through the routed event chain. In a
    ''' WPF navigation host Backspace otherwise acts as a back-navigation key.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Back Then
            e.Handled = True
        End If
        Exit Sub
    End Sub
#End Region
End Class
