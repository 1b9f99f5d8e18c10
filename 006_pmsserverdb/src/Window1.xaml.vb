' Runs a WPF window for a server that publishes a database manager over .NET remoting and lets the
' operator choose which SQL Server database it serves and back that database up. On load, database
' entries come from dbNames.txt beside the executable, the last chosen index is restored from the
' current user's registry, and loadDB runs. loadDB resets the labels, reads backup settings
' through getbackupSettings, checks the database through SMO in verifyDBName, and then reads
' company details in loadDetails. The chosen database and its connection string are kept in the
' settings currentDB and currentDBStr, which backupDatabase later reads. The backup folder and
' overwrite flag are held in fields filled from the registry, and the combo index is written back
' when the window unloads.
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports System.Data
Imports System.Runtime.Remoting
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Window1

    ''' <summary>
    ''' Filled by loadDetails; only the AccountName of its first row is shown.
    ''' </summary>
    Dim dtBse As New DataTable
    ''' <summary>
    ''' Set in Page_Loaded before the first loadDB, because the mdf paths, tooltips and backup names
    ''' are all built from it; it is also handed to frmBackup and frmUpdateDB.
    ''' </summary>
    Dim currentPath As String       ' application path
    Dim toolTip1 As New ToolTip()
    ''' <summary>
    ''' Backup folder read from the registry; while it is not an existing directory, backupDatabase
    ''' refuses to run.
    ''' </summary>
    Dim filepathbk As String = ""
    ''' <summary>
    ''' True writes one fixed-name .Bak per database; False writes a new time-stamped file each
    ''' time.
    ''' </summary>
    Dim chkOverWriteFile As Boolean = False
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        'get screen size
        Dim workAreaHeight As Double = SystemParameters.WorkArea.Height
        ' Centres the window in the work area, which excludes the taskbar; for example, a
        ' 1040-high area and a 400-high window give Top = 320.
        Dim workAreaWidth As Double = SystemParameters.WorkArea.Width
        Me.Top = (workAreaHeight - Me.Height) / 2
        Me.Left = (workAreaWidth - Me.Width) / 2
    End Sub

    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim configFile As String

        ' The title prefixes every error message written below.
        Me.Title = My.Application.Info.Title.ToString

        ' If the names list is empty or unreadable, Page_Loaded exits here, so no database is
        ' loaded and remoting is not configured.
        Try
            ' load database names
            If loadDatabaseNames() = False Then Exit Sub
            ' get last used position
            Try
                Dim regKey As RegistryKey
                ' Uses the same key, named after the window's Name, that saveIndex writes. When
                ' the key is absent, the Close call raises an exception that the empty Catch
                ' absorbs, so the selection stays unset and loadDB falls back to the first entry.
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If Not regKey Is Nothing Then
                    Me.cmbDBfile.SelectedIndex = regKey.GetValue("position", 0)
                End If
                regKey.Close()
            Catch ex As Exception

            End Try

            ' PURPOSE:  Set up local path
            ' current path of application must be defined before dbstr so that path for backup file is 
            ' set correctly to the database  path
            currentPath = My.Application.Info.DirectoryPath

            'load database files
            loadDB()

            ' set up client remoting using a config file
            configFile = "pms_server_db.exe.config"
            ' Registration comes after loadDB, which returns nothing, so the service is registered
            ' even when the selected database could not be found.
            RemotingConfiguration.Configure(configFile, False)
            ' SingleCall creates a fresh SrvMgr for each remote call, exposed under the URI
            ' ServerDBbaseManager.
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(SrvMgr), "ServerDBbaseManager", WellKnownObjectMode.SingleCall _
              )

        Catch exp As System.Runtime.Remoting.RemotingException

            ' Only a remoting failure shuts the application down; any other startup exception is
            ' logged and leaves the window open.
            Dim strStarting As String = Me.Title & " , Error - unable to start,  "
            ErrorMsgWrite.WriteMsg(strStarting, exp.Message, True)
            System.Windows.Application.Current.Shutdown()

        Catch ex As Exception

            Dim strStarting As String = Me.Title & " , Error - unable to start,  "
            ErrorMsgWrite.WriteMsg(strStarting, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Called by loadDB and again after a new backup folder is chosen, so both the folder label and
    ''' the button tooltip reflect the registry.
    ''' </summary>
    Private Sub getbackupSettings()
        ' get last backup file path if it exists
        Try
            Dim regKey As RegistryKey

            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\PMSsrvbkfile", False)

            If Not regKey Is Nothing Then
                ' A missing value leaves the path empty, which the DirectoryExists checks below
                ' treat as not specified.
                filepathbk = regKey.GetValue("filepathbk", "")
                regKey.Close()
            End If

        Catch ex As Exception
            filepathbk = ""
        End Try
        ' When the folder is missing, only the tooltip changes; the label keeps whatever text it
        ' had before.
        If My.Computer.FileSystem.DirectoryExists(filepathbk) Then
            lblFilepath.ToolTip = "Backup file directory: " & filepathbk
            lblFilepath.Text = "Backup Location: " & filepathbk
        Else
            lblFilepath.ToolTip = "Backup file directory not specified "
        End If

        ' set chkbox overwritefile
        Try
            Dim regKey As RegistryKey

            ' The overwrite flag lives in a separate key from the folder path.
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\PMSsrvbkfileoverwrite", False)

            If Not regKey Is Nothing Then
                ' frmBackup stores the Boolean as text, and CBool reads it back. A missing value
                ' falls back to False.
                chkOverWriteFile = CBool(regKey.GetValue("value", False))
                regKey.Close()
            End If

        Catch ex As Exception
            chkOverWriteFile = False
        End Try

        ' The backup button's tooltip tells the user where the next backup will go, or how to set
        ' the folder.
        If My.Computer.FileSystem.DirectoryExists(filepathbk) = False Then
            btnBackup.ToolTip = "Backup file directory:  not specified, use Database menu option to specify "
        Else
            btnBackup.ToolTip = "Backup file directory: " & filepathbk
        End If

    End Sub

    ''' <summary>
    ''' Returns False on an empty or unreadable file, which makes Page_Loaded stop before any
    ''' database is touched.
    ''' </summary>
    Private Function loadDatabaseNames() As Boolean

        'Add databases names into Combo box
        ' Read database names file 
        Dim fsb As StreamReader
        Dim dbfilename As String
        Try
            ' The True argument lets the reader detect the file's encoding from a byte order mark.
            fsb = New StreamReader(My.Application.Info.DirectoryPath & "\dbNames.txt", True)
            Do While fsb.Peek <> -1
                dbfilename = fsb.ReadLine
                ' Each line is added as it stands, blank lines included; an entry is either a bare
                ' database name or a file path (see verifyDBName).
                cmbDBfile.Items.Add(dbfilename)
            Loop
            fsb.Close()
            If cmbDBfile.Items.Count = 0 Then
                MessageBox.Show("No database file names found")
                Return False
            End If
        Catch ex As Exception
            ' A missing dbNames.txt lands here.
            Dim strStarting As String = Me.Title & " , Error  - Unable to read dbNames.txt"
            ErrorMsgWrite.WriteMsg(strStarting, ex.Message, True)
            Return False
        End Try
        Return True

    End Function


    Private Sub cmdChangeDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Reloads everything for whichever entry is now selected.
        loadDB()
    End Sub

    ''' <summary>
    ''' Returns True only when the database is found; an unknown dbType, a missing database or any
    ''' exception all end with False, since Exit Function in the Catch blocks returns the default.
    ''' </summary>
    Private Function verifyDBName() As Boolean
        Try

            If My.MySettings.Default.dbType = "SQLEXPRESS" Then

                ' An entry containing a backslash after its first character is attached as a full
                ' path; otherwise it becomes |DataDirectory|\name.mdf, so "Accounts" gives
                ' AttachDbFilename=|DataDirectory|\Accounts.mdf.
                If cmbDBfile.SelectedItem.ToString.IndexOf("\") > 0 Then
                    My.MySettings.Default.currentDBStr = "Data Source=.\SQLEXPRESS;AttachDbFilename=" & cmbDBfile.SelectedItem.ToString & _
                   ";Integrated Security=True;User Instance=True;"
                Else
                    My.MySettings.Default.currentDBStr = "Data Source=.\SQLEXPRESS;AttachDbFilename=|DataDirectory|\" & cmbDBfile.SelectedItem.ToString & ".mdf" & _
                   ";Integrated Security=True;User Instance=True;"
                End If
                Dim server = New Microsoft.SqlServer.Management.Smo.Server(".\SQLEXPRESS")
                ' The stored string already ends in ";", so appending the extra keyword keeps it
                ' well formed.
                server.ConnectionContext.ConnectionString = My.MySettings.Default.currentDBStr.ToString & "TrustServerCertificate=True;"
                ' The lookup key is always currentPath\currentDB.mdf, whatever form the combo
                ' entry took; the indexer returns Nothing when no database has that name.
                Dim dbs As Microsoft.SqlServer.Management.Smo.Database = server.Databases(currentPath & "\" & My.MySettings.Default.currentDB & ".mdf")
                If dbs Is Nothing = True Then
                    Return False
                Else
                    lbllastBackup.Text = "Last Backup: " & dbs.LastBackupDate.ToString
                    cmbDBfile.ToolTip = "File Location: " & currentPath & "\" & My.MySettings.Default.currentDB & ".mdf"
                    lblDateStarted.Text = "Date Started: " & Now()
                    Return True
                End If

            ElseIf My.MySettings.Default.dbType = "SQLSERVER2005" Then
                ' get details from database
                Dim SERVER As New Microsoft.SqlServer.Management.Smo.Server("localhost")
                Dim d As Microsoft.SqlServer.Management.Smo.Database
                ' System databases are skipped and the name must match exactly. currentDBStr is
                ' only set on a match, so with no match it keeps "Not found" and the function ends
                ' with False.
                For Each d In SERVER.Databases
                    If Not d.IsSystemObject AndAlso d.Name = My.MySettings.Default.currentDB Then
                        lblDateStarted.Text = "Date Started: " & Now()
                        lbllastBackup.Text = "Last Backup: " & d.LastBackupDate.ToString
                        cmbDBfile.ToolTip = "File Location: " & currentPath & "\" & My.MySettings.Default.currentDB & ".mdf"
                        My.MySettings.Default.currentDBStr = "Data Source=localhost;initial catalog=" & My.MySettings.Default.currentDB & ";Integrated Security=True;"
                        Return True
                    End If
                Next


            End If

        Catch exp As Microsoft.SqlServer.Management.Smo.SmoException
            Dim innerexp As String

            Dim strStarting As String = Me.Title & " ,  Error - unable to get database server connection "
            ' The inner exception text is appended when present, so the log shows the underlying
            ' connection error.
            If exp.InnerException IsNot Nothing Then innerexp = exp.InnerException.ToString
            If innerexp Is Nothing Then
                innerexp = ""
            End If
            ErrorMsgWrite.WriteMsg(strStarting, exp.Message & ";  " & innerexp, True)
            Exit Function

        Catch ex As Exception

            Dim strStarting As String = Me.Title & " ,  Error - unable to get database server connection "
            ErrorMsgWrite.WriteMsg(strStarting, ex.Message.ToString, True)
            Exit Function
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs on load and on each change of database. Labels are set to their failure text first, so
    ''' an early exit leaves the window showing that the database was not found.
    ''' </summary>
    Private Sub loadDB()
        ' With nothing selected the first entry is used. loadDatabaseNames has already ensured the
        ' list is not empty.
        If cmbDBfile.SelectedIndex < 0 Then
            cmbDBfile.SelectedIndex = 0
        End If
        ' Resetting the string first means a failed check leaves this sentinel rather than the
        ' previous database's connection string.
        My.MySettings.Default.currentDBStr = "Not found"
        ' get currently selected database
        My.MySettings.Default.currentDB = cmbDBfile.SelectedItem.ToString
        ' Red text stays in place unless verification succeeds and turns it dark blue.
        lblDateStarted.Foreground = Brushes.Red
        lblDateStarted.Text = "Unable to find selected database"
        lbllastBackup.Text = "Last Database Backup: "
        lblCompanyName.Text = "No company has been setup "

        ' Backup settings are refreshed before the check, so the backup tooltips are current even
        ' when the database is missing.
        getbackupSettings()
        If verifyDBName() = False Then
            ' The settings name is blanked to the sentinel on failure and restored from the combo
            ' below on success.
            My.MySettings.Default.currentDB = "Not found"
            MessageBox.Show("Unable to find selected database", Me.Title, MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        My.MySettings.Default.currentDB = cmbDBfile.SelectedItem.ToString
        lblDateStarted.Foreground = Brushes.DarkBlue

        'load up details from database
        If loadDetails() = False Then Exit Sub

    End Sub
    ''' <summary>
    ''' Returns False after logging if the detail query throws, which also marks the start as
    ''' failed.
    ''' </summary>
    Private Function loadDetails() As Boolean
        Try

            dtBse.Clear()
            ' The table returned by cpDB.details(0, "") is copied into dtBse; an empty result
            ' means no company has been set up yet.
            dtBse = cpDB.details(0, "").Copy

            If dtBse.Rows.Count = 0 Then
                lblCompanyName.Text = "No company has been setup "
                lblCompanyName.Foreground = Brushes.DarkRed
                lblCompanyName.ToolTip = "Set up company details using the Client application"
                lblCompanyName.ToolTip = "Database: " & My.MySettings.Default.currentDB
            Else
                lblCompanyName.Foreground = Brushes.DarkBlue
                ' Only the first row's account name is displayed.
                lblCompanyName.Text = dtBse.Rows(0).Item("AccountName")
                lblCompanyName.ToolTip = "Company Database: " & My.MySettings.Default.currentDB
            End If
            Return True
        Catch ex As Exception
            lblDateStarted.Text = "Start failed.."
            Dim strStarting As String = "Error - unable to start server"
            ErrorMsgWrite.WriteMsg(strStarting, ex.Message, True)
            Return False
        End Try
    End Function
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fhelp As New frmHelpDLG

        fhelp.Show()

    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim fAbout As New frmAbout

        fAbout.Show()

    End Sub


    Private Sub mnuBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fBackup As New frmBackup
        fBackup.currentPath = currentPath
        ' The backup form starts with the same last-backup text this window shows.
        fBackup.lbllastBackup.Text = lbllastBackup.Text
        fBackup.Show()
    End Sub


    Private Sub mnuUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fUpdate As New frmUpdateDB

        fUpdate.currentPath = currentPath
        fUpdate.Show()
    End Sub


    Private Sub btnBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        backupDatabase()
    End Sub
    ''' <summary>
    ''' Runs a full backup of the current database into filepathbk, showing progress in
    ''' lbllastBackup; every failure is logged and the method returns.
    ''' </summary>
    Private Sub backupDatabase()


        ' Precondition: the folder must exist, which also covers an empty path.
        If My.Computer.FileSystem.DirectoryExists(filepathbk) = False Then

            MessageBox.Show("The backup storage filepath must be specified", "Database Backup and Restore", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        Dim expiryDate As Date
        Dim backupDevice As Microsoft.SqlServer.Management.Smo.BackupDeviceItem
        Dim bk As Microsoft.SqlServer.Management.Smo.Backup
        Dim filenamebk As String
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim sqlConn As Microsoft.Data.SqlClient.SqlConnection
            Dim srvConn As Microsoft.SqlServer.Management.Common.ServerConnection
            Dim srv As Microsoft.SqlServer.Management.Smo.Server

            ' Connects with the string verifyDBName built; if that is still "Not found", the
            ' combined string is invalid and the last Catch logs it.
            sqlConn = New Microsoft.Data.SqlClient.SqlConnection(My.MySettings.Default.currentDBStr.ToString & "TrustServerCertificate=True;")
            srvConn = New Microsoft.SqlServer.Management.Common.ServerConnection(sqlConn)
            srv = New Microsoft.SqlServer.Management.Smo.Server(srvConn)

            bk = New Microsoft.SqlServer.Management.Smo.Backup With {
                .Action = Microsoft.SqlServer.Management.Smo.BackupActionType.Database,
                .BackupSetDescription = "Full backup of " & currentPath & "\" & My.MySettings.Default.currentDB,
                .BackupSetName = currentPath & "\" & My.MySettings.Default.currentDB & " Backup",
                .Database = currentPath & "\" & My.MySettings.Default.currentDB & ".mdf"
            }

            filenamebk = ""
            If chkOverWriteFile = False Then
                ' Numbers are not zero-padded; for example, folder D:\Bk, database Accounts, day 3
                ' at 14:05 gives D:\Bk\Accounts-year-short month-3-14-5.Bak, with the month name
                ' from glPeriods.
                filenamebk = filepathbk & "\" & My.MySettings.Default.currentDB & "-" & Now.Year.ToString & "-" & glPeriods.returnMonthNameShort(Now.Month).ToString & "-" & Now.Day.ToString & _
                   "-" & Now.Hour.ToString & "-" & Now.Minute.ToString & ".Bak"
            ElseIf chkOverWriteFile = True Then
                ' Overwrite mode reuses one name per database, so each backup replaces the
                ' previous file's contents.
                filenamebk = filepathbk & "\" & My.MySettings.Default.currentDB & ".Bak"
            End If
            backupDevice = New Microsoft.SqlServer.Management.Smo.BackupDeviceItem(filenamebk, Microsoft.SqlServer.Management.Smo.DeviceType.File)
            bk.Devices.Add(backupDevice)

            ' Initialize = True starts the media afresh, so the fixed-name file holds only the
            ' latest backup set.
            bk.Initialize = True
            bk.Incremental = False
            bk.LogTruncation = Microsoft.SqlServer.Management.Smo.BackupTruncateLogType.TruncateOnly
            ' The current time rounded down to whole seconds; the backup set expires five minutes
            ' later.
            expiryDate = New Date(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute, Now.Second)
            bk.ExpirationDate = expiryDate.AddMinutes(5)
            ' PercentComplete is raised at each 10 percent step.
            bk.PercentCompleteNotification = 10
            AddHandler bk.PercentComplete, AddressOf bk_PercentComplete
            AddHandler bk.Complete, AddressOf bk_Complete
            ' SqlBackup blocks until it finishes; the progress and completion handlers write to
            ' the label during the call, and the line after it replaces that text.
            bk.SqlBackup(srv)
            lbllastBackup.Text = "Last Backup :" & Now
            ' Detaches the file device from the Backup object once the backup has been written.
            bk.Devices.Remove(backupDevice)

        Catch exp As Microsoft.SqlServer.Management.Common.ConnectionFailureException
            ' A connection failure is reported as such; SMO backup errors and any other exception
            ' fall to the Catch blocks that follow.
            Dim innerexp As String

            Dim strStarting As String = Me.Title & " ,  Error - unable to connect to database server "
            If exp.InnerException IsNot Nothing Then innerexp = exp.InnerException.ToString
            If innerexp Is Nothing Then
                innerexp = ""
            End If
            ErrorMsgWrite.WriteMsg(strStarting, exp.Message & ";  " & innerexp, True)
            Exit Sub
        Catch exp As Microsoft.SqlServer.Management.Smo.SmoException
            Dim innerexp As String

            Dim strStarting As String = Me.Title & " ,  Error - unable to backup database "
            If exp.InnerException IsNot Nothing Then innerexp = exp.InnerException.ToString
            If innerexp Is Nothing Then
                innerexp = ""
            End If
            ErrorMsgWrite.WriteMsg(strStarting, exp.Message & ";  " & innerexp, True)
            Exit Sub
        Catch ex As Exception
            Dim strStarting As String = Me.Title & " ,  Error - unable to backup database "
            ErrorMsgWrite.WriteMsg(strStarting, ex.Message.ToString, True)
            Exit Sub
        End Try
    End Sub


    Private Sub bk_PercentComplete(ByVal sender As Object, ByVal e As Microsoft.SqlServer.Management.Smo.PercentCompleteEventArgs)
        ' Shows, for example, "40% Processed" while the backup runs.
        lbllastBackup.Text = e.Percent.ToString & "% Processed"
    End Sub
    Private Sub bk_Complete(ByVal sender As Object, ByVal e As Microsoft.SqlServer.Management.Common.ServerMessageEventArgs)
        ' Shows the server's completion message until the caller overwrites it.
        lbllastBackup.Text = e.ToString
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        System.Windows.Application.Current.Shutdown()
    End Sub


    ''' <summary>
    ''' Lets the user choose the backup folder; cancelling the dialog changes nothing. The dialog
    ''' opens at the current folder when it still exists.
    ''' </summary>
    Private Sub btnFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog()
        Try

            ' see if location still exists
            If My.Computer.FileSystem.DirectoryExists(filepathbk) Then fbd.SelectedPath = filepathbk

            If fbd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                filepathbk = fbd.SelectedPath
                ' save backup path in the registry

                Try
                    Dim softKey As RegistryKey
                    Dim schKey As RegistryKey
                    Dim bkFile As RegistryKey
                    'open software key
                    softKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\PMSsrvbkfile", True)

                    ' The key is updated if it exists. Otherwise Software\Beltevex\PMSsrvbkfile is
                    ' created under the current user.
                    If Not softKey Is Nothing Then
                        softKey.SetValue("filepathbk", filepathbk)
                        softKey.Close()
                    Else
                        Dim sftkey As RegistryKey
                        ' CreateSubKey opens a key that already exists, so only the missing levels
                        ' are created.
                        sftkey = Registry.CurrentUser.OpenSubKey("Software", True)
                        schKey = sftkey.CreateSubKey("Beltevex")
                        bkFile = schKey.CreateSubKey("PMSsrvbkfile")
                        bkFile.SetValue("filepathbk", filepathbk)
                        bkFile.Close()
                        schKey.Close()
                        sftkey.Close()

                    End If

                Catch ex As Exception

                End Try
                ' Re-reads the folder from the registry and refreshes the label and button
                ' tooltip.
                getbackupSettings()
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Saving the index here is what Page_Loaded restores at the next start.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' save combo box index
        saveIndex()
    End Sub
    ''' <summary>
    ''' Stores the combo index as text under a key named after the window, creating the key on first
    ''' use; -1 is stored when nothing is selected. Registry errors are ignored.
    ''' </summary>
    Private Sub saveIndex()

        Dim softKey As RegistryKey
        Dim subKey1 As RegistryKey
        Dim schKey As RegistryKey

        Try
            'open software key
            softKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)

            ' exists - therefore write registry values

            If Not softKey Is Nothing Then
                softKey.SetValue("position", cmbDBfile.SelectedIndex.ToString)
                softKey.Close()
                Exit Sub
            Else
                Dim sftkey As RegistryKey
                sftkey = Registry.CurrentUser.OpenSubKey("Software", True)
                ' CreateSubKey returns the key if it already exists, so this step is harmless on
                ' later runs.
                schKey = sftkey.CreateSubKey("Beltevex")
                ' create schallion key
                subKey1 = schKey.CreateSubKey(Me.Name)
                subKey1.SetValue("position", cmbDBfile.SelectedIndex.ToString)
                subKey1.Close()
                schKey.Close()
                sftkey.Close()
                Exit Sub
            End If

        Catch ex As Exception

        End Try


    End Sub
End Class
