' A WPF dialog that fetches one item's storage locations from a remote inventory service and lets
' the user pick one. Callers set UserS and m_ItemNumber before showing it. On load, the returned
' table is bound to lv1. Selecting a row stores its Location and PlantName in returnLoc and
' returnWarehouse and closes the dialog with True.
Imports System.Data
Imports rem_gen

Partial Public Class inv_find_location_win_dlg

    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Public returnLoc As String = "No location"
    Public returnItem As String = ""
    Public returnWarehouse As String = "n.a."
    Public m_ItemNumber As String

    Private dtLoc As New DataTable
    Public Sub New()
        InitializeComponent()
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        lblItem.Text = "Item: " & m_ItemNumber
        loadLocs()

    End Sub

    Private Sub loadLocs()
        Try
            Dim app As IInventoryForm
            Dim returnBool As Integer
            app = Activator.GetObject(GetType(IInventoryForm), locationURI)

            returnBool = 1
            Dim b As New System.Windows.Data.Binding

            ' The table is kept so the selection handler can read rows by list index, which
            ' assumes the view shows rows in table order.
            dtLoc = app.loadLocations(My.Settings.UserID, m_UserS, m_ItemNumber, 1, 0, 0, 0).Copy

            lv1.DataContext = dtLoc
            ' A Binding with no path binds ItemsSource to the DataContext itself, which is the
            ' whole table.
            lv1.SetBinding(System.Windows.Controls.ListView.ItemsSourceProperty, b)

            lblCaptionText.Text = "Locations :" & lv1.Items.Count.ToString

        Catch ex As Exception
            Dim strMsg As String = Title + " , Error  - unable to load locations  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub lv1_SelectionChanged(ByVal Sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        If lv1.SelectedIndex >= 0 Then
            returnLoc = dtLoc.Rows(lv1.SelectedIndex).Item("Location")
            returnWarehouse = dtLoc.Rows(lv1.SelectedIndex).Item("PlantName")
        End If
        Me.DialogResult = True
        e.Handled = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = False
    End Sub

End Class
