' Loads per-page settings saved under the current user's registry hive, gives the page's working
' tables their column layouts, and lets the user print or export the preview grid to Excel.
' Page_Loaded runs the setup in a fixed order and sets lf to 1 only at the end, so decimal-combo
' changes are acted on only after loading. Printing builds a PrintDocument whose PrintPage handler
' draws dgvPreview rows. The lp and pc fields carry the next row and the page number from one
' PrintPage call to the next, and both are reset before each print. taxCodeRowIndex fills dtCodes
' from a remote service the first time it finds the table empty, then looks codes up locally.
Imports rem_gen
Imports landetor
Imports pmsPrintFunctions
Imports System
Imports System.Drawing.Printing
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Siberix.Utils
Imports Siberix.PDF
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Windows.Threading
Partial Public Class acc_sales_invoices_page
    Inherits System.Windows.Controls.Page

    Dim dtShippingCombo As New DataTable
    Dim dtShippingRef As New DataTable
    Dim dtShippingIndex As New DataTable
    Dim dtPreview As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Dim semail As New sales99
    Dim filePath As String = "" ' path for pdf file
    Dim fullPath As String = "" ' path and file name
    ''' <summary>
    ''' Stays 0 until Page_Loaded has restored the decimals choice. cmbDecimals_SelectionChanged
    ''' ignores changes while it is 0.
    ''' </summary>
    Dim lf As Integer = 0
    Public dtCodes As New DataTable
    Public dtInvoiceTaxCodes As New DataTable
    Dim dtCustCodes As New DataTable
    Dim dsBalance As New DataSet
    Dim Balance As Decimal
    Dim bindingIndex As New BindingSource
    Dim m_UserS As String
    ''' <summary>
    ''' Index of the next dgvPreview row to print. It lives outside the PrintPage handler so each
    ''' new page resumes where the previous page stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter, incremented once per printed page for the footer.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Kept in step with strRoundDec by setDecimalPoints, as 2/"N2" or 4/"N4".
    ''' </summary>
    Dim decimalsInv As Integer = 2
    Dim strRoundDec As String = "N2"

    ''' <summary>
    ''' Write-only. Its value is passed with the user ID when tax codes are loaded from the service.
    ''' </summary>
    Public WriteOnly Property UserS As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            tableSchema()
            setdgvPreview_Style()

            ' Each registry read has its own Try, so a failure resets only its own value and the
            ' later reads still run.
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                ' The key is named after the page's Name and opened read-only. If it is absent,
                ' filePath keeps its empty default.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not regKey Is Nothing Then
                    filePath = regKey.GetValue("filepath", "")
                    regKey.Close()
                End If
            Catch ex As Exception
                filePath = ""
            End Try

            lblpdfFilepath.Text = "filepath: " + filePath
            btnFilePath.ToolTip = "filepath: " + filePath

            Try
                ' The default text is kept only when the key is missing. If the key exists but has
                ' no "Notes" value, GetValue returns "" and overwrites the default.
                txtNotes.Text = "Invoice is payable in accordance with our credit terms"
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not regKey Is Nothing Then
                    txtNotes.Text = regKey.GetValue("Notes", "")
                    regKey.Close()
                End If
            Catch ex As Exception
                txtNotes.Text = ""
            End Try

            Try
                Dim regKey2 As Microsoft.Win32.RegistryKey
                regKey2 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not regKey2 Is Nothing Then
                    ' Defaults to index 0 (2 places) when no "decimals" value exists. The Object
                    ' is converted to an index on assignment, and any error here is ignored.
                    Dim decValue As Object = regKey2.GetValue("decimals", 0)
                    regKey2.Close()
                    cmbDecimals.SelectedIndex = decValue
                End If
            Catch ex As Exception
            End Try

            ' Set only after the combo index is restored, so the selection change caused by that
            ' restore did nothing. setDecimalPoints then applies the restored choice explicitly.
            lf = 1
            loadPage()
            setDecimalPoints()
        Catch ex As Exception
            ' Any failure outside the inner Try blocks ends the rest of the setup and is reported
            ' here.
            Dim strC As String = Me.Title + " , Error  - unable to load "

            ErrorMsgWrite.WriteMsg(strC, ex.Message, True)

        End Try
    End Sub


    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strC As String = Me.Title + "  Error - unable to apply settngs  "

            ErrorMsgWrite.WriteMsg(strC, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' The admin dialog is disposed whichever button closes it; its result is not used.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim con As New frmAdmin
        If con.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        con.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Returns to the previous page in the navigation history when there is one; otherwise
            ' goes to HomePage.xaml.
            If (NavigationService.CanGoBack) Then
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal Sender As Object, ByVal e As EventArgs)
        getHelpFile()

    End Sub

    Private Sub mnuAdminAbout_Click(ByVal Sender As Object, ByVal e As EventArgs)
        Dim abtfrm As New frmAbout
        abtfrm.Show()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' Navigates this page's frame to the manual URL from settings. A malformed URL throws
            ' in the Uri constructor and is reported below.
            ns.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strC As String = Me.Title + " , Error  - unable to load help file url "

            ErrorMsgWrite.WriteMsg(strC, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (NavigationService.CanGoBack) Then
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)

                ns.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strC As String = Me.Title + " , Error  - unable to close "

            ErrorMsgWrite.WriteMsg(strC, ex.Message, True)
        End Try
    End Sub

    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
        ' Checks for printers before showing the print dialog, so the dialog never opens with no
        ' printer to choose.
        If PrinterSettings.InstalledPrinters.Count > 0 Then
        Else
            MsgBox("No installed printers found", , Me.Title)
            Exit Sub
        End If

        stdprint()
    End Sub

    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub

    Private Sub setdgvPreview_Print()
        ' A new PrintDocument is created on each call, so the PrintPage handler is attached only
        ' once per document.
        Dim pd As New PrintDocument()
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf dgvPreview_Print

        ' Show the print dialog.
        Dim pdlg As New System.Windows.Forms.PrintDialog
        pdlg.Document = pd
        Dim ans As System.Windows.Forms.DialogResult = pdlg.ShowDialog()
        If ans = System.Windows.Forms.DialogResult.OK Then
            ' Reset before printing so a repeated print starts again at the first row and at page
            ' 1.
            lp = 0
            pc = 0

            pd.Print()
        End If
    End Sub

    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            Dim rowsPerPage As Single
            Dim topMargin As Single
            Dim leftMargin As Single
            Dim yPos As Single
            Dim tmpWidth As Integer
            Dim i As Integer
            Dim k As Integer
            Dim tmpHeight As Single
            Dim drawFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim drawFontArial10Reg As New System.Drawing.Font("Arial", 10)
            Dim drawFontArial8Reg As New System.Drawing.Font("Arial", 7)
            Dim p1 As System.Drawing.Point
            Dim p2 As System.Drawing.Point


            ' leftMargin and topMargin act as a moving pen position. topMargin grows down the
            ' page, and leftMargin steps across the columns and is reset for each row.
            leftMargin = e.MarginBounds.Left
            topMargin = e.MarginBounds.Top

            tmpHeight = drawFontArial8Reg.GetHeight(e.Graphics)
            Dim lineHeight As Single = drawFontArial10Reg.GetHeight(e.Graphics)


            e.Graphics.DrawString(My.Settings.AccountName, drawFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + lineHeight
            topMargin = topMargin + lineHeight
            e.Graphics.DrawString(Me.Title, drawFontArial10Reg, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + lineHeight
            topMargin = topMargin + lineHeight
            e.Graphics.DrawString("account: " + txtAccountID.Text + "   " + txtAccountName.Text, drawFontArial8Reg, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + lineHeight
            p1 = New System.Drawing.Point(e.MarginBounds.Left, topMargin)
            p2 = New System.Drawing.Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)

            topMargin = topMargin + tmpHeight

            ' i starts at 0 and counts the visible columns here; it is then reused as the column
            ' loop index.
            For k = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(k).Visible Then
                    i = i + 1
                End If
            Next
            ' The printable width is split equally among the visible columns. For example, 1000
            ' units over 3 columns gives 333.33, which is stored as 333 in the Integer.
            tmpWidth = e.MarginBounds.Right - e.MarginBounds.Left
            tmpWidth = tmpWidth / i

            Dim sf As System.Drawing.StringFormat = New System.Drawing.StringFormat()
            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    Dim rec As System.Drawing.RectangleF = New System.Drawing.RectangleF(leftMargin, topMargin, tmpWidth, tmpHeight)
                    e.Graphics.DrawString(dgvPreview.Columns(i).HeaderText.ToString, drawFontArial8Reg, System.Drawing.Brushes.Black, rec, sf)
                    leftMargin = leftMargin + tmpWidth
                End If
            Next

            topMargin = topMargin + lineHeight
            leftMargin = e.MarginBounds.Left
            ' Rows are spaced two small-font line heights apart. For example, with bottom 800,
            ' topMargin 200 and tmpHeight 12, (800-25-200)/24 = 23.96, which CInt rounds to 24
            ' rows.
            rowsPerPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (tmpHeight + tmpHeight))

            For k = 0 To rowsPerPage - 1
                ' lp is shared across pages, so the loop stops mid-page once the last grid row has
                ' been drawn.
                If lp = dgvPreview.Rows.Count Then
                    Exit For
                End If
                For i = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(i).Visible Then
                        Dim rec As System.Drawing.RectangleF = New System.Drawing.RectangleF(leftMargin, topMargin, tmpWidth, tmpHeight)

                        ' Only the grid's final column (by index, even if it is hidden) is drawn
                        ' without an ellipsis. All other columns are cut off with "…" when too
                        ' wide.
                        If i < dgvPreview.Columns.Count - 1 Then
                            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = System.Drawing.StringTrimming.None
                        End If

                        ' Date cells with text are parsed back and printed as a short date. Empty
                        ' date cells fall through to the plain formatted-value branch.
                        If dgvPreview.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, drawFontArial8Reg, System.Drawing.Brushes.Black, rec, sf)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString, drawFontArial8Reg, System.Drawing.Brushes.Black, rec, sf)
                        End If

                        leftMargin = leftMargin + rec.Width
                    End If
                Next

                topMargin = topMargin + tmpHeight
                topMargin = topMargin + tmpHeight
                leftMargin = e.MarginBounds.Left
                lp = lp + 1
            Next

            ' Setting HasMorePages to True makes the PrintDocument raise PrintPage again for a new
            ' page, which resumes at row lp.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin. The page number and the
            ' date/user line are drawn at the margin edge, below the rule.
            p1 = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, drawFontArial8Reg, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, drawFontArial8Reg, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            drawFont.Dispose()
            drawFontArial10Reg.Dispose()
            drawFontArial8Reg.Dispose()
        Catch ex As Exception
            Dim strC As String = Me.Title + " , Error  - unable to print transactions  "

            ErrorMsgWrite.WriteMsg(strC, ex.Message, True)
        End Try

    End Sub

    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)

        stdexcel()

    End Sub

    ''' <summary>
    ''' CType expects the grid's DataSource to be a DataTable. Another kind of source throws here,
    ''' as this method has no Try.
    ''' </summary>
    Private Sub stdexcel()

        Dim expDt As New pmsPrintFunctions.ExcelPrintData
        expDt.CopyToExcel(CType(dgvPreview.DataSource, DataTable), "")

    End Sub

    ''' <summary>
    ''' Only cmbDecimals index 0 (2 places) or 1 (4 places) changes the pair; any other value keeps
    ''' the current one.
    ''' </summary>
    Private Sub setDecimalPoints()
        ' Any other index, including -1 for no selection, leaves the current decimals and format
        ' string unchanged.
        If cmbDecimals.SelectedIndex = 0 Then
            decimalsInv = 2
            strRoundDec = "N2"
        ElseIf cmbDecimals.SelectedIndex = 1 Then
            decimalsInv = 4
            strRoundDec = "N4"
        End If
    End Sub

    Private Sub cmbDecimals_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Ignores selection changes made while the page is still loading (lf = 0), including the
        ' one caused by restoring the saved index.
        If lf = 0 Then
            Exit Sub
        End If
        setDecimalPoints()

        ' Marks the routed event handled so it goes no further up the element tree.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Returns the position of taxCodeID within dtCodes. For example, with codes 5, 7 and 9 loaded,
    ''' 7 gives 1.
    ''' </summary>
    Private Function taxCodeRowIndex(ByVal taxCodeID As Integer) As Integer
        Try
            ' The service is called only while dtCodes is empty. If it returns no rows, the next
            ' call asks the service again.
            If dtCodes.Rows.Count = 0 Then
                Dim FB As IBse = Activator.GetObject(GetType(IBse), locationURI)

                ' A copy of the returned table is kept, so later lookups use local rows.
                dtCodes = FB.loadTxCodes(My.Settings.UserID, m_UserS).Copy

            End If
            For i = 0 To dtCodes.Rows.Count - 1
                If dtCodes.Rows(i).Item("TaxCodeID") = taxCodeID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            Dim strC As String = Me.Title + " , Error  - unable load rates"

            ErrorMsgWrite.WriteMsg(strC, ex.Message, True)
        End Try

        ' Reached when no row matches or when loading failed. After an error the user sees both
        ' the error report and this message. Callers must handle -1.
        System.Windows.Forms.MessageBox.Show("Tax code not defined", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

        Return -1

    End Function

    ''' <summary>
    ''' Gives the working tables their columns, and must run before anything fills them. Adding a
    ''' column name that already exists throws, so it can run only once per page instance.
    ''' </summary>
    Private Sub tableSchema()

        dtShippingIndex.Columns.Add("AccountName", GetType(String))
        dtShippingIndex.Columns.Add("AccountID", GetType(Integer))
        dtShippingIndex.Columns.Add("AddressID", GetType(Integer))
        dtShippingIndex.Columns.Add("CurrencyID", GetType(Integer))
        dtShippingIndex.Columns.Add("CurrencySymbol", GetType(String))
        dtShippingIndex.Columns.Add("ConversionRate", GetType(Decimal))
        dtShippingIndex.Columns.Add("TaxCodeID", GetType(Integer))

        dtShippingCombo.Columns.Add("ShippingRefNo", GetType(String))
        dtShippingCombo.Columns.Add("Both", GetType(String))
        dtShippingCombo.Columns.Add("Loaded", GetType(Integer))
        dtShippingCombo.Columns.Add("PrePaid", GetType(Integer))

        dtInvoiceTaxCodes.Columns.Add("TaxShipping", GetType(Boolean))
        dtInvoiceTaxCodes.Columns.Add("Accum", GetType(Boolean))

        dtInvoiceTaxCodes.Columns.Add("Standard", GetType(Integer))
        dtInvoiceTaxCodes.Columns.Add("TaxCodeID", GetType(Integer))
        dtInvoiceTaxCodes.Columns.Add("TaxCode", GetType(String))
        dtInvoiceTaxCodes.Columns.Add("TaxRate", GetType(Decimal))
        dtInvoiceTaxCodes.Columns.Add("Tax", GetType(Decimal))
        dtInvoiceTaxCodes.Columns.Add("Total", GetType(String))
        dtInvoiceTaxCodes.Columns.Add("ReCalc", GetType(Integer))

        ' Bound to the DefaultView so tax rows added to dtInvoiceTaxCodes later appear in the
        ' combo, with the Total column shown as each item's text.
        cmbAddTaxes.DisplayMemberPath = "Total"
        cmbAddTaxes.ItemsSource = dtInvoiceTaxCodes.DefaultView

    End Sub
End Class
