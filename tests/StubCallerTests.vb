Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Content
Imports PdfSharp.Pdf.Content.Objects
Imports PdfSharp.Pdf.IO
Imports pms_inv

' The outside libraries' stand-ins (stubs/) as the client's own code drives them: the quotation
' dialog draws its PDF through Siberix, the item search draws its barcode through
' BarcodeProfessional. And Bse, whose calls reach cpDB, which shows its error in a message box on
' the server's remoting thread before it throws (ServerJoin keeps that thread from stalling).
<Collection("WinForms")>
Public Class StubCallerTests
    Implements IClassFixture(Of ServerJoin)

    ''' <summary>
    ''' The ServerJoin argument is not used here; asking for it makes xUnit create the fixture once
    ''' and share it across this class's tests.
    ''' </summary>
    Public Sub New(ByVal join As ServerJoin)
    End Sub

    ' Raises a control's Click as a user's click does (CheckBox and TextBox have no PerformClick).
    Private Shared Sub raiseClick(ByVal c As Control)
        ' OnClick is protected, so it is invoked by reflection; it runs the control's Click
        ' handlers just as a real click would.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ' The strings the pages' content streams show, in drawing order, joined by "|".
    Private Shared Function pdfText(ByVal file As String) As String
        Dim words As New List(Of String)
        ' Walks the content tree recursively: string operands become words, operators are searched
        ' through their operands, and nested sequences are searched in place. A line split across
        ' several text-show operators therefore comes back as several words.
        Dim collect As Action(Of CSequence) = Sub(seq)
                                                  For Each o As CObject In seq
                                                      If TypeOf o Is CString Then words.Add(CType(o, CString).Value)
                                                      If TypeOf o Is COperator Then collect(CType(o, COperator).Operands)
                                                      If TypeOf o Is CSequence Then collect(CType(o, CSequence))
                                                  Next
                                              End Sub
        Using doc As PdfDocument = PdfReader.Open(file, PdfDocumentOpenMode.Import)
            For Each page As PdfPage In doc.Pages
                collect(ContentReader.ReadContent(page))
            Next
        End Using
        Return String.Join("|", words)
    End Function

    <Fact>
    Public Sub QuotationIsWrittenAsAPdfHoldingTheQuotedLinesAndTotals()
        ' A fresh random folder keeps this run's PDF apart from any other run's; the Finally block
        ' deletes it again.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' The dialog writes its PDF into the folder named by this filepath value, as the file read
        ' further down shows. The old value, or "" when there was none, is kept so Finally can put
        ' it back.
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\OEQUO2")
        Dim before As Object = key.GetValue("filepath", "")
        key.SetValue("filepath", folder)
        Try
            Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmMasQuotePDFDLG
                ' The Sales row handed back for the address load is the address the later check
                ' for "1 Mill Lane|Leeds" finds.
                ServerDoor.Answers("rem_gen.Iaddresses.load") = table(AddressColumns, {"Sales", "1 Mill Lane", "Leeds", "", "LS1 1AA", "UK", "0113", "", "", "Sue"})
                dlg.UserS = "user"
                ' Of these two customer addresses, the PDF's customer block shows the Purchasing
                ' one (9 Dock Rd, Hull), not the Invoice one.
                dlg.dtCadr = table(AddressColumns, {"Invoice", "1 High St", "", "", "AB1 2CD", "UK", "0100", "", "", ""},
                                       {"Purchasing", "9 Dock Rd", "Hull", "", "HU1 9ZZ", "UK", "0200", "buy@acme.example", "", "Bob"})
                Dim lines As New DataTable
                For Each c As String In {"ItemNumber", "Description", "UnitDescription"}
                    lines.Columns.Add(c)
                Next
                For Each c As String In {"OrderQty", "UnitPrice", "ItemDiscount", "UnitQty", "LeadTime"}
                    lines.Columns.Add(c, GetType(Decimal))
                Next
                ' Quantity 3 at 10 gives a line of 30.00. A 15 percent discount takes 4.50,
                ' leaving a net of 25.50. The unit quantity 100 and lead time 2 are printed as
                ' they stand.
                lines.Rows.Add("BOLT-6", "Bolt 6mm", "box", 3, 10, 15, 100, 2)
                dlg.dtOrderLines = lines
                ' An empty table is added first, so the ship methods end up as the cache's second
                ' table.
                dlg.dsoeAttributesCache.Tables.Add()
                Dim ship As DataTable = dlg.dsoeAttributesCache.Tables.Add()
                ship.Columns.Add("ShipMethodID", GetType(Integer))
                ship.Columns.Add("ShipMethod")
                ship.Columns.Add("StdCharge", GetType(Decimal))
                ship.Rows.Add(2, "Courier", 12.5D)
                ' ID 2 picks the Courier row. Its standard charge of 12.5 times the conversion
                ' rate of 1.2 gives the 15.00 shipping line, and 25.50 + 15.00 gives the 40.50
                ' total.
                dlg.ShipMethodID = 2
                dlg.conversionRate = 1.2D
                dlg.CustomerName = "Acme Ltd"
                dlg.CustomerCurrency = "GBP"
                dlg.QuotationID = 4711
                drv.Show(dlg)
                drv.Click(dlg, "cmdSaveAsQuotation")
                ' The logo and the document log meet cpDB's error; the PDF is written all the same.
                Assert.StartsWith("Save Quotation as PDF , Error  - unable to save document log entry", drv.Messages.Last())
                ' The file name is built from the customer name with its space dropped, followed
                ' by the quotation ID.
                Dim text As String = pdfText(Path.Combine(folder, "Quotation-AcmeLtd-4711.pdf"))
                Assert.Contains("1 Mill Lane|Leeds", text)
                Assert.Contains("Quotation No: 4711", text)
                Assert.Contains("Customer:   Acme Ltd|9 Dock Rd|Hull", text)
                ' The columns are drawn in this order: item, description, quantity, price,
                ' discount, unit quantity, unit, line total.
                Assert.Contains("|BOLT-6|Bolt 6mm|3|10.00|15.00|100|box|30.00|", text)
                Assert.Contains("Total Discount:|GBP -4.50|ShipMethod: Courier|Net:|GBP 25.50|Shipping:|GBP 15.00|Total:|GBP 40.50", text)
            End Using
        Finally
            key.SetValue("filepath", before)
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' Types the code into the barcode box and clicks it, as the user does, and reads back the
    ' image the form's barcode control saves.
    Private Shared Function barcodeOf(ByVal drv As WinFormsDriver, ByVal f As frmInvSearch1, ByVal code As String) As ZXing.Result
        ' The text is set first and the box itself is then clicked, because that click is what
        ' redraws the barcode from the text.
        drv.Find(f, "txtBarcodeData").Text = code
        raiseClick(drv.Find(f, "txtBarcodeData"))
        Dim png As String = Path.GetTempFileName()
        Try
            CType(drv.Find(f, "BarcodeProfessional1"), Neodynamic.WinControls.BarcodeProfessional.BarcodeProfessional).Save(png, ImageFormat.Png)
            ' The Bitmap holds the file open until it is disposed. Disposing it before Finally
            ' lets File.Delete succeed.
            Using bmp As New Drawing.Bitmap(png)
                ' Decode returns Nothing when it finds no barcode. The caller would then fail on
                ' r.BarcodeFormat.
                Return New ZXing.BarcodeReader().Decode(bmp)
            End Using
        Finally
            File.Delete(png)
        End Try
    End Function

    <Fact>
    Public Sub ItemSearchBarcodeSavesAnImageThatDecodesToTheCodeGiven()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, f As New frmInvSearch1
            Dim attributes As New DataSet
            attributes.Tables.Add().Columns.Add("ItemType")
            attributes.Tables(0).Rows.Add("Fastener")
            ' Answers the item-type load the form makes when it is shown.
            ServerDoor.Answers("rem_gen.Iadministration.loadItemTypeClass") = attributes
            f.UserS = "user"
            drv.Show(f)
            raiseClick(drv.Find(f, "chkBarcodeMode"))
            Dim r As ZXing.Result = barcodeOf(drv, f, "ITEM-001")
            ' Before the type combo is touched, the barcode comes out as Code 128.
            Assert.Equal(ZXing.BarcodeFormat.CODE_128, r.BarcodeFormat)
            Assert.Equal("ITEM-001", r.Text)
            ' The combo is a ToolStripComboBox, not a Control, so Find cannot reach it; it is read
            ' through the form's property instead.
            CType(f.GetType().GetProperty("cmbBarcodeType", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f, Nothing), ToolStripComboBox).SelectedIndex = 1
            r = barcodeOf(drv, f, "590123412345")
            Assert.Equal(ZXing.BarcodeFormat.EAN_13, r.BarcodeFormat)
            ' Twelve digits are given, and EAN-13 adds the check digit. The weighted sum
            ' 5+27+0+3+2+9+4+3+2+9+4+15 is 83, so the check digit is 10 - 3 = 7.
            Assert.Equal("5901234123457", r.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CompanyDetailsBringTheServerErrorAndAFailedLogoLoadGivesNoLogo()
        Using drv As New WinFormsDriver
            Dim b As New Bse
            ' No ServerDoor is opened here, so the call runs through to cpDB's own error.
            Dim ex As rem_gen.ServerException = Assert.Throws(Of rem_gen.ServerException)(Sub() b.loadDetails(1, "user"))
            Assert.StartsWith("cpDB , Database Error 1", ex.Message)
            ' A failed logo load gives an empty table rather than an exception.
            Assert.Equal(0, b.loadLogo(1, 1, "user").Rows.Count)
            ' There are three boxes in all: cpDB's box for the details (error 1), cpDB's box for
            ' the logo (error 5), and then the client's own box that quotes that second error.
            Assert.Equal(3, drv.Messages.Count)
            Assert.StartsWith("cpDB , Database Error 1, ", drv.Messages(0))
            Assert.StartsWith("cpDB , Database Error 5, ", drv.Messages(1))
            Assert.StartsWith("  Error - unable to load logo   , cpDB , Database Error 5", drv.Messages(2))
        End Using
    End Sub
End Class
