' Runs the item-search dialog's selection, barcode-settings, persistence and printing behaviour,
' with the shared table dtIndex as the data behind the grid, the saved XML file and the printout.
' In normal mode a grid double-click copies the chosen row's fields into form fields and ends the
' dialog with OK; in barcode mode a single click instead feeds a grid cell to
' BarcodeProfessional1. Settings boxes apply their values to the barcode control when they lose
' focus, after a format check. When the form closes, saveIndexes writes settings under
' HKCU\Software, and the print and barcode settings are written only once barcodeLoad has been set
' to 1 by the first barcode-mode click; dtIndex is then written to search_lines.xml if chkSave is
' ticked, and readSavedData reads that file back.
Imports System.Web
Imports SharedFunctions
Imports Neodynamic.WinControls.BarcodeProfessional
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Partial Public Class frmInvSearch1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns the selected item to the caller. This only happens outside barcode mode; in barcode
    ''' mode a single click fills the barcode data instead.
    ''' </summary>
    Private Sub DataGrid1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.DoubleClick
        Try

            ' The grid's current row index is mapped through the grid's binding to the matching
            ' dtIndex row, so sorting the grid does not change which row is read.
            Dim row As Integer = DataGrid1.CurrentRowIndex

        If Me.chkBarcodeMode.Checked = False Then
            If row >= 0 Then
                ' CurrentRowIndex is used only as the "something is selected" test (it is -1 when
                ' nothing is). The actual row comes from the binding's Current DataRowView, whose
                ' Row is looked up in dtIndex.
                row = dtIndex.Rows.IndexOf(CType(Me.BindingContext(DataGrid1.DataSource, DataGrid1.DataMember).Current, DataRowView).Row)
                ' All item fields are filled before DialogResult is set. Setting DialogResult on a
                ' form shown with ShowDialog ends the dialog, so the caller reads these fields
                ' after it returns.
                find = True
                ' A read that throws, for example converting a null column value, jumps to the
                ' Catch. DialogResult is then never set, so the dialog stays open and only the
                ' WriteMsg report appears.
                buildbuy = dtIndex.Rows(row).Item("BuildBuy")
                findItem = dtIndex.Rows(row).Item("ItemNumber")
                ItemDesc = dtIndex.Rows(row).Item("Description")
                itemUnit = dtIndex.Rows(row).Item("Unit")
                discontinued = dtIndex.Rows(row).Item("Discontinued")
                nonstock = dtIndex.Rows(row).Item("NonStock")
                Me.DialogResult = DialogResult.OK

            End If
            End If
        Catch ex As Exception
            Dim strM As String = Me.Text & " , Error  - unable to return search values"
            Call WriteMsg(strM, ex.Message, True)

        End Try


    End Sub


    Private Sub chkBarcodeMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBarcodeMode.Click
        ' Makes the barcode setup run once per form instance: the first click runs it whatever the
        ' resulting check state is, and later clicks return at once. barcodeLoad = 1 also makes
        ' saveIndexes store the print and barcode settings.
        If barcodeLoad = 1 Then Exit Sub

        ' barcodefirsttimeload runs before setInitialBarcodeProperties, and the flag is set only
        ' after both return.
        Call barcodefirsttimeload()
        Call setInitialBarcodeProperties()
        barcodeLoad = 1

    End Sub

    Private Sub DataGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.Click
        ' Unlike the double-click, DataGrid1.Item reads by displayed row and column, so the cell
        ' taken is the one the user sees, even in a sorted view.
        Dim row As Integer = DataGrid1.CurrentRowIndex

        If row >= 0 Then
            If Me.chkBarcodeMode.Checked Then
                ' Column 1 feeds the item number and column 3 the second description. If neither
                ' radio button is checked, the click changes nothing.
                If RadioBarCodeItemNo.Checked Then
                    txtBarcodeData.Text = DataGrid1.Item(row, 1)
                    BarcodeProfessional1.Code = DataGrid1.Item(row, 1)
                ElseIf RadioBarCodeDesc2.Checked Then
                    txtBarcodeData.Text = DataGrid1.Item(row, 3)
                    BarcodeProfessional1.Code = DataGrid1.Item(row, 3)
                End If

            End If

        End If
    End Sub
    Private Sub txtBarcodeData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBarcodeData.Click
        ' Wired to Click rather than TextChanged, so typed text reaches the barcode only when the
        ' box is clicked again.
        BarcodeProfessional1.Code = txtBarcodeData.Text

    End Sub
    Private Sub txtAdditionalText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdditionalText.Click
        ' Same pattern as txtBarcodeData: the additional caption text is pushed to the control on
        ' Click only.
        BarcodeProfessional1.Text = txtAdditionalText.Text

    End Sub
    Private Sub txtLeft_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeft.Leave

        ' This is only a warning: the text stays in the box, and it is what saveIndexes later
        ' stores under the "left" value.
        If WholeNumber.valid(txtLeft.Text) = False Then
            MessageBox.Show("Left margin must be a whole number", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub txtTop_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTop.Leave
        If WholeNumber.valid(txtTop.Text) = False Then
            MessageBox.Show("Top margin must be a whole number", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnBarcodeFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBarcodeFile.Click
        Try
            ' The barcode's caption text becomes the suggested file name in the save dialog.
            Dim pathStorage As String = BarcodeProfessional1.Text

            With Me.SaveFileDialog1
                .Title = "Select format"
                .Filter = "JPG files (*.jpg)|*.jpg|PNG files (*.png)|*.png|BMP files (*.bmp)|*.bmp"
                ' FilterIndex is 1-based, so 2 preselects PNG.
                .FilterIndex = 2
                .OverwritePrompt = True
                .FileName = pathStorage
                If .ShowDialog() = DialogResult.OK Then

                    ' The extension is upper-cased, so "label.Png" gives ".PNG" and is saved as
                    ' PNG. Any other extension matches no Case, so nothing is written and no
                    ' message appears.
                    Select Case Path.GetExtension(.FileName).ToUpper()
                        Case ".JPG"
                            BarcodeProfessional1.Save(.FileName, Imaging.ImageFormat.Jpeg)
                        Case ".PNG"
                            BarcodeProfessional1.Save(.FileName, Imaging.ImageFormat.Png)
                        Case ".BMP"
                            BarcodeProfessional1.Save(.FileName, Imaging.ImageFormat.Bmp)
                    End Select
                End If
            End With


        Catch ex As Exception
            Dim strM As String = Me.Text & " , Error  - unable to save barcode as image  "
            Call WriteMsg(strM, ex.Message, True)

        End Try

    End Sub

    Private Sub txtBarHeight_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBarHeight.Leave
        ' An invalid entry exits before conversion, so the barcode keeps its previous height.
        ' Valid text such as "12.50" goes through Decimal to Single as 12.5.
        If verifyDecimal.valid(txtBarHeight.Text) = False Then
            MessageBox.Show("Height must be in a ##.00 format", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        BarcodeProfessional1.BarHeight = CSng(CDec(txtBarHeight.Text))


    End Sub

    Private Sub txtBarWidth_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBarWidth.Leave
        If verifyDecimal.valid(txtBarWidth.Text) = False Then
            MessageBox.Show("Width must be in a ##.00 format", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Converted the same way as the height: for example "0.75" becomes 0.75F.
        BarcodeProfessional1.BarWidth = CSng(CDec(txtBarWidth.Text))


    End Sub


    Private Sub cmbCharSetCode128_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCharSetCode128.SelectedIndexChanged
        ' While lf is 0 the change is ignored, so the charset and symbology label are updated only
        ' for selections made while lf is non-zero.
        If lf = 0 Then Exit Sub

        Call setcharsetCode128()
        Call barcodeSymbologyLabel()


    End Sub

    Private Sub txtQuietZoneLeftRight_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtQuietZoneLeftRight.Leave
        If verifyDecimal.valid(txtQuietZoneLeftRight.Text) = False Then
            MessageBox.Show("Zone Left Right must be in a ##.00 format", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The left/right quiet zone maps to the control's single QuietZoneWidth setting.
        BarcodeProfessional1.QuietZoneWidth = CSng(CDec(txtQuietZoneLeftRight.Text))


    End Sub


    Private Sub txtQuietZoneTop_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtQuietZoneTop.Leave
        If verifyDecimal.valid(txtQuietZoneTop.Text) = False Then
            MessageBox.Show("Zone Top must be in a ##.00 format", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The top and bottom quiet-zone boxes map to the control's TopMargin and BottomMargin.
        BarcodeProfessional1.TopMargin = CSng(CDec(txtQuietZoneTop.Text))

    End Sub
    Private Sub chkCalcCheckSum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCalcCheckSum.Click
        BarcodeProfessional1.AddChecksum = chkCalcCheckSum.Checked

    End Sub
    Private Sub txtQuietZoneBottom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtQuietZoneBottom.Leave
        If verifyDecimal.valid(txtQuietZoneBottom.Text) = False Then
            MessageBox.Show("Zone Bottom must be in a ##.00 format", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        BarcodeProfessional1.BottomMargin = CSng(CDec(txtQuietZoneBottom.Text))

    End Sub
    Private Sub cmbBarCodeRatio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBarCodeRatio.SelectedIndexChanged
        If lf = 0 Then Exit Sub

        ' Applies the selected list entry as an Integer bar ratio. This uses the same lf guard as
        ' the Code128 charset list.
        BarcodeProfessional1.BarRatio = CInt(cmbBarCodeRatio.SelectedItem)

    End Sub

    Private Sub frmInvSearch1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Settings are written before the optional XML save. A failure in saveAsXML is reported by
        ' WriteMsg and does not affect the settings already stored.
        Call saveIndexes()
        If Me.chkSave.Checked Then
            Call saveAsXML()
        End If
    End Sub
    ''' <summary>
    ''' Every setting is written in its own Try with an empty Catch, so one failed write is silently
    ''' skipped and the next one still runs. Each block opens its subkey for writing and, if it is
    ''' absent, builds Software, the program's subkey and the last level by hand.
    ''' </summary>
    Private Sub saveIndexes()
        ' The printer, paper size, orientation, margins and Code128 charset are stored only after
        ' barcode mode has been initialised. Otherwise the values saved earlier stay untouched.
        If barcodeLoad = 1 Then
            Try
                ' If the subkey is missing, it is created under Software\Beltevex. CreateSubKey
                ' also opens Beltevex when it already exists, so only the last level is ever new.
                Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint1", True)
                If key2 IsNot Nothing Then
                    ' RegistryKey.SetValue throws ArgumentNullException when no printer is
                    ' selected (SelectedItem is Nothing); the empty Catch swallows it and nothing
                    ' is stored.
                    key2.SetValue("Printer", Me.cmbPrinters.SelectedItem)
                    key2.Close()
                Else
                    ' The key does not exist so I must create it.

                    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                    Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCPrint1")
                    subKey2.SetValue("Printer", Me.cmbPrinters.SelectedItem)
                    subKey2.Close()
                    subKey.Close()
                    key.Close()

                End If

            Catch ex As Exception

            End Try
            Try
                Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint2", True)
                If key2 IsNot Nothing Then
                    ' SelectedIndex is an Integer, so it is stored as a DWORD, and -1 is stored
                    ' when nothing is selected.
                    key2.SetValue("PaperSize", Me.cmbPaperSize.SelectedIndex)
                    key2.Close()
                Else
                    ' The key does not exist so I must create it.

                    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                    Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCPrint2")
                    subKey2.SetValue("PaperSize", Me.cmbPaperSize.SelectedIndex)
                    subKey2.Close()
                    subKey.Close()
                    key.Close()

                End If

            Catch ex As Exception

            End Try
            Try
                ' Orientation is reduced to 1 for landscape and 0 otherwise before it is stored.
                If Me.RadioLandscape.Checked Then
                    landscape = 1
                Else
                    landscape = 0
                End If
                Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint3", True)
                If key2 IsNot Nothing Then
                    key2.SetValue("landscape", landscape)
                    key2.Close()
                Else
                    ' The key does not exist so I must create it.

                    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                    Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCPrint3")
                    subKey2.SetValue("landscape", landscape)
                    subKey2.Close()
                    subKey.Close()
                    key.Close()

                End If

            Catch ex As Exception

            End Try
            Try
                Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint4", True)
                If key2 IsNot Nothing Then
                    ' The margin text is stored exactly as typed, whether or not it passed the
                    ' whole-number check on Leave.
                    key2.SetValue("left", txtLeft.Text)
                    key2.Close()
                Else
                    ' The key does not exist so I must create it.

                    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                    Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCPrint4")
                    subKey2.SetValue("left", txtLeft.Text)
                    subKey2.Close()
                    subKey.Close()
                    key.Close()

                End If

            Catch ex As Exception

            End Try

            Try
                Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint6", True)
                If key2 IsNot Nothing Then
                    key2.SetValue("top", txtTop.Text)
                    key2.Close()
                Else
                    ' The key does not exist so I must create it.

                    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                    Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCPrint6")
                    subKey2.SetValue("top", txtTop.Text)
                    subKey2.Close()
                    subKey.Close()
                    key.Close()

                End If

            Catch ex As Exception

            End Try
            Try
                Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\CODE128CHARSET", True)
                If key2 IsNot Nothing Then
                    key2.SetValue("position", cmbCharSetCode128.SelectedIndex)
                    key2.Close()
                Else
                    ' The key does not exist so I must create it.

                    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                    Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("CODE128CHARSET")
                    subKey2.SetValue("position", cmbCharSetCode128.SelectedIndex)
                    subKey2.Close()
                    subKey.Close()
                    key.Close()

                End If

            Catch ex As Exception

            End Try
        End If

        ' From here on, values are stored on every close, whether or not barcode mode was ever
        ' used.
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCSave1", True)
            If key2 IsNot Nothing Then
                ' A Boolean is not a registry integer type, so SetValue stores its text form,
                ' "True" or "False".
                key2.SetValue("position", chkSave.Checked)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCSave1")
                subKey2.SetValue("position", chkSave.Checked)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try

        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCSave2", True)
            If key2 IsNot Nothing Then
                key2.SetValue("position", txtFindItem.Text)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCSave2")
                subKey2.SetValue("position", txtFindItem.Text)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try

        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCSave3", True)
            If key2 IsNot Nothing Then
                key2.SetValue("position", cmbTarget.SelectedIndex)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCSave3")
                subKey2.SetValue("position", cmbTarget.SelectedIndex)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCSave4", True)
            If key2 IsNot Nothing Then
                key2.SetValue("position", cmbAttributeValues.SelectedIndex)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCSave4")
                subKey2.SetValue("position", cmbAttributeValues.SelectedIndex)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception
            ' Unlike every other block, a failure here leaves the whole method. The grid row and
            ' all four barcode dimensions are then not stored on this close.
            Exit Sub
        End Try
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCSave5", True)
            If key2 IsNot Nothing Then
                ' CurrentRowIndex is the displayed row index, or -1 when the grid has no current
                ' row.
                key2.SetValue("position", Me.DataGrid1.CurrentRowIndex)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("SRCSave5")
                subKey2.SetValue("position", Me.DataGrid1.CurrentRowIndex)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try

        Try
            ' The four barcode blocks all reopen the same barcode subkey, each adding one named
            ' value, so a failure in one leaves the others intact.
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If key2 IsNot Nothing Then
                key2.SetValue("height", txtBarHeight.Text)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("barcode")
                subKey2.SetValue("height", txtBarHeight.Text)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try

        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If key2 IsNot Nothing Then
                key2.SetValue("width", txtBarWidth.Text)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("barcode")
                subKey2.SetValue("width", txtBarWidth.Text)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If key2 IsNot Nothing Then
                key2.SetValue("QuietZoneLeftRight", txtQuietZoneLeftRight.Text)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("barcode")
                subKey2.SetValue("QuietZoneLeftRight", txtQuietZoneLeftRight.Text)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If key2 IsNot Nothing Then
                key2.SetValue("QuietZoneTop", txtQuietZoneTop.Text)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("barcode")
                subKey2.SetValue("QuietZoneTop", txtQuietZoneTop.Text)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If key2 IsNot Nothing Then
                key2.SetValue("QuietZoneBottom", txtQuietZoneBottom.Text)
                key2.Close()
            Else
                ' The key does not exist so I must create it.

                Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
                Dim subKey2 As Microsoft.Win32.RegistryKey = subKey.CreateSubKey("barcode")
                subKey2.SetValue("QuietZoneBottom", txtQuietZoneBottom.Text)
                subKey2.Close()
                subKey.Close()
                key.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub


    Private Sub saveAsXML()


        Try

            Dim newDataSet As New DataSet()
            ' A DataTable can belong to only one DataSet. If dtIndex is already in another one,
            ' Add throws and the Catch reports it without writing the file.
            newDataSet.Tables.Add(dtIndex)

            ' WriteSchema embeds the column types, so readSavedData gets back typed columns such
            ' as the Boolean Discontinued. Each save replaces the file in the application folder.
            newDataSet.WriteXml(My.Application.Info.DirectoryPath & "\search_lines.xml", XmlWriteMode.WriteSchema)


        Catch ex As Exception

            Dim strM As String = Me.Text & " , Error  - unable to save data  "

            Call WriteMsg(strM, ex.Message, True)

        End Try

    End Sub

    Private Sub readSavedData()
        Dim fiSource As New FileInfo(My.Application.Info.DirectoryPath & "\search_lines.xml")
        Dim dsL As DataSet

        ' When the file is absent, nothing happens and dtIndex keeps its current contents.
        If fiSource.Exists Then
            Try
                dsL = New DataSet()

                dsL.ReadXml(My.Application.Info.DirectoryPath & "\search_lines.xml")
                ' A file holding no table also leaves dtIndex unchanged and skips gridStyle.
                If dsL.Tables.Count = 0 Then
                    Exit Sub
                End If
                ' Copy detaches the table from the temporary DataSet, which also lets saveAsXML
                ' later add dtIndex to a new DataSet.
                dtIndex = dsL.Tables().Item(0).Copy
                Dim i As Integer
                For i = 0 To dtIndex.Rows.Count - 1
                    ' Discontinued rows get a column error on ItemNumber so the grid can flag
                    ' them. A null Discontinued value cannot be read as a Boolean and goes to the
                    ' Catch.
                    If dtIndex.Rows(i).Item("Discontinued") Then
                        dtIndex.Rows(i).SetColumnError("ItemNumber", "Discontinued")
                    End If
                Next

                Call gridStyle()
            Catch ex As Exception

                ' there is at least 1 possible source of errors here ... no worries though, if theres an error,
                ' its either the file is empty or it appears empty, i.e. is empty with a single line feed
                ' so in all cases, just say no downloaded data and return

                Dim strM As String = Me.Text & " , Error  - unable to read saved data  "

                Call WriteMsg(strM, ex.Message, False)

                ' Clear empties the rows but keeps the columns.
                dtIndex.Clear()

            End Try

        End If
    End Sub
    Private Sub ContentsToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        ' Shown modeless and then made an owned form, so it stays above this form and is minimised
        ' and closed together with it.
        Dim newfm As New frmHelpDLG

        newfm.Show()
        Me.AddOwnedForm(newfm)
    End Sub

    Private Sub ExitToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Shutdown is called on the application object; this form's own Closed handler is not
        ' invoked directly here.
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub FileToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileToolStripMenuItem1.Click
        ' Ends the dialog with OK without setting find or any item fields.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub HelpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.Click
        Dim newfm As New frmHelpDLG
        newfm.Show()
        Me.AddOwnedForm(newfm)
    End Sub
    Private Sub cmdOK_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Close raises the Closed handler, so settings and the optional XML file are saved on this
        ' path too.
        Me.Close()
    End Sub

    Private Sub ToolStripButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonCancel.Click
        ' The dialog still returns OK, so the caller must check Cancel to tell this apart from a
        ' real selection.
        Cancel = True
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub PrintToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripButton.Click

        ' With no result rows, no print dialog is shown at all.
        If dtIndex.Rows.Count = 0 Then Exit Sub

        printSearchResults()

    End Sub
    Private Sub printSearchResults()


        ' A new PrintDocument is made on every call, so the PrintPage handler is attached once per
        ' document and never duplicated.
        Dim printDoc As New PrintDocument()

        ' Landscape is forced here and does not follow RadioLandscape or the stored orientation
        ' setting.
        printDoc.DefaultPageSettings.Landscape = True


        printDoc.DocumentName = "Search Results"

        AddHandler printDoc.PrintPage, AddressOf searchResults_PrintPage

        Dim dlgPrint As New PrintDialog()

        dlgPrint.Document = printDoc
        Dim result As DialogResult = dlgPrint.ShowDialog()
        ' If the result is OK then print the document.

        If result = DialogResult.OK Then
            ' lp and pc are set to 0 just before Print, which then raises searchResults_PrintPage
            ' once for each page. Cancelling the dialog prints nothing and leaves both untouched.
            lp = 0
            pc = 0
            printDoc.Print()
        End If

    End Sub

End Class
