' Runs the sales order entry page. On load it fills the search and new-item combo boxes from text
' files next to the executable, and restores a filter checkbox and a PDF file path from the
' current user's registry key named after the page. It then loads order types from a remote
' administration service and reads saved preview lines from an XML file. Order types are cached in
' a DataSet, and the service is called only while that cache has no tables. Menu and button
' handlers go back, go home, shut down, or open help and about. Failures are reported through
' WriteMsg and are not rethrown.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Data.Sql
Imports System.Windows.Controls.Primitives
Imports Siberix.PDF
Imports System.Windows.Forms


Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Net.Mail
Imports System.Windows.Documents.FixedPage

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

    Private dtIndex As New DataTable
    Private dtLocations As New DataTable
    Private dtLines As New DataTable("Preview")
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Stays empty until oeAttributesDB fills it. A table count of zero is how that method tells
    ''' the cache has not been loaded.
    ''' </summary>
    Private dsoeAttributesCache As New DataSet
    Private dsCustDetails As New DataSet
    Private dtQuotationsIndex As New DataTable
    Private dtQuotationDetails As New DataTable
    ''' <summary>
    ''' Read from the registry in Page_Loaded and shown in the label and tooltip. It stays empty
    ''' when the key or value is absent.
    ''' </summary>
    Private filePath As String = ""
    Private fullPath As String = ""
    Private dtBadr As New DataTable
    Private dtContracts As New DataTable
    Private dtItemPricing As New DataTable
    Private dtPrint As New DataTable
    Private itemPriceCache As String = ""
    Private addressIDCache As Integer = 0

    ''' <summary>
    ''' Stores m_UserS, which oeAttributesDB sends to the service with the user ID. Set it before
    ''' the page loads, because Page_Loaded runs that call.
    ''' </summary>
    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The order matters: loadSearchHistory must fill cmbSearchIndex before its first item is taken
    ''' as the value handed to findIndex.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles soe_entry_pg.Loaded
        Try

            statBarSettings()
            loadSearchHistory()
            tableSchemas()

            setdgvQuotationIndex_style()
            dgvQuoteDetails_Style()

            setdgvAckOrdersStyling()

            loadWorkOrderTypes()
            detailsSectionLoad("", 0)

            ' Any registry failure is swallowed, so the checkbox keeps its designed state. A
            ' missing value reads as 0, leaving it unchecked, and 1 checks it.
            Try
                Dim reg As RegistryKey
                Dim dd As Integer
                reg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If reg IsNot Nothing Then
                    dd = CInt(reg.GetValue("filter", 0))
                    reg.Close()

                    chkSearchBy.IsChecked = dd <> 0
                End If
            Catch ex As Exception
            End Try

            ' A failure here resets filePath to empty, so the label then shows just "filepath: ".
            Try
                Dim reg As RegistryKey
                reg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If reg IsNot Nothing Then
                    filePath = CStr(reg.GetValue("filepath", ""))
                    reg.Close()
                End If
            Catch ex As Exception
                filePath = ""
            End Try

            lblpdfFilepath.Text = "filepath: " & filePath
            btnFilePath.ToolTip = "filepath: " & filePath


            ' Falls back to "0" when no search history was loaded, for example when the index99
            ' file is missing.
            Dim dStr As String = "0"
            If cmbSearchIndex.Items.Count > 0 Then
                dStr = cmbSearchIndex.Items.Item(0).ToString
            End If

            lf = 1
            findIndex(dStr)
            readData()

            e.Handled = True

        Catch ex As Exception
            Dim str As String
            str = Me.Title & "  , Error  - unable to load "
            WriteMsg(str, ex.Message, True)

        End Try

    End Sub
    Private Sub statBarSettings()
        Try


        Catch ex As Exception
            Dim str As String
            str = Me.Title & "  Error - unable to apply settngs  "
            WriteMsg(str, ex.Message, True)
        End Try

    End Sub
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        ' manual connectionstring 
        Dim frm As New frmAdmin
        ' The dialog is modal, so the form is disposed only after it closes.
        If frm.ShowDialog() = Forms.DialogResult.OK Then


        End If
        frm.Dispose()

    End Sub
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)

        Try

            ' Goes back if there is history, otherwise navigates to the home page, so closing
            ' always leaves this page.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim NavService As NavigationService = NavigationService.GetNavigationService(Me)
                NavService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)

        End Try


    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)

        Dim frm As New frmAbout
        frm.Show()


    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs) Handles btnHelp.Click
        getHelpFile()

    End Sub
    Private Sub getHelpFile()
        Try

            Dim NavService As NavigationService = NavigationService.GetNavigationService(Me)
            ' New Uri with a single string needs an absolute address. A relative manualURL setting
            ' throws, and the error is reported below.
            NavService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim str As String
            str = Me.Title & " , Error  - unable to load help file url "
            WriteMsg(str, ex.Message, True)
        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try

            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim NavService As NavigationService = NavigationService.GetNavigationService(Me)
                NavService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If

        Catch ex As Exception
            Dim str As String
            str = Me.Title & " , Error  - unable to close "
            WriteMsg(str, ex.Message, True)
        End Try


    End Sub

    Private Sub readData()
        Try


            ' The file name comes from the page's Name, e.g. a page named "soe_entry_pg" reads
            ' "soe_entry_pg.xml" in the application folder. No file means no preview rows.
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & Name & ".xml") Then
                dtLines.ReadXml(My.Application.Info.DirectoryPath & "\" & Name & ".xml") ' Or could use ds.ReadXml if a whole dataset   
                setLineEditTextPositions()
            End If
        Catch ex As Exception
            Dim str As String
            str = Me.Title & ", Error  - unable to read saved preview file"
            WriteMsg(str, ex.Message, True)
        End Try


    End Sub
    Private Sub loadSearchHistory()
        Try

            Dim sr As StreamReader
            Dim line As String




            ' The second argument lets the reader detect the encoding from a byte order mark. A
            ' missing items file is skipped, so the index99 file is still read.
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & Name & "_items_index99.txt") Then
                sr = New StreamReader(My.Application.Info.DirectoryPath & "\" & Name & "_items_index99.txt", True)
                ' Peek returns -1 at end of stream, so each remaining line becomes one combo item,
                ' blank lines included.
                While sr.Peek <> -1
                    line = sr.ReadLine()
                    cmbNewItem.Items.Add(line)
                End While
                sr.Close()
            End If
            'get index 99 data 
            sr = New StreamReader(My.Application.Info.DirectoryPath & "\" & Name & "index99.txt", True)
            While sr.Peek <> -1
                line = sr.ReadLine()
                cmbSearchIndex.Items.Add(line)
            End While
            sr.Close()
        Catch ex As Exception
            Dim str As String
            str = Me.Title & " , Error  - Unable to read saved values "
            WriteMsg(str, ex.Message, False)
        End Try

    End Sub

    Private Sub loadWorkOrderTypes()
        Try

            oeAttributesDB()

            cmbLineOrderType.DisplayMemberPath = "OrderType"
            cmbLineOrderType.SelectedValuePath = "OrderTypeID"
            ' The combo shows rows in table order, while the separately sorted view is used only
            ' to find the position given to orderTypeRow for "SalesOrder".
            cmbLineOrderType.ItemsSource = dsoeAttributesCache.Tables(0).DefaultView

            Dim dv As New DataView(dsoeAttributesCache.Tables(0))
            dv.Sort = "OrderType"
            cmbLineOrderType.SelectedIndex = orderTypeRow(dv, "SalesOrder") ' - to set the combo box to this value when starting program

        Catch ex As Exception
            Dim str As String
            str = Me.Title & " , Error  - unable to read types  "
            WriteMsg(str, ex.Message, True)
        End Try

    End Sub
    Private Sub oeAttributesDB()
        If dsoeAttributesCache.Tables.Count = 0 Then

            ' Activator.GetObject returns a .NET Remoting proxy for the interface at locationURI.
            ' The remote call happens only when oeAttributesload is invoked.
            Dim newoeAttri As rem_gen.Iadministration = DirectCast(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            ' Copy gives the cache its own DataSet, independent of the one the service returned.
            dsoeAttributesCache = newoeAttri.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If

    End Sub

End Class
