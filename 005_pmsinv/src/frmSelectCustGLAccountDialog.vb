' Lets the user pick a customer account by number or by name from an index held on a remote
' server, page through neighbouring accounts, and hand the chosen account's details back through
' public fields. findIndex and loadNext fetch rows through a remoting proxy at locationURI into
' dtIndex. bmbIndex tracks the current row, and indexBinding copies that row into the two input
' controls. The search mode is carried by whichever input has the Cornsilk back colour, which
' setFocus sets from the radio buttons and both fetch methods test. The last account number is
' kept in the current user's registry and the recent-number list in a text file beside the
' executable; both are read on load and written on close.
Imports Microsoft.Win32
Imports System.IO
Imports SharedFunctions
Public Class frmSelectCustGLAccountDialog
    
    ''' <summary>
    ''' Holds the current page of index rows. Each successful find, page load or sort replaces it
    ''' rather than editing it, so bmbIndex must be rebound after every replacement.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Stays Nothing until a find or page load binds it, which is why the navigation and OK
    ''' handlers check for Nothing first.
    ''' </summary>
    Private WithEvents bmbIndex As BindingManagerBase
    ''' <summary>
    ''' These result fields are filled from the selected row only by cmdOK_Click; callers read them
    ''' after the dialog closes.
    ''' </summary>
    Public AccountID As Integer
    Public AccountName As String
    Public CurrencySymbol As String
    Public CurrencyID As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" & _
        My.Settings.ConnectServer.ToString & ":" & _
        My.Settings.ConnectPort.ToString & _
        "/SrvMgr"
    Public ShipMethodID As Integer
    Public TaxCodeID As Integer
    Public ConversionRate As Decimal
    Private m_UserS As String
    Private m_UserID As Integer
    ''' <summary>
    ''' m_UserS is passed as the last argument of every remote index call.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property
    ''' <summary>
    ''' Set only by Cancel. Cancel also returns DialogResult.OK, so callers must check this flag to
    ''' tell a cancel from a selection.
    ''' </summary>
    Public cancel As Boolean = False
    ''' <summary>
    ''' Guard read by cmbAccountID_SelectedIndexChanged: it is 0 while this form rewrites the
    ''' account list or text, so those changes do not start another search, and 1 otherwise. It
    ''' keeps its default 0 during Load until the first find has run.
    ''' </summary>
    Public lf As Integer
    Private Sub frmSelectCustGLAccountDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        ' Cornsilk on the number box makes the first search go by account number, because
        ' findIndex tests the name box's colour.
        cmbAccountID.BackColor = Color.Cornsilk
        Me.loadSearchHistory()
        Try
            ' The last account number is restored from the registry only when the box is still
            ' empty; a missing value gives 0.
            If cmbAccountID.Text = "" Then
                Dim skey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\cu_acc_index1", True)
                If Not (skey1 Is Nothing) Then
                    cmbAccountID.Text = skey1.GetValue("AccID", 0)
                End If
                skey1.Close()
            End If

        Catch ex As Exception
        End Try
        ' The first lookup runs before lf becomes 1, so filling the list here does not re-enter
        ' findIndex.
        Me.findIndex(False)
        lf = 1
        Me.indexBinding()
        Me.toolTips()
    End Sub
    Private Sub toolTips()
        ' Set up the ToolTip text for the Object. 
        Dim toolTip As New ToolTip()
        ' Create the ToolTip and associate with the Form container. 
        toolTip.ShowAlways = True
        toolTip.AutoPopDelay = 5000
        ' Set up the delays for the ToolTip. 
        toolTip.InitialDelay = 500

        ' Set up the ToolTip text for the Objects 
        toolTip.SetToolTip(Me.cmdPrevious, "Previous")
        toolTip.SetToolTip(Me.cmdNext, "Next")

        toolTip.SetToolTip(Me.cmdFind, "Find")
        toolTip.SetToolTip(Me.cmdCancel, "Cancel")
        toolTip.SetToolTip(Me.cmdOK, "OK")
        toolTip.SetToolTip(Me.RadioNumber, "Scroll by AccountNo when highlighted")
        toolTip.SetToolTip(Me.RadioName, "Scroll by AccountName when highlighted")

    End Sub
    Private Sub loadSearchHistory()
        Try
            ' Each line of the history file becomes one dropdown item, in file order. A missing or
            ' unreadable file is reported through WriteMsg and leaves the list empty.
            Dim sr As StreamReader = New StreamReader(My.Application.Info.DirectoryPath & "\cu_acc_index99.txt", True)
            cmbAccountID.BeginUpdate()
            Do While sr.Peek <> -1
                cmbAccountID.Items.Add(sr.ReadLine())
            Loop
            cmbAccountID.EndUpdate()
            sr.Close()
        Catch ex As Exception
            Dim msg As String = Me.Text & " , Error  - Unable to read saved values "
            WriteMsg(msg, ex.Message, False)
        End Try
    End Sub
    Private Sub indexBinding()
        ' Nothing is shown when the page is empty or there is no current row (position -1).
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim rowpos As Integer = bmbIndex.Position
        If rowpos < 0 Then
            Exit Sub
        End If
        Try
            cmbAccountID.Text = dtIndex.Rows(rowpos).Item("AccountID")
            txtAccountName.Text = dtIndex.Rows(rowpos).Item("AccountName")
            setFocus()
        Catch ex As Exception
            Dim msg As String = Me.Text & " , Error  - unable to read account index  "
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' dir 1 asks for the page after the current key and dir 0 for the page before it. The key is
    ''' the name or the number, depending on which box is Cornsilk, with 1 or 0 passed as the column
    ''' selector. Returns False only when the remote call throws.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        ' Non-numeric account text is reset to 0 so that the number-keyed request has a usable
        ' key.
        If Not WholeNumber.valid(cmbAccountID.Text) Then
            cmbAccountID.Text = 0
        End If
        'Next subroutine load the adjacent index into the datatable / memory
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim customer As rem_gen.IadminCustomer
            customer = Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI)
            Dim dtnexIndex As New DataTable
            If txtAccountName.BackColor = Color.Cornsilk Then
                dtnexIndex = customer.indexNext(txtAccountName.Text, dir, 1, My.Settings.UserID, m_UserS).Copy
            Else
                dtnexIndex = customer.indexNext(cmbAccountID.Text, dir, 0, My.Settings.UserID, m_UserS).Copy
            End If

            ' On a new page, paging forward lands on its first row and paging backward on its
            ' last, so browsing continues without a gap.
            If dtnexIndex.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dtnexIndex.Copy
                bmbIndex = Me.BindingContext(dtIndex)
                If dir = 1 Then
                    bmbIndex.Position = 0
                ElseIf dir = 0 Then
                    bmbIndex.Position = bmbIndex.Count - 1
                End If
            Else
                ' With no further rows, the old page is kept and the position is parked at its end
                ' in the direction of travel: row 0 going back, the last row going forward.
                bmbIndex = Me.BindingContext(dtIndex)
                If dir = 0 Then
                    bmbIndex.Position = 0
                ElseIf dir = 1 Then
                    bmbIndex.Position = bmbIndex.Count - 1
                End If
            End If
        Catch ex As Exception
            Dim msg As String = Me.Text & " , Error  - unable to load index "
            WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Me.findIndex(False)
        Me.setFocus()
    End Sub

    Private Sub cmbAccountID_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbAccountID.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.findIndex(False)
        End If
        e.Handled = True
    End Sub
    Private Sub txtAccountName_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAccountName.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.findIndex(False)
        End If
        e.Handled = True
    End Sub

    Private Sub cmbAccountID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAccountID.SelectedIndexChanged
        If cmbAccountID.Items.Count = 0 Then Exit Sub
        If cmbAccountID.Text = "" Then Exit Sub
        If lf = 0 Then Exit Sub
        Me.RadioNumber.Checked = True
        Me.findIndex(True)
        Me.setFocus()
    End Sub

    ''' <summary>
    ''' Looks up the typed name, or the typed whole-number account ID, on the server. It replaces
    ''' dtIndex with the result, moves to its first row and pushes that account to the top of the
    ''' recent list.
    ''' </summary>
    Private Sub findIndex(ByVal fromIndex As Boolean)
        Dim find As String = ""
        Cursor.Current = Cursors.WaitCursor
        Dim findCol As Integer
        'Next subroutine load the case index into the datatable / memory

        Try
            Dim customer As rem_gen.IadminCustomer
            customer = Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI)
            Dim dtFindIndex As New DataTable
            If txtAccountName.BackColor = Color.Cornsilk Then
                find = txtAccountName.Text
                findCol = 1
                dtFindIndex = customer.indexFind(1, txtAccountName.Text, 1, My.Settings.UserID, m_UserS).Copy
            Else
                ' A number search goes ahead only when the text passes WholeNumber.valid;
                ' otherwise a message is shown and nothing is fetched.
                If WholeNumber.valid(cmbAccountID.Text) Then
                    find = cmbAccountID.Text
                    findCol = 0
                    dtFindIndex = customer.indexFind(0, cmbAccountID.Text, 1, My.Settings.UserID, m_UserS).Copy
                Else
                    MessageBox.Show("Value must be a whole number", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If
            If dtFindIndex.Rows.Count > 0 Then
                ' lf is held at 0 while the list and text are rewritten, so the
                ' SelectedIndexChanged handler does not start a nested search.
                lf = 0
                dtIndex.Clear()
                dtIndex = dtFindIndex.Copy
                Me.bmbIndex = Me.BindingContext(dtIndex)
                Me.bmbIndex.Position = 0
                cmbAccountID.BeginUpdate()

                Dim i As Integer
                ' now remove the duplicate from list
                Dim tag As String = dtIndex.Rows(0).Item("AccountID").ToString
                For i = cmbAccountID.Items.Count - 1 To 0 Step -1
                    If cmbAccountID.Items(i).ToString = tag Then
                        cmbAccountID.Items.RemoveAt(i)
                    End If

                Next i
                If cmbAccountID.Items.Count > 25 Then cmbAccountID.Items.RemoveAt(cmbAccountID.Items.Count - 1)

                cmbAccountID.Items.Insert(0, dtIndex.Rows(0).Item("AccountID"))
                cmbAccountID.EndUpdate()

                Call indexBinding()
                lf = 1
                Me.setFocus()
            Else
                ' An empty result leaves the previous page and position unchanged.
                MessageBox.Show("Account not found.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim msg As String = Me.Text + " , Error  - unable to find value "
            WriteMsg(msg, ex.Message, True)
        End Try


    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If bmbIndex Is Nothing Then Exit Sub
        lf = 0
        ' At the first row the server is asked for the previous page; otherwise the position just
        ' steps back. lf suppresses the selection handler while indexBinding rewrites the text.
        If bmbIndex.Position = 0 Then
            loadNext(0)
        Else
            bmbIndex.Position -= 1
        End If
        Call indexBinding()
        lf = 1
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If bmbIndex Is Nothing Then Exit Sub
        lf = 0
        ' At the last row the server is asked for the next page; otherwise the position just steps
        ' forward.
        If bmbIndex.Position = bmbIndex.Count - 1 Then
            loadNext(1)
        Else
            bmbIndex.Position += 1
        End If
        Call indexBinding()
        lf = 1
    End Sub

    Private Sub RadioNumber_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioNumber.Click
        Call IndexSort()
        Me.setFocus()
    End Sub

    Private Sub RadioName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioName.Click
        Call IndexSort()
        Me.setFocus()
    End Sub

    ''' <summary>
    ''' Re-sorts the current page by account number or by name, following the checked radio button,
    ''' then finds the row that was current before so that the selection does not move to another
    ''' account.
    ''' </summary>
    Private Sub IndexSort()
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim sortCol As Integer
        Dim rowpos As Integer = bmbIndex.Position
        If rowpos < 0 Then
            Exit Sub
        End If
        Dim sortVal As Integer
        Dim sortString As String = ""
        Dim newSortPosition As Integer
        If RadioNumber.Checked = True Then
            sortCol = 0
            ' The current row's key is captured before sorting because the sort replaces dtIndex
            ' and its row order.
            sortVal = dtIndex.Rows(rowpos).Item("AccountID")
        ElseIf RadioName.Checked = True Then
            sortCol = 1
            sortString = dtIndex.Rows(rowpos).Item("AccountName")
        End If
        dtIndex = tableSort.SortTable(dtIndex, sortCol, True, Nothing).Copy
        ' Scans for the first row whose key matches the saved one; with duplicate names the first
        ' of them is chosen.
        For newSortPosition = 0 To dtIndex.Rows.Count - 1
            If RadioNumber.Checked = True Then
                If dtIndex.Rows(newSortPosition).Item(sortCol) <> sortVal Then
                    Continue For
                Else
                    Exit For
                End If
            ElseIf RadioName.Checked = True Then
                If dtIndex.Rows(newSortPosition).Item(sortCol) = sortString Then
                    Exit For
                End If
            End If
        Next
        bmbIndex = Me.BindingContext(dtIndex)
        bmbIndex.Position = newSortPosition
    End Sub

    ''' <summary>
    ''' Marks the active search box with Cornsilk. That colour is the mode flag read by findIndex
    ''' and loadNext, so changing the colours here changes how searches and paging are keyed.
    ''' </summary>
    Private Sub setFocus()
        If RadioNumber.Checked = True Then
            cmbAccountID.BackColor = Color.Cornsilk
            txtAccountName.BackColor = SystemColors.Window
            cmbAccountID.Focus()
            cmbAccountID.SelectionLength = 0
        ElseIf RadioName.Checked = True Then
            cmbAccountID.BackColor = SystemColors.Window
            txtAccountName.BackColor = Color.Cornsilk
            txtAccountName.Focus()
            txtAccountName.SelectionLength = 0
        End If
    End Sub

    Private Sub frmSelectGLAccount_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Call savePosition()
    End Sub
    ''' <summary>
    ''' Saves the current account text to the registry value AccID, creating the key path under
    ''' Software when it is absent. It then rewrites the history file from the dropdown items,
    ''' skipping empty ones. Errors in either step are caught and ignored.
    ''' </summary>
    Private Sub savePosition()
        Try
            Dim skey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\cu_acc_index1", True)
            If Not (skey1 Is Nothing) Then
                skey1.SetValue("AccID", cmbAccountID.Text)
                skey1.Close()
            Else
                Dim sk1 As RegistryKey = Registry.CurrentUser
                Dim sk2 As RegistryKey = sk1.OpenSubKey("Software", True)
                Dim skey2 As RegistryKey = sk2.CreateSubKey("Beltevex")
                Dim sk3 As RegistryKey = skey2.CreateSubKey("cu_acc_index1")
                sk3.SetValue("AccID", cmbAccountID.Text)
                sk3.Close()
                skey2.Close()
                sk2.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            ' The file is overwritten only when the list has items; an empty list leaves the old
            ' file as it was.
            If cmbAccountID.Items.Count > 0 Then
                Dim sw As StreamWriter = New StreamWriter(My.Application.Info.DirectoryPath & "\cu_acc_index99.txt", False)

                Dim myItem As String
                For Each myItem In cmbAccountID.Items
                    If myItem > "" Then
                        sw.WriteLine(myItem)
                    End If
                Next
                sw.Close()
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' With no bound index or no current row, the click does nothing and the dialog stays open.
        If bmbIndex Is Nothing Then Exit Sub
        Dim pos As Integer = bmbIndex.Position
        If pos < 0 Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' The result fields are copied from the current row of dtIndex, so they match what
        ' indexBinding last showed.
        AccountID = dtIndex.Rows(pos).Item("AccountID")
        AccountName = dtIndex.Rows(pos).Item("AccountName")
        ShipMethodID = dtIndex.Rows(pos).Item("ShipMethodID")
        CurrencySymbol = dtIndex.Rows(pos).Item("CurrencySymbol")
        CurrencyID = dtIndex.Rows(pos).Item("CurrencyID")
        TaxCodeID = dtIndex.Rows(pos).Item("TaxCodeID")

        ConversionRate = dtIndex.Rows(pos).Item("ConversionRate")
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult on a modal form closes it; the cancel flag is what tells the caller
        ' that no account was chosen.
        cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
End Class
