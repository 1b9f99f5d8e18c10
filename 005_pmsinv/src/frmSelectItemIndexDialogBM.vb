''' <summary>
''' Bill-of-materials item picker: pages through the items that may be added as a child of
''' ParentChildItem at LevelsID, through Ibom.loadChildIndex (the server leaves the parent out). Callers set ParentChildItem,
''' ParentChildIndex (False: the child index), LevelsID, UserID and UserS, then read ItemNo,
''' ItemDesc and ProcessID. As in frmSelectItemIndexOEDialog, Cancel also returns
''' DialogResult.OK, so callers test the cancel flag.
''' </summary>
Public Class frmSelectItemIndexDialogBM

    ''' <summary>
    ''' One page of index rows, read by bmbIndex.Position; bmbIndex is fetched again from
    ''' BindingContext whenever dtIndex is replaced.
    ''' </summary>
    Public dtIndex As New DataTable
    Public ParentChildItem As String = ""
    Public ParentChildIndex As Boolean
    Public LevelsID As Integer
    Public ItemNo As String
    Public ItemDesc As String
    Public ProcessID As String
    Public cancel As Boolean = False
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Private m_UserID As Integer
    Private m_UserS As String
    Private bmbIndex As BindingManagerBase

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

    Private Sub frmSelectItemIndexDialogBM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2
        lblParent.Text = "Child item for: " & ParentChildItem
        bmbIndex = Me.BindingContext(dtIndex)
        If dtIndex.Rows.Count = 0 Then
            getNext(1)
        End If
        indexBindings()
        toolTips()
    End Sub

    Private Sub toolTips()
        Dim toolTip1 As New ToolTip()
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(cmdPrevious, "Previous")
        toolTip1.SetToolTip(cmdNext, "Next")
        toolTip1.SetToolTip(cmdFind, "Find")
        toolTip1.SetToolTip(cmdOK, "OK")
        toolTip1.SetToolTip(cmdCancel, "Cancel")
    End Sub

    ''' <summary>
    ''' Column 0 searches on the item number, 1 on the description; the radio picks it.
    ''' </summary>
    Private Function selectedColumn() As Integer
        If RadioDesc.Checked Then Return 1
        Return 0
    End Function

    Private Function searchText() As String
        If RadioDesc.Checked Then Return txtItemDesc.Text
        Return cmbItemNo.Text
    End Function

    Private Sub indexBindings()
        Dim li_pos As Integer = bmbIndex.Position
        If li_pos < 0 Then
            lblRecords.Text = "No items"
            Exit Sub
        End If
        cmbItemNo.Text = dtIndex.Rows(li_pos)("ItemNumber").ToString
        txtItemDesc.Text = dtIndex.Rows(li_pos)("ItemDesc").ToString
        lblRecords.Text = "Item " & (li_pos + 1).ToString & " of " & dtIndex.Rows.Count.ToString
    End Sub

    ''' <summary>
    ''' Search 1 finds the first items from the typed text; an empty result leaves the page as it
    ''' was.
    ''' </summary>
    Private Sub findItem()
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim IBm As rem_gen.Ibom = CType(Activator.GetObject(GetType(rem_gen.Ibom), locationURI), rem_gen.Ibom)
            Dim dtRecord As DataTable = IBm.loadChildIndex(ParentChildItem, searchText(), LevelsID, 1, selectedColumn(), 1, m_UserID, m_UserS).Copy
            If dtRecord.Rows.Count > 0 Then
                dtIndex = dtRecord
                bmbIndex = Me.BindingContext(dtIndex)
                bmbIndex.Position = 0
                indexBindings()
            Else
                MessageBox.Show("Item not found.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - Unable to find the item "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Search 0 steps a page from the current text: dir 1 forwards (first row current), dir 0
    ''' backwards (last row current).
    ''' </summary>
    Private Sub getNext(ByVal dir As Integer)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim IBm As rem_gen.Ibom = CType(Activator.GetObject(GetType(rem_gen.Ibom), locationURI), rem_gen.Ibom)
            Dim findResults As DataTable = IBm.loadChildIndex(ParentChildItem, searchText(), LevelsID, dir, selectedColumn(), 0, m_UserID, m_UserS).Copy
            If findResults.Rows.Count > 0 Then
                dtIndex = findResults
                bmbIndex = Me.BindingContext(dtIndex)
                If dir = 1 Then
                    bmbIndex.Position = 0
                Else
                    bmbIndex.Position = bmbIndex.Count - 1
                End If
            End If
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - Unable to load the child item index "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
        End Try
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        ' At the first row Previous asks for the preceding page; at the last row Next asks for the
        ' following one.
        If bmbIndex.Position <= 0 Then
            getNext(0)
        Else
            bmbIndex.Position -= 1
        End If
        indexBindings()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        If bmbIndex.Position = bmbIndex.Count - 1 Then
            getNext(1)
        Else
            bmbIndex.Position += 1
        End If
        indexBindings()
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        findItem()
    End Sub

    Private Sub cmbItemNo_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbItemNo.KeyDown, txtItemDesc.KeyDown
        If e.KeyCode = Keys.Enter Then findItem()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        cancel = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim li_pos As Integer = bmbIndex.Position
        If li_pos < 0 Then
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ItemNo = dtIndex.Rows(li_pos)("ItemNumber")
        ItemDesc = dtIndex.Rows(li_pos)("ItemDesc")
        ProcessID = dtIndex.Rows(li_pos)("ProcessID").ToString
        Me.Close()
    End Sub

End Class
