' A page that, once loaded, shows the user and company in its status bar, binds two tables of
' ledger posting data from a remoting service to two list views, and shows the account's logo from
' the same service. Both service calls build a proxy from locationURI and pass the settings user
' ID with m_UserS, so UserS must be set before Loaded or Nothing is sent. Picking a row in lv1
' stores its AccountID in the current user's registry. Menu and button handlers open help, admin
' or about windows, or shut the application down.
Imports System
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports rem_gen




Partial Public Class acc_gl_main_post_page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"

    ''' <summary>
    ''' Only written through UserS; sent with the user ID on every service call.
    ''' </summary>
    Dim m_UserS As String
    Dim lf As Integer
    
    WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Each step catches its own exceptions, so a failed ledger load still lets the logo load, and
    ''' the status bar is filled first from local settings alone.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        trialBalSheetLedgerPost()
        loadLogo()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()

    End Sub
    Private Sub getHelpFile()
        Try
            ' GetNavigationService returns Nothing when the page has no navigation host; the
            ' Navigate call then throws and the error is reported below.
            Dim xx As NavigationService = NavigationService.GetNavigationService(Me)
            xx.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim errTitle As String = Me.Title + " , Error  - unable to load help file"
            ErrorMsgWrite.WriteMsg(errTitle, ex.Message, True)
        End Try
    End Sub
    
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) 

        Try
            ' Ends the whole application, not just this page.
            System.Windows.Application.Current.Shutdown()

        Catch ex As Exception
            Dim errTitle2 As String = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(errTitle2, ex.Message, True)
        End Try

    End Sub
    Private Sub loadLogo()
        Try

            ' GetObject only creates a proxy; nothing is sent to the server until loadLogo is
            ' called on it.
            Dim MyIBse As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), rem_gen.IBse)
            Dim item_Image As New rem_gen.itemImageData
            item_Image.intEntity = My.Settings.AccountID
            Dim dt = New DataTable
            ' Copy gives a local table that does not depend on the one the service returned.
            dt = MyIBse.loadLogo(item_Image, My.Settings.UserID, m_UserS).Copy
            If dt.Rows.Count > 0 Then

                ' A null Logo cell falls back to the same default image as an empty result.
                If Not IsDBNull(dt.Rows(0).Item("Logo")) Then
                    Dim mybytes As Byte() = CType(dt.Rows(0).Item("Logo"), Byte())
                    Dim stream As New MemoryStream
                    stream.Write(mybytes, 0, mybytes.Length)
                    stream.Position = 0
                    ' A GDI+ bitmap read from a stream needs that stream open for its whole life;
                    ' copying it into a new Bitmap lets the stream be closed.
                    Dim logoBitmap As System.Drawing.Bitmap
                    Using sourceBitmap As New System.Drawing.Bitmap(stream)
                        logoBitmap = New System.Drawing.Bitmap(sourceBitmap)
                    End Using
                    stream.Close()
                    ' CenterImage shows the logo at its own size without scaling.
                    wfLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
                    wfLogo.Image = logoBitmap
                Else

                    wfLogo.ImageLocation = My.Application.Info.DirectoryPath + "\images\default_logo_image.jpg"

                End If

                
            Else
                wfLogo.ImageLocation = My.Application.Info.DirectoryPath + "\images\default_logo_image.jpg"
            End If

        Catch ex As Exception
            Dim errTitle As String = Me.Title + "  Error - unable to load logo   "
            ErrorMsgWrite.WriteMsg(errTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The dialog result is not used; the form is disposed once it closes.
        Dim inst As New frmAdmin()
        If (inst.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
        End If
        inst.Dispose()

    End Sub
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xx As New frmAbout()
        ' Modeless, so each click opens another About window.
        xx.Show()
    End Sub
    Private Sub statBarSettings()
        Try
            Me.lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            Me.lblStatusUser.Text = "   User: " + My.Settings.UserName + " - " + UserRole.Name(My.Settings.UserType)
            Me.lblStatusUser.ToolTip = "Last Login: " + My.Settings.UserLastLogin.ToString

            ' VB string comparison treats Nothing as "", so a non-empty name takes this branch and
            ' an empty or missing one takes the red branch.
            If My.Settings.AccountName > "" Then
                Me.lblStatus.Text = "Company: " + My.Settings.AccountName
                Me.lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                Me.lblStatus.Foreground = System.Windows.Media.Brushes.Red
                Me.lblStatus.Text = "Company: No Company has been defined"
                Me.lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            End If

        Catch ex As Exception
            Dim errTitle As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(errTitle, ex.Message, True)
        End Try

    End Sub

    Private Sub trialBalSheetLedgerPost()
        Try

            Dim accountsRpt As Iaccounts_rpt = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)
            Dim dsJr As New DataSet

            ' Table 0 is bound to lvJr and table 1 to lv1; a result with fewer than two tables
            ' throws and is reported below.
            dsJr = accountsRpt.trialBalSheetLedgerPost1(My.Settings.UserID, m_UserS).Copy

            ' Clearing DataContext first drops the old binding before Items is cleared and the new
            ' table attached.
            Me.lvJr.DataContext = Nothing
            Me.lvJr.Items.Clear()
            Me.lvJr.DataContext = dsJr.Tables(0)
            Me.lv1.DataContext = Nothing
            Me.lv1.Items.Clear()
            Me.lv1.DataContext = dsJr.Tables(1)
            ' Makes SelectedValue the AccountID column of the selected row, which
            ' lv1_SelectionChanged saves.
            Me.lv1.SelectedValuePath = "AccountID"


        Catch ex As Exception
            Dim errTitle As String = Me.Title + " ,  Error - unable to load summary total data"
            ErrorMsgWrite.WriteMsg(errTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub lv1_SelectionChanged(ByVal Sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' SelectedIndex is -1 when the selection is cleared, so nothing is saved then.
        If lv1.SelectedIndex >= 0 Then
            saveIndexes(lv1.SelectedValue)
        End If
        ' Marks the event handled so it stops bubbling to parent elements.
        e.Handled = True

    End Sub
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

    End Sub
    ''' <summary>
    ''' Writes AccountID as bankaccountID under the current user's key, creating the key path if
    ''' needed; registry errors are dropped with no message.
    ''' </summary>
    Private Sub saveIndexes(ByVal AccountID As Int32)
        Try
            Dim regKey As Microsoft.Win32.RegistryKey

            ' With writable True this returns Nothing when the key does not exist, which selects
            ' the create branch.
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)

            'check if bcj key exists
            If Not (regKey Is Nothing) Then
                'if exists, write to regist

                regKey.SetValue("bankaccountID", AccountID)
                regKey.Close()

            Else
                'if not exists, write to regist

                Dim myKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim mySubKey As Microsoft.Win32.RegistryKey
                Dim mySubKey2 As Microsoft.Win32.RegistryKey

                ' CreateSubKey also opens a key that already exists, so this works when only the
                ' parent key is present.
                mySubKey = myKey.CreateSubKey("Beltevex")
                mySubKey2 = mySubKey.CreateSubKey("BCJ")
                mySubKey2.SetValue("bankaccountID", AccountID)
                mySubKey2.Close()
                mySubKey.Close()
                myKey.Close()
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
