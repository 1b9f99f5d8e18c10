' Dialog that records a shipment for order lines passed in by the caller, then produces a shipping
' note as a printout, a PDF file or both, with optional address labels and an emailed PDF. On load
' it restores per-user choices from the registry, binds the lines to the grid, flags lines without
' allocated stock and fills the ship-method and transaction-type lists from cached attribute
' tables. The save button validates the form, checks the customer's credit, loads company and
' customer addresses into the shared semail object and sends the lines to the remote shipping
' service. The print and PDF routines then read those addresses through the index fields
' shippingadr, slmain and sldelivery. The shipment is saved once, later clicks only regenerate
' documents, and on close the current choices are written back to the registry.
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Imports rem_gen
Imports SharedFunctions
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports pmsPrintFunctions

Imports System.Data.DataSet
Imports System.Net.Mail
Imports Siberix.Utils
Imports Siberix.PDF
Imports Siberix.Drawing
Imports Siberix.Drawing.Layout


Public Class frmShippingDLG
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order lines to ship, filled by the caller before the form is shown. Columns read here
    ''' include WorkOrderID, ItemNumber, ItemDescription, StockQty, UnitQty, UnitDescription,
    ''' Warehouse, Location, ContractNo, CustRef, UnitPrice and ItemDiscount. The grid, the credit
    ''' check, both document layouts and the server update all work from this one table.
    ''' </summary>
    Public dtLines As New DataTable

    Private printoption As Integer = 1

    ''' <summary>
    ''' Caller-supplied attribute set. Its table 1 holds the ship methods (ShipMethod, ShipMethodID,
    ''' StdCharge) and is bound straight to cmbShipMethod, so the combo's SelectedIndex is used as a
    ''' row index into that table by setShipCharges, the save handler and cmdLabelDefaults_Click.
    ''' </summary>
    Public dsoeAttributesCache As New DataSet

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & _
    My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Holds the printer picked in the print dialog of the last printSN run.
    ''' </summary>
    Private PrinterName As String = ""

    ''' <summary>
    ''' Set through UserID and sent with the shipment update as dtDSParameters.userID, whereas the
    ''' remote calls themselves pass My.Settings.UserID together with m_UserS.
    ''' </summary>
    Private m_UserID As Integer
    Private Per As New Permissions
    ''' <summary>
    ''' Shared holder for the shipment header: customer name, ship method, notes, reference and the
    ''' two address tables dtBadr (read at row shippingadr) and dtCadr (read at rows slmain and
    ''' sldelivery). It is filled by the save handler or cmdLabelDefaults_Click and then read by
    ''' both document builders, the label dialog and the email step.
    ''' </summary>
    Private semail As New ASNeMail

    ''' <summary>
    ''' Load flag, 0 until Form_Load has finished. setShipCharges ignores calls while it is 0, so
    ''' the SelectedIndexChanged raised while the ship-method list is being bound does not fill the
    ''' charge box early; Load then calls setShipCharges once itself.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Shipment reference printed on the documents and sent to the server. For std transactions it
    ''' comes from the caller; for pos transactions the save handler fetches a new one with
    ''' pickNoteRef.
    ''' </summary>
    Public ShippingRefNo As String
    ''' <summary>
    ''' Tested against pos and std only. It chooses how the reference is obtained, whether lines
    ''' show a Location or a CustRef column, and whether a sales receipt number joins the title. Any
    ''' other value skips the address load and the title line and leaves the printed column width
    ''' undivided.
    ''' </summary>
    Public trnType As String = ""
    Public ShipMethodID As Integer
    Public AddressID As Integer
    Public AccountName As String
    Public SalesOrderID As String
    ''' <summary>
    ''' AccountID and AddressID are passed to semail.loadAddresses; AccountID is also the customer
    ''' in the shipment update and the credit check, and it is printed in the document footers.
    ''' </summary>
    Public AccountID As Integer

    Private dsAttributesCache As New DataSet
    Public Cancel As Boolean = False
    Public filepath As String = ""
    ''' <summary>
    ''' Set once the server update succeeds; from then on DataGrid1_DoubleClick no longer removes
    ''' lines.
    ''' </summary>
    Public Shipped As Boolean = False
    ''' <summary>
    ''' Full path of the last PDF written by SaveAsPDF. cmdOpenPDF_Click and the email attachment
    ''' use it, and an empty value means no PDF has been made in this session.
    ''' </summary>
    Public fullPath As String = ""
    Private m_UserS As String
    ''' <summary>
    ''' Print state kept between PrintPage calls: lp is the index of the next line to print and pc
    ''' the number of the last page drawn. printSN resets both to 0 before each job because
    ''' SN_PrintPage resumes from them on every page.
    ''' </summary>
    Private lp As Integer, pc As Integer
    Public ReturnShippingReference As String
    ''' <summary>
    ''' Set to 1 once the two combo boxes are bound, so later calls to loadTransactionTypes do not
    ''' bind them again.
    ''' </summary>
    Private attributesLoaded As Integer = 0

    Public StatusID As Integer

    Public ShipChargePOS As Decimal

    ''' <summary>
    ''' Row indexes into semail's address tables: shippingadr into dtBadr for the company shipping
    ''' address, slmain and sldelivery into dtCadr for the customer's account and delivery
    ''' addresses. When slmain equals sldelivery both layouts show one delivery address; otherwise
    ''' invoice and delivery appear side by side.
    ''' </summary>
    Private sldelivery As Integer
    Private slmain As Integer
    Private shippingadr As Integer
    ''' <summary>
    ''' Guards the label prefixing in the save handler so tel:, fax:, email: and contact: are added
    ''' once. If the server update throws, the save block runs again on the next click, and without
    ''' this flag a value would become tel: tel: 0123.
    ''' </summary>
    Private addressesFormatted As Boolean = False

    Private toolTip1 As New ToolTip

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property
    ''' <summary>
    ''' m_UserS is passed together with My.Settings.UserID to the server and data calls made from
    ''' this form.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property


    ''' <summary>
    ''' Runs in a fixed order: the lists are loaded before the registry values, the grid is bound
    ''' and checked before lf is set, and only then is the charge filled from the selected ship
    ''' method. Each registry value has its own Try so a missing or unreadable value leaves only
    ''' that control at its default.
    ''' </summary>
    Private Sub frmShippingDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' center form
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        ' Default note used when no Notes value is stored; the registry read below replaces it.
        txtShippingNotes.Text = 1

        'get transaction types 
        loadTransactionTypes()

        Dim reg0 As Microsoft.Win32.RegistryKey
        Try
            cmbPrintAcrobat.SelectedIndex = 1
            ' The ShipNote1 key under HKEY_CURRENT_USER holds Position, filepath, Copies, Labels,
            ' logo, Notes and docName, all written by saveIndexes on close. Position is the output
            ' choice in cmbPrintAcrobat as the save handler reads it: 0 prints, 1 saves a PDF and
            ' 2 does both, so the default 1 means PDF only.
            reg0 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg0 Is Nothing Then
                Dim savedPosition As Object = reg0.GetValue("Position", 1)
                reg0.Close()
                cmbPrintAcrobat.SelectedIndex = savedPosition
            End If
        Catch ex As Exception
            cmbPrintAcrobat.SelectedIndex = 1
        End Try

        Dim reg As Microsoft.Win32.RegistryKey
        Try
            reg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg Is Nothing Then
                filepath = reg.GetValue("filepath", "")
                reg.Close()
            End If
        Catch ex As Exception
            filepath = ""
        End Try
        ' The label shows the folder as read here; cmdFilePath_Click updates it when the folder
        ' changes.
        lblpdfFilepath.Text = "filepath: " & filepath

        NumericPrintCopies.Value = 2
        Dim reg1 As Microsoft.Win32.RegistryKey
        Try
            reg1 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg1 Is Nothing Then
                ' saveIndexes stores the copy count with SetValue, which keeps a non-integer value
                ' as a string, so the value read back is text such as 2 and is converted by the
                ' assignment. A value outside the control's Minimum and Maximum throws, and the
                ' catch restores 2.
                Dim savedCopies As Object = reg1.GetValue("Copies", 2)
                reg1.Close()
                NumericPrintCopies.Value = savedCopies
            End If
        Catch ex As Exception
            NumericPrintCopies.Value = 2
        End Try

        Dim reg2 As Microsoft.Win32.RegistryKey
        Try
            reg2 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg2 Is Nothing Then
                ' Check box states come back as the strings True or False and are converted on
                ' assignment; an unreadable value leaves the box unchanged.
                Dim savedLabels As Object = reg2.GetValue("Labels", 0)
                reg2.Close()
                chkIncludeAddressLabels.Checked = savedLabels
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        Dim reg3 As Microsoft.Win32.RegistryKey
        Try
            reg3 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg3 Is Nothing Then
                Dim savedLogo As Object = reg3.GetValue("logo", 0)
                reg3.Close()
                chkLogo.Checked = savedLogo
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        Dim reg4 As Microsoft.Win32.RegistryKey
        Try
            reg4 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg4 Is Nothing Then
                txtShippingNotes.Text = reg4.GetValue("Notes", 1)
                reg4.Close()
            End If
        Catch ex As Exception
            txtShippingNotes.Text = 1
        End Try

        Dim reg5 As Microsoft.Win32.RegistryKey
        Try
            txtDocName.Text = "Shipping Note"
            reg5 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", False)
            If Not reg5 Is Nothing Then
                ' saveIndexes writes docName only when the box is not empty, so a cleared name is
                ' never stored and the last saved name, or Shipping Note, returns next time.
                txtDocName.Text = reg5.GetValue("docName", "Shipping Note")
                reg5.Close()
            End If
        Catch ex As Exception
            txtDocName.Text = "Shipping Note"
        End Try

        setTableStyle()

        ' bind line data grid to line data table 

        DataGrid1.DataSource = dtLines

        DataGrid1.CaptionText = "No of Order Lines:  " & dtLines.Rows.Count.ToString

        ' DialogResult is held at None on purpose: assigning any other value closes a modal form,
        ' and only cmdCancel_Click sets OK.
        DialogResult = Windows.Forms.DialogResult.None

        lblShippingCharges.Text = "Shipping Charges " & My.Settings.CurrencySymbol


        ' stock check
        stockCheck()

        ' sets flag to indicate form has loaded
        lf = 1

        ' load charges per default ship method

        setShipCharges()

        tooltips()

    End Sub
    ''' <summary>
    ''' Builds the grid's column layout once. A table style applies only while its MappingName
    ''' equals dtLines.TableName, so renaming the table after load would leave the grid showing its
    ''' default columns. The Count check stops a second call from adding a duplicate style.
    ''' </summary>
    Private Sub setTableStyle()

        If DataGrid1.TableStyles.Count = 0 Then

            ' Create a table style to match the grid display
            Dim dtGridStyle As New DataGridTableStyle()

            dtGridStyle.MappingName = dtLines.TableName.ToString

            Dim dTextBoxColstatusDesc As New DataGridTextBoxColumn()
            dTextBoxColstatusDesc.MappingName = "WorkOrderID"
            dTextBoxColstatusDesc.HeaderText = "WorkOrderID"
            dTextBoxColstatusDesc.Width = 115
            dtGridStyle.GridColumnStyles.Add(dTextBoxColstatusDesc)

            dTextBoxColstatusDesc = New DataGridTextBoxColumn()
            dTextBoxColstatusDesc.MappingName = "ItemNumber"
            dTextBoxColstatusDesc.HeaderText = "ItemNumber"
            dTextBoxColstatusDesc.Width = 115
            dtGridStyle.GridColumnStyles.Add(dTextBoxColstatusDesc)

            Dim dTextBoxColel As New DataGridTextBoxColumn()
            dTextBoxColel.MappingName = "ItemDescription"
            dTextBoxColel.HeaderText = "Description"
            dTextBoxColel.Width = 165
            dtGridStyle.GridColumnStyles.Add(dTextBoxColel)

            Dim dTextBoxCollot As New DataGridTextBoxColumn()
            dTextBoxCollot.MappingName = "OrderQty"
            dTextBoxCollot.HeaderText = "OrderQty"
            dTextBoxCollot.Width = 55
            dtGridStyle.GridColumnStyles.Add(dTextBoxCollot)

            Dim dTextBoxColcuty As New DataGridTextBoxColumn()
            dTextBoxColcuty.MappingName = "StockQty"
            dTextBoxColcuty.HeaderText = "StockQty"
            dTextBoxColcuty.Width = 55
            dtGridStyle.GridColumnStyles.Add(dTextBoxColcuty)

            Dim dTextBoxColccy As New DataGridTextBoxColumn()
            dTextBoxColccy.MappingName = "UnitQty"
            dTextBoxColccy.HeaderText = "Unit"
            dTextBoxColccy.Width = 50
            dtGridStyle.GridColumnStyles.Add(dTextBoxColccy)

            Dim dTextBoxColquote As New DataGridTextBoxColumn()
            dTextBoxColquote.MappingName = "Warehouse"
            dTextBoxColquote.HeaderText = "Warehouse"
            dTextBoxColquote.Width = 105
            dtGridStyle.GridColumnStyles.Add(dTextBoxColquote)

            Dim dTextBoxColtext As New DataGridTextBoxColumn()
            dTextBoxColtext.MappingName = "Location"
            dTextBoxColtext.HeaderText = "Location"
            dTextBoxColtext.Width = 140
            dtGridStyle.GridColumnStyles.Add(dTextBoxColtext)


            dtGridStyle.AlternatingBackColor = Color.LightBlue
            dtGridStyle.SelectionBackColor = Color.Blue
            dtGridStyle.SelectionForeColor = Color.White

            DataGrid1.TableStyles.Add(dtGridStyle)
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking removes the current line from the shipment. Delete followed by AcceptChanges
    ''' takes the row out of Rows at once, so the caption, credit check and server update see one
    ''' line fewer, and a No Allocated Stock error set by stockCheck leaves with the row; this is
    ''' how such lines are cleared before saving.
    ''' </summary>
    Private Sub DataGrid1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.DoubleClick
        ' Delete row from grid on double click
        If Shipped = True Then Return ' do nothing
        Dim rowindex As Integer = DataGrid1.CurrentRowIndex
        dtLines.Rows(rowindex).Delete()
        dtLines.AcceptChanges()
        DataGrid1.CaptionText = "No of Order Lines:  " & dtLines.Rows.Count.ToString
    End Sub
    Private Sub tooltips()
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(Me.lblPrint, "Print and pdf documents can be generated after saving transaction. Click on 'Save Shipment' again to recreate documents")
        toolTip1.SetToolTip(Me.Label3, "Default Print Copies - updateable")
        toolTip1.SetToolTip(Me.Label4, "Default Document Name - updateable")
        toolTip1.SetToolTip(Me.cmdCancel, "Cancel Shipment / Exit after saving shipment")
        toolTip1.SetToolTip(Me.cmdPrintAdviceNote, "Save Shipment")
        toolTip1.SetToolTip(Me.cmdOpenPDF, "PDF Open")
        toolTip1.SetToolTip(Me.cmdFilePath, "Set PDF document storage filepath: " & filepath)
        toolTip1.SetToolTip(Me.cmdEmail, "PDF Email")
        toolTip1.SetToolTip(Me.cmdLabelDefaults, "Address label printer setup and preview")
        toolTip1.SetToolTip(Me.lblShippingCharges, "shipping charge - updateable")
        toolTip1.SetToolTip(Me.lblShippingMethod, "Default customer shipping method - updateable")
        toolTip1.SetToolTip(Me.lblShippingNotes, "Default shipping document note - updateable")
        toolTip1.SetToolTip(Me.lblTransactionType, "Default stock transaction type")
        toolTip1.SetToolTip(Me.chkIncludeAddressLabels, "Print address label when saving shipment")
        toolTip1.SetToolTip(Me.chkLogo, "Print company logo on ship note. Recommend printer settings to 'Black and White' print.")
    End Sub
    ''' <summary>
    ''' Public entry that fills the transaction-type and ship-method lists. loadValueRanges runs on
    ''' every call, before the attributesLoaded guard, so the attribute cache is reloaded even when
    ''' the lists are already bound.
    ''' </summary>
    Public Sub loadTransactionTypes()
        Try

            loadValueRanges()

            If attributesLoaded > 0 Then Exit Sub

            Me.cmbTransactionType.ValueMember = "TransactionTypeID"
            Me.cmbTransactionType.DisplayMember = "TransactionType"
            ' Table 5 of the inventory attribute cache supplies the transaction types. A copy is
            ' bound, so a later reload of dsAttributesCache does not alter the rows behind the
            ' combo.
            cmbTransactionType.DataSource = dsAttributesCache.Tables(5).Copy

            ' set to ship as default
            ' FindStringExact returns -1 when there is no "Ship" row, which leaves nothing selected. The save
            ' then stops at the transaction type check.
            cmbTransactionType.SelectedIndex = cmbTransactionType.FindStringExact("Ship")

            ' display local cache
            cmbShipMethod.DisplayMember = "ShipMethod"
            cmbShipMethod.ValueMember = "ShipMethodID"
            ' Bound to the caller's table rather than a copy; the index lookups elsewhere rely on
            ' the combo rows following this table's rows in order.
            cmbShipMethod.DataSource = dsoeAttributesCache.Tables(1)

            ' The caller's ShipMethodID is selected only when there are lines. The
            ' SelectedIndexChanged this raises reaches setShipCharges while lf is still 0 and is
            ' ignored.
            If dtLines.Rows.Count > 0 Then cmbShipMethod.SelectedValue = Me.ShipMethodID
            attributesLoaded = 1
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to load transaction type ", ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Fills dsAttributesCache from inv_attributes.xml in the application folder when that file
    ''' exists, otherwise from the server through getItemValueRangesDB, which also writes the file.
    ''' A file that cannot be read is logged and replaced by a fresh server load. It returns False
    ''' only when the outer Try fails; a failed server load is logged inside getItemValueRangesDB
    ''' and still ends in True here.
    ''' </summary>
    Private Function loadValueRanges() As Boolean

        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Try
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml")
                Else
                    getItemValueRangesDB()
                End If

            Catch ex As Exception
                ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to read attributes file  ", ex.Message, True)
                ' ignore - get attributes from database and overwrite xml file 
                getItemValueRangesDB()
            End Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to load attributes", ex.Message, True)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Clears the cache, replaces it with the server's loadItemTypeClass result and saves that
    ''' locally with WriteSchema, so a later ReadXml restores the same tables and column types. A
    ''' write failure is only logged and the in-memory cache is still used.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean

        ' attributes database read

        Try
            dsAttributesCache.Clear()
            Dim obj As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsAttributesCache = obj.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to save attributes locally  ", ex.Message, True)
            End Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to load attributes", ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Marks each line whose StockQty is 0 with a column error on Location. The error makes
    ''' dtLines.HasErrors true, which the save handler refuses, so such lines must be removed by
    ''' double-clicking before the shipment can be saved. Lines with stock are untouched, and
    ''' nothing here clears an error.
    ''' </summary>
    Private Sub stockCheck()
        ' check locations exist or if stock allocation = 0 then create error
        Dim i As Integer
        For i = 0 To dtLines.Rows.Count - 1
            If dtLines.Rows(i).Item("StockQty") = 0 Then dtLines.Rows(i).SetColumnError("Location", "No Allocated Stock")

        Next
    End Sub
    Private Sub loadData()
        DataGrid1.CaptionText = "No of Order Lines:  " & dtLines.Rows.Count.ToString
    End Sub
    ''' <summary>
    ''' Saves the shipment on the first successful click, then outputs the documents. Checks run in
    ''' order: empty grid, line errors, PDF folder, label printer, charge format, ship method,
    ''' transaction type and credit; each failure leaves the form open with nothing sent. The server
    ''' update runs only while lblEmailStatus is not Shipping_saved, so after success later clicks
    ''' go straight to printing, PDF and logging, which is how documents are recreated.
    ''' </summary>
    Private Sub cmdPrintAdviceNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintAdviceNote.Click
        ' save shipment data - updateinventory and order invoice no 
        If dtLines.Rows.Count = 0 Then Exit Sub
        Me.DialogResult = DialogResult.None

        ErrorProvider1.SetError(txtShippingCharges, "")
        ErrorProvider1.SetError(cmbShipMethod, "")
        ErrorProvider1.SetError(cmbTransactionType, "")

        'check for any errors in grid
        If dtLines.HasErrors Then
            MsgBox("Errors must be cleared before shipment details can be saved.", , Me.Text)
            Exit Sub
        End If

        ' Indexes 1 and 2 both write a PDF, so the folder chosen through cmdFilePath_Click or read
        ' from the registry must exist before anything is saved.
        If cmbPrintAcrobat.SelectedIndex = 1 Or cmbPrintAcrobat.SelectedIndex = 2 Then
            If Not My.Computer.FileSystem.DirectoryExists(filepath) Then
                MessageBox.Show("The file path where PDF documents are saved must be specified.", "Create Shipment", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If

        If chkIncludeAddressLabels.Checked = True Then
            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", , Me.Text)
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
        End If

        ' An empty charge is taken as 0.00 before validation, so only malformed text is rejected.
        If txtShippingCharges.Text = "" Then
            txtShippingCharges.Text = "0.00"
        End If

        If Not verifyDecimal.valid(Me.txtShippingCharges.Text) Then
            ErrorProvider1.SetError(txtShippingCharges, "Shipping charges must be specified in a ##.00 format")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        If cmbShipMethod.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbShipMethod, "Ship method must be specified")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        If cmbTransactionType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbTransactionType, "Stock transaction type must be specified")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' check debtors balance
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If Not balanceCheck() Then Me.DialogResult = DialogResult.None : Exit Sub

        ' set email header  
        Dim i As Integer = cmbShipMethod.SelectedIndex
        ' The combo index is used directly as the row number in table 1 of dsoeAttributesCache;
        ' index 2, for example, reads the third ship-method row.
        semail.ShipMethod = dsoeAttributesCache.Tables(1).Rows(i).Item("ShipMethod")
        semail.Notes = txtShippingNotes.Text

        ' lblEmailStatus doubles as the saved marker; its text becomes Shipping_saved only after
        ' updateShipping returns without error.
        If lblEmailStatus.Text <> "Shipping_saved" Then
            ' save shipment
            If semail.dtCadr.Rows.Count = 0 And semail.dtBadr.Rows.Count = 0 Then
                ' Addresses are loaded only while both address tables are still empty, so a retry
                ' after a failed update, or a save after the label setup, reuses what is already
                ' loaded. A pos shipment gets a new reference from the server here; a std shipment
                ' keeps the one from the caller.
                If trnType = "pos" Then

                    ' pickNoteRef returns n.a when its server call fails, and the save carries on
                    ' with that text as the reference.
                    ShippingRefNo = pickNoteRef()

                    semail.Customer = AccountName
                    ' A False result from loadAddresses stops the save before anything is sent.
                    If Not semail.loadAddresses(AccountID, AddressID, My.Settings.UserID, m_UserS) Then Exit Sub

                ElseIf trnType = "std" Then

                    If Not semail.loadAddresses(AccountID, AddressID, My.Settings.UserID, m_UserS) Then Exit Sub
                    semail.Customer = AccountName
                End If
            End If

            ' get address indexes
            shippingadr = semail("Shipping")
            If shippingadr < 0 Then Exit Sub ' no shipping and delivery addresses
            slmain = semail.addressTypeSL("Accounts")
            If slmain < 0 Then Exit Sub ' no main address
            sldelivery = semail.sldelivery

            ' Copied into semail because the document builders and the label dialog read the
            ' reference from there, not from ShippingRefNo.
            semail.ShippingRefNo = ShippingRefNo

            ' save shipment details to database

            dtLines.AcceptChanges()

            ' format addresses fields
            If Not addressesFormatted Then
                ' Items 6, 8, 7 and 9 of the company row get the tel:, fax:, email: and contact:
                ' prefixes when not empty, so both layouts can print them as they stand. For
                ' example 0123 456 becomes tel: 0123 456, while an empty fax stays empty and is
                ' skipped by the layouts.
                If Me.semail.dtBadr.Rows(shippingadr).Item(6) > "" Then Me.semail.dtBadr.Rows(shippingadr).Item(6) = "tel: " & Me.semail.dtBadr.Rows(shippingadr).Item(6)
                If Me.semail.dtBadr.Rows(shippingadr).Item(8) > "" Then Me.semail.dtBadr.Rows(shippingadr).Item(8) = "fax: " & Me.semail.dtBadr.Rows(shippingadr).Item(8)
                If Me.semail.dtBadr.Rows(shippingadr).Item(7) > "" Then Me.semail.dtBadr.Rows(shippingadr).Item(7) = "email: " & Me.semail.dtBadr.Rows(shippingadr).Item(7)
                If Me.semail.dtBadr.Rows(shippingadr).Item(9) > "" Then Me.semail.dtBadr.Rows(shippingadr).Item(9) = "contact: " & Me.semail.dtBadr.Rows(shippingadr).Item(9)

                If Me.semail.dtCadr.Rows(slmain).Item(6) > "" Then Me.semail.dtCadr.Rows(slmain).Item(6) = "tel: " & Me.semail.dtCadr.Rows(slmain).Item(6)
                If Me.semail.dtCadr.Rows(slmain).Item(8) > "" Then Me.semail.dtCadr.Rows(slmain).Item(8) = "fax: " & Me.semail.dtCadr.Rows(slmain).Item(8)
                If Me.semail.dtCadr.Rows(slmain).Item(7) > "" Then Me.semail.dtCadr.Rows(slmain).Item(7) = "email: " & Me.semail.dtCadr.Rows(slmain).Item(7)
                If Me.semail.dtCadr.Rows(slmain).Item(9) > "" Then Me.semail.dtCadr.Rows(slmain).Item(9) = "contact: " & Me.semail.dtCadr.Rows(slmain).Item(9)

                ' The delivery row is prefixed separately only when it is a different row from the
                ' account row; when the indexes are equal that row was already prefixed above and
                ' would otherwise get each label twice.
                If slmain <> sldelivery Then
                    ' delivery address different from account address

                    If Me.semail.dtCadr.Rows(sldelivery).Item(6) > "" Then Me.semail.dtCadr.Rows(sldelivery).Item(6) = "tel: " & Me.semail.dtCadr.Rows(sldelivery).Item(6)
                    If Me.semail.dtCadr.Rows(sldelivery).Item(8) > "" Then Me.semail.dtCadr.Rows(sldelivery).Item(8) = "fax: " & Me.semail.dtCadr.Rows(sldelivery).Item(8)
                    If Me.semail.dtCadr.Rows(sldelivery).Item(7) > "" Then Me.semail.dtCadr.Rows(sldelivery).Item(7) = "email: " & Me.semail.dtCadr.Rows(sldelivery).Item(7)
                    If Me.semail.dtCadr.Rows(sldelivery).Item(9) > "" Then Me.semail.dtCadr.Rows(sldelivery).Item(9) = "contact: " & Me.semail.dtCadr.Rows(sldelivery).Item(9)
                End If
                addressesFormatted = True
            End If

            Try
                ' updateSH
                Dim obj1 As Ishipping = CType(Activator.GetObject(GetType(Ishipping), locationURI), Ishipping)

                ' dtDSParameters carries the whole update in one object: a copy of the lines, the
                ' selected TransactionTypeID, the charge as validated text, the reference, the
                ' customer account, the ShipMethodID and m_UserID.
                Dim dtDsP As New dtDSParameters
                dtDsP.GeneralPurpose = dtLines.Copy
                dtDsP.intEntity = Me.cmbTransactionType.SelectedValue
                dtDsP.strEntity = txtShippingCharges.Text
                dtDsP.strEntity2 = ShippingRefNo
                dtDsP.AccountID = AccountID
                dtDsP.intEntity2 = Me.cmbShipMethod.SelectedValue
                dtDsP.userID = m_UserID

                ' Shipped and the saved marker are set only after this call returns. An exception
                ' leaves both unset, so the next click runs the save block again with the
                ' addresses already loaded and prefixed.
                obj1.updateShipping(dtDsP, My.Settings.UserID, m_UserS)
                lblEmailStatus.Text = "Shipping_saved"
                Me.Shipped = True

            Catch ex As Exception
                ' send error message
                DialogResult = Windows.Forms.DialogResult.None
                ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to save shipment details ", ex.Message, True)
                Exit Sub
            End Try
        End If

        ' print shipping note
        If cmbPrintAcrobat.SelectedIndex = 0 Then
            ' print
            printSN()

            ' print address labels
            If chkIncludeAddressLabels.Checked = True Then
                ' Each output branch hands the label dialog copies of the address tables with the
                ' same row indexes, so label printing works on its own tables rather than those
                ' used by the shipping note. The dialog is not shown here; runPrint and
                ' PrintAddressLabels are called on it directly.
                Dim slshippingLabel As New frmShippingPrintDLG With _
                    {.dtBadr = semail.dtBadr.Copy, .dtCadr = semail.dtCadr.Copy, .shipMethod = semail.ShipMethod, .ShippingRefNo = semail.ShippingRefNo, _
                    .AccountID = AccountID, .Customer = semail.Customer, .shippingNotes = semail.Notes, .sldelivery = sldelivery, .shippingadr = shippingadr}
                ' Labels use the same copy count as the shipping note.
                slshippingLabel.PrintCopies = Convert.ToInt32(NumericPrintCopies.Value)
                slshippingLabel.runPrint()
                slshippingLabel.PrintAddressLabels()
            End If

        ElseIf cmbPrintAcrobat.SelectedIndex = 1 Then
            ' save as pdf
            SaveAsPDF()

            ' With PDF only, labels are still printed when the box is ticked, set up the same way
            ' as in the print branch.
            If chkIncludeAddressLabels.Checked = True Then
                Dim slshippingLabel As New frmShippingPrintDLG With _
                    {.dtBadr = semail.dtBadr.Copy, .dtCadr = semail.dtCadr.Copy, .shipMethod = semail.ShipMethod, .AccountID = AccountID, .ShippingRefNo = semail.ShippingRefNo, .Customer = semail.Customer, _
                    .shippingNotes = semail.Notes, .sldelivery = sldelivery, .shippingadr = shippingadr}
                slshippingLabel.PrintCopies = Convert.ToInt32(NumericPrintCopies.Value)
                ' print address labels
                slshippingLabel.runPrint()
                slshippingLabel.PrintAddressLabels()
            End If

        ElseIf cmbPrintAcrobat.SelectedIndex = 2 Then
            ' print
            printSN()
            ' save as pdf
            SaveAsPDF()

            If chkIncludeAddressLabels.Checked = True Then
                Dim slshippingLabel As New frmShippingPrintDLG With _
                    {.dtBadr = semail.dtBadr.Copy, .dtCadr = semail.dtCadr.Copy, .shipMethod = semail.ShipMethod, .ShippingRefNo = semail.ShippingRefNo, .Customer = semail.Customer, .AccountID = AccountID, _
                    .shippingNotes = semail.Notes, .sldelivery = sldelivery, .shippingadr = shippingadr}
                slshippingLabel.PrintCopies = Convert.ToInt32(NumericPrintCopies.Value)
                slshippingLabel.runPrint()
                slshippingLabel.PrintAddressLabels()
            End If
        End If

        ' A document log entry is written on every click that gets this far, whichever output was
        ' chosen. For a PDF the title is the file name that SaveAsPDF placed in lblPDFfilename and
        ' the location is the PDF folder; for a printout the title is the form caption and the
        ' location is the word Printed.
        Try

            Dim doctitle As String = ""
            Dim docLocation As String = ""
            Dim docType As String = ""

            If cmbPrintAcrobat.SelectedIndex = 0 Then
                ' print
                doctitle = Me.Text
                docLocation = "Printed"
                docType = "print"

            ElseIf cmbPrintAcrobat.SelectedIndex = 1 Then
                ' save as pdf
                doctitle = lblPDFfilename.Text
                docLocation = filepath
                docType = "pdf"

            ElseIf cmbPrintAcrobat.SelectedIndex = 2 Then
                ' print
                ' save as pdf
                doctitle = lblPDFfilename.Text
                docLocation = filepath
                docType = "pdf"

            End If

            ' add record to Repository 

            Dim obj4 As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
            ' The machine name and the fixed category shipping are stored with each entry.
            obj4.documentLogInsert(doctitle, docLocation, "shipping", My.Settings.UserID, My.Computer.Name, docType)

        Catch ex As Exception
            DialogResult = Windows.Forms.DialogResult.None
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to sace document log entry ", ex.Message, True)
            Exit Sub
        End Try

        ' ReturnShippingReference is filled at the very end, after a successful log entry, and the
        ' form stays open until Cancel is used.
        ReturnShippingReference = ShippingRefNo
        DialogResult = Windows.Forms.DialogResult.None
    End Sub
    ''' <summary>
    ''' Asks the shipping service for the next reference for the company account in
    ''' My.Settings.AccountID, not the customer's AccountID. Any failure is logged and the text n.a
    ''' is returned instead of an exception.
    ''' </summary>
    Private Function pickNoteRef() As String
        ' method generates a pick note

        Try

            Dim obj As Ishipping = CType(Activator.GetObject(GetType(Ishipping), locationURI), Ishipping)
            Return obj.shippinggetRefNo(My.Settings.AccountID, My.Settings.UserID, m_UserS).ToString

        Catch ex As Exception
            DialogResult = Windows.Forms.DialogResult.None
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to get pick ref ", ex.Message, True)
            Return ("n.a")
        End Try

    End Function
    ''' <summary>
    ''' Prints the shipping note through a PrintDocument whose PrintPage handler is SN_PrintPage.
    ''' Copies and landscape are set on the document before the dialog opens, so the dialog shows
    ''' them as its starting values. It returns True when the dialog is cancelled too; False means
    ''' no printer, an invalid copy count or an exception.
    ''' </summary>
    Private Function printSN() As Boolean

        Try

            'check for printers
            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", , Me.Text)
                Return False
            End If

            If Not WholeNumber.valid(NumericPrintCopies.Value) Then Return False

            Dim doc As New PrintDocument()
            AddHandler doc.PrintPage, AddressOf SN_PrintPage

            doc.DocumentName = "Shipping Notification"

            Dim dlg As New PrintDialog()
            dlg.AllowSomePages = True

            ' PrinterSettings.Copies is a Short, hence the Int16 conversion.
            doc.PrinterSettings.Copies = Convert.ToInt16(NumericPrintCopies.Value)
            doc.DefaultPageSettings.Landscape = True

            dlg.Document = doc

            Dim result As DialogResult = dlg.ShowDialog()
            If (result = System.Windows.Forms.DialogResult.OK) Then
                ' lp and pc must be reset before each job; otherwise a second print would start
                ' past the last line and show no lines.
                lp = 0
                pc = 0

                PrinterName = doc.PrinterSettings.PrinterName

                ' Print raises PrintPage once per page until the handler sets HasMorePages to
                ' False.
                doc.Print()
            End If

            Return True

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to print shipping note  ", ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Draws one landscape page. Every page repeats the full header, company shipping address,
    ''' title, customer and address blocks, then prints as many lines from lp as fit and ends with
    ''' the date line and footer. The vertical position is kept in top and advanced by font heights;
    ''' fonts and pens are created per page and disposed at the end.
    ''' </summary>
    Private Sub SN_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim fontHead As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim fontDefault As New Font("Arial", 10)
        Dim fontFoot As New Font("Arial", 7)
        Dim fontTitle As New Font("Arial", 7, FontStyle.Italic)
        Dim fontAddress As New Font("Arial", 7)

        ' left margin for header and footer
        Dim left As Single = e.MarginBounds.Left
        Dim top As Single = e.MarginBounds.Top
        Dim fontFootheight As Single = fontFoot.GetHeight(e.Graphics)
        Dim fontDefaultheight As Single = fontDefault.GetHeight(e.Graphics)

        'centre invoice and delivery addresses
        Dim cols1 As Single = (e.MarginBounds.Right - e.MarginBounds.Left) / 2 + 65

        Dim pnt1 As Point
        Dim pnt2 As Point
        Dim cnt As Integer

        ' print header
        e.Graphics.DrawString(My.Settings.AccountName, fontHead, Brushes.Black, left, top)

        ' While chkLogo is ticked the logo is fetched from the server on every page and drawn at
        ' its own pixel size at cols1.
        If chkLogo.Checked = True Then
            ' print logo
            Dim dtimage As New DataTable
            Dim objimage As Bse = New Bse
            dtimage = objimage.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            If dtimage.Rows.Count > 0 Then
                If Not IsDBNull(dtimage.Rows(0).Item("Logo")) Then
                    Dim image() As Byte = dtimage.Rows(0).Item("Logo")
                    Dim memstream As MemoryStream = New MemoryStream(image)
                    memstream.Position = 0
                    Dim newimage As System.Drawing.Image = System.Drawing.Image.FromStream(memstream)
                    e.Graphics.DrawImage(newimage, cols1, top, newimage.Width, newimage.Height)
                End If
            End If
        End If

        ' Below the header comes the company shipping address from dtBadr: items 1 and 2, items 3
        ' and 4 joined, an optional item 5, then the prefixed phone with fax, email and contact
        ' lines. Each optional line moves top only when it is printed.
        top = top + fontDefaultheight
        top = top + fontFootheight

        'print invoice address
        e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(1), fontFoot, Brushes.Black, left, top)
        top = top + fontFootheight
        e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(2), fontFoot, Brushes.Black, left, top)
        top = top + fontFootheight
        e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(3) + "  " + semail.dtBadr.Rows(shippingadr).Item(4), fontFoot, Brushes.Black, left, top)
        top = top + fontFootheight
        If semail.dtBadr.Rows(shippingadr).Item(5) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(5), fontFoot, Brushes.Black, left, top)
            top = top + fontFootheight
        End If
        top = top + fontFootheight
        ' The fax is joined to the telephone line here, so a fax without a telephone is not
        ' printed, whereas the PDF adds the fax on its own in that case.
        If semail.dtBadr.Rows(shippingadr).Item(6) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(6) + "     " + semail.dtBadr.Rows(shippingadr).Item(8), fontFoot, Brushes.Black, left, top)
            top = top + fontFootheight
        End If
        If semail.dtBadr.Rows(shippingadr).Item(7) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(7), fontFoot, Brushes.Black, left, top)
            top = top + fontFootheight
        End If
        If semail.dtBadr.Rows(shippingadr).Item(9) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(shippingadr).Item(9), fontFoot, Brushes.Black, left, top)
            top = top + fontFootheight
        End If
        top = top + fontFootheight
        top = top + fontFootheight

        ' For pos the sales receipt is appended only when SalesOrderID is not empty; reference
        ' 1042 and receipt S-77 give Shipping Note:  1042    Sales Receipt: S-77.
        If trnType = "std" Then
            e.Graphics.DrawString(txtDocName.Text & ":  " & semail.ShippingRefNo.ToString, fontDefault, Brushes.Black, left, top)
        ElseIf trnType = "pos" Then
            Dim temp As String = SalesOrderID
            If temp > "" Then temp = "    Sales Receipt: " & SalesOrderID
            e.Graphics.DrawString(txtDocName.Text & ":  " & semail.ShippingRefNo.ToString & temp, fontDefault, Brushes.Black, left, top)
        End If
        top = top + fontFootheight
        top = top + fontFootheight
        pnt1 = New Point(e.MarginBounds.Left, top)
        pnt2 = New Point(e.MarginBounds.Right, top)
        Dim pen1 As New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(pen1, pnt1, pnt2)
        top = top + fontFootheight
        e.Graphics.DrawString("Customer:   " & semail.Customer, fontDefault, Brushes.Black, left, top) 'client
        top = top + fontFootheight
        top = top + fontFootheight

        ' Two address columns are used only when the account and delivery rows differ, with the
        ' invoice address at left and the delivery address at cols1. Each contact row advances top
        ' once for both columns together.
        If slmain <> sldelivery Then
            '  delivery address different from account address

            ' invoice and delivery addresses
            e.Graphics.DrawString("Invoice Address:   ", fontTitle, Brushes.Black, left, top) 'client
            e.Graphics.DrawString("Delivery Address:   ", fontTitle, Brushes.Black, cols1, top) 'delivery address
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(1), fontFoot, Brushes.Black, left, top) 'client address line 1
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(1), fontFoot, Brushes.Black, cols1, top) 'delivery address line 1
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(2), fontFoot, Brushes.Black, left, top) 'client address line 2
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(2), fontFoot, Brushes.Black, cols1, top) 'delivery address line 2
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(3) + "  " + semail.dtCadr.Rows(slmain).Item(4), fontFoot, Brushes.Black, left, top) 'client address line 3
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(3) + "  " + semail.dtCadr.Rows(sldelivery).Item(4), fontFoot, Brushes.Black, cols1, top) 'delivery address line 3
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(5), fontFoot, Brushes.Black, left, top) 'client address line 4
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(5), fontFoot, Brushes.Black, cols1, top) 'delivery address line 4
            top = top + fontFootheight
            top = top + fontFootheight
            Dim entriesOnRow As Integer = 0
            If semail.dtCadr.Rows(slmain).Item(6) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(6) + "    " + semail.dtCadr.Rows(slmain).Item(8), fontFoot, Brushes.Black, left, top) 'client telephone
                entriesOnRow = 1
            End If
            If semail.dtCadr.Rows(sldelivery).Item(6) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(6) + "    " + semail.dtCadr.Rows(sldelivery).Item(8), fontFoot, Brushes.Black, cols1, top) 'delivery telephone
                entriesOnRow = entriesOnRow + 1
            End If
            ' entriesOnRow counts the entries printed on this row across both columns. The row advances
            ' only if at least one side printed something, so no blank line is left when neither
            ' address has the value.
            If entriesOnRow >= 1 Then top = top + fontFootheight

            entriesOnRow = 0
            If semail.dtCadr.Rows(slmain).Item(7) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(7), fontFoot, Brushes.Black, left, top) 'client  email
                entriesOnRow = 1
            End If
            If semail.dtCadr.Rows(sldelivery).Item(7) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(7), fontFoot, Brushes.Black, cols1, top) 'delivery  email
                entriesOnRow = entriesOnRow + 1
            End If
            If entriesOnRow >= 1 Then top = top + fontFootheight
            entriesOnRow = 0
            If semail.dtCadr.Rows(slmain).Item(9) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(slmain).Item(9), fontFoot, Brushes.Black, left, top) 'client contact
                entriesOnRow = 1
            End If
            If semail.dtCadr.Rows(sldelivery).Item(9) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(9), fontFoot, Brushes.Black, cols1, top) ' delivery contact
                entriesOnRow = entriesOnRow + 1
            End If
            ' The contact row adds two line heights, leaving a gap before the rule below.
            If entriesOnRow >= 1 Then top = top + fontFootheight * 2
        Else
            ' one address only
            e.Graphics.DrawString("Delivery Address:   ", fontTitle, Brushes.Black, left, top) 'delivery address
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(1), fontFoot, Brushes.Black, left, top) 'delivery address line 1
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(2), fontFoot, Brushes.Black, left, top) 'delivery address line 2
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(3) + "  " + semail.dtCadr.Rows(sldelivery).Item(4), fontFoot, Brushes.Black, left, top) 'delivery address line 3
            top = top + fontFootheight
            e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(5), fontFoot, Brushes.Black, left, top) 'delivery address line 4
            top = top + fontFootheight
            top = top + fontFootheight
            Dim entriesOnRow As Integer = 0
            If semail.dtCadr.Rows(sldelivery).Item(6) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(6) + "    " + semail.dtCadr.Rows(sldelivery).Item(8), fontFoot, Brushes.Black, left, top) 'delivery telephone
                entriesOnRow = entriesOnRow + 1
            End If
            If entriesOnRow >= 1 Then top = top + fontFootheight
            entriesOnRow = 0
            If semail.dtCadr.Rows(sldelivery).Item(7) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(7), fontFoot, Brushes.Black, left, top) 'delivery  email
                entriesOnRow = entriesOnRow + 1
            End If
            If entriesOnRow >= 1 Then top = top + fontFootheight
            entriesOnRow = 0
            If semail.dtCadr.Rows(sldelivery).Item(9) > "" Then
                e.Graphics.DrawString(semail.dtCadr.Rows(sldelivery).Item(9), fontFoot, Brushes.Black, left, top) ' delivery contact
                entriesOnRow = entriesOnRow + 1
            End If
            If entriesOnRow >= 1 Then top = top + fontFootheight * 2
        End If

        pnt1 = New Point(e.MarginBounds.Left, top)
        pnt2 = New Point(e.MarginBounds.Right, top)
        Dim pen2 As New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(pen2, pnt1, pnt2)
        top = top + fontFootheight

        ' print lines
        Dim hasContractNo As Boolean = False
        Dim hasCustRef As Boolean = False
        Dim i As Integer

        ' The ContractNo and CustRef columns appear only if at least one line has a non-empty
        ' value, so a single line with a contract number adds the column for the whole document.
        For i = 0 To dtLines.Rows.Count - 1

            If dtLines.Rows(i).Item("ContractNo") > "" Then hasContractNo = True
            If dtLines.Rows(i).Item("CustRef") > "" Then hasCustRef = True

        Next

        ' The column unit is the margin width divided by the units the columns need. For a 900
        ' wide area, std with neither optional column gives 900 / 6 = 150, one optional column 900
        ' / 7 = 128.57 stored as 129, and both 900 / 8 = 112.5 stored as 112, since assignment to
        ' Integer rounds half to even. Other trnType values keep the full 900.
        Dim width As Integer = e.MarginBounds.Right - e.MarginBounds.Left

        If trnType = "std" Then
            ' markerID, cust ref, receiptqty
            If hasContractNo = True And hasCustRef = True Then
                width = width / 8
            ElseIf hasContractNo = False And hasCustRef = False Then
                width = width / 6
            ElseIf hasContractNo = True And hasCustRef = False Then
                width = width / 7
            ElseIf hasContractNo = False And hasCustRef = True Then
                width = width / 7
            End If
        ElseIf trnType = "pos" Then
            ' workorderid, location, receiptqty

            If hasContractNo = True Then
                width = width / 8
            Else
                width = width / 7
            End If

        End If

        ' column headings
        e.Graphics.DrawString("Order No", fontFoot, Brushes.Black, left, top)
        ' Heading offsets follow the same steps as the line loop below and must stay in step with
        ' it. With width 150 from a left margin of 100, std without optional columns puts Order No
        ' at 100, ItemNumber at 220, Description at 400, Qty at 610, Unit Qty at 675 and Unit
        ' Description at 740.
        left = left + width - 30
        e.Graphics.DrawString("ItemNumber", fontFoot, Brushes.Black, left, top)
        left = left + (width + 30)
        e.Graphics.DrawString("Description", fontFoot, Brushes.Black, left, top) ' desc
        left = left + (width + 60)
        If hasContractNo = True Then
            e.Graphics.DrawString("ContractNo", fontFoot, Brushes.Black, left, top)
            left = left + width
        End If
        If trnType = "std" Then
            If hasCustRef = True Then
                e.Graphics.DrawString("Customer Ref.", fontFoot, Brushes.Black, left, top)
                left = left + width + 20
            End If
        ElseIf trnType = "pos" Then
            e.Graphics.DrawString("Location", fontFoot, Brushes.Black, left, top)
            left = left + width + 70
        End If
        e.Graphics.DrawString("Qty", fontFoot, Brushes.Black, left, top)
        left = left + CInt(width / 2) - 10
        e.Graphics.DrawString("Unit Qty", fontFoot, Brushes.Black, left, top)
        left = left + ((width / 2) - 10)
        e.Graphics.DrawString("Unit Description", fontFoot, Brushes.Black, left, top)
        left = left + width

        top = top + fontDefaultheight
        left = e.MarginBounds.Left

        ' lastCustRef starts empty on each page, so the first line of a page shows its reference
        ' in full rather than a ditto mark.
        Dim lastCustRef As String = ""
        Dim result As Point
        ' Number of lines that fit between top and a 75-unit band above the bottom margin, rounded
        ' to a whole number when stored in the Point. For bottom 750, top 400 and line height 16,
        ' (750 - 75 - 400) / 16 = 17.19 gives 17 lines.
        result.Y = (e.MarginBounds.Bottom - 75 - top) / fontDefaultheight
        cnt = 0
        Do While cnt < result.Y

            ' lp carries over between pages, so each page continues where the previous one
            ' stopped; the loop leaves early once every line is printed.
            If lp = dtLines.Rows.Count Then Exit Do

            e.Graphics.DrawString(dtLines.Rows(lp).Item("WorkOrderID"), fontFoot, Brushes.Black, left, top)
            left = left + width - 30
            e.Graphics.DrawString(dtLines.Rows(lp).Item("ItemNumber"), fontFoot, Brushes.Black, left, top)
            left = left + (width + 30)
            e.Graphics.DrawString(dtLines.Rows(lp).Item("ItemDescription"), fontFoot, Brushes.Black, left, top) ' desc
            left = left + (width + 60)
            If hasContractNo = True Then
                e.Graphics.DrawString(dtLines.Rows(lp).Item("ContractNo"), fontFoot, Brushes.Black, left, top)
                left = left + width
            End If
            If trnType = "std" Then
                If hasCustRef = True Then
                    ' lastCustRef holds the previous line's CustRef. A repeated, non-empty reference is
                    ' printed as a ditto mark ('') rather than in full, and an empty one prints
                    ' nothing.
                    If dtLines.Rows(lp).Item("CustRef") <> lastCustRef Then
                        e.Graphics.DrawString(dtLines.Rows(lp).Item("CustRef"), fontFoot, Brushes.Black, left, top) ' custref
                    ElseIf dtLines.Rows(lp).Item("CustRef") > "" Then
                        e.Graphics.DrawString("''", fontFoot, Brushes.Black, left, top) ' custref
                    End If
                    lastCustRef = dtLines.Rows(lp).Item("CustRef")
                    left = left + width + 20
                End If
            ElseIf trnType = "pos" Then
                ' Warehouse and Location are joined, for example Main - A12.
                e.Graphics.DrawString(dtLines.Rows(lp).Item("Warehouse") + " - " + dtLines.Rows(lp).Item("Location"), fontFoot, Brushes.Black, left, top)
                left = left + width + 70
            End If
            e.Graphics.DrawString(dtLines.Rows(lp).Item("StockQty"), fontFoot, Brushes.Black, left, top) ' qty
            left = left + CInt(width / 2) - 10
            e.Graphics.DrawString(dtLines.Rows(lp).Item("UnitQty"), fontFoot, Brushes.Black, left, top) ' qty
            left = left + ((width / 2) - 10)
            e.Graphics.DrawString(dtLines.Rows(lp).Item("UnitDescription"), fontFoot, Brushes.Black, left, top) ' unit description
            top = top + fontDefaultheight
            left = e.MarginBounds.Left
            cnt = cnt + 1
            lp = lp + 1

        Loop
        ' More pages are requested while lines remain; the date line and footer below are still
        ' drawn on this page.
        e.HasMorePages = lp < dtLines.Rows.Count
        left = e.MarginBounds.Left
        top = top + fontFootheight
        pnt1 = New Point(e.MarginBounds.Left, top)
        pnt2 = New Point(e.MarginBounds.Right, top)
        e.Graphics.DrawLine(pen2, pnt1, pnt2)

        top = top + fontFootheight

        ' The date is the time of printing, not of the shipment save.
        e.Graphics.DrawString("Date: " & Now.ToLongDateString & "   Ship Method: " & semail.ShipMethod & "   Note: " & semail.Notes, fontFoot, Brushes.Black, left, top) ' date and ship method

        left = e.MarginBounds.Left
        top = e.MarginBounds.Bottom - 15

        ' re-use width parameter
        width = (e.MarginBounds.Right - e.MarginBounds.Left) / 3
        'print footer
        If My.Settings.RegNo > "" Then
            ' The footer sits on the bottom margin: the customer account with the registration
            ' number when one is set, the tax number a third of the width plus 75 further right,
            ' and the page number 40 units in from the right margin.
            e.Graphics.DrawString(AccountID.ToString & "   Reg No: " & My.Settings.RegNo, fontAddress, Brushes.Black, left, e.MarginBounds.Bottom) 'account
        Else
            e.Graphics.DrawString(AccountID.ToString, fontAddress, Brushes.Black, left, e.MarginBounds.Bottom) 'account
        End If

        left = left + width + 75
        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " & My.Settings.VatNo, fontAddress, Brushes.Black, left, e.MarginBounds.Bottom) 'vat reg no
            left = left + width
        End If
        ' pc counts pages across calls and is reset only by printSN.
        pc = pc + 1
        e.Graphics.DrawString("Page: " & pc.ToString, fontFoot, Brushes.Black, e.MarginBounds.Right - 40, e.MarginBounds.Bottom) ' page number
        fontHead.Dispose()
        fontDefault.Dispose()
        fontFoot.Dispose()
        fontTitle.Dispose()
        fontAddress.Dispose()
        pen1.Dispose()
        pen2.Dispose()
    End Sub
    ''' <summary>
    ''' Returns False, blocking the save, when the customer's balance plus the value of this
    ''' shipment exceeds the credit limit, or when the balance cannot be read. The shipment value
    ''' sums StockQty times UnitPrice less ItemDiscount percent; 4 units at 25.00 with 10 percent
    ''' off add 4 × 25.00 × 0.9 = 90.00.
    ''' </summary>
    Private Function balanceCheck() As Boolean

        Try
            Dim glData As New glGetData
            Dim dt As New DataTable
            dt = glData.getBalanceOnly(Me.AccountID, 3, My.Settings.UserID, m_UserS).Copy
            Dim creditLimit As Decimal
            Dim prfx As String
            Dim cash As Decimal
            Dim qty As Decimal
            Dim i As Integer

            cash = 0

            For i = 0 To dtLines.Rows.Count - 1
                qty = dtLines.Rows(i).Item("StockQty")
                cash = qty * (dtLines.Rows(i).Item("UnitPrice") * (1 - (dtLines.Rows(i).Item("ItemDiscount") / 100))) + cash
            Next

            creditLimit = dt.Rows(0).Item("CreditLimit")
            prfx = dt.Rows(0).Item("Prefix")

            ' An account whose Prefix is Cr passes without being compared with its limit.
            If prfx = "Cr" Then Return True
            ' The balance is taken as a magnitude. With a limit of 1000, balance -950 and a
            ' shipment worth 90, 950 + 90 = 1040 exceeds 1000 and the save stops; a limit of 1040
            ' would pass.
            If (dt.Rows(0).Item("CreditLimit") < (Math.Abs(dt.Rows(0).Item("Bal")) + cash)) Then
                MsgBox("Customer Credit limit exceeded.", , Me.Text)
                Me.DialogResult = DialogResult.None
                Return (False)
            End If

        Catch ex As Exception
            ' Any failure, including a missing balance row, is logged and treated as a failed
            ' check.
            Dim msg As String
            msg = Me.Text & " , Error  - unable to get customer balance "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return (False)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Asks for confirmation only while the shipment is unsaved. The form closes with OK in both
    ''' cases, so Shipped and ReturnShippingReference, not the dialog result, show whether a
    ''' shipment was saved.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes Form
        If lblEmailStatus.Text <> "Shipping_saved" Then
            Dim msg As String = MsgBox("Exit without completing Shipment?", MsgBoxStyle.YesNo, Me.Text)
            If msg = vbNo Then Exit Sub
        End If

        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    ''' <summary>
    ''' Chooses the PDF folder, opening the browser on the current folder when it still exists. The
    ''' new folder is used at once by the save checks and SaveAsPDF but reaches the registry only
    ''' when saveIndexes runs on close.
    ''' </summary>
    Private Sub cmdFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilePath.Click
        ' set filepath for pdf documents
        Dim saveFileDialog As New FolderBrowserDialog()
        Try
            If My.Computer.FileSystem.DirectoryExists(filepath) Then saveFileDialog.SelectedPath = filepath
            Dim myDia As System.Windows.Forms.DialogResult = saveFileDialog.ShowDialog

            If myDia = System.Windows.Forms.DialogResult.OK Then
                filepath = saveFileDialog.SelectedPath
                toolTip1.SetToolTip(Me.cmdFilePath, "set PDF Document Storage FilePath: " & filepath)
                lblpdfFilepath.Text = "filepath: " & filepath
            End If

        Catch
            ' do nothing
        End Try

    End Sub
    ''' <summary>
    ''' Builds the shipping note as a PDF with the Siberix library and writes it into filepath. The
    ''' header, customer and address boxes are drawn on the first page at fixed positions, the lines
    ''' go into a bordered table split across pages, and page footers are added in a second pass
    ''' once the page count is known. Any exception is logged and gives False; lblPDFfilename
    ''' changes only on success.
    ''' </summary>
    Private Function SaveAsPDF() As Boolean
        ' purpose is to save as pdf type file 
        ' shipping notification 
        ' formated to a4 paper size
        Dim filename As String
        Try
            'add customer name to file name
            filename = "SN-" & StripWhiteSpace.stripped(semail.Customer) & "-" & semail.ShippingRefNo.ToString

            Dim doc As Document = New Document()
            doc.Options.Compress = True
            doc.Options.Encode = True

            doc.Info.Title = "Shipping Notification"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.pms-systems.example)"

            'new style
            Dim style As New Style()
            style.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            style.Brush = New SolidBrush(Color.Black)

            Dim style2 As New Style()
            style2.Font = New Font("Arial", 10, FontStyle.Regular)
            style2.Brush = New SolidBrush(Color.DarkBlue)

            Dim style3 As New Style()
            style3.Font = New Font("Arial", 7)
            style3.Brush = New SolidBrush(Color.Black)

            Dim style4 As New Style()
            style4.Font = New Font("Arial", 7, FontStyle.Bold)
            style4.Brush = New SolidBrush(Color.Black)

            ' define generic variables
            Dim page As Page, table As Siberix.Drawing.Layout.Table.Table = Nothing, row As Siberix.Drawing.Layout.Table.Row = Nothing, cell As Siberix.Drawing.Layout.Table.Cell = Nothing, text As Siberix.Drawing.Layout.Text.Text = Nothing
            page = doc.Pages.AddPage

            'attach border 
            page.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))

            page.Graphics.Pen = New Pen(Color.Black)
            ' Header box from x 20 to 590 and y 35 to 175; the text block below starts just inside
            ' it at 25, 45.
            page.Graphics.DrawRoundRect(20, 35, 570, 140, 5, 5, PaintMode.CLEARDRAW)
            ' attach address
            text = New Siberix.Drawing.Layout.Text.Text()
            text.Style = style
            text.AddContent(My.Settings.AccountName & vbCr)

            ' add logo
            Dim dtlogo As New DataTable
            Dim objlogo As Bse = New Bse
            dtlogo = objlogo.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            ' Unlike the printed note, the logo is drawn here whenever the company has one stored,
            ' whatever chkLogo says, at 385, 45.
            If dtlogo.Rows.Count > 0 Then
                If Not IsDBNull(dtlogo.Rows(0).Item("Logo")) Then
                    Dim image() As Byte = dtlogo.Rows(0).Item("Logo")
                    Dim memstream As MemoryStream = New MemoryStream(image)
                    memstream.Position = 0
                    Dim newimage As System.Drawing.Image = System.Drawing.Image.FromStream(memstream)
                    page.Graphics.DrawImage(newimage, 385, 45, newimage.Width, newimage.Height)
                End If
            End If

            text.Style = style3
            text.AddContent(vbCr)
            text.AddContent(semail.dtBadr.Rows(shippingadr).Item(1))
            text.AddContent(vbCr)
            text.AddContent(semail.dtBadr.Rows(shippingadr).Item(2))
            text.AddContent(vbCr)
            text.AddContent(semail.dtBadr.Rows(shippingadr).Item(3) + "  " + semail.dtBadr.Rows(shippingadr).Item(4))
            text.AddContent(vbCr)
            If semail.dtBadr.Rows(shippingadr).Item(5) > "" Then
                text.AddContent(semail.dtBadr.Rows(shippingadr).Item(5))
                text.AddContent(vbCr)
            End If
            text.AddContent(vbCr)
            ' Unlike the printout, the fax item is added on its own when there is no telephone,
            ' and the contact is joined to the email line; empty items still add their line break.
            If semail.dtBadr.Rows(shippingadr).Item(6) > "" Then
                text.AddContent(semail.dtBadr.Rows(shippingadr).Item(6) + "   " + semail.dtBadr.Rows(shippingadr).Item(8))
                text.AddContent(vbCr)
            Else
                text.AddContent(semail.dtBadr.Rows(shippingadr).Item(8))
                text.AddContent(vbCr)
            End If
            If semail.dtBadr.Rows(shippingadr).Item(7) > "" Then
                text.AddContent(semail.dtBadr.Rows(shippingadr).Item(7) + "     " + semail.dtBadr.Rows(shippingadr).Item(9))
            Else
                text.AddContent(semail.dtBadr.Rows(shippingadr).Item(9))
            End If
            text.AddContent(vbCr)
            text.AddContent(vbCr)
            text.Alignment = TextAlignment.LEFT

            If trnType = "std" Then
                text.AddContent(txtDocName.Text & ":  " & semail.ShippingRefNo.ToString, style2) 'doc header
                text.AddContent(vbCr)
            ElseIf trnType = "pos" Then
                Dim temp As String = SalesOrderID
                If temp > "" Then temp = "    Sales Receipt: " & SalesOrderID
                text.AddContent(txtDocName.Text & ":  " & semail.ShippingRefNo.ToString & temp, style2) 'doc header
                text.AddContent(vbCr)
            End If

            text.AddContent(vbCr)
            text.AddContent("Ship method: " & semail.ShipMethod, style3) ' ship method

            text.Width = 570
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 45
            text.Draw(page.Graphics)

            ' attach border

            page.Graphics.DrawRoundRect(20, 175, 570, 30, 5, 5, PaintMode.CLEARDRAW)

            ' Customer box spans y 175 to 205, directly under the header box.
            text = New Siberix.Drawing.Layout.Text.Text()
            text.Interval = 2
            text.Style = style3
            text.AddContent("Customer:   " & semail.Customer, style2)
            text.AddContent(vbCr)
            text.Spacings.Bottom = 20
            text.Alignment = TextAlignment.LEFT

            text.Width = 570
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 185
            text.Draw(page.Graphics)

            ' Side-by-side boxes split the 570 width into 282.5 and 287.5, starting at x 20 and
            ' 302.5, each 100 high from y 205, with their text blocks 5 and 10 units inside. With
            ' one address a single full-width box is used while its text keeps the 280 width.
            If slmain <> sldelivery Then
                '  delivery address different from account address

                ' attach border 
                page.Graphics.DrawRoundRect(20, 205, 282.5, 100, 5, 5, PaintMode.CLEARDRAW)
                ' attach address title and contact names
                text = New Siberix.Drawing.Layout.Text.Text()
                text.Interval = 2
                text.Style = style3
                text.AddContent("Invoice Address:", style3)
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(slmain).Item(1)) 'client
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(slmain).Item(2))
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(slmain).Item(3) + "  " + semail.dtCadr.Rows(slmain).Item(4))
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(slmain).Item(5))
                text.AddContent(vbCr)
                text.AddContent(vbCr)
                If semail.dtCadr.Rows(slmain).Item(6) > "" Then
                    text.AddContent(semail.dtCadr.Rows(slmain).Item(6) + "    " + semail.dtCadr.Rows(slmain).Item(8)) 'client telephone
                    text.AddContent(vbCr)
                Else
                    text.AddContent(semail.dtCadr.Rows(slmain).Item(8))
                    text.AddContent(vbCr)
                End If

                If semail.dtCadr.Rows(slmain).Item(7) > "" Then
                    text.AddContent(semail.dtCadr.Rows(slmain).Item(7) + "    " + semail.dtCadr.Rows(slmain).Item(9)) 'client  email
                    text.AddContent(vbCr)
                Else
                    text.AddContent(semail.dtCadr.Rows(slmain).Item(9))
                    text.AddContent(vbCr)
                End If

                text.Spacings.Bottom = 10
                text.Alignment = TextAlignment.LEFT

                text.Width = 280
                text.Measure(page.Graphics)
                text.Left = 25
                text.Top = 215
                text.Draw(page.Graphics)

                ' attach border 
                page.Graphics.DrawRoundRect(302.5, 205, 287.5, 100, 5, 5, PaintMode.CLEARDRAW)
                ' attach delivery address

                text = New Siberix.Drawing.Layout.Text.Text()
                text.Interval = 2
                text.Style = style3
                text.AddContent("Ship to:", style3)
                text.AddContent(vbCr)

                text.Spacings.Bottom = 10
                text.Alignment = TextAlignment.LEFT

                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(1)) ' delivery address line 1
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(2)) 'delivery address line 2
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(3) + "  " + semail.dtCadr.Rows(sldelivery).Item(4)) 'delivery address line 3
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(5)) 'delivery address line 4
                text.AddContent(vbCr)
                text.AddContent(vbCr)
                If semail.dtCadr.Rows(sldelivery).Item(6) > "" Then
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(6) + "   " + semail.dtCadr.Rows(sldelivery).Item(8)) 'delivery telephone
                    text.AddContent(vbCr)
                Else
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(8))
                    text.AddContent(vbCr)
                End If
                If semail.dtCadr.Rows(sldelivery).Item(7) > "" Then
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(7) + "   " + semail.dtCadr.Rows(sldelivery).Item(9)) ' delivery email and contact
                    text.AddContent(vbCr)
                Else
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(9))
                    text.AddContent(vbCr)
                End If

                text.Width = 280
                text.Measure(page.Graphics)
                text.Left = 312.5
                text.Top = 215
                text.Draw(page.Graphics)

            Else
                ' one address only

                'attach border
                page.Graphics.DrawRoundRect(20, 205, 570, 100, 5, 5, PaintMode.CLEARDRAW)
                ' attach delivery address

                text = New Siberix.Drawing.Layout.Text.Text()
                text.Interval = 2
                text.Style = style3
                text.AddContent("Delivery Address:", style3)
                text.AddContent(vbCr)

                text.Spacings.Bottom = 10
                text.Alignment = TextAlignment.LEFT

                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(1)) ' delivery address line 1
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(2)) 'delivery address line 2
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(3) + "  " + semail.dtCadr.Rows(sldelivery).Item(4)) 'delivery address line 3
                text.AddContent(vbCr)
                text.AddContent(semail.dtCadr.Rows(sldelivery).Item(5)) 'delivery address line 4
                text.AddContent(vbCr)
                text.AddContent(vbCr)
                If semail.dtCadr.Rows(sldelivery).Item(6) > "" Then
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(6) + "   " + semail.dtCadr.Rows(sldelivery).Item(8)) 'delivery telephone
                    text.AddContent(vbCr)
                Else
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(8))
                    text.AddContent(vbCr)
                End If
                If semail.dtCadr.Rows(sldelivery).Item(7) > "" Then
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(7) + "   " + semail.dtCadr.Rows(sldelivery).Item(9)) ' delivery email and contact
                    text.AddContent(vbCr)
                Else
                    text.AddContent(semail.dtCadr.Rows(sldelivery).Item(9))
                    text.AddContent(vbCr)
                End If

                text.Width = 280
                text.Measure(page.Graphics)
                text.Left = 25
                text.Top = 215
                text.Draw(page.Graphics)
            End If

            ' print lines
            Dim hasContractNo As Boolean = False
            Dim hasCustRef As Boolean = False
            Dim i As Integer
            ' Same rule as the printout: an optional column appears for the whole document if any
            ' line has a value for it.
            For i = 0 To dtLines.Rows.Count - 1

                If dtLines.Rows(i).Item("ContractNo") > "" Then hasContractNo = True
                If dtLines.Rows(i).Item("CustRef") > "" Then hasCustRef = True

            Next

            ' Pagination state: newpage asks for a fresh table with a heading row, endy 700 less
            ' the 60 kept free means a table may not end below 640, and x marks the first page,
            ' where the table starts at 307.5 under the address boxes; later pages start at 45.
            Dim newpage As Boolean = True
            Dim endy As Single = 700, x As Boolean = True
            Dim lastCustRef As String = ""

            Dim j As Integer = 0
            Do While j < dtLines.Rows.Count

                If newpage = True Then

                    table = New Siberix.Drawing.Layout.Table.Table()
                    table.Borders = New Siberix.Drawing.Layout.Borders(0.5F, Color.Black, DashStyle.Solid)
                    table.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)
                    table.CellBorders = New Siberix.Drawing.Layout.Borders(0.5F, Color.Black, DashStyle.Solid)
                    table.Left = 20
                    If x = True Then
                        table.Top = 307.5
                        x = False
                    Else
                        table.Top = 45
                    End If

                    row = table.AddRow()
                    cell = row.AddCell()

                    ' Heading and data cells use the same WidthPercentage per column and add
                    ' optional columns in the same order, so both rows must be changed together
                    ' when a column is added or removed.
                    cell.WidthPercentage = 8
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent("Order No")
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE

                    cell = row.AddCell()

                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent("ItemNumber")
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE

                    cell = row.AddCell()

                    cell.WidthPercentage = 12
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent("Description")
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE

                    If hasContractNo Then

                        cell = row.AddCell()

                        cell.WidthPercentage = 9
                        cell.BackColor = Color.FromArgb(250, 250, 250)

                        text = cell.AddText()
                        text.Style = style3
                        text.AddContent("ContractNo")
                        cell.VerticalAlignment = VerticalAlignment.MIDDLE
                    End If

                    If trnType = "std" Then
                        If hasCustRef Then
                            cell = row.AddCell()

                            cell.WidthPercentage = 10
                            cell.BackColor = Color.FromArgb(250, 250, 250)

                            text = cell.AddText()
                            text.Style = style3
                            text.AddContent("CustRef")
                            cell.VerticalAlignment = VerticalAlignment.MIDDLE
                        End If
                    ElseIf trnType = "pos" Then
                        cell = row.AddCell()

                        cell.WidthPercentage = 10
                        cell.BackColor = Color.FromArgb(250, 250, 250)

                        text = cell.AddText()
                        text.Style = style3
                        text.AddContent("Location")
                        cell.VerticalAlignment = VerticalAlignment.MIDDLE
                    End If

                    cell = row.AddCell()

                    cell.WidthPercentage = 5
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent("Qty")
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE

                    cell = row.AddCell()

                    cell.WidthPercentage = 5
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent("Unit Qty")
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE

                    cell = row.AddCell()

                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent("Unit Description")
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE
                    newpage = False
                End If
                row = table.AddRow()

                cell = row.AddCell()
                cell.WidthPercentage = 8
                cell.BackColor = Color.White

                text = cell.AddText()
                text.Style = style3
                text.AddContent(dtLines.Rows(j).Item("WorkOrderID")) ' order no
                text.Alignment = TextAlignment.LEFT

                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White

                text = cell.AddText()
                text.Style = style3
                text.AddContent(dtLines.Rows(j).Item("ItemNumber")) ' item
                text.Alignment = TextAlignment.LEFT

                cell = row.AddCell()
                cell.WidthPercentage = 12
                cell.BackColor = Color.White

                text = cell.AddText()
                text.Style = style3
                text.AddContent(dtLines.Rows(j).Item("ItemDescription")) ' desc
                text.Alignment = TextAlignment.LEFT

                If hasContractNo Then

                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.White

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent(dtLines.Rows(j).Item("ContractNo"))
                    text.Alignment = TextAlignment.LEFT
                End If

                If trnType = "std" Then
                    If hasCustRef Then
                        cell = row.AddCell()
                        cell.WidthPercentage = 10
                        cell.BackColor = Color.White

                        text = cell.AddText()
                        text.Style = style3

                        ' PDF form of the ditto rule: a changed reference is written in full, a
                        ' repeated non-empty one as '', and a repeated empty one as a single
                        ' space. Here lastCustRef is kept across pages, unlike the printout.
                        If dtLines.Rows(j).Item("CustRef") <> lastCustRef Then
                            text.AddContent(dtLines.Rows(j).Item("CustRef")) ' custref
                        ElseIf dtLines.Rows(j).Item("CustRef") > "" Then
                            text.AddContent("''")
                        Else
                            text.AddContent(" ")
                        End If
                        lastCustRef = dtLines.Rows(j).Item("CustRef")
                        text.Alignment = TextAlignment.LEFT
                    End If
                ElseIf trnType = "pos" Then
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    ' The pos location cell keeps the grey heading background rather than white.
                    cell.BackColor = Color.FromArgb(250, 250, 250)

                    text = cell.AddText()
                    text.Style = style3
                    text.AddContent(dtLines.Rows(j).Item("Warehouse") + " - " + dtLines.Rows(j).Item("Location")) ' location
                    cell.VerticalAlignment = VerticalAlignment.MIDDLE

                End If

                cell = row.AddCell()
                cell.WidthPercentage = 5
                cell.BackColor = Color.White

                text = cell.AddText()
                text.Style = style3
                text.AddContent(CStr(dtLines.Rows(j).Item("StockQty"))) ' qty 
                text.Alignment = TextAlignment.CENTER

                cell = row.AddCell()
                cell.WidthPercentage = 5
                cell.BackColor = Color.White

                text = cell.AddText()
                text.Style = style3
                text.AddContent(CStr(dtLines.Rows(j).Item("UnitQty"))) ' unit
                text.Alignment = TextAlignment.CENTER

                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White

                text = cell.AddText()
                text.Style = style3
                text.AddContent(dtLines.Rows(j).Item("UnitDescription")) ' unit description
                text.Alignment = TextAlignment.LEFT

                ' Each new row forces a fresh layout and measurement so the table height includes
                ' that row before the page check.
                table.DropLayout()
                table.Width = 570
                table.Measure(page.Graphics)

                ' If the new row pushes the table end past 640, the row is removed, the table
                ' without it is drawn on the current page, a page is added and j is stepped back
                ' so the same row goes into a fresh table there. A table at 307.5 whose height
                ' reaches 340 ends at 647.5, and 647.5 + 60 = 707.5 > 700 triggers the break.
                If (table.Top + table.Height + 60) > endy Then
                    ' create new page

                    j = j - 1

                    table.Rows.Remove(table.Rows.Size - 1)
                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    table.Draw(page.Graphics)

                    page = doc.Pages.AddPage
                    newpage = True
                End If

                j = j + 1
            Loop
            ' The last table, holding the remaining rows, is drawn here; inside the loop a table
            ' is drawn only when a page fills.
            table.Draw(page.Graphics)


            ' The date and note line goes 5 units below the last table, on the last page only.
            Dim end1 As Integer = table.Top + table.Height + 5

            ' attach date and notes
            page.Graphics.Font = New Font("Arial", 7)
            page.Graphics.Brush = New SolidBrush(Color.Black)
            page.Graphics.DrawString(20, end1, "Date: " & Now.ToLongDateString & "   Note: " & txtShippingNotes.Text)

            ' attach page numbers singly
            Dim i1 As Integer = 0, j1 As Integer = doc.Pages.Content.Size
            Do While i1 < j1
                page = doc.Pages.Content(i1)
                Dim y As Integer = page.Width / 3
                i1 = i1 + 1
                page.Graphics.Font = New Font("Arial", 7)
                page.Graphics.Brush = New SolidBrush(Color.Black)

                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, AccountID.ToString & "   Reg No: " & My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, AccountID.ToString)
                End If

                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(y + 100, page.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If

                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " & i1.ToString & " of " & j1.ToString)
                page.Graphics.Flush()

            Loop

            ' Save document to file
            fullPath = filepath & "\" & filename & ".pdf"
            ' FileMode.Create replaces an existing file of the same name. fullPath is set before
            ' Generate runs, and the stream is closed in Finally even when generation throws.
            Dim stream As FileStream = New FileStream(fullPath, FileMode.Create, FileAccess.Write)

            ' Write document to output stream
            Try
                doc.Generate(stream)
            Finally
                stream.Close()
            End Try

            ' cmdEmail_Click treats this label as the sign that a PDF exists.
            lblPDFfilename.Text = filename & ".pdf"

        Catch ex As Exception
            Dim msg As String = Me.Text & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Flags notes over 50 characters with an ErrorProvider icon only; the save handler checks line
    ''' errors, not this one.
    ''' </summary>
    Private Sub txtShippingNotes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShippingNotes.TextChanged
        ErrorProvider1.SetError(txtShippingNotes, "")
        If txtShippingNotes.Text.Length > 50 Then ErrorProvider1.SetError(txtShippingNotes, "Notes greater than 50 characters")
    End Sub
    ''' <summary>
    ''' Opens the last generated PDF with the program associated with the file type, by starting a
    ''' process on the file path itself.
    ''' </summary>
    Private Sub cmdOpenPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenPDF.Click
        ' open pdf file 
        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            Dim objProcess As New System.Diagnostics.Process()
            Dim objProcessStartInfo As System.Diagnostics.ProcessStartInfo = _
            New System.Diagnostics.ProcessStartInfo(fullPath)
            objProcess.StartInfo = objProcessStartInfo
            objProcess.Start()

        Catch ex As Exception
            MessageBox.Show("Unable to open " & fullPath & ": " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub
    ''' <summary>
    ''' Sends the PDF at fullPath as an attachment through the SMTP server in My.Settings.MailServer
    ''' with the current Windows user's credentials, then appends time, file name, sender and
    ''' recipient to emailLog-ShippingNotification.txt in the PDF folder. Only a FormatException is
    ''' handled here; any other failure, such as an unreachable server, reaches cmdEmail_Click,
    ''' which logs it. Disposing the message in Finally also releases the attachment's file.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        ' generates  email
        Dim msg As MailMessage = Nothing
        Try
            Dim attachment As Attachment
            msg = New MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)

            attachment = New Attachment(fullPath)
            msg.Attachments.Add(attachment)

            Using emailClient As New SmtpClient(My.Settings.MailServer)
            emailClient.UseDefaultCredentials = True
            emailClient.Send(msg)
            End Using

            ToolStripStatusLabel2.Text = "Shipping notification emailed"

            ' Append mode creates the log file on first use and adds to it afterwards; the empty
            ' WriteLine leaves a blank line between entries.
            Dim writer As IO.StreamWriter = New IO.StreamWriter(filepath & "\emailLog-ShippingNotification.txt", True)
            writer.WriteLine()
            'write a line to the file
            writer.WriteLine("{0} {1} {2} {3}", Now(), lblPDFfilename.Text, MsgFrom, MsgTo)
            writer.Close()

        Catch ex As System.FormatException
            ' badly formatted eMail
            ErrorMsgWrite.WriteMsg(Me.Text & " - Unable to email", If(ex.InnerException IsNot Nothing, ex.InnerException.Message, "") & "  " & ex.Message, True)
        Finally
            If msg IsNot Nothing Then msg.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the PDF from the company shipping address email to the customer's delivery address
    ''' email. A generated PDF, a file path, two valid addresses and a configured mail server are
    ''' checked first, and each failure shows a message and sends nothing. The subject is the
    ''' document name and the body names the file.
    ''' </summary>
    Private Sub cmdEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmail.Click
        ' email shipping notification

        Try

            ' The label text pdf filename or an empty label is taken to mean no PDF has been made
            ' yet.
            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then
                MsgBox("PDF file name not available")
                Exit Sub
            End If
            If fullPath = "" Then
                MsgBox("PDF file path not available")
                Exit Sub
            End If

            If Not EMail.valid(semail.dtBadr.Rows(shippingadr).Item("eMail")) Then
                MsgBox("Company shipping email format incorrect")
                Exit Sub
            End If

            If Not EMail.valid(semail.dtCadr.Rows(sldelivery).Item("eMail")) Then
                MsgBox("Customer delivery email format incorrect")
                Exit Sub
            End If

            If My.Settings.MailServer = "" Then
                MsgBox("Mail Server not specified")
                Exit Sub
            End If

            eMailInvoice(semail.dtBadr.Rows(shippingadr).Item("eMail"), semail.dtCadr.Rows(sldelivery).Item("eMail"), txtDocName.Text, "file attachment " & lblPDFfilename.Text)

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to create email data ", ex.Message, True)
            Exit Sub
        End Try

    End Sub
    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        ' copy data grid data to clipboard
        Dim ctc As New CopyToClipBoard
        ' DataSource is dtLines, bound in Form_Load.
        Dim dt As DataTable = DataGrid1.DataSource
        Dim myClipboard As String
        myClipboard = ctc.CopyToClipBoard(dt)
        'set clipboard text
        Windows.Forms.Clipboard.SetDataObject(myClipboard, True)

    End Sub
    Private Sub cmbShipMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbShipMethod.SelectedIndexChanged
        ' load shipping charges for the selected ship method
        setShipCharges()

    End Sub
    ''' <summary>
    ''' Puts the selected ship method's StdCharge into the charge box, replacing any charge typed by
    ''' the user. It does nothing before Load has finished or while no method is selected. The
    ''' ####.00 format turns 12.5 into 12.50 and 0 into .00, with no leading zero.
    ''' </summary>
    Private Sub setShipCharges()
        If cmbShipMethod.SelectedIndex < 0 Then Exit Sub
        If lf = 0 Then Exit Sub
        txtShippingCharges.Text = Format(Me.dsoeAttributesCache.Tables(1).Rows(cmbShipMethod.SelectedIndex).Item("StdCharge"), "####.00")
    End Sub
    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        ' exports data grid view to excel
        Dim excel As New ExcelPrintData
        Dim dt As DataTable = dtLines
        Dim doctitle As String = ""
        excel.CopyToExcel(dt, doctitle)

    End Sub
    ''' <summary>
    ''' Opens the label dialog for printer setup and preview. It loads the addresses by the same
    ''' steps as the save handler when none are loaded, but fetches no pos reference and adds no
    ''' tel:, fax:, email: or contact: prefixes, and it passes ShippingRefNo rather than semail's
    ''' copy. Loading here leaves the address tables filled, so the save handler's own load branch
    ''' is skipped afterwards.
    ''' </summary>
    Private Sub cmdLabelDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLabelDefaults.Click
        ' set transaction audit addresses
        Cursor.Current = Cursors.WaitCursor

        ' set email header  
        If semail.dtCadr.Rows.Count = 0 And semail.dtBadr.Rows.Count = 0 Then
            If trnType = "pos" Then

                semail.Customer = AccountName
                If Not semail.loadAddresses(AccountID, AddressID, My.Settings.UserID, m_UserS) Then Exit Sub

            ElseIf trnType = "std" Then

                If Not semail.loadAddresses(AccountID, AddressID, My.Settings.UserID, m_UserS) Then Exit Sub
                semail.Customer = AccountName
            End If
        End If

        ' get address indexes
        shippingadr = semail("Shipping")
        If shippingadr < 0 Then Exit Sub ' no shipping and delivery addresses
        slmain = semail.addressTypeSL("Accounts")
        If slmain < 0 Then Exit Sub ' no main address
        sldelivery = semail.sldelivery
        Dim i As Integer = cmbShipMethod.SelectedIndex
        If i < 0 Then Exit Sub
        semail.ShipMethod = dsoeAttributesCache.Tables(1).Rows(i).Item("ShipMethod")
        semail.Notes = txtShippingNotes.Text

        Dim slshippingLabel As New frmShippingPrintDLG With _
        {.AccountID = AccountID, .dtBadr = semail.dtBadr.Copy, .dtCadr = semail.dtCadr.Copy, .shipMethod = semail.ShipMethod, .ShippingRefNo = ShippingRefNo, _
        .Customer = semail.Customer, .shippingNotes = semail.Notes, .sldelivery = sldelivery, .shippingadr = shippingadr}
        slshippingLabel.PrintCopies = Convert.ToInt32(NumericPrintCopies.Value)
        slshippingLabel.ShowDialog()
        ' Keeps this form open after the label dialog closes with OK.
        If slshippingLabel.DialogResult = Windows.Forms.DialogResult.OK Then DialogResult = Windows.Forms.DialogResult.None
        slshippingLabel.Dispose()


    End Sub
    ''' <summary>
    ''' Settings are saved on every close, whether or not a shipment was made.
    ''' </summary>
    Private Sub frmShipping_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Writes each setting read by Form_Load back to the ShipNote1 key. Each block opens the key
    ''' for writing and, when it does not exist, builds it under Software with CreateSubKey, which
    ''' opens a key that already exists instead of failing. Position is stored as a number; the
    ''' decimal copy count and the check box Booleans are stored as strings such as 2 and True.
    ''' </summary>
    Private Sub saveIndexes()

        ' print or pdf position
        Dim reg As Microsoft.Win32.RegistryKey
        Try
            reg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
            If Not reg Is Nothing Then
                reg.SetValue("Position", cmbPrintAcrobat.SelectedIndex)
                reg.Close()
            Else
                Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                schh.SetValue("Position", cmbPrintAcrobat.SelectedIndex)
                schh.Close()
                sch.Close()
                soft.Close()
            End If
        Catch ex As Exception
        End Try

        ' set filepath
        Dim reg0 As Microsoft.Win32.RegistryKey
        Try
            reg0 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
            If Not reg0 Is Nothing Then
                reg0.SetValue("filepath", filepath)
                reg0.Close()
            Else
                Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                schh.SetValue("filepath", filepath)
                schh.Close()
                sch.Close()
                soft.Close()
            End If
        Catch ex As Exception
        End Try

        Dim reg1 As Microsoft.Win32.RegistryKey
        Try
            reg1 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
            If Not reg1 Is Nothing Then
                reg1.SetValue("Copies", NumericPrintCopies.Value)
                reg1.Close()
            Else
                Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                schh.SetValue("Copies", NumericPrintCopies.Value)
                schh.Close()
                sch.Close()
                soft.Close()
            End If
        Catch ex As Exception
            ' Unlike the other blocks, a failure while writing Copies leaves the sub, so Labels,
            ' logo, Notes and docName are not written on that close.
            Exit Sub
        End Try

        Dim reg2 As Microsoft.Win32.RegistryKey
        Try
            reg2 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
            If Not reg2 Is Nothing Then
                reg2.SetValue("Labels", chkIncludeAddressLabels.Checked)
                reg2.Close()
            Else
                Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                schh.SetValue("Labels", chkIncludeAddressLabels.Checked)
                schh.Close()
                sch.Close()
                soft.Close()
            End If
        Catch ex As Exception
        End Try

        Dim reg3 As Microsoft.Win32.RegistryKey
        Try
            reg3 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
            If Not reg3 Is Nothing Then
                reg3.SetValue("logo", chkLogo.Checked)
                reg3.Close()
            Else
                Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                schh.SetValue("logo", chkLogo.Checked)
                schh.Close()
                sch.Close()
                soft.Close()
            End If
        Catch ex As Exception
        End Try

        Dim reg4 As Microsoft.Win32.RegistryKey
        Try
            reg4 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
            If Not reg4 Is Nothing Then
                reg4.SetValue("Notes", txtShippingNotes.Text)
                reg4.Close()
            Else
                Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                schh.SetValue("Notes", txtShippingNotes.Text)
                schh.Close()
                sch.Close()
                soft.Close()
            End If
        Catch ex As Exception
        End Try

        If txtDocName.Text > "" Then
            Dim reg5 As Microsoft.Win32.RegistryKey
            Try
                reg5 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ShipNote1", True)
                If Not reg5 Is Nothing Then
                    reg5.SetValue("docName", txtDocName.Text)
                    reg5.Close()
                Else
                    Dim soft As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim sch As RegistryKey = soft.CreateSubKey("Beltevex")
                    Dim schh As RegistryKey = sch.CreateSubKey("ShipNote1")
                    schh.SetValue("docName", txtDocName.Text)
                    schh.Close()
                    sch.Close()
                    soft.Close()
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub
End Class
