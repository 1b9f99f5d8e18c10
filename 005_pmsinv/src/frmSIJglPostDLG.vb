''' <summary>
''' Shows a preview of the general-ledger lines for a batch of unposted journal rows and, once
''' confirmed, posts them. Before the form loads, the caller sets Ledger to sj, pj, cn, dn or cb and
''' fills dtTransactions. Load then builds the dtAccount schema, binds it to the grid and runs
''' ledgerPost, which sums the unposted source rows into the form's total fields and turns each
''' total into a Dr or Cr row against a default account. The post button sends every positive row
''' under one fetched journal number and then marks the source rows posted. The text of lblPosted
''' also serves as the state flag, and only "Preview" allows posting.
''' </summary>
Public Class frmSIJglPostDLG
    ''' <summary>
    ''' Set through UserS and passed, together with My.Settings.UserID, to every default-account
    ''' lookup, journal-number fetch and posting call below.
    ''' </summary>
    Dim m_UserS As String
    Dim m_UserID As Integer
    WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property
    ''' <summary>
    ''' Checked before posting sales invoices (SIJ2), credit notes (SRJ2) and debit notes (PRJ2).
    ''' </summary>
    Dim Per As New Permissions
    ''' <summary>
    ''' Source rows supplied by the caller. Every ledger reads a Posted column. sj, pj, cn and dn
    ''' also read Net and Tax, and sj and pj read Shipping. cb reads Dr, Cr, Ledger and Discount.
    ''' After the GL lines are sent, the same table is handed to PostandUpdateJournal.
    ''' </summary>
    Public dtTransactions As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & _
     My.Settings.ConnectServer.ToString & ":" & _
     My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Running totals start at zero for each form instance and are only ever added to. The
    ''' getValues methods must therefore run once per instance, because a second run would double
    ''' every amount.
    ''' </summary>
    Dim Net As Decimal
    Dim OutputTax As Decimal
    Dim Shipping As Decimal
    Dim InputTax As Decimal

    ''' <summary>
    ''' Holds one preview row per GL line. The grid displays it, and the post methods read
    ''' AccountID, Amount, DebitCredit and Post from each row.
    ''' </summary>
    Dim dtAccount As New DataTable
    ''' <summary>
    ''' Set True only when the dialog is closed while still in preview. DialogResult is OK either
    ''' way, so this flag is how the caller tells a dismissed preview from a completed post.
    ''' </summary>
    Public cancel As Boolean = False
    ''' <summary>
    ''' Picks the branch in ledgerPost and in the post button. Any other value leaves the grid empty
    ''' and makes the button do nothing.
    ''' </summary>
    Public Ledger As String = ""


    ''' <summary>
    ''' Cash-book discount totals. discAllowed comes from Ledger 3 rows with a Dr value, and
    ''' discReceived comes from Ledger 2 rows with a Cr value.
    ''' </summary>
    Dim discAllowed As Decimal
    Dim discReceived As Decimal

    ''' <summary>
    ''' Cached default debtor and creditor accounts. An ID of 0 means not yet looked up, so the
    ''' lookup runs once even when the cash-book path calls getDebtor or getCreditor three times.
    ''' </summary>
    Dim debtorsID As Integer
    Dim debtorsName As String
    Dim creditorsID As Integer
    Dim creditorsName As String

    ''' <summary>
    ''' Cash-book totals, summed from the Dr or Cr strings of unposted rows and split by their
    ''' Ledger value.
    ''' </summary>
    Dim TotalPayments As Decimal
    Dim TotalPaymentsReturns As Decimal
    Dim TotalDeposits As Decimal
    Dim TotalDepositsReturns As Decimal

    ''' <summary>
    ''' Each branch sums the source rows first, because the row builders read the totals. The verify
    ''' step stops at the first default account that cannot be found, and the button is then
    ''' disabled so a half-built, unbalanced preview cannot be posted.
    ''' </summary>
    Private Sub ledgerPost()
        If Ledger = "sj" Then
            getValuesSJ()
            If verifyAccountDefaultsSJ() = False Then btnMakePayment.Enabled = False
        ElseIf Ledger = "pj" Then
            getValuesPJ()
            If verifyAccountDefaultsPJ() = False Then btnMakePayment.Enabled = False
        ElseIf Ledger = "cn" Then
            getValuesCN()
            If verifyAccountDefaultsCN() = False Then btnMakePayment.Enabled = False
        ElseIf Ledger = "dn" Then
            getValuesDN()
            If verifyAccountDefaultsDN() = False Then btnMakePayment.Enabled = False
        ElseIf Ledger = "cb" Then
            getValuesCB()
            If verifyAccountDefaultsCB() = False Then btnMakePayment.Enabled = False
        End If
    End Sub
    Private Sub frmSIJglPostDLG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the dialog on the primary screen.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        lblPosted.Text = "Preview"
        Cursor.Current = Cursors.WaitCursor

        ' The schema must exist before the grid is bound and before ledgerPost adds rows, because
        ' every builder calls NewRow and assigns these columns.
        tableSchema()
        dgTransactions.DataSource = dtAccount
        ledgerPost()

    End Sub
#Region "tableSchema "
    ''' <summary>
    ''' Dr, Cr and Amount hold strings made with Format(value, "####.0000"). For example, 12.5
    ''' becomes "12.5000" and zero becomes ".0000". The posting loops compare Amount with 0, so a
    ''' zero row is shown but never sent.
    ''' </summary>
    Private Sub tableSchema()
        dtAccount.Columns.Add("AccountID", GetType(Int32))
        dtAccount.Columns.Add("AccountName", GetType(String))
        dtAccount.Columns.Add("Dr", GetType(String))
        dtAccount.Columns.Add("Cr", GetType(String))
        dtAccount.Columns.Add("DebitCredit", GetType(String))
        dtAccount.Columns.Add("Post", GetType(String))
        dtAccount.Columns.Add("Amount", GetType(String))
        ' Marked Hidden so the grid does not show these columns, while the posting loops still
        ' read them.
        dtAccount.Columns("Amount").ColumnMapping = Data.MappingType.Hidden
        dtAccount.Columns("DebitCredit").ColumnMapping = Data.MappingType.Hidden
    End Sub
#End Region

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' After a successful post the label no longer reads "Preview", so cancel stays False.
        If lblPosted.Text = "Preview" Then
            cancel = True
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    Private Sub btnMakePayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMakePayment.Click
        ' Any label other than "Preview", including "Posted " with a trailing space from the
        ' purchase path, blocks a second post of the same batch.
        If lblPosted.Text <> "Preview" Then Return

        Dim mbox As String = MsgBox("Post to General Ledger?", MsgBoxStyle.OkCancel, Me.Text)
        ' Only OK continues. Cancel leaves the preview unchanged and still postable.
        If mbox <> MsgBoxResult.Ok Then Return
        If Ledger = "sj" Then
            sijPost()
        ElseIf Ledger = "pj" Then
            pijPost()
        ElseIf Ledger = "cn" Then
            cnPost()
        ElseIf Ledger = "dn" Then
            dnPost()
        ElseIf Ledger = "cb" Then
            cbPost()
        End If

    End Sub

#Region "SJ Post"


    ''' <summary>
    ''' Example: unposted rows with Net 60 and 40, Tax 9 and 6, and Shipping 10 and 0, plus a posted
    ''' row with Net 50, give Net 100, OutputTax 15 and Shipping 10. The caption then reads "Net:
    ''' 100.0000  Tax: 15.0000  Shipping: 10.0000".
    ''' </summary>
    Private Sub getValuesSJ()


        For i As Integer = 0 To dtTransactions.Rows.Count - 1
            If dtTransactions.Rows(i).Item("Posted") = False Then
                Net += dtTransactions.Rows(i).Item("Net")
                OutputTax += dtTransactions.Rows(i).Item("Tax")
                Shipping += dtTransactions.Rows(i).Item("Shipping")
            End If
        Next

        dgTransactions.CaptionText = "Net: " & Format(Net, "####.0000") & _
                                        "  Tax: " & Format(OutputTax, "####.0000") & _
                                         "  Shipping: " & Format(Shipping, "####.0000")
    End Sub
    ''' <summary>
    ''' Builds the invoice entry by crediting sales with Net, crediting shipping and output tax when
    ''' above zero, and debiting debtors with their sum. With Net 100, shipping 10 and tax 15, the
    ''' debtor debit of 125 equals the credits 100+10+15. The sales row is added even when Net is
    ''' zero.
    ''' </summary>
    Private Function verifyAccountDefaultsSJ() As Boolean
        Cursor.Current = Cursors.WaitCursor
        'sales
        If getSales("Credit", Net) = False Then Return False
        'shipping sales 
        If Shipping > 0 Then
            If getShippingSales("Credit", Shipping) = False Then Return False
        End If
        'get tax  
        If OutputTax > 0 Then
            If getOutputTax("Credit", "Invoiced Tax", OutputTax) = False Then Return False
        End If
        'get debtors
        If getDebtor("Debit", "Total Sales", Net + OutputTax + Shipping) = False Then Return False

        Return True

    End Function
    ''' <summary>
    ''' verifySales fills gl.AccountID and gl.AccountName. The row goes in Dr or Cr according to
    ''' DebitCredit. Any exception is logged and reported as False, which the caller treats the same
    ''' as a missing default.
    ''' </summary>
    Private Function getSales(ByVal DebitCredit As String, ByVal value As Decimal) As Boolean
        Try
            Dim gl As New glDefault
            If gl.verifySales(My.Settings.UserID, m_UserS) = False Then Return False
            Dim draw As DataRow = dtAccount.NewRow
            If DebitCredit = "Debit" Then
                draw("Dr") = Format(value, "####.0000")
                draw("Cr") = ""
            ElseIf DebitCredit = "Credit" Then
                draw("Dr") = ""
                draw("Cr") = Format(value, "####.0000")
            End If
            draw("DebitCredit") = DebitCredit
            draw("Post") = "Net sales invoiced"
            draw("Amount") = Format(value, "####.0000")
            draw("AccountID") = gl.AccountID
            draw("AccountName") = gl.AccountName
            dtAccount.Rows.Add(draw)
            ' Commits each added row so the table carries no pending changes when it is shown,
            ' posted or exported.
            dtAccount.AcceptChanges()
            Return True
        Catch ex As Exception
            Dim msg As String = Me.Text & ",  Error - unable to get sales default "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared by the invoice path, which credits output tax, and the credit-note path, which debits
    ''' it to reverse the tax. The caller supplies the Post description.
    ''' </summary>
    Private Function getOutputTax(ByVal DebitCredit As String, ByVal Post As String, ByVal value As Decimal) As Boolean
        Dim gl As New glDefault
        If gl.verifyOutputTax(My.Settings.UserID, m_UserS) = False Then Return False
        Dim draw As DataRow = dtAccount.NewRow
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(value, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(value, "####.0000")
        End If
        draw("DebitCredit") = DebitCredit
        draw("Post") = Post
        draw("Amount") = Format(value, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    ''' <summary>
    ''' Used only by the invoice path, as a credit of the shipping total.
    ''' </summary>
    Private Function getShippingSales(ByVal DebitCredit As String, ByVal value As Decimal) As Boolean
        Dim gl As New glDefault
        If gl.verifyShippingSales(My.Settings.UserID, m_UserS) = False Then Return False
        Dim draw As DataRow = dtAccount.NewRow
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(value, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(value, "####.0000")
        End If
        draw("DebitCredit") = DebitCredit
        draw("Post") = "Invoiced shipping"
        draw("Amount") = Format(value, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    ''' <summary>
    ''' Used by the sj, cn and cb paths with either side. Only the first call looks up the default
    ''' debtor account, and later calls reuse debtorsID and debtorsName.
    ''' </summary>
    Private Function getDebtor(ByVal DebitCredit As String, ByVal Post As String, ByVal value As Decimal) As Boolean
        'get debtors account info
        If debtorsID = 0 Then
            Dim gl As New glDefault
            If gl.verifyDebtors(My.Settings.UserID, m_UserS) = False Then Return False
            debtorsID = gl.AccountID
            debtorsName = gl.AccountName
        End If
        Dim draw As DataRow = dtAccount.NewRow
        draw("DebitCredit") = DebitCredit
        draw("Post") = Post
        draw("Amount") = Format(value, "####.0000")
        draw("AccountID") = debtorsID
        draw("AccountName") = debtorsName
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(value, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(value, "####.0000")
        End If
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    ''' <summary>
    ''' Order of steps: permission check, journal-number fetch, one GL call per positive row, then
    ''' marking the source rows posted. A failure at any step returns with the label still
    ''' "Preview", so the button stays live.
    ''' </summary>
    Private Sub sijPost()

        If Per.verifyPermission("SIJ2") = False Then Return
        Cursor.Current = Cursors.WaitCursor

        Dim jNo As New getJournalNo
        If jNo.fetch(My.Settings.UserID, m_UserS) = False Then Return

        Dim journalNo As String = jNo.JournalNo
        Dim gl As New glTransactions
        Dim posted As Boolean = False
        ' Each positive row is sent with the reference "SJ" plus the journal number. The first
        ' failing call returns at once, so later rows are not sent and the source rows are not
        ' marked.
        For i As Integer = 0 To dtAccount.Rows.Count - 1
            If dtAccount.Rows(i).Item("Amount") > 0 Then
                If gl.addLedgerPostGL(dtAccount.Rows(i).Item("AccountID"), dtAccount.Rows(i).Item("Amount"), "", dtAccount.Rows(i).Item("DebitCredit"), "SJ" & journalNo, dtAccount.Rows(i).Item("Post"), My.Settings.UserID, m_UserS) = False Then Return
                posted = True
            End If
        Next

        ' posted stays False when every row amount is zero. In that case the source rows are not
        ' marked and the label keeps "Preview".
        If posted = True Then
            ' The source invoices are marked posted only after every GL line has been sent.
            If gl.PostandUpdateJournal(dtTransactions, "SalesInvoices", My.Settings.UserID, m_UserS) = False Then Return
            lblPosted.Text = "Posted"
        End If

    End Sub
#End Region

#Region "PJ Post"

    ''' <summary>
    ''' The same summing as the invoice path, except that the tax goes into InputTax.
    ''' </summary>
    Private Sub getValuesPJ()


        For i As Integer = 0 To dtTransactions.Rows.Count - 1
            If dtTransactions.Rows(i).Item("Posted") = False Then
                Net += dtTransactions.Rows(i).Item("Net")
                InputTax += dtTransactions.Rows(i).Item("Tax")
                Shipping += dtTransactions.Rows(i).Item("Shipping")
            End If
        Next
        dgTransactions.CaptionText = "Net  " & Format(Net, "####.0000") & _
                                      "  Tax  " & Format(InputTax, "####.0000") & _
                                      "  Shipping  " & Format(Shipping, "####.0000")


    End Sub
    ''' <summary>
    ''' Builds the purchase entry by debiting purchases with Net, debiting shipping and input tax
    ''' when above zero, and crediting creditors with the total. For example, Net 200, shipping 20
    ''' and tax 30 give a creditor credit of 250.
    ''' </summary>
    Private Function verifyAccountDefaultsPJ() As Boolean
        Cursor.Current = Cursors.WaitCursor
        'purchases
        If getPurchasing() = False Then Return False
        'get shipping purchases 
        If Shipping > 0 Then
            If getShippingPurchasing() = False Then Return False
        End If
        'get tax   
        If InputTax > 0 Then
            If getInputTax("Debit", "Invoiced tax", InputTax) = False Then Return False
        End If

        'get creditors
        If getCreditor("Credit", "Total purchases", Net + InputTax + Shipping) = False Then Return False

        Return True

    End Function
    ''' <summary>
    ''' Reads the Net field directly and always writes a debit row.
    ''' </summary>
    Private Function getPurchasing() As Boolean

        Dim gl As New glDefault
        If gl.verifyPurchasingDirect(My.Settings.UserID, m_UserS) = False Then Return False

        Dim draw As DataRow = dtAccount.NewRow
        draw("Dr") = Format(Net, "####.0000")
        draw("Cr") = ""
        draw("DebitCredit") = "Debit"
        draw("Post") = "Invoiced net"
        draw("Amount") = Format(Net, "####.0000")

        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName

        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    ''' <summary>
    ''' Reads the Shipping field and always debits the default purchase-shipping account.
    ''' </summary>
    Private Function getShippingPurchasing() As Boolean
        Dim gl As New glDefault
        If gl.verifyPurchasingShipping(My.Settings.UserID, m_UserS) = False Then Return False
        Dim draw As DataRow = dtAccount.NewRow
        draw("Dr") = Format(Shipping, "####.0000")
        draw("Cr") = ""
        draw("DebitCredit") = "Debit"
        draw("Post") = "Invoiced shipping"
        draw("Amount") = Format(Shipping, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True

    End Function

    ''' <summary>
    ''' The purchase path debits input tax, and the debit-note path credits it to reverse the tax.
    ''' </summary>
    Private Function getInputTax(ByVal DebitCredit As String, ByVal Post As String, ByVal itax As Decimal) As Boolean
        Dim gl As New glDefault
        If gl.verifyInputTax(My.Settings.UserID, m_UserS) = False Then Return False
        Dim draw As DataRow = dtAccount.NewRow
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(itax, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(itax, "####.0000")
        End If
        draw("DebitCredit") = DebitCredit
        draw("Post") = Post
        draw("Amount") = Format(itax, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function

    ''' <summary>
    ''' Used by the pj, dn and cb paths. The default creditor account is looked up on the first call
    ''' and cached in creditorsID and creditorsName.
    ''' </summary>
    Private Function getCreditor(ByVal DebitCredit As String, ByVal Post As String, ByVal value As Decimal) As Boolean
        'get creditors account info
        If creditorsID = 0 Then
            Dim gl As New glDefault
            If gl.verifyCreditors(My.Settings.UserID, m_UserS) = False Then Return False
            creditorsID = gl.AccountID
            creditorsName = gl.AccountName

        End If
        Dim draw As DataRow = dtAccount.NewRow
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(value, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(value, "####.0000")
        End If
        draw("DebitCredit") = DebitCredit
        draw("Post") = Post
        draw("Amount") = Format(value, "####.0000")
        draw("AccountID") = creditorsID
        draw("AccountName") = creditorsName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    Private Sub pijPost()
        ' Returns before any journal number is fetched when the unposted purchases sum to zero
        ' net.
        If Net = 0 Then Return
        Cursor.Current = Cursors.WaitCursor

        Dim jNo As New getJournalNo
        If jNo.fetch(My.Settings.UserID, m_UserS) = False Then Return
        Dim journalNo As String = jNo.JournalNo

        Dim gl As New glTransactions
        Dim posted As Boolean = False

        For i As Integer = 0 To dtAccount.Rows.Count - 1
            If dtAccount.Rows(i).Item("Amount") > 0 Then
                posted = True
                ' Rows are sent with the reference "PJ" plus the journal number. A failed call
                ' returns before the purchase invoices are marked.
                If gl.addLedgerPostGL(dtAccount.Rows(i).Item("AccountID"), dtAccount.Rows(i).Item("Amount"), "", dtAccount.Rows(i).Item("DebitCredit"), "PJ" & journalNo, dtAccount.Rows(i).Item("Post"), My.Settings.UserID, m_UserS) = False Then Return
            End If
        Next

        If posted = True Then
            If gl.PostandUpdateJournal(dtTransactions, "PurchaseInvoices", My.Settings.UserID, m_UserS) = False Then Return
            ' The trailing space still differs from "Preview", so reposting stays blocked.
            lblPosted.Text = "Posted "
        End If

    End Sub
#End Region



#Region "cn"
    ''' <summary>
    ''' Credit notes sum only Net and Tax, and no shipping total is used on this path.
    ''' </summary>
    Private Sub getValuesCN()


        For i As Integer = 0 To dtTransactions.Rows.Count - 1
            If dtTransactions.Rows(i).Item("Posted") = False Then

                Net += dtTransactions.Rows(i).Item("Net")
                OutputTax += dtTransactions.Rows(i).Item("Tax")
            End If
        Next

        dgTransactions.CaptionText = "Net: " & Format(Net, "####.0000") & _
                                       "  Tax: " & Format(OutputTax, "####.0000")

    End Sub

    ''' <summary>
    ''' Reverses a sale by debiting sales returns with Net, debiting output tax when above zero, and
    ''' crediting debtors with the sum. For example, Net 40 and tax 6 give a debtor credit of 46.
    ''' </summary>
    Private Function verifyAccountDefaultsCN() As Boolean
        Cursor.Current = Cursors.WaitCursor
        'sales
        If getSalesReturn() = False Then Return False
        'outputTax 
        If OutputTax > 0 Then
            If getOutputTax("Debit", "Tax adjusted - credit notes", OutputTax) = False Then Return False
        End If
        'debtor
        If getDebtor("Credit", "Credit notes totals", Net + OutputTax) = False Then Return False

        Return True

    End Function
    ''' <summary>
    ''' Always a debit of the Net field against the default sales-returns account.
    ''' </summary>
    Private Function getSalesReturn() As Boolean

        Dim gl As New glDefault
        If gl.verifySalesReturn(My.Settings.UserID, m_UserS) = False Then Return False

        Dim draw As DataRow = dtAccount.NewRow
        draw("Dr") = Format(Net, "####.0000")
        draw("Cr") = ""
        draw("DebitCredit") = "Debit"
        draw("Post") = "Returns"
        draw("Amount") = Format(Net, "####.0000")

        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName

        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function

    ''' <summary>
    ''' Requires permission SRJ2, uses the reference prefix "SR" and marks rows in SalesReturns.
    ''' Otherwise it follows the same steps as the invoice post.
    ''' </summary>
    Private Sub cnPost()
        'update creditnotes
        If Per.verifyPermission("SRJ2") = False Then Return

        Dim jNo As New getJournalNo
        If jNo.fetch(My.Settings.UserID, m_UserS) = False Then Return

        Dim journalNo As String = jNo.JournalNo
        Dim gl As New glTransactions

        Dim posted As Boolean = False

        For i As Integer = 0 To dtAccount.Rows.Count - 1
            If dtAccount.Rows(i).Item("Amount") > 0 Then
                posted = True
                If gl.addLedgerPostGL(dtAccount.Rows(i).Item("AccountID"), dtAccount.Rows(i).Item("Amount"), "", dtAccount.Rows(i).Item("DebitCredit"), "SR" & journalNo, dtAccount.Rows(i).Item("Post"), My.Settings.UserID, m_UserS) = False Then Return
            End If
        Next

        If posted = True Then
            If gl.PostandUpdateJournal(dtTransactions, "SalesReturns", My.Settings.UserID, m_UserS) = False Then Return
            lblPosted.Text = "Posted"
        End If
    End Sub
#End Region
#Region "dn"


    ''' <summary>
    ''' Debit notes sum Net and InputTax only.
    ''' </summary>
    Private Sub getValuesDN()

        For i As Integer = 0 To dtTransactions.Rows.Count - 1
            If dtTransactions.Rows(i).Item("Posted") = False Then
                Net += dtTransactions.Rows(i).Item("Net")
                InputTax += dtTransactions.Rows(i).Item("Tax")
            End If
        Next
        dgTransactions.CaptionText = "Net  " & Format(Net, "####.0000") & _
                                      "  Tax  " & Format(InputTax, "####.0000")

    End Sub
    ''' <summary>
    ''' Reverses a purchase by crediting purchase returns with Net, crediting input tax when above
    ''' zero, and debiting creditors with the sum. For example, Net 80 and tax 12 give a creditor
    ''' debit of 92.
    ''' </summary>
    Private Function verifyAccountDefaultsDN() As Boolean

        'purchases
        If getPurchasingReturn() = False Then Return False
        'get tax 
        If InputTax > 0 Then
            If getInputTax("Credit", "Tax adjusted - debit notes", InputTax) = False Then Return False
        End If
        'creditors
        If getCreditor("Debit", "Debit note totals", Net + InputTax) = False Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Always a credit of the Net field against the default purchase-returns account.
    ''' </summary>
    Private Function getPurchasingReturn() As Boolean
        Dim gl As New glDefault
        If gl.verifyPurchasingReturn(My.Settings.UserID, m_UserS) = False Then Return False

        Dim draw As DataRow = dtAccount.NewRow
        draw("DebitCredit") = "Credit"
        draw("Dr") = ""
        draw("Cr") = Format(Net, "####.0000")
        draw("Post") = "Debit notes"
        draw("Amount") = Format(Net, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    ''' <summary>
    ''' Requires permission PRJ2, uses the reference prefix "PR" and marks rows in PurchaseReturns.
    ''' </summary>
    Private Sub dnPost()
        If Per.verifyPermission("PRJ2") = False Then Return

        Dim jNo As New getJournalNo
        If jNo.fetch(My.Settings.UserID, m_UserS) = False Then Return

        Dim journalNo As String = jNo.JournalNo
        Dim gl As New glTransactions

        Dim posted As Boolean = False

        For i As Integer = 0 To dtAccount.Rows.Count - 1
            If dtAccount.Rows(i).Item("Amount") > 0 Then
                posted = True
                If gl.addLedgerPostGL(dtAccount.Rows(i).Item("AccountID"), dtAccount.Rows(i).Item("Amount"), "", dtAccount.Rows(i).Item("DebitCredit"), "PR" & journalNo, dtAccount.Rows(i).Item("Post"), My.Settings.UserID, m_UserS) = False Then Return
            End If

        Next

        If posted = True Then
            If gl.PostandUpdateJournal(dtTransactions, "PurchaseReturns", My.Settings.UserID, m_UserS) = False Then Return
            lblPosted.Text = "Posted"
        End If
    End Sub
#End Region
#Region "cb"
    ''' <summary>
    ''' Classifies each unposted row by its Ledger value and by which of Dr or Cr is non-empty. The
    ''' ElseIf order means a Ledger 3 row with both filled counts as a receipt. Discount is added
    ''' only for receipts and payments. Example: a Ledger 3 row with Dr "500" and Discount 10 gives
    ''' TotalDeposits 500 and discAllowed 10.
    ''' </summary>
    Private Sub getValuesCB()
        Try
            For i As Integer = 0 To dtTransactions.Rows.Count - 1
                If dtTransactions.Rows(i).Item("Posted") = False Then
                    'bank
                    If dtTransactions.Rows(i).Item("Dr") <> "" And dtTransactions.Rows(i).Item("Ledger") = 3 Then
                        TotalDeposits += CDec(dtTransactions.Rows(i).Item("Dr"))
                        discAllowed += dtTransactions.Rows(i).Item("Discount")
                    ElseIf dtTransactions.Rows(i).Item("Cr") <> "" And dtTransactions.Rows(i).Item("Ledger") = 3 Then
                        TotalDepositsReturns += CDec(dtTransactions.Rows(i).Item("Cr"))
                    ElseIf dtTransactions.Rows(i).Item("Cr") <> "" And dtTransactions.Rows(i).Item("Ledger") = 2 Then
                        TotalPayments += CDec(dtTransactions.Rows(i).Item("Cr"))
                        discReceived += dtTransactions.Rows(i).Item("Discount")
                    ElseIf dtTransactions.Rows(i).Item("Dr") <> "" And dtTransactions.Rows(i).Item("Ledger") = 2 Then
                        TotalPaymentsReturns += CDec(dtTransactions.Rows(i).Item("Dr"))
                    End If
                End If
            Next
        Catch ex As Exception
            ' A conversion failure leaves the totals partly summed. The error is logged and the
            ' button is disabled, so those totals cannot be posted.
            Dim msg As String = Me.Text & " , Error  - unable to get values for bank gl post preview  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            btnMakePayment.Enabled = False
        End Try
    End Sub
    ''' <summary>
    ''' Only nonzero totals add rows. Discount allowed gives a debit to the discount account and an
    ''' equal credit to debtors. Receipts credit debtors and their returns debit debtors. Discount
    ''' received gives a credit to its account and an equal debit to creditors. Payments debit
    ''' creditors and their returns credit creditors. Example: receipts of 500 with discount 10 give
    ''' discount Dr 10, debtors Cr 10 and debtors Cr 500.
    ''' </summary>
    Private Function verifyAccountDefaultsCB() As Boolean
        Cursor.Current = Cursors.WaitCursor


        If discAllowed > 0 Then

            If getDiscAllowed("Debit", "Discount allowed") = False Then Return False

        End If
        If discAllowed > 0 Then
            If getDebtor("Credit", "Totals - discount allowed", discAllowed) = False Then Return False

        End If

        If TotalDeposits > 0 Then
            If getDebtor("Credit", "Totals - receipts", TotalDeposits) = False Then Return False
        End If
        If TotalDepositsReturns > 0 Then
            If getDebtor("Debit", "Totals - returns", TotalDepositsReturns) = False Then Return False
        End If

        If discReceived > 0 Then
            If getDiscReceived("Credit", "Discount received") = False Then Return False

        End If

        If discReceived > 0 Then
            If getCreditor("Debit", "Totals - discount received", discReceived) = False Then Return False

        End If
        If TotalPayments > 0 Then
            If getCreditor("Debit", "Totals - payments", TotalPayments) = False Then Return False

        End If
        If TotalPaymentsReturns > 0 Then
            If getCreditor("Credit", "Totals - returns", TotalPaymentsReturns) = False Then Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' The amount comes from the discAllowed field rather than from a parameter.
    ''' </summary>
    Private Function getDiscAllowed(ByVal DebitCredit As String, ByVal Post As String) As Boolean
        Dim gl As New glDefault
        If gl.verifyDiscountAllowed(My.Settings.UserID, m_UserS) = False Then Return False
        Dim draw As DataRow = dtAccount.NewRow
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(discAllowed, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(discAllowed, "####.0000")
        End If
        draw("DebitCredit") = DebitCredit
        draw("Post") = Post
        draw("Amount") = Format(discAllowed, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function
    ''' <summary>
    ''' The amount comes from the discReceived field.
    ''' </summary>
    Private Function getDiscReceived(ByVal DebitCredit As String, ByVal Post As String) As Boolean
        Dim gl As New glDefault
        If gl.verifyDiscountReceived(My.Settings.UserID, m_UserS) = False Then Return False
        Dim draw As DataRow = dtAccount.NewRow
        If DebitCredit = "Debit" Then
            draw("Dr") = Format(discReceived, "####.0000")
            draw("Cr") = ""
        ElseIf DebitCredit = "Credit" Then
            draw("Dr") = ""
            draw("Cr") = Format(discReceived, "####.0000")
        End If
        draw("DebitCredit") = DebitCredit
        draw("Post") = "Discount received"
        draw("Amount") = Format(discReceived, "####.0000")
        draw("AccountID") = gl.AccountID
        draw("AccountName") = gl.AccountName
        dtAccount.Rows.Add(draw)
        dtAccount.AcceptChanges()
        Return True
    End Function


    ''' <summary>
    ''' Rows are sent with the reference prefix "BL", and the source rows are marked in BankCash
    ''' once all lines have been sent.
    ''' </summary>
    Private Sub cbPost()
        Cursor.Current = Cursors.WaitCursor
        Dim jNo As New getJournalNo
        If jNo.fetch(My.Settings.UserID, m_UserS) = False Then Return

        Dim journalNo As String = jNo.JournalNo
        Dim gl As New glTransactions

        Dim posted As Boolean = False

        For i As Integer = 0 To dtAccount.Rows.Count - 1
            If dtAccount.Rows(i).Item("Amount") > 0 Then
                posted = True
                If gl.addLedgerPostGL(dtAccount.Rows(i).Item("AccountID"), dtAccount.Rows(i).Item("Amount"), "", dtAccount.Rows(i).Item("DebitCredit"), "BL" & journalNo, dtAccount.Rows(i).Item("Post"), My.Settings.UserID, m_UserS) = False Then Return
            End If

        Next

        If posted = True Then
            If gl.PostandUpdateJournal(dtTransactions, "BankCash", My.Settings.UserID, m_UserS) = False Then Return
            lblPosted.Text = "Posted"
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Copies the preview rows in dtAccount to the clipboard through the print-functions helper.
    ''' </summary>
    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim ctcb As New pmsPrintFunctions.CopyToClipBoard
        Clipboard.SetDataObject(ctcb.CopyToClipBoard(dtAccount), True)
    End Sub

    ''' <summary>
    ''' Sends the same preview rows to Excel, passing an empty string as the second argument.
    ''' </summary>
    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim expdata As New pmsPrintFunctions.ExcelPrintData
        expdata.CopyToExcel(dtAccount, "")
    End Sub
End Class
