' Loads the order lines for the account selected in cmbAccountIDs, or for every supplier, into a
' read-only grid with a net value caption, and saves the page's search history and print settings
' when the page unloads. loadReleasedLines fetches the lines through a remote IpurchasingOrders
' proxy, totals them, rebuilds dgvCurrent's columns and then binds the table. It relies on row N
' of dtIndex matching item N of cmbAccountIDs. Page_UnLoaded calls saveIndexes, which writes up to
' 25 recent search keys to a text file beside the executable and stores several control values
' under a per-page registry key for the current user.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns True once the grid is bound. It returns False when lf is zero, when nothing is
    ''' selected (the function's default value) or when any step throws. A thrown error is reported
    ''' through ErrorMsgWrite first.
    ''' </summary>
    Private Function loadReleasedLines() As Boolean
        Dim accountID As Integer, currencySymbol As String, rowIndex, lineIndex As Integer, totalValue As Decimal
        Try
            If lf = 0 Then
                loadReleasedLines = False
                Exit Function
            End If

            ' A negative index means the combo has no selection. Exiting here leaves the grid and
            ' caption as they were.
            rowIndex = cmbAccountIDs.SelectedIndex
            If rowIndex < 0 Then Exit Function
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            'get lines

            If chkViewAllSuppliers.IsChecked Then
                ' An account ID of 0 is what the remote call receives in "view all suppliers"
                ' mode. In the other mode it receives the selected account's ID.
                accountID = 0
            Else
                accountID = dtIndex.Rows(rowIndex)("AccountID")
            End If

            ' Activator.GetObject only builds a client proxy for the object at locationURI.
            ' Connection or server errors appear on the OrderLinesload call and end in the Catch
            ' block.
            Dim IPO As rem_gen.IpurchasingOrders = Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI)
            'load PO lines with qty on order
            dtCurrent = IPO.OrderLinesload(accountID, 1, My.Settings.UserID, m_UserS).Copy()

            ' These three columns are set to a hidden mapping. The grid also declares
            ' UnitDescription and ItemOrderSourceID as invisible columns, and it never declares
            ' Source.
            dtCurrent.Columns("Source").ColumnMapping = MappingType.Hidden
            dtCurrent.Columns("UnitDescription").ColumnMapping = MappingType.Hidden
            dtCurrent.Columns("ItemOrderSourceID").ColumnMapping = MappingType.Hidden

            ' Each line value is rounded to 2 places before it is added, so the total is a sum of
            ' rounded line values. Decimal.Round rounds midpoints to even. For example, 3 × 1.255
            ' = 3.765 becomes 3.76, and 2 × 4.50 = 9.00, so the total is 12.76. An empty table
            ' leaves the total at 0.
            For lineIndex = 0 To dtCurrent.Rows.Count - 1
                totalValue += Decimal.Round(CDec(dtCurrent.Rows(lineIndex)("OrderQty") * dtCurrent.Rows(lineIndex)("UnitPrice")), 2)
            Next

            ' The currency symbol always comes from the selected dtIndex row, including in
            ' view-all mode where the lines may span several suppliers.
            currencySymbol = dtIndex.Rows(rowIndex)("CurrencySymbol")
            ' For example, the caption reads "Net Commitment Value: $ 12.76   Order Lines: 2",
            ' with the amount grouped to two decimals by N2.
            txtCaptionText.Text = "Net Commitment Value: " & currencySymbol & " " & totalValue.ToString("N2") & "   Order Lines: " & dtCurrent.Rows.Count.ToString()

            ' The columns are cleared before they are rebuilt, so calling the method again does
            ' not stack duplicate column sets.
            dgvCurrent.Columns.Clear()

            With dgvCurrent
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ScrollBars = ScrollBars.Both
                .AllowUserToDeleteRows = False
                .ReadOnly = True
                .RowsDefaultCellStyle.BackColor = Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
                .BackgroundColor = SystemColors.Window
                .BorderStyle = BorderStyle.None
                .ForeColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.SelectionBackColor = Color.LightBlue
                ' With AutoGenerateColumns off, only the columns declared below are shown. They
                ' pick their data through DataPropertyName when DataSource is set.
                .AutoGenerateColumns = False
                ' In Fill mode the visible columns share the grid width in proportion to
                ' FillWeight. For example, Description (170) is 3.4 times as wide as Qty (50).
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

                Dim DgvtxtBoxCol15 As DataGridViewTextBoxColumn
                DgvtxtBoxCol15 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol15.DataPropertyName = "Supplier"
                DgvtxtBoxCol15.Name = "Supplier"
                DgvtxtBoxCol15.HeaderText = "Supplier"
                DgvtxtBoxCol15.FillWeight = 100
                ' Supplier starts hidden. Its visibility is set after the With block to match the
                ' view-all checkbox.
                DgvtxtBoxCol15.Visible = False
                .Columns.Add(DgvtxtBoxCol15)

                Dim DgvtxtBoxCol9 As DataGridViewTextBoxColumn
                DgvtxtBoxCol9 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol9.DataPropertyName = "PurchaseOrder"
                DgvtxtBoxCol9.Name = "PurchaseOrder"
                DgvtxtBoxCol9.HeaderText = "Order No"
                DgvtxtBoxCol9.FillWeight = 89
                .Columns.Add(DgvtxtBoxCol9)

                Dim DgvtxtBoxCol6 As DataGridViewTextBoxColumn
                DgvtxtBoxCol6 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol6.DataPropertyName = "ContractNo"
                DgvtxtBoxCol6.Name = "ContractNo"
                DgvtxtBoxCol6.HeaderText = "ContractNo"
                DgvtxtBoxCol6.FillWeight = 75
                .Columns.Add(DgvtxtBoxCol6)

                Dim DgvtxtBoxCol11 As DataGridViewTextBoxColumn
                DgvtxtBoxCol11 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol11.DataPropertyName = "ItemNumber"
                DgvtxtBoxCol11.Name = "ItemNumber"
                DgvtxtBoxCol11.HeaderText = "ItemNumber"
                DgvtxtBoxCol11.FillWeight = 105
                .Columns.Add(DgvtxtBoxCol11)

                Dim DgvtxtBoxCol10 As DataGridViewTextBoxColumn
                DgvtxtBoxCol10 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol10.DataPropertyName = "Description"
                DgvtxtBoxCol10.Name = "Description"
                DgvtxtBoxCol10.HeaderText = "Description"
                DgvtxtBoxCol10.FillWeight = 170
                .Columns.Add(DgvtxtBoxCol10)

                Dim DgvtxtBoxCol5 As DataGridViewTextBoxColumn
                DgvtxtBoxCol5 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol5.DataPropertyName = "OrderQty"
                DgvtxtBoxCol5.Name = "OrderQty"
                DgvtxtBoxCol5.HeaderText = "Qty"
                DgvtxtBoxCol5.FillWeight = 50
                .Columns.Add(DgvtxtBoxCol5)

                Dim DgvtxtBoxCol8 As DataGridViewTextBoxColumn
                DgvtxtBoxCol8 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol8.DataPropertyName = "UnitPrice"
                DgvtxtBoxCol8.Name = "UnitPrice"
                ' N2 shows the unit price with two decimals and group separators, matching the
                ' rounding used for the total.
                DgvtxtBoxCol8.DefaultCellStyle.Format = "N2"
                DgvtxtBoxCol8.HeaderText = "UnitPrice"
                DgvtxtBoxCol8.FillWeight = 75
                .Columns.Add(DgvtxtBoxCol8)

                Dim DgvtxtBoxCol7 As DataGridViewTextBoxColumn
                DgvtxtBoxCol7 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol7.DataPropertyName = "UnitQty"
                DgvtxtBoxCol7.Name = "UnitQty"
                DgvtxtBoxCol7.HeaderText = "Unit"
                DgvtxtBoxCol7.FillWeight = 50
                .Columns.Add(DgvtxtBoxCol7)

                Dim DgvtxtBoxCol1 As DataGridViewTextBoxColumn
                DgvtxtBoxCol1 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol1.DataPropertyName = "DateReq"
                DgvtxtBoxCol1.Name = "DateReq"
                DgvtxtBoxCol1.HeaderText = "Required"
                ' The "d" format shows the required date as a short date in the current culture.
                DgvtxtBoxCol1.DefaultCellStyle.Format = "d"
                DgvtxtBoxCol1.FillWeight = 85
                .Columns.Add(DgvtxtBoxCol1)

                Dim Dgvtxtboxcol12 As DataGridViewTextBoxColumn
                Dgvtxtboxcol12 = New DataGridViewTextBoxColumn()
                Dgvtxtboxcol12.DataPropertyName = "UnitDescription"
                Dgvtxtboxcol12.Name = "UnitDescription"
                Dgvtxtboxcol12.Visible = False
                .Columns.Add(Dgvtxtboxcol12)

                Dim Dgvtxtboxcol14 As DataGridViewTextBoxColumn
                Dgvtxtboxcol14 = New DataGridViewTextBoxColumn()
                Dgvtxtboxcol14.DataPropertyName = "ItemOrderSourceID"
                Dgvtxtboxcol14.Name = "ItemOrderSourceID"
                Dgvtxtboxcol14.Visible = False
                .Columns.Add(Dgvtxtboxcol14)

                Dim DgvtxtBoxCol13 As DataGridViewTextBoxColumn
                DgvtxtBoxCol13 = New DataGridViewTextBoxColumn()
                DgvtxtBoxCol13.DataPropertyName = "AckDate"
                DgvtxtBoxCol13.HeaderText = "AckDate"
                DgvtxtBoxCol13.FillWeight = 80
                .Columns.Add(DgvtxtBoxCol13)


            End With

            ' The supplier column is shown only in view-all mode, where lines from several
            ' accounts share the grid.
            If chkViewAllSuppliers.IsChecked = True Then
                dgvCurrent.Columns("Supplier").Visible = True
            Else
                dgvCurrent.Columns("Supplier").Visible = False
            End If
            ' Binding comes last, after every column is defined, so each column is filled from its
            ' DataPropertyName.
            dgvCurrent.DataSource = dtCurrent

        Catch ex As Exception
            Dim ErrorStr As String = Title & " , Error  - unable to load released Purchase Order Lines."
            ErrorMsgWrite.WriteMsg(ErrorStr, ex.Message, True)
            loadReleasedLines = False
            Exit Function
        End Try
        Return True
    End Function




    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Runs saveIndexes so the search history and settings persist when the user leaves the page.
    ''' </summary>
    Private Sub Page_UnLoaded(sender As Object, e As System.EventArgs)
        saveIndexes()

    End Sub

    ''' <summary>
    ''' Saves the state in independent Try blocks, each of which swallows its own errors. A failure
    ''' in one store, such as the file write or one registry value, does not stop the later stores.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim str1, str2 As String, a As Integer
            ' "0" is the fallback key. It stays in place when chkSearchBy is neither checked nor
            ' unchecked (null), because neither branch below matches.
            str1 = "0"
            a = cmbAccountIDs.SelectedIndex
            If a >= 0 Then
                ' The history key is the account ID when search-by is off and the account name
                ' when it is on.
                If chkSearchBy.IsChecked = False Then
                    str1 = dtIndex.Rows(a)("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    str1 = dtIndex.Rows(a)("AccountName")
                End If

                ' The key is removed and then re-inserted at index 0, so the list runs
                ' most-recent-first and each key appears only once.
                If cmbSearchIndex.Items.Contains(str1) Then
                    cmbSearchIndex.Items.Remove(str1)
                End If
                cmbSearchIndex.Items.Insert(0, str1)
            End If
            a = 0
            If cmbSearchIndex.Items.Count > 0 Then
                ' The file is named after the page plus "index99.txt" and is overwritten (append
                ' is False) on each save.
                Dim writer As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each str2 In cmbSearchIndex.Items
                    ' Blank entries are not written, but they still count toward the limit of 25.
                    If str2 > "" Then writer.WriteLine(str2)
                    a = a + 1
                    ' Only the first 25 entries of the most-recent-first list are considered, so
                    ' older searches drop off the file.
                    If a = 25 Then Exit For
                Next
                writer.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim filter As Integer
            Dim regKey As Microsoft.Win32.RegistryKey
            ' Converting the nullable checkbox state to Integer gives -1 for True and 0 for False.
            ' A null state throws here, and the Catch skips saving the filter.
            filter = chkSearchBy.IsChecked
            ' Returns Nothing when the key is missing; the Else branch then creates
            ' Software\Beltevex\<page name>. CreateSubKey also opens a key that already exists.
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filter", filter.ToString)
                regKey.Close()
            Else
                Dim reg, bKey As Microsoft.Win32.RegistryKey
                ' This fallback opens the current user's Software key for writing and creates the
                ' two missing levels beneath it. The subkey layout matches the path used in the
                ' OpenSubKey call above.
                bKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                reg = bKey.CreateSubKey("Beltevex")
                regKey = reg.CreateSubKey(Me.Name)
                regKey.SetValue("filter", filter.ToString)
                regKey.Close()
                reg.Close()
                bKey.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                ' The filepath field is saved under the same per-page key, using the same
                ' open-or-create pattern as the filter value.
                regKey.SetValue("filepath", filepath)
                regKey.Close()
            Else
                Dim reg, bKey As Microsoft.Win32.RegistryKey
                bKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                reg = bKey.CreateSubKey("Beltevex")
                regKey = reg.CreateSubKey(Me.Name)
                regKey.SetValue("filepath", filepath)
                regKey.Close()
                reg.Close()
                bKey.Close()
            End If
        Catch

        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                ' The delivery-time and notes boxes are stored as their raw text, with no
                ' validation.
                regKey.SetValue("DeliveryTime", txtDeliveryTime.Text)
                regKey.Close()
            Else
                Dim reg, bKey As Microsoft.Win32.RegistryKey
                bKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                reg = bKey.CreateSubKey("Beltevex")
                regKey = reg.CreateSubKey(Me.Name)
                regKey.SetValue("DeliveryTime", txtDeliveryTime.Text)
                regKey.Close()
                reg.Close()
                bKey.Close()
            End If
        Catch
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("Notes", txtNotes.Text)
                regKey.Close()
            Else
                Dim reg, bKey As Microsoft.Win32.RegistryKey
                bKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                reg = bKey.CreateSubKey("Beltevex")
                regKey = reg.CreateSubKey(Me.Name)
                regKey.SetValue("Notes", txtNotes.Text)
                regKey.Close()
                reg.Close()
                bKey.Close()
            End If
        Catch
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                ' The combo's SelectedIndex is stored as an integer value rather than a string,
                ' and it is -1 when nothing is selected.
                regKey.SetValue("position", cmbPrintAcrobat.SelectedIndex)
                regKey.Close()
            Else
                Dim reg, bKey As Microsoft.Win32.RegistryKey
                bKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                reg = bKey.CreateSubKey("Beltevex")
                regKey = reg.CreateSubKey(Me.Name)
                regKey.SetValue("position", cmbPrintAcrobat.SelectedIndex)
                regKey.Close()
                reg.Close()
                bKey.Close()
            End If
        Catch
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                ' The copy count is stored as the control's text, so it is saved as a string, not
                ' a number.
                regKey.SetValue("copies", NumericPrintCopies.Text)
                regKey.Close()
            Else
                Dim reg, bKey As Microsoft.Win32.RegistryKey
                bKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                reg = bKey.CreateSubKey("Beltevex")
                regKey = reg.CreateSubKey(Me.Name)
                regKey.SetValue("copies", NumericPrintCopies.Text)
                regKey.Close()
                reg.Close()
                bKey.Close()
            End If
        Catch
        End Try

    End Sub

End Class
