' Confirms a new sales order: it validates the ship method and required time, asks a remote
' order-entry service for a new sales reference, numbers each order line as a work order and
' submits the lines. It can then render a sales acknowledgement PDF into a user-chosen folder,
' open it, or email it from the company address to the customer. The caller must set the Lines,
' AccountID, AddressID and UserS properties and the public fields (attribute cache, address table,
' ship method, tax code, currency and conversion rate) before the form loads, because Load binds
' the combos from them. The PDF and email steps depend on state left by earlier steps (SalesRef,
' the address row indexes, fullPath), so Accept must run before the acknowledgement and the
' acknowledgement before the email. Per-user defaults (time required, notes, PDF folder,
' auto-acknowledge) are read from the registry on load and written back on exit.
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports rem_gen
Imports SharedFunctions.cmbDate
Imports SharedFunctions.verifyTime
Imports System.Drawing.Color
Imports Siberix
Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Table
Imports Siberix.Drawing.Layout.Text
Imports System.IO
Imports System.Data.SqlTypes
Imports System.text
Imports Siberix.PDF
Imports System.Drawing.Text

Public Class frmMasOEConfdlg

    ''' <summary>
    ''' Order lines to confirm; rows need WorkOrder, ContractNo, ItemNumber, Description, OrderQty,
    ''' UnitPrice, ItemDiscount, UnitQty, UnitDescription and LeadTime columns, all read below.
    ''' </summary>
    Dim m_dtLines As New DataTable
    ''' <summary>
    ''' Caller-supplied attributes; Tables(1) holds the ship methods (ShipMethod, ShipMethodID,
    ''' StdCharge), and its row order must match the ship combo's item order because SaveAsPDF
    ''' indexes it by the combo's SelectedIndex.
    ''' </summary>
    Public dsoeAttributesCache As New DataSet
    Dim m_AccountID As Integer
    Dim m_addressID As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Customer default ship method, preselected in the combo on load.
    ''' </summary>
    Public ShipMethodID As Integer
    Public AccountName As String
    ''' <summary>
    ''' Currency symbol and conversion rate are used only in the PDF totals; the ship method's
    ''' StdCharge is multiplied by the rate before printing.
    ''' </summary>
    Public currencySymbol As String
    ''' <summary>
    ''' Tax code whose rate and code are looked up in dtRates for the PDF totals line.
    ''' </summary>
    Public taxCodeID As Integer
    Public ConversionRate As Decimal
    Dim m_Notes As String
    ''' <summary>
    ''' Empty until the server issues a new reference in Accept; createAck refuses to build a PDF
    ''' while it is still empty.
    ''' </summary>
    Dim SalesRef As String = ""
    ''' <summary>
    ''' Required date and time, built on Accept and both sent to the server and printed on the PDF.
    ''' </summary>
    Dim DateReq As Date
    ''' <summary>
    ''' Full path of the last PDF written; the open and email buttons treat an empty value as "no
    ''' PDF yet".
    ''' </summary>
    Dim fullPath As String = ""
    ''' <summary>
    ''' Row indexes for the acknowledgement: adrFr into the company address table dtBadr, adrTo into
    ''' dtCadr (the customer address table).
    ''' </summary>
    Dim adrFr, adrTo As Integer
    Dim dtCadr As New DataTable
    ''' <summary>
    ''' Company addresses, reloaded from the server each time createAck runs.
    ''' </summary>
    Dim dtBadr As New DataTable
    Dim m_UserID As Integer
    Dim m_UserS As String
    Dim pos As Integer = 1
    ''' <summary>
    ''' Folder where PDFs and the email log are written; loaded from and saved to the registry.
    ''' </summary>
    Dim filepath As String = ""
    Dim dsCDCache As New DataSet
    ''' <summary>
    ''' Tax codes, fetched once by getRates and reused for later acknowledgements.
    ''' </summary>
    Dim dtRates As New DataTable
    ''' <summary>
    ''' Customer address types, bound to the address combo; needs AddressTypeID, AddressType and
    ''' AddressID columns.
    ''' </summary>
    Public dtAddresses As New DataTable
    ''' <summary>
    ''' Row of dtCadr used for the Ship To block; starts at 0, the first row.
    ''' </summary>
    Dim sldelivery As Integer
    Dim toolTip1 As New System.Windows.Forms.ToolTip


    Sub New()
        InitializeComponent()
    End Sub

    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property
    Public WriteOnly Property AddressID() As Integer
        Set(ByVal value As Integer)
            m_addressID = value
        End Set
    End Property
    Public WriteOnly Property Notes() As String
        Set(ByVal value As String)
            m_Notes = value
        End Set
    End Property
    Public WriteOnly Property AccountID() As Integer
        Set(ByVal value As Integer)
            m_AccountID = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the caller's DataTable by reference, so WorkOrder numbers written on Accept are
    ''' visible to the caller.
    ''' </summary>
    Public WriteOnly Property Lines() As DataTable
        Set(ByVal value As DataTable)
            m_dtLines = value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Centres the form, restores the saved defaults, sets the required date from the slowest line,
    ''' then binds the ship and address combos; the combos need the public fields set beforehand.
    ''' </summary>
    Private Sub frmMasOEConfdlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intAck As Integer
        ' Centres on the primary screen; the Double result of "/" is rounded into the Integer Left
        ' and Top.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Try
            Dim key As RegistryKey
            ' Opened writable although only read here; saveIndexes creates the key when absent.
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE5", True)
            If key IsNot Nothing Then
                txtTimeRequired.Text = key.GetValue("TimeReq", "1000")
            End If
            ' When the key is missing, Close on Nothing throws and the Catch puts in the same
            ' "1000" default as an absent value.
            key.Close()
        Catch exErr As Exception
            txtTimeRequired.Text = "1000"
        End Try

        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE6", True)
            If key IsNot Nothing Then
                txtNotes.Text = key.GetValue("Notes", "")
            End If
            key.Close()
        Catch exErr As Exception
            txtNotes.Text = ""
        End Try


        Try
            Dim key As RegistryKey
            ' Opened read-only; if the key is absent filepath stays empty and createAck will
            ' insist a folder be chosen.
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE8", False)
            If key IsNot Nothing Then
                filepath = key.GetValue("filepath", "")
                key.Close()
            End If
        Catch exErr As Exception
            filepath = ""
        End Try
        lblpdfFilepath.Text = "filepath: " & filepath

        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE9", False)
            If key IsNot Nothing Then
                ' The stored value is an integer 0/1 written by saveIndexes; the string default
                ' "0" converts implicitly.
                intAck = key.GetValue("ack", "0")
                key.Close()
            End If
        Catch exErr As Exception
            intAck = 0
        End Try
        If intAck = 0 Then
            chkAck.Checked = False
        Else
            chkAck.Checked = True
        End If

        ' Default required date is today plus the longest line lead time, e.g. lead times 3, 7 and
        ' 2 days give now + 7 days.
        DateTimeDateReq.Value = Now.AddDays(getLongestLeadTime())
        loadWorkOrderTypes()
        loadAddressTypes()
        toolTips()
    End Sub
    ''' <summary>
    ''' btnFilePath uses its own ToolTipText rather than toolTip1, and cmdFilePath_Click updates
    ''' that text when the folder changes.
    ''' </summary>
    Private Sub toolTips()
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(Label1, "Add note to sales order confirmation pdf")
        toolTip1.SetToolTip(chkAck, "Always create acknowledgement pdf when saving sales order")
        toolTip1.SetToolTip(Label3, "Send to customer address")
        toolTip1.SetToolTip(cmdAcceptWODetails, "Save Sales Order")
        toolTip1.SetToolTip(cmdOK, "Exit")
        btnFilePath.ToolTipText = "Set PDF document storage filepath: " & filepath
        toolTip1.SetToolTip(lblShipMethod, "Customer default ship method")
        toolTip1.SetToolTip(lblTimeRequired, "hhmm (24 hrs) - saved locally as default for all sales orders")
    End Sub
    ''' <summary>
    ''' Selects the "Purchasing" address type if present, otherwise the row whose AddressID matches
    ''' the AddressID property; returns False and logs if selection fails.
    ''' </summary>
    Private Function loadAddressTypes() As Boolean
        Dim Str As String
        Try
            cmbAddressType.ValueMember = "AddressTypeID"
            cmbAddressType.DisplayMember = "AddressType"
            cmbAddressType.DataSource = dtAddresses
            ' A sorted view is needed because DataView.Find searches the sort column; the hit is a
            ' view index, not a table index.
            Dim dv As New DataView(dtAddresses)
            dv.Sort = "AddressType"
            Dim intx As Integer = dv.Find("Purchasing")
            If intx >= 0 Then
                ' The combo lists rows in table order, so the view row is mapped back to its
                ' position in dtAddresses.Rows.
                cmbAddressType.SelectedIndex = dtAddresses.Rows.IndexOf(dv(intx).Row)
            Else
                ' Fallback: find the customer's own address row by AddressID.
                For intx = 0 To dtAddresses.Rows.Count - 1
                    If dtAddresses.Rows(intx)("AddressID") = m_addressID Then Exit For
                Next
                ' If no row matched, intx ends equal to the row count, outside the list, so the
                ' setter throws and the Catch reports it.
                cmbAddressType.SelectedIndex = intx
            End If
            Return True
        Catch exErr As Exception
            Str = Me.Text & " ,  Error - unable to load Address Types  "
            ErrorMsgWrite.WriteMsg(Str, exErr.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the largest LeadTime across the lines, never below 1; with no lines, or all lead
    ''' times of 1 or less, the result is 1.
    ''' </summary>
    Private Function getLongestLeadTime() As Integer
        Dim intmaxDays As Integer = 1
        For intx As Integer = 0 To m_dtLines.Rows.Count - 1
            If m_dtLines.Rows(intx)("LeadTime") > intmaxDays Then
                intmaxDays = m_dtLines.Rows(intx)("LeadTime")
            End If
        Next
        Return intmaxDays
    End Function
    ''' <summary>
    ''' Binds the ship-method combo to Tables(1) of the attribute cache and preselects the customer
    ''' default; a missing table is logged, not raised.
    ''' </summary>
    Private Sub loadWorkOrderTypes()
        Try
            cmbShipMethod.DisplayMember = "ShipMethod"
            cmbShipMethod.ValueMember = "ShipMethodID"
            cmbShipMethod.DataSource = dsoeAttributesCache.Tables(1)
            ' If ShipMethodID matches no row the selection is left empty and Accept will reject
            ' the order.
            cmbShipMethod.SelectedValue = ShipMethodID
        Catch exErr As Exception
            Dim strErr As String = Me.Text & " , Error  - unable to read attributes "
            ErrorMsgWrite.WriteMsg(strErr, exErr.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Fetches the tax code table from the remote service the first time it is needed; returns True
    ''' when the table is already present or loaded.
    ''' </summary>
    Private Function getRates() As Boolean
        Try
            ' The row count doubles as the cache flag, so a server that returns no codes is asked
            ' again on every call.
            If dtRates.Rows.Count = 0 Then
                Dim objWSrv As IBse = Activator.GetObject(GetType(IBse), locationURI)
                dtRates = objWSrv.loadTxCodes(My.Settings.UserID, m_UserS).Copy
            End If
        Catch exErr As Exception
            Dim strErr As String = Me.Text & " , Error  - unable to load rates "
            ErrorMsgWrite.WriteMsg(strErr, exErr.Message, True)
            ' Leaving through Exit Function returns the default False; createAck ignores the
            ' result and carries on with whatever dtRates holds.
            Exit Function
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Validates input, gets a new sales reference, numbers the lines as work orders, submits them
    ''' and optionally writes the acknowledgement; the dialog stays open afterwards so the user can
    ''' make, open or email the PDF.
    ''' </summary>
    Private Sub cmdAcceptWODetails_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAcceptWODetails.Click
        Dim indx As Integer
        ' Nothing to save without lines; the dialog result is left untouched.
        If m_dtLines.Rows.Count = 0 Then Exit Sub
        ' DialogResult is used as a pass/fail flag while validating: any failed check resets it to
        ' None.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(txtTimeRequired, "")
        ErrorProvider1.SetError(txtCustomerReference, "")
        ErrorProvider1.SetError(cmbShipMethod, "")

        ' The time box must hold a 24-hour hhmm value such as "0930" or "1600".
        If is24HrFormat(txtTimeRequired.Text) = False Then
            ErrorProvider1.SetError(txtTimeRequired, "Enter time in a hhmm format")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

        If Me.cmbShipMethod.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbShipMethod, "A Ship method must be selected.")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

        ' Only reached with both checks passed; each server step below exits on failure with the
        ' result set to None.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Combines the picked date with the hhmm text into one DateTime.
            DateReq = InPutValues(Me.DateTimeDateReq.Value, Me.txtTimeRequired.Text)
            Dim objsvr9 As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)
            Try
                ' A new reference is allocated before anything is inserted; if a later step fails
                ' the reference has already been issued and SalesRef keeps it.
                SalesRef = objsvr9.oeWorkOrderget(My.Settings.AccountID, My.Settings.UserID, m_UserS)
            Catch exErr As Exception
                Me.DialogResult = Windows.Forms.DialogResult.None
                Dim strErr As String = Me.Text & " , Error  - unable to create new sales ref "
                ErrorMsgWrite.WriteMsg(strErr, exErr.Message, True)
                Exit Sub
            End Try
            Try
                ' Each line gets the reference plus "W" and its 1-based position, e.g. SalesRef
                ' "SO1001" gives "SO1001W1", "SO1001W2", "SO1001W3".
                For indx = 0 To m_dtLines.Rows.Count - 1
                    m_dtLines.Rows(indx)("WorkOrder") = SalesRef & "W" & (indx + 1).ToString
                Next
            Catch exErr As Exception
                Me.DialogResult = Windows.Forms.DialogResult.None
                Dim strErr As String = Me.Text & " , Error  - unable to create new wo "
                ErrorMsgWrite.WriteMsg(strErr, exErr.Message, True)
                Exit Sub
            End Try
            lblNewSalesOrderID.Text = "New Sales Reference  " & SalesRef.ToString
            Try
                Dim objsvr2 As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)
                ' Commits the WorkOrder edits locally so the rows are sent in the Unchanged state.
                m_dtLines.AcceptChanges()
                objsvr2.oeOrderLinesinsert(m_dtLines, m_AccountID, m_addressID, CInt(Me.cmbShipMethod.SelectedValue), txtCustomerReference.Text, SalesRef, DateReq, My.Settings.UserID, m_UserS)
                ' A disabled Accept button is how cmdOK knows the order has been saved, and it
                ' also blocks a second insert under a new reference.
                cmdAcceptWODetails.Enabled = False
                ' With auto-acknowledge on, the PDF is written straight after the insert;
                ' createAck still requires an address and an existing folder.
                If chkAck.Checked Then
                    createAck()
                End If

            Catch exErr As Exception
                Me.DialogResult = Windows.Forms.DialogResult.None
                Dim strErr As String = Me.Text & " , Error  - unable to load details  "
                ErrorMsgWrite.WriteMsg(strErr, exErr.Message, True)
                Exit Sub
            End Try
        End If
        ' Reset on every path so setting DialogResult above never closes the modal form; only
        ' cmdOK closes it.
        Me.DialogResult = Windows.Forms.DialogResult.None
        cmdOK.Focus()
    End Sub

    ''' <summary>
    ''' Closes the dialog, asking first when the order has not been saved; defaults are written
    ''' before closing.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim myRet As String
        Me.DialogResult = Windows.Forms.DialogResult.None
        If cmdAcceptWODetails.Enabled = True Then
            ' MsgBox returns an enum value; storing it in a String and comparing with vbCancel
            ' works through implicit conversion.
            myRet = MsgBox("Order not saved. Exit Anyway? ", MsgBoxStyle.OkCancel, Me.Text)    ' Set variable to value of button that was clicked.
            If myRet = vbCancel Then
                Exit Sub
            End If
        End If
        ' saveIndexes runs here and again from the Closed handler, so the defaults are written
        ' twice on this path.
        saveIndexes()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Only shows an error icon past 250 characters; the text itself is left as is.
    ''' </summary>
    Private Sub txtNotes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotes.TextChanged
        ' to ensure user cannot enter more than 250 chars
        ErrorProvider1.SetError(txtNotes, "")
        If txtNotes.Text.Length > 250 Then
            ErrorProvider1.SetError(txtNotes, "Notes cannot exceed 250 characters")
        End If
    End Sub

    ''' <summary>
    ''' Lets the user choose the PDF folder; the choice is kept in memory and written to the
    ''' registry only by saveIndexes on exit.
    ''' </summary>
    Private Sub cmdFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilePath.Click
        Dim FolderBrowserDialog1 As New FolderBrowserDialog
        ' Show the FolderBrowserDialog.
        Try
            ' Starts the browser at the current folder only if it still exists, otherwise at the
            ' dialog's default.
            If My.Computer.FileSystem.DirectoryExists(filepath) Then
                FolderBrowserDialog1.SelectedPath = filepath
            End If
            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                filepath = FolderBrowserDialog1.SelectedPath
                btnFilePath.ToolTipText = "Set PDF document storage filepath: " & filepath
                lblpdfFilepath.Text = "filepath: " & filepath
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the acknowledgement on demand; any exception from createAck or SaveAsPDF is logged
    ''' rather than raised.
    ''' </summary>
    Private Sub cmdAck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAck.Click
        Try
            createAck()
        Catch exErr As Exception
            Dim strErr As String = Me.Text & " , Error  - unable to create acknowledgement "
            ErrorMsgWrite.WriteMsg(strErr, exErr.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the preconditions, prepares the company (from) and customer (to) address rows, then
    ''' renders the PDF; order matters because SaveAsPDF reads adrFr, adrTo, dtRates and the
    ''' prefixed address rows.
    ''' </summary>
    Private Sub createAck()
        ' The guards run in order: a customer address chosen, an existing PDF folder, then a saved
        ' order (non-empty SalesRef).
        If cmbAddressType.SelectedIndex < 0 Then
            Exit Sub
        End If

        If My.Computer.FileSystem.DirectoryExists(filepath) = False Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        If SalesRef = "" Then
            MessageBox.Show("Sales Order must be saved")
            Exit Sub
        End If

        Dim myAddress As New Addresses()
        dtBadr.Clear()
        ' Company addresses come from the server each time, so the prefixes added below start from
        ' clean values.
        dtBadr = myAddress.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy()
        ' use default address type - sales / invoice
        Dim dv As New DataView(dtBadr)
        dv.Sort = "AddressType"
        ' The company "Sales" address is the from address; Find returns -1 when the type is
        ' absent.
        adrFr = dv.Find("Sales")
        If adrFr = -1 Then
            MessageBox.Show("Company sales address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Converts the sorted-view index into the row's position in dtBadr, which is how the row
        ' is read later.
        adrFr = dtBadr.Rows.IndexOf(dv(adrFr).Row)

        ' The combo's selected position is reused as the row index into dtCadr.
        adrTo = cmbAddressType.SelectedIndex
        If adrTo = -1 Then
            MessageBox.Show("Customer address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Tax codes must be loaded before SaveAsPDF looks up the rate.
        getRates()

        ' prepare from and to address
        If dtBadr.Rows(adrFr).Item(6) > "" Then dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
        ' Along with the tel line above, non-empty phone, fax, email and contact values are
        ' labelled in place, e.g. "0123 456" becomes "tel: 0123 456"; columns 6, 8, 7 and 9 hold
        ' them.
        If dtBadr.Rows(adrFr).Item(8) > "" Then dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
        If dtBadr.Rows(adrFr).Item(7) > "" Then dtBadr.Rows(adrFr).Item(7) = "email: " + dtBadr.Rows(adrFr).Item(7)
        If dtBadr.Rows(adrFr).Item(9) > "" Then dtBadr.Rows(adrFr).Item(9) = "contact: " + dtBadr.Rows(adrFr).Item(9)

        ' Same labelling for the customer confirmation address row.
        If dtCadr.Rows(adrTo).Item(6) > "" Then dtCadr.Rows(adrTo).Item(6) = "tel: " + dtCadr.Rows(adrTo).Item(6)
        If dtCadr.Rows(adrTo).Item(8) > "" Then dtCadr.Rows(adrTo).Item(8) = "fax: " + dtCadr.Rows(adrTo).Item(8)
        If dtCadr.Rows(adrTo).Item(7) > "" Then dtCadr.Rows(adrTo).Item(7) = "email: " + dtCadr.Rows(adrTo).Item(7)
        If dtCadr.Rows(adrTo).Item(9) > "" Then dtCadr.Rows(adrTo).Item(9) = "contact: " + dtCadr.Rows(adrTo).Item(9)

        ' Skipped when Ship To and Confirmation To are the same row, so that row is not labelled
        ' twice ("tel: tel: ...").
        If adrTo <> sldelivery Then
            If dtCadr.Rows(sldelivery).Item(6) > "" Then dtCadr.Rows(sldelivery).Item(6) = "tel: " + dtCadr.Rows(sldelivery).Item(6)
            If dtCadr.Rows(sldelivery).Item(8) > "" Then dtCadr.Rows(sldelivery).Item(8) = "fax: " + dtCadr.Rows(sldelivery).Item(8)
            If dtCadr.Rows(sldelivery).Item(7) > "" Then dtCadr.Rows(sldelivery).Item(7) = "email: " + dtCadr.Rows(sldelivery).Item(7)
            If dtCadr.Rows(sldelivery).Item(9) > "" Then dtCadr.Rows(sldelivery).Item(9) = "contact: " + dtCadr.Rows(sldelivery).Item(9)
        End If

        ' The PDF result is not checked; failures are logged inside SaveAsPDF.
        SaveAsPDF()
    End Sub
    ''' <summary>
    ''' Renders the acknowledgement: a header box with company details and reference, customer and
    ''' address boxes, a paginated line table, totals and tax, then page footers, and writes it to
    ''' filepath; returns False and logs on any error.
    ''' </summary>
    Private Function SaveAsPDF() As Boolean
        Dim Str As String
        Dim blnline As Boolean = False
        Dim blnDisc As Boolean = False
        Dim intx As Integer

        Dim fileName As String

        Dim obStyle, cSStyle, obStylesmall As Style
        Dim txtPipe As Siberix.Drawing.Layout.Text.Text
        Dim tblPipe As Siberix.Drawing.Layout.Table.Table
        Dim rowPipe As Siberix.Drawing.Layout.Table.Row
        Dim cellPipe As Siberix.Drawing.Layout.Table.Cell
        Dim blnFirst As Boolean

        Dim blnFirstpage As Boolean = True
        Dim intDtlPageBreaks As Integer
        Dim k As Integer
        Dim indx As Integer
        Dim taxRate As Decimal
        Dim taxcode As String = ""
        Dim logoStream As MemoryStream = Nothing
        Dim objLogo As System.Drawing.Image = Nothing

        Try
            ' Acknowledgement details
            ' - Customer and from details
            ' - Sales orders and confirmation dates
            ' stock codes and descriptions, quantitie and costs
            ' line total; sub-total, discount; total less discount; vat; total payable

            Dim scustname As String = SharedFunctions.safeFileName.clean(SharedFunctions.StripWhiteSpace.stripped(AccountName))
            ' Builds a file-safe name from the account name, at most 25 characters, e.g. account
            ' "Customer Name Ltd" and reference "SO1001" give "Sales_Ack-CustomerNameLtd-SO1001".
            If scustname.Length > 25 Then scustname = scustname.Substring(0, 25)
            Dim inNumber As String = "Sales_Ack-" & scustname & "-" & SalesRef ' inumber
            Dim pdfDocument As New Document()
            ' Compression and encoding are Siberix document options applied when Generate writes
            ' the file.
            pdfDocument.Options.Compress = True
            pdfDocument.Options.Encode = True
            'Set innvoice info

            pdfDocument.Info.Title = "SalesOrderAcknowledgement"
            pdfDocument.Info.Author = My.Settings.AccountName
            pdfDocument.Info.Creator = "PMS Inventory and Production Systems (www.inventory-systems.example)"

            'Set styles

            obStyle = New Style
            obStyle.Font = New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            obStyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            Dim obstyle10bl As New Style
            obstyle10bl.Font = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Regular)
            obstyle10bl.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.DarkBlue)

            obStylesmall = New Style
            obStylesmall.Font = New System.Drawing.Font("Arial", 7)
            obStylesmall.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            cSStyle = New Style
            cSStyle.Font = New System.Drawing.Font("Arial", 7, System.Drawing.FontStyle.Bold)
            cSStyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            ' Add page
            Dim myTable As Siberix.Drawing.Layout.Table.Table = Nothing
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim myText As Siberix.Drawing.Layout.Text.Text = Nothing

            ' Coordinates below are page units from the top-left; the first page's header boxes
            ' take up to y = 305 before the table starts.
            Dim page As Page = pdfDocument.Pages.AddPage()
            page.Graphics.Brush = New System.Drawing.SolidBrush(FromArgb(250, 250, 250))
            page.Graphics.Pen = New System.Drawing.Pen(Black)

            ' Header frame: x 20 to 590, y 35 to 175.
            page.Graphics.DrawRoundRect(20, 35, 570, 140, 3, 3, Siberix.Drawing.PaintMode.Frame)


            myText = New Siberix.Drawing.Layout.Text.Text()
            myText.Style = obStyle
            myText.AddContent(My.Settings.AccountName + vbCr)

            ' The company logo comes from the server as bytes; the stream and image are disposed
            ' only in the outer Finally, after the document has been generated.
            Dim dtLogo As New DataTable
            Dim bseq As New Bse
            dtLogo = bseq.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            ' No row or a null Logo column simply leaves the header without a logo.
            If dtLogo.Rows.Count > 0 Then
                If IsDBNull(dtLogo.Rows(0).Item("Logo")) = False Then
                    Dim Logo() As Byte
                    Logo = dtLogo.Rows(0).Item("Logo")
                    logoStream = New MemoryStream(Logo)
                    logoStream.Position = 0
                    objLogo = System.Drawing.Image.FromStream(logoStream)
                    page.Graphics.DrawImage(objLogo, 75, 385, 45, objLogo.Width, objLogo.Height)
                End If
            End If

            ' Later content uses the small style; the account name above keeps the 14 pt bold
            ' style.
            myText.Style = obStylesmall
            myText.AddContent(vbCr)
            myText.AddContent(dtBadr.Rows(adrFr).Item(1))
            myText.AddContent(vbCr)
            myText.AddContent(dtBadr.Rows(adrFr).Item(2))
            myText.AddContent(vbCr)
            myText.AddContent(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4))
            myText.AddContent(vbCr)
            ' Column 5 is printed only when non-empty, so the header has no blank line for it.
            If dtBadr.Rows(adrFr).Item(5) > "" Then
                myText.AddContent(dtBadr.Rows(adrFr).Item(5))
                myText.AddContent(vbCr)
            End If
            myText.AddContent(vbCr)
            If dtBadr.Rows(adrFr).Item(6) > "" Then
                myText.AddContent(dtBadr.Rows(adrFr).Item(6) + "   " + dtBadr.Rows(adrFr).Item(8))
                myText.AddContent(vbCr)
            End If
            ' When there is no email the contact value is printed alone.
            If dtBadr.Rows(adrFr).Item(7) > "" Then
                myText.AddContent(dtBadr.Rows(adrFr).Item(7) + "   " + dtBadr.Rows(adrFr).Item(9))
            Else
                myText.AddContent(dtBadr.Rows(adrFr).Item(9))
            End If
            myText.AddContent(vbCr)
            myText.AddContent(vbCr)
            myText.Alignment = TextAlignment.Left
            myText.AddContent("Sales Acknowledgement      Ref: " + SalesRef, obstyle10bl)
            myText.AddContent(vbCr)
            myText.AddContent(vbCr)
            myText.AddContent("Date: " + Now.ToShortDateString, obStylesmall)

            myText.Width = 570
            ' Measure must run before Draw so the text block knows its laid-out size.
            myText.Measure(page.Graphics)

            myText.Left = 25
            myText.Top = 45
            myText.Draw(page.Graphics)
            'customer name

            page.Graphics.DrawRoundRect(20, 175, 570, 30, 3, 3, Siberix.Drawing.PaintMode.Frame)

            ' Customer name band inside the y 175 to 205 frame.
            myText = New Siberix.Drawing.Layout.Text.Text()
            myText.Interval = 2
            myText.Style = obStylesmall
            myText.AddContent("Customer:   " + AccountName, obstyle10bl)
            myText.AddContent(vbCr)
            myText.Spacings.Bottom = 20
            myText.Alignment = TextAlignment.Left
            myText.Width = 570
            myText.Measure(page.Graphics)
            myText.Left = 25
            myText.Top = 185
            myText.Draw(page.Graphics)

            ' Two address frames side by side from y 205 to 305: Confirmation To on the left up to
            ' x 302.5, Ship To on the right.
            page.Graphics.DrawRoundRect(20, 205, 282.5, 100, 3, 3, Siberix.Drawing.PaintMode.Frame)

            ' Unlike the company block, column 5 is always printed here, even when empty.
            myText = New Siberix.Drawing.Layout.Text.Text()
            myText.Interval = 2
            myText.Style = obStylesmall
            myText.AddContent("Confirmation To: ", obStylesmall)
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(adrTo).Item(1))
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(adrTo).Item(2))
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(adrTo).Item(3) + "  " + dtCadr.Rows(adrTo).Item(4))
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(adrTo).Item(5))
            myText.AddContent(vbCr)
            myText.AddContent(vbCr)
            If dtCadr.Rows(adrTo).Item(6) > "" Then
                myText.AddContent(dtCadr.Rows(adrTo).Item(6) + "    " + dtCadr.Rows(adrTo).Item(8))
                myText.AddContent(vbCr)
            Else
                myText.AddContent(dtCadr.Rows(adrTo).Item(8))
                myText.AddContent(vbCr)
            End If
            If dtCadr.Rows(adrTo).Item(7) > "" Then
                myText.AddContent(dtCadr.Rows(adrTo).Item(7) + "    " + dtCadr.Rows(adrTo).Item(9))
                myText.AddContent(vbCr)
            Else
                myText.AddContent(dtCadr.Rows(adrTo).Item(9))
                myText.AddContent(vbCr)
            End If

            myText.Spacings.Bottom = 10
            myText.Alignment = TextAlignment.Left
            myText.Width = 280
            myText.Measure(page.Graphics)
            myText.Left = 25
            myText.Top = 215
            myText.Draw(page.Graphics)

            ' Right-hand frame, same height as the left one.
            page.Graphics.DrawRoundRect(302.5, 205, 287.5, 100, 3, 3, Siberix.Drawing.PaintMode.Frame)

            myText = New Siberix.Drawing.Layout.Text.Text()
            myText.Interval = 2
            myText.Style = obStylesmall
            myText.AddContent("Ship To:", obStylesmall)
            myText.AddContent(vbCr)
            myText.Spacings.Bottom = 10
            myText.Alignment = TextAlignment.Left
            ' The Ship To block reads row sldelivery, which may differ from the Confirmation To
            ' row.
            myText.AddContent(dtCadr.Rows(sldelivery).Item(1))
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(sldelivery).Item(2))
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(sldelivery).Item(3) + "  " + dtCadr.Rows(sldelivery).Item(4))
            myText.AddContent(vbCr)
            myText.AddContent(dtCadr.Rows(sldelivery).Item(5))
            myText.AddContent(vbCr)
            myText.AddContent(vbCr)
            If dtCadr.Rows(sldelivery).Item(6) > "" Then
                myText.AddContent(dtCadr.Rows(sldelivery).Item(6) + "   " + dtCadr.Rows(sldelivery).Item(8))
                myText.AddContent(vbCr)
            Else
                myText.AddContent(dtCadr.Rows(sldelivery).Item(8))
                myText.AddContent(vbCr)
            End If
            If dtCadr.Rows(sldelivery).Item(7) > "" Then
                myText.AddContent(dtCadr.Rows(sldelivery).Item(7) + "   " + dtCadr.Rows(sldelivery).Item(9))
                myText.AddContent(vbCr)
            Else
                myText.AddContent(dtCadr.Rows(sldelivery).Item(9))
                myText.AddContent(vbCr)
            End If

            myText.Width = 280
            myText.Measure(page.Graphics)
            myText.Left = 312.5
            myText.Top = 215
            myText.Draw(page.Graphics)

            ' The ContractNo column is included only if at least one line has a contract number.
            blnline = False
            For k = 0 To m_dtLines.Rows.Count - 1
                If m_dtLines.Rows(k)("ContractNo") > "" Then
                    blnline = True
                    Exit For
                End If
            Next

            ' The Discount (%) column is included only when the total discount is positive.
            blnDisc = False
            If discount() > 0 Then blnDisc = True

            blnFirstpage = True
            ' Bottom limit for table content; a row that would push the table plus a 100-unit
            ' margin past 700 moves to a new page.
            Dim fOver As Single = 700  ' page overflow
            blnFirst = True
            indx = 0
            fileName = ""
            ' indx is decremented on a page break so the same line is retried on the new page.
            For indx = 0 To m_dtLines.Rows.Count - 1

                ' Starts a fresh table with a header row at the top of each page.
                If blnFirst = True Then

                    tblPipe = New Siberix.Drawing.Layout.Table.Table()
                    tblPipe.Borders = New Borders(0.5, Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    tblPipe.CellPaddings = New Paddings(3)
                    tblPipe.CellBorders = New Borders(0.5, Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    tblPipe.Left = 20
                    ' The first page's table starts below the address boxes at 307.5; continuation
                    ' pages start at 45.
                    If blnFirstpage = True Then
                        tblPipe.Top = 307.5
                        blnFirstpage = False
                    Else
                        tblPipe.Top = 45
                    End If
                    rowPipe = tblPipe.AddRow()
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 8
                    cellPipe.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("WorkOrder")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    ' Header and body rows must add the same optional columns in the same order
                    ' and with the same width percentages, or cells will not line up.
                    If blnline = True Then
                        cellPipe = rowPipe.AddCell()
                        cellPipe.WidthPercentage = 9
                        cellPipe.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                        txtPipe = cellPipe.AddText()
                        txtPipe.Style = obStylesmall
                        txtPipe.AddContent("ContractNo")
                        cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    End If
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 9
                    cellPipe.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("ItemNumber")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 12
                    cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("Description")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 5
                    cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("Qty")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 8
                    cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("Unit Price")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    If blnDisc = True Then
                        cellPipe = rowPipe.AddCell()
                        cellPipe.WidthPercentage = 8
                        cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                        txtPipe = cellPipe.AddText()
                        txtPipe.Style = obStylesmall
                        txtPipe.AddContent("Discount (%)")
                        cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    End If
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 5
                    cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("Unit Qty")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 8
                    cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("Unit Description")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 8
                    cellPipe.BackColor = Color.FromArgb(250, 250, 250)
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent("Line Total")
                    cellPipe.VerticalAlignment = VerticalAlignment.Middle
                    ' Cleared so the header is added once per page.
                    blnFirst = False
                End If
                ' One body row per order line, following the header's column order.
                rowPipe = tblPipe.AddRow()
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 8
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(m_dtLines.Rows(indx)("WorkOrder"))
                txtPipe.Alignment = TextAlignment.Left
                If blnline = True Then
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 9
                    cellPipe.BackColor = White
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent(m_dtLines.Rows(indx)("ContractNo"))
                    txtPipe.Alignment = TextAlignment.Left
                End If
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 9
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(m_dtLines.Rows(indx)("ItemNumber"))
                txtPipe.Alignment = TextAlignment.Left
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 12
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(m_dtLines.Rows(indx)("Description"))
                txtPipe.Alignment = TextAlignment.Left
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 5
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(m_dtLines.Rows(indx)("OrderQty").ToString)
                txtPipe.Alignment = TextAlignment.Right
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 8
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(CDec(m_dtLines.Rows(indx)("UnitPrice")).ToString("N2"))
                txtPipe.Alignment = TextAlignment.Left
                If blnDisc = True Then
                    cellPipe = rowPipe.AddCell()
                    cellPipe.WidthPercentage = 8
                    cellPipe.BackColor = White
                    txtPipe = cellPipe.AddText()
                    txtPipe.Style = obStylesmall
                    txtPipe.AddContent(CDec(m_dtLines.Rows(indx)("ItemDiscount")).ToString("N2"))
                    txtPipe.Alignment = TextAlignment.Left
                End If
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 5
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(CStr(m_dtLines.Rows(indx)("UnitQty")))
                txtPipe.Alignment = TextAlignment.Right
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 8
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                txtPipe.AddContent(CStr(m_dtLines.Rows(indx)("UnitDescription")))
                txtPipe.Alignment = TextAlignment.Right
                cellPipe = rowPipe.AddCell()
                cellPipe.WidthPercentage = 8
                cellPipe.BackColor = White
                txtPipe = cellPipe.AddText()
                txtPipe.Style = obStylesmall
                ' Line total is quantity times unit price before discount; e.g. 3 at 10.00 prints
                ' 30.00 even with a 10% discount.
                txtPipe.AddContent(CDec(m_dtLines.Rows(indx)("OrderQty") * m_dtLines.Rows(indx)("UnitPrice")).ToString("N2"))
                txtPipe.Alignment = TextAlignment.Left

                ' Dropping the previous layout and re-measuring gives the table's current height
                ' after each added row.
                tblPipe.DropLayout()
                tblPipe.Width = 570
                tblPipe.Measure(page.Graphics)
                ' E.g. on the first page Top 307.5 plus Height 300 plus 100 gives 707.5, over 700,
                ' so this row moves to the next page.
                If tblPipe.Top + tblPipe.Height + 100 > fOver Then
                    'move forward by one - next page
                    indx = indx - 1
                    ' Removes the row just added, then re-measures and draws the table as it stood
                    ' before it.
                    tblPipe.Rows.Remove(tblPipe.Rows.Size - 1)
                    tblPipe.DropLayout()
                    tblPipe.Width = 570
                    tblPipe.Measure(page.Graphics)
                    tblPipe.Draw(page.Graphics)
                    page = pdfDocument.Pages.AddPage()
                    ' The next iteration builds a new table and header on the new page.
                    blnFirst = True
                End If

            Next
            ' Draws the last (or only) table; the totals sit just below it on the last page.
            tblPipe.Draw(page.Graphics)
            'totals
            Dim fltDetTot As Integer = tblPipe.Top + tblPipe.Height + 5

            ' fltDetTot is an Integer, so the Single table bottom plus 5 is rounded before the
            ' totals are placed.
            page.Graphics.Font = New System.Drawing.Font("Arial", 7)
            page.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            ' The discount is printed negated, e.g. 3.00 shows as -3.00.
            If discount() > 0 Then
                page.Graphics.DrawString(page.Width - 140, fltDetTot, "Discount: " & Me.currencySymbol)
                page.Graphics.DrawString(page.Width - 80, fltDetTot, (-1 * discount()).ToString("N2"))
            End If
            ' Net total is gross minus total discount, e.g. 30.00 - 3.00 = 27.00.
            page.Graphics.DrawString(page.Width - 140, fltDetTot + 10, "Net Total: " & Me.currencySymbol)
            page.Graphics.DrawString(page.Width - 80, fltDetTot + 10, netValue().ToString("N2"))

            'tax 
            taxcode = ""
            ' Every row is scanned, so the last matching tax code wins; with no match the code is
            ' empty and the rate 0.
            For indx = 0 To dtRates.Rows.Count - 1
                If dtRates.Rows(indx)("TaxCodeID") = Me.taxCodeID Then
                    taxRate = dtRates.Rows(indx)("TaxRate")
                    taxcode = dtRates.Rows(indx)("TaxCode")
                End If
            Next

            'shipping charge
            indx = cmbShipMethod.SelectedIndex
            ' indx is reused as the ship method's combo index into Tables(1); the printed charge
            ' is StdCharge times ConversionRate, e.g. 5.00 x 1.2 = 6.00.
            page.Graphics.DrawString(25, fltDetTot + 10, "Shipping Charge " & currencySymbol & " " & CDec(dsoeAttributesCache.Tables(1).Rows(indx)("StdCharge") * Me.ConversionRate).ToString("N2") & " ;  Tax: " & taxcode & " " & taxRate.ToString("N2") & "%")
            page.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            ' Printed from the form's current values, so editing the fields after saving changes
            ' what a later PDF shows.
            page.Graphics.DrawString(25, fltDetTot + 20, "Ship Method: " & cmbShipMethod.Text & "    Required: " & DateReq.ToLongDateString & "   Customer Ref: " & txtCustomerReference.Text)
            page.Graphics.DrawString(25, fltDetTot + 30, "Notes: " & txtNotes.Text)
            ' footers
            intx = 0
            ' Footers are added after all pages exist so the total page count is known.
            intDtlPageBreaks = pdfDocument.Pages.Content.Size

            While intx < intDtlPageBreaks
                page = pdfDocument.Pages.Content(intx)

                ' A third of the page width, reused to position the tax number.
                indx = CInt(page.Width / 3)

                ' Incremented before drawing, so page numbers are 1-based: "Page 1 of 3".
                intx = intx + 1

                page.Graphics.Font = New System.Drawing.Font("Arial", 7)
                page.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, Me.m_AccountID.ToString & "   Reg No: " & My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, Me.m_AccountID.ToString)
                End If
                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(indx + 100, page.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                ' Page number and total are right-aligned near the bottom edge.
                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + intx.ToString + " of " + intDtlPageBreaks.ToString)

                ' Flushes the page's graphics before moving to the next page.
                page.Graphics.Flush()
            End While

            ' The folder was checked to exist in createAck before this method ran.
            fullPath = filepath + "\" + inNumber + ".pdf"
            ' FileMode.Create replaces an existing file of the same name, so regenerating for the
            ' same order overwrites it.
            Dim fileStream As New FileStream(fullPath, FileMode.Create, FileAccess.Write)
            Try
                pdfDocument.Generate(fileStream)
            Finally
                fileStream.Close()
            End Try
            ' The label is set only after a successful write; the email button treats its default
            ' text as "no PDF".
            lblPDFfilename.Text = inNumber + ".pdf"


        Catch exErr As Exception
            ' Any layout, logo or file error ends here; fullPath may already hold the new path
            ' even though the write failed.
            Str = Me.Text & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(Str, exErr.Message, True)
            Return False
        Finally
            ' Releases the logo image and its backing stream on every path, after the document has
            ' been generated.
            If objLogo IsNot Nothing Then objLogo.Dispose()
            If logoStream IsNot Nothing Then logoStream.Dispose()
        End Try
        Return True
    End Function
    Private Function netValue() As Decimal
        Dim subTot As Decimal
        Dim grosstot As Decimal
        For indx As Integer = 0 To m_dtLines.Rows.Count - 1
            subTot = subTot + m_dtLines.Rows(indx)("UnitPrice") * CDec(m_dtLines.Rows(indx)("OrderQty")) * (CDec(m_dtLines.Rows(indx)("ItemDiscount")) / 100.0)
            grosstot = m_dtLines.Rows(indx)("UnitPrice") * m_dtLines.Rows(indx)("OrderQty") + grosstot
        Next
        Return grosstot - subTot
    End Function
    ''' <summary>
    ''' Sum of per-line discount amounts, price x qty x ItemDiscount / 100; 0 when no line is
    ''' discounted or there are no lines.
    ''' </summary>
    Private Function discount() As Decimal
        Dim subTot As Decimal
        For indx As Integer = 0 To m_dtLines.Rows.Count - 1
            subTot = subTot + m_dtLines.Rows(indx)("UnitPrice") * CDec(m_dtLines.Rows(indx)("OrderQty")) * (CDec(m_dtLines.Rows(indx)("ItemDiscount")) / 100.0)
        Next
        Return subTot
    End Function

    ''' <summary>
    ''' Returns the dtRates row index for the tax code; when none matches it shows a message and
    ''' returns 0.
    ''' </summary>
    Private Function taxTableIndex(ByVal TaxCodeID As Integer) As Integer
        Dim indx As Integer
        For indx = 0 To dtRates.Rows.Count - 1
            If dtRates.Rows(indx)("TaxCodeID") = TaxCodeID Then Return indx
        Next
        If indx = dtRates.Rows.Count Then
            MsgBox("Invalid tax code")
            Return 0
        Else
            Return indx
        End If
    End Function
    ''' <summary>
    ''' Emails the last generated PDF from the company Sales address to the selected customer
    ''' address after checking that a PDF exists, both addresses are valid and a mail server is
    ''' configured.
    ''' </summary>
    Private Sub cmdEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEmailPDF.Click
        Dim Str As String
        Try
            ' "pdf filename" is the label's text until SaveAsPDF succeeds.
            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If fullPath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' adrFr and adrTo are the row indexes set by the last createAck, so the addresses
            ' match that PDF.
            If SharedFunctions.EMail.valid(dtBadr.Rows(adrFr).Item("eMail")) = False Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If SharedFunctions.EMail.valid(dtCadr.Rows(adrTo).Item("eMail")) = False Then
                MessageBox.Show("Customer email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The filename doubles as the message body text.
            eMailInvoice(dtBadr.Rows(adrFr).Item("eMail"), dtCadr.Rows(adrTo).Item("eMail"), "Sales Order Acknowledgement ", "file attachment " + lblPDFfilename.Text)
        Catch exErr As Exception
            Str = Me.Text & " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(Str, exErr.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Sends one message with the PDF at fullPath attached via the configured SMTP server, then
    ''' appends a line to the email log in the PDF folder.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        Dim msg As System.Net.Mail.MailMessage = Nothing
        Try
            msg = New System.Net.Mail.MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)
            Dim attachment As New System.Net.Mail.Attachment(fullPath)
            msg.Attachments.Add(attachment)

            ' Authenticates to the server with the current Windows user's credentials.
            Using smtp As New System.Net.Mail.SmtpClient(My.Settings.MailServer)

            smtp.UseDefaultCredentials = True
            smtp.Send(msg)
            End Using
            lblEmailStatus.Text = "Acknowledgement emailed"
            ' Appends to emailLog-SalesOrderAck.txt (created if absent) a line with time, file
            ' name, sender and recipient separated by two spaces.
            Dim objWriter As New System.IO.StreamWriter(filepath & "\emailLog-SalesOrderAck.txt", True)
            objWriter.WriteLine()
            objWriter.WriteLine("{0}  {1}  {2}  {3}", Now, lblPDFfilename.Text, MsgFrom, MsgTo)
            objWriter.Close()

        Catch ex As FormatException
            ' Only FormatException is handled here; SMTP, file or log failures propagate to
            ' cmdEmail_Click's handler.
            ErrorMsgWrite.WriteMsg(Me.Text & " - Unable to email", If(ex.InnerException IsNot Nothing, ex.InnerException.Message, "") & "  " & ex.Message, True)
        Finally
            ' Disposing the message also releases the attachment and its open file.
            If msg IsNot Nothing Then msg.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the last written PDF in whatever application the system associates with .pdf files.
    ''' </summary>
    Private Sub cmdOpenPDF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenPDF.Click
        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening", Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        Try
            ' by default will try to open with acrobat
            Dim myProcess As New Process()
            ' Starting a file path rather than an executable relies on the shell to pick the
            ' viewer.
            Dim myProcessStartInfo As New ProcessStartInfo(fullPath)
            myProcess.StartInfo = myProcessStartInfo
            myProcess.Start()
            myProcess.Dispose()
        Catch ex As Exception
            MessageBox.Show("Unable to open " & fullPath & ": " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Covers closing by the window's close box, which bypasses cmdOK.
    ''' </summary>
    Private Sub frmMasOEConfdlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes the time required, notes, PDF folder and auto-acknowledge flag under
    ''' HKCU\SOFTWARE\Beltevex, one subkey each (OE5, OE6, OE8, OE9), creating any subkey that is
    ''' missing.
    ''' </summary>
    Private Sub saveIndexes()
        Dim ack As Integer
        Try
            'save last used preferences as default
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE5", True)
            If key IsNot Nothing Then
                key.SetValue("TimeReq", txtTimeRequired.Text)
                key.Close()
            Else
                Dim regBeltevex As RegistryKey
                Dim regSubKey As RegistryKey
                'If the RegistrySubKey doesn't exist -> (True)    
                Dim regKey As RegistryKey
                ' CreateSubKey opens the key if it already exists, so only the missing levels are
                ' created.
                regKey = Registry.CurrentUser.OpenSubKey("Software", True)
                regBeltevex = regKey.CreateSubKey("Beltevex")
                regSubKey = regBeltevex.CreateSubKey("OE5")
                regSubKey.SetValue("TimeReq", txtTimeRequired.Text)
                regSubKey.Close()
                regBeltevex.Close()
                regKey.Close()
            End If
        Catch exErr As Exception
        End Try

        Try
            'save last used preferences as default
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE6", True)
            If key IsNot Nothing Then
                key.SetValue("Notes", txtNotes.Text)
                key.Close()
            Else
                Dim regBeltevex As RegistryKey
                Dim regSubKey As RegistryKey
                'If the RegistrySubKey doesn't exist -> (True)    
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("Software", True)
                regBeltevex = regKey.CreateSubKey("Beltevex")
                regSubKey = regBeltevex.CreateSubKey("OE6")
                regSubKey.SetValue("Notes", txtNotes.Text)
                regSubKey.Close()
                regBeltevex.Close()
                regKey.Close()
            End If
        Catch exErr As Exception
        End Try

        Try
            'save last used preferences as default
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE8", True)
            If key IsNot Nothing Then
                key.SetValue("filepath", filepath)
                key.Close()
            Else
                Dim regBeltevex As RegistryKey
                Dim regSubKey As RegistryKey
                'If the RegistrySubKey doesn't exist -> (True)    
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("Software", True)
                regBeltevex = regKey.CreateSubKey("Beltevex")
                regSubKey = regBeltevex.CreateSubKey("OE8")
                regSubKey.SetValue("filepath", filepath)
                regSubKey.Close()
                regBeltevex.Close()
                regKey.Close()
            End If
        Catch exErr As Exception
            ' Unlike the first two blocks, a failure here skips the remaining writes and leaves
            ' the dialog result unchanged.
            Exit Sub
        End Try
        ' Stored as 0/1 so Load can read it back into the checkbox.
        If chkAck.Checked = False Then
            ack = 0
        Else
            ack = 1
        End If
        Try
            'save last used preferences as default
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OE9", True)
            If key IsNot Nothing Then
                key.SetValue("ack", ack)
                key.Close()
            Else
                Dim regBeltevex As RegistryKey
                Dim regSubKey As RegistryKey
                'If the RegistrySubKey doesn't exist -> (True)    
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("Software", True)
                regBeltevex = regKey.CreateSubKey("Beltevex")
                regSubKey = regBeltevex.CreateSubKey("OE9")
                regSubKey.SetValue("ack", ack)
                regSubKey.Close()
                regBeltevex.Close()
                regKey.Close()
            End If
        Catch exErr As Exception
            Exit Sub
        End Try

        ' Reached only when all writes succeed; this result is what closes the dialog after cmdOK.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
End Class
