' Shows a dialog that prints or previews one shipping address label, built from one row of dtCadr
' and one row of dtBadr. The caller picks those rows with the indexes sldelivery and shippingadr,
' and sets the shipping method, notes, reference and copy count before showing the form. On load,
' runPrint fills the printer and paper lists and restores printer, paper index, orientation and
' margins from the ShipPrint1 key under the current user's SOFTWARE hive. saveIndexes writes those
' settings back when the form closes. Print and preview both copy the choices onto the shared
' PrintDocument lbl, whose PrintPage handler LBL_PrintPage draws the label.
Imports System.Drawing.Printing
Imports System.Data
Imports System.Data.OleDb
Imports SharedFunctions

Public Class frmShippingPrintDLG
    
    ''' <summary>
    ''' Copy count set by the caller; it is applied to the print settings of each document before
    ''' use.
    ''' </summary>
    Public PrintCopies As Integer
    ''' <summary>
    ''' The one document that both Print and Preview configure and hand to their dialogs;
    ''' LBL_PrintPage draws every page of it.
    ''' </summary>
    Private lbl As New Printing.PrintDocument
    Private Printername As String
    Private printDoc As Printing.PrintDocument
    ''' <summary>
    ''' Orientation in the form stored in the registry: 1 for landscape, 0 for portrait; any other
    ''' stored value leaves both radio buttons as the designer set them.
    ''' </summary>
    Private landscape As Integer = 1
    Private lf As Integer
    Public shipMethod As String
    Public shippingNotes As String
    Public ShippingRefNo As String
    ''' <summary>
    ''' Row indexes into dtCadr and dtBadr respectively; they must name existing rows, or
    ''' LBL_PrintPage throws while drawing.
    ''' </summary>
    Public sldelivery, shippingadr As Integer
    Public Customer As String
    Public AccountID As Integer
    ''' <summary>
    ''' Address tables filled by the caller; LBL_PrintPage reads their columns by position (1 to 6
    ''' and 9), so the column order must stay fixed.
    ''' </summary>
    Public dtCadr As New DataTable
    Public dtBadr As New DataTable

    Private Sub frmShippingPrintDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen, e.g. a 1920-wide screen and a 400-wide form give
        ' a left edge of 760.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        runPrint()
    End Sub

    ''' <summary>
    ''' Restores each saved setting in its own Try, so a missing key or bad value only leaves that
    ''' control at the default assigned just before the read.
    ''' </summary>
    Public Sub runPrint()
        printDoc = New System.Drawing.Printing.PrintDocument
        printDoc.DocumentName = "Shipping Address Label"

        'default copecount
        printDoc.PrinterSettings.Copies = PrintCopies
        ' With no printers, both lists stay empty and no saved setting is restored.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        LoadPrinters()
        LoadPaperSizes()
        Try
            ' Selecting a printer raises SelectedIndexChanged, which reloads and clears the paper
            ' list, so the printer must be chosen before the saved paper index is applied below;
            ' the reverse order would lose the paper choice.
            cmbPrinters.SelectedIndex = 0
            ' look in registry hku first as this overrides if present
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                ' The printer is stored by name, so it is found again even if the installed list
                ' changes order.
                cmbPrinters.SelectedItem = rk.GetValue("Printer", 0)
            End If
            ' If the key is absent, the empty Catch covers the rest of the block, so the first
            ' printer stays selected.
            rk.Close()

        Catch ex As Exception
        End Try
        Try

            cmbPaperSize.SelectedIndex = 0
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                Dim paperIndex As Object = rk.GetValue("PaperSize", 0)
                rk.Close()
                ' An index past the end of this printer's list throws, and the Catch leaves the
                ' first size selected.
                cmbPaperSize.SelectedIndex = paperIndex
            End If

        Catch ex As Exception
        End Try
        Try

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                ' A missing value falls back to 1, landscape.
                landscape = rk.GetValue("landscape", 1)
            Else
                landscape = 1
            End If
            rk.Close()

        Catch ex As Exception
        End Try
        If landscape = 1 Then
            RadioLandscape.Checked = True
        ElseIf landscape = 0 Then
            RadioPortrait.Checked = True
        End If
        Try
            ' These numbers end up in PageSettings.Margins, which counts hundredths of an inch, so
            ' 25 is a quarter inch.
            txtLeft.Text = 25

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                ' saveIndexes stores the box's text, and it is put back as is; TextChanged then
                ' checks it is a whole number.
                txtLeft.Text = rk.GetValue("left", 25)
            End If
            rk.Close()

        Catch ex As Exception
        End Try
        Try
            txtRight.Text = 10
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                txtRight.Text = rk.GetValue("right", 10)
            End If
            rk.Close()

        Catch ex As Exception
        End Try
        Try
            txtTop.Text = 25
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                txtTop.Text = rk.GetValue("top", 25)
            End If
            rk.Close()

        Catch ex As Exception
        End Try
        Try
            txtBottom.Text = 10
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
            ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                txtBottom.Text = rk.GetValue("bottom", 10)
            End If
            rk.Close()

        Catch ex As Exception
        End Try
        lf = 1
    End Sub

    Private Sub LoadPrinters()
        ' BeginUpdate and EndUpdate hold back redrawing while the installed printer names are
        ' added in system order.
        cmbPrinters.BeginUpdate()
        Dim printername As String
        For Each printername In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPrinters.Items.Add(printername.ToString)
        Next
        cmbPrinters.EndUpdate()
    End Sub

    ''' <summary>
    ''' Paper sizes come from the printer picked in cmbPrinters, or the default printer while none
    ''' is picked, and are loaded again each time another printer is picked. The saved PaperSize is
    ''' only an index into this list, so it picks the right size only while this list keeps its
    ''' order.
    ''' </summary>
    Private Sub LoadPaperSizes()
        ' The PaperSize objects themselves are added, not their names, so SelectedItem can be
        ' assigned straight to the page settings; DisplayMember makes the list show PaperName.
        cmbPaperSize.DisplayMember = "PaperName"
        Dim printersettings1 As New Printing.PrinterSettings()
        printersettings1.PrinterName = cmbPrinters.SelectedItem
        Dim currentpapersize As New Printing.PaperSize
        cmbPaperSize.BeginUpdate()
        ' Clearing drops the current selection, so after a printer change no paper size is
        ' selected until one is picked.
        cmbPaperSize.Items.Clear()
        ' add the printer's paper sizes to the combo box 
        For Each currentpapersize In printersettings1.PaperSizes
            cmbPaperSize.Items.Add(currentpapersize)
        Next
        cmbPaperSize.EndUpdate()
    End Sub

    ''' <summary>
    ''' Keeps the paper list matched to the chosen printer; runPrint relies on this when it selects
    ''' a printer.
    ''' </summary>
    Private Sub cmbPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinters.SelectedIndexChanged
        LoadPaperSizes()
    End Sub


    ''' <summary>
    ''' The dialog result is set to OK whatever PrintAddressLabels returns, so a cancelled or failed
    ''' print still closes a modally shown form as OK.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        'print the labels
        PrintAddressLabels()
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns False when no printer exists, when a margin box holds an error (Exit Function leaves
    ''' the default False) or when setup or printing throws; it returns True once the print dialog
    ''' closes, whether the user printed or cancelled.
    ''' </summary>
    Public Function PrintAddressLabels() As Boolean
        'print the labels
        Try
            ' check printer exists
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
                Return False
            End If
            ' done get printer selection
            If ErrorProvider1.GetError(txtTop) > "" Then
                Exit Function
            End If
            If ErrorProvider1.GetError(txtLeft) > "" Then
                Exit Function
            End If
            If ErrorProvider1.GetError(txtRight) > "" Then
                Exit Function
            End If
            If ErrorProvider1.GetError(txtBottom) > "" Then
                Exit Function
            End If
            ' Removing before adding keeps exactly one subscription on the shared lbl; otherwise
            ' each further Print or Preview click would add a handler and draw the label over
            ' itself again.
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage
            Dim dlg As New PrintDialog
            lbl.PrinterSettings.Copies = PrintCopies
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem
            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem
            lbl.DefaultPageSettings.Landscape = RadioLandscape.Checked
            ' Margins take Integers, so the text is converted implicitly; the whole-number check
            ' above keeps these conversions from failing.
            lbl.DefaultPageSettings.Margins.Left = txtLeft.Text
            lbl.DefaultPageSettings.Margins.Right = txtRight.Text
            lbl.DefaultPageSettings.Margins.Top = txtTop.Text
            lbl.DefaultPageSettings.Margins.Bottom = txtBottom.Text
            lbl.DocumentName = "Address Label"
            dlg.Document = lbl
            ' The user can still change printer and copies in this dialog; those changes land on
            ' lbl.PrinterSettings, which is why the printer name is read back from lbl after OK.
            Dim res As DialogResult = dlg.ShowDialog
            If res = Windows.Forms.DialogResult.OK Then
                Printername = lbl.PrinterSettings.PrinterName
                ' Print raises PrintPage per page; LBL_PrintPage never sets HasMorePages, so each
                ' copy is a single page.
                lbl.Print()
            End If
            Return True
        Catch ex As Exception
            Dim tmp As String = Me.Text & " , Error  - unable to print address labels  "
            ErrorMsgWrite.WriteMsg(tmp, ex.Message, True)
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Draws the label top-down, keeping a running y in topMargin and adding the height of the font
    ''' just used after each line. The shipping method sits 200 units right of the left margin and
    ''' the dtBadr address column 175 units right. With the printer's default page unit of
    ''' hundredths of an inch, 175 is 1.75 inches.
    ''' </summary>
    Private Sub LBL_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim normfont As New Font("Arial", 10, FontStyle.Regular)
        Dim numfont As New Font("Arial", 10, FontStyle.Regular)
        Dim debtfont As Drawing.Font = New Drawing.Font("Arial", 8)
        Dim badrfont As Drawing.Font = New Drawing.Font("Arial", 7) ' smaller for address fields
        Dim smallfont As Drawing.Font = New Drawing.Font("Arial", 7)
        'print summary
        ' Set the left margin and calculate the top margin.
        Dim leftMargin As Single = e.MarginBounds.Left
        Dim topMargin As Single = e.MarginBounds.Top
        ' Heights are measured against the printer's Graphics so line spacing matches the device.
        Dim smallHeight As Single = smallfont.GetHeight(e.Graphics)
        Dim normHeight As Single = normfont.GetHeight(e.Graphics)
        Dim debtheight As Single = debtfont.GetHeight(e.Graphics)
        'print
        topMargin = e.MarginBounds.Top
        leftMargin = e.MarginBounds.Left
        'shipping method
        e.Graphics.DrawString(shipMethod, normfont, Brushes.Black, 200 + leftMargin, topMargin)
        ' With a top margin of 25 and a normHeight of 16, the method text is drawn at y 25 and the
        ' rule below it at y 41.
        topMargin = topMargin + normHeight
        ' draw horiz line
        Dim pt1 As New Point((e.MarginBounds.Left), topMargin)
        Dim pt2 As New Point((e.MarginBounds.Left) + 350, topMargin)
        Dim myPen As Pen = New Pen(System.Drawing.Brushes.Black, 2)
        e.Graphics.DrawLine(myPen, pt1, pt2)
        ' address
        ' roadtruck
        topMargin = topMargin + debtheight
        ' Column 9 of the dtCadr row goes above the customer name; CStr needs a non-null value in
        ' every column read here.
        e.Graphics.DrawString(CStr(dtCadr.Rows(sldelivery).Item(9)), debtfont, Brushes.Black, leftMargin, topMargin)
        ' now the address
        topMargin = topMargin + debtheight
        e.Graphics.DrawString(Customer, normfont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + normHeight
        e.Graphics.DrawString(CStr(dtCadr.Rows(sldelivery).Item(1)), debtfont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + debtheight
        e.Graphics.DrawString(CStr(dtCadr.Rows(sldelivery).Item(2)), debtfont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + debtheight
        ' Columns 3 and 4 are joined with two spaces on one line; + concatenates here only while
        ' both values are strings.
        e.Graphics.DrawString(CStr(dtCadr.Rows(sldelivery).Item(3) + "  " + dtCadr.Rows(sldelivery).Item(4)), debtfont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + debtheight
        e.Graphics.DrawString(CStr(dtCadr.Rows(sldelivery).Item(5)), debtfont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + debtheight
        ' draw horiz line
        topMargin += smallHeight
        Dim ptx1 As New Point((e.MarginBounds.Left), topMargin)
        Dim ptx2 As New Point((e.MarginBounds.Left) + 350, topMargin)
        Dim Pen3 As Pen = New Pen(System.Drawing.Brushes.Black, 2)
        e.Graphics.DrawLine(Pen3, ptx1, ptx2)
        topMargin = topMargin + smallHeight
        e.Graphics.DrawString("Packages: " & shippingNotes, smallfont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + smallHeight
        ' Reference and From share one line: From is placed 175 units right at the same y, before
        ' topMargin moves on.
        e.Graphics.DrawString("Ref: " & ShippingRefNo.ToString & " - " & AccountID.ToString, smallfont, Brushes.Black, leftMargin, topMargin)
        e.Graphics.DrawString("From:  " & My.Settings.AccountName, smallfont, Brushes.Black, leftMargin + 175, topMargin)
        topMargin = topMargin + smallHeight
        ' From here two columns share each y: column 6 of the dtCadr row on the left, and the
        ' dtBadr address starting at the same y on the right.
        e.Graphics.DrawString(CStr(dtCadr.Rows(sldelivery).Item(6)), smallfont, Brushes.Black, leftMargin, topMargin)
        'drop address
        e.Graphics.DrawString(CStr(dtBadr.Rows(shippingadr).Item(9)), badrfont, Brushes.Black, leftMargin + 175, topMargin)
        topMargin = topMargin + smallHeight
        ' Column 6 of the dtBadr row gets a line only when it is non-empty, so an empty value
        ' moves the remaining address lines up by one smallHeight.
        If dtBadr.Rows(shippingadr).Item(6) > "" Then
            e.Graphics.DrawString(CStr(dtBadr.Rows(shippingadr).Item(6)), badrfont, Brushes.Black, leftMargin + 175, topMargin)
            topMargin = topMargin + smallHeight
        End If
        e.Graphics.DrawString(CStr(dtBadr.Rows(shippingadr).Item(1)), badrfont, Brushes.Black, leftMargin + 175, topMargin)
        topMargin = topMargin + smallHeight
        e.Graphics.DrawString(CStr(dtBadr.Rows(shippingadr).Item(2)), badrfont, Brushes.Black, leftMargin + 175, topMargin)
        topMargin = topMargin + smallHeight
        e.Graphics.DrawString(CStr(dtBadr.Rows(shippingadr).Item(3) + "   " + dtBadr.Rows(shippingadr).Item(4)), badrfont, Brushes.Black, leftMargin + 175, topMargin)
        topMargin = topMargin + smallHeight
        e.Graphics.DrawString(CStr(dtBadr.Rows(shippingadr).Item(5)), badrfont, Brushes.Black, leftMargin + 175, topMargin)
        ' Fonts and pens are made anew for each page and freed here, after the last draw that uses
        ' them.
        normfont.Dispose()
        numfont.Dispose()
        debtfont.Dispose()
        badrfont.Dispose()
        smallfont.Dispose()
        myPen.Dispose()
        Pen3.Dispose()
    End Sub

    ''' <summary>
    ''' Closes a modally shown form with OK without printing; the Closed handler still saves the
    ''' settings.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Clears the old message first so a corrected value removes the error; print and preview
    ''' refuse to run while any of the four margin boxes has a message.
    ''' </summary>
    Private Sub txtLeft_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLeft.TextChanged
        ErrorProvider1.SetError(txtLeft, "")
        If (WholeNumber.valid(txtLeft.Text) = False) Then
            ErrorProvider1.SetError(txtLeft, "Value must be a whole number")
        End If
    End Sub

    ''' <summary>
    ''' The right, top and bottom margins follow the same rule, each with its own ErrorProvider
    ''' entry.
    ''' </summary>
    Private Sub txtRight_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRight.TextChanged
        ErrorProvider1.SetError(txtRight, "")
        If (WholeNumber.valid(txtRight.Text) = False) Then
            ErrorProvider1.SetError(txtRight, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtTop_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTop.TextChanged
        ErrorProvider1.SetError(txtTop, "")
        If (WholeNumber.valid(txtTop.Text) = False) Then
            ErrorProvider1.SetError(txtTop, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtBottom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBottom.TextChanged
        ErrorProvider1.SetError(txtBottom, "")
        If (WholeNumber.valid(txtBottom.Text) = False) Then
            ErrorProvider1.SetError(txtBottom, "Value must be a whole number")
        End If
    End Sub

    ''' <summary>
    ''' Settings are saved whenever the form closes, whether through Print, OK or the window's close
    ''' box.
    ''' </summary>
    Private Sub frmShippingPrintDLG_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Writes each setting in its own Try, opening the ShipPrint1 key writable and building the
    ''' path with CreateSubKey when it is absent. The first block creates the key, so later blocks
    ''' normally find it. Any failure exits the whole method, so settings after the failing one are
    ''' not saved that time.
    ''' </summary>
    Private Sub saveIndexes()
        Try

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                ' Stored by name; SetValue rejects a Nothing value, so with no printer selected
                ' the save ends here.
                rk.SetValue("Printer", cmbPrinters.SelectedItem)
                rk.Close()
            Else
                ' CreateSubKey opens an existing key or creates it, so this path works whether or
                ' not the parent key already exists.
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("Printer", cmbPrinters.SelectedItem)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Try

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                ' The index, not the size name, is saved; runPrint applies it to the list of
                ' whichever printer is restored.
                rk.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                rk.Close()
            Else
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Try
            ' Converted back into the 1/0 form that runPrint reads.
            If RadioLandscape.Checked = True Then
                landscape = 1
            Else
                landscape = 0
            End If
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                rk.SetValue("landscape", landscape)
                rk.Close()
            Else
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("landscape", landscape)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Try

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                ' Margins are saved as the box's text, so the registry holds a string value, not a
                ' number.
                rk.SetValue("left", txtLeft.Text)
                rk.Close()
            Else
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("left", txtLeft.Text)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Try

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                rk.SetValue("right", txtRight.Text)
                rk.Close()
            Else
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("right", txtRight.Text)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Try
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                rk.SetValue("top", txtTop.Text)
                rk.Close()
            Else
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("top", txtTop.Text)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Try

            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey _
               ("SOFTWARE\Beltevex\ShipPrint1", True)
            If Not rk Is Nothing Then
                rk.SetValue("bottom", txtBottom.Text)
                rk.Close()
            Else
                Dim resultRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim title As Microsoft.Win32.RegistryKey = resultRoot.CreateSubKey("Beltevex")
                Dim key As Microsoft.Win32.RegistryKey = title.CreateSubKey("ShipPrint1")
                key.SetValue("bottom", txtBottom.Text)
                key.Close()
                title.Close()
                resultRoot.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same checks and lbl setup as PrintAddressLabels, but shown in a PrintPreviewDialog that
    ''' renders pages through the same LBL_PrintPage handler; errors are logged, not returned.
    ''' </summary>
    Private Sub cmdPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPreview.Click
        Try
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If
            ' done get printer selection
            If ErrorProvider1.GetError(txtTop) > "" Then
                Exit Sub
            End If
            If ErrorProvider1.GetError(txtLeft) > "" Then
                Exit Sub
            End If
            If ErrorProvider1.GetError(txtRight) > "" Then
                Exit Sub
            End If
            If ErrorProvider1.GetError(txtBottom) > "" Then
                Exit Sub
            End If
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage
            Dim dlg As New PrintPreviewDialog
            lbl.PrinterSettings.Copies = PrintCopies
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem
            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem
            lbl.DefaultPageSettings.Landscape = RadioLandscape.Checked
            lbl.DefaultPageSettings.Margins.Left = txtLeft.Text
            lbl.DefaultPageSettings.Margins.Right = txtRight.Text
            lbl.DefaultPageSettings.Margins.Top = txtTop.Text
            lbl.DefaultPageSettings.Margins.Bottom = txtBottom.Text
            lbl.DocumentName = "Address Label"
            dlg.Document = lbl
            Dim res As DialogResult = dlg.ShowDialog

            If res = Windows.Forms.DialogResult.OK Then

            End If
        Catch ex As Exception
            Dim tmp As String = Me.Text & " , Error  - unable to preview address labels  "
            ErrorMsgWrite.WriteMsg(tmp, ex.Message, True)
        End Try
    End Sub
End Class
