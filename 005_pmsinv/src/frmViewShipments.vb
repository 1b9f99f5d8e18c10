' Shows one day's shipped order lines, or one day's or one month's customer returns, fetched from
' a remote reporting server and shown in a single grid. The form can print the shipments and copy
' whichever table is shown to the clipboard or to Excel. Each trigger (loading, a tab click, a
' date change, a customer choice or the month checkbox) calls loadPage. loadPage picks the query
' from the selected tab. The shared state is firstload, SelectedCustomerID (0 means every
' customer) and the date picker value. Printing resets the row cursor lp and the page counter pc
' before PrintPage runs, then advances them one page at a time.
Imports System.Data.SqlClient
Imports rem_gen
Imports System.Drawing.Printing
Imports System.Drawing.Text

''' <summary>
''' Form that lists shipments or returns for a chosen date and, optionally, for a single customer
''' account.
''' </summary>
Public Class frmViewShipments
    Dim dtInvIndex As New DataTable
    Dim dtShippingRef As New DataTable
    Dim dtWorkOrderIndex As New DataTable
    Dim dtOrderLinesShipped As New DataTable
    Private WithEvents bmbPos As BindingManagerBase
    ''' <summary>
    ''' Set by the caller before the form is used; it is passed to the permission check and to the
    ''' customer selection dialog.
    ''' </summary>
    Private m_UserID As Integer
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds this user's permissions for a form; loadUserPer fills it.
    ''' </summary>
    Dim Per As New Permissions
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString _
       & "://" & My.Settings.ConnectServer.ToString _
       & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"   ''used to store the URI to the server
    ''' <summary>
    ''' Runs once on open; firstload must be set before loadPage, or loadPage and the loaders return
    ''' without doing anything.
    ''' </summary>
    Private Sub frmViewShipments_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen; for example a 1920-wide screen and an 800-wide
        ' form give Left = (1920 - 800) / 2 = 560.
        Me.Left = CType((Screen.PrimaryScreen.Bounds.Width - Width) / 2, Integer)
        Me.Top = CType((Screen.PrimaryScreen.Bounds.Height - Height) / 2, Integer)
        firstload = 1
        loadPage()
        tooltips()
    End Sub
    ''' <summary>
    ''' Gives the four buttons hover hints that show after half a second and stay for five seconds,
    ''' even when the form is not active.
    ''' </summary>
    Private Sub tooltips()
        Dim tooltip1 As New ToolTip()
        tooltip1.ShowAlways = True

        '' Set up the ToolTip text for the Buttons.
        tooltip1.AutoPopDelay = 5000
        tooltip1.InitialDelay = 500
        tooltip1.SetToolTip(cmdClose, "OK")
        tooltip1.SetToolTip(cmdPreviousDay, "Previous")
        tooltip1.SetToolTip(cmdNextDay, "Next")
        tooltip1.SetToolTip(cmdPrintLog, "Print")
    End Sub
    ''' <summary>
    ''' Returns whatever the Permissions object reports for this user and form ID; any exception is
    ''' swallowed and reported as False, meaning no access.
    ''' </summary>
    Public Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            ''loads permissions for this user for this form
            Return Per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
            Return False

        End Try
    End Function


    ''' <summary>
    ''' Switches back to all customers: SelectedCustomerID 0 is the marker that the loaders and the
    ''' print header read as "no filter", and clearing the table styles lets loadDailySales rebuild
    ''' the grid with the Customer column.
    ''' </summary>
    Private Sub RadioAllCustomers_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioAllCustomers.Click
        dgDailySales.TableStyles.Clear()
        lblselectedCustomerName.Text = ""
        SelectedCustomerID = 0
        loadPage()
    End Sub
    ''' <summary>
    ''' Opens the account picker modally and reloads only when the user confirms; on cancel the
    ''' previous customer filter and data stay as they were.
    ''' </summary>
    Private Sub RadioSelectCustomer_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioSelectCustomer.Click
        Dim frmSelectCustomer As New frmSelectCustGLAccountDialog
        frmSelectCustomer.UserID = m_UserID
        frmSelectCustomer.UserS = m_UserS
        frmSelectCustomer.ShowDialog()
        ' The label shows "ID : Name", and the print header repeats this text when one customer is
        ' selected.
        If frmSelectCustomer.DialogResult = Windows.Forms.DialogResult.OK Then
            lblselectedCustomerName.Text = frmSelectCustomer.AccountID.ToString & " : " & frmSelectCustomer.AccountName
            SelectedCustomerID = frmSelectCustomer.AccountID
            loadPage()
        End If
        frmSelectCustomer.Dispose()
    End Sub

    ''' <summary>
    ''' Every date change reloads the view, including the changes made by the previous and next
    ''' buttons below.
    ''' </summary>
    Private Sub DateTimeDailySales_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimeDailySales.ValueChanged
        loadPage()
    End Sub

    ''' <summary>
    ''' Only moves the date; the ValueChanged handler above does the reload, so calling loadPage
    ''' here as well would fetch the data twice.
    ''' </summary>
    Private Sub cmdPreviousDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreviousDay.Click
        DateTimeDailySales.Value = DateTimeDailySales.Value.AddDays(-1)
    End Sub
    Private Sub cmdNextDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNextDay.Click
        DateTimeDailySales.Value = DateTimeDailySales.Value.AddDays(1)
    End Sub

    ''' <summary>
    ''' Fetches the shipped order lines for the selected day, optionally for one customer, into
    ''' dtDailySales. It then binds them to the grid with a column layout that depends on the
    ''' customer filter, and shows the delivery address of the current row. Any failure is reported
    ''' through ErrorMsgWrite, and whatever the grid held before stays in place.
    ''' </summary>
    Private Sub loadDailySales()
        ' ***********************************************
        '' gets sales data from salestable
        ''***********************************************
        If firstload = 0 Then
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        txtDeliveryAddress.Text = ""
        Try
            ' Builds a whole-day range from the picker: 00:00:00 to 23:59:59 of the same date,
            ' whatever time of day the picker holds.
            Dim dateonly As New DateTime
            dateonly = New DateTime(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month, DateTimeDailySales.Value.Day, 0, 0, 0)
            Dim dateonly2 As New DateTime
            dateonly2 = New DateTime(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month, DateTimeDailySales.Value.Day, 23, 59, 59)
            ' Gets a remoting proxy for the planning reports service; the call crosses to the
            ' server only when SalesPeriodload runs.
            Dim iReports As rem_gen.IreportsPlanning = CType(Activator.GetObject(GetType(IreportsPlanning), locationURI), rem_gen.IreportsPlanning)
            Dim dd As New dtDSParameters
            dd.Date1 = dateonly
            dd.Date2 = dateonly2
            ' An AccountID of 0 asks for every customer's shipments.
            dd.AccountID = SelectedCustomerID
            dtDailySales.Clear()
            ' The first table of the returned DataSet is copied so the grid owns a detached table;
            ' the old table is cleared first. Afterwards the columns that no layout shows are
            ' hidden from the grid's default columns.
            dtDailySales = iReports.SalesPeriodload(dd, My.Settings.UserID, m_UserS).Tables(0).Copy
            ''set column mapping to hidden
            dtDailySales.Columns.Item("Date").ColumnMapping = MappingType.Hidden
            dtDailySales.Columns.Item("UnitPrice").ColumnMapping = MappingType.Hidden
            dtDailySales.Columns.Item("AccountID").ColumnMapping = MappingType.Hidden
            dtDailySales.Columns.Item("AddressID").ColumnMapping = MappingType.Hidden

            dtDailySales.Columns.Item("Discount").ColumnMapping = MappingType.Hidden
            dtDailySales.Columns.Item("SalesUserName").ColumnMapping = MappingType.Hidden
            dtDailySales.Columns.Item("OrderType").ColumnMapping = MappingType.Hidden
            dtDailySales.Columns.Item("LotReference").ColumnMapping = MappingType.Hidden
            ' Binds the new table; the styles added below take effect only if their MappingName
            ' equals this table's name.
            dgDailySales.DataSource = dtDailySales
            ' Two layouts: with one customer selected the Customer column is left out, since every
            ' row belongs to that customer. With all customers, a Customer column follows Ship
            ' Ref, and several widths shrink to make room for it.
            If SelectedCustomerID > 0 Then
                ' A style is built only when none exists; loadPage clears the styles before each
                ' shipments load, so the layout matches the current customer filter.
                If dgDailySales.TableStyles.Count = 0 Then
                    Dim myGridTableStyleSearch = New DataGridTableStyle With {.MappingName = dtDailySales.TableName.ToString()}


                    ''set up Table style
                    Dim StyleSearchColumnReqNo As New DataGridTextBoxColumn()
                    StyleSearchColumnReqNo.MappingName = "ShippingRef"
                    StyleSearchColumnReqNo.HeaderText = "Ship Ref"
                    StyleSearchColumnReqNo.Width = 85
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnReqNo)


                    Dim StyleSearchColumnIDWorkOrderID As New DataGridTextBoxColumn()
                    StyleSearchColumnIDWorkOrderID.MappingName = "WorkOrderID"
                    StyleSearchColumnIDWorkOrderID.HeaderText = "WorkOrderID"
                    StyleSearchColumnIDWorkOrderID.Width = 85
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnIDWorkOrderID)


                    Dim StyleSearchColumnBarCode As New DataGridTextBoxColumn()
                    StyleSearchColumnBarCode.MappingName = "ItemNumber"
                    StyleSearchColumnBarCode.HeaderText = "ItemNumber"
                    StyleSearchColumnBarCode.Width = 130
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnBarCode)


                    Dim StyleSearchColumnName As New DataGridTextBoxColumn()
                    StyleSearchColumnName.MappingName = "Description"
                    StyleSearchColumnName.HeaderText = "Description"
                    StyleSearchColumnName.Width = 180
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnName)


                    Dim StyleSearchColumnContractNo As New DataGridTextBoxColumn()
                    StyleSearchColumnContractNo.MappingName = "ContractNo"
                    StyleSearchColumnContractNo.HeaderText = "ContractNo"
                    StyleSearchColumnContractNo.Width = 100
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnContractNo)


                    Dim StyleSearchColumnQtyShipped As New DataGridTextBoxColumn()
                    StyleSearchColumnQtyShipped.MappingName = "QtyShipped"
                    StyleSearchColumnQtyShipped.HeaderText = "Qty Shipped"
                    StyleSearchColumnQtyShipped.Width = 55
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnQtyShipped)


                    Dim StyleSearchColumnShipMethod As New DataGridTextBoxColumn()
                    StyleSearchColumnShipMethod.MappingName = "ShipMethod"
                    StyleSearchColumnShipMethod.HeaderText = "Ship Method"
                    StyleSearchColumnShipMethod.Width = 100
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchColumnShipMethod)


                    Dim StyleSearchInvoiceNo As New DataGridTextBoxColumn()
                    StyleSearchInvoiceNo.MappingName = "InvoiceNo"
                    StyleSearchInvoiceNo.HeaderText = "Invoice No"
                    StyleSearchInvoiceNo.Width = 105
                    myGridTableStyleSearch.GridColumnStyles.Add(StyleSearchInvoiceNo)

                    ''set colors
                    myGridTableStyleSearch.AlternatingBackColor = Color.LightBlue
                    myGridTableStyleSearch.SelectionBackColor = Color.Blue
                    myGridTableStyleSearch.SelectionForeColor = Color.White
                    dgDailySales.TableStyles.Add(myGridTableStyleSearch)
                End If
            Else
                ' All-customer layout: the same columns as the single-customer one, plus Customer,
                ' with narrower widths for ItemNumber, Description and ContractNo.
                If dgDailySales.TableStyles.Count = 0 Then
                    Dim myGridTableStyleSearch2 = New DataGridTableStyle With {.MappingName = dtDailySales.TableName.ToString()}

                    Dim StyleSearchColumnReqNo2 As New DataGridTextBoxColumn()
                    StyleSearchColumnReqNo2.MappingName = "ShippingRef"
                    StyleSearchColumnReqNo2.HeaderText = "Ship Ref"
                    StyleSearchColumnReqNo2.Width = 85
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnReqNo2)

                    Dim StyleSearchColumnCustomer As New DataGridTextBoxColumn()
                    StyleSearchColumnCustomer.MappingName = "Customer"
                    StyleSearchColumnCustomer.HeaderText = "Customer"
                    StyleSearchColumnCustomer.Width = 105
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnCustomer)


                    Dim StyleSearchColumnIDWorkOrderID2 As New DataGridTextBoxColumn()
                    StyleSearchColumnIDWorkOrderID2.MappingName = "WorkOrderID"
                    StyleSearchColumnIDWorkOrderID2.HeaderText = "WorkOrderID"
                    StyleSearchColumnIDWorkOrderID2.Width = 80
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnIDWorkOrderID2)


                    Dim StyleSearchColumnBarCode2 As New DataGridTextBoxColumn()
                    StyleSearchColumnBarCode2.MappingName = "ItemNumber"
                    StyleSearchColumnBarCode2.HeaderText = "ItemNumber"
                    StyleSearchColumnBarCode2.Width = 95
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnBarCode2)


                    Dim StyleSearchColumnName2 As New DataGridTextBoxColumn()
                    StyleSearchColumnName2.MappingName = "Description"
                    StyleSearchColumnName2.HeaderText = "Description"
                    StyleSearchColumnName2.Width = 125
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnName2)


                    Dim StyleSearchColumnContractNo2 As New DataGridTextBoxColumn()
                    StyleSearchColumnContractNo2.MappingName = "ContractNo"
                    StyleSearchColumnContractNo2.HeaderText = "ContractNo"
                    StyleSearchColumnContractNo2.Width = 85
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnContractNo2)


                    Dim StyleSearchColumnQtyShipped2 As New DataGridTextBoxColumn()
                    StyleSearchColumnQtyShipped2.MappingName = "QtyShipped"
                    StyleSearchColumnQtyShipped2.HeaderText = "Qty Shipped"
                    StyleSearchColumnQtyShipped2.Width = 65
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnQtyShipped2)


                    Dim StyleSearchColumnShipMethod2 As New DataGridTextBoxColumn()
                    StyleSearchColumnShipMethod2.MappingName = "ShipMethod"
                    StyleSearchColumnShipMethod2.HeaderText = "Ship Method"
                    StyleSearchColumnShipMethod2.Width = 100
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchColumnShipMethod2)

                    Dim StyleSearchInvoiceNo2 As New DataGridTextBoxColumn()
                    StyleSearchInvoiceNo2.MappingName = "InvoiceNo"
                    StyleSearchInvoiceNo2.HeaderText = "Invoice No"
                    StyleSearchInvoiceNo2.Width = 100
                    myGridTableStyleSearch2.GridColumnStyles.Add(StyleSearchInvoiceNo2)

                    ''set colors
                    myGridTableStyleSearch2.AlternatingBackColor = Color.LightBlue
                    myGridTableStyleSearch2.SelectionBackColor = Color.Blue
                    myGridTableStyleSearch2.SelectionForeColor = Color.White
                    dgDailySales.TableStyles.Add(myGridTableStyleSearch2)
                End If
            End If

            ' The caption repeats the day and gives the row count, so an empty day shows "No of
            ' Order Lines: 0".
            dgDailySales.CaptionText = "Shipments on Day  " & DateTimeDailySales.Value.ToLongDateString & "  No of Order Lines: " & dtDailySales.Rows.Count.ToString
            cmbCustLocpopulate()


        Catch ex As Exception
            'General error reporting
            Dim strError As String = Me.Text + " , Error - Unable to load shipments reports"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    ''' <summary>
    ''' Shows the delivery address and work order of the grid's current row, but only on the
    ''' shipments tab, since returns rows are not read here. Any failure, such as an address ID with
    ''' no address row, ends in the Catch and an error message, leaving the address box blank
    ''' (loadDailySales blanks it first).
    ''' </summary>
    Private Sub cmbCustLocpopulate()
        '' sub populates delivery address
        Try
            If TabControl1.SelectedTab.Name = "TabPageShipments" Then


                ' A CurrentRowIndex below 0 means the grid has no current row, for example on an
                ' empty day, so there is nothing to look up.
                Dim liUnID As Integer = dgDailySales.CurrentRowIndex
                If liUnID < 0 Then
                    Exit Sub
                End If
                ' Resolves the row through the binding manager and then finds it in dtDailySales,
                ' so the index points to the same data row even if the grid shows rows in another
                ' order.
                liUnID = dtDailySales.Rows.IndexOf(CType(Me.BindingContext(dgDailySales.DataSource, dgDailySales.DataMember).Current, DataRowView).Row)
                Dim objAddresses As New Addresses
                ' Loads the address by the row's AddressID and uses the FullAdd text from the
                ' first returned row.
                Me.txtDeliveryAddress.Text = CStr(objAddresses.loadAddressID(CInt(dtDailySales.Rows(liUnID).Item("AddressID")), My.Settings.UserID, m_UserS).Rows(0).Item("FullAdd"))
                lblSelectLoc.Text = "Delivery Address - Work OrderID: " + dtDailySales.Rows(liUnID).Item("WorkOrderID")
            End If
        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to load required Addresses "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub dgDailySales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDailySales.Click
        cmbCustLocpopulate()

    End Sub
    Dim dtCustIndexCache As New DataTable
    ''' <summary>
    ''' Central reload: the selected tab decides which loader runs and which controls show. The
    ''' month checkbox is only for returns, the print button only for shipments, and GroupBox1 shows
    ''' only with shipments.
    ''' </summary>
    Private Sub loadPage()
        If firstload = 0 Then
            Exit Sub
        End If

        ' Tabs are matched by control name, so renaming either tab page in the designer would stop
        ' the view from loading.
        If TabControl1.SelectedTab.Name = "TabPageShipments" Then
            dgDailySales.TableStyles.Clear()
            chkReturnsMonth.Visible = False
            cmdPrintLog.Visible = True
            loadDailySales()
            GroupBox1.Visible = True
        ElseIf TabControl1.SelectedTab.Name = "TabPageReturns" Then
            chkReturnsMonth.Visible = True
            GroupBox1.Visible = False
            cmdPrintLog.Visible = False
            loadreturnsItems()
        End If

    End Sub
    ''' <summary>
    ''' Account chosen in the picker; 0 means all customers. It filters both the shipments and the
    ''' returns queries.
    ''' </summary>
    Dim SelectedCustomerID As Integer



    Private Sub chkReturnsMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReturnsMonth.Click
        loadPage()
    End Sub

    ''' <summary>
    ''' Fetches customer returns for the selected day or, with the month box checked, for the whole
    ''' month of the selected date. It binds the copied table straight to the grid and sets a
    ''' caption with the period and item count. Errors are reported and leave the grid unchanged.
    ''' </summary>
    Private Sub loadreturnsItems()
        If firstload = 0 Then
            Exit Sub
        End If
        Dim DataTableReturned As DataTable
        Try
            Dim iReadReturns As rem_gen.IreturnsJournal = CType(Activator.GetObject(GetType(IreturnsJournal), locationURI), rem_gen.IreturnsJournal)
            Dim DataParameterTransactions1 As New glExtTransactionsdata
            ' Day mode uses the same 00:00:00 to 23:59:59 range as the shipments query.
            If chkReturnsMonth.Checked = False Then
                DataParameterTransactions1.fromDate = New DateTime(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month, DateTimeDailySales.Value.Day, 0, 0, 0)
                DataParameterTransactions1.tillDate = New DateTime(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month, DateTimeDailySales.Value.Day, 23, 59, 59)
            Else
                ' Month mode runs from the 1st at midnight to the last day at 23:59:59;
                ' DaysInMonth gives that day, for example 29 for February in a leap year and 30
                ' for April.
                DataParameterTransactions1.fromDate = New DateTime(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month, 1, 0, 0, 0)
                DataParameterTransactions1.tillDate = New DateTime(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month, DateTime.DaysInMonth(DateTimeDailySales.Value.Year, DateTimeDailySales.Value.Month), 23, 59, 59)
            End If
            DataParameterTransactions1.AccountID = SelectedCustomerID
            ' intEntity 1 selects customers, as the original inline note says, and AccountID 0
            ' again means every account.
            DataParameterTransactions1.intEntity = 1   'Entity 1 the Customer
            DataTableReturned = New DataTable
            DataTableReturned = iReadReturns.loadrjItemDetails(DataParameterTransactions1, My.Settings.UserID, m_UserS).Copy

            ' The Date column is hidden only in day mode, where every row has the same date; in
            ' month mode it stays visible to tell the days apart.
            If chkReturnsMonth.Checked = False Then
                DataTableReturned.Columns.Item("Date").ColumnMapping = MappingType.Hidden
                dgDailySales.CaptionText = "Returns - " & DateTimeDailySales.Value.ToLongDateString & "   Items: " & DataTableReturned.Rows.Count.ToString
            Else
                dgDailySales.CaptionText = "Returns - " & SharedFunctions.glPeriods.returnMonthName(DateTimeDailySales.Value.Month) & " " & DateTimeDailySales.Value.Year.ToString & "   Items: " & DataTableReturned.Rows.Count.ToString
            End If
            dgDailySales.DataSource = DataTableReturned
        Catch ex As Exception
            'General error reporting
            Dim strError As String = Me.Text + " , Error - Unable to load daily returns Report"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        loadPage()


    End Sub

    ''' <summary>
    ''' Printing is offered only for shipments; the button is hidden on the returns tab, and this
    ''' check blocks it there as well.
    ''' </summary>
    Private Sub cmdPrintLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintLog.Click
        If TabControl1.SelectedTab.Name = "TabPageShipments" Then
            PrintShipping()
        End If

    End Sub


    ''' <summary>
    ''' Sets up a landscape print job whose pages are drawn by printDoc_PrintPage. Nothing prints
    ''' unless the user confirms the print dialog.
    ''' </summary>
    Private Sub PrintShipping()

        Dim printDoc As New Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = "Shipping"

        ' Assign PrintPage event handler.
        AddHandler printDoc.PrintPage, New System.Drawing.Printing.PrintPageEventHandler(AddressOf printDoc_PrintPage)

        ' Create instance of PrintDialog
        Dim ppvDialog As New PrintDialog
        ppvDialog.Document = printDoc
        Dim result As DialogResult
        ' Obtain user's desired printing options.
        result = ppvDialog.ShowDialog()
        ' lp and pc must go back to 0 before each job; otherwise a second print would start after
        ' the last row printed before and go on counting pages.
        If result = DialogResult.OK Then
            ' Set current print position to zero.
            lp = 0
            pc = 0
            printDoc.Print()
        End If
    End Sub
    ''' <summary>
    ''' Row cursor across pages: it keeps its value between PrintPage calls, so each page continues
    ''' from where the previous one stopped.
    ''' </summary>
    Dim lp As Integer ''current row in the print data
    ''' <summary>
    ''' Page counter for the footer; it is incremented once per page.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Draws one page of the grid's current table. It prints a header with the account name and the
    ''' day, a rule, and column titles. Then it prints as many rows as fit, starting at row lp, and
    ''' finally a footer with the page number, print time and user. HasMorePages is set while rows
    ''' remain, so the print engine calls it again for the next page.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim dtPrint As New DataTable
            dtPrint = CType(Me.dgDailySales.DataSource, DataTable)

            'If there aren't any transactions there is no need to print
            If dtPrint.Rows.Count = 0 Then
                ' An empty table prints nothing; HasMorePages keeps its default of False, so the
                ' job ends after this blank page.
                Exit Sub
            End If

            Dim i As Integer
            Dim printFont_1 As Font = New Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFont As Font = New Font("Arial", 10)
            Dim SmallFont As Font = New Font("Arial", 7)
            Dim rec As Rectangle = e.MarginBounds
            ' Xpointlimit is the horizontal drawing position and XpointStart the vertical one,
            ' both starting at the top-left corner of the margin area.
            Dim Xpointlimit As Single = rec.Left
            rec = e.MarginBounds
            Dim XpointStart As Single = rec.Top
            Dim SmallHeight As Single = SmallFont.GetHeight(e.Graphics)
            Dim PrintHeight As Single = printFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, printFont_1, Brushes.Black, Xpointlimit, XpointStart)
            XpointStart = XpointStart + PrintHeight
            XpointStart = XpointStart + SmallHeight
            If Me.SelectedCustomerID = 0 Then
                e.Graphics.DrawString("Shipments On Day:  " & DateTimeDailySales.Value.ToLongDateString, printFont, Brushes.Black, Xpointlimit, XpointStart)
            Else
                e.Graphics.DrawString("Shipments on Day: " & DateTimeDailySales.Value.ToLongDateString & "      Customer: " & CStr(Me.lblselectedCustomerName.Text), printFont, Brushes.Black, Xpointlimit, XpointStart)
            End If


            XpointStart = XpointStart + SmallHeight
            XpointStart = XpointStart + SmallHeight

            ' The printable width is split into eighths as the base column width; with a 900-unit
            ' margin area printAreaLength = CInt(900 / 8) = 112, since CInt rounds 112.5 to the
            ' even number.
            Dim places As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            Dim printAreaLength As Integer = CInt(places / 8)
            XpointStart = XpointStart + PrintHeight
            Dim pt1 As Point = New Point(e.MarginBounds.Left, CInt(XpointStart)) ''start just below the header
            Dim pt2 As Point = New Point(e.MarginBounds.Right, CInt(XpointStart))
            e.Graphics.DrawLine(Pens.Black, pt1, pt2)

            XpointStart = XpointStart + SmallHeight
            'goes through columns and puts them across in C1..Cn
            For Each dc As DataColumn In dtPrint.Columns
                ' Only the named columns are printed, in the table's own column order. Each one
                ' moves the x position by its own offset from printAreaLength: -10 for ShippingRef
                ' and WorkOrderID, +10 for Customer, +30 for Description, -30 for QtyShipped, and
                ' none for the rest. With 112 this places ShipMethod at left + 774 when Customer
                ' is included.
                If dc.ColumnName.ToString = "ShippingRef" Then
                    e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                    XpointLimit = XpointLimit + (printAreaLength - 10)
                Else
                    If dc.ColumnName.ToString = "WorkOrderID" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + (printAreaLength - 10)
                    ElseIf dc.ColumnName.ToString = "Customer" And Me.SelectedCustomerID = 0 Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + (printAreaLength + 10)
                    ElseIf dc.ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + printAreaLength

                    ElseIf dc.ColumnName.ToString = "Description" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + (printAreaLength + 30)

                    ElseIf dc.ColumnName.ToString = "ContractNo" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + printAreaLength

                    ElseIf dc.ColumnName.ToString = "QtyShipped" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + (printAreaLength - 30)
                    ElseIf dc.ColumnName.ToString = "ShipMethod" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        XpointLimit = XpointLimit + printAreaLength

                    End If
                End If

            Next

            XpointStart = XpointStart + PrintHeight
            rec = e.MarginBounds

            XpointLimit = rec.Left
            ' Rows per page are the space left between the current y position and 25 units above
            ' the bottom margin, divided by the body line height and rounded. For example, 450
            ' units at 16 per line gives 28 rows. The 25 units keep the footer rule clear.
            Dim lpp As Single = CType((e.MarginBounds.Bottom - 25 - XpointStart) / PrintHeight, Integer)
            ' These locals hold the previous row's ShipMethod, Customer and ShippingRef values;
            ' because they are reset on each call, the first row of every page prints its values
            ' in full.
            Dim CurrentPartStatuslID As String = ""
            Dim CurrentTypeLID As String = ""
            Dim CurrentWarehouseLID As String = ""


            Dim print As Integer = 0
            ' Stops when the page is full or when lp reaches the row count, whichever comes first.
            While print < lpp
                If lp = dtPrint.Rows.Count Then
                    Exit While
                End If
                ' The per-row offsets must match the header loop above exactly, or values would
                ' not sit under their titles.
                For i = 0 To dtPrint.Columns.Count - 1
                    If dtPrint.Columns(i).ColumnName.ToString = "ShippingRef" Then
                        ' A ShippingRef equal to the one in the previous row is printed as ''
                        ' (ditto marks) so groups of lines from one shipment read as a block.
                        If CurrentWarehouseLID <> dtPrint.Rows(lp).Item(i) Then
                            e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        Else
                            e.Graphics.DrawString("''", SmallFont, Brushes.Black, XpointLimit, XpointStart)
                        End If
                        CurrentWarehouseLID = CType(dtPrint.Rows(lp).Item(i), String)
                        XpointLimit = XpointLimit + (printAreaLength - 10)

                    Else
                        If dtPrint.Columns(i).ColumnName.ToString = "WorkOrderID" Then
                            e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            XpointLimit = XpointLimit + (printAreaLength - 10)
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "Customer" And Me.SelectedCustomerID = 0 Then
                            If CurrentTypeLID <> dtPrint.Rows(lp).Item(i) Then
                                e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            Else
                                e.Graphics.DrawString("''", SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            End If
                            CurrentTypeLID = CType(dtPrint.Rows(lp).Item(i), String)
                            XpointLimit = XpointLimit + (printAreaLength + 10)
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "ItemNumber" Then
                            e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            XpointLimit = XpointLimit + printAreaLength

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "Description" Then
                            e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            XpointLimit = XpointLimit + (printAreaLength + 30)

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "ContractNo" Then
                            e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            XpointLimit = XpointLimit + printAreaLength

                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "QtyShipped" Then
                            e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            XpointLimit = XpointLimit + (printAreaLength - 30)
                        ElseIf dtPrint.Columns(i).ColumnName.ToString = "ShipMethod" Then

                            ' ShipMethod is the last printed column, so the x position is not
                            ' moved; it goes back to the left margin after each row.
                            If CurrentPartStatuslID <> dtPrint.Rows(lp).Item(i) Then
                                e.Graphics.DrawString(CType(dtPrint.Rows(lp).Item(i), String), SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            Else
                                e.Graphics.DrawString("''", SmallFont, Brushes.Black, XpointLimit, XpointStart)
                            End If

                            CurrentPartStatuslID = CType(dtPrint.Rows(lp).Item(i), String)
                        End If
                    End If
                Next
                ' Next line down and back to the left margin for the next row.
                XpointStart = XpointStart + PrintHeight
                rec = e.MarginBounds

                XpointLimit = rec.Left
                print += 1
                lp += 1
            End While
            ' While rows remain, the print engine calls PrintPage again for the next page, and
            ' that call resumes at the current lp.
            If lp < dtPrint.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin, below the 25-unit gap kept by
            ' lpp. The page number and the print stamp are drawn just under the margin line.
            pt1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            pt2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, pt1, pt2)
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, SmallFont, Brushes.Black, CType(e.MarginBounds.Right - 50, Single), e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now.ToString & "    Printed By:  " & My.Settings.UserName, SmallFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts are created on every page call and disposed at the end of it.
            printFont_1.Dispose()
            printFont.Dispose()
            SmallFont.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to print details   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        '''****************************************************
        '''*****copies gridview to clipboard
        '''******************************************************
        Dim ToClipBoard As New pmsPrintFunctions.CopyToClipBoard
        ' Copies whatever table the grid holds, shipments or returns. Passing True keeps the data
        ' on the clipboard after the application closes.
        Clipboard.SetDataObject(ToClipBoard.CopyToClipBoard(CType(dgDailySales.DataSource, DataTable)), True)

    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        'copies gridview to Excel document
        Dim ToExcel As New pmsPrintFunctions.ExcelPrintData
        ' Exports the grid's current table, shipments or returns, through the shared Excel helper.
        ToExcel.CopyToExcel(CType(dgDailySales.DataSource, DataTable), "")
    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        Dim FormHelp As New frmHelpDLG
        FormHelp.Show()
        ' Making the help window an owned form keeps it above this form and closes it when this
        ' form closes.
        Me.AddOwnedForm(FormHelp)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Stays 0 until Load sets it to 1; loadPage and both loaders return at once while it is 0.
    ''' </summary>
    Dim firstload As Integer

    ''' <summary>
    ''' The table bound to the grid for shipments; loadDailySales replaces it on every load, and
    ''' cmbCustLocpopulate reads the current row from it.
    ''' </summary>
    Dim dtDailySales As New DataTable
End Class
