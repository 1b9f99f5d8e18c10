' Shows which parent assemblies use one item, as fetched from a remote service, and lets the
' caller read back a chosen parent. The caller sets the four write-only properties before showing
' the form. Load centres the form, sets its title and fills ListAssy. Clicking an entry sets find
' and findItem and closes with OK, while the OK button closes with find left False.
Imports rem_gen

Public Class frmInvWhereUsed

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString() + "/SrvMgr"

    ' Define the frmInvWhereUsed Properties.

    Private m_ItemNumber As String
    Private m_UserS As String
    Private m_UserID As Integer
    Private m_LevelsID As Integer
    Public find As Boolean = False
    Public findItem As String

    Public WriteOnly Property ItemNumber() As String
        Set(ByVal Value As String)
            m_ItemNumber = Value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Public WriteOnly Property LevelsID() As Integer
        Set(ByVal Value As Integer)
            m_LevelsID = Value
        End Set
    End Property

    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    Private Sub frmInvWhereUsed_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Me.Text = "Where used for: " & m_ItemNumber

        loadAssignToAssembly()

    End Sub

    Private Sub loadAssignToAssembly()
        Try
            Dim dtParentItems As DataTable
            ' Activator.GetObject only creates a remoting proxy, so a bad URI or an unreachable
            ' server fails at the call below, inside this Try.
            Dim msIBOM As Ibom = CType(Activator.GetObject(GetType(Ibom), locationURI), Ibom)
            ListAssy.BeginUpdate()
            ListAssy.DisplayMember = "QtyItemNo"
            ListAssy.ValueMember = "ItemNumber"
            dtParentItems = msIBOM.loadParentItems(m_ItemNumber, m_LevelsID, m_UserID, m_UserS)
            ' The list is bound to a copy of the returned table, not to the table itself.
            ListAssy.DataSource = dtParentItems.Copy
            ListAssy.EndUpdate()
            ' Clearing the selection means the dialog opens with no parent chosen, so a parent
            ' must be clicked to pick one.
            ListAssy.ClearSelected()
        Catch Ex As Exception
            Dim msg As String = Me.Text & " , Error  - " & "unable to load where used. "
            ErrorMsgWrite.WriteMsg(msg, Ex.Message, True)
        End Try
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub ListAssy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListAssy.Click
        find = True
        ' Because ValueMember is ItemNumber, this is the parent's item number, not the QtyItemNo
        ' text shown.
        findItem = CStr(ListAssy.SelectedValue)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
