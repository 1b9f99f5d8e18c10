' A Windows Forms screen that lists currencies fetched from a remote service and lets the user
' step through them, add one, update one or remove one. loadCurrency pulls a dataset over .NET
' Remoting, copies its second table into dtCurrency, and binds it to the grid and to bmbCurrency.
' indexBinding then copies the row at bmbCurrency.Position into the edit controls and row labels.
' The add, update and remove handlers check the user type and a permission code, and validate the
' edit controls, using DialogResult as a pass/fail flag. They then call the remote currency
' service and mirror the change into dtCurrency, so the grid stays in step without a reload.
Imports rem_gen
Imports SharedFunctions
Imports System.Windows.Forms
Imports pmsPrintFunctions

Public Class frmCurrency

    ''' <summary>
    ''' Local copy of the currency table; every handler reads and edits it by bmbCurrency.Position,
    ''' so row indexes here are the positions the binding manager reports.
    ''' </summary>
    Dim dtCurrency As New DataTable
    Dim m_UserID As Integer
    Dim m_UserS As String
    ''' <summary>
    ''' Permission holder; the add handler checks code "CURR1", and update and remove both check
    ''' "CURR2".
    ''' </summary>
    Dim Per As New Permissions

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & _
                       My.Settings.ConnectServer.ToString & ":" & _
                       My.Settings.ConnectPort.ToString & "/" & _
                       "SrvMgr"

    ''' <summary>
    ''' Only read by loadUserPer; the remote calls pass My.Settings.UserID instead.
    ''' </summary>
    WriteOnly Property UserID() As Integer            'user is required for all form classes
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed as the last argument of every remote call, so it should be set before the form loads.
    ''' </summary>
    WriteOnly Property UserS() As String            'user is required for all form classes
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' Centres the form, loads and binds the data, then shows the first row before tooltips are
    ''' attached.
    ''' </summary>
    Private Sub frmCurrency_Load(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Me.Load
        ' Centring example: a 1920-pixel-wide screen and a 600-pixel-wide form give Left = (1920 -
        ' 600) / 2 = 660.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2
        loadCurrency()
        indexBinding()
        txtCurrency.Focus()
        toolTips()

        ' When rows exist, indexBinding has already set the combo from row 0, so the default is
        ' applied only to an empty table.
        If dtCurrency.Rows.Count = 0 Then
            'default to yes if no currencys loaded, ie first time load
            cmbBaseCurrency.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Called only from Load, so one tooltip component serves both labels for the life of the form.
    ''' </summary>
    Private Sub toolTips()
        Dim ToolTipGL As New System.Windows.Forms.ToolTip()
        ToolTipGL.ShowAlways = True
        ToolTipGL.AutoPopDelay = 5000
        ToolTipGL.InitialDelay = 500
        ToolTipGL.SetToolTip(Me.lblConversionRate, "Conversion Rate Default Value: 1.0000")
        ToolTipGL.SetToolTip(Me.lblBaseCurrency, "Only 1 base currency allowed")

    End Sub

    ''' <summary>
    ''' If loadPermissions throws, the Catch swallows it and the function ends without a Return,
    ''' giving the Boolean default of False.
    ''' </summary>
    Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            Return Per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
            'exception is returned if individual permissions are not specified.
        End Try

    End Function

    Private Sub loadCurrency()
        Try
            ' If the remote call or the table lookup then throws, dtCurrency stays as this emptied
            ' table and the grid shows no rows.
            dtCurrency.Clear()
            ' Activator.GetObject only builds a proxy for the remote object; the network call
            ' happens when loadGLTypeandCurrency is invoked.
            Dim RemGL As rem_gen.IglAccountsform = CType(Activator.GetObject( _
            GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim dsGL As DataSet = RemGL.loadGLTypeandCurrency(My.Settings.UserID, m_UserS)
            ' Copy detaches the table from dsGL so local inserts, edits and deletes do not touch
            ' the returned dataset.
            dtCurrency = dsGL.Tables(1).Copy 'currency table is the second one in dataset
            ' Hidden keeps CurrencyID out of the grid while it stays in each row for the remove
            ' and update calls.
            dtCurrency.Columns("CurrencyID").ColumnMapping = MappingType.Hidden 'data not loaded into grid
            dgCurrency.DataSource = dtCurrency
            ' Fetched after DataSource is set, so this is the same manager the grid navigates;
            ' moving its Position moves the grid's current row.
            bmbCurrency = Me.BindingContext.Item(dtCurrency)
        Catch myError As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & "  Error - unable to load currency details   ", myError.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid caption from the grid's own current row; with an empty table CurrentRowIndex
    ''' is -1, giving "Row 0 of 0".
    ''' </summary>
    Private Sub captionText()
        Dim lRowIndex As Integer
        lRowIndex = dgCurrency.CurrentRowIndex
        'ensure the dg navigator is syncrinized with the binding manager grid navigator 
        If lRowIndex >= 0 Then
            dgCurrency.Select(lRowIndex)
        End If
        dgCurrency.CaptionText = "Row " & CStr(lRowIndex + 1) & " of " & dtCurrency.Rows.Count.ToString
    End Sub

    ''' <summary>
    ''' Shared refresh used after every navigation, insert, update and delete; it copies the current
    ''' row into the edit controls.
    ''' </summary>
    Private Sub indexBinding() 'bind values to text boxes data source the current cursor position
        Try
            captionText()
            Dim lRowIndex As Integer
            lRowIndex = bmbCurrency.Position
            lblRow.Text = "Row " & (lRowIndex + 1).ToString & " of " & dtCurrency.Rows.Count.ToString
            ' Leaves the edit controls holding whatever they last showed when no row is current.
            If lRowIndex < 0 Then Exit Sub 'if there are no rows exit sub
            cmbBaseCurrency.SelectedItem = dtCurrency.Rows(lRowIndex).Item("BaseCurrency")
            ' A DBNull in any of these columns fails the conversion to text, and the Catch reports
            ' it as a read error.
            txtCurrency.Text = dtCurrency.Rows(lRowIndex).Item("Currency")
            txtCurrencySymbol.Text = dtCurrency.Rows(lRowIndex).Item("CurrencySymbol")
            txtConversionRate.Text = dtCurrency.Rows(lRowIndex).Item("ConversionRate")
            txtCurrency.Focus()
            txtCurrency.SelectionLength = 0
        Catch myError As Exception
            ErrorMsgWrite.WriteMsg("Currency ,  Error - unable to read currency details   ", myError.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the grid highlight first; the binding manager clamps Position at 0, so at the first
    ''' row the position stays at 0.
    ''' </summary>
    Private Sub cmdPreviousCurrency_Click(ByVal sender As Object, _
ByVal e As System.EventArgs) Handles btnPrevious.Click
        Dim lRowIndex As Integer = dgCurrency.CurrentRowIndex
        If lRowIndex >= 0 Then
            dgCurrency.UnSelect(lRowIndex)
        End If
        bmbCurrency.Position -= 1
        indexBinding()
    End Sub 'end of cmdPreviousCurrency click

    ''' <summary>
    ''' Position is clamped at the last row, so pressing Next at the end leaves the current row
    ''' unchanged.
    ''' </summary>
    Private Sub cmdNextCurrency_Click(ByVal sender As Object, _
 ByVal e As System.EventArgs) Handles btnNext.Click
        Dim lRowIndex As Integer = dgCurrency.CurrentRowIndex
        If lRowIndex >= 0 Then
            dgCurrency.UnSelect(lRowIndex)
        End If
        bmbCurrency.Position += 1
        indexBinding()
    End Sub 'end of cmdNextCurrency click

    ''' <summary>
    ''' Adds a new currency after three gates in order: user type 2, a nonzero company account, and
    ''' permission "CURR1".
    ''' </summary>
    Private Sub cmdNewCurrency_Click(ByVal sender As Object, _
     ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Me.Text, _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If My.Settings.AccountID = 0 Then
            MessageBox.Show("Company must be defined", Me.Text, _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        If Not Per.verifyPermission("CURR1") Then
            Exit Sub
        End If
        ' DialogResult serves as the validation flag: it starts at OK, and each failed check sets
        ' it to None. Most checks keep going, so several error icons can show at once.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(txtCurrency, "")
        ErrorProvider1.SetError(txtCurrencySymbol, "")
        ErrorProvider1.SetError(cmbBaseCurrency, "")
        ErrorProvider1.SetError(txtConversionRate, "")
        Dim i As Integer
        Dim lRowIndex As Integer = bmbCurrency.Position
        If txtCurrency.Text = "" Then
            ErrorProvider1.SetError(txtCurrency, "Currency name must be loaded.")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
        If txtCurrencySymbol.Text = "" Then
            ErrorProvider1.SetError(txtCurrencySymbol, "Currency symbol must be loaded.")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
        ' Case-insensitive match, so "usd" clashes with an existing "USD". The symbol is tested
        ' before the name, and the loop stops at the first row matching either, so only one
        ' duplicate error is shown.
        For i = 0 To dtCurrency.Rows.Count - 1  'check to make sure this account is'nt already loaded
            If String.Compare(txtCurrencySymbol.Text, _
            dtCurrency.Rows(i).Item("CurrencySymbol"), True) = 0 Then
                ErrorProvider1.SetError(txtCurrencySymbol, "Currency symbol already loaded.")
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit For
            Else
                If String.Compare(txtCurrency.Text, dtCurrency.Rows(i).Item("Currency"), True) = 0 Then
                    ErrorProvider1.SetError(txtCurrency, "Currency already loaded.")
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Exit For
                End If
            End If
        Next i

        'check that a base currency has been selected
        If cmbBaseCurrency.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbBaseCurrency, "Base Currency must be selected.")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If

        'if base currency is yes  check that already set then set conversion rate to 1
        If cmbBaseCurrency.SelectedItem = "Yes" Then
            ' A base currency always gets rate 1.0000, written before the rate validation below so
            ' that check sees the forced value.
            txtConversionRate.Text = "1.0000"
            ' Any existing row already marked Yes blocks a second base currency.
            For i = 0 To dtCurrency.Rows.Count - 1  'check to make sure this account is'nt already loaded
                If dtCurrency.Rows(i).Item("BaseCurrency") = "Yes" Then
                    ErrorProvider1.SetError(cmbBaseCurrency, "Base Currency already specified.")
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                End If
            Next i
        End If

        If Not SharedFunctions.ConversionRate.valid(txtConversionRate.Text) Then
            ErrorProvider1.SetError(txtConversionRate, "Conversion rate must be in a ##.00 format")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If

        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Try
                ' Reset before the remote call so the form is not closed as a dialog result when
                ' the handler returns.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Dim RemCurrency As rem_gen.ICurrency = CType(Activator.GetObject( _
                GetType(rem_gen.ICurrency), locationURI), rem_gen.ICurrency)
                ' The key returned by the service becomes the row's CurrencyID, which later remove
                ' and update calls send back.
                Dim IDKey As Integer = RemCurrency.insertCurrency(txtCurrency.Text, txtCurrencySymbol.Text, _
                CStr(cmbBaseCurrency.SelectedItem), txtConversionRate.Text, _
                My.Settings.UserID, m_UserS)
                Dim drNew As DataRow = dtCurrency.NewRow
                drNew.Item("CurrencyID") = IDKey
                drNew.Item("Currency") = txtCurrency.Text
                drNew.Item("CurrencySymbol") = txtCurrencySymbol.Text
                drNew.Item("BaseCurrency") = cmbBaseCurrency.SelectedItem
                drNew.Item("ConversionRate") = CDec(txtConversionRate.Text)
                drNew.Item("LastUpdated") = Now
                ' The new row goes to the top, AcceptChanges marks it unchanged, and both grid and
                ' manager are pointed at index 0 so indexBinding shows it.
                dtCurrency.Rows.InsertAt(drNew, 0)
                dtCurrency.AcceptChanges() 'make all changes permanent
                dgCurrency.CurrentRowIndex = 0
                bmbCurrency.Position = 0
            Catch myError As Exception
                ErrorMsgWrite.WriteMsg("Currency ,  Error - unable to insert new Currency details", myError.Message, True)
                Exit Sub
            End Try
            'proceed to update user adn commit changes if no errors
            indexBinding() 'update texbox controls with the binded values

        End If
    End Sub 'end of cmd_New_Item click

    ''' <summary>
    ''' Removes the current row only after the user type, the "CURR2" permission and an OK/Cancel
    ''' confirmation all pass.
    ''' </summary>
    Private Sub cmdRemoveCurrency_Click(ByVal sender As Object, _
      ByVal e As System.EventArgs) Handles btnDeleteContract.Click

        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Me.Text, _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If Not Per.verifyPermission("CURR2") Then
            Exit Sub
        End If
        Dim resp As String
        ' The chosen button is held as its numeric text and compared with the numeric OK value;
        ' Cancel does nothing further.
        resp = MessageBox.Show("Remove selected currency. ", Me.Text, MessageBoxButtons.OKCancel, _
        MessageBoxIcon.Question)
        Cursor.Current = Cursors.WaitCursor
        If resp = CInt(DialogResult.OK) Then
            Try
                Dim lRowIndex As Integer = bmbCurrency.Position
                If lRowIndex < 0 Then Exit Sub
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Dim RemCurrency As rem_gen.ICurrency = CType(Activator.GetObject( _
                GetType(rem_gen.ICurrency), locationURI), rem_gen.ICurrency)
                ' The remote delete runs first; the local row is removed only if that call does
                ' not throw, so a failure leaves the grid unchanged.
                RemCurrency.removeCurrency(CInt(dtCurrency.Rows(lRowIndex).Item("CurrencyID")), _
                My.Settings.UserID, m_UserS)
                ' Delete followed by AcceptChanges removes the row from the collection, and the
                ' binding manager moves to a neighbouring row that indexBinding then shows.
                dtCurrency.Rows(lRowIndex).Delete()
                dtCurrency.AcceptChanges() 'delete the change
            Catch myError As Exception
                ErrorMsgWrite.WriteMsg("Database error - unable to delete Currency details.   ", myError.Message, True)
                Exit Sub
            End Try
            'proceed to remove currency if no errors
            indexBinding() 'update texbox controls with the binded values
        End If

    End Sub 'end of cmdRemove_Currency click

    ''' <summary>
    ''' Updates the current row; the position is captured before validation so the same row is
    ''' written even if focus changes.
    ''' </summary>
    Private Sub cmdUpdateCurrency_Click(ByVal sender As Object, _
 ByVal e As System.EventArgs) Handles btnUpdateContract.Click
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Me.Text, _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If Not Per.verifyPermission("CURR2") Then
            Exit Sub
        End If
        Dim i As Integer
        Dim lRowIndex As Integer = bmbCurrency.Position
        If lRowIndex < 0 Then Exit Sub
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(txtConversionRate, "")
        ErrorProvider1.SetError(cmbBaseCurrency, "")
        ErrorProvider1.SetError(txtCurrency, "")
        ErrorProvider1.SetError(txtCurrencySymbol, "")
        ' Unlike the add handler, the rate is not forced to 1 for a base currency, so the rate
        ' typed in is validated as entered.
        If Not SharedFunctions.ConversionRate.valid(txtConversionRate.Text) Then
            ErrorProvider1.SetError(txtConversionRate, "Conversion rate must be in a ##.00 format")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
        'check that a base currency has been selected
        If cmbBaseCurrency.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbBaseCurrency, "Base Currency must be selected.")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If

        'check duplicates and base currency already specified
        For i = 0 To dtCurrency.Rows.Count - 1  'check to make sure this account is'nt already loaded
            ' The row being edited is skipped, so keeping its own name or symbol does not count as
            ' a duplicate.
            If i <> lRowIndex Then
                If String.Compare(txtCurrencySymbol.Text, _
                dtCurrency.Rows(i).Item("CurrencySymbol"), True) = 0 Then
                    ErrorProvider1.SetError(txtCurrencySymbol, "Currency symbol already loaded.")
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Exit For
                Else
                    If String.Compare(txtCurrency.Text, dtCurrency.Rows(i).Item("Currency"), True) = 0 Then
                        ErrorProvider1.SetError(txtCurrency, "Currency already loaded.")
                        Me.DialogResult = System.Windows.Forms.DialogResult.None
                        Exit For
                    Else
                        'check base currency
                        If cmbBaseCurrency.SelectedItem = "Yes" Then
                            If dtCurrency.Rows(i).Item("BaseCurrency") = "Yes" Then
                                ErrorProvider1.SetError(cmbBaseCurrency, "Base Currency already specified.")
                                Me.DialogResult = System.Windows.Forms.DialogResult.None
                            End If
                        End If

                    End If
                End If
            End If
        Next i

        Cursor.Current = Cursors.WaitCursor

        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Try
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                ' Carrier for the update call: strEntity holds the symbol, strEntity2 the name,
                ' strEntity3 the rate text and strEntity4 the Yes/No base flag.
                Dim CurrencyData As New glExtTransactionsdata
                CurrencyData.CurrencyID = dtCurrency.Rows(lRowIndex).Item("CurrencyID")
                CurrencyData.strEntity = txtCurrencySymbol.Text
                CurrencyData.strEntity2 = txtCurrency.Text
                CurrencyData.strEntity3 = txtConversionRate.Text
                CurrencyData.strEntity4 = CStr(cmbBaseCurrency.SelectedItem)
                Dim RemCurrency As rem_gen.ICurrency = CType(Activator.GetObject( _
                GetType(rem_gen.ICurrency), locationURI), rem_gen.ICurrency)
                RemCurrency.updateCurrency(CurrencyData, My.Settings.UserID, m_UserS)
                dtCurrency.Rows(lRowIndex).Item("CurrencySymbol") = txtCurrencySymbol.Text
                dtCurrency.Rows(lRowIndex).Item("Currency") = txtCurrency.Text
                ' Here the rate is stored as text and left to the column's own conversion, whereas
                ' the add handler converts it with CDec.
                dtCurrency.Rows(lRowIndex).Item("ConversionRate") = txtConversionRate.Text
                dtCurrency.Rows(lRowIndex).Item("BaseCurrency") = cmbBaseCurrency.SelectedItem
                dtCurrency.Rows(lRowIndex).Item("LastUpdated") = Now
                dtCurrency.AcceptChanges() 'make all changes permanent
            Catch myError As Exception
                ErrorMsgWrite.WriteMsg("Currency ,  Error - unable to update Currency details.  ", myError.Message, True)
                Exit Sub
            End Try
            'proceed to update currency if no errors
            bmbCurrency.Position = lRowIndex
            indexBinding() 'update texbox controls with the binded values
            txtCurrency.Focus()
            txtCurrency.SelectionLength = 0
        End If
    End Sub 'end of cmdUpdate_Currency click

    ''' <summary>
    ''' Clears the error icons and text boxes but leaves the base-currency combo and the binding
    ''' position as they were.
    ''' </summary>
    Private Sub cmdClearCurrency_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs)
        ErrorProvider1.SetError(txtCurrency, "")
        ErrorProvider1.SetError(txtCurrencySymbol, "")
        ErrorProvider1.SetError(cmbBaseCurrency, "")
        ErrorProvider1.SetError(txtConversionRate, "")
        txtCurrency.Text = ""
        txtCurrencySymbol.Text = ""
        txtConversionRate.Text = ""
        txtCurrency.Focus()

    End Sub 'end of cmdClearCurrency click

    ''' <summary>
    ''' Re-reads the row the click made current into the edit controls.
    ''' </summary>
    Private Sub dgCurrency_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgCurrency.Click
        indexBinding()
    End Sub

    ''' <summary>
    ''' Assigned in loadCurrency; it stays Nothing until the first load.
    ''' </summary>
    Private WithEvents bmbCurrency As System.Windows.Forms.BindingManagerBase

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim clipboardCopy As New CopyToClipBoard
        ' Copies the grid's bound table through the CopyToClipBoard helper; passing True keeps the
        ' data on the clipboard after the application exits.
        Clipboard.SetDataObject(clipboardCopy.CopyToClipBoard(CType(dgCurrency.DataSource, DataTable)), True)
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Shuts down the whole application through the WPF Application object, rather than closing
        ' only this form as Close does.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim excel As New ExcelPrintData
        ' Exports the table currently bound to the grid, including any local edits since the last
        ' load.
        excel.CopyToExcel(CType(dgCurrency.DataSource, DataTable), "")
    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        ' Shown modeless and made an owned form, so it stays above this form and closes with it.
        Dim DLG As New frmHelpDLG
        DLG.Show()
        Me.AddOwnedForm(DLG)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Sets OK before closing so a caller that opened this form as a dialog sees an OK result.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click

        ' Same modeless, owned pattern as the help dialog.
        Dim DLG As New frmAbout
        DLG.Show()
        Me.AddOwnedForm(DLG)

    End Sub

End Class
