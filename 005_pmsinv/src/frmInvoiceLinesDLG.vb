' Shows the lines of one sales ("SL") or purchase ("PL") invoice in a grid, lets the user print
' them, and offers saving them as text or copying them to the clipboard or Excel. The lines come
' from a .NET Remoting object. The caller fills the public fields (invoice number, ledger,
' account, amounts, date) before the form is shown. Load then picks the decimal format, fetches
' the DataSet, and builds the grid's column styles and caption. Printing uses a PrintDocument
' whose PrintPage handler runs once per page; each handler shares the row cursor lp and page
' counter pc, which the print starters reset before every job. The Ledger string chooses both the
' grid layout and which page handler prints.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Globalization
''' <summary>
''' All input arrives through public fields that Load reads straight away, so the caller must assign
''' them before Show or ShowDialog; nothing here checks them.
''' </summary>
Public Class frmInvoiceLinesDLG     'to invoice pending  and to invoice completed (invoices lines)
    Inherits System.Windows.Forms.Form
    Public InvoiceNo As String
    ''' <summary>
    ''' Only "SL" and "PL" are acted on; any other value leaves the grid empty and makes the print
    ''' button do nothing.
    ''' </summary>
    Public Ledger As String
    Public AccountID As Integer
    Public AccountName As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + _
        ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' shipping, tax, netValue and Remaining are only displayed; the caption adds netValue +
    ''' shipping + tax to form the Total and shows Remaining as given.
    ''' </summary>
    Public shipping As Decimal
    Public tax As Decimal
    Public Remaining As Decimal
    Public netValue As Decimal
    ''' <summary>
    ''' Printed in the page header through ToShortDateString, so it follows the current culture.
    ''' </summary>
    Public InvoiceDate As Date
    Private CurrencySymbol As String
    Private CurrencyID As Integer
    ''' <summary>
    ''' Holds the server's copy; table 0 is the invoice lines and table 1 must have at least one row
    ''' carrying CurrencySymbol. The print handlers read from here, not from the grid.
    ''' </summary>
    Private ds As New DataSet
    Private lf As Integer           'landscape format
    ''' <summary>
    ''' Index of the next row of table 0 to print; it survives between PrintPage calls so each page
    ''' resumes where the previous one stopped.
    ''' </summary>
    Private lp As Integer           'processing lines to print on printer
    ''' <summary>
    ''' Pages printed so far in the current job; drawn in each page footer.
    ''' </summary>
    Private pc As Integer           'page count on print
    Private m_UserS As String
    Private m_UserID As String
    ''' <summary>
    ''' Custom numeric format used for prices, discounts and line totals in the grid and on paper;
    ''' setDecimalPoints may replace it before any column is built.
    ''' </summary>
    Private roundDec As String = "####.00"

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    ''' <summary>
    ''' Passed as the last argument of the server call in loadOrderLines, so it has to be set before
    ''' the form loads.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Closing here also fires the Closed handler, which sets the same result again.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmInvoiceLinesDLG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Forces OK as the dialog result whether the form was closed with the button or the
        ' window's close box, so the caller cannot tell the two apart.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub frmInvoiceLinesDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres on the primary screen. For example, a screen 1920 wide and a form 800 wide gives
        ' Left = (1920 - 800) / 2 = 560.
        Me.Left = (Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        ' Must run before loadOrderLines because each column style copies roundDec into its Format
        ' when it is created.
        setDecimalPoints()
        lf = 1
        loadOrderLines()
        tooltips()
    End Sub

    ''' <summary>
    ''' Maps the DecimalsRound setting to a format with 2, 4 or 5 decimals; any other value keeps
    ''' the current pattern. With 4, the value 3.5 shows as "3.5000". Because the integer part is
    ''' all "#", the value 0.25 shows as ".25" with no leading zero.
    ''' </summary>
    Private Sub setDecimalPoints()
        If My.Settings.DecimalsRound = 2 Then
            roundDec = "####.00"
        ElseIf My.Settings.DecimalsRound = 4 Then
            roundDec = "####.0000"
        ElseIf My.Settings.DecimalsRound = 5 Then
            roundDec = "####.00000"
        End If
    End Sub

    Private Sub tooltips()
        Dim toolTip1 As New ToolTip()
        ' Create the ToolTip and associate with the Form container.
        ' The ToolTip textual display is set after the form is initialized
        toolTip1.ShowAlways = True
        ' AutoPopDelay and InitialDelay are in milliseconds: the tip appears after half a second
        ' and stays for five seconds.
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(Me.cmdOK, "OK")
        toolTip1.SetToolTip(Me.cmdPrintDetails, "Print")
    End Sub

    ''' <summary>
    ''' Fetches the invoice lines and binds table 0 to the grid. For SL it also builds a fixed
    ''' column layout. In both ledgers the caption shows the line count and the money totals in the
    ''' invoice currency.
    ''' </summary>
    Private Sub loadOrderLines()
        Try
            ' Activator.GetObject only builds a proxy for the remote object at locationURI; the
            ' server is first contacted by the InvoiceLines call below.
            Dim objPP As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            ' Copy gives the form its own DataSet, detached from whatever the call returned; the
            ' user id sent comes from My.Settings.
            ds = objPP.InvoiceLines(InvoiceNo, AccountID, Ledger, My.Settings.UserID, m_UserS).Copy
            Dim col As DataGridTextBoxColumn
            Dim colQty As DataGridTextBoxColumn
            Dim colAcc As DataGridTextBoxColumn
            Dim colItem As DataGridTextBoxColumn
            Dim colContract As DataGridTextBoxColumn
            Dim colCustRef As DataGridTextBoxColumn
            Dim colWork As DataGridTextBoxColumn
            Dim colShipRef As DataGridTextBoxColumn
            Dim colUnitPrice As DataGridTextBoxColumn
            Dim colDiscount As DataGridTextBoxColumn
            Dim colLineTotal As DataGridTextBoxColumn
            Dim ts1 As DataGridTableStyle
            If Ledger = "SL" Then
                ' A hidden column is left out of the DataGrid, and both print handlers skip
                ' columns mapped as Hidden, so TaxCodeID never reaches the screen or the page.
                ds.Tables(0).Columns("TaxCodeID").ColumnMapping = MappingType.Hidden
                dgOrderLinesReceived.DataSource = ds.Tables(0)
                ' The style set is added only once; a later reload keeps the first style set
                ' instead of stacking a second one.
                If dgOrderLinesReceived.TableStyles.Count = 0 Then
                    ' Create table style 
                    ts1 = New DataGridTableStyle()
                    ' Set the MappingName to the one of the tables in DataSet.
                    ts1.MappingName = ds.Tables(0).TableName.ToString
                    ' Create textbox column style for shipped date
                    col = New DataGridTextBoxColumn()
                    col.MappingName = "DateShipped"
                    col.HeaderText = "Shipped On"
                    ' Dates are shown with the current culture's short date pattern.
                    col.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                    col.Width = 70
                    ts1.GridColumnStyles.Add(col)
                    ' Create shipping Ref
                    colShipRef = New DataGridTextBoxColumn()
                    colShipRef.MappingName = "ShippingRefNo"
                    colShipRef.HeaderText = "Shipping Ref"
                    colShipRef.Width = 85
                    ts1.GridColumnStyles.Add(colShipRef)
                    'create work order column
                    colWork = New DataGridTextBoxColumn()
                    colWork.MappingName = "WorkOrderID"
                    colWork.HeaderText = "WorkOrderID"
                    colWork.Width = 75
                    ts1.GridColumnStyles.Add(colWork)
                    ' Create textbox column style for part ref
                    colItem = New DataGridTextBoxColumn()
                    colItem.MappingName = "ItemNumber"
                    colItem.HeaderText = "ItemNumber"
                    colItem.Width = 95
                    ts1.GridColumnStyles.Add(colItem)
                    ' Create textbox column style for part description
                    col = New DataGridTextBoxColumn()
                    col.MappingName = "ItemDescription"
                    col.HeaderText = "Description"
                    col.Width = 115
                    ts1.GridColumnStyles.Add(col)
                    ' Create textbox column style for contract no
                    colContract = New DataGridTextBoxColumn()
                    colContract.MappingName = "ContractNo"
                    colContract.HeaderText = "ContractNo"
                    colContract.Width = 80
                    ts1.GridColumnStyles.Add(colContract)
                    ' Create textbox column style for customer ref
                    colCustRef = New DataGridTextBoxColumn()
                    colCustRef.MappingName = "CustOrderRef"
                    colCustRef.HeaderText = "Cust Ref"
                    colCustRef.Width = 85
                    ts1.GridColumnStyles.Add(colCustRef)
                    ' Create textbox column style for quantity
                    colQty = New DataGridTextBoxColumn()
                    colQty.MappingName = "OrderQty"
                    colQty.HeaderText = "Qty"
                    colQty.Width = 70
                    ts1.GridColumnStyles.Add(colQty)
                    ' Create textbox column style for unit price
                    colUnitPrice = New DataGridTextBoxColumn()
                    colUnitPrice.MappingName = "UnitPrice"
                    colUnitPrice.HeaderText = "UnitPrice"
                    ' Unit price, discount and line total all use roundDec, so their decimals
                    ' follow the DecimalsRound setting.
                    colUnitPrice.Format = roundDec
                    colUnitPrice.Width = 75
                    ts1.GridColumnStyles.Add(colUnitPrice)
                    ' Create textbox column style for discount
                    colDiscount = New DataGridTextBoxColumn()
                    colDiscount.MappingName = "ItemDiscount"
                    colDiscount.HeaderText = "Discount (%)"
                    colDiscount.Format = roundDec
                    colDiscount.Width = 80
                    ts1.GridColumnStyles.Add(colDiscount)
                    'Create line total
                    colLineTotal = New DataGridTextBoxColumn()
                    colLineTotal.MappingName = "LineTotal"
                    colLineTotal.HeaderText = "LineTotal"
                    colLineTotal.Format = roundDec
                    colLineTotal.Width = 80
                    ts1.GridColumnStyles.Add(colLineTotal)

                    ' Set other properties.
                    ts1.AlternatingBackColor = Color.LightBlue
                    ts1.SelectionBackColor = Color.Blue
                    ts1.SelectionForeColor = Color.White
                    Me.dgOrderLinesReceived.TableStyles.Add(ts1)
                End If

                ' Read from the first row of table 1; if that table or row is missing, the
                ' exception goes to the Catch below and the caption is not set.
                Dim CurrencySymbol As String = ds.Tables(1).Rows(0).Item("CurrencySymbol")
                ' The amounts use "N2", which always shows two decimals with group separators
                ' whatever roundDec holds. With net 100, shipping 5 and tax 21, Total reads
                ' 126.00.
                Me.dgOrderLinesReceived.CaptionText _
                    = "Order Lines: " + ds.Tables(0).Rows.Count.ToString + _
                    "   Net Value: " + CurrencySymbol + " " + netValue.ToString("N2") + _
                    "   Shipping: " + CurrencySymbol + " " + shipping.ToString("N2") + _
                    "   Tax: " + CurrencySymbol + " " + tax.ToString("N2") + _
                    "   Total: " + CurrencySymbol + " " + (netValue + shipping + tax).ToString("N2") + _
                    "   Remaining: " + CurrencySymbol + " " + Remaining.ToString("N2")


            ElseIf Ledger = "PL" Then
                ' The purchase ledger gets no table style, so the DataGrid generates one column
                ' per visible column of table 0 with default headers and formats.
                Dim CurrencySymbol As String = ds.Tables(1).Rows(0).Item("CurrencySymbol")
                dgOrderLinesReceived.DataSource = ds.Tables(0)
                Me.dgOrderLinesReceived.CaptionText _
                    = "Order Lines: " + ds.Tables(0).Rows.Count.ToString + _
                    "   Net Value: " + CurrencySymbol + " " + netValue.ToString("N2") + _
                    "   Shipping: " + CurrencySymbol + " " + shipping.ToString("N2") + _
                    "   Tax: " + CurrencySymbol + " " + tax.ToString("N2") + _
                    "   Total: " + CurrencySymbol + " " + (netValue + shipping + tax).ToString("N2") + _
                    "   Remaining: " + CurrencySymbol + " " + Remaining.ToString("N2")

            End If
        Catch ex As Exception
            ' Any failure, from the remote call or from a missing table or column, is reported
            ' through ErrorMsgWrite, and the grid keeps whatever it had before.
            Dim strError As String = Me.Text + " ,  Error - unable to load Invoice details.  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

#Region " printing"
    ''' <summary>
    ''' Saving goes through SaveAsFile, as it does for MenuItem1_Click.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveAsFile()
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveAsFile()
    End Sub
    ''' <summary>
    ''' Writes the grid's bound DataTable to a text file the user picks; a cancelled dialog writes
    ''' nothing.
    ''' </summary>
    Private Sub SaveAsFile()
        'save datatable to file
        Dim sd As New pmsPrintFunctions.SaveDataTable
        Try
            With SaveFileDialog1
                .Title = "Select format"
                .Filter = "txt Files (*.txt)|*.txt"
                .OverwritePrompt = True
                ' The window title is offered as the default file name.
                .FileName = Me.Text
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' DataSource is the DataTable bound in loadOrderLines, so the export comes
                    ' from the data rather than from the grid's visible styling.
                    sd.DataTableSave(dgOrderLinesReceived.DataSource, .FileName)
                End If
            End With
        Catch ex As Exception
            Dim strError As String = Me.Text + " ,  Error - unable to save file."
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub cmdPrintDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintDetails.Click
        ' Checks for an installed printer before any print dialog appears, so the user gets a
        ' message instead of an empty printer list.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
        Else
            ' The ledger chooses the page layout; a ledger other than SL or PL prints nothing.
            If Ledger = "SL" Then
                InvoicePrintSL()
            ElseIf Ledger = "PL" Then
                InvoicePrintPL()
            End If
        End If
    End Sub

    Private Sub InvoicePrintSL()
        ' An empty or missing result set starts no print job at all.
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Dim pd As New PrintDocument()
        ' A new PrintDocument with its own handler is built for every job, so handlers never pile
        ' up on one document.
        AddHandler pd.PrintPage, AddressOf InvoiceSL_PrintPage
        ' Landscape is set on both the printer's defaults and the document's defaults so the pages
        ' come out landscape even if one of them is used.
        pd.PrinterSettings.DefaultPageSettings.Landscape = True
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = "Invoice Details"
        Dim pdi As New PrintDialog()
        pdi.AllowSomePages = True
        pdi.Document = pd

        Dim result As DialogResult = pdi.ShowDialog()

        If result = DialogResult.OK Then
            ' lp and pc must be reset before Print, because the page handler resumes from lp.
            ' Without the reset, a second print would start with lp equal to the row count and
            ' produce a single page holding only the headers, the totals and the footer.
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Each call draws the header, the column titles, as many rows as fit starting at lp, then the
    ''' totals caption and the footer. It sets HasMorePages from what is left, and the PrintDocument
    ''' keeps calling it until that is False.
    ''' </summary>
    Private Sub InvoiceSL_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' The fonts are created per page and released in Finally, even when drawing fails.
        Dim fntD As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim fntC As New Font("Arial", 10)
        Dim fntCS As New Font("Arial", 7)
        Try
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            ' fntH, the line height of the 7-point font, is the vertical unit for the body; every
            ' data row uses two of them.
            Dim fntH = fntCS.GetHeight(e.Graphics)
            Dim fntHC = fntC.GetHeight(e.Graphics)

            ' The header stacks the company name from settings, the customer account name, then
            ' invoice number and date, and finishes with a rule across the full margin width.
            topMargin = topMargin + fntHC
            e.Graphics.DrawString(My.Settings.AccountName, fntD, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + fntHC
            topMargin = topMargin + fntHC
            e.Graphics.DrawString("Customer Account : " + AccountName, fntC, Brushes.Black, leftMargin, topMargin)
            Dim titleWidthMiddle = CSng(((e.MarginBounds.Right - e.MarginBounds.Left) / 2) + 100)
            topMargin = topMargin + fntH
            topMargin = topMargin + fntH
            e.Graphics.DrawString("Invoice No: " & InvoiceNo & "                      Invoice Date: " & InvoiceDate.ToShortDateString, fntCS, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + fntHC
            Dim drawPoint As New Point(e.MarginBounds.Left, CInt(topMargin))
            Dim drawPoint2 As New Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, drawPoint, drawPoint2)

            topMargin = topMargin + fntH
            Dim colwidth As Integer
            Dim cols As Integer
            ' colwidth starts as the printable width and becomes one tenth of it. A 1000-unit
            ' margin gives 100, and each column's step below is this base plus or minus a fixed
            ' offset.
            colwidth = e.MarginBounds.Right - e.MarginBounds.Left
            For Each col As DataColumn In ds.Tables(0).Columns
                If col.ColumnMapping <> MappingType.Hidden Then
                    cols = cols + 1
                End If
            Next
            colwidth = colwidth / 10
            ' Only the listed column names are printed; any other visible column, such as
            ' DateShipped, is skipped without moving x. The x step for each name must match the
            ' one in the row loop so values sit under their headings.
            For Each col As DataColumn In ds.Tables(0).Columns
                If col.ColumnMapping <> MappingType.Hidden Then
                    If col.ColumnName.ToString = "ShippingRefNo" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        ' With colwidth 100 the steps are ShippingRefNo 90, WorkOrderID 100,
                        ' ItemNumber 110, ItemDescription 150, ContractNo 100, CustOrderRef 110,
                        ' OrderQty 60, UnitPrice 80, ItemDiscount 60, TaxCode 60 and LineTotal
                        ' 100.
                        leftMargin = leftMargin + (colwidth - 10)
                    ElseIf col.ColumnName.ToString = "WorkOrderID" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    ElseIf col.ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth + 10
                    ElseIf col.ColumnName.ToString = "ItemDescription" Then
                        e.Graphics.DrawString("Description", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth + 50
                    ElseIf col.ColumnName.ToString = "ContractNo" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    ElseIf col.ColumnName.ToString = "CustOrderRef" Then
                        e.Graphics.DrawString("Customer Ref", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth + 10
                    ElseIf col.ColumnName.ToString = "OrderQty" Then
                        e.Graphics.DrawString("Qty", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth - 40
                    ElseIf col.ColumnName.ToString = "UnitPrice" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth - 20
                    ElseIf col.ColumnName.ToString = "ItemDiscount" Then
                        e.Graphics.DrawString("Disc %", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth - 40
                    ElseIf col.ColumnName.ToString = "TaxCode" Then
                        e.Graphics.DrawString("TaxCode", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth - 40
                    ElseIf col.ColumnName.ToString = "LineTotal" Then
                        e.Graphics.DrawString("LineTotal", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    End If
                End If
            Next

            topMargin = topMargin + fntH
            topMargin = topMargin + fntH

            leftMargin = e.MarginBounds.Left

            ' Rows that fit between here and 40 units above the bottom margin, each two small-font
            ' lines tall. For Bottom 750, topMargin 200 and fntH 11, the result is (750 - 40 -
            ' 200) / 22 = 23.18, rounded to 23 rows.
            Dim numlines As Integer = ((e.MarginBounds.Bottom - 40 - topMargin) / (fntH + fntH))
            Dim n As Integer = 0
            ' tabNo and tabAcc remember the previous row's shipping ref and customer ref. They are
            ' local, so they restart empty on each page, and the first row of a page always prints
            ' its values in full.
            Dim tabNo As String = ""
            Dim tabAcc As String = ""

            While n < numlines
                ' Stops as soon as every row has been printed, even if the page has room left.
                If lp = ds.Tables(0).Rows.Count Then Exit While

                For j = 0 To ds.Tables(0).Columns.Count - 1
                    If ds.Tables(0).Columns(j).ColumnMapping <> MappingType.Hidden Then
                        If ds.Tables(0).Columns(j).ColumnName.ToString = "ShippingRefNo" Then
                            ' When the shipping ref repeats the row above, a ditto mark ('') is
                            ' printed instead of the value; the x step is the same either way.
                            If tabNo <> ds.Tables(0).Rows(lp).Item(j) Then
                                e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                                leftMargin = leftMargin + (colwidth - 10)
                            Else
                                e.Graphics.DrawString("''", fntCS, Brushes.Black, leftMargin, topMargin)
                                leftMargin = leftMargin + (colwidth - 10)
                            End If
                            tabNo = ds.Tables(0).Rows(lp).Item(j)
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "WorkOrderID" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ItemNumber" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth + 10
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ItemDescription" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth + 50
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ContractNo" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "CustOrderRef" Then
                            ' A changed customer ref is printed in full, a repeated non-empty one
                            ' prints a ditto mark, and a repeated empty one prints nothing. In all
                            ' three cases x still moves by colwidth + 10.
                            If tabAcc <> ds.Tables(0).Rows(lp).Item(j) Then
                                e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            ElseIf ds.Tables(0).Rows(lp).Item(j) > "" Then
                                e.Graphics.DrawString("''", fntCS, Brushes.Black, leftMargin, topMargin)
                            End If
                            leftMargin = leftMargin + (colwidth + 10)
                            tabAcc = ds.Tables(0).Rows(lp).Item(j)
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "OrderQty" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth - 40
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "UnitPrice" Then
                            ' Price, discount and line total go through roundDec, so the page
                            ' matches the grid's decimals.
                            e.Graphics.DrawString(Format((ds.Tables(0).Rows(lp).Item(j)), roundDec), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth - 20
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ItemDiscount" Then
                            e.Graphics.DrawString(Format((ds.Tables(0).Rows(lp).Item(j)), roundDec), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth - 40
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "TaxCode" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth - 40
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "LineTotal" Then
                            e.Graphics.DrawString(Format((ds.Tables(0).Rows(lp).Item(j)), roundDec), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        End If
                    End If
                Next
                ' Each row moves down two small-font lines and returns x to the left margin. lp
                ' advances here, so a row is never printed twice across pages.
                topMargin = topMargin + fntH
                topMargin = topMargin + fntH
                leftMargin = e.MarginBounds.Left
                n += 1
                lp = lp + 1
            End While
            ' More pages are requested only while rows remain. This depends on lp having been
            ' reset to 0 before the job started.
            If lp < ds.Tables(0).Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The closing rule and the grid caption with the totals are printed on every page,
            ' right after that page's last row.
            Dim drawPoint3 As New Point(e.MarginBounds.Left, CInt(topMargin))
            Dim drawPoint4 As New Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, drawPoint3, drawPoint4)
            topMargin = topMargin + fntH
            e.Graphics.DrawString(dgOrderLinesReceived.CaptionText, fntCS, Brushes.Black, leftMargin, topMargin)

            ' The footer rule sits 10 units above the bottom margin, and the texts below it are
            ' drawn at the margin edge itself.
            Dim pntF As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 10)
            Dim pntF1 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 10)
            e.Graphics.DrawLine(Pens.Black, pntF, pntF1)
            ' pc is raised before drawing, so the first page shows "Page: 1".
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fntCS,
                                               Brushes.Black, (e.MarginBounds.Right - 50),
                                               CSng(e.MarginBounds.Bottom))
            ' The footer carries the account id, the current date and time, and the user name from
            ' settings.
            e.Graphics.DrawString(AccountID.ToString + "     Date Printed: " & Now + "  Printed by: " + My.Settings.UserName,
                                  fntCS, Brushes.Black, CSng(e.MarginBounds.Left),
                                  CSng(e.MarginBounds.Bottom))
        Catch ex As Exception
            ' Leaving here keeps HasMorePages at its default False, so one failed page ends the
            ' whole job after the error is reported.
            Dim strError As String = Me.Text + " , Error  - unable to print invoice details  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Exit Sub
        Finally
            fntD.Dispose()
            fntC.Dispose()
            fntCS.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as InvoicePrintSL: skip if there are no rows, landscape PrintDocument, print
    ''' dialog, then reset lp and pc before printing with the purchase ledger page handler.
    ''' </summary>
    Private Sub InvoicePrintPL()
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Dim pd As New PrintDocument()
        AddHandler pd.PrintPage, AddressOf InvoicePL_PrintPage
        pd.PrinterSettings.DefaultPageSettings.Landscape = True
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = "Invoice Details"
        Dim pdi As New PrintDialog()
        pdi.AllowSomePages = True
        pdi.Document = pd

        Dim result As DialogResult = pdi.ShowDialog()

        If result = DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Same page structure as the sales handler. It differs in using an eighth of the width as the
    ''' base column width, a different set of printed columns, and ditto marks on the delivery note
    ''' instead of the shipping and customer refs.
    ''' </summary>
    Private Sub InvoicePL_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim fntD As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim fntC As New Font("Arial", 10)
        Dim fntCS As New Font("Arial", 7)
        Try
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            Dim fntH = fntCS.GetHeight(e.Graphics)
            Dim fntHC = fntC.GetHeight(e.Graphics)

            topMargin = topMargin + fntHC
            e.Graphics.DrawString(My.Settings.AccountName, fntD, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + fntHC
            topMargin = topMargin + fntHC
            e.Graphics.DrawString("Supplier Account : " + AccountName, fntC, Brushes.Black, leftMargin, topMargin)
            Dim titleWidthMiddle = CSng(((e.MarginBounds.Right - e.MarginBounds.Left) / 2) + 100)
            topMargin = topMargin + fntH
            topMargin = topMargin + fntH
            e.Graphics.DrawString("Invoice No: " & InvoiceNo & "                      Invoice Date: " & InvoiceDate.ToShortDateString, fntCS, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + fntHC
            Dim drawPoint As New Point(e.MarginBounds.Left, CInt(topMargin))
            Dim drawPoint2 As New Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, drawPoint, drawPoint2)

            topMargin = topMargin + fntH
            Dim colwidth As Integer
            Dim cols As Integer
            colwidth = e.MarginBounds.Right - e.MarginBounds.Left
            For Each col As DataColumn In ds.Tables(0).Columns
                If col.ColumnMapping <> MappingType.Hidden Then
                    cols = cols + 1
                End If
            Next
            ' A 1000-unit margin gives a base of 125. The steps are then PurchaseOrder 125,
            ' ItemNumber 125, ItemDescription 150, ContractNo 140, OrderQtyReceived 75, UnitPrice
            ' 125, LineTotal 125 and DeliveryNote 125.
            colwidth = colwidth / 8

            ' As in the sales handler, unnamed visible columns are skipped, and the steps here
            ' must stay equal to those in the row loop below.
            For Each col As DataColumn In ds.Tables(0).Columns
                If col.ColumnMapping <> MappingType.Hidden Then
                    If col.ColumnName.ToString = "PurchaseOrder" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    ElseIf col.ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    ElseIf col.ColumnName.ToString = "ItemDescription" Then
                        e.Graphics.DrawString("Description", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth + 25
                    ElseIf col.ColumnName.ToString = "ContractNo" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth + 15
                    ElseIf col.ColumnName.ToString = "OrderQtyReceived" Then
                        e.Graphics.DrawString("Qty", fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth - 50
                    ElseIf col.ColumnName.ToString = "UnitPrice" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    ElseIf col.ColumnName.ToString = "LineTotal" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    ElseIf col.ColumnName.ToString = "DeliveryNote" Then
                        e.Graphics.DrawString(col.ColumnName.ToString, fntCS, Brushes.Black, leftMargin, topMargin)
                        leftMargin = leftMargin + colwidth
                    End If
                End If
            Next

            topMargin = topMargin + fntH
            topMargin = topMargin + fntH

            leftMargin = e.MarginBounds.Left

            ' The same capacity rule as the sales layout: two small-font lines per row, stopping
            ' 40 units above the bottom margin.
            Dim numlines As Integer = ((e.MarginBounds.Bottom - 40 - topMargin) / (fntH + fntH))
            Dim n As Integer = 0
            ' Holds the previous row's delivery note for ditto marks; it starts empty on each
            ' page.
            Dim tabNo As String = ""
            n = 0

            While n < numlines
                If lp = ds.Tables(0).Rows.Count Then Exit While
                For j = 0 To ds.Tables(0).Columns.Count - 1
                    If ds.Tables(0).Columns(j).ColumnMapping <> MappingType.Hidden Then
                        If ds.Tables(0).Columns(j).ColumnName.ToString = "PurchaseOrder" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ItemNumber" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ItemDescription" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth + 25
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "ContractNo" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth + 15
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "OrderQtyReceived" Then
                            e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth - 50
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "UnitPrice" Then
                            e.Graphics.DrawString(Format((ds.Tables(0).Rows(lp).Item(j)), roundDec), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "LineTotal" Then
                            e.Graphics.DrawString(Format((ds.Tables(0).Rows(lp).Item(j)), roundDec), fntCS, Brushes.Black, leftMargin, topMargin)
                            leftMargin = leftMargin + colwidth
                        ElseIf ds.Tables(0).Columns(j).ColumnName.ToString = "DeliveryNote" Then
                            ' A delivery note equal to the row above prints a ditto mark; the x
                            ' step is identical in both branches.
                            If tabNo <> ds.Tables(0).Rows(lp).Item(j) Then
                                e.Graphics.DrawString(ds.Tables(0).Rows(lp).Item(j), fntCS, Brushes.Black, leftMargin, topMargin)
                                leftMargin = leftMargin + colwidth
                            Else
                                e.Graphics.DrawString("''", fntCS, Brushes.Black, leftMargin, topMargin)
                                leftMargin = leftMargin + colwidth
                            End If
                            tabNo = ds.Tables(0).Rows(lp).Item(j)
                        End If
                    End If
                Next
                topMargin = topMargin + fntH
                topMargin = topMargin + fntH
                leftMargin = e.MarginBounds.Left
                n += 1
                lp = lp + 1
            End While
            ' Another page is requested while lp has not reached the row count.
            If lp < ds.Tables(0).Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim drawPoint3 As New Point(e.MarginBounds.Left, CInt(topMargin))
            Dim drawPoint4 As New Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(Pens.Black, drawPoint3, drawPoint4)
            topMargin = topMargin + fntH
            ' The totals caption from the grid is repeated under each page's rows.
            e.Graphics.DrawString(dgOrderLinesReceived.CaptionText, fntCS, Brushes.Black, leftMargin, topMargin)

            Dim pntF As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 10)
            Dim pntF1 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 10)
            e.Graphics.DrawLine(Pens.Black, pntF, pntF1)

            ' Counted before drawing, so numbering starts at 1 for each job because pc is reset in
            ' InvoicePrintPL.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fntCS,
                                               Brushes.Black, (e.MarginBounds.Right - 50),
                                               CSng(e.MarginBounds.Bottom))
            e.Graphics.DrawString(AccountID.ToString + "    Date Printed: " & Now + "  Printed by: " + My.Settings.UserName,
                                  fntCS, Brushes.Black, CSng(e.MarginBounds.Left),
                                  CSng(e.MarginBounds.Bottom))
        Catch ex As Exception
            ' As in the sales handler, a drawing error ends the job, because HasMorePages stays
            ' False.
            Dim strError As String = Me.Text + " , Error  - unable to print invoice details  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Exit Sub
        Finally
            fntD.Dispose()
            fntC.Dispose()
            fntCS.Dispose()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Passing True to SetDataObject keeps the copied data on the clipboard after the application
    ''' exits.
    ''' </summary>
    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim copySaveDT As New pmsPrintFunctions.CopyToClipBoard
        Clipboard.SetDataObject(copySaveDT.CopyToClipBoard(dgOrderLinesReceived.DataSource), True)
    End Sub

    ''' <summary>
    ''' Hands the bound DataTable to the shared Excel helper together with an empty string as its
    ''' second argument.
    ''' </summary>
    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim copyToExcel As New pmsPrintFunctions.ExcelPrintData
        copyToExcel.CopyToExcel(dgOrderLinesReceived.DataSource, "")
    End Sub
End Class
