' Dialog that writes off part of an open invoice: on the sales ledger it records the amount as a
' bad debt, and on the purchase ledger it closes the invoice. Before showing it, the caller fills
' the public fields (Ledger, Remaining, TransactionID, AccountID, ConversionRate, InvoiceNo) and
' UserS. On confirmation it checks the value against Remaining and fetches a journal number. It
' then adds the entries to one glTransactions object and finishes with postToJournal. The form
' closes only with OK, so the caller reads Cancel to learn whether the write-down was abandoned or
' failed.
Imports SharedFunctions
Imports pms_inv.ErrorMsgWrite

Public Class frmbcJrBDebtDLG
    Private m_UserID As Integer
    Private m_UserS As String
    Dim Per As New Permissions
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"

    Public Cancel As Boolean = False
    Public Remaining As Decimal
    Public TransactionID As Integer
    Public AccountID As Integer
    Public ConversionRate As Decimal
    Public Journal As String = ""
    Public Ledger As String
    Public InvoiceNo As String = ""

    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Private Sub frmbcJrBDebtDLG_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
    End Sub

    Private Sub btnMakePayment_Click(sender As Object, e As EventArgs) Handles btnMakePayment.Click
        Me.ErrorProvider1.SetError(txtValue, "")
        ' Resetting to None keeps the form open when a check or lookup exits early; only the
        ' assignment at the end of the handler closes it.
        Me.DialogResult = Windows.Forms.DialogResult.None

        Dim queryReturn As String = ""
        If Ledger = "SL" Then
            queryReturn = MsgBox("Save Invoice as a Bad Debt?", MsgBoxStyle.OkCancel, Me.Text)
        ElseIf Ledger = "PL" Then
            queryReturn = MsgBox("Close Invoice?", MsgBoxStyle.OkCancel, Me.Text)
        End If

        If queryReturn = MsgBoxResult.Ok Then
            ' Checks run in order of format, then above zero, then not above Remaining, and each
            ' failure marks txtValue and leaves the form open.
            If Not verifyDecimal.valid(Me.txtValue.Text) Then
                Me.ErrorProvider1.SetError(Me.txtValue, "Value must be in a ##.00 format")
                Exit Sub
            End If
            If CDec(Me.txtValue.Text) <= 0 Then
                Me.ErrorProvider1.SetError(Me.txtValue, "Value cannot be negative")
                Exit Sub
            End If
            If CDec(Me.txtValue.Text) > Remaining Then
                Me.ErrorProvider1.SetError(Me.txtValue, "Value cannot be greater than amount remaining")
                Exit Sub
            End If
            Try
                Dim getJournals As New getJournalNo
                ' A failed journal lookup exits without setting Cancel, so the dialog stays open
                ' for another try.
                If Not (getJournals.fetch(My.Settings.UserID, m_UserS)) Then
                    Exit Sub
                End If
                Dim JournalNo As String = getJournals.JournalNo

                Dim addicjglPost As New glTransactions

                If Ledger = "SL" Then

                    Dim addGL As New glDefault
                    ' Both verify calls report through the same addGL.AccountID, so each ID is
                    ' copied before the next call replaces it.
                    If Not (addGL.verifyBadDebt(My.Settings.UserID, m_UserS)) Then
                        Exit Sub
                    End If
                    Dim BadDebtAccountID As Integer = addGL.AccountID

                    If Not (addGL.verifyDebtors(My.Settings.UserID, m_UserS)) Then
                        Exit Sub
                    End If
                    Dim DebtorsAccountID As Integer = addGL.AccountID

                    ' Both GL lines divide the entered value by ConversionRate, while the SL
                    ' ledger line and the bad debt record keep the entered value; for example, 120
                    ' at a rate of 1.2 posts 100 to each GL line and 120 elsewhere. A zero rate
                    ' throws, which the Catch turns into Cancel.
                    addicjglPost.addLedgerPostGL(DebtorsAccountID, CDec(Me.txtValue.Text) / ConversionRate, "", "Credit", "SL" + JournalNo, InvoiceNo + "-BadDebt", My.Settings.UserID, m_UserS)
                    addicjglPost.addLedgerPostGL(BadDebtAccountID, CDec(Me.txtValue.Text) / ConversionRate, "", "Debit", "SL" + JournalNo, InvoiceNo + "-BadDebt", My.Settings.UserID, m_UserS)

                    addicjglPost.addLedgerPostSL(AccountID, CDec(Me.txtValue.Text), InvoiceNo + "-BadDebt", "Credit", "GL" + JournalNo, My.Settings.UserID, m_UserS)

                    addicjglPost.addSalesBadDebtPost(TransactionID, Me.txtNotes.Text, CDec(Me.txtValue.Text), AccountID, InvoiceNo, My.Settings.UserID, m_UserS)

                ElseIf Ledger = "PL" Then
                    ' The purchase branch adds no GL lines; it only debits the supplier ledger and
                    ' records the write-down.
                    addicjglPost.addLedgerPostPL(AccountID, CDec(Me.txtValue.Text), InvoiceNo + "-Close", "Debit", "GL" + JournalNo, My.Settings.UserID, m_UserS)
                    addicjglPost.addPurchaseInvoiceWriteDown(TransactionID, Me.txtNotes.Text, CDec(Me.txtValue.Text), AccountID, InvoiceNo, My.Settings.UserID, m_UserS)
                End If

                ' postToJournal is called once on the same object after every entry has been
                ' added, and a False result marks the dialog cancelled.
                If Not addicjglPost.postToJournal(My.Settings.UserID, m_UserS) Then Cancel = True

            Catch ex As Exception
                Cancel = True
                Dim errmsg As String = Me.Text + " , Error  - unable to write down invoice  "
                WriteMsg(errmsg, ex.Message, True)
            End Try
            ' This runs after a failure too, so Cancel and not DialogResult tells the caller what
            ' happened.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Close also returns OK, leaving Cancel as the only sign that nothing was posted.
    ''' </summary>
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
