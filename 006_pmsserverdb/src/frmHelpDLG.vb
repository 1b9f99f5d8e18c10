' Implements a help window around an embedded web browser, with an address combo box that doubles
' as a saved navigation history. On load, the history file in the application directory fills the
' combo box, or the configured manual address is used if the file yields nothing, and the first
' entry is opened. Each completed navigation moves its address to the top of the list, and the
' list is written back to the file when the form closes. The comboEnter flag stops list changes
' made in code from being treated as a user choice that triggers navigation.
Imports System.Windows.Forms
Imports System.Configuration
Public Class frmHelpDLG

    ''' <summary>
    ''' 0 while code is changing the combo box and 1 once user selections should navigate; it starts
    ''' at 0, so selecting an entry during load does not navigate.
    ''' </summary>
    Private comboEnter As Integer

    Private Sub frmHelpDLG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sizes the form to 93% of the primary screen width and centres it; on a 1920-pixel screen
        ' the width is 1786 and Left is 67.
        Me.Width = CInt(Windows.Forms.Screen.PrimaryScreen.Bounds.Width * 0.93)
        Me.Left = CInt((Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
        Me.Top = CInt((Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)

        loadAddressHistory()

        Try
            ' Falls back to the manualURL setting only when no history was loaded; a missing key
            ' adds Nothing, which the item collection rejects with an exception, so the message is
            ' shown and no page is opened.
            If ToolStripComboBoxAddress.Items.Count = 0 Then
                ToolStripComboBoxAddress.Items.Add(ConfigurationManager.AppSettings("manualURL"))
            End If
        Catch
            MsgBox("No Manual URL found", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End Try

        If ToolStripComboBoxAddress.Items.Count > 0 Then
            ToolStripComboBoxAddress.SelectedIndex = 0
        End If

        ' Navigates explicitly because comboEnter is still 0, so the selection above did not
        ' trigger navigation.
        Navigate(ToolStripComboBoxAddress.Text)
        comboEnter = 1
    End Sub

    ''' <summary>
    ''' Adds each line of the history file as a combo entry and returns False after logging any read
    ''' error; the load handler ignores the result.
    ''' </summary>
    Private Function loadAddressHistory() As Boolean
        Dim line As String

        Try
            ' The True argument lets the reader detect the file's encoding from a byte order mark.
            Dim historyFile As New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\oblelio_hlp99.txt", True)
            ToolStripComboBoxAddress.BeginUpdate()
            Do While historyFile.Peek <> -1
                line = historyFile.ReadLine()
                ToolStripComboBoxAddress.Items.Add(line)
            Loop
            ToolStripComboBoxAddress.EndUpdate()
            historyFile.Close()

        Catch e As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - Unable to read saved values ", e.Message, False)
            Return (False)
        End Try
        Return True
    End Function

    Private Sub ToolStripLabelBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLabelBack.Click
        ' Go to the previous page.
        WebBrowser1.GoBack()
    End Sub

    Private Sub ToolStripLabelForward_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLabelForward.Click
        ' Go to the next page.
        WebBrowser1.GoForward()
    End Sub

    Private Sub ToolStripLabelHome_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLabelHome.Click
        Try
            Navigate(ConfigurationManager.AppSettings("homeURL"))
        Catch

        End Try
    End Sub

    Private Sub ToolStripLabelStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLabelStop.Click
        WebBrowser1.Stop()
    End Sub

    Private Sub ToolStripLabelRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripLabelRefresh.Click
        WebBrowser1.Refresh()
    End Sub

    Private Sub Navigate(ByVal address As [String])
        If [String].IsNullOrEmpty(address) Then
            Return

        End If
        If address.Equals("about:blank") Then
            Return
        End If
        If Not address.StartsWith("http://") And Not address.StartsWith("https://") Then
            address = "http://" & address
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            WebBrowser1.Navigate(New Uri(address))
        Catch ex As System.UriFormatException
            Return
        End Try
    End Sub

    Private Sub webbrowser1_Navigated(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser1.Navigated
        Try
            ' Blocks the selection handler while the list is rebuilt, so setting SelectedIndex
            ' below does not start the same navigation again.
            comboEnter = 0
            Dim i As Integer
            Dim url As String = WebBrowser1.Url.ToString

            ToolStripComboBoxAddress.BeginUpdate()
            ToolStripComboBoxAddress.Items.Insert(0, url)
            ' Caps the history at 50 entries by dropping the oldest one after the insert.
            If ToolStripComboBoxAddress.Items.Count > 50 Then
                ToolStripComboBoxAddress.Items.RemoveAt(ToolStripComboBoxAddress.Items.Count - 1)
            End If

            ' Walks backwards so removals do not shift entries still to be checked, and skips
            ' index 0 to keep the new entry; for example [a,b,c] after visiting b becomes
            ' [b,a,b,c] and then [b,a,c].
            For i = ToolStripComboBoxAddress.Items.Count - 1 To 0 Step -1
                If ToolStripComboBoxAddress.Items.Item(i) = url And i > 0 Then
                    ToolStripComboBoxAddress.Items.RemoveAt(i)
                End If
            Next
            ToolStripComboBoxAddress.EndUpdate()

            If ToolStripComboBoxAddress.Items.Count > 0 Then
                ToolStripComboBoxAddress.SelectedIndex = 0
            End If

            Me.ToolStripStatusLabelStatus.Text = WebBrowser1.StatusText
            comboEnter = 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub webbrowser1_Navigating(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        Try
            Me.ToolStripStatusLabelStatus.Text = WebBrowser1.StatusText
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        WebBrowser1.ShowSaveAsDialog()
    End Sub

    Private Sub PageSetupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageSetupToolStripMenuItem.Click
        WebBrowser1.ShowPageSetupDialog()
    End Sub

    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        WebBrowser1.Print()
    End Sub

    Private Sub PrintPreviewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintPreviewToolStripMenuItem.Click
        WebBrowser1.ShowPrintPreviewDialog()

    End Sub

    Private Sub PropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesToolStripMenuItem.Click
        WebBrowser1.ShowPropertiesDialog()
    End Sub

    Private Sub webbrowser1CanGoBackChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser1.CanGoBackChanged
        Me.ToolStripLabelBack.Enabled = WebBrowser1.CanGoBack
    End Sub

    Private Sub webbrowser1CanGoForwardChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser1.CanGoForwardChanged
        Me.ToolStripLabelForward.Enabled = WebBrowser1.CanGoForward
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()

    End Sub

    Private Sub frmHelpDLG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' The history is saved from the combo box, which is still available after the browser is
        ' disposed.
        WebBrowser1.Dispose()
        saveAddressHistory()
    End Sub

    Private Sub saveAddressHistory()
        Try
            ' False overwrites the file, so it always holds exactly the current list, one address
            ' per line; write errors are ignored.
            Dim historyFile As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\oblelio_hlp99.txt", False)
            Dim strLine As String

            For Each strLine In ToolStripComboBoxAddress.Items
                historyFile.WriteLine(strLine)
            Next

            historyFile.Close()
        Catch e As Exception
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Shuts down the whole application through the WPF application object rather than closing
        ' only this form.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub ToolStripComboBoxAddress_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripComboBoxAddress.SelectedIndexChanged
        Dim sFile As String
        ' Selections made in code while comboEnter is 0 are ignored, so only user choices
        ' navigate.
        If comboEnter = 0 Then
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        sFile = CStr(ToolStripComboBoxAddress.SelectedItem)
        Navigate(sFile)
    End Sub

    Private Sub frmHelpDLG_ReSize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the browser 105 pixels shorter than the form whenever the form is resized.
        WebBrowser1.Height = Me.Height - 105
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' Clears the history and immediately overwrites the file with the empty list, with
        ' navigation suppressed while the items are removed.
        comboEnter = 0
        ToolStripComboBoxAddress.Items.Clear()
        saveAddressHistory()
        comboEnter = 1
    End Sub

    Private Sub ToolStripLabelGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabelGet.Click
        ' Navigates to whatever text is in the combo box, including an address typed but not
        ' chosen from the list.
        Navigate(ToolStripComboBoxAddress.Text)
    End Sub

    Private Sub ToolStripButtonCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonCheck.Click
        Me.Close()
    End Sub

    Private Sub PrintToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripButton.Click
        WebBrowser1.ShowPrintPreviewDialog()
    End Sub
End Class
