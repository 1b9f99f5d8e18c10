' A Windows Forms dialog that backs up and restores the current SQL Server database through SMO,
' and can repeat the backup on a timer. On load it reads the backup folder and the overwrite flag
' from the current user's registry and shows the last backup date. It also wires a
' System.Timers.Timer whose Elapsed event runs the same backupDatabase routine as the backup
' button. The folder held in filepathbk is shared state: it names backup files, seeds the restore
' file picker, and is written back to the registry when the form closes. Restore reads the file
' chosen into lblBackupFile and the folder in txtRestoreLocation, which load copies from
' currentPath.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports Microsoft.SqlServer.Management
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Data
Imports System.Data.SqlClient


Public Class frmBackup


    ''' <summary>
    ''' Folder that receives backup files; stays empty until read from the registry or picked in
    ''' cmdFilePath_Click, and backupDatabase refuses to run unless it is an existing directory.
    ''' </summary>
    Private filepathbk As String = ""
    ''' <summary>
    ''' Read once when the form is constructed; joined with currentPath as
    ''' "&lt;path&gt;\&lt;name&gt;.mdf" to name the database on the server, and used alone in the
    ''' title and backup file names.
    ''' </summary>
    Private dbName As String = My.Settings.currentDB

    ''' <summary>
    ''' Interval is set from numTimer only when the timer is started; the Closed handler disables
    ''' and disposes it.
    ''' </summary>
    Dim backupTimer As New Timers.Timer
    ''' <summary>
    ''' Must be assigned before Load, because Load copies it into txtRestoreLocation and
    ''' lastDBBackup and backupDatabase build the server database name from it.
    ''' </summary>
    Public currentPath As String    'current database filepath
    Private toolTip1 As New ToolTip


    Private Sub frmBackup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'initilaize form

        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        ' Centres the form on the primary screen, e.g. a 1920-pixel-wide screen and a 600-pixel
        ' form give Left = 660; with Option Strict Off the Double result is converted to Integer
        ' implicitly.
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2


        Me.Text = Me.Text & "  Current Database: " & dbName

        'get any previous settings 
        Control.CheckForIllegalCrossThreadCalls = False

        Dim rkBK As RegistryKey

        Try
            ' The key is opened read-only; if it is missing, filepathbk stays empty, and any
            ' exception also resets it to empty.
            rkBK = Registry.CurrentUser.OpenSubKey _
          ("SOFTWARE\Beltevex\PMSsrvbkfile", False)
            If (rkBK IsNot Nothing) Then
                filepathbk = rkBK.GetValue("filepathbk", "")
                rkBK.Close()
            End If
        Catch ex As Exception
            filepathbk = ""
        End Try

        Dim rkCheck As RegistryKey
        Try
            rkCheck = Registry.CurrentUser.OpenSubKey _
           ("SOFTWARE\Beltevex\PMSsrvbkfileoverwrite", False)
            If (rkCheck IsNot Nothing) Then
                ' saveBackupSettings stores the checkbox state as a Boolean object, which the
                ' registry keeps as text such as "True", and CBool turns it back; a missing value
                ' defaults to False.
                chkOverWriteFile.Checked = CBool(rkCheck.GetValue("value", False))
                rkCheck.Close()

            End If
        Catch ex As Exception
            chkOverWriteFile.Checked = False
        End Try


        txtRestoreLocation.Text = currentPath

        ' The error icon is only a warning at load; backupDatabase repeats the directory check
        ' before each backup.
        If My.Computer.FileSystem.DirectoryExists(filepathbk) = False Then
            ErrorProvider1.SetError(lblbkLoc, "Backup file directory not specified")
        End If
        lblbkLoc.Text = "Back up Location: " & filepathbk

        ' lastDBBackup returns an empty string on any failure, so the label then shows only its
        ' prefix.
        lbllastBackup.Text = "Last Backup :" & lastDBBackup()

        lblTimerStatus.Text = "Stopped"
        ' SynchronizingObject makes Elapsed run on the UI thread, so backupDatabase can touch
        ' controls from there.
        backupTimer.SynchronizingObject = Me
        ' timerFired simply calls backupDatabase, so a timed run behaves exactly like pressing the
        ' backup button.
        AddHandler backupTimer.Elapsed, AddressOf timerFired
        ' The default of 12 means 12 hours once converted by timerInterval.
        numTimer.Value = 12

        toolTips()

    End Sub

    ''' <summary>
    ''' Must run after filepathbk has been loaded, since the folder tooltip embeds it;
    ''' cmdFilePath_Click refreshes that tooltip when the folder changes.
    ''' </summary>
    Private Sub toolTips()
        'set action tool tips for db backupform
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500

        toolTip1.SetToolTip(cmdFilePath, "Backup storage filePath: " & filepathbk)
        toolTip1.SetToolTip(lbllastBackup, "Database file last backup date")
        toolTip1.SetToolTip(cmdbkDB, "Create backup file")
        toolTip1.SetToolTip(cmSelectrs, "Select backup file")
        toolTip1.SetToolTip(lblBackupFile, "Backup file - file name must match current database file")
        toolTip1.SetToolTip(cmdrsDB, "Restore current database with backup file - start process")


    End Sub

    ''' <summary>
    ''' Opens its own SMO connection using the configured connection string with
    ''' "TrustServerCertificate=True;" appended directly, so the stored string must already end with
    ''' a semicolon for the result to parse.
    ''' </summary>
    Private Function lastDBBackup() As String
        'return last database backup date
        Dim s As String
        Dim db As Database

        'connects using db app configured connectstring, normally tcp ipaddr
        Try
            Dim sqlConnection As New Microsoft.Data.SqlClient.SqlConnection(My.Settings.currentDBStr.ToString & "TrustServerCertificate=True;")
            Dim sc As New ServerConnection(sqlConnection)
            Dim objServer As Server = New Server(sc)

            ' If no database has this name, the indexer yields Nothing and reading LastBackupDate
            ' throws, which the handler below logs before returning an empty string.
            db = objServer.Databases(currentPath & "\" & dbName & ".mdf")
            s = db.LastBackupDate.ToString

        Catch ex As Exception
            Dim mssg As String = Me.Text & " ,  Error - unable to get backup date "
            ErrorMsgWrite.WriteMsg(mssg, ex.Message.ToString, True)
            Return ""
        End Try
        Return s


    End Function

    Private Sub cmdBackupDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdbkDB.Click
        ' default tab - backup

        backupDatabase()

    End Sub

    ''' <summary>
    ''' Shared by the backup button and the timer; it builds a new SMO connection and Backup object
    ''' on every call, so nothing carries over between runs except the file name rules.
    ''' </summary>
    Private Sub backupDatabase()
        ' start backup process
        Me.DialogResult = Windows.Forms.DialogResult.OK
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then


            ' A timed run that finds no folder also stops here and shows this message box.
            If My.Computer.FileSystem.DirectoryExists(filepathbk) = False Then
                MessageBox.Show("The backup storage filepath must be specified",
            "Database Backup and Restore", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            Dim expiryDate As Date

            Dim bkDeviceItem As BackupDeviceItem


            Try

                Dim filenamebk As String
                Dim bk As Backup
                ' connects using db app configured connectstring, normally tcp ipaddr
                Dim sqlConnection As New Microsoft.Data.SqlClient.SqlConnection(My.Settings.currentDBStr.ToString & "TrustServerCertificate=True;")
                Dim sc As New ServerConnection(sqlConnection)
                Dim objServer As Server = New Server(sc)

                bk = New Backup()
                bk.Action = BackupActionType.Database
                bk.BackupSetDescription = "Full backup of " & currentPath & "\" & dbName
                bk.BackupSetName = currentPath & "\" & dbName & " Backup"
                ' Must be the same name lastDBBackup looks up, or the two disagree about which
                ' database is meant.
                bk.Database = currentPath & "\" & dbName & ".mdf"


                filenamebk = ""

                ' create backup file

                If chkOverWriteFile.Checked = False Then
                    ' Date parts are not zero-padded, so day 5 at 9:07 gives
                    ' "<dbName>-<year>-<short month>-5-9-7.Bak"; the name changes only once a
                    ' minute, so two backups in the same minute write to the same file.
                    filenamebk = filepathbk & "\" & dbName & "-" & Now.Year.ToString & "-" & glPeriods.returnMonthNameShort(Now.Month).ToString & "-" &
                    Now.Day.ToString & "-" & Now.Hour.ToString & "-" & Now.Minute.ToString & ".Bak"
                ElseIf chkOverWriteFile.Checked = True Then
                    ' Overwrite mode always targets the single file "<dbName>.Bak".
                    filenamebk = filepathbk & "\" & dbName & ".Bak"
                End If


                bkDeviceItem = New BackupDeviceItem(filenamebk, DeviceType.File)


                'Add the device
                bk.Devices.Add(bkDeviceItem)


                ' Initialize starts a new media set on the device instead of appending a backup
                ' set, which is why a reused file name replaces the earlier backup.
                bk.Initialize = True
                bk.Incremental = False

                'write new backup file with truncate
                bk.LogTruncation = BackupTruncateLogType.TruncateOnly

                ' Rebuilding the date from its parts drops the milliseconds; the backup set then
                ' expires five minutes after this time.
                expiryDate = New Date(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute, Now.Second)
                bk.ExpirationDate = expiryDate.AddMinutes(5)


                ' Raises PercentComplete every 10 percent, so txtbkStatus steps through 10, 20,
                ' ... 100.
                bk.PercentCompleteNotification = 10
                'Trap the PercentComplete event handler to monitor
                AddHandler bk.PercentComplete, AddressOf bk_PercentComplete
                'Trap the complete event handler to monitor
                AddHandler bk.Complete, AddressOf bk_Complete

                ' SqlBackup is synchronous, so the last-backup label below is updated only when
                ' the backup returns without an exception.
                bk.SqlBackup(objServer)
                lbllastBackup.Text = "Last Backup :" & Now

                bk.Devices.Remove(bkDeviceItem)

            Catch ex As ConnectionFailureException
                Dim mssg As String = Me.Text & " ,  Error - unable to connect to database server "
                Dim s As String = Nothing
                If ex.InnerException IsNot Nothing Then s = ex.InnerException.ToString
                If s Is Nothing Then s = ""
                ErrorMsgWrite.WriteMsg(mssg, ex.Message & ";  " & s, True)
            Catch ex As SmoException
                Dim mssg As String = Me.Text & " ,  Error - unable to backup database "
                Dim s As String = Nothing
                If ex.InnerException IsNot Nothing Then s = ex.InnerException.ToString
                If s Is Nothing Then s = ""
                ErrorMsgWrite.WriteMsg(mssg, ex.Message & ";  " & s, True)
            Catch ex As Exception
                Dim mssg As String = Me.Text & " ,  Error - unable to backup database "
                ErrorMsgWrite.WriteMsg(mssg, ex.Message.ToString, True)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' For example, a notification with Percent = 30 shows "30% Processed".
    ''' </summary>
    Private Sub bk_PercentComplete(ByVal sender As Object, ByVal e As PercentCompleteEventArgs)
        ' update backup progress status
        txtbkStatus.Text = e.Percent.ToString() & "% Processed"
    End Sub
    Private Sub bk_Complete(ByVal sender As Object, ByVal e As ServerMessageEventArgs)
        ' Replaces the last percentage with the completion event's text.
        txtbkStatus.Text = e.ToString()

    End Sub

    ''' <summary>
    ''' Restore needs a non-empty folder and a picked file; unlike backup, it does not check that
    ''' the folder exists.
    ''' </summary>
    Private Sub cmdrsDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdrsDB.Click
        ' restore backup file to same currentpath
        Me.DialogResult = Windows.Forms.DialogResult.OK
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then


            If filepathbk = "" Then
                MessageBox.Show("The backup storage filePath must be specified.",
            "Database Backup and Restore", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' ".Bak" is treated as "no file chosen", so this relies on the label holding that text
            ' until cmSelectrs_Click replaces it.
            If lblBackupFile.Text = ".Bak" Then
                MessageBox.Show("Backup file must be selected",
            "Database Backup and Restore", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            Cursor.Current = Cursors.WaitCursor

            Try
                ' connects using db app configured connectstring, normally tcp ipaddr
                Dim sqlConnection As New Microsoft.Data.SqlClient.SqlConnection(My.Settings.currentDBStr.ToString & "TrustServerCertificate=True;")
                Dim sc As New ServerConnection(sqlConnection)

                Dim objServer As Server = New Server(sc)
                Dim objRestore As Restore
                Dim db As Database

                objRestore = New Restore()
                ' The target name comes from txtRestoreLocation, which starts as currentPath;
                ' ReplaceDatabase lets the restore overwrite the existing database of that name.
                objRestore.Database = txtRestoreLocation.Text & "\" & dbName & ".mdf"
                objRestore.Action = RestoreActionType.Database
                objRestore.ReplaceDatabase = True

                objRestore.Devices.AddDevice(lblBackupFile.Text, DeviceType.File)


                db = objServer.Databases(txtRestoreLocation.Text & "\" & dbName & ".mdf")
                ' Ends every session on the database so the restore can take it over; if the
                ' lookup found nothing, db.Name throws and the general handler below logs it.
                objServer.KillAllProcesses(db.Name) 'kills all users


                objRestore.PercentCompleteNotification = 10
                'Trap the PercentComplete event handler to monitor
                AddHandler objRestore.PercentComplete, AddressOf Restore_PercentComplete
                'Trap the complete event handler to monitor
                AddHandler objRestore.Complete, AddressOf Restore_Complete

                ' Synchronous like the backup; each catch exits the sub, so the status line below
                ' is set only after a restore that raised no exception.
                objRestore.SqlRestore(objServer)

            Catch ex As ConnectionFailureException
                Dim mssg As String = Me.Text & " ,  Error - unable to connect to database server "
                Dim s As String = Nothing
                If ex.InnerException IsNot Nothing Then s = ex.InnerException.ToString
                If s Is Nothing Then s = ""
                ErrorMsgWrite.WriteMsg(mssg, ex.Message & ";  " & s, True)
                Exit Sub

            Catch ex As SmoException
                Dim mssg As String = Me.Text & " ,  Error - unable to restore database "
                Dim s As String = Nothing
                If ex.InnerException IsNot Nothing Then s = ex.InnerException.ToString
                If s Is Nothing Then s = ""
                ErrorMsgWrite.WriteMsg(mssg, ex.Message & ";  " & s, True)
                Exit Sub

            Catch ex As Exception
                Dim mssg As String = Me.Text & " ,  Error - unable to restore database "
                ErrorMsgWrite.WriteMsg(mssg, ex.Message.ToString, True)

                Exit Sub
            End Try
            lblUpdateStatus.Text = "Full Database Restore complete."
        End If

    End Sub
    Private Sub Restore_PercentComplete(ByVal sender As Object, ByVal e As PercentCompleteEventArgs)
        ' update restore progress status
        txtrsStatus.Text = e.Percent.ToString() & "% Processed"
    End Sub
    Private Sub Restore_Complete(ByVal sender As Object, ByVal e As ServerMessageEventArgs)
        txtrsStatus.Text = e.ToString()
    End Sub


    ''' <summary>
    ''' A new folder is kept only in memory until the form closes and saveBackupSettings writes it;
    ''' choosing one also clears the load-time error icon.
    ''' </summary>
    Private Sub cmdFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilePath.Click

        Dim fbd As New FolderBrowserDialog

        Try
            'set the initial default directory if it exists already
            If My.Computer.FileSystem.DirectoryExists(filepathbk) Then
                fbd.SelectedPath = filepathbk
            End If

            'run the dialog until the user selects a path or presses the cancel button
            If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then
                ErrorProvider1.SetError(lblbkLoc, "")
                filepathbk = fbd.SelectedPath
                lblbkLoc.Text = "Back up Location: " & filepathbk

                toolTip1.SetToolTip(cmdFilePath, "Backup Storage FilePath: " & filepathbk)
            End If

        Catch ex As Exception
            toolTip1.SetToolTip(cmdFilePath, "Backup Storage FilePath: ")
            ' Any failure clears the folder, so a later backup or restore refuses to run until a
            ' new one is chosen.
            filepathbk = ""
            lblbkLoc.Text = "Back up Location: "
        End Try


    End Sub

    ''' <summary>
    ''' Settings are saved before the timer is stopped and disposed.
    ''' </summary>
    Private Sub frmBackup_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        'save form settings
        saveBackupSettings()
        backupTimer.Enabled = False
        backupTimer.Dispose()

    End Sub
    ''' <summary>
    ''' Two separate Try blocks, so a failure writing one key does not stop the other; failures are
    ''' ignored silently.
    ''' </summary>
    Private Sub saveBackupSettings()
        ' save individual form settings

        Try
            Dim rkBK As RegistryKey = Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\PMSsrvbkfile", True)
            If (rkBK IsNot Nothing) Then
                'update if exists

                rkBK.SetValue("filepathbk", filepathbk)
                rkBK.Close()
            Else
                'create first time
                Dim rootRegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                ' CreateSubKey also opens a key that already exists, so the second block works
                ' after the first has created the parent key.
                Dim newSchk As RegistryKey = rootRegistryKey.CreateSubKey("Beltevex")
                Dim newkey As RegistryKey = newSchk.CreateSubKey("PMSsrvbkfile")
                newkey.SetValue("filepathbk", filepathbk)
                newkey.Close()
                newSchk.Close()
                rootRegistryKey.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim rkCheck As RegistryKey = Registry.CurrentUser.OpenSubKey _
           ("SOFTWARE\Beltevex\PMSsrvbkfileoverwrite", True)
            If (rkCheck IsNot Nothing) Then
                'update if exists

                rkCheck.SetValue("value", chkOverWriteFile.Checked)
                rkCheck.Close()
            Else
                'create first time
                Dim rootRegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim newSchk As RegistryKey = rootRegistryKey.CreateSubKey("Beltevex")
                Dim newkey As RegistryKey = newSchk.CreateSubKey("PMSsrvbkfileoverwrite")
                newkey.SetValue("value", chkOverWriteFile.Checked)
                newkey.Close()
                newSchk.Close()
                rootRegistryKey.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        'close form menu option

        Me.Close()

    End Sub

    ''' <summary>
    ''' Ends the whole application through the WPF Application object rather than just closing this
    ''' form.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        'terminate application

        System.Windows.Application.Current.Shutdown()

    End Sub


    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' The full path of the chosen file is stored in lblBackupFile, which cmdrsDB_Click passes as
    ''' the restore device; cancelling leaves the previous choice.
    ''' </summary>
    Private Sub cmSelectrs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmSelectrs.Click
        'select backup file to restore to current database

        Try
            With OpenFileDialog1
                .InitialDirectory = filepathbk
                .CheckPathExists = True
                .Filter = "All files (*.*)|*.*|Backup Files (*.bak)|*.bak"
                ' FilterIndex is 1-based, so 2 makes the ".bak" filter the initial one.
                .FilterIndex = 2
                .FileName = ""
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Cursor.Current = Cursors.WaitCursor
                    lblBackupFile.Text = .FileName
                End If
            End With
        Catch ex As Exception
            Dim mssg As String = Me.Text & " , Error  - unable to select backup file "
            ErrorMsgWrite.WriteMsg(mssg, ex.Message, True)
        End Try

    End Sub

    Private Sub cmdTimerStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerStart.Click
        ' The first timed backup happens one full interval after starting, not at once; changing
        ' numTimer later has no effect until Start is pressed again.
        backupTimer.Interval = timerInterval()
        backupTimer.Enabled = True
        lblTimerStatus.Text = "Started " & Now.ToString

    End Sub
    Private Function timerInterval() As Long

        ' For example, 12 gives 12 × 60 × 60 × 1000 = 43,200,000 ms; the product is computed as
        ' Integer before CLng widens it, so it fits only up to 596 hours.
        Return CLng(CInt(numTimer.Value) * 60 * 60 * 1000)
    End Function

    Private Sub cmdTimerStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerStop.Click
        backupTimer.Enabled = False
        lblTimerStatus.Text = "Stopped"
    End Sub

    ''' <summary>
    ''' Called on the UI thread because Load sets SynchronizingObject, and repeats until stopped or
    ''' the form closes.
    ''' </summary>
    Public Sub timerFired(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        backupDatabase()
    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        Dim fhd As frmHelpDLG = New frmHelpDLG

        fhd.Show()
        ' Added as an owned form, so the help window is shown without blocking and closes along
        ' with this form.
        Me.AddOwnedForm(fhd)

    End Sub
End Class
