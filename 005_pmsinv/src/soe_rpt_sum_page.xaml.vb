' Shows one month of sales summaries in a grid, grouped by customer type, region, item category or
' user name according to the selected tab, and lets the user print or export the result.
' Page_Loaded first fills two caches: customer attributes from the server, and item attributes
' from a local XML file or the server. It then sets the lf flag and loads the current tab. Each
' load fetches raw report rows for the picked month through a remoting proxy into dgv1, then a
' grouping routine reads those raw grid rows and rebinds dgv1 to a summary table. Printing walks
' the bound grid page by page using the lp and pc fields.
Imports System.Data
Imports System.Web
Imports System.Windows.Threading
Imports rem_gen
Imports SharedFunctions.glPeriods
Imports System.Drawing.Printing
Imports System.Windows.Forms.PrintDialog
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Security.Cryptography
Imports System.Drawing.Drawing2D
Imports Forms = System.Windows.Forms
Imports TabItem = System.Windows.Controls.TabItem

Public Partial Class soe_rpt_sum_page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Print state kept across PrintPage calls: lp is the index of the next grid row to print and
    ''' pc the number of the last page printed; printGrid sets both to zero before each print job.
    ''' </summary>
    Private lp, pc As Integer
    ''' <summary>
    ''' Second credential passed with the user ID to every server call here; it must be set through
    ''' UserS before the page loads, because Page_Loaded already makes server calls with it.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Load flag: stays 0 until Page_Loaded has filled the caches and styled the grid, so picker
    ''' and tab events raised during initialization do not trigger a report load; it is set to 1 and
    ''' never cleared.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Customer attribute tables from the server, fetched once; getTotals uses table 0 as the list
    ''' of customer types and table 2 as the list of regions.
    ''' </summary>
    Private dsDetails As New DataSet
    ''' <summary>
    ''' Item attribute tables, read from the local XML file or the server; table 0 supplies the item
    ''' types used for the item category summary.
    ''' </summary>
    Private dsAttributesCache As New DataSet

    Public WriteOnly Property UserS As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()


    End Sub


    ''' <summary>
    ''' Order matters: the caches must exist before loadPage because the grouping routines copy
    ''' their tables, and lf must be set before loadPage, which returns at once while lf is 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        detailsSectionLoad()

        loadValueRanges()
        setdg_Style()
        lf = 1 'dataloaded

        Dim selected As TabItem = DirectCast(TabControlCompany.SelectedItem, TabItem)
        loadPage(selected.Name.ToString)


    End Sub

    Private Sub statBarSettings()
        Try


        Catch ex As Exception
            Dim msg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Sub


    ''' <summary>
    ''' Shows the admin form modally and disposes it once it closes, whatever result the dialog
    ''' returns.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim adminFrm As New frmAdmin
        If adminFrm.ShowDialog = Forms.DialogResult.OK Then

        End If
        adminFrm.Dispose()

    End Sub

    ''' <summary>
    ''' Goes back in the navigation journal when possible, otherwise to the home page; a failure is
    ''' logged rather than raised.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to close"

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try


    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub


    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'display splash screen with user information
        Dim sf As New frmAbout
        sf.Show()

    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        getHelpFile()
    End Sub

    ''' <summary>
    ''' The single-string Uri constructor needs the manualURL setting to hold an absolute URI, so an
    ''' invalid value throws and is logged here. The final True asks the navigation service to
    ''' sandbox the external content.
    ''' </summary>
    Private Sub getHelpFile()
        Try

            Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ns.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to load help file url "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try


    End Sub

    'close window with no further processing
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to close"

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ' output datatable to excel
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Exports whatever table dgv1 is bound to at the moment, which after a load is the grouped
        ' summary table, not the raw server rows.
        Dim objData As New pmsPrintFunctions.ExcelPrintData
        objData.CopyToExcel(DirectCast(dgv1.DataSource, DataTable), "")
    End Sub
    'print datatable
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        printGrid()


    End Sub
    '    ----------------------------------- Print sales summaries ---------------------------------------

    Private Sub printGrid()

        Dim printDoc As New PrintDocument
        ' Portrait is only the default; the print dialog can still change page settings before
        ' printing.
        printDoc.DefaultPageSettings.Landscape = False
        Dim dlg As System.Windows.Forms.PrintDialog
        Dim result As System.Windows.Forms.DialogResult
        Dim seTab As TabItem
        seTab = DirectCast(TabControlCompany.SelectedItem, TabItem)

        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage

        dlg = New Forms.PrintDialog
        dlg.Document = printDoc

        result = dlg.ShowDialog

        If result = Forms.DialogResult.OK Then

            ' Resetting the row cursor and page counter lets printDoc_PrintPage carry on across
            ' pages from where the previous page stopped, while each new job restarts from row 0
            ' and page 1.
            lp = 0
            pc = 0
            printDoc.Print()
        End If

    End Sub

    ''' <summary>
    ''' Called once per page by the print job. Each page repeats the account header, tab title,
    ''' filter caption and column headers, then prints rows from lp onward until the page is full or
    ''' the grid runs out, advancing lp as it goes.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim hdrfnt As Font = New Font("Times New Roman", 14, FontStyle.Bold)
            Dim prnfont As Font = New Font("Arial", 10)
            Dim prnfontsm As Font = New Font("Arial", 7)
            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top

            Dim lineHeightsm As Single = prnfontsm.GetHeight(e.Graphics)
            Dim lineHeight As Single = prnfont.GetHeight(e.Graphics)


            e.Graphics.DrawString(My.Settings.AccountName, hdrfnt, Brushes.Black, xPos, yPos)

            yPos += lineHeight
            yPos += lineHeight

            Dim selected As TabItem = DirectCast(TabControlCompany.SelectedItem, TabItem)

            e.Graphics.DrawString("Sales Summaries - " & selected.Header.ToString, prnfont, Brushes.Black, xPos, yPos)
            yPos += lineHeight
            yPos += lineHeightsm

            e.Graphics.DrawString("filter: " & txtCaptionText.Text, prnfontsm, Brushes.Black, xPos, yPos)
            yPos += lineHeight

            Dim ulPos As Point = New Point(e.MarginBounds.Left, yPos)
            Dim ulPosr As Point = New Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(Pens.Black, ulPos, ulPosr)
            yPos += lineHeightsm


            ' Only visible columns get space, so the margin width is split evenly among them; for
            ' example a margin width of 650 with 5 visible columns gives 130 per column.
            Dim clmnCount As Integer = 0
            For xind As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(xind).Visible = True Then
                    clmnCount += 1
                End If
            Next
            Dim clmWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            clmWidth = CInt(clmWidth / clmnCount)
            ' print column clmnTitle
            For xind As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(xind).Visible = True Then

                    e.Graphics.DrawString(dgv1.Columns(xind).HeaderText.ToString, prnfontsm, Brushes.Black, xPos, yPos)


                    xPos += clmWidth

                End If

            Next
            yPos += lineHeight

            xPos = e.MarginBounds.Left


            Dim format2 As New StringFormat
            Dim linesPerPage As Single = 0
            ' Each data row takes two small-font line heights. With a margin bottom of 1000, yPos
            ' 200 and a small line height of 11, (1000 - 25 - 200) / 22 is about 35.2, so 35 rows
            ' fit; the 25 units keep rows clear of the footer rule drawn 15 units above the margin
            ' bottom.
            linesPerPage = CInt((e.MarginBounds.Bottom - 25 - yPos) / (lineHeightsm + lineHeightsm))
            Dim rectan As RectangleF

            Dim lnCount As Integer = 0
            While lnCount < linesPerPage

                ' lp carries over between pages, so the loop stops early on the last page once
                ' every grid row has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                For xind As Integer = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(xind).Visible = True Then


                        rectan = New RectangleF(xPos, yPos, clmWidth, lineHeightsm)

                        ' Cells are clipped to their column rectangle; every column except the one
                        ' at the last index gets an ellipsis when its text overflows.
                        If xind < dgv1.Columns.Count - 1 Then
                            format2.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            format2.Trimming = StringTrimming.None
                        End If
                        ' Date cells are reparsed from their formatted text and printed as short
                        ' dates; empty date cells take the plain branch and print as blank text.
                        If dgv1.Rows(lp).Cells(xind).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(xind).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(xind).FormattedValue.ToString).ToShortDateString, prnfontsm, Brushes.Black, rectan, format2)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(xind).FormattedValue.ToString, prnfontsm, Brushes.Black, rectan, format2)
                        End If


                        xPos += clmWidth
                    End If
                Next
                yPos += lineHeightsm
                yPos += lineHeightsm
                xPos = e.MarginBounds.Left
                lnCount += 1

                lp += 1

            End While

            ' Requesting another page makes the print job call this handler again, continuing from
            ' the current lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            Dim Pinitial As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim Pfinal As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(Pens.Black, Pinitial, Pfinal)

            ' pc counts pages across calls, so the footer numbers pages 1, 2, 3 and so on within
            ' one job.
            pc += 1

            e.Graphics.DrawString("Page: " & pc.ToString, prnfontsm, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, prnfontsm, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            format2.Dispose()
            hdrfnt.Dispose()
            prnfont.Dispose()
            prnfontsm.Dispose()


        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to print transactions  "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Fetches customer attributes only while dsDetails has no tables, so the server is asked once
    ''' per page instance. On failure it logs, returns False and leaves dsDetails empty; the
    ''' customer type and region groupings then fail inside getTotals and are logged there.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean

        Try


            If dsDetails.Tables.Count = 0 Then
                Dim remoteDetails As IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)

                ' Copy gives the page its own DataSet, separate from the one returned by the proxy
                ' call.
                dsDetails = remoteDetails.Attributes(My.Settings.UserID, m_UserS).Copy
            End If

        Catch ex As Exception

            Dim msg As String = Me.Title & " , Error  - unable to load customer attributes "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True


    End Function

    ''' <summary>
    ''' Prefers the local inv_attributes.xml file, so once that file exists the server is not asked
    ''' again for item attributes. A missing file or a read error falls back to
    ''' getItemValueRangesDB, which also rewrites the file.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        Try
            ' The wait cursor set here is put back to default by loadPage, which Page_Loaded calls
            ' afterwards.
            Forms.Cursor.Current = Forms.Cursors.WaitCursor

            Try        ' read attributes file 
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then

                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
                Else
                    getItemValueRangesDB()
                End If
            Catch ex As Exception

                Dim msg1 As String = Me.Title & " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(msg1, ex.Message, True)
                getItemValueRangesDB()
            End Try


        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Clears the cache and replaces it with a copy of the server's item type data. It then writes
    ''' the data with its schema to inv_attributes.xml so a later load can read the column types
    ''' back. A failed save is logged but still returns True, since the in-memory cache is already
    ''' filled.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean

        Try


            Me.dsAttributesCache.Clear()

            Dim roAdmin As Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)

            dsAttributesCache = roAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            Try        ' save attributes file locally
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)

            Catch ex As Exception

                Dim msg1 As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(msg1, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim msg As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Any month change reloads the current tab, including the changes made by the previous and
    ''' next buttons.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then
            Return
        End If

        Dim selected As TabItem = DirectCast(TabControlCompany.SelectedItem, TabItem)

        loadPage(selected.Name.ToString)

    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting the picker raises ValueChanged, which reloads the report. AddMonths clamps the
        ' day, so the 31st moving into a 30-day month becomes the 30th; only year and month are
        ' used by the report.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(+1)
    End Sub

    ''' <summary>
    ''' Switching tabs reloads the report for the newly selected tab and the current month.
    ''' </summary>
    Private Sub TabControlCompany_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then
            Return
        End If

        Dim selected As TabItem = DirectCast(TabControlCompany.SelectedItem, TabItem)

        loadPage(selected.Name.ToString)


    End Sub


    ''' <summary>
    ''' Maps the tab's control name to the attribute key sent to the server; an unrecognized tab
    ''' name loads nothing and leaves the grid as it was.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then
            Return
        End If


        Forms.Cursor.Current = Forms.Cursors.WaitCursor

        If tabName = "TabPageCustType" Then
            loadbyAttribute("cat", tabName)
        ElseIf tabName = "TabPageCustRegion" Then
            loadbyAttribute("reg", tabName)
        ElseIf tabName = "TabPageItemType" Then
            loadbyAttribute("item_type", tabName)
        ElseIf tabName = "TabPageUserName" Then
            loadbyAttribute("username", tabName)
        ElseIf tabName = "TabPageRetReg" Then
            loadbyAttribute("retReg", tabName)

        End If

        Forms.Cursor.Current = Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' AutoGenerateColumns lets every rebinding in the load routines build columns from the bound
    ''' table, and Fill sizes them to the grid width; the grid is read-only and selects whole rows.
    ''' </summary>
    Private Sub setdg_Style()

        With Me.dgv1
            .Columns.Clear()

            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With

    End Sub


    ''' <summary>
    ''' Fetches the raw report rows for the month and attribute and binds them to dgv1. It then
    ''' hands over to a grouping routine that reads those raw grid rows and rebinds dgv1 to a
    ''' summary. The caption total is computed afterwards from the summary rows.
    ''' </summary>
    Private Sub loadbyAttribute(ByVal Attribute As String, ByVal tabname As String)
        Try
            Dim cri As New rem_gen.dtDSParameters
            With cri
                ' The range covers the whole month of the picked date: a date in a 30-day month
                ' gives day 1 at 00:00:00 through day 30 at 23:59:59.
                .Date1 = New Date(CDate(wfdateTimePicker.Value).Year, CDate(wfdateTimePicker.Value).Month, 1, 0, 0, 0)
                .Date2 = New Date(CDate(wfdateTimePicker.Value).Year, CDate(wfdateTimePicker.Value).Month, DateTime.DaysInMonth(CDate(wfdateTimePicker.Value).Year, CDate(wfdateTimePicker.Value).Month), 23, 59, 59)
                .AccountID = 0
                .strEntity = Attribute
            End With
            Dim remoteRep As IcustReports = CType(Activator.GetObject(GetType(rem_gen.IcustReports), locationURI), rem_gen.IcustReports)

            ' The raw binding must come before getTotals or getUserNameTotals, since they read raw
            ' cells such as CustomerType, Region, Category, UserName, NetSales, Shipping and Tax
            ' straight from dgv1.
            dgv1.DataSource = remoteRep.rptAttributes(cri, My.Settings.UserID, m_UserS)
            Dim attLabel As String = ""
            If Attribute = "cat" Then
                attLabel = "Customer Type"
                ' After getTotals, dgv1 holds one row per customer type, and the caption total
                ' adds net sales, shipping and tax over those rows; rows of 100.00/5.00/8.00 and
                ' 50.00/0.00/4.00 give 167.00.
                getTotals(Attribute)
                Dim totVal As Decimal
                For clmnIn As Integer = 0 To dgv1.Rows.Count - 1
                    totVal = dgv1.Rows(clmnIn).Cells("NetSales").Value + totVal + dgv1.Rows(clmnIn).Cells("Shipping").Value + dgv1.Rows(clmnIn).Cells("Tax").Value
                Next
                txtCaptionText.Text = returnMonthName(CDate(wfdateTimePicker.Value).Month) & " " & CDate(wfdateTimePicker.Value).Year.ToString & "   Total Value: " & My.Settings.CurrencySymbol & " " & totVal.ToString("N2")
            ElseIf Attribute = "reg" Then
                attLabel = "Region"
                getTotals(Attribute)
                Dim totVal As Decimal
                For clmnIn As Integer = 0 To dgv1.Rows.Count - 1
                    totVal = dgv1.Rows(clmnIn).Cells("NetSales").Value + totVal + dgv1.Rows(clmnIn).Cells("Shipping").Value + dgv1.Rows(clmnIn).Cells("Tax").Value
                Next
                txtCaptionText.Text = returnMonthName(CDate(wfdateTimePicker.Value).Month) & " " & CDate(wfdateTimePicker.Value).Year.ToString & "   Total Value: " & My.Settings.CurrencySymbol & " " & totVal.ToString("N2")

            ElseIf Attribute = "item_type" Then
                attLabel = "Item Category"
                ' The item category summary has only a NetSales column, so the caption shows net
                ' value rather than total value.
                getTotals(Attribute)
                Dim totVal As Decimal
                For clmnIn As Integer = 0 To dgv1.Rows.Count - 1
                    totVal = dgv1.Rows(clmnIn).Cells("NetSales").Value + totVal
                Next
                txtCaptionText.Text = returnMonthName(CDate(wfdateTimePicker.Value).Month) & " " & CDate(wfdateTimePicker.Value).Year.ToString & "   Net Value: " & My.Settings.CurrencySymbol & " " & totVal.ToString("N2")

            ElseIf Attribute = "username" Then
                attLabel = "UserName"
                ' User name totals come from getUserNameTotals instead of getTotals; as with item
                ' categories, only net sales are summed.
                getUserNameTotals()
                Dim totVal As Decimal
                For clmnIn As Integer = 0 To dgv1.Rows.Count - 1
                    totVal = dgv1.Rows(clmnIn).Cells("NetSales").Value + totVal
                Next
                txtCaptionText.Text = returnMonthName(CDate(wfdateTimePicker.Value).Month) & " " & CDate(wfdateTimePicker.Value).Year.ToString & "   Net Value: " & My.Settings.CurrencySymbol & " " & totVal.ToString("N2")

            ElseIf Attribute = "retReg" Then
                ' retReg is grouped against the same region list as reg, so it reuses the Region
                ' label; only the report rows from the server differ, chosen by the attribute key.
                attLabel = "Region"
                getTotals(Attribute)
                Dim totVal As Decimal
                For clmnIn As Integer = 0 To dgv1.Rows.Count - 1
                    totVal = dgv1.Rows(clmnIn).Cells("NetSales").Value + totVal + dgv1.Rows(clmnIn).Cells("Shipping").Value + dgv1.Rows(clmnIn).Cells("Tax").Value
                Next
                txtCaptionText.Text = returnMonthName(CDate(wfdateTimePicker.Value).Month) & " " & CDate(wfdateTimePicker.Value).Year.ToString & "   Total Value: " & My.Settings.CurrencySymbol & " " & totVal.ToString("N2")


            End If

        Catch ex As Exception

            Dim msg As String = Me.Title & ",unable to load customer attribute details." & Attribute
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Builds a summary table by copying an attribute list and, for each of its rows, summing the
    ''' matching raw grid rows; a list entry with no matching grid rows gets 0.00. Totals are stored
    ''' as N2-formatted strings, and the summary replaces the raw rows in dgv1.
    ''' </summary>
    Private Sub getTotals(ByVal Attrib As String)
        Try
            If Attrib = "cat" Then
                Dim groupedPeriod As DataTable = dsDetails.Tables(0).Copy
                ' These columns are strings because they hold formatted text; Total is the sum of
                ' the three amounts, so 100.00 + 5.00 + 8.00 gives 113.00.
                groupedPeriod.Columns.Add("NetSales", GetType(String))

                groupedPeriod.Columns.Add("Shipping", GetType(String))
                groupedPeriod.Columns.Add("Tax", GetType(String))
                groupedPeriod.Columns.Add("Total", GetType(String))
                For i As Integer = 0 To groupedPeriod.Rows.Count - 1
                    Dim totNetsales As Decimal = 0
                    Dim totShipping As Decimal = 0
                    Dim totTax As Decimal = 0
                    For j As Integer = 0 To dgv1.Rows.Count - 1
                        ' Case-sensitive, culture-sensitive comparison of the raw cell with the
                        ' list entry; the nested loops cost list rows times grid rows.
                        If String.Compare(dgv1.Rows(j).Cells("CustomerType").Value, groupedPeriod.Rows(i)("CustomerType")) = 0 Then
                            totNetsales += dgv1.Rows(j).Cells("NetSales").Value
                            totShipping += dgv1.Rows(j).Cells("Shipping").Value
                            totTax += dgv1.Rows(j).Cells("Tax").Value
                        End If
                    Next
                    groupedPeriod.Rows(i)("Tax") = totTax.ToString("N2")
                    groupedPeriod.Rows(i)("Shipping") = totShipping.ToString("N2")
                    groupedPeriod.Rows(i)("NetSales") = totNetsales.ToString("N2")
                    groupedPeriod.Rows(i)("Total") = (totNetsales + totShipping + totTax).ToString("N2")
                Next
                groupedPeriod.AcceptChanges()
                ' Hiding the ID column keeps it out of the columns the grid generates, and so out
                ' of the display and the printout.
                groupedPeriod.Columns("CustomerTypeID").ColumnMapping = MappingType.Hidden
                ' Clearing the data source first makes the grid drop the raw columns before it
                ' generates columns from the summary table.
                dgv1.DataSource = Nothing
                dgv1.DataSource = groupedPeriod
            ElseIf Attrib = "reg" Then

                Dim grouptdPeriod As DataTable = dsDetails.Tables(2).Copy
                grouptdPeriod.Columns.Add("NetSales", GetType(String))

                grouptdPeriod.Columns.Add("Shipping", GetType(String))
                grouptdPeriod.Columns.Add("Tax", GetType(String))
                grouptdPeriod.Columns.Add("Total", GetType(String))
                For i As Integer = 0 To grouptdPeriod.Rows.Count - 1
                    Dim totNetsales As Decimal = 0
                    Dim totShipping As Decimal = 0
                    Dim totTax As Decimal = 0
                    For j As Integer = 0 To dgv1.Rows.Count - 1
                        If String.Compare(dgv1.Rows(j).Cells("Region").Value, grouptdPeriod.Rows(i)("Region")) = 0 Then
                            totNetsales += dgv1.Rows(j).Cells("NetSales").Value
                            totShipping += dgv1.Rows(j).Cells("Shipping").Value
                            totTax += dgv1.Rows(j).Cells("Tax").Value
                        End If
                    Next
                    grouptdPeriod.Rows(i)("Tax") = totTax.ToString("N2")
                    grouptdPeriod.Rows(i)("Shipping") = totShipping.ToString("N2")
                    grouptdPeriod.Rows(i)("NetSales") = totNetsales.ToString("N2")
                    grouptdPeriod.Rows(i)("Total") = (totNetsales + totShipping + totTax).ToString("N2")
                Next
                grouptdPeriod.AcceptChanges()
                grouptdPeriod.Columns("RegionID").ColumnMapping = MappingType.Hidden
                dgv1.DataSource = Nothing
                dgv1.DataSource = grouptdPeriod
            ElseIf Attrib = "item_type" Then
                ' Item categories come from the attribute cache rather than the customer details,
                ' matched by the raw rows' Category against ItemType.
                Dim groupedItems As DataTable = dsAttributesCache.Tables(0).Copy
                groupedItems.Columns.Add("ItemCategory", GetType(String))
                groupedItems.Columns.Add("NetSales", GetType(String))
                For i As Integer = 0 To groupedItems.Rows.Count - 1
                    Dim totSales As Decimal = 0

                    For j As Integer = 0 To dgv1.Rows.Count - 1
                        If String.Compare(dgv1.Rows(j).Cells("Category").Value, groupedItems.Rows(i)("ItemType")) = 0 Then
                            totSales += dgv1.Rows(j).Cells("NetSales").Value
                        End If
                    Next
                    ' ItemType is copied into ItemCategory so the visible column carries that
                    ' header, while the original ItemType and ItemTypeID columns are hidden below.
                    groupedItems.Rows(i)("ItemCategory") = groupedItems.Rows(i)("ItemType")
                    groupedItems.Rows(i)("NetSales") = totSales.ToString("N2")
                Next
                groupedItems.AcceptChanges()
                groupedItems.Columns("ItemTypeID").ColumnMapping = MappingType.Hidden
                groupedItems.Columns("ItemType").ColumnMapping = MappingType.Hidden


                dgv1.DataSource = Nothing
                dgv1.DataSource = groupedItems

            ElseIf Attrib = "retReg" Then
                Dim grouptdPeriod As DataTable = dsDetails.Tables(2).Copy
                grouptdPeriod.Columns.Add("NetSales", GetType(String))

                grouptdPeriod.Columns.Add("Shipping", GetType(String))
                grouptdPeriod.Columns.Add("Tax", GetType(String))
                grouptdPeriod.Columns.Add("Total", GetType(String))
                For i As Integer = 0 To grouptdPeriod.Rows.Count - 1
                    Dim totNetsales As Decimal = 0
                    Dim totShipping As Decimal = 0
                    Dim totTax As Decimal = 0
                    For j As Integer = 0 To dgv1.Rows.Count - 1
                        If String.Compare(dgv1.Rows(j).Cells("Region").Value, grouptdPeriod.Rows(i)("Region")) = 0 Then
                            totNetsales += dgv1.Rows(j).Cells("NetSales").Value
                            totShipping += dgv1.Rows(j).Cells("Shipping").Value
                            totTax += dgv1.Rows(j).Cells("Tax").Value
                        End If
                    Next
                    grouptdPeriod.Rows(i)("Tax") = totTax.ToString("N2")
                    grouptdPeriod.Rows(i)("Shipping") = totShipping.ToString("N2")
                    grouptdPeriod.Rows(i)("NetSales") = totNetsales.ToString("N2")
                    grouptdPeriod.Rows(i)("Total") = (totNetsales + totShipping + totTax).ToString("N2")
                Next
                grouptdPeriod.AcceptChanges()
                grouptdPeriod.Columns("RegionID").ColumnMapping = MappingType.Hidden
                dgv1.DataSource = Nothing
                dgv1.DataSource = grouptdPeriod

            End If

        Catch ex As Exception

            Dim msg As String = Me.Title & ",unable to get totals (" & Attrib & ")"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try

    End Sub


    ''' <summary>
    ''' Builds the user list from the raw grid itself instead of an attribute table. The first pass
    ''' adds a row whenever the name differs from the previous grid row, so each run of consecutive
    ''' equal names yields one row. The second pass sums NetSales over every grid row with that
    ''' name.
    ''' </summary>
    Private Sub getUserNameTotals()
        Try
            Dim groupd As New DataTable
            groupd.Columns.Add("UserName", GetType(String))
            groupd.Columns.Add("NetSales", GetType(String))
            Dim rowIndex As Integer = 0
            Dim rowName As String = ""
            For i As Integer = rowIndex To dgv1.Rows.Count - 1

                If (rowName <> dgv1.Rows(i).Cells("UserName").Value) Then
                    ' if new user add unique row
                    Dim newUserRow As DataRow = groupd.NewRow
                    newUserRow("UserName") = dgv1.Rows(i).Cells("UserName").Value
                    ' Zero until the second pass overwrites it with the formatted total.
                    newUserRow("NetSales") = 0
                    groupd.Rows.Add(newUserRow)
                    rowName = dgv1.Rows(i).Cells("UserName").Value
                End If
            Next
            For i As Integer = 0 To groupd.Rows.Count - 1


                Dim totNetsales As Decimal = 0

                For j As Integer = 0 To dgv1.Rows.Count - 1
                    If String.Compare(dgv1.Rows(j).Cells("UserName").Value, groupd.Rows(i)("UserName")) = 0 Then
                        totNetsales += dgv1.Rows(j).Cells("NetSales").Value
                    End If
                Next
                groupd.Rows(i)("UserName") = groupd.Rows(i)("UserName")
                groupd.Rows(i)("NetSales") = totNetsales.ToString("N2")

            Next
            groupd.AcceptChanges()
            ' Binding the summary replaces the raw rows, so the caption total in loadbyAttribute
            ' is summed over one row per listed user.
            dgv1.DataSource = groupd
        Catch ex As Exception

            Dim msg As String = Me.Title & ",unable to get user name totals"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try

    End Sub
End Class
