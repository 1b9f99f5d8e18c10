' Runs the search form's list commands and its barcode printing. The search side pages and clears
' dtIndex. It also fills cmbAttributeValues from dsAttributesCache, so that a selected position
' maps back to a cache row for its value and ID. The barcode side reads saved printer, page,
' margin and bar settings from the current user's registry into the form's text boxes and combos;
' setInitialBarcodeProperties then parses those boxes into BarcodeProfessional1, and the symbology
' and Code 128 character set come from two combos. Print and preview build a PrintDocument from
' the same controls and both draw through pd_PrintPage, while several handlers do nothing while lf
' is 0.
Imports System.Drawing.Printing.PrintDocument
Imports System.Drawing.Printing
Imports pmsPrintFunctions
Imports SharedFunctions.WholeNumber

Partial Public Class frmInvSearch1
    Inherits System.Windows.Forms.Form

    Private Sub cmdMoveForward_Click(sender As Object, e As System.EventArgs) Handles cmdInvSearch1.Click

        Try
            ' The row count picks the last item now listed, whose ItemNumber becomes the key
            ' handed to loadDetails for the following batch; with no rows there is nothing to
            ' continue from, so it returns.
            Dim varAnswer As Integer = dtIndex.Rows.Count
            If varAnswer = 0 Then Exit Sub
            loadDetails(dtIndex.Rows(varAnswer - 1)("ItemNumber"))
        Catch ex As Exception
            Dim strS As String
            strS = Me.Text + " , Error  - unable to load next 10 "
            ' Any failure in loadDetails lands here and is reported with the form title instead of
            ' escaping the click handler.
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try

    End Sub




    Private Sub cmdClear_Click(sender As System.Object, e As System.EventArgs) Handles cmdClear.Click
        ' The table, the search text and the caption are all reset, so the next search starts from
        ' an empty list.
        dtIndex.Clear()
        txtFindItem.Clear()
        captionText("")
    End Sub

    ''' <summary>
    ''' Returns the value of the attribute row at the same position as the selected item in
    ''' cmbAttributeValues. This relies on setAttributeDetails filling the list from the same table
    ''' in row order. With no selection it returns an empty filter.
    ''' </summary>
    Private Function selectedAttributeValue() As String
        If cmbAttributeValues.SelectedIndex < 0 Then Return ""
        If cmbTarget.SelectedIndex = 0 Then
            ' Targets 0, 1 and 2 read cache tables by position (0, 2 and 6), while the later
            ' targets read tables by name; these positions must match the ones setAttributeDetails
            ' lists from.
            Return dsAttributesCache.Tables(0).Rows(cmbAttributeValues.SelectedIndex)("ItemType")
        ElseIf cmbTarget.SelectedIndex = 1 Then
            Return dsAttributesCache.Tables(2).Rows(cmbAttributeValues.SelectedIndex)("ItemMaterial")
        ElseIf cmbTarget.SelectedIndex = 2 Then
            Return dsAttributesCache.Tables(6).Rows(cmbAttributeValues.SelectedIndex)("Levels")
        ElseIf cmbTarget.SelectedIndex = 3 Then
            Return dsAttributesCache.Tables("BuildBuy").Rows(cmbAttributeValues.SelectedIndex)("BuildBuy")
        ElseIf cmbTarget.SelectedIndex = 4 Then
            Return dsAttributesCache.Tables("NonStock").Rows(cmbAttributeValues.SelectedIndex)("NonStock")
        ElseIf cmbTarget.SelectedIndex = 5 Then
            Return dsAttributesCache.Tables("ItemIndex").Rows(cmbAttributeValues.SelectedIndex)("ItemIndex")
        ElseIf cmbTarget.SelectedIndex = 6 Then
            Return dsAttributesCache.Tables("Discontinued").Rows(cmbAttributeValues.SelectedIndex)("Discontinued")
        End If
        ' A target index outside 0 to 6, including no target selected, yields an empty filter.
        Return ""
    End Function

    ''' <summary>
    ''' Uses the same target-to-table mapping as selectedAttributeValue(), but returns the ID column. Returns 0 when
    ''' no target matches.
    ''' </summary>
    Private Function selectedAttributeID() As Integer
        If cmbTarget.SelectedIndex = 0 Then
            ' Each branch reads the column named after the value column plus "ID", from the same
            ' row selectedAttributeValue would use.
            Return dsAttributesCache.Tables(0).Rows(cmbAttributeValues.SelectedIndex)("ItemTypeID")
        ElseIf cmbTarget.SelectedIndex = 1 Then
            Return dsAttributesCache.Tables(2).Rows(cmbAttributeValues.SelectedIndex)("ItemMaterialID")
        ElseIf cmbTarget.SelectedIndex = 2 Then
            Return dsAttributesCache.Tables(6).Rows(cmbAttributeValues.SelectedIndex)("LevelsID")
        ElseIf cmbTarget.SelectedIndex = 3 Then
            Return dsAttributesCache.Tables("BuildBuy").Rows(cmbAttributeValues.SelectedIndex)("BuildBuyID")
        ElseIf cmbTarget.SelectedIndex = 4 Then
            Return dsAttributesCache.Tables("NonStock").Rows(cmbAttributeValues.SelectedIndex)("NonStockID")
        ElseIf cmbTarget.SelectedIndex = 5 Then
            Return dsAttributesCache.Tables("ItemIndex").Rows(cmbAttributeValues.SelectedIndex)("ItemIndexID")
        ElseIf cmbTarget.SelectedIndex = 6 Then
            Return dsAttributesCache.Tables("Discontinued").Rows(cmbAttributeValues.SelectedIndex)("DiscontinuedID")
        End If
        ' Zero is the result for any target index outside 0 to 6.
        Return 0
    End Function


    ''' <summary>
    ''' Item order must follow row order, because selectedAttributeValue() and selectedAttributeID() turn the selected position back
    ''' into a row. BeginUpdate and EndUpdate hold off repainting while the items are added.
    ''' </summary>
    Private Sub setAttributeDetails()

        ' Clearing first means a target with nothing to list leaves the combo empty, not showing
        ' the previous target's values.
        cmbAttributeValues.Items.Clear()
        ' When the attributes failed to load, the cache holds only the tables tableSchema adds,
        ' BuildBuy first, so the first three targets have no table of their own to list.
        If cmbTarget.SelectedIndex < 3 AndAlso dsAttributesCache.Tables.IndexOf("BuildBuy") = 0 Then Exit Sub
        ' Each branch brackets its loop in BeginUpdate and EndUpdate and adds one item per row, in
        ' table order.
        If cmbTarget.SelectedIndex = 0 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables(0).Rows
                cmbAttributeValues.Items.Add(row("ItemType"))
            Next
            cmbAttributeValues.EndUpdate()

        ElseIf cmbTarget.SelectedIndex = 1 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables(2).Rows
                cmbAttributeValues.Items.Add(row("ItemMaterial"))
            Next
            cmbAttributeValues.EndUpdate()

        ElseIf cmbTarget.SelectedIndex = 2 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables(6).Rows
                cmbAttributeValues.Items.Add(row("Levels"))
            Next
            cmbAttributeValues.EndUpdate()

        ElseIf cmbTarget.SelectedIndex = 3 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables("BuildBuy").Rows
                cmbAttributeValues.Items.Add(row("BuildBuy"))
            Next
            cmbAttributeValues.EndUpdate()

        ElseIf cmbTarget.SelectedIndex = 4 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables("NonStock").Rows
                cmbAttributeValues.Items.Add(row("NonStock"))
            Next
            cmbAttributeValues.EndUpdate()
        ElseIf cmbTarget.SelectedIndex = 5 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables("ItemIndex").Rows
                cmbAttributeValues.Items.Add(row("ItemIndex"))
            Next
            cmbAttributeValues.EndUpdate()
        ElseIf cmbTarget.SelectedIndex = 6 Then
            cmbAttributeValues.BeginUpdate()
            For Each row As DataRow In dsAttributesCache.Tables("Discontinued").Rows
                cmbAttributeValues.Items.Add(row("Discontinued"))
            Next
            cmbAttributeValues.EndUpdate()
        End If
        ' The typed text is cleared and the first value is selected, so selectedAttributeValue and
        ' selectedAttributeID have a row to read straight after the target changes.
        cmbAttributeValues.Text = ""
        cmbAttributeValues.SelectedIndex = 0
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click_1(sender As System.Object, e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim Copy As New CopyToClipBoard
        ' The data object built from the grid's data source is placed with copy set to True, so it
        ' stays on the clipboard after the application exits.
        Clipboard.SetDataObject(Copy.CopyToClipBoard(DataGrid1.DataSource), True)
    End Sub

    Private Sub cmbTarget_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbTarget.SelectedIndexChanged
        ' While lf is 0 the target change is ignored and the value list is not rebuilt.
        If lf = 0 Then Exit Sub
        setAttributeDetails()

    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim xl As New ExcelPrintData
        ' The grid's data source goes to CopyToExcel with an empty second argument.
        xl.CopyToExcel(DataGrid1.DataSource, "")
    End Sub

    Private Sub setInitialBarcodeProperties()
        Try

            Neodynamic.WinControls.BarcodeProfessional.BarcodeProfessional.LicenseOwner = "Jane Doe-Standard Edition-Developer License"
            Neodynamic.WinControls.BarcodeProfessional.BarcodeProfessional.LicenseKey = "YOUR-LICENSE-KEY"

            ' Each box is parsed with CDec; the first one that does not parse throws, so the later
            ' sizes and the symbology are not applied and the error is written with the form
            ' title.
            BarcodeProfessional1.BarHeight = CDec(txtBarHeight.Text)
            BarcodeProfessional1.BarWidth = CDec(txtBarWidth.Text)
            BarcodeProfessional1.QuietZoneWidth = CDec(txtQuietZoneLeftRight.Text)
            BarcodeProfessional1.TopMargin = CDec(txtQuietZoneTop.Text)
            BarcodeProfessional1.BottomMargin = CDec(txtQuietZoneBottom.Text)

            ' The symbology is set last, after the sizes, and only when every size parsed.
            BarcodeTypeSetsymbology()

        Catch ex As Exception
            Dim strS As String
            strS = Me.Text + " , Error  - unable to set barcode properties"
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub cmbBarcodeType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbBarcodeType.SelectedIndexChanged
        BarcodeTypeSetsymbology()
    End Sub

    Private Sub BarcodeTypeSetsymbology()
        If lf = 0 Then Exit Sub
        ' Index 0 selects Code 128, shows the character-set combo and applies its choice; index 1
        ' selects EAN 13 and hides that combo, since a character set only applies to Code 128.
        If cmbBarcodeType.SelectedIndex = 0 Then
            BarcodeProfessional1.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.CODE128
            cmbCharSetCode128.Visible = True
            toolTip1.SetToolTip(chkBarcodeMode, "Barcode selected item - barcode type: Code 128")
            setcharsetCode128()
        ElseIf cmbBarcodeType.SelectedIndex = 1 Then
            cmbCharSetCode128.Visible = False
            BarcodeProfessional1.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.EAN13
            toolTip1.SetToolTip(chkBarcodeMode, "Barcode selected item - barcode type: EAN 13")
        End If
        ' The label is refreshed after any branch, and even when no barcode type is selected, so
        ' it reflects whatever symbology the control now holds.
        barcodeSymbologyLabel()

    End Sub

    Private Sub barcodeSymbologyLabel()
        ' The "Not defined" text stays when the symbology is neither Code 128 nor EAN 13, or when
        ' it is Code 128 with a character set other than A, B or C.
        lblBarcodeSymbology.Text = "Barcode Symbology: Not defined"
        If BarcodeProfessional1.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.CODE128 Then
            If BarcodeProfessional1.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.CharSetA Then
                lblBarcodeSymbology.Text = "Barcode Symbology: Code 128 Char Set A"
            ElseIf BarcodeProfessional1.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.CharSetB Then
                lblBarcodeSymbology.Text = "Barcode Symbology: Code 128 Char Set B"
            ElseIf BarcodeProfessional1.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.CharSetC Then
                lblBarcodeSymbology.Text = "Barcode Symbology: Code 128 Char Set C"
            End If

        ElseIf BarcodeProfessional1.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.EAN13 Then
            lblBarcodeSymbology.Text = "Barcode Symbology: EAN 13"
        End If

    End Sub

    Private Sub setcharsetCode128()

        ' While lf is 0 the control's character set is left as it is.
        If lf = 0 Then Exit Sub
        ' Combo positions 0, 1 and 2 map to character sets A, B and C; any other position leaves
        ' the current set unchanged.
        If cmbCharSetCode128.SelectedIndex = 0 Then
            BarcodeProfessional1.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.CharSetA
        ElseIf cmbCharSetCode128.SelectedIndex = 1 Then
            BarcodeProfessional1.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.CharSetB
        ElseIf cmbCharSetCode128.SelectedIndex = 2 Then
            BarcodeProfessional1.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.CharSetC
        End If
    End Sub
    ''' <summary>
    ''' Fills the printer, paper, orientation, margin, character-set and bar-size controls from
    ''' saved per-user registry values, each in its own Try so a failure in one setting does not
    ''' stop the others.
    ''' </summary>
    Private Sub barcodefirsttimeload()

        'load printers
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MessageBox.Show("No installed printers found", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' The printer list is loaded before the paper sizes, and neither is loaded when no
            ' printer is installed.
            LoadPrinters()
            LoadPaperSizes()
        End If

        Try

            ' The first printer is selected before the saved one is read, so it stays selected
            ' when there is no saved value.
            cmbPrinters.SelectedIndex = 0
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint1", True)
            If Not regKey Is Nothing Then
                cmbPrinters.SelectedItem = regKey.GetValue("Printer", 0)
            End If
            regKey.Close()

        Catch ex As Exception
        End Try


        Try

            ' The stored PaperSize is a list index, not a paper name; an out-of-range value throws
            ' inside this Try, and the first paper size stays selected.
            cmbPaperSize.SelectedIndex = 0
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint2", True)
            If Not regKey Is Nothing Then
                Try
                    cmbPaperSize.SelectedIndex = regKey.GetValue("PaperSize", 0)
                Finally
                    regKey.Close()
                End Try
            End If

        Catch ex As Exception
        End Try
        Try

            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint3", True)
            If Not regKey Is Nothing Then
                ' The stored landscape flag is 1 for landscape and 0 for portrait; any other value
                ' checks neither radio button.
                landscape = regKey.GetValue("landscape", 0)
            Else
                landscape = 0
            End If
            regKey.Close()
        Catch ex As Exception
        End Try

        If landscape = 1 Then
            RadioLandscape.Checked = True

        ElseIf landscape = 0 Then
            RadioPortrait.Checked = True
        End If
        Try

            ' Each default is written to the box before the key is opened, so it stays in place
            ' however the rest of the Try ends.
            txtLeft.Text = 300
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint4", True)
            If Not regKey Is Nothing Then
                txtLeft.Text = regKey.GetValue("left", 300)
            Else
                txtLeft.Text = 300
            End If
            regKey.Close()
            ' An empty stored margin is replaced by the 300 default.
            If txtLeft.Text = "" Then txtLeft.Text = 300
        Catch ex As Exception
        End Try

        Try

            ' Same pattern as the left margin, with 150 as the default top margin.
            txtTop.Text = 150
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\SRCPrint6", True)
            If Not regKey Is Nothing Then
                txtTop.Text = regKey.GetValue("top", 150)
            Else
                txtTop.Text = 150
            End If
            regKey.Close()
            If txtTop.Text = "" Then txtTop.Text = 150
        Catch ex As Exception
        End Try


        Try

            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\CODE128CHARSET", True)
            If Not regKey Is Nothing Then
                ' The stored position is an index into the Code 128 character-set combo, matching
                ' the 0, 1 and 2 positions used by setcharsetCode128.
                cmbCharSetCode128.SelectedIndex = regKey.GetValue("position", 0)
            Else
                cmbCharSetCode128.SelectedIndex = 0
            End If
            regKey.Close()

        Catch ex As Exception
        End Try

        Try

            ' Bar height, bar width and the three quiet zones all come from one shared registry
            ' key, each under its own value name, each with its own default.
            txtBarHeight.Text = 0.4
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If Not regKey Is Nothing Then
                txtBarHeight.Text = regKey.GetValue("height", 0.4)

            End If
            regKey.Close()
            If txtBarHeight.Text = "" Then txtBarHeight.Text = 0.4
        Catch ex As Exception
        End Try

        Try

            txtBarWidth.Text = 0.01
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If Not regKey Is Nothing Then
                txtBarWidth.Text = regKey.GetValue("width", 0)
            End If
            regKey.Close()
            If txtBarWidth.Text = "" Then txtBarWidth.Text = 0.01
        Catch ex As Exception
        End Try

        Try

            txtQuietZoneLeftRight.Text = 0.15
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If Not regKey Is Nothing Then
                txtQuietZoneLeftRight.Text = regKey.GetValue("QuietZoneLeftRight", 0.15)
            End If
            regKey.Close()
            ' An empty stored quiet zone falls back to 0.15, the same value used when nothing is
            ' stored.
            If txtQuietZoneLeftRight.Text = "" Then txtQuietZoneLeftRight.Text = 0.15
        Catch ex As Exception
        End Try

        Try

            ' Top and bottom quiet zones default to zero, which shows as "0" in the box.
            txtQuietZoneTop.Text = 0.0
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If Not regKey Is Nothing Then
                txtQuietZoneTop.Text = regKey.GetValue("QuietZoneTop", 0)
            End If
            regKey.Close()
            If txtQuietZoneTop.Text = "" Then txtQuietZoneTop.Text = 0.0
        Catch ex As Exception
        End Try
        Try

            txtQuietZoneBottom.Text = 0.0
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\barcode", True)
            If Not regKey Is Nothing Then
                txtQuietZoneBottom.Text = regKey.GetValue("QuietZoneBottom", 0)
            End If
            regKey.Close()
            If txtQuietZoneBottom.Text = "" Then txtQuietZoneBottom.Text = 0.0
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnPrintBarcode_Click(sender As System.Object, e As System.EventArgs) Handles btnPrintBarcode.Click


        Dim objPD As New System.Drawing.Printing.PrintDocument
        Dim objPDiag As New PrintDialog
        ' pd_PrintPage is attached before any check, so every page this document prints is drawn
        ' by that handler.
        AddHandler objPD.PrintPage, AddressOf pd_PrintPage

        ' Both margin boxes must pass valid before the printer, paper and dialog are touched; a
        ' failure returns with nothing printed.
        If valid(txtLeft.Text) = False Then Exit Sub
        If valid(txtTop.Text) = False Then Exit Sub

        If cmbPrinters.SelectedIndex < 0 Then
            MsgBox("Printer must be selected", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If cmbPaperSize.SelectedIndex < 0 Then
            MsgBox("Paper size must be selected", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        ' The chosen printer is set on the document so that the print dialog opens with it already
        ' selected.
        objPD.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem

        ' The PrinterSettings is pointed at the selected printer, so the paper names matched below
        ' are that printer's. If several match, the last one wins. If none match, the page keeps
        ' its default size.
        Dim objPrinterSettings As New System.Drawing.Printing.PrinterSettings
        objPrinterSettings.PrinterName = cmbPrinters.SelectedItem
        Dim objPaperSize As New System.Drawing.Printing.PaperSize

        For Each objPaperSize In objPrinterSettings.PaperSizes
            If cmbPaperSize.SelectedItem = objPaperSize.PaperName Then
                objPD.DefaultPageSettings.PaperSize = objPaperSize
            End If
        Next

        ' The orientation follows the landscape radio button; the margins are taken from the same
        ' boxes that pd_PrintPage uses as the drawing position, in the hundredths of an inch that
        ' page settings use.
        objPD.DefaultPageSettings.Landscape = RadioLandscape.Checked
        objPD.DefaultPageSettings.Margins.Left = txtLeft.Text
        objPD.DefaultPageSettings.Margins.Top = txtTop.Text
        objPDiag.Document = objPD
        ' The user can still change the printer in the dialog, so the name is read back from the
        ' document only after OK.
        Dim varResult As DialogResult = objPDiag.ShowDialog

        If varResult = Windows.Forms.DialogResult.OK Then
            ' Printername records the printer actually used, which may differ from the combo's
            ' selection.
            Printername = objPD.PrinterSettings.PrinterName
            ' Print raises PrintPage once; the handler leaves HasMorePages at its default of
            ' False, so one page is printed.
            objPD.Print()
            objPD.Dispose()
        End If

    End Sub

    Private Sub btnPrintBarcodePreview_Click(sender As System.Object, e As System.EventArgs) Handles btnPrintBarcodePreview.Click


        Dim objPD As New System.Drawing.Printing.PrintDocument
        ' The preview builds the document with exactly the same checks and page settings as
        ' printing, so what it shows matches a print from the same controls.
        Dim objPDiag As New PrintPreviewDialog
        AddHandler objPD.PrintPage, AddressOf pd_PrintPage


        If valid(txtLeft.Text) = False Then Exit Sub
        If valid(txtTop.Text) = False Then Exit Sub

        If cmbPrinters.SelectedIndex < 0 Then
            MsgBox("Printer must be selected", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If cmbPaperSize.SelectedIndex < 0 Then
            MsgBox("Paper size must be selected", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        objPD.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem

        Dim objPrinterSettings As New System.Drawing.Printing.PrinterSettings
        objPrinterSettings.PrinterName = cmbPrinters.SelectedItem
        Dim objPaperSize As New System.Drawing.Printing.PaperSize

        For Each objPaperSize In objPrinterSettings.PaperSizes
            If cmbPaperSize.SelectedItem = objPaperSize.PaperName Then
                objPD.DefaultPageSettings.PaperSize = objPaperSize
            End If
        Next
        objPD.DefaultPageSettings.Landscape = RadioLandscape.Checked
        objPD.DefaultPageSettings.Margins.Left = txtLeft.Text
        objPD.DefaultPageSettings.Margins.Top = txtTop.Text
        objPDiag.Document = objPD
        ' The preview dialog renders its pages by raising PrintPage, so pd_PrintPage draws the
        ' barcode here too; both objects are disposed once the dialog closes.
        objPDiag.ShowDialog()
        objPDiag.Dispose()
        objPD.Dispose()

    End Sub

    Private Sub pd_PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        Try

            ' The barcode is drawn on the page's graphics at the point given by the left and top
            ' boxes, converted to whole numbers for the Point.
            BarcodeProfessional1.DrawOnCanvas(ev.Graphics, New Point(txtLeft.Text, txtTop.Text))
        Catch ex As Exception
            Dim strS As String
            strS = Me.Text + " , Error  - unable to print barcode "
            ' A drawing failure is written with the form title rather than stopping the print job
            ' with an exception.
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try

    End Sub


End Class
