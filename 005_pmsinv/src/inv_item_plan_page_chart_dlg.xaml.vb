' Shows a dialog that charts one item's production plan for a year, using data from a remote
' service. Page_Loaded and later year-picker changes call loadChartData. That method asks the
' remote object for the plan and keeps the returned table in dtChartData. It maps the Month column
' to categories and every other column to a series, then runs the formatting methods and draws.
' The caller must set m_ItemNumber and UserS before the dialog loads, because both go into the
' request. The previous and next buttons only move the picker, so its ValueChanged handler does
' the reload.
Partial Public Class inv_item_plan_page_chart_dlg

    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Private m_UserS As String
    ''' <summary>
    ''' Holds 0 until Page_Loaded sets it to 1. While it is 0, the year picker's ValueChanged
    ''' handler returns at once, so picker values set before loading fetch nothing.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Holds the table from the most recent load. The Excel button exports this table, and the
    ''' chart data source is built over it.
    ''' </summary>
    Private dtChartData As New DataTable
    Private lp As Integer
    Private pc As Integer
    ''' <summary>
    ''' Must be set before the page loads, because it is sent in the data request and appears in the
    ''' chart title.
    ''' </summary>
    Public m_ItemNumber As String
    Public m_ItemDescription As String

    'class constructor
    Public Sub New()
        InitializeComponent()
        m_ChartControl.UnlockKey = "YOUR-MANCO-CHART-UNLOCK-KEY"
    End Sub 'end class constructor
    ''' <summary>
    ''' Write-only, and read only when loadChartData passes it to the remote itemPln call.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        ' Set before the first load, so any picker change from here on reloads the chart.
        lf = 1
        loadChartData("Production Plan for Item " + m_ItemNumber)

    End Sub 'end page load procedure

    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title + "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' In WPF, assigning DialogResult closes a window shown with ShowDialog and returns True to
        ' the caller.
        Me.DialogResult = True

    End Sub

    Private Sub btnPrintChart_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Manco.Chart.ChartUtilities.Print(Me.m_ChartControl)

    End Sub

    Private Sub btnSaveChartAsFile_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Manco.Chart.ChartUtilities.SaveImageToFile(Me.m_ChartControl)

    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ep As pmsPrintFunctions.ExcelPrintData = New pmsPrintFunctions.ExcelPrintData
        ' Exports whatever dtChartData holds at click time, which is the table from the latest
        ' load.
        ep.CopyToExcel(dtChartData, "")
    End Sub


    ''' <summary>
    ''' Gives the control background 15-unit corner radii and a 2-unit border. Like the other
    ''' formatting methods, it wraps its changes between SuspendChartLayout and ResumeChartLayout.
    ''' </summary>
    Public Sub SetControlFillProperties()
        Me.m_ChartControl.SuspendChartLayout()

        'Assign rounded look to the control background.
        Me.m_ChartControl.Charts.ControlLayout.RadiusX = 15
        Me.m_ChartControl.Charts.ControlLayout.RadiusY = 15

        Dim componentFill As Manco.Chart.Layouts.Fill = Me.m_ChartControl.Charts.ControlLayout.Fill
        componentFill.ShowBorder = True
        componentFill.Border.Width = 2

        ' Alpha 255 makes the border fully opaque.
        componentFill.Border.Brush.Color = System.Windows.Media.Color.FromArgb(255, 118, 136, 221)

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub


    ''' <summary>
    ''' Sets the first title and first footer of the control layout, then applies fixed fonts,
    ''' colours and a white fill to each.
    ''' </summary>
    Public Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal footer As String)
        Me.m_ChartControl.SuspendChartLayout()
        Dim layoutComponentFill As Manco.Chart.Layouts.Fill
        'TITLES
        Dim title As Manco.Chart.Layouts.TextBlock = Nothing

        ' Creates the title only when none exists and reuses index 0 otherwise. Repeated reloads
        ' on year changes therefore restyle one title instead of adding another each time.
        If Me.m_ChartControl.Charts.ControlLayout.Titles.Count = 0 Then
            title = Me.m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
        Else
            title = Me.m_ChartControl.Charts.ControlLayout.Titles(0)
        End If
        ' A non-empty Title1 joins the two parts, so ("A", "B") gives "A - B". loadChartData
        ' passes an empty Title1, so only Title2 shows.
        If Title1 > "" Then
            title.Text = Title1 + " - " + Title2

        Else
            title.Text = Title2
        End If

        title.TextAlignment = System.Windows.TextAlignment.Center
        title.Style.Brush.Color = System.Windows.Media.Colors.DarkBlue
        title.Style.FontSize = 14
        title.Style.Typeface.FontFamily = "Arial"
        title.Style.Typeface.FontWeight = System.Windows.FontWeights.Bold
        layoutComponentFill = title.Style.Fill
        layoutComponentFill.Brush.Color = System.Windows.Media.Colors.White

        'FOOTERS
        Dim footers As Manco.Chart.Layouts.Titles

        footers = Me.m_ChartControl.Charts.ControlLayout.Footers
        footers.Location = 5.0

        ' The footer uses the same create-or-reuse rule as the title above.
        If Me.m_ChartControl.Charts.ControlLayout.Footers.Count = 0 Then
            title = Me.m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()
        Else
            title = Me.m_ChartControl.Charts.ControlLayout.Footers(0)
        End If
        title.Text = footer
        title.TextAlignment = System.Windows.TextAlignment.Center
        title.Style.Brush.Color = System.Windows.Media.Colors.Black
        title.Style.FontSize = 12
        title.Style.Typeface.FontFamily = "Arial"
        title.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal
        layoutComponentFill = title.Style.Fill
        layoutComponentFill.Brush.Color = System.Windows.Media.Colors.White

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub


    Public Sub ShowTitlesLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Titles, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub


    Public Sub ShowFootersLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Footers, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    ''' <summary>
    ''' Formats only the first chart, Charts.Item(0): axis titles, legend, bar elements, labels and
    ''' tooltips. The curSymb argument becomes the values-axis title text. loadChartData passes an
    ''' empty string, so that title shows no text.
    ''' </summary>
    Private Sub SetAxisProperties(ByVal curSymb As String)

        Me.m_ChartControl.SuspendChartLayout()

        'Get common fill and text block variables
        Dim textBlock As Manco.Chart.Layouts.TextBlock
        Dim componentFill As Manco.Chart.Layouts.Fill
        Dim labelBlock As Manco.Chart.Layouts.Label

        'Edit the Category Axis Title
        textBlock = Me.m_ChartControl.Charts.Item(0).Layout.Categories.Title
        textBlock.TextAlignment = System.Windows.TextAlignment.Center
        textBlock.Style.Brush.Color = System.Windows.Media.Colors.Black
        textBlock.Style.FontSize = 12
        textBlock.Style.Typeface.FontFamily = "Arial"
        textBlock.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal

        'Edit the Series Axis Title
        textBlock = Me.m_ChartControl.Charts.Item(0).Layout.SeriesList.Title
        textBlock.Style.Brush.Color = System.Windows.Media.Colors.Black
        textBlock.Style.FontSize = 12
        textBlock.TextAlignment = System.Windows.TextAlignment.Left
        textBlock.Style.Typeface.FontFamily = "Arial"
        textBlock.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal

        'Edit the Values Axis Title
        textBlock = Me.m_ChartControl.Charts.Item(0).Layout.Values.Title
        textBlock.Text = curSymb
        textBlock.Style.Brush.Color = System.Windows.Media.Colors.Black
        textBlock.Style.FontSize = 14
        textBlock.Style.Typeface.FontFamily = "Arial"
        textBlock.TextAlignment = System.Windows.TextAlignment.Center
        textBlock.Style.Typeface.FontWeight = System.Windows.FontWeights.Bold

        'Edit the Name for the series and update the color associated with the series
        Dim lineLegend As Manco.Chart.Layouts.Legend = Me.m_ChartControl.Charts.Item(0).Layout.Legend
        lineLegend.Placement = Manco.Chart.Layouts.LegendPlacement.Right
        lineLegend.Style.Brush.Color = System.Windows.Media.Colors.Black
        componentFill = lineLegend.Style.Fill
        ' Alpha 127 out of 255 makes the legend background about half-transparent white.
        componentFill.Brush.Color = System.Windows.Media.Color.FromArgb(127, 255, 255, 255)
        componentFill.ShowBorder = True
        componentFill.Border.Brush.Color = System.Windows.Media.Colors.Red
        componentFill.Border.Width = 2
        lineLegend.ShapeDefinition.ShapeType = Manco.Chart.Layouts.ShapeType.Round
        lineLegend.ShapeDefinition.RadiusX = 10
        lineLegend.ShapeDefinition.RadiusY = 10
        lineLegend.Rows = 0
        lineLegend.Columns = 0

        ' set up the bar element
        'turn on shadow - keep color border
        Me.m_ChartControl.Charts.Item(0).Layout.Element.Border.Brush.Color = System.Windows.Media.Colors.White
        Me.m_ChartControl.Charts.Item(0).Layout.Element.Border.Width = 2
        Me.m_ChartControl.Charts.Item(0).Layout.Element.ShowShadow = True
        Me.m_ChartControl.Charts.Item(0).Layout.Element.UseBevelEffect = True
        Me.m_ChartControl.Charts.Item(0).Layout.Element.UseSeriesColor = True

        Me.m_ChartControl.Charts.Item(0).Layout.Element.ShowValues = True
        'format the bar label
        Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.Typeface.FontFamily = "Arial"
        Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.FontSize = 11
        Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.Brush.Color = System.Windows.Media.Colors.White

        DirectCast(Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.Label).Rotation = 90
        ' Bar value labels show one decimal place, so 1234.56 is shown as "1,234.6" under a
        ' culture that uses comma grouping.
        DirectCast(Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.Label).Format = "{0:N1}"
        DirectCast(Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.Label).Rotation = 0
        componentFill = Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.Fill
        componentFill.Brush.Color = System.Windows.Media.Colors.Beige

        labelBlock = Me.m_ChartControl.Charts.Item(0).Layout.Categories.Label
        labelBlock.Format = "{0}"
        labelBlock.Style.FontSize = 12
        labelBlock.Style.Brush.Color = System.Windows.Media.Colors.DarkBlue
        labelBlock.Style.Typeface.FontFamily = "Arial"
        labelBlock.Style.Typeface.FontWeight = System.Windows.FontWeights.Bold
        labelBlock.Rotation = 0

        labelBlock = Me.m_ChartControl.Charts.Item(0).Layout.Values.Label
        ' Value-axis labels are whole numbers, so 1234.56 becomes "1,235".
        labelBlock.Format = "{0:N0}"
        labelBlock.Style.FontSize = 11
        labelBlock.Style.Brush.Color = System.Windows.Media.Colors.Black
        labelBlock.Style.Typeface.FontFamily = "Arial"
        labelBlock.Style.Typeface.FontWeight = System.Windows.FontWeights.Normal
        labelBlock.Rotation = 0

        'Set the values axis tooltip to display the following tooltip
        'Example: "Label x value : current year series : value"
        Me.m_ChartControl.Charts.Item(0).Layout.SeriesList.Tooltip.Format = "{0} - {1:N2}"
        Me.m_ChartControl.Charts.Item(0).Layout.Values.Tooltip.Format = "{0}, {1} - {2:N2}"

        Me.m_ChartControl.ResumeChartLayout(True)

    End Sub


    Public Sub SetScaleProperties()
        Me.m_ChartControl.SuspendChartLayout()
        ' Pins the value axis at zero so bars always rise from a zero baseline.
        Me.m_ChartControl.Charts.Item(0).Layout.ScaleAndGrid.Scale.Min = 0
        Me.m_ChartControl.Charts.Item(0).Layout.ScaleAndGrid.Grid.ValueMajor = True
        Me.m_ChartControl.Charts.Item(0).Layout.ScaleAndGrid.Grid.ValueMajorColor = System.Windows.Media.Colors.LightGray

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub


    Public Sub ShowElementLayoutForm()
        ' Each Show…LayoutForm method opens the chart library's layout editor, centred on screen,
        ' for one component.
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.Item(0).Layout.Element, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub


    Public Sub ShowElementLabelLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub


    Public Sub ShowControlFillLayoutForm()
        Manco.Chart.ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Fill, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' AddYears keeps the month and day but moves 29 February to 28 February in a non-leap
        ' year. Setting Value raises ValueChanged, which reloads the chart.
        wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddYears(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddYears(1)
    End Sub

    Private Sub wfdateTimeDayPicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeDayPicker.ValueChanged
        ' Returns without loading until Page_Loaded has run.
        If lf = 0 Then Exit Sub
        loadChartData("Production Plan for Item " + m_ItemNumber)
    End Sub

    ''' <summary>
    ''' Fetches the selected year's plan, rebuilds the chart data source from it, applies all
    ''' formatting and draws. Title2 becomes the chart title, and the footer always shows the
    ''' picker's year.
    ''' </summary>
    Private Sub loadChartData(ByVal Title2 As String)
        Try
            ' The Windows Forms wait cursor is set here and reset only after Draw completes.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Activator.GetObject only creates a remoting proxy for the object at locationURI. Any
            ' connection failure surfaces at the itemPln call below and lands in the Catch block.
            Dim GetData As rem_gen.ImsReOrderAdmin = CType(Activator.GetObject(GetType(rem_gen.ImsReOrderAdmin), locationURI), rem_gen.ImsReOrderAdmin)
            Dim ds As DataSet = New DataSet
            ' The request carries the year, the item number, the user id from settings and
            ' m_UserS. DataSet.Copy returns a separate DataSet with both schema and rows.
            ds = GetData.itemPln(Me.wfdateTimeDayPicker.Value.Year, m_ItemNumber, My.Settings.UserID, m_UserS).Copy
            dtChartData.Clear()
            ' Table 0 holds the chart rows, and this replaces the dtChartData reference with a
            ' copy of it.
            dtChartData = ds.Tables(0).Copy
            ' Table 1, row 0, column 0 supplies the available-stock caption. If that table has no
            ' rows, Rows(0) throws and the chart is not redrawn.
            txtCaptionText.Text = "Current available stock : " + ds.Tables(1).Rows(0).Item(0).ToString

            Dim monthColumn As DataColumn = Nothing
            Dim valueColumnList As List(Of DataColumn) = New List(Of DataColumn)
            Dim dataSource As Manco.Chart.Data.IChartDataSource

            ' With columns Month, Planned and Actual, Month becomes the category column and
            ' Planned and Actual become two value series. Matching on "Month" is an exact,
            ' case-sensitive string comparison.
            For Each column As DataColumn In dtChartData.Columns
                If column.ColumnName = "Month" Then
                    'This is the caterogy
                    monthColumn = column
                Else
                    'This is a value.
                    valueColumnList.Add(column)
                End If
            Next

            'Use the DataTableDataSource utility class to map a page of data to a chart.
            dataSource = New Manco.Chart.Data.DataTableDataSource(dtChartData, Manco.Chart.Data.DataOrientation.Horizontal, monthColumn, valueColumnList, "{0}")
            ' New data is loaded before formatting, because the formatting methods style
            ' Charts.Item(0) and its layout.
            Me.m_ChartControl.Charts.Item(0).LoadData(dataSource, False, True)


            'Apply the formatting and draw the chart
            Me.SetControlFillProperties()
            ' Formatting runs on every load, and the title and footer are rewritten each time, so
            ' the footer year follows the picker.
            Me.SetupTitlesAndFooters("", Title2, "Year : " + Me.wfdateTimeDayPicker.Value.Year.ToString)
            Me.SetAxisProperties("")
            Me.SetScaleProperties()

            ' Draw comes last so the chart is rendered once, after data and formatting are both in
            ' place.
            Me.m_ChartControl.Draw()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' Any exception in the load is reported through ErrorMsgWrite with the window title
            ' prefixed, and the chart keeps its previous drawing.
            Dim msg As String = Me.Title + ",  Error - unable to load ageing invoice data"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

End Class
