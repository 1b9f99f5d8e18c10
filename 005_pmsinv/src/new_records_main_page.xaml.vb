' Shows summary counts from a remote inventory server and lets the user refresh a locally cached
' copy of item attribute data. On load, the status bar is filled from saved settings and then the
' counts are fetched. Refresh first downloads and saves the attribute data set, then fetches the
' counts again. Both server calls go through remoting proxies at the address in locationURI and
' send the user ID along with m_UserS. UserS should therefore be set before the page loads. Close
' and OK leave the page the same way.
Imports System
Imports System.IO
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Navigation
Imports rem_gen

Public Class new_records_main_page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    Dim m_UserS As String
    Private lf As Integer

    ''' <summary>
    ''' Write-only; the value is only passed on to the server calls, and if it is never set they
    ''' receive Nothing.
    ''' </summary>
    Public WriteOnly Property UserS() As String

        Set(ByVal value As String)
            m_UserS = value
        End Set

    End Property

    Private Sub NewRecordsPage_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        getRecordsCount()
    End Sub


#Region "Initial application load and action"

    ''' <summary>
    ''' Fills the four count labels from the first row of the table the server returns.
    ''' </summary>
    Private Sub getRecordsCount()
        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim srv As IInventoryForm = DirectCast(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            Dim invData As New glExtTransactionsdata
            invData.fromDate = Now
            invData.tillDate = Now
            invData.intEntity = 1

            Dim dt As New DataTable

            ' The table needs at least one row with the InvCount, LocCountInv, LocCountQA and
            ' LocCountVMI columns; an empty table or a missing column throws, the catch reports
            ' it, and the labels keep their earlier text.
            dt = srv.Count(invData, My.Settings.UserID, m_UserS)

            txtBk_InvRecords.Text = "Inventory Items Count: " & dt.Rows(0).Item("InvCount").ToString
            txtBk_LocCount_Inv.Text = "Locations Count (Inv): " & dt.Rows(0).Item("LocCountInv").ToString
            txtBk_LocCount_QA.Text = "Locations Count (QA): " & dt.Rows(0).Item("LocCountQA").ToString
            txtBk_LocCount_VMI.Text = "Locations Count (VMI): " & dt.Rows(0).Item("LocCountVMI").ToString

        Catch ex As Exception

            Dim strMsg As String = Me.Title & "   Error - unable to get records count "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try


    End Sub


    Private Sub statBarSettings()
        Try

            ' The colour is reset on every call so that the red set below for a missing company is
            ' cleared once a company exists.
            lblStatus.Foreground = Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)

            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            ' The two tests are exclusive for any value, Nothing included, because VB compares
            ' Nothing as an empty string, so exactly one branch sets the text.
            If My.Settings.AccountName > "" Then

                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            End If

            If My.Settings.AccountName = "" Then

                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            End If

        Catch ex As Exception

            Dim strMsg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)

        End Try

    End Sub

#End Region

#Region "Menu definitions"

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim FM As New frmAdmin
        If FM.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        FM.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            ' Returns to the previous journal entry when there is one; otherwise, such as when the
            ' page was the first one shown, it goes to the home page.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navigator As NavigationService = NavigationService.GetNavigationService(Me)
                navigator.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If


        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim hlpDLG As New frmHelpDLG

        hlpDLG.Show()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim hlpDLG As New frmAbout

        hlpDLG.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

#End Region

#Region "Help Module"


    Private Sub getHelpFile()
        Try

            Dim navigator As NavigationService = NavigationService.GetNavigationService(Me)
            ' New Uri(String) accepts only an absolute address, so a relative manualURL throws and
            ' is reported below; the True argument asks WPF to sandbox the external content.
            navigator.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)


        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub

#End Region

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navigator As NavigationService = NavigationService.GetNavigationService(Me)
                navigator.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If
        Catch ex As Exception

            Dim strMsg As String = Me.Title & " , Error  - unable to close company details "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)

        End Try
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The Boolean result is ignored, so the counts are fetched again even when loading the
        ' attributes failed.
        loadValueRanges()
        getRecordsCount()
    End Sub

#Region "Table data"

    Private Function loadValueRanges() As Boolean


        Try

            Dim srv As Iadministration = DirectCast(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)

            Dim dsAttr As New DataSet
            ' Copy gives a separate data set with the same schema and data as the one returned by
            ' the server.
            dsAttr = srv.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            ' A failure to save is reported separately and still lets the function return True;
            ' only a failure to load returns False.
            Try
                ' Writing the schema with the data lets the file be read back with its tables and
                ' column types, and it replaces any earlier file in the application folder.
                dsAttr.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strMsg As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            End Try

        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)

            Return False

        End Try

        Return True

    End Function

#End Region

End Class
