' A stock transfer page loads its data and restores per-user settings, then offers navigation,
' help, Excel export and printing for its grids. On load it builds the table schema, loads its
' lookup sets and reads data, in that order, before reading several values from one current-user
' registry key into controls. Close and OK step back through the navigation journal, or go to
' HomePage.xaml when there is no history. Export and print act on the grid of the selected tab,
' and printing goes through a Windows Forms print dialog with pages drawn by printDoc_PrintPage.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Windows.Input
Imports System.Windows.Media


Imports SharedFunctions.ConnectionClass
Imports SharedFunctions.CommonFunctions
Imports SharedFunctions.DataGridFunctions
Imports SharedFunctions.de_serialise
Imports pmsPrintFunctions
Imports CLIReports
Imports CLILib


Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"

    Dim dsAttributesCache As New DataSet
    Dim dsoeAttributesCache As New DataSet
    ''' <summary>
    ''' PDF storage folder read from the registry on load and shown in the file path button's
    ''' tooltip and label.
    ''' </summary>
    Dim filepath As String = ""
    Dim fullPath As String = ""
    Dim dtAdr As New DataTable
#Region "initialise"


    ''' <summary>
    ''' Write-only; the value is only stored in m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
      Set(ByVal value As String)
        m_UserS = value
      End Set
    End Property

    ''' <summary>
    ''' The schema is set up before the load routines and readData run, and the registry settings
    ''' are applied after them. Each setting sits in its own Try, so one failed read leaves the
    ''' others intact.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Loaded

      statBarSettings()
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
      tableSchema()

      loadBRIndex()
      loadTrs99()
      loadTrs99Import()
      loadValueRanges()

      Call readData()
      ' Default used when the registry key is absent or reading it throws.
      txtNotes.Text = "1"

      Try
        Dim key As Microsoft.Win32.RegistryKey
        ' Opened read-only (False); a missing key returns Nothing and the default stays.
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", False)
        If key IsNot Nothing Then
          ' When the key exists but the "value" entry does not, GetValue returns its supplied
          ' default instead of the "1" set above.
          txtNotes.Text = key.GetValue("value", "")
          key.Close()
        End If

      Catch ex As Exception
        txtNotes.Text = "1"
      End Try

      Try
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", False)
        If key IsNot Nothing Then
          filepath = key.GetValue("filepath", "")
          key.Close()
        End If

      Catch ex As Exception
        filepath = ""
      End Try

      btnFilePath.ToolTip = "PDF Document Storage FilePath: " & filepath

      lblpdfFilepath.Text = filepath

      ''sets up within the registry the printer facility for debit notes
      Try
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", False)
        If key IsNot Nothing Then
          ' The stored number becomes a list index; with no entry it is 1, the second item. An
          ' index the combo rejects throws, and the empty Catch leaves the selection unchanged.
          cmbPrintAcrobatDebit.SelectedIndex = key.GetValue("position", 1)
          key.Close()

        End If

      Catch ex As Exception
      End Try

      ''sets up within the registry the printer facility for credit notes
      Try
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", False)
        If key IsNot Nothing Then
          cmbPrintAcrobatCredit.SelectedIndex = key.GetValue("positionimport", 1)
          key.Close()
        End If

      Catch ex As Exception

      End Try

      Try
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", False)
        If key IsNot Nothing Then
          ' CBool turns the stored value into the check state; the default 1 gives checked.
          chkShowCosts.IsChecked = CBool(key.GetValue("showcosts", 1))
          key.Close()
        End If

      Catch ex As Exception

      End Try

      lf = 1
    End Sub

    Private Sub statBarSettings()

      Try


      Catch ex As Exception
        Dim errmsg As String = Title & "  Error - unable to apply settngs  "
        ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
      End Try

    End Sub

    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim dlg As New frmAdmin
      If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
      End If
      dlg.Dispose()
    End Sub
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        ' Goes back through the journal when possible; otherwise it navigates to the home page
        ' through the page's navigation service.
        If (Me.NavigationService.CanGoBack) Then
          Me.NavigationService.GoBack()
        Else
          Dim _myService As NavigationService = NavigationService.GetNavigationService(Me)
          _myService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
        End If
      Catch ex As Exception
          ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
      End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      System.Windows.Application.Current.Shutdown()
    End Sub


    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim dlg As New frmAbout
      dlg.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnHelp.Click
      getHelpFile()
    End Sub
    Private Sub getHelpFile()
      Try
        Dim _nav As NavigationService = NavigationService.GetNavigationService(Me)
        ' Opens the manual URL from the settings as an absolute URI; any failure is reported
        ' through ErrorMsgWrite rather than raised.
        _nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
      Catch ex As Exception
        Dim errmsg As String = Title & " , Error  - unable to load help file url "
        ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
      End Try
    End Sub

#End Region

#Region "datagrid"


    ''' <summary>
    ''' Same close behaviour as the Close menu item: back when there is history, else HomePage.xaml.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
      Try
        If (Me.NavigationService.CanGoBack) Then
          Me.NavigationService.GoBack()
        Else
          Dim nw As NavigationService = NavigationService.GetNavigationService(Me)
          nw.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
        End If
      Catch ex As Exception
        Dim errmsg As String = Title & " , Error  - unable to close"
        ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)

      End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcelDatatable.Click


      ' The selected tab's Name picks the grid. Tabs not listed in the Select Case export nothing,
      ' and each grid's DataSource is cast to a DataTable.
      Dim tabitem As System.Windows.Controls.TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
      Dim TabPagetype As String = tabitem.Name.ToString()

      Select Case TabPagetype
        Case "TabPageCreateTransfer"          'debits

          Dim excel As New ExcelPrintData
          excel.CopyToExcel(CType(dgvDebit.DataSource, System.Data.DataTable), "")

        Case "TabPageImportTransfer"        'credits
          Dim excel As New ExcelPrintData
          excel.CopyToExcel(CType(dgvCredit.DataSource, System.Data.DataTable), "")

        Case "TabPageDebitsHistory"             'electronic item movement logs
          Dim excel As New ExcelPrintData
          excel.CopyToExcel(CType(dgvDebitLog.DataSource, System.Data.DataTable), "")

      End Select

    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintDatatable.Click
      'prints selected datatable

      printGrid()

    End Sub
    Private Sub printGrid()

      ' A new PrintDocument is made on each call, so the PrintPage handler is attached once per
      ' document.
      Dim pd As New System.Drawing.Printing.PrintDocument

      'sets the page orientation on the print
      pd.DefaultPageSettings.Landscape = True

      ''identifies the correct datagrid name
      Dim tabitem As System.Windows.Controls.TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)

      ' The tab header text becomes the print job name.
      pd.DocumentName = tabitem.Header.ToString()

      AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

      Dim ps As New System.Windows.Forms.PrintDialog
      ps.Document = pd

      Dim dr As System.Windows.Forms.DialogResult = ps.ShowDialog()
      If dr = System.Windows.Forms.DialogResult.OK Then
        ' lp and pc are reset to 0 before every print run, and only after the user confirms the
        ' dialog.
        lp = 0
        pc = 0

        pd.Print()

      End If


    End Sub

#End Region
  End Class
