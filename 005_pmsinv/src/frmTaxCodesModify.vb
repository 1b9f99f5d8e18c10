' Shows the tax codes from a remote server object in a grid and lets an administrator add, update
' or delete them. The caller may fill dtTaxCode before showing the form; if it has no rows, Load
' fetches it from the server instead. The grid is bound to the table, and bmb tracks the current
' row, which setBindings copies into the edit boxes and check boxes. Each change is validated,
' sent to the server at locationURI, and then applied to the local table, either by reloading it
' or by deleting the row. Updated is set so the caller knows something changed.
Imports SharedFunctions
''' <summary>
''' Add or modify tax codes use parentform
''' </summary>
Public Class frmTaxCodesModify

    ''' <summary>
    ''' Set through UserID, but the server calls below pass My.Settings.UserID instead of this
    ''' field.
    ''' </summary>
    Private m_UserID As Integer
    ''' <summary>
    ''' Passed as the last argument of every server call, after the user id.
    ''' </summary>
    Private m_UserS As String

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/" & "SrvMgr"
    ''' <summary>
    ''' Public so the caller can preload it. loadTaxCode replaces the reference with a new table, so
    ''' after a reload it is no longer the caller's table.
    ''' </summary>
    Public dtTaxCode As New DataTable
    ''' <summary>
    ''' Becomes True after any successful insert, update or delete, so the caller can tell after the
    ''' dialog closes whether to refresh.
    ''' </summary>
    Public Updated As Boolean = False
    Public WriteOnly Property UserID As Integer
        Set(value As Integer)
            m_UserID = value
        End Set
    End Property
    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Currency manager for dtTaxCode. It must be fetched again whenever dtTaxCode is replaced,
    ''' because it belongs to the old table otherwise.
    ''' </summary>
    Public WithEvents bmb As BindingManagerBase

    Private Sub frmTaxCodesModify_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Centers the form on the primary screen, e.g. screen width 1920 and form width 800 give
        ' Left = 560.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        'load the tax codes 
        If dtTaxCode.Rows.Count = 0 Then
            loadTaxCode()
        Else
            ' Both columns are hidden only in the grid; TaxCodeID is still read by update and
            ' delete.
            dtTaxCode.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden
            dtTaxCode.Columns("TaxType").ColumnMapping = MappingType.Hidden
            dgTaxCodes.DataSource = dtTaxCode
            bmb = Me.BindingContext(dtTaxCode)
            SetFormattingTaxCodes()
            setBindings(0)

        End If
    End Sub
    Private Sub loadTaxCode()
        Try
            Dim myServer As rem_gen.IBse
            myServer = Activator.GetObject(GetType(rem_gen.IBse), locationURI)
            ' Copy gives a table independent of the object returned by the server.
            Dim dtNewTaxCode As DataTable = myServer.loadTxCodes(My.Settings.UserID, m_UserS).Copy
            dtTaxCode.Clear()

            ' The grid source and bmb are reset on the next lines because they still point at the
            ' previous table.
            dtTaxCode = dtNewTaxCode
            dtTaxCode.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden

            dtTaxCode.Columns("TaxType").ColumnMapping = MappingType.Hidden
            dgTaxCodes.DataSource = dtTaxCode
            bmb = Me.BindingContext(dtTaxCode)

            SetFormattingTaxCodes()
            setBindings(0)

        Catch ex As Exception


            ' On failure the previous table and bindings stay in place, and the message is
            ' prefixed with the form title.
            Dim strStatus As String = Text & " , Error  - unable to load tax codes "

            ErrorMsgWrite.WriteMsg(strStatus, ex.Message, True)

        End Try
    End Sub

    Private Sub SetFormattingTaxCodes()
        With dgTaxCodes
        End With
    End Sub
    ''' <summary>
    ''' navigatePosition is a zero-based row index into dtTaxCode.Rows. The label is written before
    ''' the guards, e.g. position 2 of 5 rows gives "Row 3 of 5".
    ''' </summary>
    Private Sub setBindings(ByVal navigatePosition As Integer)


        lblRow.Text = "Row " & (navigatePosition + 1).ToString & " of " & dtTaxCode.Rows.Count.ToString
        If dtTaxCode.Rows.Count = 0 Then Exit Sub
        If navigatePosition < 0 Then Exit Sub

        txtTaxCode.Text = dtTaxCode.Rows(navigatePosition)("TaxCode")
        txtCodeDescription.Text = dtTaxCode.Rows(navigatePosition)("Description")
        txtTaxRate.Text = dtTaxCode.Rows(navigatePosition)("TaxRate")
        dgTaxCodes.Select(navigatePosition)


        ' TaxShipping and Accum are read as Boolean values and mirrored into the check boxes.
        If dtTaxCode.Rows(navigatePosition)("TaxShipping") = False Then
            ChkTaxShipping.Checked = False
        Else
            ChkTaxShipping.Checked = True
        End If

        If Not dtTaxCode.Rows(navigatePosition)("Accum") Then
            chkAccum.Checked = False
        Else
            chkAccum.Checked = True
        End If
    End Sub
    Private Sub btnPrevious_Click(sender As System.Object, e As System.EventArgs) Handles btnPrevious.Click
        ' Clears the highlight on the old row so that only the newly selected row is shown
        ' selected.
        If bmb.Position <> -1 Then dgTaxCodes.UnSelect(bmb.Position)
        ' The currency manager keeps Position within 0 to Count-1, so Previous on the first row
        ' stays at row 0.
        bmb.Position -= 1
        setBindings(bmb.Position)

    End Sub


    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click
        If bmb.Position <> -1 Then dgTaxCodes.UnSelect(bmb.Position)
        bmb.Position += 1
        setBindings(bmb.Position)
    End Sub


    Private Sub dgTaxCodes_Click(sender As Object, e As System.EventArgs) Handles dgTaxCodes.Click
        ' By the time the click fires, the grid has already moved bmb to the clicked row.
        setBindings(bmb.Position)
    End Sub

    Private Sub btnSelectItemCode_Click(sender As Object, e As System.EventArgs) Handles btnSelectItemCode.Click
        'pass to the next form all tax codes
        'check and tick those in the itemtaxcodes 
        Dim dlg As New frmInvRatesDLG
        ' The dialog works on a copy, so nothing it does changes this form's table.
        dlg.dtItemTaxCodes = dtTaxCode.Copy
        ' Per the inline note, 1 is sales and 2 is billings; nothing is done with an OK result.
        dlg.taxTypeID = 1 '1 for sales 2 for billings

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        dlg.Dispose()
    End Sub

    Private Sub btnOK_Click_1(sender As Object, e As System.EventArgs) Handles btnOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim ToExcel As New pmsPrintFunctions.ExcelPrintData
        ToExcel.CopyToExcel(dtTaxCode, "")

    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim ToClipBoard As New pmsPrintFunctions.CopyToClipBoard

        Clipboard.SetDataObject(ToClipBoard.CopyToClipBoard(dtTaxCode), True)

    End Sub

    ''' <summary>
    ''' Only UserType 2 may update. DialogResult serves as a validity flag: it is set to OK, and
    ''' each failed check resets it to None. Both checks run, so both error icons can appear at
    ''' once.
    ''' </summary>
    Private Sub btnUpdateTaxCode_Click(sender As Object, e As System.EventArgs) Handles btnUpdateTaxCode.Click
        'update tax code administrator only
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            Exit Sub
        End If

        DialogResult = Windows.Forms.DialogResult.OK

        ErrorProvider1.SetError(txtTaxCode, "")
        ErrorProvider1.SetError(txtTaxRate, "")
        ' The validation message asks for a ##.00 format.
        Dim strValueValidate As Boolean = verifyDecimalPercentage.valid(txtTaxRate.Text)
        If strValueValidate = False Then
            ErrorProvider1.SetError(txtTaxRate, "Value must be in a ##.00 format")
            DialogResult = Windows.Forms.DialogResult.None

        End If

        If txtTaxCode.Text = "" Then
            ErrorProvider1.SetError(txtTaxCode, "Tax code must be specified")
            DialogResult = Windows.Forms.DialogResult.None
        End If
        If DialogResult = Windows.Forms.DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            ' The grid row index is used directly as the index into dtTaxCode.Rows to find the
            ' TaxCodeID; it is -1 when there is no current row.
            Dim pos As Integer = dgTaxCodes.CurrentRowIndex
            If pos < 0 Then
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If

            Try
                ' Both flags default to 0 and become 1 when the box is ticked, because the server
                ' takes integers.
                Dim TaxShipping As Integer
                'type 1 sales 2 billings
                'accum if 1 then true
                Dim Accum As Integer


                If ChkTaxShipping.Checked = True Then TaxShipping = 1


                If chkAccum.Checked = True Then Accum = 1

                Dim myServer As rem_gen.IBse
                myServer = Activator.GetObject(GetType(rem_gen.IBse), locationURI)
                ' The fifth argument, 1, is the sales tax type. CDec runs only after the rate has
                ' passed validation.
                myServer.updateTaxCode(dtTaxCode.Rows(pos).Item("TaxCodeID"), CDec(txtTaxRate.Text), txtTaxCode.Text, txtCodeDescription.Text, 1, TaxShipping, Accum, My.Settings.UserID, m_UserS)

                ' Reloading shows the server's state. Resetting DialogResult to None keeps the
                ' form open after a successful save.
                loadTaxCode()
                DialogResult = Windows.Forms.DialogResult.None
                Updated = True
            Catch ex As Exception
                Dim strStatus As String = Text & " , Error  - unable to update tax code "

                ErrorMsgWrite.WriteMsg(strStatus, ex.Message, True)
                DialogResult = Windows.Forms.DialogResult.None

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only UserType 2 may add. A duplicate code is rejected before the empty-code and rate checks
    ''' run.
    ''' </summary>
    Private Sub btnAddNewItem_Click(sender As Object, e As System.EventArgs) Handles btnAddNewItem.Click
        'new tax code administrator only
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            Exit Sub
        End If
        'check if the item exists
        For it As Integer = 0 To dtTaxCode.Rows.Count - 1
            ' Compares the entered code with every row's TaxCode, and stops at the first match.
            If txtTaxCode.Text = dtTaxCode.Rows(it)("TaxCode") Then
                MessageBox.Show("Tax Code exists", Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
        Next

        DialogResult = Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(txtTaxCode, "")
        ErrorProvider1.SetError(txtTaxRate, "")
        If txtTaxCode.Text = "" Then
            ErrorProvider1.SetError(txtTaxCode, "Tax code must be specified")
            DialogResult = Windows.Forms.DialogResult.None
        End If
        Dim strValueValidate As Boolean = verifyDecimalPercentage.valid(txtTaxRate.Text)
        If strValueValidate = False Then
            ErrorProvider1.SetError(txtTaxRate, "Value must be in a ##.00 format")
            DialogResult = Windows.Forms.DialogResult.None

        End If


        ' The wait cursor is set even when validation has failed.
        Cursor.Current = Cursors.WaitCursor
        If DialogResult = Windows.Forms.DialogResult.OK Then
            Try

                Dim TaxShipping As Integer
                'type 1 sales 2 billings
                'accum if 1 then true
                Dim Accum As Integer
                If ChkTaxShipping.Checked = True Then TaxShipping = 1
                If chkAccum.Checked = True Then Accum = 1

                Dim myServer As rem_gen.IBse
                myServer = Activator.GetObject(GetType(rem_gen.IBse), locationURI)
                ' New codes are always inserted with tax type 1.
                myServer.insertTaxCode(txtTaxCode.Text, CDec(txtTaxRate.Text), txtCodeDescription.Text, 1, TaxShipping, Accum, My.Settings.UserID, m_UserS)

                ' Reloading picks up the TaxCodeID the server assigned; None keeps the form open
                ' for more entries.
                loadTaxCode()
                DialogResult = Windows.Forms.DialogResult.None
                Updated = True
            Catch ex As Exception
                Dim strStatus As String = Text & " , Error  - unable to insert tax code "

                ErrorMsgWrite.WriteMsg(strStatus, ex.Message, True)
                DialogResult = Windows.Forms.DialogResult.None

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only UserType 2 may delete, and the user must confirm first. The row is removed on the
    ''' server and then locally, without reloading the table.
    ''' </summary>
    Private Sub btndeleteTaxcode_Click(sender As System.Object, e As System.EventArgs) Handles btndeleteTaxcode.Click
        'delete tax code administrator only
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            Exit Sub
        End If
        Dim pos As Integer = dgTaxCodes.CurrentRowIndex
        If pos < 0 Then
            Exit Sub
        End If
        Dim strDelete As String
        ' The button result is stored as text and converted back when compared with vbOK.
        strDelete = MessageBox.Show("Delete tax code", Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If strDelete = vbOK Then
            Cursor.Current = Cursors.WaitCursor
            Try

                Dim myServer As rem_gen.IBse
                myServer = Activator.GetObject(GetType(rem_gen.IBse), locationURI)
                myServer.deleteTaxCode(dtTaxCode.Rows(pos).Item("TaxCodeID"), My.Settings.UserID, m_UserS)
                ' AcceptChanges removes the deleted row from Rows, so the later rows shift down by
                ' one and the count in the caption drops.
                dtTaxCode.Rows(pos).Delete()
                dtTaxCode.AcceptChanges()
                txtTaxCode.Text = ""
                txtTaxRate.Text = ""
                txtCodeDescription.Text = ""
                dgTaxCodes.CaptionText = "Taxcodes: " & dtTaxCode.Rows.Count.ToString

                Updated = True
                ' Refills the edit boxes from the row bmb now points to after the removal.
                setBindings(bmb.Position)

            Catch ex As Exception
                Dim strStatus As String = Text & " , Error  - unable to update tax code "

                ErrorMsgWrite.WriteMsg(strStatus, ex.Message, True)

            End Try

        End If
    End Sub
End Class
