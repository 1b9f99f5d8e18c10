' Loads released purchase order lines into a read-only grid, either for the selected supplier
' account or for all suppliers, fetching them from a remote purchasing service and showing a
' net-value caption. It also saves the page's user choices when the page unloads.
' loadReleasedLines reads the account list dtIndex by the combo box's selected index and fills
' dtCurrent, which then becomes the grid's data source. saveIndexes keeps a most-recent-first list
' of searched accounts in a per-user text file. It also writes the filter, file path, delivery
' time, notes, print option and copy count to a current-user registry subkey named after the page.
Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.DataTable
Imports System.Data.DataRow
Imports System.Runtime.InteropServices.Marshal
Imports pms_inv.SharedFunctions
Imports pms_inv.pmsPrintFunctions
Imports rem_gen

Partial Public Class pur_backorders_print_page
  Inherits System.Windows.Controls.Page


#Region "Declarations"


  ''' <summary>
  ''' Load gate: while it is zero, loadReleasedLines returns False without calling the service or
  ''' touching the grid.
  ''' </summary>
  Dim lf As Integer
  ''' <summary>
  ''' User string passed to the order-line service; with spaces and dots removed, it also forms part
  ''' of the saved search-index file name.
  ''' </summary>
  Dim m_UserS As String
#End Region

#Region "load data"

  ''' <summary>
  ''' Returns True once the grid is bound. Returns False when lf is zero, when no account is
  ''' selected (Exit Function leaves the default False), or when any step throws.
  ''' </summary>
  Private Function loadReleasedLines() As Boolean
    Try
      If lf = 0 Then
        Return False
      End If
      Dim i As Integer = cmbAccountIDs.SelectedIndex
      If i < 0 Then Exit Function
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
      Dim m_ID As Integer
      ' When all suppliers are viewed, 0 is sent in place of an account ID; otherwise the ID comes
      ' from the dtIndex row at the combo box position, so dtIndex and the combo items must share
      ' the same order.
      If chkViewAllSuppliers.IsChecked = True Then
        m_ID = 0
      Else
        m_ID = dtIndex.Rows(i).Item("AccountID")
      End If


      Dim Netvalue As Decimal
      Dim j As Integer

      ' Activator.GetObject only builds a remoting proxy for locationURI; the server is first
      ' contacted at the OrderLinesload call, and its result is copied into a local table.
      Dim dataAccess As IpurchasingOrders = _
          DirectCast(Activator.GetObject(GetType(IpurchasingOrders), locationURI), IpurchasingOrders)
      dtCurrent = dataAccess.OrderLinesload(m_ID, 1, My.Settings.UserID, m_UserS).Copy()
      ' A hidden column mapping affects only the table's XML output, not the grid; the grid shows
      ' just the columns added below because AutoGenerateColumns is False.
      dtCurrent.Columns("Source").ColumnMapping = MappingType.Hidden
      dtCurrent.Columns("UnitDescription").ColumnMapping = MappingType.Hidden
      dtCurrent.Columns("ItemOrderSourceID").ColumnMapping = MappingType.Hidden

      'calculate net value
      For j = 0 To dtCurrent.Rows.Count - 1
        ' Each line is rounded to two places before summing. For example, 3 x 1.237 = 3.711 gives
        ' 3.71 and 2 x 0.504 = 1.008 gives 1.01, so the caption shows 4.72.
        Netvalue = Netvalue + Decimal.Round((dtCurrent.Rows(j).Item("OrderQty") * dtCurrent.Rows(j).Item("UnitPrice")), 2)
      Next

      Dim stitle2 As String
      ' The currency symbol comes from the selected account row even when all suppliers are being
      ' viewed.
      stitle2 = dtIndex.Rows(i).Item("CurrencySymbol")

      txtCaptionText.Text = "Net Commitment Value: " + stitle2 + " " + Netvalue.ToString("N2") + "   Order Lines: " + dtCurrent.Rows.Count.ToString()

      ' Clearing first keeps repeated loads from adding a second set of columns.
      dgvCurrent.Columns.Clear()

      With dgvCurrent
        .EditMode = Forms.DataGridViewEditMode.EditOnEnter
        .SelectionMode = Forms.DataGridViewSelectionMode.FullRowSelect
        .AllowUserToAddRows = False
        .ScrollBars = System.Windows.Forms.ScrollBars.Both
        .AllowUserToDeleteRows = False
        .ReadOnly = True
        .RowsDefaultCellStyle.BackColor = Drawing.Color.White
        .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
        .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
        .BackgroundColor = Drawing.SystemColors.Window
        .BorderStyle = Forms.BorderStyle.None
        .ForeColor = Drawing.Color.Black
        .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
        .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
        .AutoGenerateColumns = False
        .AutoSizeColumnsMode = Forms.DataGridViewAutoSizeColumnsMode.Fill
        .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
        .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
        .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
        .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
        .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

        ' Supplier starts hidden and is switched on only in all-suppliers mode, after all columns
        ' are built.
        Dim txtc_Supplier As New Forms.DataGridViewTextBoxColumn
        txtc_Supplier.DataPropertyName = "Supplier"
        txtc_Supplier.Name = "Supplier"
        txtc_Supplier.HeaderText = "Supplier"
        txtc_Supplier.FillWeight = 100
        txtc_Supplier.Visible = False
        .Columns.Add(txtc_Supplier)


        Dim txtc11 As New Forms.DataGridViewTextBoxColumn
        txtc11.DataPropertyName = "PurchaseOrder"
        txtc11.Name = "PurchaseOrder"
        txtc11.HeaderText = "Order No"
        txtc11.FillWeight = 89
        .Columns.Add(txtc11)


        Dim dtc As New Forms.DataGridViewTextBoxColumn
        dtc.DataPropertyName = "ContractNo"
        dtc.Name = "ContractNo"
        dtc.HeaderText = "ContractNo"
        dtc.FillWeight = 75
        .Columns.Add(dtc)

        Dim txtc As New Forms.DataGridViewTextBoxColumn
        txtc.DataPropertyName = "ItemNumber"
        txtc.Name = "ItemNumber"
        txtc.HeaderText = "ItemNumber"
        txtc.FillWeight = 105
        .Columns.Add(txtc)

        Dim t_column As New Forms.DataGridViewTextBoxColumn
        t_column.DataPropertyName = "Description"
        t_column.Name = "Description"
        t_column.HeaderText = "Description"
        t_column.FillWeight = 170
        .Columns.Add(t_column)


        Dim m_column As New Forms.DataGridViewTextBoxColumn
        m_column.DataPropertyName = "OrderQty"
        m_column.Name = "OrderQty"
        m_column.HeaderText = "Qty"
        m_column.FillWeight = 50
        .Columns.Add(m_column)

        Dim uc1 As New Forms.DataGridViewTextBoxColumn
        uc1.DataPropertyName = "UnitPrice"
        uc1.Name = "UnitPrice"
        uc1.DefaultCellStyle.Format = "N2"
        uc1.HeaderText = "UnitPrice"
        uc1.FillWeight = 75


        .Columns.Add(uc1)

        Dim qc1 As New Forms.DataGridViewTextBoxColumn
        qc1.DataPropertyName = "UnitQty"
        qc1.Name = "UnitQty"
        qc1.HeaderText = "Unit"
        qc1.FillWeight = 50


        .Columns.Add(qc1)


        Dim t_1column As New Forms.DataGridViewTextBoxColumn
        t_1column.DataPropertyName = "DateReq"
        t_1column.Name = "DateReq"
        t_1column.HeaderText = "Required"
        t_1column.DefaultCellStyle.Format = "d"
        t_1column.FillWeight = 85
        .Columns.Add(t_1column)

        ' UnitDescription and ItemOrderSourceID stay bound but hidden, so their values remain
        ' reachable through the grid rows.
        Dim dco As New Forms.DataGridViewTextBoxColumn
        dco.DataPropertyName = "UnitDescription"
        dco.Name = "UnitDescription"
        dco.Visible = False
        .Columns.Add(dco)


        Dim t_2column As New Forms.DataGridViewTextBoxColumn
        t_2column.DataPropertyName = "ItemOrderSourceID"
        t_2column.Name = "ItemOrderSourceID"
        t_2column.Visible = False
        .Columns.Add(t_2column)




        ' This column has no Name, so unlike Supplier it cannot be looked up by name in Columns.
        Dim t_3Column As New Forms.DataGridViewTextBoxColumn
        t_3Column.DataPropertyName = "AckDate"
        t_3Column.HeaderText = "AckDate"
        t_3Column.FillWeight = 80
        .Columns.Add(t_3Column)



      End With

      If chkViewAllSuppliers.IsChecked = True Then
        dgvCurrent.Columns("Supplier").Visible = True
      Else
        dgvCurrent.Columns("Supplier").Visible = False
      End If

      ' Binding comes last so the grid fills through the columns just defined.
      dgvCurrent.DataSource = dtCurrent

      Return True

    Catch ex As Exception
      ' The failure is reported through ErrorMsgWrite with the page title and the exception
      ' message, and the caller then sees False.
      Dim ErrorMessage As String
      ErrorMessage = Me.Title & " , Error  - unable to load released Purchase Order Lines."
      ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)


      Return False
    End Try
  End Function
#End Region

#Region "key press"

  Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

  End Sub

#End Region

#Region "Save values"

  Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As EventArgs)
    ' Saving on unload keeps the user's choices without needing an explicit save action.
    saveIndexes()
  End Sub

  ''' <summary>
  ''' Each save step has its own Try, so a failure in the index file or in one registry value does
  ''' not stop the later steps; exceptions are caught and ignored.
  ''' </summary>
  Private Sub saveIndexes()
    Try
      Dim str As String
      Dim AccountID As String = "0"
      Dim index As Integer
      index = cmbAccountIDs.SelectedIndex
      If index >= 0 Then

        ' The remembered key is the account ID, or the account name when search-by is checked,
        ' matching what the user searches on.
        If chkSearchBy.IsChecked = False Then
          AccountID = dtIndex.Rows(index).Item("AccountID")
        ElseIf chkSearchBy.IsChecked = True Then
          AccountID = dtIndex.Rows(index).Item("AccountName")
        End If

        ' Removing an existing entry and then inserting at 0 moves a repeat to the front, so the
        ' list holds no duplicates and stays most-recent-first.
        If cmbSearchIndex.Items.Contains(AccountID) Then
          cmbSearchIndex.Items.Remove(AccountID)
        End If
        cmbSearchIndex.Items.Insert(0, AccountID)
      End If

      index = 0 ' now save the combobox
      Dim str_arr As String
      ' Spaces and dots are stripped from the user string for the file name. For example, "a b.c"
      ' becomes "abc", giving <page name>indexabc.txt in the application folder.
      If Not m_UserS = Nothing Then
        str_arr = m_UserS.Replace(" ", "")
        str_arr = str_arr.Replace(".", "")
      End If

      If cmbSearchIndex.Items.Count > 0 Then

        ' Passing False overwrites the file on each save rather than appending.
        Dim myStreamWriter As New StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "index" & str_arr & ".txt", False)
        For Each str In cmbSearchIndex.Items
          ' Blank entries are skipped when writing.
          If str > "" Then
            myStreamWriter.WriteLine(str)
          End If
          ' The counter includes blank items, so at most the first 25 entries are considered.
          index = index + 1
          If index = 25 Then Exit For


        Next

        myStreamWriter.Close()
      End If

    Catch ex As Exception

    End Try

    Try
      ' VB converts True to -1, so the stored filter is "-1" when the box is checked and "0" when
      ' it is not.
      Dim f As Integer = CInt(CBool(chkSearchBy.IsChecked))
      Dim regKey As Microsoft.Win32.RegistryKey

      ' The page subkey is opened writable. If it does not exist yet, the else branch creates the
      ' chain under Software and writes the value there; the same pattern repeats for each setting
      ' below.
      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
      If Not regKey Is Nothing Then
        regKey.SetValue("filter", f.ToString)
        regKey.Close()
      Else
        regKey = Microsoft.Win32.Registry.CurrentUser
        Dim software As RegistryKey = regKey.OpenSubKey("Software", True)
        Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
        Dim Beltevex1 As RegistryKey = Beltevex.CreateSubKey(Me.Name)
        Beltevex1.SetValue("filter", f.ToString)
        Beltevex1.Close()
        Beltevex.Close()
        software.Close()
      End If
    Catch ex As Exception

    End Try

    Try

      Dim regKey As Microsoft.Win32.RegistryKey

      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
      If Not regKey Is Nothing Then
        ' The file path value is written under the same page subkey as the filter.
        regKey.SetValue("filepath", filepath)
        regKey.Close()
      Else

        regKey = Microsoft.Win32.Registry.CurrentUser
        Dim software As RegistryKey = regKey.OpenSubKey("Software", True)
        Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
        Dim Beltevex1 As RegistryKey = Beltevex.CreateSubKey(Me.Name)
        Beltevex1.SetValue("filepath", filepath)
        Beltevex1.Close()
        Beltevex.Close()
        software.Close()
      End If
    Catch ex As Exception

    End Try

    Try

      Dim regKey As Microsoft.Win32.RegistryKey

      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
      If Not regKey Is Nothing Then
        ' Delivery time and notes are stored as the raw text box contents.
        regKey.SetValue("DeliveryTime", txtDeliveryTime.Text)
        regKey.Close()
      Else

        regKey = Microsoft.Win32.Registry.CurrentUser
        Dim software As RegistryKey = regKey.OpenSubKey("Software", True)
        Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
        Dim Beltevex1 As RegistryKey = Beltevex.CreateSubKey(Me.Name)
        Beltevex1.SetValue("DeliveryTime", txtDeliveryTime.Text)
        Beltevex1.Close()
        Beltevex.Close()
        software.Close()
      End If
    Catch ex As Exception

    End Try

    Try

      Dim regKey As Microsoft.Win32.RegistryKey

      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
      If Not regKey Is Nothing Then
        regKey.SetValue("Notes", txtNotes.Text)
        regKey.Close()
      Else

        regKey = Microsoft.Win32.Registry.CurrentUser
        Dim software As RegistryKey = regKey.OpenSubKey("Software", True)
        Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
        Dim Beltevex1 As RegistryKey = Beltevex.CreateSubKey(Me.Name)
        Beltevex1.SetValue("Notes", txtNotes.Text)
        Beltevex1.Close()
        Beltevex.Close()
        software.Close()
      End If
    Catch ex As Exception

    End Try

    Try

      Dim regKey As Microsoft.Win32.RegistryKey

      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
      If Not regKey Is Nothing Then
        ' SelectedIndex is written as an integer value, unlike the text values above, and -1 is
        ' stored when nothing is selected.
        regKey.SetValue("position", cmbPrintAcrobat.SelectedIndex)
        regKey.Close()
      Else

        regKey = Microsoft.Win32.Registry.CurrentUser
        Dim software As RegistryKey = regKey.OpenSubKey("Software", True)
        Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
        Dim Beltevex1 As RegistryKey = Beltevex.CreateSubKey(Me.Name)
        Beltevex1.SetValue("position", cmbPrintAcrobat.SelectedIndex)
        Beltevex1.Close()
        Beltevex.Close()
        software.Close()
      End If
    Catch ex As Exception

    End Try

    Try

      Dim regKey As Microsoft.Win32.RegistryKey

      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
      If Not regKey Is Nothing Then
        ' The copy count is stored as the control's text, not as a number.
        regKey.SetValue("copies", NumericPrintCopies.Text)
        regKey.Close()
      Else

        regKey = Microsoft.Win32.Registry.CurrentUser
        Dim software As RegistryKey = regKey.OpenSubKey("Software", True)
        Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
        Dim Beltevex1 As RegistryKey = Beltevex.CreateSubKey(Me.Name)
        Beltevex1.SetValue("copies", NumericPrintCopies.Text)
        Beltevex1.Close()
        Beltevex.Close()
        software.Close()
      End If
    Catch ex As Exception

    End Try


  End Sub


#End Region

End Class
