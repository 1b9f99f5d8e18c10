''' <summary>
''' About box that centres itself on the primary screen and fills its labels from the application's
''' assembly information when loaded. Clicking the link opens the linked address as a URL, and a
''' failure to open it is reported through ErrorMsgWrite rather than thrown.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Half the spare width and height on the primary screen puts the form in the centre.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2

        Me.Text = "About " + My.Application.Info.Title
        Me.lblProductName.Text = "Product: " + My.Application.Info.Title
        Me.lblProductVersion.Text = "Version: " + My.Application.Info.Version.ToString
        Me.lblCopyRight.Text = My.Application.Info.Copyright + " " + _
                               My.Application.Info.CompanyName

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        Cursor.Current = Cursors.WaitCursor

        Dim url As String
        url = "http://" + LinkLabel1.Text

        LinkLabel1.LinkVisited = True

        Try
            Dim p As Process = System.Diagnostics.Process.Start(url)
            ' Process.Start can return Nothing when the URL is handed to an already running
            ' process, so the result is checked before disposing.
            If p IsNot Nothing Then p.Dispose()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - unable to open " & url, ex.Message, True)
        End Try


    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
