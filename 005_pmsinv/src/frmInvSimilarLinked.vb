' Lets a user view and edit the list of items marked as similar to one item number. The caller
' sets ItemNumber, UserID and UserS and fills the public dtSimilar table before the form loads,
' and Load only binds that table to the list box. Adding goes through a selection dialog and a
' self and duplicate check, then a remote insertDelete call with flag 1, and only then is the new
' row placed at the top of the table. Removing sends flag 0 and then deletes the selected row.
' Both edits first check the "ASLI2" permission, and the table can be copied to the clipboard or
' to Excel.
Imports System.Web
Imports System.Data.SqlClient
Imports rem_gen

Partial Public Class frmInvSimilarLinked
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows need the columns Similar (the item number) and SimilarDesc (the display text). The list
    ''' box binds straight to this table, so list index and row index match.
    ''' </summary>
    Public dtSimilar As New DataTable
    Private m_ItemNumber As String
    Private m_UserS As String
    Private m_UserID As Integer

    Private Per As New Permissions

    Private locationURI As String

    Public Sub New()
        MyBase.New()
        locationURI = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' These are write-only inputs that must be set before the form is shown, because Load and the
    ''' edit handlers read the stored values.
    ''' </summary>
    Public WriteOnly Property ItemNumber() As String
        Set(ByVal Value As String)
            m_ItemNumber = Value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Private Sub frmCreateSimilarLinked_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Open form in centre of page
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        ' As with Left, the division yields a Double that is rounded to Integer on assignment,
        ' e.g. (1920 - 801) / 2 = 559.5 becomes 560.
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Try

            Me.lblSelectedItem.Text = "Associate Similar or Linked Items to Item No:  " & _
                                m_ItemNumber
            loadListBoxes()
        Catch myerror As Exception
            Dim strError As String = Me.Text & " , Error  - unable to load form. -  , "
            ErrorMsgWrite.WriteMsg(strError, myerror.Message, True)

        End Try

    End Sub
    Public Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            ' Uses m_UserID, so UserID must be set before this is called.
            Return Per.loadPermissions(Me.m_UserID, form_ID)
        Catch myerror As Exception


        End Try
    End Function
    Private Sub loadListBoxes()
        Try
            ' These member names must match dtSimilar's column names, so SelectedValue returns the
            ' item number that the remove handler sends.
            ListBoxSimilarItems.DisplayMember = "SimilarDesc"
            ListBoxSimilarItems.ValueMember = "Similar"
            Me.ListBoxSimilarItems.DataSource = Me.dtSimilar

        Catch myerror As Exception
            Dim strError As String = Me.Text & " , Error  - unable to load Item Similar Linked Details "
            ErrorMsgWrite.WriteMsg(strError, myerror.Message, True)
        End Try
    End Sub

    Private Sub cmdLoadItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub AssignDeAssign(ByVal ParentItem As String, ByVal Similar As String, ByVal Linked As String, ByVal SIMLINK As String, ByVal AssignDeAssign As Integer)
        Dim RemObject As IItemSimilarLinked
        Dim SimilarLinkedData As itemLinksdata

        ' Gets a proxy for the remote IItemSimilarLinked object at locationURI, and each call
        ' makes a new proxy.
        RemObject = Activator.GetObject( _
                    GetType(IItemSimilarLinked), locationURI)


        SimilarLinkedData = New itemLinksdata
        SimilarLinkedData.ItemNumber = m_ItemNumber
        SimilarLinkedData.LinkedItem = Linked
        SimilarLinkedData.SimilarItem = Similar
        SimilarLinkedData.SL = SIMLINK
        ' Both handlers pass 1 to add the link and 0 to remove it, with SL set to "SIM".
        SimilarLinkedData.intEntity = AssignDeAssign

        ' If this call throws, the exception reaches the caller's Catch before the local table is
        ' touched, so the list stays unchanged.
        RemObject.insertDelete(SimilarLinkedData, My.Settings.UserID, m_UserS)

    End Sub
    Private Sub cmdRemoveItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        'does user have correct permissions, return if not
        If Per.verifyPermission("ASLI2") = False Then
            Exit Sub
        End If

        ' SelectedIndex is -1 when nothing is selected, and then the handler does nothing.
        If ListBoxSimilarItems.SelectedIndex >= 0 Then
            Try
                AssignDeAssign(Me.m_ItemNumber, ListBoxSimilarItems.SelectedValue, "", "SIM", 0)

                Dim DelRowNo As Integer = Me.ListBoxSimilarItems.SelectedIndex
                ' Selecting the third entry deletes row 2, because the list shows the table's rows
                ' in order.
                Me.dtSimilar.Rows(DelRowNo).Delete()
                ' AcceptChanges removes the deleted row outright, so the bound list drops it.
                ' Later loops over Rows then never meet a row in Deleted state, whose values would
                ' throw when read.
                Me.dtSimilar.AcceptChanges()

            Catch myerror As Exception
                Dim strError As String = Me.Text & " , Error  - unable to delete Similar Item "
                ErrorMsgWrite.WriteMsg(strError, myerror.Message, True)
            End Try
        End If

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Close()
    End Sub


    Private Sub cmdSelectNewItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        Using myform As New frmSelectItemIndexOEDialog

        myform.UserID = m_UserID
        myform.UserS = m_UserS
        myform.ShowDialog()
        If myform.DialogResult = Windows.Forms.DialogResult.OK Then


            If myform.cancel = True Then
                Exit Sub
            End If

            Dim strItemLoad As String = myform.ItemNo
            Dim strItemDesc As String = myform.ItemDesc

            Dim i As Integer

            'does user have correct permissions, return if not
            If Per.verifyPermission("ASLI2") = False Then
                Exit Sub
            End If


            ' An empty item number from the dialog means nothing was picked.
            If strItemLoad = "" Then
                Exit Sub
            End If

            If strItemLoad = m_ItemNumber Then
                Dim result As DialogResult

                result = MessageBox.Show( _
                "The Selected Item Number cannot be associated to its self", _
                "Input Error", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
                Exit Sub
            Else
                Try

                    ' Compares the pick against every existing Similar value, so the same item is
                    ' never linked twice.
                    For i = 0 To Me.dtSimilar.Rows.Count - 1

                        If strItemLoad = dtSimilar.Rows(i).Item("Similar") Then

                            MsgBox("Item Loaded")
                            Exit Sub
                        End If
                    Next

                    ' The remote insert runs before the local row is added, so a failed call
                    ' leaves the list unchanged.
                    AssignDeAssign(Me.m_ItemNumber, strItemLoad, "", "SIM", 1)
                    Dim drow As DataRow = dtSimilar.NewRow
                    drow("SimilarDesc") = (strItemLoad & ": " & strItemDesc)
                    drow("Similar") = (strItemLoad)
                    ' Inserting at index 0 puts the new item at the top, e.g. item A1 described as
                    ' Bolt shows as "A1: Bolt". The next line then selects it.
                    dtSimilar.Rows.InsertAt(drow, 0)
                    Me.dtSimilar.AcceptChanges()

                    Me.ListBoxSimilarItems.SelectedIndex = 0
                Catch myerror As Exception
                    Dim strError As String = Me.Text & " , Error  - unable to insert Similar Item "
                    ErrorMsgWrite.WriteMsg(strError, myerror.Message, True)
                End Try

            End If

        End If
        End Using

    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Setting DialogResult lets a caller that used ShowDialog see OK.
        Me.DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim copyToClip As New pmsPrintFunctions.CopyToClipBoard
        Dim data As Object

        data = copyToClip.CopyToClipBoard(dtSimilar)
        Clipboard.SetDataObject(data, True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim copyToExcel As New pmsPrintFunctions.ExcelPrintData

        ' Exports every row of dtSimilar, not only the selected one.
        copyToExcel.CopyToExcel(dtSimilar, "")

    End Sub

End Class
