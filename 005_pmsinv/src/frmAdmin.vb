' Edits the server connection settings: Load fills the fields from My.Settings, OK or the Close
' menu item writes them back and closes, and Cancel closes without writing.
Imports System.Net.Sockets
Public Class frmAdmin
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        ' This is the same save as cmdOK_Click, so both handlers must be changed together if a
        ' setting is added.
        My.Settings.ConnectServer = txtIP.Text
        My.Settings.ConnectPort = txtPort.Text
        My.Settings.ConnectProtocol = cmbProtocol.SelectedItem
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub frmAdmin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Centers the form on the users screen
        Me.Left = (Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        ' Selecting the first protocol gives the combo box a default choice before the stored
        ' protocol is applied.
        Me.cmbProtocol.SelectedIndex = 0
        Me.cmbProtocol.SelectedItem = My.Settings.ConnectProtocol
        Me.txtIP.Text = My.Settings.ConnectServer
        Me.txtPort.Text = My.Settings.ConnectPort

        toolTips()
    End Sub

    Private Sub toolTips()
        ' Tips appear half a second after hovering and stay for five seconds, and each call
        ' creates a new ToolTip, so Load runs this once.
        Dim ToolTip_Organization As New ToolTip
        ToolTip_Organization.ShowAlways = True
        ToolTip_Organization.AutoPopDelay = 5000
        ToolTip_Organization.InitialDelay = 500

        ToolTip_Organization.SetToolTip(Label3, "Select channel: HTTP or TCP")
        ToolTip_Organization.SetToolTip(Label2, "Enter internal IP address for HTTP / server name for TCP")
        ToolTip_Organization.SetToolTip(Label1, "Enter server port no ")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        My.Settings.ConnectServer = txtIP.Text
        My.Settings.ConnectPort = txtPort.Text
        My.Settings.ConnectProtocol = cmbProtocol.SelectedItem
        Me.Close()
    End Sub

    ''' <summary>
    ''' My.Settings is left untouched, so any edits in the fields are discarded.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
