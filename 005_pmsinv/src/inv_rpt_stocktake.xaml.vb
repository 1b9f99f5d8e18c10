' Shows a stock-take grid of stock rows filtered by warehouse, item category or bill-of-material
' level, and lets the user edit counted quantities and write them back to a remote inventory
' service. The grid can also be printed or copied to Excel. Page_Loaded fills two shared caches,
' the attribute DataSet (from a local XML file or the server) and the plant index, and only then
' builds the filter combo and loads the grid. Tab and filter changes reload through loadFilter
' then loadPage, with lf suppressing reloads while the filter list is being rebuilt. Editing Qty
' computes the +/- difference in place, and the save buttons send either the selected row or a
' separately typed item and location with the chosen transaction type. Every remote object is
' obtained through Activator.GetObject at locationURI.
Imports System.Data
Imports rem_gen
Imports SharedFunctions
Imports System.Web.Mail
Imports System.Drawing.Printing
Imports System.Runtime.Remoting.Messaging.CallContext
Imports System.Net.NetworkInformation.NetworkInterface
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Navigation

Partial Public Class inv_rpt_stocktake
    Inherits System.Windows.Controls.Page


    ''' <summary>
    ''' Attribute tables cached from the server or inv_attributes.xml. Table 0 holds item types
    ''' (ItemType, ItemTypeID), table 5 holds transaction types and table 6 holds BOM levels
    ''' (Levels, LevelsID). Rows are looked up by cmbFilter.SelectedIndex, so the filter items must
    ''' stay in table row order.
    ''' </summary>
    Private dsAttributesCache As New DataSet
    ''' <summary>
    ''' Plant index from the server; cmbFilter item i on the warehouse tab corresponds to row i
    ''' here, and LoadStoreLocations reads PlantID from that row.
    ''' </summary>
    Private dtpltCache As New DataTable
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"

    ''' <summary>
    ''' Passed with every remote call alongside My.Settings.UserID, including the ones made from
    ''' Page_Loaded, so it needs assigning before the page is loaded.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Private m_UserID As Integer
    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property

    ''' <summary>
    ''' Print state shared across PrintPage calls: lp is the next grid row to print and pc is the
    ''' page count. Both are reset only in printGrid, just before Print.
    ''' </summary>
    Private lp As Integer
    Private pc As Integer

    Private dtStatus As New DataTable
    ''' <summary>
    ''' Locations for the item typed into txtItemNo, filled by getLocations. cmbItemLocation item i
    ''' maps to row i, and btnSaveUpdatesNew_Click relies on that to read the Location value.
    ''' </summary>
    Private dtLocation As New DataTable
    ''' <summary>
    ''' Reload guard: 0 while loadFilter rebuilds cmbFilter, 1 otherwise. It starts at 0, so
    ''' selection events raised before Page_Loaded completes are ignored. It also stays 0 if the
    ''' plant index fails to load.
    ''' </summary>
    Private lf As Integer
    Private bindingIndex As New System.Windows.Forms.BindingSource

    ''' <summary>
    ''' The order matters: the attributes and the plant index must be cached before loadFilter reads
    ''' them. gridStyle must define the columns before any data is bound because AutoGenerateColumns
    ''' is off.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()

        loadValueRanges()

        ' load screen control settings

        gridStyle()

        ' On failure the page stays empty and lf stays 0, so tab and filter changes do nothing.
        If getPlantIndex() = False Then
            Exit Sub
        End If

        lf = 1
        Dim t As TabItem
        t = CType(TabControl1.SelectedItem, TabItem)
        ' loadFilter runs first because loadPage reads cmbFilter.SelectedIndex, which loadFilter
        ' sets to 0.
        loadFilter(t.Name.ToString)
        loadPage(t.Name.ToString)

    End Sub
    ''' <summary>
    ''' Fills the status bar with the user, role and company name. A missing company name is shown
    ''' in red rather than treated as an error.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            'status bar settings
            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " + My.Settings.UserName + " - " + UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " + My.Settings.UserLastLogin.ToString
            ' populate company name or error if none defined
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " + My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            End If

        Catch ex As Exception
            ' Do not load configuration
            Dim sMsg As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the admin/connection dialog modally; its result is not acted on here, and the form is
    ''' disposed afterwards.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim myConnectPage As New frmAdmin
        If myConnectPage.ShowDialog = Forms.DialogResult.OK Then
        End If
        myConnectPage.Dispose()

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the navigation journal, or goes to HomePage.xaml when there
    ''' is nothing to go back to.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()

            Else
                Dim pageHome As NavigationService = NavigationService.GetNavigationService(Me)
                pageHome.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        System.Windows.Application.Current.Shutdown()

    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()

    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ob As New frmAbout
        ob.Show()

    End Sub
    Private Sub btnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's NavigationService to the manual URL from settings. A malformed URL
    ''' makes the Uri constructor throw, which is caught and reported.
    ''' </summary>
    Private Sub getHelpFile()

        Try
            Dim pageNews As NavigationService = NavigationService.GetNavigationService(Me)
            pageNews.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same close behaviour as mnuClose_Click: go back when possible, otherwise go home.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)

        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()

            Else
                Dim pageHome As NavigationService = NavigationService.GetNavigationService(Me)
                pageHome.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Exports whatever table the last load bound to the grid. Hidden columns are included only if
    ''' the export routine includes them.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        Dim oCopy As New pmsPrintFunctions.ExcelPrintData

        oCopy.CopyToExcel(dgv1.DataSource, "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub
    ''' <summary>
    ''' A new PrintDocument and handler are made on every call. The print state is reset only when
    ''' the dialog returns OK, so a cancelled dialog prints nothing.
    ''' </summary>
    Private Sub printGrid()
        Dim pd As New PrintDocument
        pd.DefaultPageSettings.Landscape = True

        Dim t As TabItem
        t = CType(TabControl1.SelectedItem, TabItem)

        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim printDialog As New System.Windows.Forms.PrintDialog()
        printDialog.Document = pd
        Dim result As System.Windows.Forms.DialogResult = printDialog.ShowDialog()

        If result = System.Windows.Forms.DialogResult.OK Then
            ' PrintPage continues from lp across pages, so both counters must start at zero for
            ' each print job.
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub
    ''' <summary>
    ''' Each call draws the heading block and column headings, then as many rows as fit starting at
    ''' lp. It advances lp and pc and sets HasMorePages so the framework calls it again for the next
    ''' page.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim myFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim TabFont As New System.Drawing.Font("Arial", 10)
            Dim DetFont As New System.Drawing.Font("Arial", 7)

            Dim llp As Integer
            Dim vy As Integer
            ' y1 is the horizontal drawing position and y2 the vertical one. Both start at the
            ' top-left of the margin box.
            Dim y1 As Single = e.MarginBounds.Left
            Dim y2 As Single = e.MarginBounds.Top


            ' Draw the report heading 

            Dim h1 As Single = DetFont.GetHeight(e.Graphics)
            Dim h2 As Single = TabFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, myFont, System.Drawing.Brushes.Black, y1, y2)
            ' Two tab-font line heights separate the company name from the title.
            y2 += h2
            y2 += h2

            e.Graphics.DrawString(Me.Title, TabFont, System.Drawing.Brushes.Black, y1, y2)
            y2 += h2
            y2 += h1

            Dim t As TabItem
            t = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString("filter: " & t.Header.ToString & " - " & cmbFilter.Text, DetFont, System.Drawing.Brushes.Black, y1, y2)

            y2 += h2
            '----------------------------------------------------------------------

            'draw line under heading
            Dim pt1 As New System.Drawing.Point(e.MarginBounds.Left, y2)
            Dim pt2 As New System.Drawing.Point(e.MarginBounds.Right, y2)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pt1, pt2)
            y2 += h1

            'column width
            vy = e.MarginBounds.Right - e.MarginBounds.Left
            ' The division is done before subtracting 1, and the result is stored as an Integer.
            ' For example, a 900-unit margin width with eight columns gives 900/8 - 1 = 111.5,
            ' stored as 112. Columns.Count includes the UnitValue column even when it is hidden.
            vy = vy / dgv1.Columns.Count - 1


            'column headings
            For i As Integer = 0 To dgv1.Columns.Count - 1
                e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, DetFont, System.Drawing.Brushes.Black, y1, y2)
                If dgv1.Columns(i).HeaderText.ToString = "Description" Then
                    y1 += vy + 60
                ElseIf dgv1.Columns(i).HeaderText.ToString = "Code" Then
                    y1 += 50
                Else
                    y1 += vy
                End If

            Next
            y2 += h2
            y1 = e.MarginBounds.Left

            'print until  rows collected
            ' =======================================================================
            Dim format As New System.Drawing.StringFormat()
            ' Counts the rows that fit between the current y2 and 25 units above the bottom
            ' margin, at two detail-line heights per row. For example, bottom 800, y2 200 and h1
            ' 11 give (800-25-200)/22 = 26.1, rounded to 26 rows.
            Dim lng As Single = CInt((e.MarginBounds.Bottom - 25 - y2) / (h1 + h1))

            llp = 0
            While llp < lng


                ' lp is shared across pages, so this ends the last page early once every grid row
                ' has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If

                For i As Integer = 0 To dgv1.Columns.Count - 1
                    Dim rec As New System.Drawing.RectangleF(y1, y2, vy, h1)
                    If dgv1.Columns(i).HeaderText.ToString = "Description" Then
                        rec.Width = vy + 60
                    ElseIf dgv1.Columns(i).HeaderText.ToString = "Code" Then
                        rec.Width = 50
                    Else
                        rec.Width = vy
                    End If

                    ' Every column except the last is cut with an ellipsis when the text exceeds
                    ' its rectangle; the last column is drawn untrimmed.
                    If i < dgv1.Columns.Count - 1 Then
                        format.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                    Else
                        format.Trimming = System.Drawing.StringTrimming.None
                    End If
                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, DetFont, System.Drawing.Brushes.Black, rec, format)
                    y1 += rec.Width

                Next i

                y2 += h1
                y2 += h1
                y1 = e.MarginBounds.Left
                llp += 1
                lp += 1
            End While

            ' Any rows left unprinted make the framework raise PrintPage again for another page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            '----------------------------------------------------------------------
            'draw line above page footer
            Dim ptop1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim ptop2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, ptop1, ptop2)


            ' Incremented once per page, so the footer reads Page: 1, Page: 2 and so on.
            pc += 1

            'footer
            e.Graphics.DrawString("Page: " + pc.ToString, DetFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, DetFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            format.Dispose()
            myFont.Dispose()
            TabFont.Dispose()
            DetFont.Dispose()


        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Creates a remote IPlant proxy and caches a copy of the plant index. A False result makes
    ''' Page_Loaded stop before any filter or grid is loaded.
    ''' </summary>
    Private Function getPlantIndex() As Boolean

        Try
            Dim myObject As IPlant
            myObject = CType(Activator.GetObject(GetType(IPlant), locationURI), IPlant)
            dtpltCache = myObject.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error - unable to load warehouse index "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Prefers the local inv_attributes.xml; when the file is missing or fails to read, it fetches
    ''' from the server, which also rewrites the file. Once the file exists, the server is not asked
    ''' again here. Afterwards it binds the transaction type combo.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Try
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml")

                Else
                    getItemValueRangesDB()
                End If

            Catch ex As Exception
                Dim sMsg As String = Me.Title + " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
                getItemValueRangesDB()
            End Try
            cmbTransactionType.SelectedValuePath = "TransactionTypeID"
            cmbTransactionType.DisplayMemberPath = "TransactionType"
            ' The combo is bound to the transaction-type table, showing TransactionType and
            ' yielding TransactionTypeID as its value.
            cmbTransactionType.ItemsSource = dsAttributesCache.Tables(5).DefaultView

            ' DataView.Find requires the view to be sorted on the searched column. Only an exact
            ' "Stock Adjustment" row is preselected; otherwise nothing is selected, and both save
            ' buttons then refuse to save.
            Dim dv As New DataView(dsAttributesCache.Tables(5))
            dv.Sort = "TransactionType"
            Dim idxType As Integer = dv.Find("Stock Adjustment")
            If idxType >= 0 Then
                cmbTransactionType.SelectedValue = dv(idxType)("TransactionTypeID")
            Else
                cmbTransactionType.SelectedIndex = -1
            End If

        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Replaces the cache with a copy of the server's attribute DataSet and saves it with its
    ''' schema, so a later ReadXml restores the same tables and column types. A failed save is
    ''' reported but still returns True.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean
        Try
            dsAttributesCache.Clear()
            Dim myObject As Iadministration

            myObject = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsAttributesCache = myObject.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim sMsg As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            End Try


        Catch ex As Exception
            Dim sMsg As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Ignored while lf is 0; otherwise it rebuilds the filter list for the newly selected tab and
    ''' reloads the grid.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As EventArgs)

        If lf = 0 Then
            Exit Sub
        End If

        Dim t As TabItem
        t = CType(TabControl1.SelectedItem, TabItem)
        loadFilter(t.Name.ToString)
        loadPage(t.Name.ToString)

    End Sub
    ''' <summary>
    ''' Reloads only the grid, keeping the current filter list. It is ignored while loadFilter is
    ''' rebuilding that list.
    ''' </summary>
    Private Sub cmbFilter_SelectionChanged(sender As Object, e As EventArgs)

        If lf = 0 Then
            Exit Sub
        End If
        Dim t As TabItem
        t = CType(TabControl1.SelectedItem, TabItem)
        loadPage(t.Name.ToString)

    End Sub
    ''' <summary>
    ''' Dispatches on the tab's Name. Any other name leaves the grid as it was, and the cursor is
    ''' still reset.
    ''' </summary>
    Private Sub loadPage(tabname As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If tabname = "TabPageWarehouse" Then
            LoadStoreLocations()

        ElseIf tabname = "TabPageCat" Then
            LoadCategoryReport()

        ElseIf tabname = "TabPageBOM" Then
            LoadBMReport()

        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Sets lf to 0 while clearing and refilling cmbFilter, so the selection events raised by Clear
    ''' and by setting SelectedIndex do not trigger a reload; the caller calls loadPage afterwards.
    ''' With an empty source table, SelectedIndex stays -1, and the loaders then index row -1, which
    ''' throws inside their Try and is reported.
    ''' </summary>
    Private Sub loadFilter(tabname As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        lf = 0
        cmbFilter.Items.Clear()

        If tabname = "TabPageWarehouse" Then
            For i = 0 To dtpltCache.Rows.Count - 1
                cmbFilter.Items.Add(dtpltCache.Rows(i).Item("PlantName"))
            Next
            cmbFilter.ToolTip = "filter by selected warehouse"

        ElseIf tabname = "TabPageCat" Then
            For i = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
                cmbFilter.Items.Add(dsAttributesCache.Tables(0).Rows(i).Item("ItemType"))
            Next
            cmbFilter.ToolTip = "filter by selected item category"

        ElseIf tabname = "TabPageBOM" Then
            ' The BOM tab lists the Levels column of table 6; LoadBMReport reads LevelsID from the
            ' same row.
            For i = 0 To dsAttributesCache.Tables(6).Rows.Count - 1
                cmbFilter.Items.Add(dsAttributesCache.Tables(6).Rows(i).Item("Levels"))
            Next
            cmbFilter.ToolTip = "filter by selected bill of material level"

        End If

        If cmbFilter.Items.Count > 0 Then
            cmbFilter.SelectedIndex = 0
        End If
        lf = 1

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Only shows or hides the UnitValue column. The value permission code sent to the server is
    ''' chosen at load time, so the data changes only on the next tab or filter reload.
    ''' </summary>
    Private Sub chkShowValues_Click(sender As Object, e As EventArgs)

        If chkShowValues.IsChecked = True Then
            dgv1.Columns("UnitValue").Visible = True
        Else
            dgv1.Columns("UnitValue").Visible = False

        End If
    End Sub
    ''' <summary>
    ''' Adds eight text columns bound by DataPropertyName; with AutoGenerateColumns off, server
    ''' tables must supply these exact column names. Other code finds columns by Name (Qty,
    ''' UnitValue, +/-), while the print code matches on HeaderText.
    ''' </summary>
    Private Sub gridStyle()

        With dgv1
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False 'disable new row entry

            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None

            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver


            Dim col2 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col2.HeaderText = "ItemNumber"
            col2.Name = "ItemNumber"
            col2.DataPropertyName = "ItemNumber"
            col2.ReadOnly = True
            col2.FillWeight = 110
            .Columns.Add(col2)


            Dim col2b As New System.Windows.Forms.DataGridViewTextBoxColumn
            ' The Name is ItemDescription, but printing matches the header text "Description" to
            ' give this column its extra width.
            col2b.HeaderText = "Description"
            col2b.Name = "ItemDescription"
            col2b.DataPropertyName = "ItemDescription"
            col2b.ReadOnly = True
            col2b.FillWeight = 180
            .Columns.Add(col2b)

            Dim col3 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col3.HeaderText = "Location"
            col3.Name = "Location"
            col3.DataPropertyName = "Location"
            col3.ReadOnly = True
            col3.FillWeight = 145
            .Columns.Add(col3)

            Dim col4 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col4.HeaderText = "Code"
            col4.Name = "LocationCode"
            col4.DataPropertyName = "LocationCode"
            col4.ReadOnly = True
            col4.FillWeight = 60
            .Columns.Add(col4)

            ' Qty is the only column not marked ReadOnly, so it is the only cell the user can
            ' edit; dgvItems_CellValidating handles those edits.
            Dim col5 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col5.HeaderText = "Qty"
            col5.Name = "Qty"
            col5.DataPropertyName = "Qty"
            col5.FillWeight = 60
            .Columns.Add(col5)

            ' Filled by setAdjustment with the counted quantity minus the loaded quantity.
            Dim col6 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col6.HeaderText = "+/-"
            col6.Name = "+/-"
            col6.DataPropertyName = "+/-"
            col6.ReadOnly = True
            col6.FillWeight = 60
            .Columns.Add(col6)

            Dim col7 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col7.HeaderText = "LastUpdated"
            col7.Name = "LastUpdated"
            col7.DataPropertyName = "LastUpdated"
            col7.ReadOnly = True
            col7.FillWeight = 119
            .Columns.Add(col7)

            ' Hidden by default and toggled by chkShowValues. It is always printed, because the
            ' print loop walks every column.
            Dim col10 As New System.Windows.Forms.DataGridViewTextBoxColumn
            col10.HeaderText = "Unit Value"
            col10.Name = "UnitValue"
            col10.DataPropertyName = "UnitValue"
            col10.ReadOnly = True
            col10.Visible = False
            col10.FillWeight = 90
            .Columns.Add(col10)

        End With

    End Sub


    ''' <summary>
    ''' Asks the server for the stock rows of the warehouse selected in cmbFilter, sending 199 as
    ''' the permission code when values are shown and 99 otherwise. It binds a detached copy to the
    ''' grid and resets the row caption to "0 of N".
    ''' </summary>
    Private Function LoadStoreLocations() As Boolean
        ' load transactions and populate the datagrid
        Try
            Dim PermCode As Integer
            Dim currentRecord As Integer
            Dim myObject As IInventoryForm

            PermCode = 99
            If chkShowValues.IsChecked = True Then
                PermCode = 199
            End If


            myObject = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            ' currentRecord is never assigned, so 0 is sent. The PlantID comes from the dtpltCache
            ' row at the filter's index.
            dgv1.DataSource = myObject.loadLocations(My.Settings.UserID, m_UserS, "", PermCode, 0, dtpltCache.Rows(cmbFilter.SelectedIndex).Item("PlantID"), currentRecord).Copy

            If chkShowValues.IsChecked = False Then
                lblRow.Text = "0 of " & dgv1.Rows.Count.ToString
            Else
                'stock value 
                Dim totValue As Decimal
                For i As Integer = 0 To dgv1.Rows.Count - 1
                    totValue += dgv1.Rows(i).Cells("UnitValue").Value * dgv1.Rows(i).Cells("Qty").Value
                Next
                lblRow.Text = "0 of " & dgv1.Rows.Count.ToString
            End If


            Return True
        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to load stock records "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Loads the BOM-level report through the same server method as the category report,
    ''' distinguished by passing the negated LevelsID of the selected level.
    ''' </summary>
    Private Function LoadBMReport() As Boolean
        ' load transactions and populate the datagrid
        Try
            Dim currentRecord As Integer

            Dim PermCode As Integer
            PermCode = 99
            If chkShowValues.IsChecked = True Then
                PermCode = 199
            End If
            Dim myObject As IInventoryForm

            myObject = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            ' For example, level id 3 is sent as -3, whereas LoadCategoryReport sends the positive
            ' ItemTypeID.
            dgv1.DataSource = myObject.LocationsRptByCategory(-dsAttributesCache.Tables(6).Rows(cmbFilter.SelectedIndex).Item("LevelsID"), PermCode, currentRecord, My.Settings.UserID, m_UserS).Copy

            ' stock value 
            If chkShowValues.IsChecked = False Then
                lblRow.Text = "0 of " & dgv1.Rows.Count.ToString

            Else
                ' stock value 
                Dim totValue As Decimal
                For i As Integer = 0 To dgv1.Rows.Count - 1

                    totValue += dgv1.Rows(i).Cells("UnitValue").Value * dgv1.Rows(i).Cells("Qty").Value
                Next
                lblRow.Text = "0 of " & dgv1.Rows.Count.ToString
            End If

            Return True
        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to load stock records "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Loads the rows for the item category selected in cmbFilter, using the ItemTypeID from
    ''' attribute table 0 at that index, with the same value permission code rule as the other
    ''' loaders.
    ''' </summary>
    Private Function LoadCategoryReport() As Boolean
        ' load transactions and populate the datagrid
        Try
            Dim currentRecord As Integer

            Dim PermCode As Integer
            PermCode = 99
            If chkShowValues.IsChecked = True Then
                PermCode = 199
            End If
            Dim myObject As IInventoryForm

            myObject = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            dgv1.DataSource = myObject.LocationsRptByCategory(dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemTypeID"), PermCode, currentRecord, My.Settings.UserID, m_UserS).Copy


            Dim s As String
            s = dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemType")


            If chkShowValues.IsChecked = False Then
                lblRow.Text = "0 of " & dgv1.Rows.Count.ToString

            Else
                ' stock value 
                Dim totValue As Decimal
                For i As Integer = 0 To dgv1.Rows.Count - 1

                    totValue += dgv1.Rows(i).Cells("UnitValue").Value * dgv1.Rows(i).Cells("Qty").Value
                Next
                lblRow.Text = "0 of " & dgv1.Rows.Count.ToString
            End If

            Return True
        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to load stock records "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Runs when a cell is about to lose focus. For Qty, a value that is not an integer or is
    ''' negative only gets error text; the adjustment is not computed and the edit is not cancelled.
    ''' </summary>
    Private Sub dgvItems_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If dgv1.Columns(e.ColumnIndex).Name = "Qty" Then

            Dim qty As Integer
            If Int32.TryParse(e.FormattedValue.ToString, qty) = False OrElse qty < 0 Then
                dgv1.CurrentCell.ErrorText = "value must be a number"
                Exit Sub
            End If

            ' Unchanged cells are skipped. Changed ones are marked "not saved" until
            ' btnSaveUpdates_Click clears the marker.
            If Not dgv1.IsCurrentCellDirty Then Exit Sub
            dgv1.CurrentCell.ErrorText = "not saved"
            ' During validation the cell's Value still holds the old quantity while FormattedValue
            ' holds the typed text, so setAdjustment can compare them. FullRowSelect makes the
            ' edited row the selected row.
            setAdjustment(dgv1.SelectedRows(0).Index, e.FormattedValue.ToString)


        End If

    End Sub
    ''' <summary>
    ''' Takes a 1-based row number; numbers above the row count are ignored. Otherwise it scrolls
    ''' the row to the top, makes it current and updates the caption.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim currentValue As Integer
        If WholeNumber.valid(txtCurrentRow.Text) = True Then
            currentValue = CInt(txtCurrentRow.Text)
            If currentValue > dgv1.Rows.Count Then Exit Sub
            dgv1.FirstDisplayedScrollingRowIndex = currentValue - 1
            dgv1.CurrentCell = dgv1.Rows(currentValue - 1).Cells(0)
            setCaptionText()

        End If
    End Sub
    Private Sub dgv1_Click(sender As Object, e As EventArgs) Handles dgv1.Click
        setCaptionText()

    End Sub
    ''' <summary>
    ''' Moves the current cell one row down, staying put on the last row, and refreshes the caption.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index >= dgv1.Rows.Count - 1 Then
                Exit Sub
            End If
            dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
            setCaptionText()

        End If
    End Sub

    ''' <summary>
    ''' Moves the current cell one row up, staying put on the first row.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index <= 0 Then
                Exit Sub
            End If
            dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
            setCaptionText()

        End If
    End Sub
    ''' <summary>
    ''' Shows the selected row as 1-based "Row n of N" and puts n in the find box; does nothing when
    ''' no row is selected.
    ''' </summary>
    Private Sub setCaptionText()
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        txtCurrentRow.Text = (dgv1.SelectedRows(0).Index + 1).ToString
        lblRow.Text = "Row " & (dgv1.SelectedRows(0).Index + 1).ToString & " of " & dgv1.Rows.Count.ToString

    End Sub

    ''' <summary>
    ''' Sends the selected row's item number, committed Qty and Location with the chosen transaction
    ''' type to overwriteItemStock. It then marks ItemNumber as updated and clears the Qty "not
    ''' saved" text. Only the selected row is sent, not every edited row.
    ''' </summary>
    Private Sub btnSaveUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' cancel if transaction type is not selected
        Try
            If cmbTransactionType.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Stock transaction type must be selected", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim myObject As IInventoryForm
            myObject = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            'update the selected item
            myObject.overwriteItemStock(CStr(dgv1.SelectedRows(0).Cells("ItemNumber").Value), CInt(dgv1.SelectedRows(0).Cells("Qty").Value), CStr(dgv1.SelectedRows(0).Cells("Location").Value), CInt(cmbTransactionType.SelectedValue), My.Settings.UserID, m_UserS)
            dgv1.SelectedRows(0).Cells("ItemNumber").ErrorText = "Stock quantity updated"
            dgv1.SelectedRows(0).Cells("Qty").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("Qty").ErrorText = ""


        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to update item location quantity "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the counted quantity minus the grid's current Qty into +/-, and stamps LastUpdated
    ''' with the local time. Both branches give the same difference: current 12 and counted 15 give
    ''' "3", while current 12 and counted 9 give "-3". Text that fails WholeNumber.valid leaves the
    ''' row unchanged.
    ''' </summary>
    Private Sub setAdjustment(ByVal i As Integer, ByVal Qty As String)
        ' test for adjustment value - "the adjust - the current value"
        ' need to test adjustment and current value values prior to call
        Dim intQty As Integer

        ' Qty must be a whole number

        If WholeNumber.valid(Qty) = True Then

            Dim intQty1 As Integer = CInt(dgv1.Rows(i).Cells("Qty").Value)


            If intQty1 > CInt(Qty) Then 'update adjustments
                intQty = CInt(Qty) - intQty1
            ElseIf intQty1 <= CInt(Qty) Then 'update adjustments
                intQty = CInt(Qty) - intQty1
            End If

            dgv1.Rows(i).Cells("+/-").Value = (intQty).ToString
            dgv1.Rows(i).Cells("LastUpdated").Value = Now

        End If

    End Sub
    ''' <summary>
    ''' Overwrites the stock of the item in txtItemNo at the chosen location with txtQtyNew. The
    ''' checks run in order: whole number (the text "0" skips this check), transaction type, then
    ''' location.
    ''' </summary>
    Private Sub btnSaveUpdatesNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' cancel if transaction type is not selected
        Try
            If txtQtyNew.Text <> "0" Then
                If WholeNumber.valid(txtQtyNew.Text) = False Then
                    System.Windows.Forms.MessageBox.Show("Quantity must be a whole number", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            If cmbTransactionType.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Stock transaction type must be selected", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If


            If cmbItemLocation.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Inventory Location must be selected", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim myObject As IInventoryForm
            myObject = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            'update the selected item
            myObject.overwriteItemStock(txtItemNo.Text, CInt(txtQtyNew.Text), CStr(dtLocation.Rows(cmbItemLocation.SelectedIndex).Item("Location")), CInt(cmbTransactionType.SelectedValue), My.Settings.UserID, m_UserS)


        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to update item location quantity (2) "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Marks the routed SelectionChanged as handled so it does not bubble further to ancestor
    ''' handlers.
    ''' </summary>
    Private Sub cmbItemLocation_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True

    End Sub
    ''' <summary>
    ''' Loads the locations of itemno into dtLocation and fills cmbItemLocation with "PlantName:
    ''' Location" entries in row order. The first entry is selected, or the row whose Location
    ''' equals loc when loc is non-empty. An item with no locations shows a message, leaves the
    ''' combo empty and returns False.
    ''' </summary>
    Public Function getLocations(ByVal itemno As String, loc As String) As Boolean

        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            cmbItemLocation.Items.Clear()
            cmbItemLocation.Text = ""
            Dim myObject As IInventoryForm

            myObject = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            dtLocation = myObject.loadLocations(My.Settings.UserID, m_UserS, itemno, 1, 0, 0, 0).Copy
            If dtLocation.Rows.Count = 0 Then
                System.Windows.Forms.MessageBox.Show("No stock locations have been defined for this item.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If


            For i As Integer = 0 To dtLocation.Rows.Count - 1
                cmbItemLocation.Items.Add(dtLocation.Rows(i).Item("PlantName") + ":  " + dtLocation.Rows(i).Item("Location"))
            Next

            If cmbItemLocation.Items.Count > 0 Then
                cmbItemLocation.SelectedIndex = 0

            End If

            If loc > "" Then
                For i As Integer = 0 To dtLocation.Rows.Count - 1
                    If loc = dtLocation.Rows(i).Item("Location") Then
                        cmbItemLocation.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If


            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return True

        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to load locations for this item."
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try


    End Function
    Private Sub txtItemNo_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Escape or Return starts the lookup. Only a number with no exact match goes to the search
        ' dialog; locations are loaded for the matched item or the item picked there.
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            'verify itemnumber exists exit

            Dim dt As DataTable
            Dim myObject As IitemIndex

            myObject = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)

            dt = New DataTable
            dt = myObject.verifyItemNumber(txtItemNo.Text, My.Settings.UserID, m_UserS).Copy
            If dt.Rows.Count = 0 Then
                ' An empty result, from a cancelled or empty search, ends the lookup before
                ' locations are loaded.
                txtItemNo.Text = findItem(txtItemNo.Text)

                If txtItemNo.Text = "" Then Exit Sub
                lblRow.Text = "Search Item"
                txtCurrentRow.Text = ""

                txtItemNo.Focus()
            End If
            getLocations(txtItemNo.Text, "")

        End If

    End Sub

    ''' <summary>
    ''' Searches the item index for findString and shows the matches in frmFindItem. It returns the
    ''' first column of the row picked with OK. A cancelled dialog, no current row, no matches or an
    ''' error all return an empty string.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim dtIndex As DataTable
            Dim myObject As IitemIndex

            myObject = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)

            dtIndex = New DataTable
            dtIndex = myObject.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy
            If dtIndex.Rows.Count > 0 Then
                ' display a list of matching items


                Using myItemsPage As New frmFindItem
                myItemsPage.DataGrid1.DataSource = dtIndex

                If myItemsPage.ShowDialog = Forms.DialogResult.OK Then
                    Dim selectedrowindex As Integer

                    selectedrowindex = myItemsPage.DataGrid1.CurrentRowIndex

                    If selectedrowindex < 0 Then
                        Return ""
                    Else
                        ' Column 0 of the dialog grid is taken as the item number.
                        Return CStr(myItemsPage.DataGrid1.Item(selectedrowindex, 0))

                    End If
                End If
                End Using

            Else
                System.Windows.Forms.MessageBox.Show("Item not found.", "Inventory Search", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return ""
            End If

        Catch ex As Exception
            Dim sMsg As String = Me.Title + " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return ""
        End Try
        Return ""
    End Function

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' stops backspace navigating back
        If e.Key = Input.Key.Back Then
            e.Handled = True
        End If
    End Sub
    Private Sub txtQtyNew_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtQtyNew.TextChanged

    End Sub
End Class
