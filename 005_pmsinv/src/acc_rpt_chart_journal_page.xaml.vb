' Charts accounting figures from a remote report service as a bar chart. One chart shows monthly
' journal trends per tab and the other shows invoice ageing. Tab changes and date-picker changes
' go through loadPage, which widens the pickers to whole months and passes control to
' loadChartDataJournal or loadChartDataAgeing. Each loader gets a DataTable through a remoting
' proxy at locationURI, picks a category column and series columns, loads them into the first
' chart, reapplies the styling methods and redraws. The lf flag holds back loading until
' Page_Loaded has finished its setup, and dtChartData is shared so the value selector can rebuild
' the chart without a new fetch.
Imports rem_gen
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Manco.Chart
Imports Manco.Chart.Calculations
Imports Manco.Chart.Drawing
Imports Manco.Chart.Layouts
Imports Manco.Chart.Data
Imports System.IO
Imports Manco.Chart.AnimationProviders.Slide
Imports Manco.Chart.Products.Bar
Imports pmsPrintFunctions
Public Class acc_rpt_chart_journal_page
#Region "Variables"
    Dim locationURI As String = My.Settings.ConnectProtocol & "://" & My.Settings.ConnectServer & ":" & My.Settings.ConnectPort & "/SrvMgr"
    Dim dtPrint As New DataTable
    Dim printheader As String

    Dim m_UserS As String
    ''' <summary>
    ''' Load gate: while it is 0 (its default), loadPage and both combo handlers return at once, so
    ''' events raised during initialisation do not query the server; Page_Loaded sets it to 1 and
    ''' loadPage leaves it at 1.
    ''' </summary>
    Dim lf As Integer
    Dim lp As Integer
    Dim pc As Integer
    ''' <summary>
    ''' Session value kept in m_UserS and passed to every report service call and to the account
    ''' selection dialogs; set it before the page loads data.
    ''' </summary>
    Public WriteOnly Property UserS As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
#End Region
    Sub New()
        InitializeComponent()
        m_ChartControl.UnlockKey = "YOUR-CHART-UNLOCK-KEY"
    End Sub
    ''' <summary>
    ''' Setting the From picker raises its ValueChanged handler, but lf is still 0 at that point, so
    ''' loadPage exits; lf is then set to 1 and the selected tab is loaded exactly once here.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As EventArgs)
        statBarSettings()
        wfdateTimeFromPicker.Value = Now.AddMonths(-6)
        lf = 1
        Dim selTab As TabItem = TabControl1.SelectedItem
        Call loadPage(selTab.Name.ToString)
    End Sub
    ''' <summary>
    ''' Fills the status bar from the user settings, and any exception while reading them is
    ''' reported through ErrorMsgWrite rather than stopping the page load.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            lblStatus.Foreground = Media.Brushes.DarkBlue
            lblStatusUser.Text = "   " & "User: " & My.Settings.UserName _
               & " - " & UserRole.Name(My.Settings.UserType)

            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            ' In VB an unset (Nothing) AccountName compares equal to "", so it takes the red 'No
            ' Company' branch and is not shown as a company name.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim strMsg As String = ""
            strMsg = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the admin dialog modally; its result is not acted on here, and the form is disposed
    ''' after it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sf As New frmAdmin
        If sf.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        sf.Dispose()
    End Sub
    ''' <summary>
    ''' Returns to the previous page when navigation history exists; otherwise, such as when the
    ''' page was opened directly, it navigates to HomePage.xaml. Navigation errors are logged and
    ''' not rethrown.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)

        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim sf As New frmAbout
        sf.Show()
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs)
        Call getHelpFile()
    End Sub
    ''' <summary>
    ''' Shared by the menu item and the help button: navigates the hosting navigation service to the
    ''' absolute manual URL in settings, and a malformed or empty URL lands in the Catch and is
    ''' reported.
    ''' </summary>
    Private Sub getHelpFile()
        'Open the manual pdf
        Try
            Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ns.Navigate(New System.Uri(My.Settings.manualURL), System.UriKind.Absolute, True)
        Catch ex As Exception
            Dim strMsg As String = ""
            strMsg = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same back-or-home logic as mnuClose_Click, so the OK button and the Close menu leave the
    ''' page the same way.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMsg As String = ""
            strMsg = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try


    End Sub

    Private Sub btnPrintChart_Click(sender As Object, e As RoutedEventArgs)

        ChartUtilities.Print(Me.m_ChartControl)
    End Sub

    Private Sub btnSaveChartAsFile_Click(sender As Object, e As RoutedEventArgs)

        ChartUtilities.SaveImageToFile(Me.m_ChartControl)
    End Sub
    ''' <summary>
    ''' Holds the table last returned by either loader; the value combo rebinds from it without
    ''' refetching, and the Excel button exports whatever it currently holds, journal or ageing
    ''' data.
    ''' </summary>
    Dim dtChartData As New DataTable
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        Dim ept As New ExcelPrintData
        ept.CopyToExcel(dtChartData, "")
    End Sub
    ''' <summary>
    ''' Styles the outer control frame with rounded corners of radius 15 and a 2-unit blue border;
    ''' it is called after every data load, and the suspend/resume pair makes the control lay out
    ''' once for all the changes.
    ''' </summary>
    Public Sub SetControlFillProperties()

        'turn off layouting of the control
        Me.m_ChartControl.SuspendChartLayout()

        'set control fill radius of corners
        Me.m_ChartControl.Charts.ControlLayout.RadiusX = 15
        Me.m_ChartControl.Charts.ControlLayout.RadiusY = 15

        With Me.m_ChartControl.Charts.ControlLayout.Fill
            'visible border
            .ShowBorder = True
            .Border.Width = 2
            .Border.Brush.Color = System.Windows.Media.Color.FromArgb(255, 118, 136, 221)
        End With

        'turn on layouting of the control
        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub
    ''' <summary>
    ''' Sets the heading to 'Title1 - Title2' (for example the tab header and the selected value
    ''' name) and sets a single footer. It reuses the first existing title or footer and creates one
    ''' only when the collection is empty, so repeated loads restyle the same block instead of
    ''' adding new ones.
    ''' </summary>
    Public Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal footer As String)

        'turn off layouting of the control
        Me.m_ChartControl.SuspendChartLayout()

        With Me.m_ChartControl.Charts.ControlLayout

            Dim _text As Layouts.TextBlock = Nothing
            If Me.m_ChartControl.Charts.ControlLayout.Titles.Count = 0 Then
                _text = Me.m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
            Else
                _text = Me.m_ChartControl.Charts.ControlLayout.Titles.Item(0)
            End If
            _text.Text = Title1 & " - " & Title2
            _text.TextAlignment = System.Windows.TextAlignment.Center
            _text.Style.Brush.Color = Media.Colors.DarkBlue
            _text.Style.FontSize = 14
            _text.Style.Typeface.FontFamily = "Arial"
            _text.Style.Typeface.FontWeight = FontWeights.Bold
            _text.Style.Fill.Brush.Color = System.Windows.Media.Colors.White


            .Footers.Location = 5


            ' Same create-or-reuse rule as the title, applied to the footer collection.
            If Me.m_ChartControl.Charts.ControlLayout.Footers.Count = 0 Then
                _text = Me.m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()
            Else
                _text = Me.m_ChartControl.Charts.ControlLayout.Footers.Item(0)
            End If
            _text.Text = footer
            _text.TextAlignment = System.Windows.TextAlignment.Center
            _text.Style.Brush.Color = Media.Colors.Black
            _text.Style.FontSize = 12
            _text.Style.Typeface.FontFamily = "Arial"
            _text.Style.Typeface.FontWeight = FontWeights.Normal
            _text.Style.Fill.Brush.Color = System.Windows.Media.Colors.White


        End With

        'turn on layouting of the control
        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub
    ''' <summary>
    ''' Opens the chart library's interactive editor for the title collection, centred on screen;
    ''' the element, label and fill editors below follow the same pattern.
    ''' </summary>
    Public Sub ShowTitlesLayoutForm()

        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Titles, _
            Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    Public Sub ShowFootersLayoutForm()

        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Footers, _
            Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub

    ''' <summary>
    ''' Styles the axes, legend, bars and value labels of the first chart, and puts curSymb (the
    ''' currency symbol) as the value axis title. It depends on data already being loaded into
    ''' Charts(0), which both loaders do before calling it.
    ''' </summary>
    Private Sub SetAxisProperties(ByVal curSymb As String)

        'turn off layouting of the control
        Me.m_ChartControl.SuspendChartLayout()

        'change categories axis title font
        With DirectCast(Me.m_ChartControl.Charts(0).Layout.Categories, AxisDecoration).Title
            .TextAlignment = System.Windows.TextAlignment.Center
            .Style.Brush.Color = Media.Colors.Black
            .Style.FontSize = 12
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal


        End With
        'change series and values axis title fonts
        With DirectCast(Me.m_ChartControl.Charts(0).Layout.SeriesList, AxisDecoration).Title
            .Style.Brush.Color = Media.Colors.Black
            .Style.FontSize = 12
            .TextAlignment = System.Windows.TextAlignment.Left
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
        End With
        ' The value axis title is the only text here that takes a parameter; the other axis titles
        ' keep whatever text the loaded data source gave them.
        With DirectCast(Me.m_ChartControl.Charts(0).Layout.Values, AxisDecoration).Title

            .Text = curSymb
            .Style.Brush.Color = Media.Colors.Black
            .Style.FontSize = 14
            .Style.Typeface.FontFamily = "Arial"
            .TextAlignment = System.Windows.TextAlignment.Center
            .Style.Typeface.FontWeight = FontWeights.Bold



        End With

        'change legend properties
        With Me.m_ChartControl.Charts(0).Layout.Legend

            'set legend alignment in element space
            .Placement = LegendPlacement.Below

            'change legend text color
            .Style.Brush.Color = Media.Colors.Black
            'provide back color and set it to be visible (ShowBorder property)
            With .Style.Fill
                ' Alpha 127 out of 255 makes the legend background roughly half-transparent white,
                ' so bars behind the legend stay visible.
                .Brush.Color = Media.Color.FromArgb(127, 255, 255, 255)
                .ShowBorder = True
                .Border.Brush.Color = Media.Colors.Red
                .Border.Width = 2
            End With

            'change shape of the legend
            .ShapeDefinition.ShapeType = ShapeType.Rectangle
            'rounded corners radius 
            .ShapeDefinition.RadiusX = 10
            .ShapeDefinition.RadiusY = 10

            'automatic layout calculation
            .Rows = 0
            ' Zero rows and zero columns leave the legend grid size to the control, so it adjusts
            ' to the number of series loaded.
            .Columns = 0

        End With

        'add border to the chart element
        Me.m_ChartControl.Charts(0).Layout.Element.Border.Brush.Color = System.Windows.Media.Colors.White
        Me.m_ChartControl.Charts(0).Layout.Element.Border.Width = 2
        Me.m_ChartControl.Charts(0).Layout.Element.ShowShadow = True
        Me.m_ChartControl.Charts(0).Layout.Element.UseBevelEffect = True
        'show series colors on values axis (if scale labels will be used)
        Me.m_ChartControl.Charts(0).Layout.Element.UseSeriesColor = True

        'display values
        Me.m_ChartControl.Charts(0).Layout.Element.ShowValues = True
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.Typeface.FontFamily = "Arial"
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.FontSize = 11
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.Brush.Color = System.Windows.Media.Colors.Black
        CType(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, Layouts.Label).Rotation = 90

        'to match displayed values in the element with axis values labels
        'use the same labels format (format "{0:N1}" denotes value with one number after the decimal separator)
        CType(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, Layouts.Label).Format = "{0:N1}"

        CType(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, Layouts.Label).Rotation = 0
        With Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.Fill
            .Brush.Color = System.Windows.Media.Colors.White
        End With

        'change series labels (categories) of the chart
        With DirectCast(Me.m_ChartControl.Charts(0).Layout.Categories, AxisDecoration).Label
            .Format = "{0}"
            .Style.FontSize = 12
            .Style.Brush.Color = Media.Colors.Black
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
            .Rotation = 0
        End With

        'change values labels (scale) of the chart
        With DirectCast(Me.m_ChartControl.Charts(0).Layout.Values, AxisDecoration).Label
            ' Scale labels have no decimals while bar labels use one, so 1234.56 shows as 1,235 on
            ' the axis and 1,234.6 on the bar (separators depend on the current culture).
            .Format = "{0:N0}"
            .Style.FontSize = 11
            .Style.Brush.Color = Media.Colors.Black
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
            .Rotation = 0
        End With
        'change tooltips
        DirectCast(Me.m_ChartControl.Charts(0).Layout.SeriesList, DimensionDecoration).Tooltip.Format = "{0} - {1:N2}"
        DirectCast(Me.m_ChartControl.Charts(0).Layout.Values, DimensionDecoration).Tooltip.Format = "{0}, {1} - {2:N2}"

        'turn on layouting of the control
        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub
    ''' <summary>
    ''' Pins the value axis minimum to zero and turns on light gray major gridlines; it is called
    ''' after each load so a new data source does not bring back the library defaults.
    ''' </summary>
    Public Sub SetScaleProperties()

        'turn off layouting of the control
        Me.m_ChartControl.SuspendChartLayout()

        'start the value scale at zero
        Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Scale.Min = 0


        'show gridlines of the value grid
        Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Grid.ValueMajor = True
        Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Grid.ValueMajorColor = Media.Colors.LightGray

        'turn on layouting of the control
        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub
    'layout form functions
    Public Sub ShowElementLayoutForm()

        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element, _
            Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub
    Public Sub ShowElementLabelLayoutForm()

        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, _
            Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    Public Sub ShowControlFillLayoutForm()

        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Fill, _
            Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    ''' <summary>
    ''' Reloads the whole chart for the newly selected tab and marks the routed event handled so it
    ''' does not bubble to ancestor handlers.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As RoutedEventArgs)
        Dim selTab As TabItem = TabControl1.SelectedItem
        Call loadPage(selTab.Name.ToString)
        e.Handled = True    'handle the event
    End Sub
    ''' <summary>
    ''' Central reload for tab and date changes. It resets the account display, shows the journal
    ''' toolbar by default and swaps to the ageing toolbar only for the ageing tab. The tab name
    ''' chooses the journal code or ageing mode, and a tab name not in the list loads nothing.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        Dim fDate As Date
        Dim tDate As Date
        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        lblselectedCustomerName.Text = ""
        txtSelectedAccount.Text = "Selected Account"

        toolBar1.Visibility = Windows.Visibility.Visible
        toolBar2.Visibility = Windows.Visibility.Collapsed
        ' Starts the range at the first day of the From month at 00:00:01, so any day picked in a
        ' month counts that month from its start.
        fDate = New Date(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, 1, 0, 0, 1)
        ' Ends the range on the last day of the Till month at 23:59:59.997; DaysInMonth gives 28,
        ' 29, 30 or 31, so a Till value anywhere in a 30-day month ends on day 30.
        tDate = New Date(wfdateTimeTillPicker.Value.Year, (wfdateTimeTillPicker.Value.Month), Date.DaysInMonth(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month), 23, 59, 59, 997)

        ' Each journal tab passes its own code as strEntity and account 0, and always fetches new
        ' data, using the current value-combo text as the subtitle.
        If tabname = "TabPageSales" Then
            Call loadChartDataJournal(fDate, tDate, "sj", 0, True, cmbSelectData.Text)
        ElseIf tabname = "TabPagePurchasing" Then
            Call loadChartDataJournal(fDate, tDate, "pj", 0, True, cmbSelectData.Text)
        ElseIf tabname = "TabPageCreditNotes" Then
            Call loadChartDataJournal(fDate, tDate, "rjsl", 0, True, cmbSelectData.Text)
        ElseIf tabname = "TabPageDebitNotes" Then
            Call loadChartDataJournal(fDate, tDate, "rjpl", 0, True, cmbSelectData.Text)
        ElseIf tabname = "TabPageAgeing" Then
            ' Ageing ignores the date pickers and always asks for all accounts (0); filtering by a
            ' single account happens only through btnSelectAccountFilter_Click.
            toolBar2.Visibility = Windows.Visibility.Visible
            toolBar1.Visibility = Windows.Visibility.Collapsed
            Call loadChartDataAgeing(cmbSelectDataAgeing.Text, My.Settings.CurrencySymbol, 0)

        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' The wait cursor set above is restored here after the loader returns, including when the
        ' loader caught and logged an error.
        lf = 1
    End Sub
    Private Sub wfdateTimeFromPicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeFromPicker.ValueChanged
        Dim selTab As TabItem = TabControl1.SelectedItem
        Call loadPage(selTab.Name.ToString)

    End Sub
    Private Sub wfdateTimeTillPicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeTillPicker.ValueChanged
        Dim selTab As TabItem = TabControl1.SelectedItem
        Call loadPage(selTab.Name.ToString)

    End Sub
    ''' <summary>
    ''' Changes only which value column is plotted: getNewData is False, so dtChartData is reused
    ''' and the server is not called. The raw picker values passed here are used only for the
    ''' footer's month and year text.
    ''' </summary>
    Private Sub cmbSelectData_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        ' Takes the newly selected item's content for the subtitle; this requires the combo's
        ' items to be ComboBoxItem instances, since DirectCast throws otherwise.
        Dim col As String = DirectCast(e.AddedItems(0), ComboBoxItem).Content.ToString
        Call loadChartDataJournal(wfdateTimeFromPicker.Value, wfdateTimeTillPicker.Value, "", 0, False, col)
        e.Handled = True    'handle the event
    End Sub
    ''' <summary>
    ''' Draws the monthly trend of one value column for a journal. With getNewData True it replaces
    ''' dtChartData with a copy of the server result for the range, journal code and account. It
    ''' then finds the 'MonthName' category column, picks one series column from cmbSelectData's
    ''' index, loads them into the first chart, restyles and redraws. Any failure is logged through
    ''' ErrorMsgWrite.
    ''' </summary>
    Private Sub loadChartDataJournal(ByVal fromDate As Date, ByVal tillDate As Date, ByVal selectedJour As String, ByVal accountid As Integer, Optional ByVal getNewData As Boolean = True, Optional ByVal Title2 As String = "")
        Try
            Dim Accounts As Iaccounts_rpt
            Dim strCriteria As glExtTransactionsdata
            Dim selTab As TabItem

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If getNewData Then
                Accounts = Activator.GetObject(GetType(Iaccounts_rpt), locationURI)
                dtChartData.Clear()
                'Set the criteria
                strCriteria = New glExtTransactionsdata
                With strCriteria
                    .fromDate = fromDate
                    .tillDate = tillDate
                    .strEntity = selectedJour
                    .AccountID = accountid
                End With
                ' Copy produces a standalone DataTable with the same schema and rows, and it
                ' replaces the table cleared just above.
                dtChartData = Accounts.jrTrendsload(strCriteria, My.Settings.UserID, m_UserS).Copy

            End If

            Dim cMonthName As DataColumn = Nothing
            Dim colSeries As New List(Of DataColumn)  'the right hand list of the columns
            ' Maps the value combo's index to one column: 0 gives Invoiced, 1 NetValue, 2 Shipping
            ' and 3 Tax. Any other index, or a missing column, leaves colSeries empty.
            For Each col As DataColumn In dtChartData.Columns

                If col.ColumnName = "MonthName" Then

                    cMonthName = col

                ElseIf cmbSelectData.SelectedIndex = 0 Then

                    If col.ColumnName = "Invoiced" Then
                        colSeries.Add(col)
                    End If

                ElseIf cmbSelectData.SelectedIndex = 1 Then
                    If col.ColumnName = "NetValue" Then
                        colSeries.Add(col)
                    End If
                ElseIf cmbSelectData.SelectedIndex = 2 Then
                    If col.ColumnName = "Shipping" Then
                        colSeries.Add(col)
                    End If
                ElseIf cmbSelectData.SelectedIndex = 3 Then
                    If col.ColumnName = "Tax" Then
                        colSeries.Add(col)
                    End If
                End If
            Next

            Dim DataSource As IChartDataSource

            'the month name column gives the categories,
            'the selected value column is loaded as the series
            DataSource = New DataTableDataSource(dtChartData, DataOrientation.Columns, cMonthName, colSeries, "{0:N0}")

            'load DataSource into the chart's element being the first element of the first chart (index = 0)
            Me.m_ChartControl.Charts(0).LoadData(DataSource, False, True)

            ' The selected tab's header becomes the first half of the chart title, and the footer
            ' gives the range as month name and year from fromDate and tillDate.
            selTab = TabControl1.SelectedItem
            Call SetControlFillProperties()
            'call other auxiliary functions necessary to setup the looks of the chart
            Call SetupTitlesAndFooters(selTab.Header.ToString, Title2, SharedFunctions.glPeriods.returnMonthName(fromDate.Month) & " " & fromDate.Year.ToString & _
                                       "  till " & SharedFunctions.glPeriods.returnMonthName(tillDate.Month) & " " & tillDate.Year.ToString)
            Call SetAxisProperties(My.Settings.CurrencySymbol)
            Call SetScaleProperties()
            'redraw the chart since loading of data will not do the implicit redraw
            Me.m_ChartControl.Draw()

        Catch ex As Exception
            Dim strMsg As String = Me.Title & ",  Error - unable to load chart"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Chooses an account dialog by ageing mode: index 0 opens the customer selector and index 1
    ''' the supplier selector, while other indexes do nothing. On a confirmed choice it shows 'id
    ''' name' and reloads ageing for that account only.
    ''' </summary>
    Private Sub btnSelectAccountFilter_Click(sender As Object, e As EventArgs)

        If cmbSelectDataAgeing.SelectedIndex = 0 Then
            'Get Customer Account
            Using frmSD As New frmSelectCustGLAccountDialog
            Dim AccountSD As Integer = 0
            Dim AccountNameSD As String
            With frmSD
                .UserID = My.Settings.UserID
                .UserS = m_UserS
                .ShowDialog()
                ' Leaving on a non-OK result or the dialog's cancel flag keeps the current chart;
                ' the Using block still disposes the dialog on Exit Sub.
                If .DialogResult <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                If .cancel Then Exit Sub
                AccountSD = .AccountID
                AccountNameSD = .AccountName
                lblselectedCustomerName.Text = AccountSD.ToString & "   " & AccountNameSD
                txtSelectedAccount.Text = "Selected Customer"
                ' The subtitle combines the ageing mode text with the chosen account, for example
                ' 'mode  Account: 42   name'.
                Call loadChartDataAgeing(cmbSelectDataAgeing.Text & "  Account: " & lblselectedCustomerName.Text, My.Settings.CurrencySymbol, AccountSD)
            End With
            End Using


        ElseIf cmbSelectDataAgeing.SelectedIndex = 1 Then
            'Get Supplier Account
            Using frmSD As New frmSelectSuppGLAccountDialog
            Dim AccountSD As Integer = 0
            Dim AccountNameSD As String
            With frmSD
                .UserID = My.Settings.UserID
                .UserS = m_UserS
                .ShowDialog()
                If .DialogResult <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                If .cancel Then Exit Sub
                AccountSD = .AccountID
                AccountNameSD = .AccountName
                lblselectedCustomerName.Text = AccountSD.ToString & "   " & AccountNameSD
                txtSelectedAccount.Text = "Selected Supplier"
                Call loadChartDataAgeing(cmbSelectDataAgeing.Text & "  Account: " & lblselectedCustomerName.Text, My.Settings.CurrencySymbol, AccountSD)
            End With
            End Using

        End If


    End Sub

    ''' <summary>
    ''' Switching ageing mode clears any account filter shown in the labels and reloads for all
    ''' accounts (0), then marks the routed event handled so it does not reach ancestor
    ''' SelectionChanged handlers.
    ''' </summary>
    Private Sub cmbSelectDataAgeing_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        'changes the parameters for the InvoicesOutstanding
        If lf = 0 Then Exit Sub
        lblselectedCustomerName.Text = ""
        txtSelectedAccount.Text = "Selected Account"
        Dim col As String = DirectCast(e.AddedItems(0), ComboBoxItem).Content.ToString
        Call loadChartDataAgeing(col, My.Settings.CurrencySymbol, 0)
        e.Handled = True    'handle the event
    End Sub
    ''' <summary>
    ''' Draws invoice ageing for one mode and, if AccountID is non-zero, one account. Every call
    ''' fetches new data, uses the 'Days' column as the categories and plots every other column as a
    ''' series. The footer is stamped with today's short date because the figures are outstanding as
    ''' of now.
    ''' </summary>
    Private Sub loadChartDataAgeing(ByVal Title2 As String, ByVal curSymb As String, ByVal AccountID As Integer)
        Try
            Dim Accounts As Iaccounts_rpt
            Dim selTab As TabItem
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Accounts = Activator.GetObject(GetType(Iaccounts_rpt), locationURI)


            dtChartData.Clear()
            Dim id As Integer = 0
            ' Turns the ageing combo's index into the id the service expects: 0 gives 3, 1 gives 2
            ' and 2 gives 99, and any other index keeps 0.
            If cmbSelectDataAgeing.SelectedIndex = 0 Then
                id = 3
            ElseIf cmbSelectDataAgeing.SelectedIndex = 1 Then
                id = 2
            ElseIf cmbSelectDataAgeing.SelectedIndex = 2 Then
                id = 99
            End If

            dtChartData = Accounts.AgeingInvoicesLoad(AccountID, id, My.Settings.UserID, m_UserS).Copy

            Dim cMonthName As DataColumn = Nothing
            Dim colSeries As New List(Of DataColumn)  'the right hand list of the columns
            ' Unlike the journal loader, no column is filtered out here, so each non-'Days' column
            ' the service returns becomes its own bar series.
            For Each col As DataColumn In dtChartData.Columns

                If col.ColumnName = "Days" Then

                    cMonthName = col

                Else
                    colSeries.Add(col)
                End If
            Next

            Dim DataSource As IChartDataSource

            'the days column gives the categories,
            'all other columns are loaded as series
            DataSource = New DataTableDataSource(dtChartData, DataOrientation.Columns, cMonthName, colSeries, "{0}")

            'load DataSource into the chart's element being the first element of the first chart (index = 0)
            Me.m_ChartControl.Charts(0).LoadData(DataSource, False, True)
            selTab = TabControl1.SelectedItem
            'call other auxiliary functions necessary to setup the looks of the chart
            Call SetControlFillProperties()
            ' The footer depends on the current clock rather than the date pickers, so the same
            ' data loaded on another day shows a different footer date.
            Call SetupTitlesAndFooters(selTab.Header.ToString, Title2, "Days Outstanding on " & Now.ToShortDateString)
            Call SetAxisProperties(curSymb)
            Call SetScaleProperties()
            'redraw the chart since loading of data will not do the implicit redraw
            Me.m_ChartControl.Draw()

        Catch ex As Exception
            Dim strMsg As String = Me.Title & ",  Error - unable to load ageing invoice data"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try


    End Sub




End Class
