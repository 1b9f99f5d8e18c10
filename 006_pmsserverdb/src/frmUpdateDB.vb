' Maintains the application's SQL Server database files. The update path detaches the current
' database with SMO, opens a SQL Express user-instance connection on a chosen older .mdf, attaches
' the current .mdf again under dbName and runs a SQL script read from disk. Other handlers detach
' the current database on their own, or copy a selected .mdf into a new database with SMO
' Transfer. The file-selection handlers fill labels and fields that the run handlers read later,
' so a file is picked before its run button is pressed. dbName and currentPath are shared by every
' update step and by the script text.
Imports System.Text
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Public Class frmUpdateDB
    ''' <summary>
    ''' Read once from settings when the form is created. It titles the window, names the database
    ''' to detach and attach, forms the "&lt;dbName&gt;.mdf" file name and replaces the token dbName
    ''' in the update script.
    ''' </summary>
    Dim dbName As String = My.Settings.currentDB

    Dim filepathbk As String = ""
    Dim prevDbLocation As String = ""
    Dim prevDBfile As String = ""
    ''' <summary>
    ''' Folder of the current database file, with no trailing backslash, because every use appends
    ''' "\" &amp; dbName &amp; ".mdf".
    ''' </summary>
    Public currentPath As String
#Region "Close"
    Private Sub CloseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub
#End Region
#Region "Exit"
    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Ends the whole application through the WPF Application object, whereas the Close item
        ' only closes this form.
        System.Windows.Application.Current.Shutdown()
    End Sub
#End Region
#Region "frmLoad"
    Private Sub frmUpdateDB_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'always centers on primary screen 
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        ' For example, a 1080-high screen and a 600-high form give Top = 240, converted to Integer
        ' on assignment.
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Me.Text = "Current Server Database : " & dbName
    End Sub
#End Region
#Region "select previous database"
    Private Sub cmdSelectPrevVerDB_Click(sender As System.Object, e As System.EventArgs) Handles cmdSelectPrevVerDB.Click
        Try
            With OpenFileDialog1
                ' Only the first version entry sets a starting folder; other entries open wherever
                ' the dialog last was.
                If cmbdbVersions.SelectedIndex = 0 Then
                    Try
                        .InitialDirectory = ("C:\Program Files\Beltevex\")
                    Catch
                        .InitialDirectory = ("C:\Program Files")
                    End Try
                End If
                .CheckPathExists = True
                .Filter = "All files (*.*)|*.*|Primary Data File (*.mdf)|*.mdf"
                ' FilterIndex is 1-based, so 2 preselects the .mdf filter rather than all files.
                .FilterIndex = 2
                .FileName = ""
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Cursor.Current = Cursors.WaitCursor
                    lblPreviousVersion.Text = OpenFileDialog1.FileName
                    prevDbLocation = OpenFileDialog1.FileName.Substring(0, OpenFileDialog1.FileName.LastIndexOf("\"))
                    prevDBfile = OpenFileDialog1.FileName.Substring(0, OpenFileDialog1.FileName.LastIndexOf("\")) & "\" & dbName & ".mdf"
                    txtUpdateStatus.Text = "Selected database file:  " & lblPreviousVersion.Text
                End If
            End With
        Catch ex As Exception
            Dim message As String = Me.Text & " , Error  - unable to select previous version "
            ' Failures are handed to ErrorMsgWrite.WriteMsg with a context message and the
            ' exception text instead of propagating.
            ErrorMsgWrite.WriteMsg(message, ex.Message, True)
        End Try
    End Sub
#End Region
#Region "Update by import previous database"
    Private Sub cmdPrevVerRunUpdate_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrevVerRunUpdate.Click
        ' Set before any check, so the form's result is OK even when a check below exits early.
        Me.DialogResult = Windows.Forms.DialogResult.OK


        If cmbdbVersions.SelectedIndex < 0 Then
            MsgBox("Database version must be selected", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        Dim result As String = MsgBox("Update Current Database " & dbName & " with old version database " & lblPreviousVersion.Text & " ?", MsgBoxStyle.OkCancel, Me.Text)
        ' Plain string equality on the full path. With currentPath C:\Data and dbName Pms, only
        ' the exact text C:\Data\Pms.mdf is refused; a differently cased path does not match.
        If lblPreviousVersion.Text = currentPath & "\" & dbName & ".mdf" Then
            MsgBox("Error - current database selected", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        If result = vbOK Then

            ' Indices 0 and 1 run the same update with the same argument; any other index does
            ' nothing.
            If cmbdbVersions.SelectedIndex = 0 Then
                updateVersionPro2_3Test(False)
            ElseIf cmbdbVersions.SelectedIndex = 1 Then
                updateVersionPro2_3Test(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs in three phases: detach the current database, connect to a user instance whose database
    ''' is the chosen older file, attach the current .mdf there, then run the script on that
    ''' connection with dbName substituted into its text.
    ''' </summary>
    Private Sub updateVersionPro2_3Test(ByVal StandardV As Boolean)
        ' The current database is detached first so that its file and dbName are free to be
        ' attached again below. A failure here is logged and stops the update.
        Try 'detach current database
            ' The keyword is appended with no separator, so currentDBStr must end with a semicolon
            ' for it to parse as its own keyword.
            Dim conn As New Microsoft.Data.SqlClient.SqlConnection(My.Settings.currentDBStr & "TrustServerCertificate=True;")
            Dim serverConnection1 As ServerConnection = New ServerConnection(conn)
            Dim server1 As Server = New Server(serverConnection1)

            ' SMO looks databases up by name, so this finds the database only when its registered
            ' name is that full .mdf path.
            Dim curDatabase As Database = server1.Databases(currentPath & "\" & dbName & ".mdf")
            ' Ending every process on the database first keeps open connections from blocking the
            ' detach. False as the second argument skips updating statistics before detaching.
            server1.KillAllProcesses(curDatabase.Name)
            curDatabase.DatabaseOptions.UserAccess = DatabaseUserAccess.Single
            server1.DetachDatabase(curDatabase.Name, False)
        Catch ex As SmoException
            Dim message As String = Me.Text & " ,  Unable to detach target database"
            ' The null-conditional leaves the inner-exception part empty when there is none.
            ErrorMsgWrite.WriteMsg(message, ex.Message & ";  " & ex.InnerException?.ToString & "", True)
            Exit Sub
        Catch ex3 As Exception
            Dim message3 As String = Me.Text & " ,  Unable to detach target database"
            ErrorMsgWrite.WriteMsg(message3, ex3.Message.ToString, True)
            Exit Sub
        End Try


        Dim constDB As SqlConnectionStringBuilder = New SqlConnectionStringBuilder
        Dim connection As New SqlConnection()
        Try
            Try
                Cursor.Current = Cursors.WaitCursor
                constDB.PersistSecurityInfo = False
                ' A user instance under integrated security attaches the file named below as this
                ' connection's database when the connection opens.
                constDB.DataSource = ".\SQLEXPRESS"
                constDB.AttachDBFilename = lblPreviousVersion.Text
                constDB.IntegratedSecurity = True
                constDB.UserInstance = True
            Catch smoex As SmoException
                Dim message As String = "Previous  " & cmbdbVersions.SelectedItem.ToString & " does not exist"
                ErrorMsgWrite.WriteMsg(message, smoex.Message & ";  " & smoex.InnerException.ToString & "", True)
                Exit Sub
            Catch ex2 As Exception
                Dim message2 As String = "Previous  " & cmbdbVersions.SelectedItem.ToString & " does not exist"
                ErrorMsgWrite.WriteMsg(message2, ex2.Message.ToString, True)
                Exit Sub
            End Try

            ' Opening the connection is what attaches the older file, so a missing or locked file
            ' fails here and falls to the outer handlers.
            connection.ConnectionString = constDB.ConnectionString
            'att prev database
            connection.Open()
            Try
                ' This re-attaches currentPath\dbName.mdf under dbName. Single-file attach builds
                ' a new log, so only the .mdf has to exist. A failed attach is logged and stops
                ' the update before the script.
                Dim cmdAttach As SqlCommand = New SqlCommand("sp_attach_single_file_db", connection)
                cmdAttach.CommandType = CommandType.StoredProcedure
                cmdAttach.Parameters.Add("@dbname", SqlDbType.NVarChar).Value = dbName
                ' Built the same way as the path refused in the click handler and the one detached
                ' above, so all three refer to one file.
                cmdAttach.Parameters.Add("@physname", SqlDbType.NVarChar).Value = currentPath & "\" & dbName & ".mdf"
                cmdAttach.ExecuteNonQuery()

            Catch ex As SmoException
                Dim message As String = Me.Text & " ,  Unable to attach target database"
                ErrorMsgWrite.WriteMsg(message, ex.Message & ";  " & ex.InnerException.ToString & "", True)
                Exit Sub
            Catch ex3 As Exception
                Dim message3 As String = Me.Text & " ,  Unable to attach target database"
                ErrorMsgWrite.WriteMsg(message3, ex3.Message.ToString, True)
                Exit Sub
            End Try
            Dim command As New SqlCommand
            command.Connection = connection

            ' The whole script is sent as one command, so its text must be valid as a single
            ' batch.
            command.CommandText = ReadSqlPro2_3()
            command.ExecuteNonQuery()

            ' Closed again in Finally; a second Close on a closed SqlConnection has no effect.
            connection.Close()
            txtUpdateStatus.Text = "Update succeeded"

        Catch exsmo As SmoException
            txtUpdateStatus.Text = "Update failed"
            ' Only this handler adds the selected version name to the logged message.
            Dim message As String = Me.Text & " ,  Error - unable to update database " & cmbdbVersions.SelectedItem.ToString
            ErrorMsgWrite.WriteMsg(message, exsmo.Message & ";  " & exsmo.InnerException.ToString & "", True)

        Catch ex As Exception
            txtUpdateStatus.Text = "Update failed"
            Dim message As String = Me.Text & " ,  Error - unable to update database "
            ErrorMsgWrite.WriteMsg(message, ex.Message.ToString, True)

        Finally
            connection.Close()
        End Try

    End Sub

#End Region
#Region "SQL for update"

    Private Function ReadSqlPro2_3() As String
        Dim sb As New StringBuilder()
        ' The file name comes from settings and is resolved in the application folder. True lets
        ' the reader pick the encoding from a byte-order mark.
        Dim sr As StreamReader = New StreamReader(My.Application.Info.DirectoryPath & "\" & My.Settings.updateDB, True)

        Do While sr.Peek <> -1
            ' Lines are joined with single spaces, so a -- comment in the script also comments out
            ' every line that follows it.
            sb.Append(sr.ReadLine())
            sb.Append(" ")
        Loop
        sr.Close()
        ' Case-sensitive replacement of every occurrence, even inside longer words. With dbName
        ' Pms, "USE dbName" becomes "USE Pms" and "dbNameLog" becomes "PmsLog".
        sb.Replace("dbName", dbName)
        Return sb.ToString()

    End Function

    Private Function updateVersionStandard2_4() As String
        ' Two INSERTs in one string, each stamped with getdate(): a location type with ID 3 and
        ' code VMI, and a plant type, both named Consignment.
        Dim str As String = " INSERT [dbo].[inv_loc_ty](LocationType,LocationTypeID,LocationCode,DateCreated) Values('Consignment',3,'VMI',getdate()) INSERT [dbo].[plant_type](PlantType,DateRaised) Values('Consignment',getdate()) "

        Return str
    End Function

#End Region

#Region "detach database"
    Private Sub cmdDetachCurrentDB_Click(sender As System.Object, e As System.EventArgs) Handles cmdDetachCurrentDB.Click
        Dim result As String = MsgBox("Detach current database?", MsgBoxStyle.OkCancel, Me.Text)
        If result = vbCancel Then Exit Sub
        detachCurrentDB()

    End Sub

    ''' <summary>
    ''' Detaches dbName through sp_detach_db on the settings connection. Unlike the update path, it
    ''' ends no other processes first, so the detach is refused while other sessions use the
    ''' database.
    ''' </summary>
    Private Sub detachCurrentDB()


        Dim connection As New SqlConnection()
        Try
            connection.ConnectionString = My.Settings.currentDBStr
            connection.Open()

            Dim DbComm As SqlCommand = New SqlCommand("sp_detach_db", connection)
            DbComm.CommandType = CommandType.StoredProcedure
            DbComm.Parameters.Add("@dbname", SqlDbType.NVarChar).Value = dbName
            DbComm.ExecuteNonQuery()
            connection.Close()
        Catch ex As SmoException
            Dim message As String = Me.Text & " ,  Error - unable to detach database " & dbName
            ErrorMsgWrite.WriteMsg(message, ex.Message & ";  " & ex.InnerException.ToString & "", True)
        Catch ex2 As Exception
            Dim message2 As String = Me.Text & " ,  Error - unable to detach database "
            ErrorMsgWrite.WriteMsg(message2, ex2.Message.ToString, True)
        Finally
            connection.Close()
        End Try
    End Sub
#End Region
#Region "start db copy"
    Private Sub cmdStartdbCopy_Click(sender As System.Object, e As System.EventArgs) Handles cmdStartdbCopy.Click
        Dim result As String = MsgBox("Copy selected database ?", MsgBoxStyle.OkCancel, Me.Text)

        If result = vbOK Then
            If txtNewDatabaseName.Text = "" Then
                MsgBox("New database name must be selected.")
                Exit Sub
            End If
            ' This label text counts as "no source file chosen yet", because the select handler
            ' replaces it with a path.
            If lblCopyDatabase.Text = "Source Database" Then
                MsgBox("Source database must be selected.")
                Exit Sub
            End If


            Try

                Cursor.Current = Cursors.WaitCursor

                Dim connectionBuilder As New SqlConnectionStringBuilder()
                ' Same user-instance pattern as the update path: opening the connection attaches
                ' the chosen .mdf.
                connectionBuilder.DataSource = ".\SQLEXPRESS"
                connectionBuilder.AttachDBFilename = lblCopyDatabase.Text
                connectionBuilder.IntegratedSecurity = True
                connectionBuilder.UserInstance = True
                Dim connectionstr As String = connectionBuilder.ConnectionString

                ' Unlike the update path, a separator is written here, so the builder output needs
                ' no trailing semicolon.
                Dim conn As New Microsoft.Data.SqlClient.SqlConnection(connectionstr & ";TrustServerCertificate=True")
                Dim serverConnection1 As ServerConnection = New ServerConnection(conn)
                Dim server1 As Server = New Server(serverConnection1)


                ' As in the detach step, the lookup works only when the database is registered
                ' under its full file path.
                Dim olddb As Database = server1.Databases(lblCopyDatabase.Text)
                Dim newdb As Database = New Database(server1, txtNewDatabaseName.Text)
                ' The empty destination is created before the transfer. If the name already
                ' exists, Create throws and the handler logs it.
                newdb.Create()

                ' Copies every object with its keys, indexes and defaults. WithDependencies also
                ' brings objects the selected ones depend on, so the target keeps its constraints.
                Dim trans As New Transfer(olddb)
                trans.CopyAllObjects = True

                trans.Options.NoIdentities = False
                trans.Options.NoCollation = False
                trans.Options.Default = True
                trans.Options.Indexes = True
                trans.Options.DriDefaults = True
                trans.Options.DriAllKeys = True
                trans.Options.DriForeignKeys = True

                trans.Options.DriIndexes = True
                trans.Options.DriPrimaryKey = True
                trans.Options.DriUniqueKeys = True
                trans.CopyAllDefaults = True

                trans.Options.WithDependencies = True


                ' Source and destination are the same user-instance server; only the database
                ' differs.
                trans.DestinationServer = server1.Name
                trans.DestinationDatabase = newdb.Name
                ' Unchecked copies the schema only; checked also copies table rows.
                If chkCopyWithData.Checked = True Then
                    trans.CopyData = True
                Else
                    trans.CopyData = False
                End If

                trans.TransferData()

                txtCopyStatus.Text = "New Database " & newdb.Name & " created"
            Catch ex As SmoException
                Dim message As String = Me.Text & " ,  Error - unable to copy database "
                ErrorMsgWrite.WriteMsg(message, ex.Message & ";  " & ex.InnerException?.ToString & "", True)
                Exit Sub
            Catch ex2 As Exception
                Dim message2 As String = Me.Text & " ,  Error - unable to copy database "
                ErrorMsgWrite.WriteMsg(message2, ex2.Message.ToString, True)
                Exit Sub
            End Try
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Only records the chosen path in the label; the copy handler opens it later.
    ''' </summary>
    Private Sub cmdSelectCopyDatabase_Click(sender As System.Object, e As System.EventArgs) Handles cmdSelectCopyDatabase.Click

        With OpenFileDialog1
            .InitialDirectory = ("C:\Program Files")
            .Filter = "All files (*.*)|*.*|Primary Database Files (*.mdf)|*.mdf"
            .FilterIndex = 2
            .FileName = ""
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                lblCopyDatabase.Text = OpenFileDialog1.FileName
            End If
        End With
    End Sub

    Private Sub ContentsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        ' Shown without blocking. As an owned form it is minimized and closed together with this
        ' form.
        Dim hlp As New frmHelpDLG
        hlp.Show()
        Me.AddOwnedForm(hlp)
    End Sub

    Private Sub cmdSelectDBLoc_Click(sender As System.Object, e As System.EventArgs)

    End Sub
End Class
