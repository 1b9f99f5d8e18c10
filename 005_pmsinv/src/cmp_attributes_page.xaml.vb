' A WPF page on which administrators maintain server-side lookup lists: item categories, shipment
' methods, materials, customer regions and types, job cost and reject types, and equipment types.
' Each tab change runs loadPage. loadPage fetches the needed DataSet through a .NET Remoting proxy
' at locationURI, but only when the cached copy has no tables. It then calls read_attributes,
' which binds ListBox1 (and ListBox2 on two tabs) and shows only the fields that tab uses. Picking
' a row copies its values into the edit boxes, and the New, Update and Delete buttons call an
' insert, update or remove helper. When that call succeeds, the handler clears the matching cache
' and calls loadPage to refetch. Every remote call sends My.Settings.UserID together with m_UserS,
' which is set through the write-only UserS property.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Navigation



Imports System.Math
Imports System.ComponentModel

Imports rem_gen
Imports SharedFunctions
Imports System.Xml
Imports System.IO
Partial Public Class cmp_attribues_page
    Inherits Page


    ''' <summary>
    ''' Cache of the item attribute lists: tables 0, 2, 7 and 8 feed the Category, Material and
    ''' Production tabs. An empty Tables collection is the signal to refetch, so clearing it after a
    ''' change forces the next loadPage to call the server again.
    ''' </summary>
    Private dsAttributesCache As DataSet = New DataSet
    ''' <summary>
    ''' Cache of order-entry attributes; only table 1 (ship methods, with ShipMethod, StdCharge and
    ''' ShipMethodID columns) is read on this page. It is refetched only when its Tables collection
    ''' is empty.
    ''' </summary>
    Private dsOeCache As DataSet = New DataSet
    ''' <summary>
    ''' Cache of customer defaults: table 0 holds customer types and table 2 holds regions. It
    ''' follows the same empty-means-reload rule as the other caches.
    ''' </summary>
    Private dsCustTypeStatus As DataSet = New DataSet
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Equipment types. Unlike the DataSet caches, this table is replaced on every visit to the
    ''' Equipment tab.
    ''' </summary>
    Private dtWorkstationtypes As DataTable = New DataTable
    ''' <summary>
    ''' Sent as the second user argument of every remote call on this page, after
    ''' My.Settings.UserID. It can only be set from outside, through UserS.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until Page_Loaded sets it to 1. TabControl1_SelectionChanged returns early while it
    ''' is 0, so selection events raised before the page has loaded do not start a load.
    ''' </summary>
    Private lf As Integer

    ''' <summary>
    ''' Fills the status bar, then loads whichever tab is selected at startup, because the
    ''' SelectionChanged handler ignored any selection made before this point.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)

        statBarSettings()
        lf = 1
        Dim selectedTab As TabItem = TabControl1.SelectedItem
        loadPage(selectedTab.Name.ToString) ''load data

    End Sub
    ''' <summary>
    ''' Writes user and company details into the status bar. Any non-empty account name passes the
    ''' &gt; "" test, while an empty one turns the label red. Errors are logged rather than raised,
    ''' so a settings problem does not stop the page from loading.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            lblStatus.Foreground = Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Opens the connection dialog modally. Its result is not used, and the form is disposed once
    ''' it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frm As New frmAdmin
        If (frm.ShowDialog() = Forms.DialogResult.OK) Then

        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the previous page in the navigation journal, or to HomePage.xaml when the journal
    ''' has no back entry.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nsMaster As NavigationService = NavigationService.GetNavigationService(Me)
                nsMaster.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the whole application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAbout
        frm.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Opens the manual in this page's navigation frame. The single-argument Uri constructor needs
    ''' manualURL to be absolute. UriKind.Absolute is passed as the navigation state, and True asks
    ''' for external content to be sandboxed. Any failure, including a malformed URL, is logged.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nsMaster As NavigationService = NavigationService.GetNavigationService(Me)
            nsMaster.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same exit route as mnuClose: back in the journal, or to HomePage.xaml when there is nothing
    ''' to go back to.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nsMaster As NavigationService = NavigationService.GetNavigationService(Me)
                nsMaster.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Fetches the item attribute DataSet only when the cache is empty, so repeated tab switches
    ''' reuse it. Returns False only when the fetch throws. loadPage ignores the result, and
    ''' read_attributes then logs the missing table when it tries to bind.
    ''' </summary>
    Private Function loadAttributesCache() As Boolean
        Dim iad As Iadministration
        Try

            If dsAttributesCache.Tables.Count = 0 Then

                ' Activator.GetObject only builds a remoting proxy; the server is first contacted
                ' by loadItemTypeClass, so connection errors surface on that call inside this Try.
                iad = Activator.GetObject(GetType(Iadministration), locationURI)
                ' Copy keeps a separate DataSet, with structure and rows, as the cache.
                dsAttributesCache = iad.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
                ' A failed local save is logged but does not fail the load, because the data is
                ' already in the cache by then.
                Try  ''write ds to local pc
                    ' Writes schema and data to inv_attributes.xml in the application folder,
                    ' replacing the file on each fresh fetch.
                    dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)

                Catch ex As Exception
                    Dim strError As String = Me.Title & ", Error  - unable to save attributes locally  "
                    ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
                End Try

            End If

        Catch ex As Exception
            Dim strError As String = Me.Title & ", Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Fetches the order-entry attributes only when the cache is empty. A failure is logged and
    ''' leaves the cache empty, so the next loadPage tries again.
    ''' </summary>
    Private Sub loadAttributesCacheOE()
        Dim iadm As Iadministration = Activator.GetObject(GetType(Iadministration), locationURI)

        Try
            If dsOeCache.Tables.Count = 0 Then
                dsOeCache = iadm.oeAttributesload(My.Settings.UserID, m_UserS).Copy
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & ",  Error - unable to read oe attributes   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same fetch-once rule for customer types and regions, but through the customer admin
    ''' interface.
    ''' </summary>
    Private Sub loadCustomerTypesStatusRegion()
        Try
            If dsCustTypeStatus.Tables.Count = 0 Then

                Dim iadm As IadminCustomer = Activator.GetObject(GetType(IadminCustomer), locationURI)
                dsCustTypeStatus = iadm.Attributes(My.Settings.UserID, m_UserS).Copy

            End If

        Catch ex As Exception
            Dim strError As String = "AccAdministration ,  Error - unable to read Customer defaults.   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the list boxes for the selected tab. It first collapses every optional control and
    ''' blanks the edit boxes, then shows only what the tab needs, so no field from a previous tab
    ''' stays visible or keeps stale text. Each tab reads a fixed table index, and a missing table
    ''' throws here and is logged.
    ''' </summary>
    Private Sub read_attributes()
        Dim selectedTab As TabItem = TabControl1.SelectedItem
        Dim tabName As String = selectedTab.Name.ToString
        txt2.Visibility = Windows.Visibility.Collapsed
        txtSelectedItem.Width = 225
        lbl2.Visibility = Windows.Visibility.Collapsed

        txtSelectedItem.Text = ""
        txt2.Text = ""

        ListBox2Panel.Visibility = Windows.Visibility.Collapsed
        ListBox2ToolBar.Visibility = Windows.Visibility.Collapsed
        ListBox2.Visibility = Windows.Visibility.Collapsed
        ListBox2Header.Visibility = Windows.Visibility.Collapsed
        txtSelectedItem2.Width = 225
        txtSelectedItem2.Text = ""
        txt2ListBox2.Visibility = Windows.Visibility.Collapsed
        lbl2ListBox2.Visibility = Windows.Visibility.Collapsed

        Try
            If tabName = "TabPageCategory" Then
                ' Lists are bound to DefaultView, but the selection handlers turn SelectedIndex
                ' back into a table row number, so the view has to keep the table's row order.
                ListBox1.DisplayMemberPath = "ItemType"
                ListBox1.SelectedValuePath = "ItemTypeID"
                ListBox1.ItemsSource = dsAttributesCache.Tables(0).DefaultView

            ElseIf tabName = "TabPageShipmentMethods" Then
                ' A narrower name box leaves room for the Cost field shown in txt2.
                txtSelectedItem.Width = 150
                ' The list shows the Both column, while picking a row reads ShipMethod and
                ' StdCharge from the same row.
                ListBox1.DisplayMemberPath = "Both"
                ListBox1.SelectedValuePath = "ShipMethodID"
                ListBox1.ItemsSource = dsOeCache.Tables(1).DefaultView
                txt2.Visibility = Windows.Visibility.Visible
                lbl2.Visibility = Windows.Visibility.Visible
                lbl2.Text = "Cost"
                lbl2.ToolTip = "Standard charge in company currency"

            ElseIf tabName = "TabPageMaterial" Then
                ListBox1.DisplayMemberPath = "ItemMaterial"
                ListBox1.SelectedValuePath = "ItemMaterialID"
                ListBox1.ItemsSource = dsAttributesCache.Tables(2).DefaultView

            ElseIf tabName = "TabPageCustomerRegion" Then
                ListBox1.DisplayMemberPath = "Region"
                ListBox1.SelectedValuePath = "RegionID"
                ' Regions come from table 2 of the customer cache, and customer types come from
                ' table 0 and are shown in the second list.
                ListBox1.ItemsSource = dsCustTypeStatus.Tables(2).DefaultView

                ListBox2Panel.Visibility = Windows.Visibility.Visible
                ListBox2ToolBar.Visibility = Windows.Visibility.Visible
                ListBox2.Visibility = Windows.Visibility.Visible
                ListBox2Header.Visibility = Windows.Visibility.Visible
                ListBox2.DisplayMemberPath = "CustomerType"
                ListBox2.SelectedValuePath = "CustomerTypeID"
                ListBox2.ItemsSource = dsCustTypeStatus.Tables(0).DefaultView

            ElseIf tabName = "TabPageProduction" Then
                txtSelectedItem.Width = 150
                ListBox1.DisplayMemberPath = "Both"
                ListBox1.SelectedValuePath = "TypeID"
                ' Job cost types come from table 7 and reject types from table 8. Each has a name
                ' column and a Code column, edited through txt2 and txt2ListBox2.
                ListBox1.ItemsSource = dsAttributesCache.Tables(7).DefaultView
                txt2.Visibility = Windows.Visibility.Visible
                lbl2.Visibility = Windows.Visibility.Visible
                lbl2.Text = "Code"
                txtSelectedItem2.Width = 150

                ListBox2Panel.Visibility = Windows.Visibility.Visible
                ListBox2ToolBar.Visibility = Windows.Visibility.Visible
                ListBox2.Visibility = Windows.Visibility.Visible
                ListBox2Header.Visibility = Windows.Visibility.Visible
                ListBox2.DisplayMemberPath = "Both"
                ' No SelectedValuePath is set for ListBox2 on this tab, so the update and delete
                ' handlers read TypeID from the table row at the selected index instead of using
                ' SelectedValue.
                ListBox2.ItemsSource = dsAttributesCache.Tables(8).DefaultView
                txt2ListBox2.Visibility = Windows.Visibility.Visible
                lbl2ListBox2.Visibility = Windows.Visibility.Visible
                lbl2ListBox2.Text = "Code"

            ElseIf tabName = "TabPageEquipment" Then
                ListBox1.DisplayMemberPath = "WorkStationType"
                ListBox1.SelectedValuePath = "WorkStationTypeID"
                ' Bound to the separate table that loadWSAttributes replaces on each visit.
                ListBox1.ItemsSource = dtWorkstationtypes.DefaultView

            End If

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to load inventory attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Reloads on each tab change once the page has loaded.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        Dim selectedTab As TabItem = TabControl1.SelectedItem
        loadPage(selectedTab.Name.ToString) ''load data
    End Sub

    ''' <summary>
    ''' Makes sure the tab's data is in memory, sets the list headers, then always calls
    ''' read_attributes to rebind. This makes it the refresh step used after every insert, update
    ''' and delete. The Equipment tab refetches every time, while the other tabs reach the server
    ''' only when their cache has been cleared.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        ' The wait cursor set here, or earlier by the adminWS helpers, is turned back to the arrow
        ' by the last line of this method.
        Me.Cursor = Cursors.Wait
        If tabName = "TabPageCategory" Then
            loadAttributesCache()
            ListBox1Header.Text = "Item Inventory Category "


        ElseIf tabName = "TabPageShipmentMethods" Then
            loadAttributesCacheOE()

            ListBox1Header.Text = "Shipment Methods "

        ElseIf tabName = "TabPageMaterial" Then
            loadAttributesCache()
            ListBox1Header.Text = "Item Material of Construction"

        ElseIf tabName = "TabPageCustomerRegion" Then

            loadCustomerTypesStatusRegion()
            ListBox1Header.Text = "Regions"
            ListBox2Header.Text = "Customer Types"

        ElseIf tabName = "TabPageProduction" Then
            loadAttributesCache()
            ListBox1Header.Text = "Job Cost Types"
            ListBox2Header.Text = "Discrepancy / Reject Types"


        ElseIf tabName = "TabPageEquipment" Then
            ListBox1Header.Text = "Equipment Types"
            loadWSAttributes()

        End If
        read_attributes()
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Adds the text in txtSelectedItem to the selected tab's list. The steps are a permission
    ''' check, a non-empty check, a case-insensitive duplicate scan of the cached table, the server
    ''' insert, then clearing the cache and reloading. A failed insert leaves the cache as it was.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Only user type 2 may add, update or delete on this page, and the same test guards every
        ' edit button.
        If My.Settings.UserType <> 2 Then   ''Admin
            MessageBox.Show("You do not have permission for this action", Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Try
            Dim selectedTab As TabItem = TabControl1.SelectedItem
            Dim tabName As String = selectedTab.Name.ToString


            If txtSelectedItem.Text = "" Then
                MsgBox("Enter value", MsgBoxStyle.OkOnly, Title)
                txtSelectedItem.Focus()
                Exit Sub
            End If

            If tabName = "TabPageCategory" Then
                Dim i As Integer
                Dim newValue As String
                ' The duplicate test ignores case. With Fasteners already cached, typing fasteners
                ' makes String.Compare return 0, and the insert is refused.
                For i = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
                    newValue = dsAttributesCache.Tables(0).Rows(i).Item("ItemType")

                    If String.Compare(txtSelectedItem.Text, newValue, True) = 0 Then
                        MessageBox.Show("Attribute exists. ", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                        txtSelectedItem.Focus()
                        Exit Sub
                    End If

                Next i

                If adminAttributeInsert(txtSelectedItem.Text, "item_type") = False Then
                    Exit Sub
                End If
                ' Clearing the tables makes loadAttributesCache refetch during the reload at the
                ' end of this method.
                dsAttributesCache.Tables.Clear() ''force reload


            ElseIf tabName = "TabPageShipmentMethods" Then
                Dim i As Integer
                Dim newValue As String
                ' The scan is skipped when the order-entry cache has fewer than two tables, for
                ' example after a failed fetch, and the insert then goes ahead unchecked.
                If dsOeCache.Tables.Count >= 2 Then
                    For i = 0 To dsOeCache.Tables(1).Rows.Count - 1
                        newValue = dsOeCache.Tables(1).Rows(i).Item("ShipMethod")

                        If String.Compare(txtSelectedItem.Text, newValue, True) = 0 Then
                            MessageBox.Show("Ship Method exists. ", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                            txtSelectedItem.Focus()
                            Exit Sub
                        End If
                    Next i
                End If

                ' txt2 is checked here and then passed as the Decimal value argument, so text such
                ' as 12.50 reaches the server as 12.50.
                If verifyDecimal.valid(txt2.Text) = False Then
                    MessageBox.Show("Value must be in a ##.00 format", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                If adminAttributeInsert(txtSelectedItem.Text, "ship_method", txt2.Text) = False Then
                    Exit Sub
                End If
                dsOeCache.Tables.Clear()  ''force reload


            ElseIf tabName = "TabPageMaterial" Then
                Dim i As Integer
                Dim newValue As String
                For i = 0 To dsAttributesCache.Tables(2).Rows.Count - 1
                    newValue = dsAttributesCache.Tables(2).Rows(i).Item("ItemMaterial")

                    If String.Compare(txtSelectedItem.Text, newValue, True) = 0 Then
                        MessageBox.Show("Attribute exists. ", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                        txtSelectedItem.Focus()
                        Exit Sub
                    End If
                Next i

                If adminAttributeInsert(txtSelectedItem.Text, "item_material") = False Then
                    Exit Sub
                End If
                dsAttributesCache.Tables.Clear()

            ElseIf tabName = "TabPageCustomerRegion" Then

                If txtSelectedItem.Text = "" Then Exit Sub
                Dim i As Integer
                Dim newValue As String
                For i = 0 To dsCustTypeStatus.Tables(2).Rows.Count - 1
                    newValue = dsCustTypeStatus.Tables(2).Rows(i).Item("Region")

                    If String.Compare(txtSelectedItem.Text, newValue, True) = 0 Then
                        MessageBox.Show("Attribute exists. ", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                        txtSelectedItem.Focus()
                        Exit Sub
                    End If
                Next i

                If adminAttributeInsert(txtSelectedItem.Text, "cust_regions") = False Then
                    Exit Sub
                End If
                dsCustTypeStatus.Tables.Clear()

            ElseIf tabName = "TabPageProduction" Then
                ' Job cost types need a code, and duplicates are judged by Code in table 7 rather
                ' than by name. Two types may therefore share a name but not a code.
                If txt2.Text = "" Then
                    MsgBox("Enter code", MsgBoxStyle.OkOnly, Title)
                    Exit Sub
                End If
                Dim i As Integer
                Dim codeValue As String
                For i = 0 To dsAttributesCache.Tables(7).Rows.Count - 1
                    codeValue = dsAttributesCache.Tables(7).Rows(i).Item("Code")
                    If String.Compare(txt2.Text, codeValue, True) = 0 Then
                        MessageBox.Show("Attribute exists. ", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                        txtSelectedItem.Focus()
                        Exit Sub
                    End If
                Next i

                ' Value is 0 for these types, and the code goes in the Code argument.
                If adminAttributeInsert(txtSelectedItem.Text, "dc_type", 0, txt2.Text) = False Then
                    Exit Sub
                End If
                dsAttributesCache.Tables.Clear()


            ElseIf tabName = "TabPageEquipment" Then
                Dim i As Integer
                Dim newValue As String
                ' Equipment types are checked against the current table and inserted through the
                ' OBLELIO interface. No cache is cleared because loadPage refetches this table
                ' anyway.
                For i = 0 To dtWorkstationtypes.Rows.Count - 1
                    newValue = dtWorkstationtypes.Rows(i).Item("WorkStationType")

                    If String.Compare(txtSelectedItem.Text, newValue, True) = 0 Then
                        MessageBox.Show("Attribute exists. ", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                        txtSelectedItem.Focus()
                        Exit Sub
                    End If
                Next i
                If adminWSAttributeInsert(txtSelectedItem.Text, "oblelio_ws_type") = False Then
                    Exit Sub

                End If


            End If
            ' The reload refetches any cleared cache and, through read_attributes, rebinds the
            ' list and blanks the edit boxes.
            loadPage(selectedTab.Name.ToString) ''reload data


        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to load inventory attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Renames the entry selected in ListBox1, and for ship methods and job cost types also sends
    ''' the new charge or code. The user confirms before any input check, so an empty box is
    ''' reported only after OK.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If My.Settings.UserType <> 2 Then   ''Admin
            MessageBox.Show("You do not have permission for this action", Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim MsgStr As String
        ' The MsgBoxResult is stored in a String and compared with vbOK through VB's implicit
        ' conversions. Any answer other than OK leaves the data unchanged.
        MsgStr = MsgBox("Update Value?", MsgBoxStyle.OkCancel, Title)
        If MsgStr = vbOK Then
            '' "OK was selected."
            Try

                If txtSelectedItem.Text = "" Then
                    MsgBox("Select value", MsgBoxStyle.OkOnly, Title)
                    txtSelectedItem.Focus()
                    Exit Sub
                End If
                ' With nothing selected there is no id to send, so the method returns without a
                ' message.
                If ListBox1.SelectedIndex < 0 Then Exit Sub

                Dim selectedTab As TabItem = TabControl1.SelectedItem
                Dim tabName As String = selectedTab.Name.ToString

                If tabName = "TabPageCategory" Then
                    ' SelectedValue is the id column named by SelectedValuePath in
                    ' read_attributes, converted to the Integer parameter.
                    If adminAttributeUpdate(ListBox1.SelectedValue, "item_type", txtSelectedItem.Text) = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()
                ElseIf tabName = "TabPageShipmentMethods" Then
                    If verifyDecimal.valid(txt2.Text) = False Then
                        MessageBox.Show("Value must be in a ##.00 format", Title, MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                    ' txt2 becomes the new standard charge, and the code argument stays empty.
                    If adminAttributeUpdate(ListBox1.SelectedValue, "ship_method", txtSelectedItem.Text, txt2.Text) = False Then
                        Exit Sub
                    End If
                    dsOeCache.Tables.Clear()
                ElseIf tabName = "TabPageMaterial" Then
                    If adminAttributeUpdate(ListBox1.SelectedValue, "item_material", txtSelectedItem.Text) = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()
                ElseIf tabName = "TabPageCustomerRegion" Then
                    If adminAttributeUpdate(ListBox1.SelectedValue, "cust_regions", txtSelectedItem.Text) = False Then
                        Exit Sub
                    End If
                    dsCustTypeStatus.Tables.Clear()

                ElseIf tabName = "TabPageProduction" Then
                    If txt2.Text = "" Then
                        MsgBox("Select code", MsgBoxStyle.OkOnly, Title)
                        Exit Sub
                    End If

                    ' 0 fills the value slot so that the code can be passed as the fifth argument.
                    If adminAttributeUpdate(ListBox1.SelectedValue, "dc_type", txtSelectedItem.Text, 0, txt2.Text) = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()

                ElseIf tabName = "TabPageEquipment" Then
                    ' Equipment updates go through adminWSAttributeUpdate and clear no cache,
                    ' since loadPage refetches this table.
                    If adminWSAttributeUpdate(ListBox1.SelectedValue, "oblelio_ws_type", txtSelectedItem.Text) = False Then
                        Exit Sub
                    End If

                End If
                ' loadPage already ends with read_attributes, so this second call binds the lists
                ' and clears the edit boxes once more.
                loadPage(tabName)
                read_attributes()

            Catch ex As Exception
                Dim strError As String = Me.Title & " , Error - unable to update attribute"
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

            End Try


        Else
            '' "OK was Not selected."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Deletes the entry selected in ListBox1 by its SelectedValue id, after confirmation. As with
    ''' update, success clears the tab's cache and the page then reloads it.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If My.Settings.UserType <> 2 Then   ''Admin
            MessageBox.Show("You do not have permission for this action", Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim MsgStr As String
        MsgStr = MsgBox("Delete Attribute?", MsgBoxStyle.OkCancel, Title)
        If MsgStr = vbOK Then
            '' "OK was selected."
            Try

                If txtSelectedItem.Text = "" Then
                    MsgBox("Select value", MsgBoxStyle.OkOnly, Title)
                    txtSelectedItem.Focus()
                    Exit Sub
                End If
                If ListBox1.SelectedIndex < 0 Then Exit Sub

                Dim selectedTab As TabItem = TabControl1.SelectedItem
                Dim tabName As String = selectedTab.Name.ToString

                If tabName = "TabPageCategory" Then
                    If adminAttributeRemove(ListBox1.SelectedValue, "item_type") = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()
                ElseIf tabName = "TabPageShipmentMethods" Then
                    If adminAttributeRemove(ListBox1.SelectedValue, "ship_method") = False Then
                        Exit Sub
                    End If
                    dsOeCache.Tables.Clear()
                ElseIf tabName = "TabPageMaterial" Then
                    If adminAttributeRemove(ListBox1.SelectedValue, "item_material") = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()
                ElseIf tabName = "TabPageCustomerRegion" Then
                    If adminAttributeRemove(ListBox1.SelectedValue, "cust_regions") = False Then
                        Exit Sub
                    End If
                    dsCustTypeStatus.Tables.Clear()

                ElseIf tabName = "TabPageProduction" Then
                    If adminAttributeRemove(ListBox1.SelectedValue, "dc_type") = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()

                ElseIf tabName = "TabPageEquipment" Then
                    If adminWSAttributeRemove(ListBox1.SelectedValue, "oblelio_ws_type") = False Then
                        Exit Sub
                    End If
                    ' Only the rows are cleared here; loadPage then replaces the table with a
                    ' fresh one from the server.
                    dtWorkstationtypes.Clear()

                End If
                loadPage(tabName)
                read_attributes()

            Catch ex As Exception
                Dim strError As String = Me.Title & " , Error - unable to update attribute"
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

            End Try

        Else
            '' "OK was Not selected."
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Copies the picked row into the edit boxes. ndx indexes the cached table directly, which
    ''' gives the right row only while the bound DefaultView keeps the table's order.
    ''' </summary>
    Private Sub ListBox1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim ndx As Integer = ListBox1.SelectedIndex
        ' -1 arrives when the selection is cleared, for example when read_attributes rebinds the
        ' list.
        If ndx < 0 Then Exit Sub
        Dim selectedTab As TabItem = TabControl1.SelectedItem
        Dim tabName As String = selectedTab.Name.ToString
        If tabName = "TabPageCategory" Then
            txtSelectedItem.Text = dsAttributesCache.Tables(0).Rows(ndx).Item("ItemType")
        ElseIf tabName = "TabPageShipmentMethods" Then
            txtSelectedItem.Text = dsOeCache.Tables(1).Rows(ndx).Item("ShipMethod")
            ' The charge and code columns fill txt2 so that an update resends the current values
            ' unless the user edits them.
            txt2.Text = dsOeCache.Tables(1).Rows(ndx).Item("StdCharge")
        ElseIf tabName = "TabPageMaterial" Then
            txtSelectedItem.Text = dsAttributesCache.Tables(2).Rows(ndx).Item("ItemMaterial")
        ElseIf tabName = "TabPageCustomerRegion" Then
            txtSelectedItem.Text = dsCustTypeStatus.Tables(2).Rows(ndx).Item("Region")
        ElseIf tabName = "TabPageProduction" Then
            txtSelectedItem.Text = dsAttributesCache.Tables(7).Rows(ndx).Item("TypeDC")
            txt2.Text = dsAttributesCache.Tables(7).Rows(ndx).Item("Code")

        ElseIf tabName = "TabPageEquipment" Then
            txtSelectedItem.Text = dtWorkstationtypes.Rows(ndx).Item("WorkStationType")
        End If

        ' SelectionChanged is a routed event that bubbles. Marking it handled keeps the list's
        ' selection from reaching the parent TabControl as if the tab had changed.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The same copy-into-edit-box step for the second list, which is visible only on the Customer
    ''' Region and Production tabs.
    ''' </summary>
    Private Sub ListBox2_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ndx As Integer = ListBox2.SelectedIndex
        If ndx < 0 Then Exit Sub

        Dim selectedTab As TabItem = TabControl1.SelectedItem
        Dim tabName As String = selectedTab.Name.ToString
        If tabName = "TabPageCategory" Then

        ElseIf tabName = "TabPageShipmentMethods" Then

        ElseIf tabName = "TabPageMaterial" Then

        ElseIf tabName = "TabPageCustomerRegion" Then
            txtSelectedItem2.Text = dsCustTypeStatus.Tables(0).Rows(ndx).Item("CustomerType")
        ElseIf tabName = "TabPageProduction" Then
            txtSelectedItem2.Text = dsAttributesCache.Tables(8).Rows(ndx).Item("TypeRJ")
            txt2ListBox2.Text = dsAttributesCache.Tables(8).Rows(ndx).Item("Code")

        ElseIf tabName = "TabPageEquipment" Then
            txtSelectedItem2.Text = dtWorkstationtypes.Rows(ndx).Item("WorkStationType")

        End If

        e.Handled = True

    End Sub

    ''' <summary>
    ''' Adds an entry to the second list: customer types on the Customer Region tab, reject types on
    ''' the Production tab. No confirmation is asked, and an empty name returns without a message.
    ''' </summary>
    Private Sub btnNew2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If My.Settings.UserType <> 2 Then   ''Admin
                MsgBox("You do not have permission for this action", MsgBoxStyle.OkOnly, Title)
                Exit Sub
            End If
            Dim selectedTab As TabItem = TabControl1.SelectedItem
            Dim tabName As String = selectedTab.Name.ToString

            If txtSelectedItem2.Text = "" Then
                Exit Sub
            End If
            If tabName = "TabPageCategory" Then

            ElseIf tabName = "TabPageShipmentMethods" Then

            ElseIf tabName = "TabPageMaterial" Then

            ElseIf tabName = "TabPageCustomerRegion" Then
                Dim i As Integer
                Dim newValue As String
                For i = 0 To dsCustTypeStatus.Tables(0).Rows.Count - 1
                    newValue = dsCustTypeStatus.Tables(0).Rows(i).Item("CustomerType")

                    If String.Compare(txtSelectedItem2.Text, newValue, True) = 0 Then
                        MsgBox("Attribute exists. ", MsgBoxStyle.Exclamation, Title)
                        txtSelectedItem2.Focus()
                        Exit Sub
                    End If
                Next i
                ' As with the ListBox1 handlers, this clears the cache only after a successful
                ' insert.
                If adminAttributeInsert(txtSelectedItem2.Text, "cust_type") = False Then
                    Exit Sub
                End If
                dsCustTypeStatus.Tables.Clear()

            ElseIf tabName = "TabPageProduction" Then
                If txt2ListBox2.Text = "" Then
                    MsgBox("Enter code", MsgBoxStyle.OkOnly, Title)
                    Exit Sub
                End If

                Dim i As Integer
                Dim newValue As String
                ' Reject types are checked for duplicates by Code in table 8, ignoring case.
                For i = 0 To dsAttributesCache.Tables(8).Rows.Count - 1
                    newValue = dsAttributesCache.Tables(8).Rows(i).Item("Code")

                    If String.Compare(txt2ListBox2.Text, newValue, True) = 0 Then
                        MsgBox("Attribute exists. ", MsgBoxStyle.Exclamation, Title)
                        txtSelectedItem2.Focus()
                        Exit Sub
                    End If
                Next i

                ' scr_type entries use the same value and code slots as dc_type: value 0 and the
                ' code from txt2ListBox2.
                If adminAttributeInsert(txtSelectedItem2.Text, "scr_type", 0, txt2ListBox2.Text) = False Then
                    Exit Sub
                End If
                dsAttributesCache.Tables.Clear()

            ElseIf tabName = "TabPageEquipment" Then

            End If
            loadPage(selectedTab.Name.ToString) ''reload data


        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to load inventory attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Updates the entry picked in ListBox2. The id (CustomerTypeID or TypeID) is read from the
    ''' cached row at ListBox2.SelectedIndex rather than from SelectedValue.
    ''' </summary>
    Private Sub btnUpdate2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If My.Settings.UserType <> 2 Then   ''Admin
            MsgBox("You do not have permission for this action", MsgBoxStyle.OkOnly, Title)
            Exit Sub
        End If
        Dim MsgStr As String
        MsgStr = MsgBox("Update Value?", MsgBoxStyle.OkCancel, Title)
        If MsgStr = vbOK Then
            '' "OK was selected."
            Try

                If txtSelectedItem2.Text = "" Then
                    MsgBox("Select value", MsgBoxStyle.OkOnly, Title)
                    Exit Sub
                End If
                If ListBox2.SelectedIndex < 0 Then Exit Sub

                Dim selectedTab As TabItem = TabControl1.SelectedItem
                Dim tabName As String = selectedTab.Name.ToString

                If tabName = "TabPageCategory" Then
                ElseIf tabName = "TabPageShipmentMethods" Then
                ElseIf tabName = "TabPageMaterial" Then
                ElseIf tabName = "TabPageCustomerRegion" Then
                    If adminAttributeUpdate(dsCustTypeStatus.Tables(0).Rows(ListBox2.SelectedIndex)("CustomerTypeID"), "cust_type", txtSelectedItem2.Text) = False Then
                        Exit Sub
                    End If
                    dsCustTypeStatus.Tables.Clear()

                ElseIf tabName = "TabPageProduction" Then

                    ' Reject types send both the new name and the code from txt2ListBox2, while
                    ' the value slot stays 0.
                    If adminAttributeUpdate(dsAttributesCache.Tables(8).Rows(ListBox2.SelectedIndex)("TypeID"), "scr_type", txtSelectedItem2.Text, 0, txt2ListBox2.Text) = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()

                ElseIf tabName = "TabPageEquipment" Then
                End If
                loadPage(tabName)
                read_attributes()

            Catch ex As Exception
                Dim strError As String = Me.Title & " , Error - unable to update attribute"
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

            End Try

        Else
            '' "OK was Not selected."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Deletes the ListBox2 entry after confirmation, looking up its id the same way as btnUpdate2.
    ''' </summary>
    Private Sub btnDelete2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If My.Settings.UserType <> 2 Then   ''Admin
            MsgBox("You do not have permission for this action", MsgBoxStyle.OkOnly, Title)
            Exit Sub
        End If
        Dim MsgStr As String
        MsgStr = MsgBox("Delete Attribute?", MsgBoxStyle.OkCancel, Title)
        If MsgStr = vbOK Then
            '' "OK was selected."
            Try

                If txtSelectedItem2.Text = "" Then
                    MsgBox("Select value", MsgBoxStyle.OkOnly, Title)
                    Exit Sub
                End If
                If ListBox2.SelectedIndex < 0 Then Exit Sub

                Dim selectedTab As TabItem = TabControl1.SelectedItem
                Dim tabName As String = selectedTab.Name.ToString

                If tabName = "TabPageCategory" Then

                ElseIf tabName = "TabPageShipmentMethods" Then

                ElseIf tabName = "TabPageMaterial" Then

                ElseIf tabName = "TabPageCustomerRegion" Then
                    If adminAttributeRemove(dsCustTypeStatus.Tables(0).Rows(ListBox2.SelectedIndex)("CustomerTypeID"), "cust_type") = False Then
                        Exit Sub
                    End If
                    dsCustTypeStatus.Tables.Clear()

                ElseIf tabName = "TabPageProduction" Then
                    If adminAttributeRemove(dsAttributesCache.Tables(8).Rows(ListBox2.SelectedIndex)("TypeID"), "scr_type") = False Then
                        Exit Sub
                    End If
                    dsAttributesCache.Tables.Clear()

                ElseIf tabName = "TabPageEquipment" Then


                End If
                ' Only the two tabs whose caches were cleared above are refetched; the other tabs
                ' just rebind.
                loadPage(tabName)
                read_attributes()

            Catch ex As Exception
                Dim strError As String = Me.Title & " , Error - unable to update attribute"
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

            End Try

        Else
            '' "OK was Not selected."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Refetches the equipment types on every call, with no cache check. A failed fetch is logged
    ''' and leaves the previous table in place.
    ''' </summary>
    Private Sub loadWSAttributes()
        Try
            Dim iadm As IadministrationOBLELIO = Activator.GetObject(GetType(IadministrationOBLELIO), locationURI)
            Dim dsSource As DataSet = New DataSet
            dsSource = iadm.loadAttributesOBLELIO(My.Settings.UserID, m_UserS).Copy
            ' Only table 2 of the OBLELIO attribute set is kept; it holds the equipment types.
            dtWorkstationtypes = dsSource.Tables(2).Copy

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to load equipment attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Removes an equipment type through the OBLELIO interface. The wait cursor set here is reset
    ''' only on failure; on success it stays until loadPage restores the arrow.
    ''' </summary>
    Private Function adminWSAttributeRemove(ByVal SelectedValue As Integer, ByVal type As String) As Boolean
        Dim iad As IadministrationOBLELIO
        Me.Cursor = Cursors.Wait
        Try

            iad = Activator.GetObject(GetType(IadministrationOBLELIO), locationURI)
            ' Only an exception makes this return False.
            iad.removeAttribute(SelectedValue, type, My.Settings.UserID, m_UserS)
            Return True

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to remove " & type
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Me.Cursor = Cursors.Arrow
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Renames an equipment type. The 0 and the empty string fill the value and code slots, which
    ''' equipment types do not use.
    ''' </summary>
    Private Function adminWSAttributeUpdate(ByVal SelectedValue As Integer, ByVal type As String, ByVal description As String) As Boolean
        Dim iadm As IadministrationOBLELIO
        Me.Cursor = Cursors.Wait
        Try
            iadm = Activator.GetObject(GetType(IadministrationOBLELIO), locationURI)
            iadm.updateAttribute(SelectedValue, type, description, 0, "", My.Settings.UserID, m_UserS)

            Return True

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to update " & type
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Me.Cursor = Cursors.Arrow
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts an equipment type with zero or empty values in every extra slot. Cursor handling
    ''' matches the other adminWS helpers.
    ''' </summary>
    Private Function adminWSAttributeInsert(ByVal SelectedValue As String, ByVal type As String) As Boolean
        Dim iadm As IadministrationOBLELIO
        Me.Cursor = Cursors.Wait
        Try
            iadm = Activator.GetObject(GetType(IadministrationOBLELIO), locationURI)
            iadm.insertAttribute(My.Settings.UserID, m_UserS, SelectedValue, type, 0, "", 0, "")
            Return True
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to insert new " & type
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Me.Cursor = Cursors.Arrow
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes an entry by id through the main admin interface. True only means the call did not
    ''' throw; the callers then clear the cache so the list shows whatever the server kept.
    ''' </summary>
    Private Function adminAttributeRemove(ByVal SelectedValue As Integer, ByVal type As String) As Boolean
        Dim iadm As Iadministration
        Try

            iadm = Activator.GetObject(GetType(Iadministration), locationURI)
            iadm.removeTypeAttribute(SelectedValue, type, My.Settings.UserID, m_UserS)
            Return True

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to remove " & type
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Value and Code matter only for ship methods (standard charge) and job cost or reject types
    ''' (code). Other types keep the defaults 0 and "". Success means the remote call returned
    ''' without throwing.
    ''' </summary>
    Private Function adminAttributeUpdate(ByVal SelectedValue As Integer, ByVal type As String, ByVal Description As String, Optional ByVal Value As Decimal = 0, Optional ByVal Code As String = "") As Boolean
        Dim iadm As Iadministration
        Try
            iadm = Activator.GetObject(GetType(Iadministration), locationURI)
            iadm.updateTypeAttribute(SelectedValue, type, Description, Value, Code, My.Settings.UserID, m_UserS)

            Return True

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to update " & type
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new entry named SelectedValue of the given type. The 0 and the empty string in the
    ''' fifth and sixth positions are fixed, while value and Code fill the seventh and eighth. Ship
    ''' methods pass their charge there, and job cost and reject types pass their code.
    ''' </summary>
    Private Function adminAttributeInsert(ByVal SelectedValue As String, ByVal type As String, Optional ByVal value As Decimal = 0, Optional ByVal Code As String = "") As Boolean
        Dim iadm As Iadministration
        Try
            iadm = Activator.GetObject(GetType(Iadministration), locationURI)
            iadm.insertTypeAttribute(My.Settings.UserID, m_UserS, SelectedValue, type, 0, "", value, Code)
            Return True
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to insert new " & type
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Nothing is released on unload; the caches stay referenced by this page instance.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
