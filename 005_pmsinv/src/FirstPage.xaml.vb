Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO
Imports System
Imports System.Windows
Imports System.Windows.Media
Imports landetor
Imports rem_gen


Public Class FirstPage
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Holds the user row returned by verifyUser; vu, vp and btnLogin_Click all read row 0, so
    ''' login must fill it before any of them run.
    ''' </summary>
    Private dtUser As New DataTable
    ''' <summary>
    ''' Company details from loadDetails; firstTimeSet reads only row 0.
    ''' </summary>
    Private dtBse As New DataTable
    Private userS As String = ""
    Private baseName As String = ""
    Private toolTip1 As New System.Windows.Controls.ToolTip
    ''' <summary>
    ''' Database name seen by connectStat; btnLogin_Click compares it with a fresh server reply to
    ''' notice a switched database between loading the page and logging in.
    ''' </summary>
    Private currentDBName As String = ""

    ''' <summary>
    ''' connectStat runs before loadBse so the status line reflects the server check even if loading
    ''' company details then fails.
    ''' </summary>
    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        WindowTitle = "Login to " & My.Application.Info.ProductName
        toolTips()
        lblStatus.Text = "Getting database server connection.."
        Call connectStat()
        Call loadBse()
        txtUserName.Focus()
        txtUserName.SelectionLength = 0
    End Sub

    Private Sub toolTips()
        imgConnectIcon.ToolTip = "Client to Server connection setup"
        lblStatus.ToolTip = "Connection status"
        lblCompanyName.ToolTip = "Company database file: not connected"
        btnRefresh.ToolTip = "Refresh connection and login"
        btnCancel.ToolTip = "Exit application"
    End Sub
    ''' <summary>
    ''' Returns False only when applying the company row fails; a failed server call is logged but
    ''' still falls through to the empty-table branch.
    ''' </summary>
    Private Function loadBse() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Activator.GetObject only builds a remoting proxy; no network traffic happens until
            ' loadDetails is invoked, so connection errors surface on the next line.
            Dim b1 As IBse = CType(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
            dtBse.Clear()
            ' If loadDetails throws, dtBse has already been cleared, so the second block treats
            ' the server as having no company set up.
            dtBse = b1.loadDetails(0, userS).Copy
        Catch ex As Exception
            Dim sMsg As String = "Error - unable to get server database connection"
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try
        Try
            If dtBse.Rows.Count = 0 Then
                settingsClear()
                baseName = "None"
                lblCompanyName.Text = "Company:  No company has been setup "
                lblCompanyName.Foreground = Brushes.DarkRed
                ' With no company row, the login boxes are pre-filled with the default credentials
                ' from settings.
                txtUserName.Text = My.Settings.DefaultUserName
                txtPassword.Password = My.Settings.DefaultPassword
                txtUserName.ToolTip = "Default Username"
                txtPassword.ToolTip = "Default Password"
            Else
                txtUserName.ToolTip = "Enter Username"
                txtPassword.ToolTip = "Enter Password"

                ' firstTimeSet must run first because the next line reads AccountName, which it
                ' writes.
                Call firstTimeSet()
                baseName = My.Settings.AccountName
                lblCompanyName.Foreground = Brushes.DarkBlue
            End If
            Return True
        Catch ex As Exception

            Dim sMsg As String = "Error - unable to get company details"
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Asks the server for its version and database name and reports mismatches only in the status
    ''' label; it never blocks login itself.
    ''' </summary>
    Private Sub connectStat()
        lblStatus.Foreground = Brushes.DarkBlue
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim c1 As IUserMgt = CType(Activator.GetObject(GetType(rem_gen.IUserMgt), locationURI), rem_gen.IUserMgt)
            Dim dt As New DataTable
            dt = c1.Connect.Copy
            If dt.Rows.Count > 0 Then

                lblStatus.Text = "Connected  Server Version: " + dt.Rows(0).Item("VersionNo")

                ' Both an empty name and "Not found" are rewritten to one message, and that text
                ' is what gets stored in currentDBName.
                If dt.Rows(0).Item("dbName") = "" Or dt.Rows(0).Item("dbName") = "Not found" Then
                    lblStatus.Foreground = Brushes.Red
                    lblStatus.Text = lblStatus.Text + " - No database file found"
                    dt.Rows(0).Item("dbName") = "No database file found"
                End If
                lblCompanyName.ToolTip = "Company Database file: " + dt.Rows(0).Item("dbName")
                currentDBName = dt.Rows(0).Item("dbName")
                ' The server's major version is compared with the client's major plus minor, e.g.
                ' client 2.3 gives 5: server value 5 shows no warning, 4 shows "below", 6 shows
                ' "above".
                If dt.Rows(0).Item("VersionNoMajor") < My.Application.Info.Version.Major + My.Application.Info.Version.Minor Then
                    lblStatus.Foreground = Brushes.Red
                    lblStatus.Text = lblStatus.Text + " - Warning: Server Version below Client Version"

                ElseIf dt.Rows(0).Item("VersionNoMajor") > My.Application.Info.Version.Major + My.Application.Info.Version.Minor Then
                    lblStatus.Foreground = Brushes.Red
                    lblStatus.Text = lblStatus.Text + " - Warning: Server Version above Client Version"
                End If
            ElseIf dt.Rows.Count = 0 Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Server Version Not Determined"
                lblCompanyName.ToolTip = "Current Database file:  Not found"
            End If

        Catch ex As Exception

            ' Any failure, including a proxy that cannot reach the server, ends here and leaves
            ' currentDBName unchanged.
            lblStatus.Foreground = Brushes.Red
            lblStatus.Text = "Server Not Found"

            Dim sMsg As String = "Error - unable to get server data. Check for server version incompatability"
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Shared so it can reset company settings without a page instance; it only changes values in
    ''' memory and does not call Save.
    ''' </summary>
    Public Shared Sub settingsClear()
        My.Settings.CurrencySymbol = ""
        My.Settings.CurrencyID = 0
        My.Settings.AccountName = ""
        My.Settings.AccountID = 0
        My.Settings.RegNo = ""
        My.Settings.VatNo = ""
        ' The year start is set to the current time instead of being left blank.
        My.Settings.AccYrStart = Now
        My.Settings.ValMethod = ""

        My.Settings.SalesInvoiceText = ""
        My.Settings.SalesInvoiceText2 = ""
        My.Settings.PurchaseOrderText = ""
        My.Settings.PurchaseOrderText2 = ""
        My.Settings.QuotationText1 = ""
        My.Settings.MailServer = ""
        My.Settings.FirstNameLastName = ""
    End Sub

    ''' <summary>
    ''' Rebuilds the endpoint from current settings, empties both login boxes, then repeats the load
    ''' sequence; loadBse may refill the boxes with defaults or the last user name.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        locationURI = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
        txtUserName.Text = ""
        txtPassword.Password = ""
        lblStatus.Text = "Getting database server connection.."
        Call connectStat()
        Call loadBse()

    End Sub

    Private Sub Connect_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The connection is refreshed on whatever server address frmAdmin leaves in the settings.
        Dim con As New frmAdmin
        con.ShowDialog()
        con.Dispose()
        btnRefresh_Click(sender, e)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Windows.Application.Current.Shutdown()
    End Sub

    ''' <summary>
    ''' Login runs in order: local field checks, a server database check, fetching the user row,
    ''' checking the user exists, verifying the password hash, saving user settings, then opening
    ''' the home page.
    ''' </summary>
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If txtUserName.Text = "" Then
            MessageBox.Show("Enter a username.", "Login", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
            txtUserName.Focus()
            Exit Sub
        ElseIf txtPassword.Password = "" Then
            MessageBox.Show("Enter a password.", "Login", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
            txtPassword.Focus()
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        lblStatus.Foreground = Brushes.DarkBlue
        Try

            ' Any exception from purchase99.vp is ignored so the login continues regardless.
            purchase99.vp()
        Catch
        End Try
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim c1 As IUserMgt = CType(Activator.GetObject(GetType(rem_gen.IUserMgt), locationURI), rem_gen.IUserMgt)
            Dim dt As New DataTable
            dt = c1.Connect.Copy
            If dt.Rows.Count > 0 Then

                ' Login is refused only when a database name was recorded earlier and the server
                ' now reports a different one; an empty currentDBName skips the check. Because
                ' connectStat may store its replacement message, a server still returning an empty
                ' name also counts as changed.
                If currentDBName <> dt.Rows(0).Item("dbName") And currentDBName > "" Then
                    MessageBox.Show("Database file may have changed. Refresh and Login again", "Login", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    Exit Sub
                End If
            ElseIf dt.Rows.Count = 0 Then
                MessageBox.Show("Server Not Found", "Login", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                Exit Sub

            End If

        Catch ex As Exception
            Dim sMsg As String = Title + " , Error  - unable to check server database "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            lblStatus.Text = "Unable to check server database"
            Exit Sub
        End Try

        ' login fetches the user row; on a connection failure it has already reported the error.
        If login() = False Then
            Exit Sub
        End If
        lblStatus.Text = "Authenticating user .."
        Try
            ' vu fails when no row came back for the username.
            If vu() = False Then
                Exit Sub
            ElseIf vu() = True Then
                ' Using the default password only warns; login still continues.
                If txtPassword.Password = My.Settings.DefaultPassword Then
                    MessageBox.Show("Update user password recommended ", "Login", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK)
                End If
                ' vp checks the typed password against the stored hash; wrn reports a mismatch
                ' with the same message used for an unknown user, so the two cases look alike to
                ' the person logging in.
                If wrn(vp()) = False Then
                    Exit Sub
                End If
                ' Values from the user row are copied into settings and persisted by Save, so the
                ' next start pre-fills the user name through firstTimeSet.
                My.Settings.UserID = dtUser.Rows(0).Item("UserID")
                My.Settings.UserName = dtUser.Rows(0).Item("UserName")
                My.Settings.FirstNameLastName = dtUser.Rows(0).Item("FirstNameLastName")
                My.Settings.UserType = dtUser.Rows(0).Item("UserType")
                lblStatus.Text = "Last Login: " & dtUser.Rows(0).Item("LastLogin")
                My.Settings.Save()
            Else
                txtPassword.Password = ""
                txtUserName.Focus()
                txtUserName.SelectionLength = 0
                ErrorMsgWrite.WriteMsg("Login Error " & txtUserName.Text, "", True)
                lblStatus.Text = "Login Error"
                Exit Sub
            End If
        Catch ex As Exception
            Dim sMsg As String = Title + " , Error  - unable to get user details "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            dtUser.Clear()
            txtUserName.Focus()
            txtUserName.SelectionLength = 0
            lblStatus.Text = "Unable to get User details "
            Exit Sub
        End Try

        lblStatus.Text = "User authenticated"
        ' The database name confirmed at login is kept for the rest of the session.
        My.Settings.CurrentDB = currentDBName
        My.Settings.UserLastLogin = dtUser.Rows(0).Item("LastLogin")  'used to show on first screen last login date
        ' The home page opens in a new navigation window; this page is not closed here.
        Dim navWindow As New System.Windows.Navigation.NavigationWindow
        navWindow.Content = New HomePage

        navWindow.Show()
    End Sub
    ''' <summary>
    ''' Only the username and the machine and Windows identity are sent; the password never leaves
    ''' the client and is checked afterwards by vp against the returned U2 column.
    ''' </summary>
    Private Function login() As Boolean
        Try
            Dim u1 As ILogInVerifyUser = CType(Activator.GetObject(GetType(landetor.ILogInVerifyUser), locationURI), landetor.ILogInVerifyUser)
            dtUser.Clear()
            Dim u2 As New landetor.Login
            u2.UserName = txtUserName.Text
            u2.MachineName = Environment.MachineName
            u2.Application = My.Application.Info.ProductName
            u2.DomainName = Environment.UserDomainName
            u2.DomainUserName = Environment.UserName
            ' dtUser was cleared first, so if verifyUser throws, vu later sees zero rows rather
            ' than a previous user's data.
            dtUser = u1.verifyUser(u2).Copy
        Catch ex As Exception
            Dim sMsg As String = Title + " , Error  - unable to get connection.(2) "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            txtUserName.Focus()
            txtUserName.SelectionLength = 0
            lblStatus.Text = "Unable to get connection (2) "
            Return False
        End Try
        Return True
    End Function
    Private Function ky() As String
        Return txtPassword.Password
    End Function
    Private Function wrn(ByVal val As Boolean) As Boolean
        If val = False Then
            ErrorMsgWrite.WriteMsg("Incorrect Username or Password (case sensitive)", "", True)
            txtUserName.Focus()
            txtUserName.SelectionLength = 0
            lblStatus.Text = "Incorrect Username or Password"
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Requires at least one user row; a missing U2 column or a DBNull value throws, and
    ''' btnLogin_Click catches that.
    ''' </summary>
    Private Function vp() As Boolean
        Dim pWe As String = ""

        Dim uP As String = dtUser.Rows(0).Item("U2")
        ' The salt is the last 8 characters of the stored value, e.g. a 48-character U2 gives the
        ' characters at index 40 to 47; a value shorter than 8 makes Substring throw
        ' ArgumentOutOfRangeException.
        Dim salT As String = uP.Substring(uP.Length - 8)
        pWe = Auth.pwh(ky(), salT)    'generate the hash from the key and salt
        ' The whole stored string, salt tail included, must equal what Auth.pwh returns for the
        ' typed password and that salt.
        If pWe.Equals(uP) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Logs and shows the same text as a wrong password, so it does not reveal whether the username
    ''' exists.
    ''' </summary>
    Private Function vu() As Boolean
        If dtUser.Rows.Count = 0 Then
            ErrorMsgWrite.WriteMsg("Incorrect Username or Password (case sensitive)", "", True)
            txtUserName.Focus()
            txtUserName.SelectionLength = 0
            lblStatus.Text = "Incorrect Username or Password"
            Return False
        Else
            Return True
        End If
    End Function
    Private Function nameCp() As String
        Return My.Settings.AccountName
    End Function
    ''' <summary>
    ''' Copies the company row into settings; a DBNull in any string column fails the conversion and
    ''' lands in loadBse's catch, leaving the settings partly updated.
    ''' </summary>
    Private Sub firstTimeSet()
        My.Settings.CurrencySymbol = dtBse.Rows(0).Item("CurrencySymbol")
        My.Settings.AccountName = dtBse.Rows(0).Item("AccountName")
        My.Settings.CurrencyID = dtBse.Rows(0).Item("CurrencyID")
        My.Settings.AccountID = dtBse.Rows(0).Item("AccountID")
        My.Settings.RegNo = dtBse.Rows(0).Item("RegistrationNo")
        My.Settings.VatNo = dtBse.Rows(0).Item("VatNo")
        My.Settings.AccYrStart = dtBse.Rows(0).Item("AccountYearStart")
        My.Settings.ValMethod = dtBse.Rows(0).Item("ValMethod")

        My.Settings.SalesInvoiceText = dtBse.Rows(0).Item("SalesInvoiceText")
        My.Settings.SalesInvoiceText2 = dtBse.Rows(0).Item("SalesInvoiceText2")
        My.Settings.PurchaseOrderText = dtBse.Rows(0).Item("PurchaseOrderText")
        My.Settings.PurchaseOrderText2 = dtBse.Rows(0).Item("PurchaseOrderText2")
        My.Settings.QuotationText1 = dtBse.Rows(0).Item("QuotationText1")
        My.Settings.MailServer = dtBse.Rows(0).Item("MailServer")
        My.Settings.CatalogImagePath = dtBse.Rows(0).Item("CatalogImagePath")

        lblCompanyName.Text = "Company: " & nameCp()
        ' Pre-fills the last saved user name.
        txtUserName.Text = My.Settings.UserName
    End Sub


End Class
