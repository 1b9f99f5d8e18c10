''' <summary>
''' A dialog for picking a supplier account: it asks a remote supplier service, reached at
''' locationURI, for index rows, keeps them in dtIndex, and uses bmbIndex's position to choose the
''' current row shown in cmbAccountID and txtAccountName. The radio buttons choose searching by
''' account number or by name, and setFc records that choice by painting the search field Cornsilk,
''' which findIndex then reads. The lf flag is cleared while code changes the combo so its
''' SelectedIndexChanged handler does not start another find. On OK the current row's fields are
''' copied into the public fields for the caller. The last account number is saved in the current
''' user's registry, and recent numbers are saved in a text file in the application directory.
''' </summary>
Public Class frmSelectSuppGLAccountDialog
    ''' <summary>
    ''' Holds the rows from the last successful find or sort. It is replaced rather than refilled,
    ''' so bmbIndex must be fetched again from BindingContext after each replacement.
    ''' </summary>
    Public dtIndex As New DataTable
    ''' <summary>
    ''' Nothing until a find or sort has bound dtIndex; its Position is used directly as a row index
    ''' into dtIndex.Rows.
    ''' </summary>
    Private WithEvents bmbIndex As BindingManagerBase

    Public AccountID As Integer
    Public ShipMethodID As Integer
    Public AccountName As String
    Public CurrencySymbol As String
    Public CurrencyID As Integer
    Public ConversionRate As Decimal
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Public TaxCodeID As Integer
    Private m_UserS As String
    Private m_UserID As Integer
    ''' <summary>
    ''' Set only by Cancel. Cancel also sets DialogResult to OK, so callers tell a cancel from a
    ''' choice by this flag.
    ''' </summary>
    Public cancel As Boolean = False
    ''' <summary>
    ''' Held at 0 while code moves the position or edits the combo, and at 1 otherwise, so
    ''' cmbAccountID_SelectedIndexChanged runs only for user selections.
    ''' </summary>
    Public lf As Integer

    ''' <summary>
    ''' Passed as the last argument of each remote index call.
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

#Region " Init form "
    ''' <summary>
    ''' History is loaded before the saved number is put in the combo. The find then runs in
    ''' whatever mode the search fields' colours show, and setFc afterwards paints the fields to
    ''' match the checked radio.
    ''' </summary>
    Private Sub frmSelectSuppGLAccountDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2

        Call loadSearchHistory()

        Try
            Dim regKey As Microsoft.Win32.RegistryKey

            ' If the key or the value is missing, the combo text stays as it was or becomes "0",
            ' and any exception is ignored.
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\su_acc_index1", True)
            If Not regKey Is Nothing Then
                cmbAccountID.Text = regKey.GetValue("AccID", "0")
            End If
            regKey.Close()
        Catch ex As Exception
            'do nothing
        End Try

        Call findIndex(False)
        Call setFc()
        ' Turns on combo selection handling only after the start-up find has filled the combo.
        Me.lf = 1
        toolTips()
    End Sub

    Private Sub toolTips()
        Dim toolTip As New ToolTip

        toolTip.ShowAlways = True
        toolTip.AutoPopDelay = 5000
        toolTip.InitialDelay = 500

        toolTip.SetToolTip(Me.cmdPrevious, "Previous")
        toolTip.SetToolTip(Me.cmdNext, "Next")
        toolTip.SetToolTip(Me.cmdFind, "Find")
        toolTip.SetToolTip(Me.cmdCancel, "Cancel")
        toolTip.SetToolTip(Me.cmdOK, "OK")
        toolTip.SetToolTip(Me.RadioNumber, "Scroll by AccountNo when highlighted")
        toolTip.SetToolTip(Me.RadioName, "Scroll by AccountName when highlighted")
    End Sub

    ''' <summary>
    ''' Adds one history entry per line of gl_su_index99.txt. If the file cannot be read, the error
    ''' is logged, False is returned and loading goes on with an empty history.
    ''' </summary>
    Private Function loadSearchHistory() As Boolean
        Try
            Dim sr As New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\gl_su_index99.txt", True)
            Dim s As String

            cmbAccountID.BeginUpdate()
            Do While sr.Peek <> -1
                s = sr.ReadLine
                cmbAccountID.Items.Add(s)
            Loop
            cmbAccountID.EndUpdate()
            sr.Close()

        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - " & "Unable to read saved values "

            Call ErrorMsgWrite.WriteMsg(strError, ex.Message, False)
            loadSearchHistory = False
            Exit Function
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Copies the current row's number and name into the controls. Setting cmbAccountID.Text can
    ''' raise the selection event, so callers clear lf around this call.
    ''' </summary>
    Private Sub initialiseIndexBindings()
        If bmbIndex Is Nothing Then Exit Sub
        Dim i As Integer = bmbIndex.Position
        If i < 0 Then Exit Sub
        Try
            cmbAccountID.Text = CStr(dtIndex.Rows(i).Item("AccountID"))
            txtAccountName.Text = CStr(dtIndex.Rows(i).Item("AccountName"))
            setFc()
        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - " & "unable to read index "

            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
#End Region

#Region " Index Navigation "
    Private Function loadNext(ByVal dir As Integer) As Boolean
        If Not SharedFunctions.WholeNumber.valid(cmbAccountID.Text) Then
            cmbAccountID.Text = 0
        End If
        Dim dt As DataTable

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim objSupplier As rem_gen.IadminSupplier
            objSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            dt = New DataTable
            'pass through string to return Suppliers based on text in search box
            'ii is zero = search for ID ii is 1 = search for AccountName
            If txtAccountName.BackColor = Color.Cornsilk Then
                dt = objSupplier.indexNext(txtAccountName.Text, dir, 1, My.Settings.UserID, m_UserS).Copy
            Else
                dt = objSupplier.indexNext(cmbAccountID.Text, dir, 0, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dt.Copy
                bmbIndex = CType(Me.BindingContext(dtIndex), BindingManagerBase)

                If dir = 1 Then  'next
                    bmbIndex.Position = 0
                ElseIf dir = 0 Then  'previous
                    bmbIndex.Position = bmbIndex.Count - 1
                End If
            Else
                bmbIndex = CType(Me.BindingContext(dtIndex), BindingManagerBase)

                If dir = 0 Then    'prev
                    bmbIndex.Position = 0
                ElseIf dir = 1 Then   'next
                    bmbIndex.Position = bmbIndex.Count - 1
                End If
            End If
        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - " & "unable to load index "

            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            loadNext = False
            Exit Function
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Searches by name when txtAccountName is Cornsilk, and otherwise by number, which must be a
    ''' whole number or the search stops with a message.
    ''' </summary>
    Private Sub findIndex(ByVal fromIndex As Boolean)
        Dim searchValue As String = ""
        Cursor.Current = Cursors.WaitCursor
        Dim dt As DataTable

        Try
            Dim objSupplier As rem_gen.IadminSupplier
            objSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            Dim whichIndex As Integer
            dt = New DataTable

            If txtAccountName.BackColor = Color.Cornsilk Then
                searchValue = txtAccountName.Text
                whichIndex = 1
                dt = objSupplier.indexFind(1, txtAccountName.Text, 1, My.Settings.UserID, m_UserS).Copy
            Else
                If Not SharedFunctions.WholeNumber.valid(cmbAccountID.Text) Then
                    System.Windows.Forms.MessageBox.Show("Value must be a whole number", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                searchValue = cmbAccountID.Text
                whichIndex = 0
                dt = objSupplier.indexFind(0, cmbAccountID.Text, 1, My.Settings.UserID, m_UserS).Copy
            End If

            ' A hit replaces the index, makes the first row current and moves its account number
            ' to the top of the history combo.
            If dt.Rows.Count > 0 Then

                lf = 0
                dtIndex.Clear()
                dtIndex = dt.Copy
                bmbIndex = CType(Me.BindingContext(dtIndex), BindingManagerBase)
                bmbIndex.Position = 0

                cmbAccountID.BeginUpdate()
                Dim i As Integer
                Dim foundAccountID As String = dtIndex.Rows(0).Item("AccountID").ToString
                ' Walks backwards so RemoveAt does not shift entries that have not been checked
                ' yet; every duplicate of the found number is removed.
                For i = cmbAccountID.Items.Count - 1 To 0 Step -1
                    If cmbAccountID.Items(i).ToString = foundAccountID Then
                        cmbAccountID.Items.RemoveAt(i)
                    End If
                Next

                ' Drops at most one entry before the insert. For example, 26 entries drop to 25
                ' and then grow back to 26, so finds keep the list at 26 or fewer once it is
                ' there.
                If cmbAccountID.Items.Count > 25 Then
                    cmbAccountID.Items.RemoveAt(cmbAccountID.Items.Count - 1)
                End If
                cmbAccountID.Items.Insert(0, dtIndex.Rows(0).Item("AccountID"))
                cmbAccountID.EndUpdate()

                Call initialiseIndexBindings()

                lf = 1
                Call setFc()
            Else
                Call MessageBox.Show("Account not found.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                lf = 0
                Call initialiseIndexBindings()
                lf = 1
            End If
        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - " & "unable to find value "

            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

#End Region

#Region " Radio Actions "
    ''' <summary>
    ''' Hovering is enough to switch modes; an already checked radio is left alone so the index is
    ''' not sorted again.
    ''' </summary>
    Private Sub RadioSuppName_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioName.MouseEnter
        If RadioName.Checked Then Exit Sub
        RadioName.Checked = True

        Call IndexSort()
        Call setFc()
    End Sub
    Private Sub RadioSuppIndexGlAccount_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioNumber.MouseEnter
        If RadioNumber.Checked Then Exit Sub
        RadioNumber.Checked = True

        Call IndexSort()
        Call setFc()
    End Sub

    ''' <summary>
    ''' Sorts dtIndex on column ordinal whichIndex and then searches for the previous current key so
    ''' the same account stays current. This relies on AccountID being column 0 and AccountName
    ''' column 1. With duplicate names, the first match wins.
    ''' </summary>
    Private Sub IndexSort()
        'this is not sorting rather reordering to current item has same point in array
        If bmbIndex Is Nothing Then Exit Sub
        Dim i As Integer = bmbIndex.Position
        If i < 0 Then Exit Sub

        Dim whichIndex As Integer
        Dim go_no As Integer
        Dim go_name As String = ""

        If RadioNumber.Checked Then
            whichIndex = 0
            go_no = dtIndex.Rows(i).Item("AccountID")
        ElseIf RadioName.Checked Then
            whichIndex = 1
            go_name = CStr(dtIndex.Rows(i).Item("AccountName"))
        End If

        ' The sorted table is a new object, so the binding manager is fetched again below.
        dtIndex = SharedFunctions.tableSort.SortTable(dtIndex, whichIndex, True, Nothing).Copy
        For i = 0 To dtIndex.Rows.Count - 1
            If RadioNumber.Checked Then
                If dtIndex.Rows(i).Item(whichIndex) = go_no Then Exit For
            ElseIf RadioName.Checked Then
                If dtIndex.Rows(i).Item(whichIndex) = go_name Then Exit For
            End If
        Next
        bmbIndex = CType(Me.BindingContext(dtIndex), BindingManagerBase)
        bmbIndex.Position = i
    End Sub

    ''' <summary>
    ''' The Cornsilk colour is the search-mode flag that findIndex checks, not just a highlight.
    ''' Focus moves to the field the user will type in.
    ''' </summary>
    Private Sub setFc()
        If RadioNumber.Checked Then
            Me.cmbAccountID.BackColor = Color.Cornsilk
            Me.txtAccountName.BackColor = System.Drawing.SystemColors.Window

            cmbAccountID.Focus()
            cmbAccountID.SelectionLength = 0
        ElseIf RadioName.Checked Then
            Me.cmbAccountID.BackColor = System.Drawing.SystemColors.Window
            txtAccountName.BackColor = Color.Cornsilk

            txtAccountName.Focus()
            txtAccountName.SelectionLength = 0
        End If
    End Sub
#End Region

#Region " Form Closing "
    ''' <summary>
    ''' lf is cleared so the combo text set by initialiseIndexBindings does not start a new find.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If bmbIndex Is Nothing Then Exit Sub
        Me.lf = 0
        bmbIndex.Position -= 1
        Call initialiseIndexBindings()
        Me.lf = 1
    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If bmbIndex Is Nothing Then Exit Sub
        Me.lf = 0
        bmbIndex.Position += 1
        Call initialiseIndexBindings()
        Me.lf = 1
    End Sub

    ''' <summary>
    ''' Returns the index to account-number order before the number is saved.
    ''' </summary>
    Private Sub frmSelectGLAccount_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        'step index two back to account no.
        'as may be count problems when minimising
        'with different index being used!!
        If RadioName.Checked Then
            RadioNumber.Checked = True
            IndexSort()
        End If

        Call savePosition()
    End Sub

    ''' <summary>
    ''' Writes the combo text to AccID under HKCU\SOFTWARE\Beltevex\su_acc_index1, creating the key
    ''' if it is missing, and then rewrites the history file. Errors in either step are ignored.
    ''' This runs from both OK and Closed, so an OK saves twice.
    ''' </summary>
    Private Sub savePosition()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey

            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\su_acc_index1", True)
            If Not regKey Is Nothing Then
                regKey.SetValue("AccID", cmbAccountID.Text)
                regKey.Close()
            Else
                Dim objSettings As Microsoft.Win32.RegistryKey
                objSettings = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)

                Dim objApplication As Microsoft.Win32.RegistryKey
                objApplication = objSettings.CreateSubKey("Beltevex")

                Dim objSubKey As Microsoft.Win32.RegistryKey
                objSubKey = objApplication.CreateSubKey("su_acc_index1")

                objSubKey.SetValue("AccID", cmbAccountID.Text)
                objSubKey.Close()
                objApplication.Close()
                objSettings.Close()
            End If
        Catch ex As Exception

        End Try

        Try
            If cmbAccountID.Items.Count > 0 Then
                Dim sw As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\gl_su_index99.txt", False)
                Dim s As String
                For Each s In cmbAccountID.Items
                    ' Only non-empty entries are written, so blank combo items never reach the
                    ' history file.
                    If s > "" Then sw.WriteLine(s)
                Next
                sw.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The text is only checked for being a whole number. The values returned come from the current
    ''' dtIndex row, so if "123" was typed but the current row holds 45 and no find was run,
    ''' AccountID becomes 45.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If SharedFunctions.WholeNumber.valid(cmbAccountID.Text) = False Then
            MsgBox("AccountID is not in a correct format.", vbOKOnly, Me.Text)
            Exit Sub
        Else
            If bmbIndex Is Nothing Then Exit Sub
            Me.DialogResult = Windows.Forms.DialogResult.OK

            Dim i As Integer = bmbIndex.Position
            If i < 0 Then Exit Sub

            AccountID = CInt(dtIndex.Rows(i).Item("AccountID"))
            AccountName = CStr(dtIndex.Rows(i).Item("AccountName"))
            CurrencyID = CInt(dtIndex.Rows(i).Item("CurrencyID"))
            CurrencySymbol = CStr(dtIndex.Rows(i).Item("CurrencySymbol"))
            TaxCodeID = CInt(dtIndex.Rows(i).Item("TaxCodeID"))
            ShipMethodID = CInt(dtIndex.Rows(i).Item("ShipMethodID"))
            ConversionRate = CDec(dtIndex.Rows(i).Item("ConversionRate"))

            Call savePosition()

            ' Closing raises the Closed handler, which calls savePosition again.
            Me.Close()
        End If
    End Sub
#End Region

#Region " Find Actions "
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Call findIndex(False)
        Call setFc()
    End Sub
    ''' <summary>
    ''' Index 0 is skipped because the latest find has already put that account at the top. The
    ''' handler switches to number mode so findIndex searches by the selected number.
    ''' </summary>
    Private Sub cmbAccountID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAccountID.SelectedIndexChanged
        If cmbAccountID.Items.Count = 0 Then Exit Sub
        If cmbAccountID.SelectedIndex <= 0 Then Exit Sub
        If cmbAccountID.Text = "" Then Exit Sub
        If lf = 0 Then Exit Sub

        If Not RadioNumber.Checked Then
            RadioNumber.Checked = True
            IndexSort()
            setFc()
        End If

        findIndex(True)
    End Sub
#End Region

#Region " newly added "
    ''' <summary>
    ''' When the form is shown modally, setting DialogResult closes it; the cancel flag is what
    ''' marks this as a cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
#End Region

End Class
