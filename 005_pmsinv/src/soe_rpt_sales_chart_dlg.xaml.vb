' Charts new-sales trends for all customers or for one selected customer, using a table fetched
' from a remoting service. The date picker, the check boxes, the radio buttons and the day-step
' buttons all lead to loadPage, which turns the picker value into a date range, a day flag and an
' account id and hands them to loadChartData. loadChartData fetches the table, binds it to the
' chart with MonthName as categories, then applies fill, titles, axis and scale styling before
' drawing. The lf flag keeps all of this idle until Page_Loaded runs. The last fetched table stays
' in dtChartData for the Excel export.
Imports pms_inv.ErrorMsgWrite
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Navigation

Partial Public Class soe_rpt_sales_chart_dlg
    Inherits Page

    Private m_UserS As String
    ''' <summary>
    ''' Built from the protocol, server and port settings plus "/SrvMgr". loadChartData passes it to
    ''' Activator.GetObject on every load to get a fresh service proxy.
    ''' </summary>
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr" 'holds the uniform resource locator - url for webservice
    ''' <summary>
    ''' Replaced by a copy of the service result on each successful load. If no load has succeeded,
    ''' the Excel export sends whatever this table still holds.
    ''' </summary>
    Private dtChartData As New DataTable
    ''' <summary>
    ''' Zero (the Integer default) until Page_Loaded sets it to 1. loadPage and each reload handler
    ''' exit while it is zero, so events raised while the page is being built never query the
    ''' service.
    ''' </summary>
    Private lf As Integer
    Private fromDate As Date
    Private tillDate As Date
    ''' <summary>
    ''' Account chosen in the selection dialog, reset to 0 by the all-customers radio. loadPage
    ''' reads it only when RadioAllCustomers is unchecked.
    ''' </summary>
    Public m_AccountID As Integer
    Public m_AccountName As String
    ''' <summary>
    ''' Becomes the value-axis title. Set from settings for all customers or from the dialog for one
    ''' customer, and unset until one of those radio handlers runs.
    ''' </summary>
    Private currSymbol As String

    ''' <summary>
    ''' Kept only to be passed on to the customer selection dialog and to the service call in
    ''' loadChartData.
    ''' </summary>
    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' lf must be set before loadPage is called, because loadPage exits while lf is 0. Any failure
    ''' is reported through ErrorMsgWrite with the page title prepended.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As System.EventArgs)
        Try

            'initialise toolbar and status bar settings
            statBarSettings()
            lf = 1
            '
            loadPage()
        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Title + " , Error  - unable to load form  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try


    End Sub
    Private Sub statBarSettings()
        'purpose - to set StatusBar and Toolbar Settings for every form
        Try

        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Title + "  Error - unable to apply settings  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the navigation history, or goes to the relative
    ''' HomePage.xaml when there is no history.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' purpose of function is to close dialog box
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try


    End Sub


    ''' <summary>
    ''' Print and save both act on the chart as last drawn, not on a fresh query.
    ''' </summary>
    Private Sub btnPrintChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Manco.Chart.ChartUtilities.Print(Me.m_ChartControl)
    End Sub

    Private Sub btnSaveChartAsFile_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Manco.Chart.ChartUtilities.SaveImageToFile(Me.m_ChartControl)
    End Sub

    ''' <summary>
    ''' Exports the table from the most recent load, so it matches the chart only if that load
    ''' succeeded.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ExcelPrint As New pmsPrintFunctions.ExcelPrintData
        ExcelPrint.CopyToExcel(dtChartData, "")
    End Sub

    ''' <summary>
    ''' The currency symbol falls back to the settings value because the all-customers view has no
    ''' single account currency. Setting m_AccountID to 0 makes the reload below query every
    ''' customer.
    ''' </summary>
    Private Sub RadioAllCustomers_click(ByVal sender As Object, ByVal e As EventArgs)
        lblselectedCustomerName.Text = ""
        currSymbol = My.Settings.CurrencySymbol
        m_AccountID = 0
        'currency is based on receivables currency.
        loadPage()
    End Sub

    ''' <summary>
    ''' Opens the WinForms selection dialog modally. Only an OK result changes the symbol, label and
    ''' account and triggers a reload; cancelling keeps the previous selection and chart. The label
    ''' text, "id   name", later becomes the chart subtitle.
    ''' </summary>
    Private Sub RadioSelectCustomer_click(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As New frmSelectCustGLAccountDialog

        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.ShowDialog()

        If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            currSymbol = frm.CurrencySymbol
            lblselectedCustomerName.Text = frm.AccountID.ToString + "   " + frm.AccountName
            m_AccountID = frm.AccountID
            loadPage()
        End If
        frm.Dispose()
    End Sub

''' <summary>
''' Gives the whole control 15-unit rounded corners and a 2-wide blue border. Suspend/Resume groups
''' the changes into one layout pass.
''' </summary>
Public Sub SetControlFillProperties()
        Me.m_ChartControl.SuspendChartLayout()
        Me.m_ChartControl.Charts.ControlLayout.RadiusX = 15
        Me.m_ChartControl.Charts.ControlLayout.RadiusY = 15
        With Me.m_ChartControl.Charts.ControlLayout.Fill
            .ShowBorder = True
            .Border.Width = 2
            .Border.Brush.Color = Color.FromArgb(255, 118, 136, 221)
        End With
        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub


    ''' <summary>
    ''' Reuses the first existing title and footer, or creates them when there are none, so repeated
    ''' loads restyle one title instead of stacking new ones.
    ''' </summary>
    Public Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal fromDate As Date, ByVal tillDate As Date)

        Me.m_ChartControl.SuspendChartLayout()

        Dim title As Manco.Chart.Layouts.TextBlock = Nothing

        If (Me.m_ChartControl.Charts.ControlLayout.Titles.Count = 0) Then
            title = Me.m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
        Else
            title = Me.m_ChartControl.Charts.ControlLayout.Titles(0)
        End If

        ' In VB a string comparison treats Nothing as empty, so any non-empty subtitle gives a
        ' result such as "New Sales - All Customers".
        If Title2 > "" Then
            title.Text = Title1 + " - " + Title2
        Else
            title.Text = Title1
        End If

        title.TextAlignment = System.Windows.TextAlignment.Center

        With CType(title, Manco.Chart.Layouts.StyledLayoutComponent)

            .Style.Brush.Color = Colors.DarkBlue
            .Style.FontSize = 14
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Bold

            With .Style.Fill
                .Brush.Color = Colors.White
            End With
        End With

        With Me.m_ChartControl.Charts.ControlLayout.Footers
            .Location = 5   'location of the footer
            If (Me.m_ChartControl.Charts.ControlLayout.Footers.Count = 0) Then
                title = Me.m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()


            Else
                title = Me.m_ChartControl.Charts.ControlLayout.Footers(0)
            End If

            ' In day mode the footer shows a seven-day span ending on the picked day: fromDate
            ' minus 6 days, up to tillDate. For the 10th of a month it reads from the 4th till the
            ' 10th.
            If chk6Months.IsChecked = False Then
                title.Text = fromDate.AddDays(-6).ToShortDateString + "  till " + tillDate.ToShortDateString
            Else

                ' In six-month mode fromDate is the first of the picked month, and five months
                ' earlier starts the span. An August pick reads March till August, and a January
                ' pick starts from August of the previous year.
                title.Text = SharedFunctions.glPeriods.returnMonthName(fromDate.AddMonths(-5).Month) + " " + fromDate.AddMonths(-5).Year.ToString + "  till " + SharedFunctions.glPeriods.returnMonthName(tillDate.Month) + " " + tillDate.Year.ToString
            End If
        End With

        title.TextAlignment = System.Windows.TextAlignment.Center

        With CType(title, Manco.Chart.Layouts.StyledLayoutComponent)

            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 12
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
            With .Style.Fill
                .Brush.Color = Colors.White
            End With
        End With

        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub
    Public Sub ShowTitlesLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Titles, WindowStartupLocation.CenterScreen, Nothing)
    End Sub
    Public Sub ShowFootersLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Footers, WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    ''' <summary>
    ''' Styles the first chart's three axis titles, its legend, element labels, axis labels and
    ''' tooltips. The series-axis title is blanked, and the value-axis title shows the currency
    ''' symbol passed in.
    ''' </summary>
    Private Sub SetAxisProperties(ByVal curSymb As String)

        Dim axisTitle As Manco.Chart.Layouts.TextBlock
        Dim axisLabel As Manco.Chart.Layouts.Label
        Dim chartLegend As Manco.Chart.Layouts.Legend

        Me.m_ChartControl.SuspendChartLayout()

        axisTitle = CType(Me.m_ChartControl.Charts(0).Layout.Categories, Manco.Chart.Layouts.AxisDecoration).Title
        axisTitle.TextAlignment = System.Windows.TextAlignment.Center
        With CType(axisTitle, Manco.Chart.Layouts.StyledLayoutComponent)
            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 12
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
        End With

        axisTitle = CType(Me.m_ChartControl.Charts(0).Layout.SeriesList, Manco.Chart.Layouts.AxisDecoration).Title
        axisTitle.Text = ""
        'only one series is being shown, so only show one name in series grouping
        With CType(axisTitle, Manco.Chart.Layouts.StyledLayoutComponent)
            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 12
        End With
        axisTitle.TextAlignment = System.Windows.TextAlignment.Left
        With CType(axisTitle, Manco.Chart.Layouts.StyledLayoutComponent)
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
        End With

        axisTitle = CType(Me.m_ChartControl.Charts(0).Layout.Values, Manco.Chart.Layouts.AxisDecoration).Title
        axisTitle.Text = curSymb
        With CType(axisTitle, Manco.Chart.Layouts.StyledLayoutComponent)
            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 14
            .Style.Typeface.FontFamily = "Arial"
        End With
        axisTitle.TextAlignment = System.Windows.TextAlignment.Center
        With CType(axisTitle, Manco.Chart.Layouts.StyledLayoutComponent)
            .Style.Typeface.FontWeight = FontWeights.Bold
        End With

        chartLegend = Me.m_ChartControl.Charts(0).Layout.Legend
        chartLegend.Placement = Manco.Chart.Layouts.LegendPlacement.Left

        With CType(chartLegend, Manco.Chart.Layouts.StyledLayoutComponent)


            .Style.Brush.Color = Colors.Black

            With .Style.Fill
                ' Alpha 127 makes the legend background half-transparent white, so bars behind it
                ' stay visible.
                .Brush.Color = Color.FromArgb(127, 255, 255, 255)
                .ShowBorder = True
                .Border.Brush.Color = Colors.Red
                .Border.Width = 2
            End With

        End With

        With CType(chartLegend, Manco.Chart.Layouts.ShapedLayoutComponent)
            .ShapeDefinition.ShapeType = Manco.Chart.Layouts.ShapeType.DiamondUp
            .ShapeDefinition.RadiusX = 10
            .ShapeDefinition.RadiusY = 10
        End With
        ' Two rows and one column stack legend entries vertically at the left edge.
        chartLegend.Rows = 2
        chartLegend.Columns = 1

        With Me.m_ChartControl.Charts(0).Layout
            With .Element
                .Border.Brush.Color = Colors.White
                .Border.Width = 2
                .ShowShadow = True
                .UseBevelEffect = True
                .UseSeriesColor = True
                .ShowValues = True

                With CType(.ElementLabel, Manco.Chart.Layouts.StyledLayoutComponent)
                    .Style.Typeface.FontFamily = "Arial"
                    .Style.FontSize = 11
                    .Style.Brush.Color = Colors.Black
                End With

                ' Rotation is assigned twice; the final 0 leaves labels horizontal. N1 shows one
                ' decimal, so 1234.56 is shown as 1,234.6 under a comma-grouping culture.
                With CType(.ElementLabel, Manco.Chart.Layouts.Label)
                    .Rotation = 90
                    .Format = "{0:N1}"
                    .Rotation = 0
                End With

                With CType(.ElementLabel, Manco.Chart.Layouts.StyledLayoutComponent)
                    With .Style.Fill
                        .Brush.Color = Colors.White
                    End With
                End With
            End With

            axisLabel = CType(.Categories, Manco.Chart.Layouts.AxisDecoration).Label
            axisLabel.Format = "{0}"

            With CType(axisLabel, Manco.Chart.Layouts.StyledLayoutComponent)
                .Style.FontSize = 12
                .Style.Brush.Color = Colors.Black
                .Style.Typeface.FontFamily = "Arial"
                .Style.Typeface.FontWeight = FontWeights.Normal
            End With

            axisLabel.Rotation = 0

            axisLabel = CType(.Values, Manco.Chart.Layouts.AxisDecoration).Label
            ' N0 rounds value-axis labels to whole numbers, so 1234.56 is shown as 1,235.
            axisLabel.Format = "{0:N0}"

            With CType(axisLabel, Manco.Chart.Layouts.StyledLayoutComponent)
                .Style.FontSize = 11
                .Style.Brush.Color = Colors.Black
                .Style.Typeface.FontFamily = "Arial"
                .Style.Typeface.FontWeight = FontWeights.Normal
            End With

            axisLabel.Rotation = 0


            With CType(.SeriesList, Manco.Chart.Layouts.DimensionDecoration)
                With .Tooltip
                    ' Series tooltips show the series name and its value with two decimals.
                    .Format = "{0} - {1:N2}"
                End With
            End With

            With CType(.Values, Manco.Chart.Layouts.DimensionDecoration)
                With .Tooltip
                    ' Value tooltips combine the category, the series and the value with two
                    ' decimals.
                    .Format = "{0}, {1} - {2:N2}"
                End With
            End With

        End With

        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub
    ''' <summary>
    ''' A scale minimum of 0 keeps bars anchored at zero even when every value is large. Light-gray
    ''' major grid lines mark the value steps.
    ''' </summary>
    Public Sub SetScaleProperties()

        Me.m_ChartControl.SuspendChartLayout()

        With Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Scale
            .Min = 0

        End With

        With Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Grid
            .ValueMajor = True
            .ValueMajorColor = Colors.LightGray

        End With

        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub

    ''' <summary>
    ''' Opens the chart library's editor for the element layout, centred on screen. Changes made
    ''' there last only until the next load restyles the element.
    ''' </summary>
    Public Sub ShowElementLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element, WindowStartupLocation.CenterScreen, Nothing)
    End Sub
    Public Sub ShowElementLabelLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the library editor for the control fill. The next SetControlFillProperties call
    ''' overwrites these edits.
    ''' </summary>
    Public Sub ShowControlFillLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Fill, WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    ''' <summary>
    ''' Previous and Next only change the picker value, so they reach loadPage through this handler.
    ''' </summary>
    Private Sub wfdateTimeFromPicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles wfdateTimeFromPicker.ValueChanged
        'nothing is loaded until the page has finished loading
        If lf = 0 Then
            Exit Sub
        End If


        loadPage()
    End Sub

    ''' <summary>
    ''' Marking the event handled stops the click from bubbling to parent elements after the reload.
    ''' </summary>
    Private Sub chkAllCustomers_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If

        loadPage()
        e.Handled = True
    End Sub

    Private Sub chk6Months_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If

        loadPage()
        e.Handled = True
    End Sub


    ''' <summary>
    ''' In six-month mode a one-day step changes the chart only when it crosses into another month,
    ''' because loadPage rounds the range to the picked month.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As EventArgs)
        wfdateTimeFromPicker.Value = wfdateTimeFromPicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs)
        wfdateTimeFromPicker.Value = wfdateTimeFromPicker.Value.AddDays(1)
    End Sub


    ''' <summary>
    ''' Day mode covers the picked day from 00:00:00 to 23:59:59 and sends days = 1. Six-month mode
    ''' covers the picked calendar month and sends -6. For a leap-year February, DaysInMonth gives
    ''' 29, so ToDate is the 29th at 23:59:59.
    ''' </summary>
    Private Sub loadPage()
        'Refresh the chart data
        If lf = 0 Then
            Exit Sub
        End If

        Dim AccountID As Integer
        Dim days As Integer = 1
        Dim fromDate, ToDate As DateTime
        If chk6Months.IsChecked = False Then
            fromDate = New DateTime(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, wfdateTimeFromPicker.Value.Day, 0, 0, 0)
            ToDate = New DateTime(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, wfdateTimeFromPicker.Value.Day, 23, 59, 59)
        Else
            days = -6
            fromDate = New DateTime(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, 1, 0, 0, 0)
            Dim y As Integer = wfdateTimeFromPicker.Value.Year
            Dim m As Integer = wfdateTimeFromPicker.Value.Month
            Dim d As Integer = DateTime.DaysInMonth(y, m)
            ToDate = New DateTime(y, m, d, 23, 59, 59)
        End If

        ' 0 selects all customers. A selected account is used only when the all-customers radio is
        ' not checked.
        AccountID = 0
        If RadioAllCustomers.IsChecked = False Then
            AccountID = m_AccountID
        End If

        loadChartData(fromDate, ToDate, AccountID, days)

    End Sub


    ''' <summary>
    ''' Any failure while fetching, binding or styling leaves the previous chart on screen and is
    ''' reported through ErrorMsgWrite.
    ''' </summary>
    Private Sub loadChartData(ByVal fromDate As DateTime, ByVal tillDate As DateTime, ByVal AccountID As Integer, ByVal days As Integer)
        'purpose - to load the sales trend data and draw the chart

        Dim tblColumn As DataColumn
        Dim xname As DataColumn
        Dim tblColumnlist As List(Of DataColumn)
        Dim DataSource As Manco.Chart.Data.IChartDataSource

        Try

            ' Each load builds its own proxy from locationURI, so a changed connection setting
            ' applies from the next load after a restart that rereads the settings.
            Dim orderEntry As rem_gen.IorderEntry = DirectCast(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)

            dtChartData.Clear()


            Dim SQLPARAM As New rem_gen.dtDSParameters
            SQLPARAM.Date1 = fromDate
            SQLPARAM.Date2 = tillDate
            SQLPARAM.AccountID = AccountID
            SQLPARAM.intEntity = days     '< 0 , 0 for today, > 0
            SQLPARAM.strEntity = "sales"

            ' Works on a copy of the returned table, so later clears and exports act on the page's
            ' own copy.
            dtChartData = orderEntry.loadSalesTrends(SQLPARAM, My.Settings.UserID, m_UserS).Copy

            xname = Nothing


            tblColumnlist = New List(Of DataColumn)
            ' The MonthName column becomes the category labels, and every other column becomes its
            ' own series, in the service's column order.
            For Each tblColumn In dtChartData.Columns

                If tblColumn.ColumnName = "MonthName" Then
                    xname = tblColumn
                Else
                    tblColumnlist.Add(tblColumn)
                End If

            Next

            ' Rows orientation makes each table row one category along the axis, labelled with the
            ' plain "{0}" format.
            DataSource = New Manco.Chart.Data.DataTableDataSource(dtChartData, Manco.Chart.Data.DataOrientation.Rows, _
               xname, tblColumnlist, "{0}")

            m_ChartControl.Charts(0).LoadData(DataSource, False, True)

            'Setup control properties
            SetControlFillProperties()

            ' The subtitle is "All Customers" or the label text set by the selection dialog.
            If RadioAllCustomers.IsChecked = True Then
                SetupTitlesAndFooters("New Sales", "All Customers", fromDate, tillDate)
            Else
                SetupTitlesAndFooters("New Sales", lblselectedCustomerName.Text, fromDate, tillDate)
            End If


            ' Styling runs after LoadData so that it applies to the axes and legend of the newly
            ' loaded data.
            SetAxisProperties(currSymbol)
            SetScaleProperties()

            'Setup control layout
            m_ChartControl.Draw()

            ' Restores the default WinForms cursor once drawing has finished.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Title + ",  Error - unable to load ageing invoice data"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try

    End Sub


End Class
