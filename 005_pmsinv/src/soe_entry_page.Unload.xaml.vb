' Saves the page's working state when it unloads. saveData runs before saveIndexes and writes the
' preview lines table as XML beside the application. saveIndexes then writes the recent account
' searches and item numbers to text files, and stores the search-by choice and the import file
' path under a per-page registry key for the current user. A key handler stops Backspace on the
' order preview tab.
Imports System.Windows.Markup
Imports System.IO
Imports System.Windows.Resources
Imports System.Data
Imports System.Data.SqlClient
Imports pms_inv.ConfigurationManager
Imports pmsPrintFunctions.pmsFunctions

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Marks Backspace as handled only when the selected tab is named TabPageOrderPreview, so
    ''' routed handling of that key stops there; other keys and tabs pass through.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Dim lg As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        If lg.Name.ToString() = "TabPageOrderPreview" AndAlso e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveData()
        saveIndexes()
    End Sub

    Private Sub saveData()
        If dtLines.Rows.Count > 0 Then
            ' OK keeps the rows; Cancel empties the table, so the file written below holds no
            ' lines.
            Dim x As String = System.Windows.Forms.MessageBox.Show("Save preview?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
            If x = System.Windows.Forms.DialogResult.Cancel Then
                dtLines.Clear()
            End If
        End If
        ' Writes on every unload, even for an empty table, and includes the schema so the file can
        ' be read back with its column types; the file is named after the page's Name.
        dtLines.WriteXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml", XmlWriteMode.WriteSchema)
    End Sub

    Private Sub saveIndexes()
        ' Each save step has its own Try, so one failing step does not stop the later steps.
        Try
            ' save last 25 AccountID OR AccountName
            Dim newLine As String = "0"
            ' The combo's selected index is used directly as a row index into dtIndex.
            Dim j As Integer = cmbAccountIDs.SelectedIndex
            If j >= 0 Then
                ' IsChecked is nullable; if it is Nothing, neither branch runs and "0" is
                ' inserted.
                If chkSearchBy.IsChecked = False Then
                    newLine = dtIndex.Rows(j)("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    newLine = dtIndex.Rows(j)("AccountName")
                End If

                'remove newLine if Exists
                If cmbSearchIndex.Items.Contains(newLine) Then cmbSearchIndex.Items.Remove(newLine)
                cmbSearchIndex.Items.Insert(0, newLine)
            End If
            Dim count As Integer = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim sw As StreamWriter = New StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each line As String In cmbSearchIndex.Items
                    ' Empty strings are skipped but still count, so at most 25 entries are looked
                    ' at.
                    If line > "" Then sw.WriteLine(line)
                    count = count + 1
                    If count = 25 Then Exit For
                Next
                sw.Close()
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        Try
            ' save search by prefference
            Dim searchByValue As Integer = chkSearchBy.IsChecked
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filter", searchByValue.ToString)
                regKey.Close()
            Else
                ' If the page's key is missing, the vendor and page subkeys are created under
                ' Software before the value is written.
                Dim software_key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim vendor_key As Microsoft.Win32.RegistryKey = software_key.CreateSubKey("Beltevex")
                regKey = vendor_key.CreateSubKey(Me.Name)
                regKey.SetValue("filter", searchByValue.ToString)
                regKey.Close()
                vendor_key.Close()
                software_key.Close()
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        ' Same open-or-create pattern as above, storing the page's filePath value.
        Try
            ' save import file path
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filepath", filePath)
                regKey.Close()
            Else
                Dim software_key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim vendor_key As Microsoft.Win32.RegistryKey = software_key.CreateSubKey("Beltevex")
                regKey = vendor_key.CreateSubKey(Me.Name)
                regKey.SetValue("filepath", filePath)
                regKey.Close()
                vendor_key.Close()
                software_key.Close()
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        Try
            ' save last 25 ItemNo
            If cmbNewItem.Items.Count > 0 Then
                Dim count As Integer = 0
                ' Item numbers are written in the combo's current order.
                Dim sw1 As StreamWriter = New StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "_items_index99.txt", False)
                For Each line As String In cmbNewItem.Items
                    If line > "" Then sw1.WriteLine(line)
                    count = count + 1
                    If count = 25 Then Exit For
                Next
                sw1.Close()
            End If

        Catch ex As Exception
            ' do nothing
        End Try

    End Sub

End Class
