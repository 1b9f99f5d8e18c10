' Administers two kinds of general ledger attributes on a two-tab WPF page: account types, which
' carry lower and upper account-number limits, and GL defaults. Every load and change goes through
' remote interfaces obtained with Activator.GetObject at the address in locationURI. Loaded rows
' are copied into dtAccountType or dtGLDefaults; these tables back ListBox1 and are read by index
' when an item is picked. Changing tabs calls loadPage, which rearranges the shared edit fields,
' reloads the matching table and clears the fields through read_attributes. The New, Update and
' Delete handlers check the user type, validate the input, call the remote insert, update or
' remove method with the type string gl_acc_type or gl_defaults, and then reload the page so the
' list shows the server's data.
Imports SharedFunctions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Class acc_admin_attributes_page
    Inherits System.Windows.Controls.Page
    ''' <summary>
    ''' Holds the account types returned by the server. Its DefaultView is the list source on the
    ''' account types tab, so a list index is also a row index here.
    ''' </summary>
    Private dtAccountType As New DataTable
    ''' <summary>
    ''' Holds the GL defaults returned by the server, bound and indexed the same way as
    ''' dtAccountType on the defaults tab.
    ''' </summary>
    Private dtGLDefaults As New DataTable

    ''' <summary>
    ''' Set by the caller and passed unchanged as the second argument to both remote load calls;
    ''' nothing else on this page reads it.
    ''' </summary>
    Private m_UserS As String

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value

        End Set
    End Property
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString _
    & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Stays 0 until Page_Loaded sets it to 1. While it is 0, TabControl1_SelectionChanged ignores
    ''' tab changes, so selection events raised before the page has loaded do not start a remote
    ''' load.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Fills the status bar, turns on tab handling and loads whichever tab is selected when the
    ''' page appears.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        lf = 1
        Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
        Dim tabName As String = item.Name.ToString
        loadPage(tabName)
    End Sub
    Private Sub statBarSettings()
        Try

            Me.lblStatus.Foreground = Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            ' The > comparison with an empty string is true for any non-empty company name, so a
            ' name of North Branch shows Company: North Branch in dark blue. An empty name
            ' switches the text to red and shows a warning instead.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            End If
        Catch ex As Exception
            ' A failure while reading settings is logged through ErrorMsgWrite, so it does not
            ' stop the page from loading.
            Dim msg As String
            msg = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try

    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Opens the administration form modally and disposes it after it closes, whichever button
        ' closed it.
        Dim f As New frmAdmin

        If f.ShowDialog = Windows.Forms.DialogResult.OK Then


        End If
        f.Dispose()


    End Sub
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Goes back when there is navigation history. With no history there is nothing to go
            ' back to, so it navigates to the home page explicitly.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                Dim Win1 As System.Windows.Navigation.NavigationService
                Win1 = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                Win1.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try


    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shuts down the whole application, not just this page.
        System.Windows.Application.Current.Shutdown()

    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shown modelessly, so this page stays usable while the form is open.
        Dim form As New frmAbout
        form.Show()

    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()

        Try
            Dim Win1 As System.Windows.Navigation.NavigationService
            Win1 = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' Navigates this page's host to the manual address from settings. A malformed address
            ' makes the Uri constructor throw, and that error is logged below.
            Win1.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)


        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Same close behaviour as mnuClose_Click.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                Dim Win1 As System.Windows.Navigation.NavigationService
                Win1 = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                Win1.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try

    End Sub
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Skipped until Page_Loaded has run; see lf.
        If lf = 0 Then Return

        Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
        Dim tabName As String = item.Name.ToString
        loadPage(tabName)

    End Sub
    ''' <summary>
    ''' Resets the shared edit area to its one-field layout and shows the Lower and Upper fields
    ''' only for account types. It then loads the table for the selected tab and clears the fields
    ''' through read_attributes. After a successful call, the insert, update and delete helpers
    ''' leave the wait cursor in place, and this method puts the arrow back at its end.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        Me.Cursor = Cursors.Wait
        Me.lbl2.Visibility = Windows.Visibility.Collapsed
        Me.lbl3.Visibility = Windows.Visibility.Collapsed
        Me.txt2.Visibility = Windows.Visibility.Collapsed
        Me.txt3.Visibility = Windows.Visibility.Collapsed


        ' Tab names are compared as exact strings against the TabItem names. Any other tab gets
        ' only the reset and clear steps.
        If tabName = "TabPageAccountTypes" Then
            Me.lbl2.Visibility = Windows.Visibility.Visible
            Me.lbl3.Visibility = Windows.Visibility.Visible
            Me.lbl2.Text = "Lower"
            Me.lbl2.ToolTip = "Account range must not overlap"
            Me.lbl3.Text = "Upper"
            Me.lbl3.ToolTip = "Account range must not overlap"
            Me.txt2.Visibility = Windows.Visibility.Visible
            Me.txt3.Visibility = Windows.Visibility.Visible

            loadAccountTypes()

        ElseIf tabName = "TabPageAccountDefaults" Then
            loadGLDefaults()

        End If


        read_attributes()
        Me.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Clears the description and lower-limit fields and sets txtSelectedItem back to a width of
    ''' 225, so no values from an earlier selection remain after a reload or change.
    ''' </summary>
    Private Sub read_attributes()
        Dim tabName As String
        Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
        tabName = item.Name.ToString
        ' Outside the account types tab, the lower-limit field and its label stay hidden.
        If tabName <> "TabPageAccountTypes" Then Me.txt2.Visibility = Windows.Visibility.Collapsed
        Me.txtSelectedItem.Width = 225
        If tabName <> "TabPageAccountTypes" Then Me.lbl2.Visibility = Windows.Visibility.Collapsed
        Me.txtSelectedItem.Text = ""
        Me.txt2.Text = ""
        Try
            If tabName = "TabPageAccountTypes" Then

            ElseIf tabName = "TabPageAccountDefaults" Then


            End If
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , " & "Error - unable to load inventory attributes"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Copies the picked row into the edit fields. The list index is used directly as a row index
    ''' into the table; this holds because the list is bound to the unsorted DefaultView of that
    ''' same table. Picking the third item reads Rows(2).
    ''' </summary>
    Private Sub ListBox1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Index As Integer
        Index = Me.ListBox1.SelectedIndex

        ' A negative index means there is no selection, such as after the list is rebound on
        ' reload, so nothing is copied.
        If Index < 0 Then Exit Sub
        Dim tabName As String
        Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
        tabName = item.Name.ToString

        If tabName = "TabPageAccountTypes" Then
            Me.txtSelectedItem.Text = dtAccountType.Rows(Index).Item("TypeDesc")
            Me.txt2.Text = dtAccountType.Rows(Index).Item("LowerLimit")
            Me.txt3.Text = dtAccountType.Rows(Index).Item("UpperLimit")


        ElseIf tabName = "TabPageAccountDefaults" Then
            Me.txtSelectedItem.Text = dtGLDefaults.Rows(Index).Item("Description")


        End If
        ' Marks the routed event handled so it does not bubble up to TabControl1, whose
        ' SelectionChanged handler would otherwise treat it as a tab change and reload the page.
        e.Handled = True

    End Sub
    ''' <summary>
    ''' Inserts one attribute row on the server with the given type string and two integer codes. On
    ''' failure it logs the error, restores the arrow cursor and returns False, so the caller stops
    ''' before reloading. On success it returns True and leaves the wait cursor for the caller's
    ''' loadPage to reset.
    ''' </summary>
    Private Function adminGLAttributeInsert(ByVal Attribute As String, ByVal Type As String, ByVal CodeID1 As Integer, _
                                            ByVal CodeID2 As Integer) As Boolean
        Try
            Me.Cursor = Cursors.Wait
            Dim obj1 As rem_gen.IadminAccounts
            obj1 = CType(Activator.GetObject(GetType(rem_gen.IadminAccounts), locationURI), rem_gen.IadminAccounts)

            obj1.insertGLAttribute(Attribute, Type, "", CodeID1, CodeID2)


            obj1 = Nothing
            Return True

        Catch ex As Exception
            Dim msg As String
            msg = Title + ",  " + "Error - unable to insert new " & Attribute & " type"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Me.Cursor = Cursors.Arrow
            Return False


        End Try
    End Function
    ''' <summary>
    ''' Removes the attribute with the given id under the given type string. It follows the same
    ''' True/False and cursor rules as adminGLAttributeInsert.
    ''' </summary>
    Private Function adminGLAttributeDelete(ByVal AttributeID As Integer, ByVal Type As String) As Boolean
        Me.Cursor = Cursors.Wait
        Try
            Dim obj1 As rem_gen.IadminAccounts = CType(Activator.GetObject(GetType(rem_gen.IadminAccounts), locationURI), rem_gen.IadminAccounts)

            obj1.removeGLAttribute(AttributeID, Type)
            obj1 = Nothing
            Return True

        Catch ex As Exception
            Dim msg As String
            msg = Title & ", " & "Error - unable to delete Account " & Type & " type."
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Me.Cursor = Cursors.Arrow
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Sends a new description and two codes for an existing attribute id. It follows the same
    ''' True/False and cursor rules as the insert and delete helpers.
    ''' </summary>
    Private Function adminGLAttributeUpdate(ByVal AttributeID As Integer, ByVal Type As String, ByVal Description As String, _
           ByVal CodeID1 As Integer, ByVal CodeID2 As Integer) As Boolean
        Me.Cursor = Cursors.Wait
        Try
            Dim obj1 As rem_gen.IadminAccounts = CType(Activator.GetObject(GetType(rem_gen.IadminAccounts), locationURI), rem_gen.IadminAccounts)
            obj1.updateGLAttribute(AttributeID, Type, Description, CodeID1, CodeID2)
            obj1 = Nothing
            Return True

        Catch ex As Exception
            Dim msg As String
            msg = Title & ", " & "Error - unable to delete Account " & Type & " type."
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Me.Cursor = Cursors.Arrow
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Fetches the account types for the current user and binds them. Each item displays the
    ''' AccountRange column and carries TypeID as its SelectedValue, which the update and delete
    ''' handlers send as the attribute id.
    ''' </summary>
    Private Sub loadAccountTypes()
        Dim Obj1 As rem_gen.IglAccountsform

        'loads the selection for accounts form

        Try
            Obj1 = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            dtAccountType.Clear()
            ' Copy gives the page its own table, detached from the returned DataSet. Clear runs
            ' first on the previous table, so if the remote call fails the list, still bound to
            ' that table's view, shows empty rather than old rows.
            dtAccountType = Obj1.loadGLTypeandCurrency(My.Settings.UserID, m_UserS).Tables(0).Copy

            Me.ListBox1Header.Text = "Account Types Loaded"
            Me.ListBox1.SelectedValuePath = "TypeID"
            Me.ListBox1.DisplayMemberPath = "AccountRange"
            Me.ListBox1.ItemsSource = dtAccountType.DefaultView

        Catch ex As Exception
            Dim msg As String
            msg = Title + " Database error - unable to load AccountTypes.  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)


        End Try

    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only user type 2 may add attributes; the update and delete handlers use the same check.
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If
        Dim tabName As String
        Dim p As Integer

        Try


            Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
            tabName = item.Name.ToString

            If Me.txtSelectedItem.Text = "" Then
                MsgBox("Enter value", MsgBoxStyle.OkOnly, Title)
                Me.txtSelectedItem.Focus()
                Return
            End If
            If tabName = "TabPageAccountTypes" Then
                If Me.txtSelectedItem.Text = "" Then Return

                ' Rejects a description that matches an existing one when case is ignored.
                ' Entering assets when Assets exists is refused before any server call.
                For p = 0 To dtAccountType.Rows.Count - 1
                    If String.Compare(txtSelectedItem.Text, dtAccountType.Rows(p).Item("TypeDesc"), True) = 0 Then
                        MsgBox("Account type exists. ", MsgBoxStyle.Exclamation, Title)
                        Me.txtSelectedItem.Focus()
                        Return

                    End If
                Next

                ' Both limits must pass WholeNumber.valid before the CType conversions below,
                ' which would throw on non-numeric text.
                If WholeNumber.valid(txt2.Text) = False Then
                    MessageBox.Show("Account range must be an integer", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                    Return


                End If
                If WholeNumber.valid(txt3.Text) = False Then
                    MessageBox.Show("Account range must be an integer", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                    Return


                End If

                ' A separate handler, so a failed insert is reported with its own message and
                ' returns before loadPage, leaving the list as it was.
                Try

                    Me.Cursor = Cursors.Wait
                    Dim obj1 As rem_gen.IadminAccounts
                    obj1 = CType(Activator.GetObject(GetType(rem_gen.IadminAccounts), locationURI), rem_gen.IadminAccounts)
                    ' Account types are inserted here directly rather than through
                    ' adminGLAttributeInsert, with the lower and upper limits passed as CodeID1
                    ' and CodeID2.
                    obj1.insertGLAttribute(Me.txtSelectedItem.Text, "gl_acc_type", "", CType(Me.txt2.Text, Integer), CType(Me.txt3.Text, Integer))
                    obj1 = Nothing

                Catch ex As Exception
                    Dim ErrMsg As String = "Database error - unable to insert new Account AccountType.  "
                    ErrorMsgWrite.WriteMsg(ErrMsg, ex.Message, True)
                    Me.Cursor = Cursors.Arrow
                    Return

                End Try

            ElseIf tabName = "TabPageAccountDefaults" Then
                ' The same case-insensitive duplicate check, made against the default
                ' descriptions.
                For p = 0 To dtGLDefaults.Rows.Count - 1
                    If String.Compare(txtSelectedItem.Text, dtGLDefaults.Rows(p).Item("Description"), True) = 0 Then
                        MsgBox("Gl default exists. ", MsgBoxStyle.Exclamation, Title)
                        Me.txtSelectedItem.Focus()
                        Return
                    End If
                Next
                ' Defaults have no range, so both codes are 0.
                If adminGLAttributeInsert(Me.txtSelectedItem.Text, "gl_defaults", 0, 0) = False Then Return

            End If
            ' Reloading refreshes the list from the server and clears the fields, so the new entry
            ' appears and the input is emptied.
            loadPage(item.Name.ToString)

        Catch ex As Exception
            Dim msg As String
            msg = Title + " , " + "Error - unable to load inventory attributes"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim answer As String
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' The confirmation comes before any validation, so a user may confirm and then still be
        ' stopped by a missing value or a bad limit.
        answer = CType(MessageBox.Show("Update Value?", Title, MessageBoxButton.OKCancel, MessageBoxImage.Question), String)
        If answer <> MessageBoxResult.OK Then Return

        Try
            If Me.txtSelectedItem.Text = "" Then
                MsgBox("Select value", MsgBoxStyle.OkOnly, Title)
                Me.txtSelectedItem.Focus()
                Return
            End If
            If Me.ListBox1.SelectedIndex < 0 Then Exit Sub
            Dim tabName As String
            Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
            tabName = item.Name.ToString

            If tabName = "TabPageAccountTypes" Then
                If WholeNumber.valid(txt2.Text) = False Then
                    MessageBox.Show("Account range must be an integer", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                    Return


                End If
                If WholeNumber.valid(txt3.Text) = False Then
                    MessageBox.Show("Account range must be an integer", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                    Return


                End If

                If ListBox1.SelectedIndex < 0 Then Return
                ' SelectedValue is the TypeID of the picked account type. The limit texts are
                ' converted to the helper's Integer parameters in the call; they were checked as
                ' whole numbers just above.
                If adminGLAttributeUpdate(Me.ListBox1.SelectedValue, "gl_acc_type", Me.txtSelectedItem.Text, Me.txt2.Text, _
                                            Me.txt3.Text) = False Then Return


            ElseIf tabName = "TabPageAccountDefaults" Then
                If Me.ListBox1.SelectedIndex < 0 Then Exit Sub
                ' The default whose DefaultID is 1 cannot be changed; the delete handler refuses
                ' it the same way.
                If ListBox1.SelectedValue = 1 Then
                    MsgBox("No defaults value cannot be updated", MsgBoxStyle.OkOnly, Title)
                    Exit Sub

                End If
                If Me.txtSelectedItem.Text = "" Then
                    MsgBox("Select Value?", MsgBoxStyle.OkOnly, Title)
                    Exit Sub
                End If

                ' For defaults only the description changes, so both codes are sent as 0.
                If adminGLAttributeUpdate(Me.ListBox1.SelectedValue, "gl_defaults", Me.txtSelectedItem.Text, 0, 0) = False Then Exit Sub

            End If
            ' loadPage already ends by calling read_attributes, so the call after it only clears
            ' the fields a second time.
            loadPage(tabName)
            read_attributes()

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , " & "Error - unable to update attribute"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim answer As String
        If My.Settings.UserType <> 2 Then
            MessageBox.Show("You do not have permission for this action", Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' Asks through MsgBox rather than MessageBox; only an OK answer continues.
        answer = CType(MsgBox("Delete Attribute?", MsgBoxStyle.OkCancel, Me.Title), String)
        If answer <> MsgBoxResult.Ok Then Return

        Try

            If Me.txtSelectedItem.Text = "" Then
                MsgBox("Select value", MsgBoxStyle.OkOnly, Title)
                Me.txtSelectedItem.Focus()
                Return
            End If
            If Me.ListBox1.SelectedIndex < 0 Then Exit Sub
            Dim tabName As String
            Dim item As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
            tabName = item.Name.ToString

            If tabName = "TabPageAccountTypes" Then
                ' Account types have no protected id, unlike defaults, so any selected type is
                ' sent for removal.
                If adminGLAttributeDelete(Me.ListBox1.SelectedValue, "gl_acc_type") = False Then Exit Sub


            ElseIf tabName = "TabPageAccountDefaults" Then
                If Me.ListBox1.SelectedIndex < 0 Then Exit Sub
                ' DefaultID 1 is refused here, as it is in btnUpdate_Click.
                If ListBox1.SelectedValue = 1 Then
                    MsgBox("No defaults value cannot be deleted", MsgBoxStyle.OkOnly, Title)
                    Exit Sub

                End If
                If adminGLAttributeDelete(Me.ListBox1.SelectedValue, "gl_defaults") = False Then Exit Sub


            End If
            ' Reloads so the removed entry disappears and the fields are cleared.
            loadPage(tabName)
            read_attributes()

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title & " , " & "Error - unable to update attribute"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Fetches the GL defaults for the current user and binds them with Description displayed and
    ''' DefaultID as SelectedValue. That id is what the update and delete handlers send and what
    ''' they compare with 1. dtGLDefaults is cleared before the call, so a failed load leaves the
    ''' list empty.
    ''' </summary>
    Private Sub loadGLDefaults()
        Dim obj1 As rem_gen.IglAccountsform
        dtGLDefaults.Clear()

        Try
            Me.ListBox1Header.Text = "Defaults"

            obj1 = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

            dtGLDefaults = obj1.loadGLdefaults(My.Settings.UserID, m_UserS).Tables(0).Copy
            Me.ListBox1.DisplayMemberPath = "Description"
            Me.ListBox1.SelectedValuePath = "DefaultID"
            Me.ListBox1.ItemsSource = dtGLDefaults.DefaultView
            Me.ListBox1Header.Text = "Defaults"
            obj1 = Nothing

        Catch ex As Exception
            Dim msg As String
            msg = Title + " ,  " + "Error - unable to read GL defaults.   "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub

    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub
End Class
