Imports rem_gen
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Navigation
Imports pmsPrintFunctions
Imports SharedFunctions

Imports Manco.Chart
Imports Manco.Chart.Generic
Imports Manco.Chart.Layouts
Imports Manco.Chart.Layouts.Theme
Imports Manco.Chart.Data
Imports Manco.Chart.Primitives

Partial Public Class acc_main_page
    Inherits System.Windows.Controls.Page
    ''' <summary>
    ''' User value supplied by the caller through UserS and sent with every ageing request; it must
    ''' be assigned before the page loads to affect the first chart.
    ''' </summary>
    Private m_UserS As String
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Dim lf, lp, pc As Integer

    ''' <summary>
    ''' Holds the last table returned by the server; loadChartDataAgeing replaces it, and
    ''' btnExcelDatatable_Click exports whatever it holds at that moment.
    ''' </summary>
    Dim dtChartData As New DataTable

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        m_ChartControl.UnlockKey = "YOUR-MANCO-CHART-UNLOCK-KEY"
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public WriteOnly Property UserS As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' The status bar is filled before the data load, so company and user details appear even if
    ''' the remote call fails; AccountID 0 is passed with a title such as "Ageing Invoices on"
    ''' followed by today's short date.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call statBarSettings()

        lf = 1
        Call loadChartDataAgeing("Ageing Invoices on " & Now.ToShortDateString, My.Settings.CurrencySymbol, 0)

    End Sub

    Private Sub statBarSettings()
        Try

            lblStatus.Foreground = Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString

            ' In VB string comparison, Nothing counts as equal to "", so an unset AccountName
            ' takes the red "No Company" branch rather than throwing.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB


            End If
        Catch ex As Exception
            Dim strExMsg As String = Me.Title & "  Error - unable to apply settngs  "
            Call ErrorMsgWrite.WriteMsg(strExMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAdmin
        ' The dialog result is not acted on; the form is disposed whichever way the dialog closes.
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub


    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Goes back when there is history; otherwise, for example when the page was opened
            ' directly, it falls back to HomePage.xaml so the Close command still leaves the page.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nvs As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                nvs.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAbout
        frm.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim nvs As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' The single-argument Uri constructor requires manualURL to be a well-formed absolute
            ' address; a malformed setting throws here and is reported through the catch block.
            nvs.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strExMsg As String = Me.Title & " , Error  - unable to load help file url "
            Call ErrorMsgWrite.WriteMsg(strExMsg, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Behaves the same as mnuClose_Click: back when possible, else home.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nvs As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                nvs.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strExMsg As String = Me.Title & " , Error  - unable to close"
            Call ErrorMsgWrite.WriteMsg(strExMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnPrintChart_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ChartUtilities.Print(m_ChartControl)

    End Sub

    Private Sub btnSaveChartAsFile_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ChartUtilities.SaveImageToFile(m_ChartControl)

    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ed As New ExcelPrintData
        ' Exports the current dtChartData. If the last load failed after the Clear but before the
        ' new table arrived, this is the old table with its rows removed.
        ed.CopyToExcel(dtChartData, "")
    End Sub

    Public Sub SetControlFillProperties()
        ' Suspending layout lets the border and radius changes below trigger one redraw at
        ' ResumeChartLayout(True) instead of one per property.
        Me.m_ChartControl.SuspendChartLayout()

        '//Set fill and shadow properties of the control
        m_ChartControl.Charts.ControlLayout.RadiusX = 15
        m_ChartControl.Charts.ControlLayout.RadiusY = 15
        With m_ChartControl.Charts.ControlLayout.Fill
            .ShowBorder = True
            .Border.Width = 2
            ' Opaque border colour (alpha 255), given as RGB components.
            .Border.Brush.Color = System.Windows.Media.Color.FromArgb(255, 118, 136, 221)
        End With

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub

    Public Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal footer As String)
        Me.m_ChartControl.SuspendChartLayout()

        '//Setup titles and footers
        Dim title As Layouts.TextBlock = Nothing
        ' The first title is reused when it exists, so repeated loads restyle one title instead of
        ' stacking new ones.
        If m_ChartControl.Charts.ControlLayout.Titles.Count = 0 Then
            title = m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
        Else
            title = m_ChartControl.Charts.ControlLayout.Titles(0)
        End If
        ' With Title1 "Sales" and Title2 "Q1" the text becomes "Sales - Q1"; an empty Title1
        ' leaves just Title2, as the ageing load uses it.
        If Title1 > "" Then
            title.Text = Title1 & " - " & Title2
        Else
            title.Text = Title2
        End If

        title.TextAlignment = TextAlignment.Center
        title.Style.Brush.Color = Colors.DarkBlue
        title.Style.FontSize = 14
        title.Style.Typeface.FontFamily = "Arial"
        title.Style.Typeface.FontWeight = FontWeights.Bold
        With title.Style.Fill
            .Brush.Color = Colors.White
        End With

        '//Setup footer
        Dim fts As Layouts.Titles = m_ChartControl.Charts.ControlLayout.Footers
        fts.Location = 5

        Dim fot As Layouts.TextBlock = Nothing
        ' The footer follows the same reuse-or-create rule as the title, keeping a single footer
        ' across reloads.
        If m_ChartControl.Charts.ControlLayout.Footers.Count = 0 Then
            fot = m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()
        Else
            fot = m_ChartControl.Charts.ControlLayout.Footers(0)
        End If
        fot.Text = footer
        fot.TextAlignment = TextAlignment.Center
        fot.Style.Brush.Color = Colors.Black
        fot.Style.FontSize = 12
        fot.Style.Typeface.FontFamily = "Arial"
        fot.Style.Typeface.FontWeight = FontWeights.Normal
        With fot.Style.Fill
            .Brush.Color = Colors.White
        End With

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub

    ''' <summary>
    ''' Opens an interactive editor on the same titles collection that SetupTitlesAndFooters styles;
    ''' a later reload reapplies the fixed styling over any edits made here.
    ''' </summary>
    Public Sub ShowTitlesLayoutForm()
        '//Shows titles layout form 
        ChartUtilities.EditLayoutComponent(m_ChartControl.Charts.ControlLayout.Titles, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    Public Sub ShowFootersLayoutForm()
        '//Shows footers layout form 
        ChartUtilities.EditLayoutComponent(m_ChartControl.Charts.ControlLayout.Footers, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    ''' <summary>
    ''' Styles chart 0's axes, legend, element labels and tooltips; curSymb becomes the value-axis
    ''' title, so the currency symbol labels the amounts.
    ''' </summary>
    Private Sub SetAxisProperties(ByVal curSymb As String)
        Me.m_ChartControl.SuspendChartLayout()

        '//Setup categories title
        With Me.m_ChartControl.Charts(0).Layout.Categories.Title
            .TextAlignment = TextAlignment.Center
            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 12
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
        End With

        '//Setup series list title
        With m_ChartControl.Charts(0).Layout.SeriesList.Title
            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 12
            .TextAlignment = TextAlignment.Left
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
        End With

        '//Setup values title 
        With Me.m_ChartControl.Charts(0).Layout.Values.Title
            .Text = curSymb
            .Style.Brush.Color = Colors.Black
            .Style.FontSize = 14
            .Style.Typeface.FontFamily = "Arial"
            .TextAlignment = TextAlignment.Center
            .Style.Typeface.FontWeight = FontWeights.Bold
        End With

        '//Setup legend style
        With Me.m_ChartControl.Charts(0).Layout.Legend
            .Placement = LegendPlacement.Right
            .Style.Brush.Color = Colors.Black
            With .Style.Fill
                ' Alpha 127 makes the legend background roughly half-transparent white, so chart
                ' elements behind it stay visible.
                .Brush.Color = Color.FromArgb(127, 255, 255, 255)
                .ShowBorder = True
                .Border.Brush.Color = Colors.Red
                .Border.Width = 2
            End With
            .ShapeDefinition.ShapeType = ShapeType.RoundedRectangle
            .ShapeDefinition.RadiusX = 10
            .ShapeDefinition.RadiusY = 10
            .Rows = 0
            .Columns = 0
        End With

        'Setup Series layout
        With Me.m_ChartControl.Charts(0).Layout.Element
            .Border.Brush.Color = Colors.White
            .Border.Width = 2
            .ShowShadow = True
            .UseBevelEffect = True
            .UseSeriesColor = True
            .ShowValues = True
            '//Setup elements label

            .ElementLabel.Style.Typeface.FontFamily = "Arial"
            .ElementLabel.Style.FontSize = 11
            .ElementLabel.Style.Brush.Color = Colors.Black
            .ElementLabel.Rotation = 90
            ' N1 shows one decimal with group separators, e.g. 1234.56 prints as "1,234.6" in an
            ' en-US culture.
            .ElementLabel.Format = "{0:N1}"
            .ElementLabel.Rotation = 0
            With .ElementLabel.Style.Fill
                .Brush.Color = Colors.White
            End With
        End With

        With Me.m_ChartControl.Charts(0).Layout.Categories.Label
            .Format = "{0}"

            .Style.FontSize = 12
            .Style.Brush.Color = Colors.Black
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
            .Rotation = 0
        End With

        With Me.m_ChartControl.Charts(0).Layout.Values.Label
            ' N0 drops decimals on the value axis, e.g. 1234.5 prints as "1,235" in an en-US
            ' culture.
            .Format = "{0:N0}"

            .Style.FontSize = 11
            .Style.Brush.Color = Colors.Black
            .Style.Typeface.FontFamily = "Arial"
            .Style.Typeface.FontWeight = FontWeights.Normal
            .Rotation = 0
        End With


        '//Setup series list tooltip
        Me.m_ChartControl.Charts(0).Layout.SeriesList.Tooltip.Format = "{0} - {1:N2}"

        '//Setup values tooltip
        Me.m_ChartControl.Charts(0).Layout.Values.Tooltip.Format = "{0}, {1} - {2:N2}"

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub

    Public Sub SetScaleProperties()
        Me.m_ChartControl.SuspendChartLayout()

        With Me.m_ChartControl.Charts(0).Layout.ScaleAndGrid
            ' Fixing the minimum at 0 keeps bars anchored to zero instead of letting the scale
            ' start at the smallest data value.
            .Scale.Min = 0

            .Grid.ValueMajor = True
            .Grid.ValueMajorColor = Colors.LightGray

        End With

        Me.m_ChartControl.ResumeChartLayout(True)
    End Sub

    ''' <summary>
    ''' Opens an editor on the element layout that SetAxisProperties configures, so edits there last
    ''' only until the next reload.
    ''' </summary>
    Public Sub ShowElementLayoutForm()
        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    Public Sub ShowElementLabelLayoutForm()
        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts(0).Layout.Element.ElementLabel, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub

    Public Sub ShowControlFillLayoutForm()
        ChartUtilities.EditLayoutComponent(Me.m_ChartControl.Charts.ControlLayout.Fill, System.Windows.WindowStartupLocation.CenterScreen, Nothing)
    End Sub


    Private Sub loadChartDataAgeing(ByVal Title2 As String, ByVal curSymb As String, ByVal AccountID As Integer)
        Try
            ' Uses the Windows Forms cursor; every exit path, including the catch block, sets it
            ' back to Arrow.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Activator.GetObject returns a remoting proxy for locationURI without contacting the
            ' server; connection errors surface on the first call below and go to the catch block.
            Dim dk As Iaccounts_rpt = DirectCast(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            dtChartData.Clear()

            ' A copy of the returned table is kept, so the page owns its own DataTable independent
            ' of the object the proxy handed back.
            dtChartData = dk.AgeingInvoicesLoad(AccountID, 99, My.Settings.UserID, m_UserS).Copy

            Dim measure As DataColumn = Nothing
            Dim series As New List(Of DataColumn)()

            ' The column named "Days" becomes the measure and every other column becomes a series;
            ' a table with Days plus three amount columns yields three series. With no "Days"
            ' column, measure stays Nothing.
            For Each col As DataColumn In dtChartData.Columns
                If col.ColumnName = "Days" Then
                    measure = col
                Else
                    series.Add(col)
                End If
            Next

            Dim dataSource As IChartDataSource = New DataTableDataSource(dtChartData, DataOrientation.Columns, measure, series, "{0}")
            m_ChartControl.Charts(0).LoadData(dataSource, False, True)

            ' Styling is applied after LoadData and before Draw, so the final draw reflects both
            ' the new data and all layout settings.
            SetControlFillProperties()
            '//Setup titles and footers
            Call SetupTitlesAndFooters("", Title2, "Days Outstanding")

            Call SetAxisProperties(curSymb)
            Call SetScaleProperties()

            m_ChartControl.Draw()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
        Catch ex As Exception
            ' Resetting the cursor here keeps the wait cursor from staying after a failed load.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            Dim strExMsg As String = Me.Title & ",  Error - unable to load ageing invoice data"
            Call ErrorMsgWrite.WriteMsg(strExMsg, ex.Message, True)
        End Try
    End Sub


    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Marking Backspace as handled stops the KeyDown event from bubbling to parent elements,
        ' so their handlers do not act on it.
        If e.Key = Key.Back Then
            e.Handled = True
        End If
    End Sub

    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call saveIndex()
    End Sub

    Private Sub saveIndex()
    End Sub


End Class
