Public Class frmAbout

    ''' <summary>
    ''' Title and version come from the assembly info at run time and replace the designer text. The
    ''' form is centred on the primary screen: width 480 on a 1920 screen gives Left 720.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About " + My.Application.Info.Title.ToString
        Me.Left = CInt((Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
        Me.Top = CInt((Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)
        Me.lblProductName.Text = "Product: " + My.Application.Info.Title.ToString
        Me.lblProductVersion.Text = "Version:  " + My.Application.Info.Version.ToString
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim url As String
        url = "http://" & Me.LinkLabel1.Text
        Me.LinkLabel1.LinkVisited = True
        Try
            Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start(url)
            If p IsNot Nothing Then p.Dispose()
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - unable to open link ", ex.Message, True)
        End Try
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
