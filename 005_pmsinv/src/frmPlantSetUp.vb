' Windows form for browsing, adding, renaming and deleting plants (warehouses) against a remote
' IPlant service, reached through .NET Remoting by a proxy built from locationURI on each call. A
' local DataTable cache of plant index rows is bound through a BindingManagerBase whose Position
' is the current row that every handler reads. Navigation, find, add, save and delete each move or
' use that position, then call indexBind to refresh the header controls and loadpage or
' loadPlantDetails to fetch the current plant's notes from the server. Each successful server
' write is mirrored into the cache with AcceptChanges, so the list is never reloaded. The position
' is restored from the current user's registry on load and written back when the form closes.
Imports System.Drawing.Printing
Imports rem_gen
Imports SharedFunctions
Public Class frmPlantSetUp

    ''' <summary>
    ''' Cached plant index rows (PlantID, PlantName, PlantType, PlantTypeID, ConsignmentCustomer and
    ''' parent columns). It is public so a caller can fill it beforehand; loadPlantIndex fetches
    ''' from the server only when it is empty and consWarehouse is False.
    ''' </summary>
    Public dtpltCache As New DataTable
    ''' <summary>
    ''' When True, loadPlantIndex skips the server fetch and binds whatever dtpltCache already
    ''' holds.
    ''' </summary>
    Public consWarehouse As Boolean = False
    ''' <summary>
    ''' Position manager over dtpltCache; its Position is the row index used by every handler, and
    ''' -1 means the table has no rows.
    ''' </summary>
    Private WithEvents bmbPlantIndex As BindingManagerBase


    ''' <summary>
    ''' Permission set loaded by loadUserPer and checked with verifyPermission before add, save and
    ''' delete.
    ''' </summary>
    Private Per As New Permissions
    Private m_UserID As Integer
    ''' <summary>
    ''' Detail rows for the current plant, replaced on every loadPlantDetails call; only PlantNotes
    ''' from row 0 is shown.
    ''' </summary>
    Private dtPlantDetails As New DataTable
    ''' <summary>
    ''' Remoting endpoint built from the protocol, server and port settings plus "/SrvMgr"; every
    ''' IPlant proxy in this form is created from it.
    ''' </summary>
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Private m_UserS As String     'User name of logged on user
    ''' <summary>
    ''' Must be set before loadUserPer is called, because that value is what permissions are loaded
    ''' for.
    ''' </summary>
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' User name passed, with the UserID setting, to every IPlant call.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property


    ''' <summary>
    ''' Order matters: bmbPlantIndex exists only after loadPlantIndex succeeds, and indexBind and
    ''' loadpage both read it, so a failed index load exits early and leaves the controls empty.
    ''' </summary>
    Private Sub frmPlantSetUp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Rkey As Microsoft.Win32.RegistryKey

        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Try
            If Not loadPlantIndex() Then
                Exit Sub
            End If
            'Reload cache of plant details
            Try
                ' Registry errors are swallowed, so a missing or unreadable key leaves the binding
                ' at its default position.
                Rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BasicInvStIn", True)
                If Not (Rkey Is Nothing) Then
                    bmbPlantIndex.Position = CInt(Rkey.GetValue("Position", 0)) 'sets index
                    Rkey.Close()
                End If
            Catch ex As Exception
                'no registry entry handle
            End Try
            indexBind()
            loadpage()
            defaultFormSetUp()

            tooltips()
        Catch ex As Exception
            Dim Msg As String
            Msg = Me.Text + " , Error - Unable to load form  "
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' One ToolTip serves all controls; tips appear after 500 ms, stay for 5000 ms and show even
    ''' when the form is inactive.
    ''' </summary>
    Private Sub tooltips()
        Dim toolTip1 As New ToolTip
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(cmdSave, "Save all updates")
        toolTip1.SetToolTip(cmdNewPlant, "Save")

        toolTip1.SetToolTip(Label2, "Associated customer no - consignment warehouses only")
        toolTip1.SetToolTip(Label1, "Updateable")
        toolTip1.SetToolTip(lblPlantNotes, "Updateable")
    End Sub

    ''' <summary>
    ''' Any exception is turned into False, so a failure to load permissions reads the same as
    ''' having no access.
    ''' </summary>
    Public Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            Return Per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets only the new-plant name box and moves the caret into the current plant name box with
    ''' nothing selected.
    ''' </summary>
    Private Sub defaultFormSetUp()

        txtNewPlantName.Text = ""
        txtPlantName.Focus()
        txtPlantName.SelectionLength = 0
    End Sub
    ''' <summary>
    ''' Also clears the current plant's name and notes before the default reset.
    ''' </summary>
    Private Sub clearForm()
        txtPlantName.Clear()
        txtNotes.Clear()
        defaultFormSetUp()
    End Sub
    ''' <summary>
    ''' Returns False after reporting the error so the Load handler stops before binding anything.
    ''' </summary>
    Private Function loadPlantIndex() As Boolean
        'Load the cache of Plant captions and plant id
        Try
            If Not consWarehouse Then
                If dtpltCache.Rows.Count = 0 Then
                    Dim res As IPlant = CType(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
                    ' Copy keeps a separate table in the cache rather than the instance returned
                    ' by the service.
                    dtpltCache = res.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
                End If
            End If

            ' The manager is tied to this table instance, so it has to be fetched again here
            ' whenever dtpltCache is replaced.
            bmbPlantIndex = Me.BindingContext(dtpltCache)
        Catch ex As Exception
            Dim Msg As String
            Msg = Me.Text + " , Error - unable to load Plant Index"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Shows "Row n of m" from the position: position 2 with 5 rows shows "Row 3 of 5", and an
    ''' empty table at position -1 shows "Row 0 of 0" before exiting. The customer label and its
    ''' caption are hidden first and shown again only for Consignment plants.
    ''' </summary>
    Private Sub indexBind()
        Dim plantIndex As Integer
        'bind all data
        txtPlantName.Text = ""
        Label2.Visible = False
        lblCustomerID.Visible = False
        plantIndex = bmbPlantIndex.Position
        lblRow.Text = "Row " & CStr(plantIndex + 1) & " of " & CStr(dtpltCache.Rows.Count)

        If plantIndex < 0 Then
            ' we have no data
            Exit Sub
        End If

        ' Cleared first so the combo starts blank before the new row's type is applied.
        cmbType.SelectedIndex = -1
        txtPlantName.Text = CStr(dtpltCache.Rows(plantIndex)("PlantName"))
        cmbType.SelectedItem = dtpltCache.Rows(plantIndex)("PlantType")

        lblCustomerID.Text = CStr(dtpltCache.Rows(plantIndex)("ConsignmentCustomer"))

        If (dtpltCache.Rows(plantIndex)("PlantType") = "Consignment") Then
            Label2.Visible = True
            lblCustomerID.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Moves one row back, then rebinds the header and reloads details for the new current row.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click

        bmbPlantIndex.Position -= 1
        'bind all data
        indexBind()
        loadpage()
        txtPlantName.Focus()
        txtPlantName.SelectionLength = 0


    End Sub
    ''' <summary>
    ''' Moves one row forward and refreshes the same way as the Previous button.
    ''' </summary>
    Private Sub cmdForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        bmbPlantIndex.Position += 1
        'bind all data
        indexBind()
        loadpage()
        txtPlantName.Focus()
        txtPlantName.SelectionLength = 0
    End Sub


    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        findValIndex()


    End Sub

    ''' <summary>
    ''' Enter runs the same search as the Find button; e.Handled is set for every key, not only
    ''' Enter.
    ''' </summary>
    Private Sub txtPlantName_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtPlantName.KeyDown
        'code so if return pressed is same as clicking find button
        If e.KeyCode = Keys.Enter Then
            findValIndex()
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Searches dtpltCache for the name-box text starting from the current position with option 0.
    ''' A result of -1 (no match) keeps the current row, so with position 4 and no match the form
    ''' stays on row 4 and simply rebinds it.
    ''' </summary>
    Private Sub findValIndex()
        Dim optSetting As Integer = 0
        Dim IndexValue As String
        Dim ival As Integer
        IndexValue = txtPlantName.Text
        ival = bmbPlantIndex.Position
        Dim found As Integer = IndexSearch.indexSearch(IndexValue, dtpltCache, ival, optSetting)
        If found = -1 Then found = ival
        bmbPlantIndex.Position = found

        indexBind()
        loadpage()
    End Sub


    ''' <summary>
    ''' Delete needs the permission check, the OK confirmation, a current row and UserType 2, in
    ''' that order; only then is the server called and the cached row removed.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeletePlant.Click
        Dim Delete As String
        Dim plantregister As Integer

        Cursor.Current = Cursors.WaitCursor
        If (Per.verifyPermission("BasicInvStIn") = False) Then Exit Sub

        Delete = MsgBox("Ok to delete Warehouse? Deleting a warehouse with stock locations in use may cause stock control errors", MsgBoxStyle.OkCancel, Me.Text)
        plantregister = bmbPlantIndex.Position
        ' The confirmation is asked before this check, so an empty list still shows the prompt and
        ' then exits.
        If plantregister < 0 Then Exit Sub

        If Delete = MsgBoxResult.Ok Then
            Try
                If My.Settings.UserType <> 2 Then
                    MsgBox("You do not have permission for this action", MsgBoxStyle.OkOnly, Me.Text)
                    Exit Sub
                End If

                'setup remote object
                Dim res As IPlant = CType(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
                res.Plantdelete(dtpltCache.Rows(plantregister)("PlantID"), My.Settings.UserID, m_UserS)

                ' Delete followed by AcceptChanges removes the row from the table outright,
                ' keeping table indices aligned with binding positions before indexBind reads the
                ' new position.
                dtpltCache.Rows(plantregister).Delete()
                dtpltCache.AcceptChanges()
                indexBind()
                loadPlantDetails()
                txtPlantName.Focus()

            Catch ex As Exception
                Dim Msg As String
                Msg = Me.Text + " , Error - unable to delete selected plant  "
                ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Fetches the details for the PlantID at the current position and shows PlantNotes from the
    ''' first returned row; any failure, including an empty result, is reported through
    ''' ErrorMsgWrite instead of being thrown.
    ''' </summary>
    Private Sub loadPlantDetails()
        Dim Plantregister As Integer

        Try
            Plantregister = bmbPlantIndex.Position
            If Plantregister < 0 Then Exit Sub

            'setup remote object
            dtPlantDetails.Clear()
            Dim res As IPlant = CType(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
            dtPlantDetails = res.loadPlantDetailsload(dtpltCache.Rows(Plantregister)("PlantID"), My.Settings.UserID, m_UserS).Copy

            txtNotes.Text = dtPlantDetails.Rows(0)("PlantNotes")

        Catch ex As Exception
            Dim Msg As String
            Msg = Me.Text + " , Error - unable to read details "
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' DialogResult works as a validity flag here: it is set to OK, each failed check sets None,
    ''' and the insert runs only if it is still OK. All checks run, so every failing field gets its
    ''' own ErrorProvider mark.
    ''' </summary>
    Private Sub cmdNewPlant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewPlant.Click
        Dim rowCrt As DataRow
        Dim NewplantId As Integer
        Dim plantTypeId As Integer

        If (Per.verifyPermission("PSU2") = False) Then Exit Sub

        DialogResult = Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(txtNewPlantName, "")
        ErrorProvider1.SetError(cmbNewPlantType, "")


        If txtNewPlantName.Text = "" Then
            ErrorProvider1.SetError(txtNewPlantName, "A Plant name must be entered.")
            DialogResult = Windows.Forms.DialogResult.None
        End If

        If cmbNewPlantType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbNewPlantType, "A type must be selected.")
            DialogResult = Windows.Forms.DialogResult.None
        End If

        ' Case-insensitive match against every cached name, so "north" is rejected when "North"
        ' exists.
        For i = 0 To dtpltCache.Rows.Count - 1
            'verify that the plant name proposed does not already exist.
            'comparestring = 0 then equal, 1 then the new value is greater, -1 then the new is less.
            'False, means that the ignorecase is set False. Different cases are then compared.
            ' True means that same characters of different cases are treated as the same.
            ' String.Compare("A", "a", True) equals 0
            If String.Compare(txtNewPlantName.Text, dtpltCache.Rows(i)("PlantName"), True) = 0 Then
                ErrorProvider1.SetError(txtNewPlantName, "Plant Name already exists")
                DialogResult = Windows.Forms.DialogResult.None
            End If
        Next
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            Try
                'setup remote object
                If cmbNewPlantType.SelectedIndex = 0 Then
                    plantTypeId = 1
                ElseIf cmbNewPlantType.SelectedIndex = 1 Then
                    plantTypeId = 2
                ElseIf cmbNewPlantType.SelectedIndex = 2 Then
                    plantTypeId = 3
                End If
                Dim res As IPlant = CType(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
                NewplantId = res.newPlantinsert(txtNewPlantName.Text, plantTypeId, My.Settings.UserID, m_UserS)
            Catch ex As Exception
                'Failed to commit Plant  changes to the database
                Dim Msg As String
                Msg = Me.Text + " , Error - unable to insert new Plant "
                ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End Try

            ' Create a new row in datatable
            rowCrt = dtpltCache.NewRow
            rowCrt("PlantID") = NewplantId
            rowCrt("PlantName") = txtNewPlantName.Text
            rowCrt("ParentPlantID") = 0
            rowCrt("ParentPlantName") = ""
            rowCrt("ConsignmentCustomer") = 0
            If cmbNewPlantType.SelectedIndex = 0 Then
                rowCrt("PlantType") = "Warehouse"
                rowCrt("PlantTypeID") = 1
            ElseIf cmbNewPlantType.SelectedIndex = 1 Then
                rowCrt("PlantType") = "Consignment"
                rowCrt("PlantTypeID") = 2
            ElseIf cmbNewPlantType.SelectedIndex = 2 Then
                rowCrt("PlantType") = "Process"
                rowCrt("PlantTypeID") = 3
            End If
            dtpltCache.Rows.Add(rowCrt)
            dtpltCache.AcceptChanges()
            'go to last plant (newly created)
            bmbPlantIndex.Position = (dtpltCache.Rows.Count - 1)
            indexBind()
            loadPlantDetails()
            defaultFormSetUp()
            DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

    ''' <summary>
    ''' Validates like cmdNewPlant, but the duplicate check skips the current row so saving an
    ''' unchanged name passes, and a duplicate shows a message box and exits at once.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim plantregister As Integer
        Dim i As Integer
        Dim plantTypeId As Integer

        If (Per.verifyPermission("PSU2") = False) Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        plantregister = bmbPlantIndex.Position
        If plantregister < 0 Then Exit Sub


        DialogResult = Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(cmbType, "")
        ErrorProvider1.SetError(txtPlantName.Control, "")


        If cmbType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbType, "A type must be selected.")
            DialogResult = Windows.Forms.DialogResult.None
        End If

        If txtPlantName.Text = "" Then
            ErrorProvider1.SetError(txtPlantName.Control, "A Plant name must be entered.")
            DialogResult = Windows.Forms.DialogResult.None
        End If

        For i = 0 To dtpltCache.Rows.Count - 1
            'verify that the plant name proposed does not already exist.
            'comparestring = 0 then equal, 1 then the new value is greater, -1 then the new is less.
            'False, means that the ignorecase is set False. Different cases are then compared.
            ' True means that same characters of different cases are treated as the same.
            ' String.Compare("A", "a", True) equals 0
            If i <> plantregister Then

                If String.Compare(txtPlantName.Text, dtpltCache.Rows(i)("PlantName"), True) = 0 Then
                    MessageBox.Show("Plant Name / Warehouse Name exists", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If

            End If
        Next
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If cmbType.SelectedIndex = 0 Then
                plantTypeId = 1
            ElseIf cmbType.SelectedIndex = 1 Then
                plantTypeId = 2
            ElseIf cmbType.SelectedIndex = 2 Then
                plantTypeId = 3
            End If

            Try
                'Setup remote object for update
                Dim res As IPlant = CType(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
                ' Only the name, type id and notes come from the form; the other arguments are
                ' fixed values.
                res.PlantDetailsupdate(dtpltCache.Rows(plantregister)("PlantID"), txtPlantName.Text, dtpltCache.Rows(plantregister)("PlantID"), "", plantTypeId, txtNotes.Text, "0.0", Now(), "0.0", Now(), 1, 0, My.Settings.UserID, m_UserS) 'Sends update values
                ' The cache is updated only after the server call returns, so a failed update
                ' leaves the cached row as it was.
                dtpltCache.Rows(plantregister)("PlantName") = txtPlantName.Text
                dtpltCache.Rows(plantregister)("PlantType") = cmbType.SelectedItem
                dtpltCache.Rows(plantregister)("PlantTypeid") = plantTypeId
                dtpltCache.AcceptChanges()
            Catch ex As Exception
                'failed to perform update
                Dim Msg As String
                Msg = Me.Text + " , Error  - unable to save "
                ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End Try
            defaultFormSetUp()
        End If
    End Sub


    ''' <summary>
    ''' Closing by any route saves the current position for the next load.
    ''' </summary>
    Private Sub frmPlantSetUp_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes Position under the current user's key, creating the parent and application keys when
    ''' they are missing; all errors are ignored so closing never fails here.
    ''' </summary>
    Private Sub saveIndexes()
        ' save the indexes
        Dim Rkey, RKeySSO As Microsoft.Win32.RegistryKey

        ' save the current DB indexes
        Try
            Rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BasicInvStIn", True)
            If Not (Rkey Is Nothing) Then
                Rkey.SetValue("Position", bmbPlantIndex.Position)
                Rkey.Close()
            Else
                'if Rkey is nothing then the registry record does not exist, so create it
                'gets Software key as writeable
                Dim RkeySoft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                'creates the application key
                RKeySSO = RkeySoft.CreateSubKey("Beltevex")
                'creates New subkey and sets value
                Rkey = RKeySSO.CreateSubKey("BasicInvStIn")
                Rkey.SetValue("Position", bmbPlantIndex.Position)
                Rkey.Close()
                RKeySSO.Close()
                RkeySoft.Close()

            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the tab strip reloads details only when the details tab is the one selected.
    ''' </summary>
    Private Sub TabControlPlantDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControlPlantDetails.Click
        loadpage()
    End Sub

    Private Sub loadpage()
        Cursor.Current = Cursors.WaitCursor
        ' Any other selected tab loads nothing.
        If Me.TabControlPlantDetails.SelectedTab.Name = "TabPagePlantDetails" Then
            'Plant information details
            loadPlantDetails()
        End If
    End Sub


    ''' <summary>
    ''' Marks the notes box once the text passes 1000 characters and clears the mark as soon as it
    ''' is back within the limit.
    ''' </summary>
    Private Sub txtNotes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotes.TextChanged
        ErrorProvider1.SetError(txtNotes, "")

        ' Any text of more than 1000 characters is marked.
        If txtNotes.Text.Length() > 1000 Then
            ErrorProvider1.SetError(txtNotes, "Plant notes cannot exceed 1000 characters")
        End If

    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shuts the whole application down through System.Windows.Application rather than closing only
    ''' this form.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        System.Windows.Application.Current.Shutdown()
    End Sub

    ''' <summary>
    ''' The help window is modeless and owned by this form, so it stays above this form and closes
    ''' with it.
    ''' </summary>
    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        Dim frmhelp As New frmHelpDLG
        frmhelp.Show()
        Me.AddOwnedForm(frmhelp)
    End Sub

    ''' <summary>
    ''' Opens the account selection dialog with the current user's credentials; on OK the chosen
    ''' AccountID is shown in the customer label.
    ''' </summary>
    Private Sub lblAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmSCA As New frmSelectCustGLAccountDialog
        Dim cusID As Integer

        frmSCA.UserID = m_UserID
        frmSCA.UserS = m_UserS
        frmSCA.ShowDialog()
        If frmSCA.DialogResult = Windows.Forms.DialogResult.OK Then

            cusID = frmSCA.AccountID
            lblCustomerID.Text = cusID.ToString
        End If
        DialogResult = Windows.Forms.DialogResult.None
    End Sub

    ''' <summary>
    ''' Sets OK before closing; the Closed handler then saves the position.
    ''' </summary>
    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
