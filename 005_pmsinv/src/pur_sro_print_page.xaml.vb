' Prints, exports and navigates for a purchase-order print page. On load it prepares the tables
' and grid styles, then restores the user's last settings from the current user's registry, then
' runs the supplier index lookup. The toolbar buttons send the grid on the selected tab either to
' Excel or to a printer. Printing uses a Windows Forms PrintDocument whose PrintPage handler draws
' one landscape page per call. The row cursor lp and page counter pc are shared across those
' calls, so they are reset before each print job.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Microsoft.Win32

Partial Public Class pur_sro_print_page
    Inherits Page

    ''' <summary>
    ''' Table named "order_lines" for the preview grid data; it is created once per page instance
    ''' and filled by the load helpers.
    ''' </summary>
    Dim dtPreview As DataTable = New DataTable("order_lines")
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & _
       My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Folder for PDF output, restored from the registry on load and shown in the label and button
    ''' tooltip; empty when no value is stored.
    ''' </summary>
    Dim filepath As String = ""
    Dim fullPath As String = ""
    Dim dsoeAttributesCache As DataSet = New DataSet
    Dim dtAddCodes As DataTable = New DataTable
    Dim dtIndex As DataTable = New DataTable
    Dim semail As purchaseEmail = New purchaseEmail
    Dim dtCurrent As DataTable = New DataTable
    Dim dsAttributesCache As DataSet = New DataSet
    ''' <summary>
    ''' Write-only property; the value is kept in m_UserS and cannot be read back through this
    ''' property.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the tables and grid styles before any registry values are applied, so restored
    ''' settings land on controls that are already set up. An exception from that setup goes
    ''' straight to the outer Catch and skips every later step.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pur_sro_print_pg.Loaded
        statBarSettings()
        Try
            tableSchema()
            loadSearchHistory()
            loadAttributes()
            loadoeAttributes()
            setdgvPrint_style()
            setdgvPreview_style()


            Dim idx As String
            'Read Registry
            Try
                ' Each setting opens the same per-page key in its own Try, so a failed read only
                ' affects that one setting. A missing key leaves the control's current state
                ' unchanged.
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                Dim filter As Integer
                If regKey IsNot Nothing Then
                    ' Any non-zero stored "filter" value checks the search-by box; zero, or no
                    ' value at all, clears it.
                    filter = regKey.GetValue("filter", 0)
                    regKey.Close()
                    If filter = 0 Then
                        chkSearchBy.IsChecked = False
                    Else
                        chkSearchBy.IsChecked = True
                    End If
                End If
            Catch ex As Exception
            End Try

            ' filepath registry
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If regKey IsNot Nothing Then
                    filepath = regKey.GetValue("filepath", "")
                    regKey.Close()
                End If
            Catch ex As Exception
                filepath = ""
            End Try
            lblpdfFilepath.Text = "filepath: " & filepath
            btnFilePath.ToolTip = "filepath: " & filepath


            ' deliver time
            txtDeliveryTime.Text = "1000"
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If regKey IsNot Nothing Then
                    txtDeliveryTime.Text = regKey.GetValue("DeliveryTime", "0800")
                    regKey.Close()
                End If
            Catch ex As Exception
                txtDeliveryTime.Text = "0800"
            End Try

            ' notes registry
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If regKey IsNot Nothing Then
                    txtNotes.Text = regKey.GetValue("Notes", "")
                    regKey.Close()
                End If
            Catch ex As Exception
                txtNotes.Text = ""
            End Try


            'printer position
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                Dim position As Integer
                If regKey IsNot Nothing Then
                    ' The stored index is applied without a range check; if setting SelectedIndex
                    ' throws, the empty Catch leaves the combo as it was.
                    position = regKey.GetValue("position", 0)
                    regKey.Close()
                    Me.cmbPrintAcrobat.SelectedIndex = position
                End If
            Catch ex As Exception
            End Try
            ' Starts at one copy and is replaced by the stored "copies" value if the key exists.
            NumericPrintCopies.Text = 1
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If regKey IsNot Nothing Then
                    NumericPrintCopies.Text = regKey.GetValue("copies", 1)
                    regKey.Close()
                End If
            Catch ex As Exception
                NumericPrintCopies.Text = 1
            End Try


            ' Uses the first entry of the search index combo, or "0" when the combo is empty, as
            ' the starting index for findIndex.
            idx = "0"
            If Me.cmbSearchIndex.Items.Count > 0 Then
                idx = cmbSearchIndex.Items(0).ToString
            End If
            lf = 1
            findIndex(idx)
            ' load index
            If dtIndex.Rows.Count = 0 Then
                Windows.Forms.MessageBox.Show("No suppliers have been defined. Use Supplier Administration to create new Suppliers", Me.Title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to load form "
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
    End Sub
    ''' <summary>
    ''' Opens the connection dialog modally and ignores its result, then disposes it.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmconnect As New frmAdmin()
        If frmconnect.ShowDialog() = Windows.Forms.DialogResult.OK Then
        End If
        frmconnect.Dispose()
    End Sub
    ''' <summary>
    ''' Returns to the previous page when navigation history exists, and otherwise goes to
    ''' HomePage.xaml, so the page still closes when opened without history.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAbout1 As New frmAbout
        frmAbout1.Show()
    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnHelp.Click
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ' My.Settings.manualURL must be an absolute URI or the Uri constructor throws, which
            ' is reported through WriteMsg. The trailing True asks the navigation service to
            ' sandbox external content.
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to load help file url "
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Same close logic as mnuClose_Click.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to close "
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the grid to export by the selected tab's Name. For a tab not listed here, nothing
    ''' happens.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcelDatatable.Click
        Dim TabPg As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If TabPg.Name.ToString = "TabPageReleaseLines" Then
            Dim appExcel As New pmsPrintFunctions.ExcelPrintData
            appExcel.CopyToExcel(dgvPrint.DataSource, "")

        ElseIf TabPg.Name.ToString = "TabPagePreviewLines" Then

            Dim appExcel As New pmsPrintFunctions.ExcelPrintData
            appExcel.CopyToExcel(dgvPreview.DataSource, "")

        ElseIf TabPg.Name.ToString = "TabPagePrintedOrders" Then
            Dim appExcel2 As New pmsPrintFunctions.ExcelPrintData
            appExcel2.CopyToExcel(dgvCurrent.DataSource, "")
        End If
    End Sub

    ''' <summary>
    ''' Sends the selected tab's grid to its own print routine. dgvCurrentPrint is called for the
    ''' printed-orders tab.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintDatatable.Click
        Dim TabPg As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If TabPg.Name.ToString = "TabPageReleaseLines" Then
            dgvOrderLinesToPrint()
        ElseIf TabPg.Name.ToString = "TabPagePreviewLines" Then
            dgvPreviewPrint()
        ElseIf TabPg.Name.ToString = "TabPagePrintedOrders" Then
            dgvCurrentPrint()
        End If
    End Sub
    ''' <summary>
    ''' Sets up a landscape print job for dgvPrint and prints only if the dialog returns OK.
    ''' </summary>
    Private Sub dgvOrderLinesToPrint()

        Dim printDoc As New Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        Dim TabPg As TabItem = CType(TabControl1.SelectedItem, TabItem)

        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf Me.dgvOrderLinesToPrint_PrintPage
        Dim printDialog As New Windows.Forms.PrintDialog()
        printDialog.Document = printDoc
        Dim diaResult As Windows.Forms.DialogResult = printDialog.ShowDialog()
        If diaResult = Windows.Forms.DialogResult.OK Then
            ' lp and pc carry over between PrintPage calls, so both are zeroed here; without this,
            ' a second print would start from the row and page where the previous job ended.
            lp = 0
            pc = 0
            printDoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one page per call: a header with the account name, page title, tab header and either
    ''' the supplier filter or account, then column headings, then as many double-spaced rows as
    ''' fit, continuing from row lp.
    ''' </summary>
    Private Sub dgvOrderLinesToPrint_PrintPage(ByVal sender As System.Object, _
       ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim newFont As New Font("Times New Roman", 14, Drawing.FontStyle.Bold)
            Dim newFont3 As New Font("Arial", 10)
            Dim newFont2 As New Font("Arial", 7)
            Dim posX As Single = e.MarginBounds.Left
            Dim posY As Single = e.MarginBounds.Top

            ' lineC, the height of the 7-point font, spaces the data rows, and lineChead, the
            ' height of the 10-point font, spaces the header lines.
            Dim lineC As Single = newFont2.GetHeight(e.Graphics)
            Dim lineChead As Single = newFont3.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, newFont, Brushes.Black, posX, posY)
            posY += lineChead
            posY += lineChead
            Dim TabPg As TabItem = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(Me.Title.ToString, newFont3, Brushes.Black, posX, posY)
            posY += lineChead
            posY += lineC
            e.Graphics.DrawString(TabPg.Header.ToString, newFont2, Brushes.Black, posX, posY)
            posY += lineChead
            If Me.chkViewAllSuppliers.IsChecked Then
                e.Graphics.DrawString("filter: All Suppliers", newFont2, Brushes.Black, posX, posY)
            Else
                e.Graphics.DrawString("account:  " & Me.cmbAccountIDs.Text, newFont2, Brushes.Black, posX, posY)
            End If
            posY += lineChead
            'Draw Line
            Dim point1 As New Drawing.Point(e.MarginBounds.Left, posY)
            Dim point2 As New Drawing.Point(e.MarginBounds.Right, posY)
            e.Graphics.DrawLine(Pens.Black, point1, point2)
            posY += lineC
            ' Only visible columns get a share of the width, so hidden grid columns take no space
            ' on paper.
            Dim colCnt As Integer = 0
            For i = 0 To dgvPrint.Columns.Count - 1
                If Me.dgvPrint.Columns(i).Visible Then
                    colCnt += 1
                End If
            Next
            Dim colWidth As Integer
            Dim DX As Integer = e.MarginBounds.Right
            With e.MarginBounds
                colWidth = DX - .Left
            End With
            ' Assigning the division to an Integer rounds it. For example, a 900-unit margin width
            ' split over 7 visible columns gives 128.57, stored as 129.
            colWidth = colWidth / colCnt

            For i = 0 To dgvPrint.Columns.Count - 1
                If Me.dgvPrint.Columns(i).Visible Then
                    e.Graphics.DrawString(Me.dgvPrint.Columns(i).HeaderText.ToString, newFont2, Brushes.Black, posX, posY)
                    posX += colWidth
                End If
            Next
            posY += lineChead
            With e.MarginBounds
                posX = .Left
            End With

            Dim linesPerPage As Single = 0
            Dim count As Integer = 0

            With e.MarginBounds
                ' Rows use two line heights each, and 25 units are held back above the bottom
                ' margin. For example, with Bottom 800, posY 200 and lineC 11, (800 - 25 - 200) /
                ' 22 = 26.1, which rounds to 26 rows.
                linesPerPage = CType((.Bottom - 25 - posY) / (lineC + lineC), Integer)
            End With
            count = 0
            Dim DA As New StringFormat()

            Do While count < linesPerPage
                ' Stops early on the last page when the grid has run out of rows.
                If lp = dgvPrint.Rows.Count Then
                    Exit Do
                End If
                ' Print each column 
                For i = 0 To dgvPrint.Columns.Count - 1

                    If Me.dgvPrint.Columns(i).Visible Then
                        Dim ColHeadR As New RectangleF(posX, posY, colWidth, lineC)
                        ' Every visible column except the last one in the grid is cut with an
                        ' ellipsis when the text is wider than its cell rectangle; the last column
                        ' is drawn without trimming.
                        If i < dgvPrint.Columns.Count - 1 Then
                            DA.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            DA.Trimming = StringTrimming.None
                        End If
                        ' Non-empty DateTime cells are parsed from their displayed text and
                        ' reprinted as a short date, which drops any time part; empty date cells
                        ' are printed as they are shown.
                        If dgvPrint.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPrint.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString( _
                               Date.Parse(dgvPrint.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, newFont2, Brushes.Black, ColHeadR, DA)
                        Else
                            e.Graphics.DrawString( _
                               dgvPrint.Rows(lp).Cells(i).FormattedValue.ToString, newFont2, Brushes.Black, ColHeadR, DA)
                        End If
                        posX += colWidth
                    End If
                Next i
                posY += lineC
                posY += lineC
                With e.MarginBounds
                    posX = .Left
                End With
                count += 1
                ' Moves on to the next grid row; this value carries over to the next PrintPage
                ' call.
                lp += 1

            Loop

            ' Setting HasMorePages to True makes the PrintDocument call this handler again for
            ' another page, which resumes at row lp.
            If lp < dgvPrint.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'Draw Line
            Dim point3 As New Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim point4 As New Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, point3, point4)
            ' pc counts the pages of the current job, starting from the zero set before Print.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, newFont2, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, newFont2, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the StringFormat are created for each page, so they are disposed at the
            ' end of each call.
            DA.Dispose()
            newFont.Dispose()
            newFont3.Dispose()
            newFont2.Dispose()

        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to print transactions  "
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same job setup as dgvOrderLinesToPrint but for the preview grid. It resets the same lp and
    ''' pc counters, which dgvPreviewPrint_PrintPage then uses for its page breaks.
    ''' </summary>
    Private Sub dgvPreviewPrint()
        Dim printDoc As New Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf Me.dgvPreviewPrint_PrintPage
        Dim printDialog As New Windows.Forms.PrintDialog()
        printDialog.Document = printDoc
        Dim diaResult As Windows.Forms.DialogResult = printDialog.ShowDialog()
        If diaResult = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            printDoc.Print()
        End If
    End Sub

End Class
