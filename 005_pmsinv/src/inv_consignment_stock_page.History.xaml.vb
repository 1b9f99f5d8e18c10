' Loads consignment stock history from a remote order-entry service for either one day or a whole
' month, and shows it in a grid with a caption giving the count and net value. Changing the date
' picker or the month checkbox reloads the history, but only once lf is nonzero. The previous and
' next buttons only move the picker's date, and that change raises the reload. When the page
' unloads, the search index, print copies, file path and Acrobat choice are written to the current
' user's registry.
Imports System.Web
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Principal
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Siberix.PDF
Imports System.Runtime.Serialization.Formatters
Imports rem_gen
Imports SharedFunctions


Partial Public Class inv_consignment_stock_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Fills the date range and customer into a parameter set, binds the service result to the
    ''' grid, then totals the rows. Any exception is reported with the page title and swallowed. If
    ''' the call fails, the grid and caption keep their previous contents.
    ''' </summary>
    Private Sub loadHistory()
        ' A proxy is obtained for each load. It is created outside the Try, so a failure here is
        ' not caught by the handler below.
        Dim CMS As rem_gen.IorderEntry = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)

        Dim intIndex As Integer

        Try
            Dim dsParams As New rem_gen.dtDSParameters

            Dim strCaption As String = ""

            ' In day mode the range covers the picked day from 00:00:00 to 23:59:59, and the
            ' caption is the long date.
            If Me.ChkMonth.IsChecked = False Then
                dsParams.Date1 = New DateTime(Me.wfDateTime.Value.Year, Me.wfDateTime.Value.Month, Me.wfDateTime.Value.Day, 0, 0, 0)
                dsParams.Date2 = New DateTime(Me.wfDateTime.Value.Year, Me.wfDateTime.Value.Month, Me.wfDateTime.Value.Day, 23, 59, 59)
                strCaption = Me.wfDateTime.Value.ToLongDateString

            Else
                Dim Year As Integer = Me.wfDateTime.Value.Year
                Dim Month As Integer = Me.wfDateTime.Value.Month
                ' DaysInMonth supplies the last day, so February of a leap year ends the range at
                ' day 29, 23:59:59.
                Dim DaysInMonth As Integer = DateTime.DaysInMonth(Year, Month)
                dsParams.Date1 = New DateTime(Year, Month, 1, 0, 0, 0)
                dsParams.Date2 = New DateTime(Year, Month, DaysInMonth, 23, 59, 59)
                strCaption = glPeriods.returnMonthName(Me.wfDateTime.Value.Month) & " " & Me.wfDateTime.Value.Year.ToString

            End If


            Dim intRowCount As Integer
            Dim decTotal As Decimal

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            intIndex = Me.cmbSearchIndex.SelectedIndex

            ' When nothing is selected, SelectedIndex is -1 and AccountID 0 is sent. Otherwise the
            ' combo position indexes dtIndex directly, so the combo items must stay in the same
            ' order as the dtIndex rows.
            If intIndex < 0 Then
                dsParams.AccountID = 0
            Else
                dsParams.AccountID = CInt(dtIndex.Rows(intIndex).Item("ConsignmentCustomer"))

            End If

            dsParams.intEntity = 6
            ' The total below is read back from the grid's rows, so it reflects exactly what the
            ' grid shows.
            Me.dgvHistory.DataSource = CMS.loadConsHistory(dsParams, My.Settings.UserID, m_UserS)

            decTotal = 0
            ' Each row adds UnitPrice times Qty, both multiplied late-bound from cell values. For
            ' example, rows of 2.50×4 and 10×1 give 20.
            For intRowCount = 0 To Me.dgvHistory.Rows.Count - 1
                decTotal = CDec(decTotal + (Me.dgvHistory.Rows(intRowCount).Cells("UnitPrice").Value * Me.dgvHistory.Rows(intRowCount).Cells("Qty").Value))
            Next

            ' The "####.00" format has no thousands separator and suppresses a zero integer part,
            ' so 20 shows as "20.00" and 0 as ".00".
            Me.txtCaptionText.Text = strCaption & "    Transactions :" & Me.dgvHistory.Rows.Count.ToString & "  Net Value: " & Format(decTotal, "####.00")

        Catch ex As Exception
            Dim strError = Me.Title & " , Error  - unable to load history"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' The previous and next buttons also reach this handler, because they set Value.
    ''' </summary>
    Private Sub DateTimePicker1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfDateTime.ValueChanged
        If lf = 0 Then ' not ready to display
            Exit Sub
        End If
        loadHistory()
    End Sub

    Private Sub ChkMonth_Click(sender As Object, e As EventArgs) Handles ChkMonth.Click

        If lf = 0 Then ' not ready to display
            Exit Sub

        End If

        loadHistory()

    End Sub

    ''' <summary>
    ''' In month mode, stepping a day only loads different data when the step crosses into another
    ''' month.
    ''' </summary>
    Private Sub btnPreviousDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreviousDate.Click
        Me.wfDateTime.Value = Me.wfDateTime.Value.AddDays(-1)
    End Sub

    Private Sub btnNextDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextDate.Click
        Me.wfDateTime.Value = Me.wfDateTime.Value.AddDays(1)

    End Sub

    ''' <summary>
    ''' Marks Backspace as handled at the page, so handlers later in the bubbling route do not act
    ''' on it.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles inv_consignment_stock_pg.KeyDown
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If

    End Sub

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles inv_consignment_stock_pg.Unloaded
        saveIndex()
    End Sub


    ''' <summary>
    ''' Writes four settings as strings under HKCU\SOFTWARE\Beltevex\&lt;page Name&gt;. Each has its
    ''' own Try, so one failure does not stop the rest, and every failure is ignored.
    ''' </summary>
    Private Sub saveIndex()

        Try
            Dim key As RegistryKey
            ' OpenSubKey returns Nothing when the key is missing, so the Else branch builds the
            ' path and writes the value there. A SelectedIndex of -1 is stored as the string "-1".
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not key Is Nothing Then
                key.SetValue("pos", Me.cmbSearchIndex.SelectedIndex.ToString())
                key.Close()
            Else
                Dim ruk As RegistryKey

                ' Registry key names ignore case, so "Software" is the same key as "SOFTWARE".
                ' CreateSubKey opens a key that already exists, so this path works whether or not
                ' Beltevex is present.
                ruk = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim IndexKey As RegistryKey = ruk.CreateSubKey("Beltevex")
                Dim IndexSubKey As RegistryKey = IndexKey.CreateSubKey(Me.Name)
                IndexSubKey.SetValue("pos", Me.cmbSearchIndex.SelectedIndex.ToString())
                IndexSubKey.Close()
                IndexKey.Close()
                ruk.Close()
            End If


        Catch ex As Exception

        End Try

        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not key Is Nothing Then
                ' The copies value is stored exactly as the control's text, without any check that
                ' it is a number.
                key.SetValue("copies", Me.NumericPrintCopies.Text)
                key.Close()
            Else
                Dim ruk As RegistryKey

                ruk = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim IndexKey As RegistryKey = ruk.CreateSubKey("Beltevex")
                Dim IndexSubKey As RegistryKey = IndexKey.CreateSubKey(Me.Name)
                IndexSubKey.SetValue("copies", Me.NumericPrintCopies.Text)
                IndexSubKey.Close()
                IndexKey.Close()
                ruk.Close()
            End If


        Catch ex As Exception

        End Try

        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not key Is Nothing Then
                ' If filePath is Nothing, SetValue throws, and the empty Catch drops the error, so
                ' no file path is saved.
                key.SetValue("filepath", Me.filePath)
                key.Close()
            Else
                Dim ruk As RegistryKey

                ruk = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim IndexKey As RegistryKey = ruk.CreateSubKey("Beltevex")
                Dim IndexSubKey As RegistryKey = IndexKey.CreateSubKey(Me.Name)
                IndexSubKey.SetValue("filepath", Me.filePath)
                IndexSubKey.Close()
                IndexKey.Close()
                ruk.Close()
            End If


        Catch ex As Exception

        End Try

        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not key Is Nothing Then
                ' The Acrobat choice is saved as a combo index, so it stays meaningful only while
                ' the combo's items keep the same order.
                key.SetValue("acrobat", Me.cmbPrintAcrobat.SelectedIndex.ToString())
                key.Close()
            Else
                Dim ruk As RegistryKey

                ruk = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim IndexKey As RegistryKey = ruk.CreateSubKey("Beltevex")
                Dim IndexSubKey As RegistryKey = IndexKey.CreateSubKey(Me.Name)
                IndexSubKey.SetValue("acrobat", Me.cmbPrintAcrobat.SelectedIndex.ToString())
                IndexSubKey.Close()
                IndexKey.Close()
                ruk.Close()
            End If


        Catch ex As Exception

        End Try

    End Sub

End Class
