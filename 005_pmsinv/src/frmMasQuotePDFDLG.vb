' Builds a quotation PDF from a set of order lines, saves it to a folder the user chooses, records
' it in a remote document log, and can then open or email the file. The caller fills the public
' fields and the write-only properties before showing the form. The Save button takes one of two
' paths: QuotePDFstd then SaveASPDF for a known customer, with addresses from dtCadr and totals
' computed from the lines, or QuoteNew then SaveAsPDFN for a new customer, using the nc_ fields
' and totals the caller supplies. Both paths load the company Sales address into dtBadr and adrFr
' before drawing, and both set fullPath and lblPDFfilename, which the open and email buttons
' require. The output folder is read from the per-user registry on load and written back when the
' form closes.
Imports System
Imports System.Data
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing
Imports System.Net.Mail
Imports Siberix.Drawing
Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Elements
Imports Siberix.Drawing.Layout.Table
Imports Siberix.Drawing.Layout.Text
Imports Siberix.PDF
Imports SharedFunctions

Public Class frmMasQuotePDFDLG
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Quote lines to print. Rows are read by column name (ItemNumber, Description, OrderQty,
    ''' UnitPrice, ItemDiscount, UnitQty, UnitDescription, LeadTime), so a table passed through
    ''' dtOrderLines must carry these columns.
    ''' </summary>
    Private m_dtWorkOrderLines As New DataTable
    Private m_UserID As Integer
    Private m_UserS As String
    ''' <summary>
    ''' Only its second table (index 1) is read, as the ship-method list with ShipMethodID,
    ''' ShipMethod and StdCharge columns.
    ''' </summary>
    Public dsoeAttributesCache As New DataSet
    Public QuotationID As Integer
    ''' <summary>
    ''' Output folder for PDFs and for the email log. An empty value means no folder is set, and
    ''' generation stops with a message.
    ''' </summary>
    Private filePath As String = ""
    ''' <summary>
    ''' Customer addresses. Columns 1 to 9 are read by position for the printed block, and
    ''' AddressType and eMail are read by name. Combo item i is built from row i, so the selected
    ''' index doubles as the row index.
    ''' </summary>
    Public dtCadr As New DataTable
    Public AccountID As Integer
    ''' <summary>
    ''' discountTotal and netvalue are recomputed from the lines in QuotePDFstd. conversionRate
    ''' scales the ship method's StdCharge into the customer currency.
    ''' </summary>
    Public discountTotal, netvalue, conversionRate As Decimal
    Public CustomerName, CustomerCurrency As String
    ''' <summary>
    ''' Company addresses, reloaded before each generation. adrFr is the row index of its Sales
    ''' address, and cpurchasing is the row index of the chosen customer address in dtCadr.
    ''' </summary>
    Private dtBadr As New DataTable
    Private adrFr, cpurchasing As Integer
    ''' <summary>
    ''' True selects the new-customer path. That path prints the nc_ fields instead of dtCadr rows
    ''' and takes its totals from nc_tV, nc_shipCharge and nc_Discount rather than from the lines.
    ''' </summary>
    Public nc_CustQuote As Boolean = False
    Public nc_CustName As String
    Public nc_Discount As Decimal
    Public nc_Contact, nc_Tel, nc_Email, nc_AddLine1, nc_AddLine2, nc_AddLine3, nc_AddPostCode, nc_AddCountry As String
    ''' <summary>
    ''' nc_tV is printed as the total and includes shipping; Net is shown as nc_tV minus
    ''' nc_shipCharge.
    ''' </summary>
    Public nc_tV, nc_shipCharge, nc_discountpercentage As Decimal
    Public nc_ShipMethod As String
    Private dtLogo As New DataTable
    ''' <summary>
    ''' Full path of the last generated PDF. It stays empty until a generation has run, and the open
    ''' and email buttons check it.
    ''' </summary>
    Private fullPath As String = ""
    Public ShipMethod As String
    Public ShipCharge As Decimal
    Public ShipMethodID As Integer
    Dim toolTip1 As New ToolTip()
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"


    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the line table wholesale. Set it before the Save button is clicked, since both
    ''' generators and their empty checks read it.
    ''' </summary>
    Public WriteOnly Property dtOrderLines() As DataTable
        Set(value As DataTable)
            m_dtWorkOrderLines = value
        End Set
    End Property

    ''' <summary>
    ''' Passed as the last argument to the address and logo loaders.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Private Sub frmMasQuotePDFDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen: a 1920-wide screen and a 600-wide form give Left
        ' = 660.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Try
            Dim key As RegistryKey

            ' The key is opened read-only. A missing key leaves filePath empty, so the user must
            ' pick a folder before the first PDF can be saved.
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEQUO2", False)

            If Not key Is Nothing Then
                filePath = CType(key.GetValue("filepath", ""), String)
                key.Close()
            End If
            lblpdfFilepath.Text = "filepath: " + filePath
            toolTip1.SetToolTip(cmdFilePath, "set PDF Document Storage FilePath: " + filePath)

            txtQuotationDetails1.Text = My.Settings.QuotationText1
            ' The address combo is filled only while the location label is visible. Otherwise
            ' cmbLoc stays empty and QuotePDFstd leaves at its selection check.
            If lblSelectLoc.Visible Then
                locations()
            End If

            tooltips()

        Catch ex As Exception
            ' Any failure while reading settings falls back to an empty folder rather than
            ' stopping the form.
            filePath = ""
        End Try
    End Sub

    Private Sub tooltips()
        ' Tips show even when the form is inactive, appear after 500 ms and hide after 5 seconds.
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500

        toolTip1.SetToolTip(cmdClose, "OK")
        ' Set again here so the tip text shows the folder just read from the registry.
        toolTip1.SetToolTip(cmdFilePath, "set PDF Document Storage FilePath: " + filePath)
        toolTip1.SetToolTip(cmdOpenPDF, "PDF File Open")
        toolTip1.SetToolTip(cmdSaveAsQuotation, "Create PDF ")
        toolTip1.SetToolTip(cmdEmail, "PDF Email")
        toolTip1.SetToolTip(lblSelectLoc, "Select customer address to appear on quotation")
        toolTip1.SetToolTip(lblQuotationText1, "Edit standard quotation text")

    End Sub

    Private Sub locations()
        Try

            ' Each combo item joins the first six columns with spaces. Items are added in row
            ' order, so the combo index matches the dtCadr row index used later for drawing and
            ' email.
            For i As Integer = 0 To dtCadr.Rows.Count - 1
                cmbLoc.Items.Add(dtCadr.Rows(i).Item(0).ToString & " " &
                        dtCadr.Rows(i).Item(1).ToString & " " &
                        dtCadr.Rows(i).Item(2).ToString & " " &
                        dtCadr.Rows(i).Item(3).ToString & " " &
                        dtCadr.Rows(i).Item(4).ToString & " " &
            dtCadr.Rows(i).Item(5).ToString)
            Next

            ' Find needs the view sorted on the searched column. It returns a position in the
            ' sorted view, so the matching row is mapped back to its table index with IndexOf.
            Dim dwv As New DataView(dtCadr)
            dwv.Sort = "AddressType"
            ' This is a local variable; the class field adrFr is not changed here.
            Dim adrFr = dwv.Find("Purchasing")
            If adrFr >= 0 Then
                cmbLoc.SelectedIndex = dtCadr.Rows.IndexOf(dwv(adrFr).Row)
            End If
            ' With no Purchasing address, the first address is preselected. On an empty table this
            ' assignment throws, and the catch logs the error.
            If cmbLoc.SelectedIndex < 0 Then
                cmbLoc.SelectedIndex = 0
            End If
            ' Stored as the default; QuotePDFstd reads the combo again just before drawing.
            cpurchasing = cmbLoc.SelectedIndex

        Catch ex As Exception
            Dim strMsg As String = Me.Text + " , Error  - unable to load Addresses "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the largest LeadTime among the lines, never less than 1. Lead times 3, 7 and 2 give
    ''' 7, and an empty table or all-zero lead times give 1.
    ''' </summary>
    Private Function getLongestLeadTime() As Integer

        Dim ldt As Integer = 1
        For i As Integer = 0 To m_dtWorkOrderLines.Rows.Count - 1
            If m_dtWorkOrderLines.Rows(i).Item("LeadTime") > ldt Then
                ldt = m_dtWorkOrderLines.Rows(i).Item("LeadTime")
            End If
        Next
        Return ldt
    End Function

    Private Sub cmdSaveAsQuotation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAsQuotation.Click

        ' Chooses between the known-customer and the new-customer generator; the wait cursor shows
        ' while the PDF is built.
        If Not nc_CustQuote Then
            Cursor.Current = Cursors.WaitCursor
            QuotePDFstd()
        Else
            Cursor.Current = Cursors.WaitCursor
            QuoteNew()

        End If

    End Sub

    ''' <summary>
    ''' Validates input, resolves the ship method and the totals, loads the company Sales address,
    ''' then calls SaveASPDF. Each failed check returns before any file is written.
    ''' </summary>
    Private Sub QuotePDFstd()

        If cmbLoc.SelectedIndex < 0 Then
            Exit Sub
        End If

        If m_dtWorkOrderLines.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Keeps a modally shown form open after the click.
        Me.DialogResult = Windows.Forms.DialogResult.None
        Dim j As Integer
        ' The loop leaves j at the matching row, or at Rows.Count when no ship method matches; the
        ' next test relies on this.
        For j = 0 To dsoeAttributesCache.Tables(1).Rows.Count - 1
            If ShipMethodID = dsoeAttributesCache.Tables(1).Rows(j).Item("ShipMethodID") Then
                Exit For
            End If
        Next
        If j = dsoeAttributesCache.Tables(1).Rows.Count Then
            ' A missing ship method is reported, but generation goes on with " - " and a zero
            ' charge.
            MessageBox.Show("Ship method not found", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShipMethod = " - "
            ShipCharge = Decimal.Zero.ToString("N2")
        Else
            ShipMethod = dsoeAttributesCache.Tables(1).Rows(j).Item("ShipMethod")
            ' The ship charge is the method's standard charge in customer currency: StdCharge 10
            ' with conversionRate 1.2 gives 12.00.
            ShipCharge = CType(dsoeAttributesCache.Tables(1).Rows(j).Item("StdCharge") * conversionRate, Decimal).ToString("N2")
        End If

        If filePath = "" Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Assigning Nothing sets both Decimals to zero, so totals from an earlier click do not
        ' accumulate.
        netvalue = Nothing
        discountTotal = Nothing

        Dim dscrt As Decimal

        ' For each line: gross = UnitPrice × OrderQty, discount = ItemDiscount percent of gross,
        ' and net = gross − discount. UnitPrice 12.50, OrderQty 4 and ItemDiscount 10 give gross
        ' 50, discount 5 and net 45; 5 is added to discountTotal and 45 to netvalue.
        For i As Integer = 0 To m_dtWorkOrderLines.Rows.Count - 1

            dscrt = m_dtWorkOrderLines.Rows(i).Item("UnitPrice") * m_dtWorkOrderLines.Rows(i).Item("OrderQty")
            Dim dscr As Decimal = (m_dtWorkOrderLines.Rows(i).Item("ItemDiscount") * dscrt) / 100
            dscrt = dscrt - dscr
            discountTotal = dscr + discountTotal

            netvalue = dscrt + netvalue

        Next
        dtBadr.Clear()

        Dim objaddr As New Addresses
        ' Company addresses are reloaded on every click. This also discards the tel and fax
        ' prefixes that SaveASPDF writes into the Sales row.
        dtBadr = objaddr.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS)
        Dim dwvBad As New DataView(dtBadr)
        dwvBad.Sort = "AddressType"

        ' Find returns -1 when there is no Sales address. Otherwise the view position is converted
        ' to a table row index below, because SaveASPDF indexes dtBadr.Rows directly.
        adrFr = dwvBad.Find("Sales")

        If adrFr = -1 Then
            MessageBox.Show("Company sales address not defined")
            Exit Sub
        End If
        adrFr = dtBadr.Rows.IndexOf(dwvBad(adrFr).Row)

        ' Read from the combo again so that a selection changed after load is used.
        cpurchasing = cmbLoc.SelectedIndex

        If Not SaveASPDF() Then
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.None


    End Sub

    ''' <summary>
    ''' The chosen folder is saved per user under HKCU\Software\Beltevex\OEQUO2, creating the key if
    ''' needed. Load reads it back. Errors are ignored so the dialog always closes.
    ''' </summary>
    Private Sub frmMasQuotePDFDLG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            Dim keyTest As RegistryKey
            keyTest = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEQUO2", True)

            If Not keyTest Is Nothing Then
                keyTest.SetValue("filepath", filePath)
                keyTest.Close()
            Else
                Dim keyNew As RegistryKey
                Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key1 As RegistryKey = key.CreateSubKey("Beltevex")
                keyNew = key1.CreateSubKey("OEQUO2")
                keyNew.SetValue("filepath", filePath)
                keyNew.Close()
                key1.Close()
                key.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Draws the known-customer quotation in this order: a header box with company name, logo and
    ''' sales address; a customer name strip; the chosen customer address; the line table, split
    ''' across pages; totals and free text; then a footer on every page. It writes the file, logs it
    ''' remotely and returns True. Any exception before that is logged and returns False. It relies
    ''' on dtBadr, adrFr and cpurchasing being set by QuotePDFstd.
    ''' </summary>
    Private Function SaveASPDF() As Boolean

        'PDF Document
        Dim objBase As Bse
        Dim pdf As Document
        Dim page As Page
        Dim row As Siberix.Drawing.Layout.Table.Row
        Dim cell As Siberix.Drawing.Layout.Table.Cell
        Dim style As Style
        Dim saddressStyle As Style
        Dim rstyle As Style
        Dim dtlst As DataTable
        Dim filename, cust As String
        Dim ps As Boolean
        Dim firstPage As Boolean
        Dim discountFLG As Boolean
        Dim i As Integer
        Dim txt As Siberix.Drawing.Layout.Text.Text
        Dim xPos As Single
        Dim descrTbl As Siberix.Drawing.Layout.Table.Table
        Dim tstyles As Style
        Dim y As Integer
        Dim img As Drawing.Image
        Dim imgs() As Byte
        Dim mstream As MemoryStream
        Dim pageThird As Integer
        Dim t1, t2 As String


        Try
            ' The customer name is stripped and cleaned before it goes into the file name. The
            ' pattern is Quotation-<customer>-<QuotationID>, so saving the same quote again
            ' replaces the file.
            cust = safeFileName.clean(StripWhiteSpace.stripped(Me.CustomerName))
            filename = "Quotation-" + cust + "-" + QuotationID.ToString

            pdf = New Document
            pdf.Options.Compress = True
            pdf.Options.Encode = True
            pdf.Info.Title = "Quotation"
            pdf.Info.Author = My.Settings.AccountName
            pdf.Info.Creator = "PMS Inventory and Production Systems (www.pms-vendor.example)"

            style = New Style()
            style.Font = New Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold)
            style.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

            tstyles = New Style()
            tstyles.Font = New Drawing.Font("Arial", 10, Drawing.FontStyle.Regular)
            tstyles.Brush = New Drawing.SolidBrush(Drawing.Color.DarkBlue)

            saddressStyle = New Style()
            saddressStyle.Font = New Drawing.Font("Arial", 7)
            saddressStyle.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

            rstyle = New Style()
            rstyle.Font = New Drawing.Font("Arial", 7, Drawing.FontStyle.Regular)
            rstyle.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

            descrTbl = Nothing
            row = Nothing
            cell = Nothing
            txt = Nothing

            ' Coordinates are page units measured from the top-left. The header box spans x 20 to
            ' 590 and y 35 to 165.
            page = pdf.Pages.AddPage()
            page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Drawing.Pen(Drawing.Color.Black)
            page.Graphics.DrawRoundRect(20, 35, 570, 130, 5, 5)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Style = style
            txt.AddContent(My.Settings.AccountName + vbCr)

            dtlst = New DataTable
            objBase = New Bse

            ' Only the first row's Logo bytes are used; a null or missing logo skips the image.
            dtlst = objBase.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If dtlst.Rows.Count > 0 Then
                If Not IsDBNull(dtlst.Rows(0).Item("Logo")) Then
                    imgs = dtlst.Rows(0).Item("Logo")
                    mstream = New MemoryStream(imgs)
                    mstream.Position = 0
                    ' The image keeps reading from mstream, so both stay alive until the document
                    ' has been generated and are disposed only after that.
                    img = Drawing.Image.FromStream(mstream)
                    page.Graphics.DrawImage(img, 75, 400, 45, img.Width, img.Height)
                End If
            End If

            ' The company name above stays in the larger bold style; every line added from here
            ' uses the small address style.
            txt.Style = saddressStyle
            txt.AddContent(vbCr)

            ' Sales address columns by position: 1 and 2 on their own lines, 3 and 4 joined, and 5
            ' only when not empty. Then come phone (6), fax (8), email (7) and contact (9).
            txt.AddContent(dtBadr.Rows(adrFr).Item(1))
            txt.AddContent(vbCr)
            txt.AddContent(dtBadr.Rows(adrFr).Item(2))
            txt.AddContent(vbCr)
            txt.AddContent(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4))
            txt.AddContent(vbCr)
            If dtBadr.Rows(adrFr).Item(5) > "" Then
                txt.AddContent(dtBadr.Rows(adrFr).Item(5))
                txt.AddContent(vbCr)
            End If

            txt.AddContent(vbCr)
            ' Phone and fax are printed only when a phone number exists. The prefixes are written
            ' into the dtBadr row itself, not only into the printed text.
            If dtBadr.Rows(adrFr).Item(6) > "" Then
                If dtBadr.Rows(adrFr).Item(6) > "" Then
                    dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
                End If
                If dtBadr.Rows(adrFr).Item(8) > "" Then
                    dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
                End If

                txt.AddContent(dtBadr.Rows(adrFr).Item(6) + "   " + dtBadr.Rows(adrFr).Item(8))
                txt.AddContent(vbCr)


            End If

            If dtBadr.Rows(adrFr).Item(7) > "" Then
                txt.AddContent("email: " + dtBadr.Rows(adrFr).Item(7))
                txt.AddContent(vbCr)
            End If

            If dtBadr.Rows(adrFr).Item(9) > "" Then
                txt.AddContent("contact: " + dtBadr.Rows(adrFr).Item(9))
                txt.AddContent(vbCr)
            End If

            txt.AddContent(vbCr)
            txt.Alignment = TextAlignment.Left
            txt.AddContent("Quotation No: " + QuotationID.ToString + "                                    Date:  " + Now.ToShortDateString, tstyles)
            txt.AddContent(vbCr)

            ' Measure lays the text out at the given width, Left and Top then place it, and Draw
            ' renders it on the page.
            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 45
            txt.Draw(page.Graphics)

            ' Strip for the customer name, between y 165 and 195.
            page.Graphics.DrawRoundRect(20, 165, 570, 30, 5, 5)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Interval = 2
            txt.Style = saddressStyle
            txt.AddContent("Customer:   " + CustomerName, tstyles)
            txt.AddContent(vbCr)
            txt.Spacings.Bottom = 20
            txt.Alignment = TextAlignment.Left

            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 175
            txt.Draw(page.Graphics)


            ' Box for the selected customer address. The text is only 280 wide, so the right half
            ' of the box stays empty.
            page.Graphics.DrawRoundRect(20, 195, 570, 100, 5, 5)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Interval = 2
            txt.Style = saddressStyle

            ' Uses the same positional columns as the sales address, read from the dtCadr row
            ' picked in the combo. Unlike the sales block, tel and fax go into local strings, so
            ' dtCadr is left unchanged.
            txt.AddContent(dtCadr.Rows(cpurchasing).Item(1))
            txt.AddContent(vbCr)
            txt.AddContent(dtCadr.Rows(cpurchasing).Item(2))
            txt.AddContent(vbCr)
            txt.AddContent(dtCadr.Rows(cpurchasing).Item(3) + "  " + dtCadr.Rows(cpurchasing).Item(4))

            txt.AddContent(vbCr)
            If dtCadr.Rows(cpurchasing).Item(5) > "" Then
                txt.AddContent(dtCadr.Rows(cpurchasing).Item(5))
                txt.AddContent(vbCr)
            End If

            txt.AddContent(vbCr)
            t1 = ""
            t2 = ""

            If dtCadr.Rows(cpurchasing).Item(6) > "" Then
                t1 = "tel: " + dtCadr.Rows(cpurchasing).Item(6)
            End If
            If dtCadr.Rows(cpurchasing).Item(8) > "" Then
                t2 = "fax: " + dtCadr.Rows(cpurchasing).Item(8)
            End If

            txt.AddContent(t1 + "    " + t2)
            txt.AddContent(vbCr)

            If dtCadr.Rows(cpurchasing).Item(7) > "" Then
                txt.AddContent("email: " + dtCadr.Rows(cpurchasing).Item(7))
                txt.AddContent(vbCr)
            End If

            If dtCadr.Rows(cpurchasing).Item(9) > "" Then
                txt.AddContent("contact: " + dtCadr.Rows(cpurchasing).Item(9))
                txt.AddContent(vbCr)
            End If

            txt.Spacings.Bottom = 10
            txt.Alignment = TextAlignment.Left

            txt.Width = 280
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 205
            txt.Draw(page.Graphics)

            ' xPos is the lowest y a table may reach once a 90-unit bottom margin is added. ps
            ' marks that a new table with a header row is due.
            firstPage = True
            xPos = 700
            ps = True
            discountFLG = False
            ' The discount column appears only if at least one line has a discount above zero. The
            ' header and every data row test the same flag, so their cell counts match.
            For j As Integer = 0 To m_dtWorkOrderLines.Rows.Count - 1
                If m_dtWorkOrderLines.Rows(j).Item("ItemDiscount") > 0 Then
                    discountFLG = True
                    Exit For
                End If
            Next


            i = 0
            For i = 0 To m_dtWorkOrderLines.Rows.Count - 1

                ' Starts a table for the current page. The first page's table begins below the
                ' address box; tables on later pages begin near the top.
                If ps Then
                    descrTbl = New Siberix.Drawing.Layout.Table.Table()

                    descrTbl.Borders = New Borders(0.5F, Drawing.Color.Black, Drawing2D.DashStyle.Solid)
                    descrTbl.CellPaddings = New Paddings(5)
                    descrTbl.CellBorders = New Borders(0.5F, Drawing.Color.Black, Drawing2D.DashStyle.Solid)
                    descrTbl.Left = 20
                    If firstPage Then
                        descrTbl.Top = 297.5
                        firstPage = False
                    Else
                        descrTbl.Top = 45
                    End If

                    row = descrTbl.AddRow()

                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("ItemNumber")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 15
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Description")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 7
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Order Qty")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Unit Price")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    If discountFLG Then
                        cell = row.AddCell()
                        cell.WidthPercentage = 8
                        cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                        txt = cell.AddText()
                        txt.Style = saddressStyle
                        txt.AddContent("Discount (%)")
                        cell.VerticalAlignment = VerticalAlignment.Middle
                    End If

                    cell = row.AddCell()
                    cell.WidthPercentage = 5
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Unit Qty")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Unit Description")
                    cell.VerticalAlignment = VerticalAlignment.Middle


                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Line Total")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    ps = False
                End If
                ' One table row per order line. The Line Total cell shows the gross UnitPrice ×
                ' OrderQty, before the line's discount.
                row = descrTbl.AddRow()

                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("ItemNumber"))
                txt.Alignment = TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 15
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("Description"))
                txt.Alignment = TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 7
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(CStr(m_dtWorkOrderLines.Rows(i).Item("OrderQty")))
                txt.Alignment = TextAlignment.Center

                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(CType(m_dtWorkOrderLines.Rows(i).Item("UnitPrice"), Decimal).ToString("N2"))
                txt.Alignment = TextAlignment.Right

                If discountFLG Then
                    cell = row.AddCell()
                    cell.WidthPercentage = 8
                    cell.BackColor = Drawing.Color.White
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent(CType(m_dtWorkOrderLines.Rows(i).Item("ItemDiscount"), Decimal).ToString("N2"))
                    txt.Alignment = TextAlignment.Center
                End If

                cell = row.AddCell()
                cell.WidthPercentage = 5
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("UnitQty").ToString)
                txt.Alignment = TextAlignment.Center

                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("UnitDescription"))
                txt.Alignment = TextAlignment.Center

                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(CType(m_dtWorkOrderLines.Rows(i).Item("UnitPrice") * m_dtWorkOrderLines.Rows(i).Item("OrderQty"), Decimal).ToString("N2"))
                txt.Alignment = TextAlignment.Right

                ' DropLayout discards the previous measurement, so the new row is included when
                ' the table is measured again.
                descrTbl.DropLayout()
                descrTbl.Width = 570
                descrTbl.Measure(page.Graphics)

                ' If the new row pushes the table past the limit, the row is removed, the table is
                ' drawn on the current page and a new page begins. i is stepped back so Next
                ' returns to the same line, which then heads the next page's table. On page one,
                ' 297.5 + 320 + 90 = 707.5 exceeds 700, so a table 320 high moves its last line
                ' over.
                If descrTbl.Top + descrTbl.Height + 90 > xPos Then
                    i = i - 1
                    descrTbl.Rows.Remove(descrTbl.Rows.Size - 1)
                    descrTbl.DropLayout()
                    descrTbl.Width = 570
                    descrTbl.Measure(page.Graphics)
                    descrTbl.Draw(page.Graphics)
                    page = pdf.Pages.AddPage
                    ps = True

                End If
            Next
            ' The last table is drawn here, because the loop draws only tables that overflowed.
            descrTbl.Draw(page.Graphics)
            ' Totals start 5 units below the table. Top 297.5 and height 200 give 502.5, which the
            ' Integer conversion rounds to 502.
            y = descrTbl.Top + descrTbl.Height + 5

            page.Graphics.Font = New Drawing.Font("Arial", 7)
            page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
            ' A discount line, shown as a negative amount, appears only when some line had a
            ' discount; it pushes the rest down by 10.
            If discountTotal > 0 Then
                page.Graphics.DrawString((page.Width - 150), y, "Total Discount:")
                page.Graphics.DrawString((page.Width - 80), y, Me.CustomerCurrency + " " + ((Decimal.Negate(discountTotal)).ToString("N2")))
                y = y + 10
            End If
            page.Graphics.DrawString(25, y, "ShipMethod: " + ShipMethod)

            page.Graphics.DrawString((page.Width - 150), y, "Net:")
            page.Graphics.DrawString((page.Width - 80), y, Me.CustomerCurrency + " " + netvalue.ToString("N2"))
            page.Graphics.DrawString((page.Width - 150), y + 10, "Shipping:")
            page.Graphics.DrawString((page.Width - 80), y + 10, Me.CustomerCurrency + " " + Me.ShipCharge.ToString("N2"))

            page.Graphics.DrawString((page.Width - 150), y + 20, "Total:")
            ' Total = net after line discounts plus shipping: netvalue 45 and ShipCharge 12 give
            ' 57.00.
            page.Graphics.DrawString((page.Width - 80), y + 20, Me.CustomerCurrency + " " + (netvalue + ShipCharge).ToString("N2"))

            ' The quotation text sits under the totals and is measured at full width, so long text
            ' wraps.
            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Style = rstyle
            txt.Left = 25
            txt.Top = y + 25
            txt.AddContent(txtQuotationDetails1.Text)
            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Draw(page.Graphics)

            i = 0

            ' Footers are drawn after all pages exist, so "Page i of n" has the final count. i is
            ' incremented before drawing, so page numbers start at 1.
            Do While i < pdf.Pages.Content.Size()

                page = pdf.Pages.Content(i)
                ' The tax number starts 100 units right of the first third: a page 600 wide gives
                ' pageThird 200 and x 300.
                pageThird = (page.Width / 3)
                i += 1


                page.Graphics.Font = New Drawing.Font("Arial", 7)
                page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, AccountID.ToString + "   " + "Reg No: " + My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, AccountID.ToString)
                End If

                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(pageThird + 100, page.Height - 20, "Tax No:  " + My.Settings.VatNo)
                End If

                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + i.ToString + " of " + pdf.Pages.Content.Size().ToString)
                page.Graphics.Flush()
            Loop

            ' A backslash joins folder and name. fullPath and the label are set here, before the
            ' file is written.
            fullPath = filePath + "\" + filename + ".pdf"
            lblPDFfilename.Text = filename + ".pdf"

            ' FileMode.Create replaces any existing file of the same name. The Finally block
            ' closes the stream even when Generate throws.
            Dim stream As New FileStream(fullPath, FileMode.Create, FileAccess.Write)

            Try
                pdf.Generate(stream)
            Finally
                stream.Close()
            End Try
            If img IsNot Nothing Then img.Dispose()
            If mstream IsNot Nothing Then mstream.Dispose()

            Try
                Dim f As String
                Dim p As String
                Dim ext As String

                f = Me.lblPDFfilename.Text
                p = filePath
                ext = "pdf"
                ' The log entry is written through a remote proxy at locationURI. A failure here
                ' is reported, but the method still returns True because the file is already
                ' written.
                Dim obj As rem_gen.IBse
                obj = CType(System.Activator.GetObject( _
                    GetType(rem_gen.IBse), locationURI), rem_gen.IBse)

                obj.documentLogInsert(f, p, "quote", My.Settings.UserID, My.Computer.Name, ext)

            Catch ex As Exception
                Dim strMsg As String = Me.Text + " , Error  - unable to save document log entry "
                ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            End Try

            SaveASPDF = True
        Catch ex As Exception
            Dim strMsg As String = Me.Text + " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            SaveASPDF = False
        End Try


    End Function

    ''' <summary>
    ''' Starts the browser at the current folder if it still exists; Cancel leaves the folder
    ''' unchanged. A new folder is stored in the registry only when the form closes.
    ''' </summary>
    Private Sub cmdFilePath_Click_1(sender As System.Object, e As System.EventArgs) Handles cmdFilePath.Click

        Dim folder As New FolderBrowserDialog
        Try
            If My.Computer.FileSystem.DirectoryExists(filePath) Then

                folder.SelectedPath = filePath
            End If
            If folder.ShowDialog = DialogResult.OK Then
                filePath = folder.SelectedPath
                toolTip1.SetToolTip(cmdFilePath, "PDF Document Storage FilePath: " + filePath)
                lblpdfFilepath.Text = "filepath: " + filePath
            Else
                Exit Sub
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Shows an error icon beside the quotation text once it exceeds 500 characters and clears it
    ''' as soon as the text is short enough. The text itself is not cut.
    ''' </summary>
    Private Sub txtQuotationDetails1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtQuotationDetails1.TextChanged
        ErrorProvider1.SetError(txtQuotationDetails1, "")
        If txtQuotationDetails1.Text.Length > 500 Then
            ErrorProvider1.SetError(txtQuotationDetails1, "Text cannot exceed 500 characters")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' New-customer counterpart of QuotePDFstd. It needs no address selection or ship-method
    ''' lookup, since SaveAsPDFN prints the nc_ fields and their supplied totals, but it still loads
    ''' the company Sales address for the header.
    ''' </summary>
    Private Sub QuoteNew()

        If m_dtWorkOrderLines.Rows.Count = 0 Then
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.None

        If filePath = "" Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        dtBadr.Clear()

        Dim objaddr As New Addresses
        dtBadr = objaddr.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS)
        Dim dwvBad As New DataView(dtBadr)
        dwvBad.Sort = "AddressType"

        adrFr = dwvBad.Find("Sales")

        If adrFr = -1 Then
            MsgBox("Company sales address not defined", vbOKOnly, Me.Text)
            Exit Sub
        End If
        adrFr = dtBadr.Rows.IndexOf(dwvBad(adrFr).Row)

        If Not SaveAsPDFN() Then
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.None

    End Sub

    ''' <summary>
    ''' Builds the new-customer quotation with the same layout steps as SaveASPDF. The differences:
    ''' the customer block comes from nc_ fields, the table has no discount column, totals come from
    ''' nc_tV, nc_shipCharge and nc_Discount with the currency symbol from settings, and the footer
    ''' has no account number. Returns True after writing and logging, or False after a logged
    ''' exception.
    ''' </summary>
    Private Function SaveAsPDFN() As Boolean

        'PDF Document
        Dim objBase As Bse
        Dim pdf As Document
        Dim page As Page
        Dim row As Siberix.Drawing.Layout.Table.Row
        Dim cell As Siberix.Drawing.Layout.Table.Cell
        Dim style As Style
        Dim saddressStyle As Style
        Dim rstyle As Style
        Dim filename As String
        Dim ps As Boolean
        Dim firstPage As Boolean
        Dim discountFLG As Boolean
        Dim i As Integer
        Dim txt As Siberix.Drawing.Layout.Text.Text
        Dim xPos As Single
        Dim descrTbl As Siberix.Drawing.Layout.Table.Table
        Dim tstyles As Style
        Dim y As Integer
        Dim img As Drawing.Image
        Dim imgs() As Byte
        Dim mstream As MemoryStream
        Dim pageThird As Integer
        Dim st As String

        Try
            ' Same file-name pattern as the known-customer path, but built from nc_CustName.
            filename = "Quotation-" + safeFileName.clean(StripWhiteSpace.stripped(nc_CustName)) + "-" + QuotationID.ToString

            pdf = New Document
            pdf.Options.Compress = True
            pdf.Options.Encode = True
            pdf.Info.Title = "Quotation"
            pdf.Info.Author = My.Settings.AccountName

            pdf.Info.Creator = "PMS Inventory and Production Systems (www.pms-vendor.example)"

            style = New Style()
            style.Font = New Drawing.Font("Times New Roman", 15, Drawing.FontStyle.Bold)
            style.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

            tstyles = New Style()
            tstyles.Font = New Drawing.Font("Arial", 10, Drawing.FontStyle.Regular)
            tstyles.Brush = New Drawing.SolidBrush(Drawing.Color.DarkBlue)


            saddressStyle = New Style()
            saddressStyle.Font = New Drawing.Font("Arial", 7)
            saddressStyle.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

            rstyle = New Style()
            rstyle.Font = New Drawing.Font("Arial", 7, Drawing.FontStyle.Regular)
            rstyle.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

            descrTbl = Nothing
            row = Nothing
            cell = Nothing
            txt = Nothing

            page = pdf.Pages.AddPage()

            page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Drawing.Pen(Drawing.Color.Black)
            page.Graphics.DrawRoundRect(20, 35, 570, 130, 5, 5)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Style = style
            txt.AddContent(My.Settings.AccountName + vbCr)
            objBase = New Bse


            ' Unlike SaveASPDF, the logo table is kept in the dtLogo field.
            dtLogo = objBase.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If dtLogo.Rows.Count > 0 Then
                If Not IsDBNull(dtLogo.Rows(0).Item("Logo")) Then
                    imgs = dtLogo.Rows(0).Item("Logo")
                    mstream = New MemoryStream(imgs)
                    mstream.Position = 0
                    img = Drawing.Image.FromStream(mstream)
                    page.Graphics.DrawImage(img, 75, 385, 45, img.Width, img.Height)
                End If
            End If

            txt.Style = saddressStyle
            txt.AddContent(vbCr)
            txt.AddContent(dtBadr.Rows(adrFr).Item(1))
            txt.AddContent(vbCr)
            txt.AddContent(dtBadr.Rows(adrFr).Item(2))
            txt.AddContent(vbCr)
            txt.AddContent(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4))
            txt.AddContent(vbCr)

            If dtBadr.Rows(adrFr).Item(5) > "" Then
                txt.AddContent(dtBadr.Rows(adrFr).Item(5))
                txt.AddContent(vbCr)
            End If
            txt.AddContent(vbCr)

            If dtBadr.Rows(adrFr).Item(6) > "" Then
                If dtBadr.Rows(adrFr).Item(6) > "" Then
                    dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
                End If
                If dtBadr.Rows(adrFr).Item(8) > "" Then
                    dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
                End If

                txt.AddContent(dtBadr.Rows(adrFr).Item(6) + "   " + dtBadr.Rows(adrFr).Item(8))
                txt.AddContent(vbCr)


            End If
            If dtBadr.Rows(adrFr).Item(7) > "" Then
                txt.AddContent("email: " + dtBadr.Rows(adrFr).Item(7))
                txt.AddContent(vbCr)
            End If

            If dtBadr.Rows(adrFr).Item(9) > "" Then
                txt.AddContent("contact: " + dtBadr.Rows(adrFr).Item(9))
                txt.AddContent(vbCr)
            End If

            txt.AddContent(vbCr)
            txt.Alignment = TextAlignment.Left
            txt.AddContent("Quotation No: " + QuotationID.ToString + "                          Date:  " + Now.ToShortDateString, tstyles)
            txt.AddContent(vbCr)

            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 45
            txt.Draw(page.Graphics)

            page.Graphics.DrawRoundRect(20, 165, 570, 35, 5, 5)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Interval = 2
            txt.Style = saddressStyle
            txt.AddContent("Customer:   " + nc_CustName, tstyles)
            txt.AddContent(vbCr)

            txt.Spacings.Bottom = 20
            txt.Alignment = TextAlignment.Left

            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 180
            txt.Draw(page.Graphics)


            page.Graphics.DrawRoundRect(20, 200, 570, 90, 5, 5)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Interval = 2

            txt.Style = saddressStyle

            ' Contact and phone lines are optional. The email is appended to the phone line, so it
            ' prints only when a phone number is given. The address lines are always added, even
            ' when empty.
            If nc_Contact > "" Then
                txt.AddContent(nc_Contact)
                txt.AddContent(vbCr)
            End If

            If nc_Tel > "" Then
                st = ""
                If nc_Email > "" Then
                    st = "   " + "email: " + nc_Email
                End If
                txt.AddContent("tel:  " + nc_Tel + st)
                txt.AddContent(vbCr)
            End If

            txt.AddContent(vbCr)
            txt.AddContent(nc_AddLine1)
            txt.AddContent(vbCr)
            txt.AddContent(nc_AddLine2 + "  " + nc_AddLine3)
            txt.AddContent(vbCr)
            txt.AddContent(nc_AddPostCode)
            txt.AddContent(vbCr)
            txt.AddContent(nc_AddCountry)

            txt.Spacings.Bottom = 1
            txt.Alignment = TextAlignment.Left


            txt.Width = 280
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 210
            txt.Draw(page.Graphics)

            firstPage = True
            xPos = 700
            ps = True
            discountFLG = False

            If nc_Discount > 0 Then
                discountFLG = True
            End If

            i = 0
            For i = 0 To m_dtWorkOrderLines.Rows.Count - 1

                ' Same pagination as SaveASPDF, but the first table starts at 292.5 and the item
                ' and description columns are wider.
                If ps Then
                    descrTbl = New Siberix.Drawing.Layout.Table.Table()

                    descrTbl.Borders = New Borders(0.5F, Drawing.Color.Black, Drawing2D.DashStyle.Solid)
                    descrTbl.CellPaddings = New Paddings(5)
                    descrTbl.CellBorders = New Borders(0.5F, Drawing.Color.Black, Drawing2D.DashStyle.Solid)
                    descrTbl.Left = 20
                    If firstPage Then
                        descrTbl.Top = 292.5
                        firstPage = False
                    Else
                        descrTbl.Top = 45
                    End If

                    row = descrTbl.AddRow()

                    cell = row.AddCell()
                    cell.WidthPercentage = 12
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("ItemNumber")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 18
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Description")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 7
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Order Qty")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Unit Price")
                    cell.VerticalAlignment = VerticalAlignment.Middle


                    cell = row.AddCell()
                    cell.WidthPercentage = 6
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Unit Qty")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Unit Description")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Drawing.Color.FromArgb(250, 250, 250)
                    txt = cell.AddText()
                    txt.Style = saddressStyle
                    txt.AddContent("Line Total")
                    cell.VerticalAlignment = VerticalAlignment.Middle
                    ps = False
                End If
                row = descrTbl.AddRow()

                cell = row.AddCell()
                cell.WidthPercentage = 12
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("ItemNumber"))
                txt.Alignment = TextAlignment.Left


                cell = row.AddCell()
                cell.WidthPercentage = 18
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("Description"))
                txt.Alignment = TextAlignment.Left


                cell = row.AddCell()
                cell.WidthPercentage = 7
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("OrderQty").ToString)
                txt.Alignment = TextAlignment.Center


                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(CType(m_dtWorkOrderLines.Rows(i).Item("UnitPrice"), Decimal).ToString("N2"))
                txt.Alignment = TextAlignment.Right


                cell = row.AddCell()
                cell.WidthPercentage = 6
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("UnitQty").ToString)
                txt.Alignment = TextAlignment.Center


                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(m_dtWorkOrderLines.Rows(i).Item("UnitDescription"))
                txt.Alignment = TextAlignment.Center


                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Drawing.Color.White
                txt = cell.AddText()
                txt.Style = saddressStyle
                txt.AddContent(CType(m_dtWorkOrderLines.Rows(i).Item("UnitPrice") * m_dtWorkOrderLines.Rows(i).Item("OrderQty"), Decimal).ToString("N2"))
                txt.Alignment = TextAlignment.Right


                descrTbl.DropLayout()
                descrTbl.Width = 570
                descrTbl.Measure(page.Graphics)

                ' Same overflow handling: the row is removed, the table drawn, a page added and i
                ' stepped back so the line repeats on the new page.
                If descrTbl.Top + descrTbl.Height + 90 > xPos Then
                    i = i - 1
                    descrTbl.Rows.Remove(descrTbl.Rows.Size - 1)
                    descrTbl.DropLayout()
                    descrTbl.Width = 570
                    descrTbl.Measure(page.Graphics)
                    descrTbl.Draw(page.Graphics)
                    page = pdf.Pages.AddPage
                    ps = True

                End If
            Next
            descrTbl.Draw(page.Graphics)
            y = descrTbl.Top + descrTbl.Height + 5

            page.Graphics.Font = New Drawing.Font("Arial", 7, Drawing.FontStyle.Regular)
            page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
            ' When nc_Discount is above zero, prints the order discount as both percentage and
            ' amount, moving later lines down by 10.
            If nc_Discount > 0 Then
                page.Graphics.DrawString((page.Width - 150), y, "Discount: " + nc_discountpercentage.ToString("N2") + "%")
                page.Graphics.DrawString((page.Width - 80), y, My.Settings.CurrencySymbol + " " + nc_Discount.ToString("N2"))
                y = y + 10
            End If
            ' The ship method sits on the Shipping row, 10 units below Net.
            page.Graphics.DrawString(25, y + 10, "Ship Method: " + nc_ShipMethod)

            page.Graphics.DrawString((page.Width - 150), y, "Net:")
            ' Net is derived from the supplied total: nc_tV 120 and nc_shipCharge 20 give Net
            ' 100.00 and Total 120.00.
            page.Graphics.DrawString((page.Width - 80), y, My.Settings.CurrencySymbol + " " + (nc_tV - nc_shipCharge).ToString("N2"))
            page.Graphics.DrawString((page.Width - 150), y + 10, "Shipping:")
            page.Graphics.DrawString((page.Width - 80), y + 10, My.Settings.CurrencySymbol + " " + (nc_shipCharge).ToString("N2"))

            page.Graphics.DrawString((page.Width - 150), y + 20, "Total:")
            page.Graphics.DrawString((page.Width - 80), y + 20, My.Settings.CurrencySymbol + " " + (nc_tV).ToString("N2"))


            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Left = 25
            txt.Top = y + 25
            txt.Style = rstyle
            txt.AddContent(txtQuotationDetails1.Text)
            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Draw(page.Graphics)

            i = 0

            ' Footers are added after all pages exist, so the page count is final. Registration
            ' and tax numbers print only when their settings are not empty.
            Do While i < pdf.Pages.Content.Size()

                page = pdf.Pages.Content(i)
                pageThird = (page.Width / 3)
                i += 1

                page.Graphics.Font = New Drawing.Font("Arial", 7)
                page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)

                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(25, page.Height - 20, "Registration No: " + My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(pageThird + 100, page.Height - 20, "Tax No:  " + My.Settings.VatNo)
                End If

                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + i.ToString + " of " + pdf.Pages.Content.Size().ToString)
                page.Graphics.Flush()

            Loop

            Me.lblPDFfilename.Text = filename + ".pdf"
            ' Set before writing, as in SaveASPDF; the open and email buttons read these two
            ' values.
            fullPath = filePath + "\" + filename + ".pdf"

            Dim stream As New FileStream(fullPath, FileMode.Create, FileAccess.Write)
            Try
                pdf.Generate(stream)
            Finally
                stream.Close()
            End Try
            If img IsNot Nothing Then img.Dispose()
            If mstream IsNot Nothing Then mstream.Dispose()

            Try
                Dim f As String
                Dim p As String
                Dim ext As String

                f = Me.lblPDFfilename.Text
                p = filePath
                ext = "pdf"
                Dim obj As rem_gen.IBse
                obj = CType(System.Activator.GetObject( _
                    GetType(rem_gen.IBse), locationURI), rem_gen.IBse)

                ' Logged with type quote_nc, which tells new-customer quotes apart from the
                ' "quote" entries of the other path.
                obj.documentLogInsert(f, p, "quote_nc", My.Settings.UserID, My.Computer.Name, ext)

            Catch ex As Exception
                Dim strMsg As String = Me.Text + " , Error  - unable to save document log entry "
                ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            End Try
            SaveAsPDFN = True

        Catch ex As Exception
            Dim strMsg As String = Me.Text + " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            SaveAsPDFN = False
        End Try


    End Function
    ''' <summary>
    ''' Opens the last generated PDF by starting a process with its path, which relies on shell
    ''' execution to use the file's associated application. The Using block disposes only the
    ''' Process object, not the viewer.
    ''' </summary>
    Private Sub cmdOpenPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenPDF.Click
        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            Cursor.Current = Cursors.WaitCursor

            Using p As New Process()
            Dim psi As New ProcessStartInfo(fullPath)
            p.StartInfo = psi

            p.Start()
            End Using
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ErrorMsgWrite.WriteMsg(Me.Text + " , Error  - unable to open PDF file ", ex.Message, True)
        End Try


    End Sub

    ''' <summary>
    ''' Checks that a PDF exists, that both addresses are well-formed and that a mail server is set.
    ''' It then mails the file from the company Sales address to the customer.
    ''' </summary>
    Private Sub cmdEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmail.Click
        Try

            ' The label keeps its placeholder until a generation sets it. Generation loads dtBadr
            ' and adrFr first, so this check also guards the sales address reads below.
            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If fullPath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If EMail.valid(dtBadr.Rows(adrFr)("eMail")) = False Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim cmail As String = ""
            ' Known customers use the email of the address chosen in the combo; when dtCadr has no
            ' rows, nc_Email is used.
            If dtCadr.Rows.Count > 0 Then
                If EMail.valid(dtCadr.Rows(cpurchasing)("eMail")) = False Then
                    MessageBox.Show("Customer email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                cmail = dtCadr.Rows(cpurchasing)("eMail")
            Else
                If EMail.valid(nc_Email) = False Then
                    MessageBox.Show("Customer email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                cmail = nc_Email
            End If
            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor

            ' Subject and body are fixed text; the body names the attached file.
            eMailInvoice(dtBadr.Rows(adrFr)("eMail"), cmail, "Quotation ", "file attachment " + lblPDFfilename.Text)

        Catch e1 As Exception
            Dim strError As String = Me.Text + " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(strError, e1.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sends one message with the PDF at fullPath attached, through the server named in settings,
    ''' using the current Windows user's credentials. It then appends a timestamped line with file
    ''' name, sender and recipient to emailLog-Quotations.txt in the PDF folder.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String,
                             ByVal MsgSubject As String, ByVal MsgBody As String)
        Try
            ' The MailMessage constructor rejects malformed addresses with FormatException, the
            ' only exception caught here. Other exceptions pass up to the handler in
            ' cmdEmail_Click.
            Using msgM As New MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)

            Dim filename As Attachment = New Attachment(fullPath)
            msgM.Attachments.Add(filename)

            Dim smtp As New System.Net.Mail.SmtpClient(My.Settings.MailServer)
            smtp.UseDefaultCredentials = True
            smtp.Send(msgM)
            Me.lblEmailStatus.Text = "Quotation emailed"
            ' Opened in append mode, which creates the file if it is missing. The log line is
            ' written only after Send returns.
            Dim sw As New StreamWriter(filePath + "\emailLog-Quotations.txt", True)
            sw.WriteLine()
            sw.WriteLine("{0}  {1}  {2}  {3}", Now, lblPDFfilename.Text, MsgFrom, MsgTo)
            sw.Close()
            ' End Using disposes the message, whether or not the send succeeds.
            End Using
        Catch e As System.FormatException
            ErrorMsgWrite.WriteMsg(Me.Text + " - Unable to email", If(e.InnerException IsNot Nothing, e.InnerException.Message + "  ", "") + e.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation while the file-name label still shows "pdf file name", then closes
    ''' with OK. The Closed handler then stores the folder.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim b As String

        If Me.lblPDFfilename.Text = "pdf file name" Then
            b = CStr(MsgBox("PDF not created. Close Anyway?", vbOKCancel, Me.Text))
            If b = vbCancel Then Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub grpSaveWorkOrder_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpSaveWorkOrder.Enter

    End Sub

End Class
