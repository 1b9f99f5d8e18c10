' Shows a dialog that charts one inventory item's usage month by month over a range picked with
' two date pickers. The caller sets m_ItemNumber, m_ItemDescription and UserS before the window
' loads. On load the from-date moves back six months and loadChartData runs once; after that, each
' change to either picker runs it again. loadChartData fetches a table through a remoting proxy
' built from the connection settings, gives its Month column to the chart as categories and its
' other columns as series, then reapplies fill, title, axis and scale styling before drawing,
' while the same table feeds the Excel export.
Imports System.Windows

Imports Manco.Chart
Imports Manco.Chart.Data

Imports rem_gen
Imports pmsPrintFunctions

Imports SettingsSuite
Partial Public Class inv_item_usage_page_chart_dlg


    ''' <summary>
    ''' Server endpoint assembled from the saved settings as protocol, "://", server, ":", port and
    ''' the fixed "/SrvMgr" path; loadChartData resolves the inventory service at this URI on every
    ''' load.
    ''' </summary>
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' User string set through UserS and passed, with the settings' user ID, to the usage query.
    ''' </summary>
    Dim m_UserS As String

    ''' <summary>
    ''' Of these, only lf is read here: it stays 0 until Page_Loaded sets it to 1, so picker changes
    ''' before then trigger no load.
    ''' </summary>
    Dim lf, lp, pc As Integer

    ''' <summary>
    ''' Holds the last table returned by the usage query; it is replaced on every load and is what
    ''' the Excel button exports.
    ''' </summary>
    Dim dtChartData As New DataTable

    ''' <summary>
    ''' Both item fields must be filled before the window loads, since they pick the item to query
    ''' and make up the chart title.
    ''' </summary>
    Public m_ItemNumber As String = ""
    Public m_ItemDescription As String = ""

    ''' <summary>
    ''' Write-only, so the value can only be handed in by the caller and is read nowhere but the
    ''' usage query.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            Me.m_UserS = Value
        End Set
    End Property

    Public Sub New()
        Me.InitializeComponent()
        ' Centres the window on the primary screen from its width and height once the XAML has
        ' been initialised.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        'Set the unlock key for the consumer version.  
        'This line of code does not need to be executed for the enterprise edition of NetChart.
        Me.m_ChartControl.UnlockKey = "YOUR-NETCHART-UNLOCK-KEY"

    End Sub

    ''' <summary>
    ''' Runs once when the window loads and produces the first chart.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()

        ' Moving the from-date here fires its ValueChanged handler while lf is still 0, so no load
        ' happens until the explicit call below.
        Me.wfdateTimeFromPicker.Value = Now.AddMonths(-6)
        ' From here on, any picker change reloads the chart.
        lf = 1

        loadChartData("Item Usage: " & m_ItemNumber & " " & m_ItemDescription)

    End Sub

    ''' <summary>
    ''' Any exception raised inside the Try is reported under the window title rather than thrown.
    ''' </summary>
    Private Sub statBarSettings()
        Try

        Catch ex As Exception

            Dim mes As String = Me.Title & "  Error - unable to apply settngs  "

            ErrorMsgWrite.WriteMsg(mes, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting DialogResult on a window opened with ShowDialog closes it and returns True to
        ' the caller.
        Me.DialogResult = True

    End Sub


    Private Sub btnPrintChart_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Prints and saves act on the chart as currently drawn, not on the data table.
        ChartUtilities.Print(Me.m_ChartControl)
    End Sub

    Private Sub btnSaveChartAsFile_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ChartUtilities.SaveImageToFile(Me.m_ChartControl)
    End Sub

    ''' <summary>
    ''' Exports whatever table the last successful load stored in dtChartData.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim excelprint As New ExcelPrintData
        excelprint.CopyToExcel(Me.dtChartData, "")
    End Sub

    ''' <summary>
    ''' Rounds the chart control's corners and gives it a 2-pixel bluish border; the suspend/resume
    ''' pair batches these changes into one layout pass.
    ''' </summary>
    Public Sub SetControlFillProperties()
        'Suspend the layout to improve performance
        Me.m_ChartControl.SuspendChartLayout()

        'Set custom radius values
        Me.m_ChartControl.Charts.ControlLayout.RadiusX = 15
        Me.m_ChartControl.Charts.ControlLayout.RadiusY = 15

        Dim fill As Manco.Chart.Layouts.Fill = Me.m_ChartControl.Charts.ControlLayout.Fill
        fill.ShowBorder = True
        fill.Border.Width = 2
        fill.Border.Brush.Color = System.Windows.Media.Color.FromArgb(255, 118, 136, 221)

        'Resume the layout
        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub


    ''' <summary>
    ''' Reuses the first title and first footer when they exist, so repeated loads restyle one title
    ''' and one footer instead of adding new ones.
    ''' </summary>
    Public Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal footer As String)
        'Suspend the layout to improve performance
        Me.m_ChartControl.SuspendChartLayout()

        'Create a TextBlock to display the title
        Dim tb As Manco.Chart.Layouts.TextBlock = Nothing
        If (Me.m_ChartControl.Charts.ControlLayout.Titles.Count = 0) Then
            tb = Me.m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
        Else
            tb = Me.m_ChartControl.Charts.ControlLayout.Titles(0)
        End If


        ' A non-empty Title1 gives "Title1 - Title2"; loadChartData passes an empty Title1, so the
        ' title is just "Item Usage: <number> <description>".
        If Title1 > "" Then tb.Text = Title1 & " - " & Title2 Else tb.Text = Title2
        tb.TextAlignment = System.Windows.TextAlignment.Center

        'Set the style of the TextBlock
        tb.Style.Brush.Color = System.Windows.Media.Colors.DarkBlue
        tb.Style.FontSize = 14
        tb.Style.Typeface.FontFamily = "Arial"
        tb.Style.Typeface.FontWeight = System.Windows.FontWeights.Bold
        Dim fill As Manco.Chart.Layouts.Fill = tb.Style.Fill
        fill.Brush.Color = System.Windows.Media.Colors.White

        'Set the Titles at the bottom of the chart control
        Dim footers As Manco.Chart.Layouts.Titles = Me.m_ChartControl.Charts.ControlLayout.Footers
        footers.Location = 5

        ' The same create-or-reuse rule as the title applies to the footer, which loadChartData
        ' fills with the month range.
        If Me.m_ChartControl.Charts.ControlLayout.Footers.Count = 0 Then
            tb = Me.m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()
        Else
            tb = Me.m_ChartControl.Charts.ControlLayout.Footers(0)
        End If

        tb.Text = footer
        tb.TextAlignment = System.Windows.TextAlignment.Center

        'Set the style of the TextBlock
        tb.Style.Brush.Color = System.Windows.Media.Colors.Black
        tb.Style.FontSize = 12
        tb.Style.Typeface.FontFamily = "Arial"
        tb.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal
        fill = tb.Style.Fill
        fill.Brush.Color = System.Windows.Media.Colors.White

        'Resume the layout
        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub

    ''' <summary>
    ''' Opens the chart library's editor for the titles collection, centred on the screen, so the
    ''' user can change them by hand.
    ''' </summary>
    Public Sub ShowTitlesLayoutForm()
        'Display the layout form to allow the user to change the titles
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Titles, Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub
    Public Sub ShowFootersLayoutForm()
        'Display the layout form to allow the user to change the footers
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Footers, Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub


    ''' <summary>
    ''' Styles the first chart's axes, legend, element labels and tooltips; curSymb becomes the
    ''' value axis title, which loadChartData passes as empty.
    ''' </summary>
    Private Sub SetAxisProperties(ByVal curSymb As String)
        'Suspend the layout to improve performance
        Me.m_ChartControl.SuspendChartLayout()


        'Set the style and format of the Categories Axis
        Dim tb As Manco.Chart.Layouts.TextBlock = Me.m_ChartControl.Charts(0).Layout.Categories.Title
        tb.TextAlignment = System.Windows.TextAlignment.Center
        tb.Style.Brush.Color = System.Windows.Media.Colors.Black
        tb.Style.FontSize = 12
        tb.Style.Typeface.FontFamily = "Arial"
        tb.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal

        'Set the style and format of the Series Axis
        tb = Me.m_ChartControl.Charts(0).Layout.SeriesList.Title
        tb.Style.Brush.Color = System.Windows.Media.Colors.Black
        tb.Style.FontSize = 12
        tb.TextAlignment = System.Windows.TextAlignment.Left
        tb.Style.Typeface.FontFamily = "Arial"
        tb.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal

        'Set the style and format of the Values Axis
        tb = Me.m_ChartControl.Charts(0).Layout.Values.Title
        ' Only this axis title gets its text set here; the category and series titles keep
        ' whatever text the chart already has.
        tb.Text = curSymb
        tb.Style.Brush.Color = System.Windows.Media.Colors.Black
        tb.Style.FontSize = 14
        tb.Style.Typeface.FontFamily = "Arial"

        tb.TextAlignment = System.Windows.TextAlignment.Center
        tb.Style.Typeface.FontWeight = System.Windows.FontWeights.Bold

        'Set the style and format of the Legend
        Dim legend As Manco.Chart.Layouts.Legend = Me.m_ChartControl.Charts(0).Layout.Legend
        legend.Placement = CType(5, Manco.Chart.Layouts.LegendPlacement)
        legend.Style.Brush.Color = System.Windows.Media.Colors.Black
        Dim fill As Manco.Chart.Layouts.Fill = legend.Style.Fill
        fill.Brush.Color = System.Windows.Media.Color.FromArgb(127, 255, 255, 255)
        fill.ShowBorder = True
        fill.Border.Brush.Color = System.Windows.Media.Colors.Red
        fill.Border.Width = 2
        legend.ShapeDefinition.ShapeType = CType(0, Manco.Chart.Layouts.ShapeType)
        legend.ShapeDefinition.RadiusX = 10
        legend.ShapeDefinition.RadiusY = 10
        legend.Rows = 0
        legend.Columns = 0

        'Set the defaults for the Elements
        Me.m_ChartControl.Charts(0).Layout.Element.Border.Brush.Color = System.Windows.Media.Colors.White
        Me.m_ChartControl.Charts(0).Layout.Element.Border.Width = 2
        Me.m_ChartControl.Charts(0).Layout.Element.ShowShadow = True
        Me.m_ChartControl.Charts(0).Layout.Element.UseBevelEffect = True
        Me.m_ChartControl.Charts(0).Layout.Element.UseSeriesColor = True
        Me.m_ChartControl.Charts(0).Layout.Element.ShowValues = True
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.Typeface.FontFamily = "Arial"
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.FontSize = 11
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.Brush.Color = System.Windows.Media.Colors.Black
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Rotation = 90
        ' Element labels show one decimal, so a usage of 1234.56 reads about "1,234.6" (separators
        ' follow the current culture), while value axis labels below use N0 and read "1,235".
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Format = "{0:N1}"
        Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Rotation = 0

        fill = Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel.Style.Fill
        fill.Brush.Color = System.Windows.Media.Colors.White

        'Set the format and style for a Categories Axis label
        Dim lbl As Manco.Chart.Layouts.Label = Me.m_ChartControl.Charts(0).Layout.Categories.Label
        lbl.Format = "{0}"
        lbl.Style.FontSize = 12
        lbl.Style.Brush.Color = System.Windows.Media.Colors.Black
        lbl.Style.Typeface.FontFamily = "Arial"
        lbl.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal
        lbl.Rotation = 0

        'Set the format and style for a Values Axis label
        lbl = Me.m_ChartControl.Charts(0).Layout.Values.Label
        lbl.Format = "{0:N0}"
        lbl.Style.FontSize = 11
        lbl.Style.Brush.Color = System.Windows.Media.Colors.Black
        lbl.Style.Typeface.FontFamily = "Arial"
        lbl.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal
        lbl.Rotation = 0

        'Set the default tooltips for the SeriesList and Values Axis labels
        Me.m_ChartControl.Charts(0).Layout.SeriesList.Tooltip.Format = "{0} - {1:N2}"
        ' Tooltips show two decimals, more precise than either the element labels or the axis
        ' labels.
        Me.m_ChartControl.Charts(0).Layout.Values.Tooltip.Format = "{0}, {1} - {2:N2}"

        'Resume the layout
        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub

    ''' <summary>
    ''' Pins the value scale minimum at 0, so the axis starts at zero even when all monthly usage is
    ''' high, and turns on light gray major value gridlines.
    ''' </summary>
    Public Sub SetScaleProperties()
        'Suspend the layout to improve performance
        Me.m_ChartControl.SuspendChartLayout()

        'Set the custom Scale Minimum value
        Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Scale.Min = 0

        'Set the lighter gray color for the ValueMajor height grid

        Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Grid.ValueMajor = True
        Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid.Grid.ValueMajorColor = System.Windows.Media.Colors.LightGray
        'Resume the layout
        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub

    ''' <summary>
    ''' Opens the library editor for the element defaults; changes made there last only until the
    ''' next load, because loadChartData restyles the elements each time.
    ''' </summary>
    Public Sub ShowElementLayoutForm()
        'Display the layout form to allow the user to change the Elements settings
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element, Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    Public Sub ShowElementLabelLayoutForm()
        'Display the layout form to allow the user to change the Elements Label settings
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    Public Sub ShowControlFillLayoutForm()
        'Display the layout form to allow the user to change the chart control fill properties
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Fill, Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    ''' <summary>
    ''' Guarded by lf, so the change made in Page_Loaded before lf is set does not load twice.
    ''' </summary>
    Private Sub wfdateTimeFromPicker_ValueChanged(sender As System.Object, e As System.EventArgs) Handles wfdateTimeFromPicker.ValueChanged
        If lf = 0 Then Exit Sub

        loadChartData("Item Usage: " & m_ItemNumber & " " & m_ItemDescription)
    End Sub

    ''' <summary>
    ''' Same reload as the from-picker, so either end of the range rebuilds the whole chart.
    ''' </summary>
    Private Sub wfdateTimeTillPicker_ValueChanged(sender As System.Object, e As System.EventArgs) Handles wfdateTimeTillPicker.ValueChanged
        If lf = 0 Then Exit Sub


        loadChartData("Item Usage: " & m_ItemNumber & " " & m_ItemDescription)
    End Sub

    ''' <summary>
    ''' Queries usage for the item over whole months between the two pickers, binds the result to
    ''' the first chart, and restyles and redraws it; any failure is reported under the window
    ''' title.
    ''' </summary>
    Private Sub loadChartData(ByVal Title2 As String)
        Try
            Me.dtChartData.Clear()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Activator.GetObject returns a remoting proxy for IInventoryForm at locationURI; the
            ' call reaches the server only when loadUsage is invoked.
            Dim inv_form As IInventoryForm = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)


            Dim glExtData As New glExtTransactionsdata
            glExtData.ItemNumber = Me.m_ItemNumber

            ' The range is widened to whole months: a from-date on the 15th becomes the 1st of
            ' that month at midnight.
            glExtData.fromDate = New Date(Me.wfdateTimeFromPicker.Value.Year, Me.wfdateTimeFromPicker.Value.Month, 1, 0, 0, 0)
            ' The end runs to the last day of the till month at 23:59:59.997, so a till-date in
            ' February of a non-leap year becomes the 28th at that time.
            glExtData.tillDate = New Date(Me.wfdateTimeTillPicker.Value.Year, Me.wfdateTimeTillPicker.Value.Month, Date.DaysInMonth(Me.wfdateTimeTillPicker.Value.Year, Me.wfdateTimeTillPicker.Value.Month), 23, 59, 59, 997)
            ' Copy stores a separate table for the chart and export to use.
            Me.dtChartData = inv_form.loadUsage(glExtData, My.Settings.UserID, Me.m_UserS).Copy
            Dim dateCol As DataColumn = Nothing
            Dim columns As List(Of DataColumn) = New List(Of DataColumn)
            ' The column named exactly "Month" becomes the category column and every other column
            ' becomes a series; if no column has that name, dateCol stays Nothing.
            For Each dc As DataColumn In Me.dtChartData.Columns
                If dc.ColumnName = "Month" Then
                    dateCol = dc
                Else
                    columns.Add(dc)
                End If
            Next

            Dim source As IChartDataSource
            source = New DataTableDataSource(Me.dtChartData, CType(1, DataOrientation), dateCol, columns, "{0}")

            ' Data loads into the first chart only, and the layout methods that follow all style
            ' Charts(0).
            Me.m_ChartControl.Charts(0).LoadData(source, False, True)

            ' Styling is reapplied after every load, and in this order, so fill, titles, axes and
            ' scale all act on the newly bound data before Draw.
            Me.SetControlFillProperties()
            ' The footer spells out full month names with years, so from-picker in March and
            ' till-picker in August give "March <year> - August <year>".
            Me.SetupTitlesAndFooters("", Title2, MonthName(Me.wfdateTimeFromPicker.Value.Month, False).ToString & " " & Me.wfdateTimeFromPicker.Value.Year.ToString & " - " & MonthName(Me.wfdateTimeTillPicker.Value.Month, False) & " " & Me.wfdateTimeTillPicker.Value.Year.ToString)
            Me.SetAxisProperties("")
            Me.SetScaleProperties()

            'Draw the chart
            Me.m_ChartControl.Draw()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' The message names the window so the logged error shows which dialog failed to load
            ' its data.
            Dim mes As String
            mes = Me.Title & ",  Error - unable to load item usage data"
            ErrorMsgWrite.WriteMsg(mes, ex.Message, True)
        End Try
    End Sub


End Class
