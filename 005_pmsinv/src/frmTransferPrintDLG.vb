' A modal dialog that prints, or previews, one shipping label built from two address tables, and
' remembers the printer, paper, orientation and margin choices for each user in the registry. The
' caller fills the public fields (copies, shipping text, customer, the two row indexes and the two
' DataTables) before the form is shown. Load reads the saved choices from seven TrsPrint subkeys,
' and the Closed handler writes them back. Print and preview both copy the on-screen choices into
' the shared PrintDocument lbl, hook LBL_PrintPage to it, and let that handler draw the label.
Imports System.Drawing.Printing
Imports Microsoft.Win32
Public Class frmTransferPrintDLG
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Requested copy count. It is applied to printDoc at load and to lbl when printing, where it
    ''' is narrowed to Short.
    ''' </summary>
    Public PrintCopies As Integer
    ''' <summary>
    ''' The document that is actually printed and previewed. It lives as long as the form, so both
    ''' buttons reuse it and reset its handler each time.
    ''' </summary>
    Dim lbl As New PrintDocument
    Dim Printername As String

    Dim printDoc As PrintDocument
    ''' <summary>
    ''' 1 means landscape and 0 means portrait, matching the DWORD kept under TrsPrint3.
    ''' </summary>
    Dim landscape As Integer = 1
    Dim lf As Integer

    Public shipMethod, shippingNotes, ShippingRefNo As String
    ''' <summary>
    ''' Row indexes: sldelivery selects the row of dtCadr and shippingadr selects the row of dtBadr
    ''' that LBL_PrintPage prints. Each must be a valid row number before printing.
    ''' </summary>
    Public sldelivery As Integer
    Public shippingadr As Integer
    Public Customer As String

 
    ''' <summary>
    ''' The label reads columns 1 to 6 and 9 of each table by position, not by name.
    ''' </summary>
    Public dtCadr As New DataTable
    Public dtBadr As New DataTable

    Private Sub frmTransferPrintDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen. For example, a 1920-wide screen and a 400-wide
        ' form give Left = 760.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2

        printDoc = New PrintDocument
        printDoc.DocumentName = "Shipping Address Label"

        printDoc.PrinterSettings.Copies = Me.PrintCopies

        ' With no printers, Load stops here, so the combos stay empty and none of the saved values
        ' or margin defaults are loaded.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
            Return
        End If

        ' Printers must be listed first. Selecting one below raises SelectedIndexChanged, which
        ' rebuilds the paper list, so the paper index restored next applies to the saved printer's
        ' list.
        LoadPrinters()
        LoadPaperSizes()

        ' get default print values from the system registry
        ' if none then set default
        Try
            cmbPrinters.SelectedIndex = 0
            Dim key1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint1", False)
            If Not key1 Is Nothing Then
                ' When the "Printer" value is missing, GetValue returns the default 0 instead of a
                ' name.
                cmbPrinters.SelectedItem = (key1.GetValue("Printer", 0))
            End If
            key1.Close()
        Catch ex As Exception
        End Try
        Try
            cmbPaperSize.SelectedIndex = 0
            Dim key2 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint2", False)
            If Not key2 Is Nothing Then
                Dim paperIndex As Object = key2.GetValue("PaperSize", 0)
                key2.Close()
                ' paperIndex is an Object converted on assignment. An index past the end of the
                ' list throws, and the Catch leaves the index 0 set above.
                cmbPaperSize.SelectedIndex = paperIndex
            End If
        Catch ex As Exception
        End Try
        '******** default orientation printing ***********
        Try
            Dim key3 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint3", False)
            If Not key3 Is Nothing Then
                landscape = key3.GetValue("landscape", 1)
            Else
                landscape = 1
            End If
            key3.Close()
        Catch ex As Exception
        End Try
        ' Any stored value other than 0 or 1 leaves both radio buttons as the designer set them.
        If landscape = 1 Then
            RadioLandscape.Checked = True
        ElseIf landscape = 0 Then
            RadioPortrait.Checked = True
        End If
        '******** default margin left printing ***********
        Try
            ' The default goes in first, so a missing key or value still leaves 25 in the box.
            ' PrintDocument margins are in hundredths of an inch, so 25 means a quarter inch.
            txtLeft.Text = 25
            Dim key4 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint4", False)
            If Not key4 Is Nothing Then
                txtLeft.Text = key4.GetValue("left", 25)
            End If
            key4.Close()
        Catch ex As Exception
        End Try
        '******** default margin right printing ***********
        Try
            txtRight.Text = 10
            Dim key5 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint5", False)
            If Not key5 Is Nothing Then
                txtRight.Text = key5.GetValue("right", 10)
            End If
            key5.Close()
        Catch ex As Exception
        End Try
        '******** default margin top printing ***********
        Try
            txtTop.Text = 25
            Dim key6 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint6", False)
            If Not key6 Is Nothing Then
                txtTop.Text = key6.GetValue("top", 25)
            End If
            key6.Close()
        Catch ex As Exception
        End Try
        '******** default margin bottom printing ***********
        Try
            txtBottom.Text = 10
            Dim key7 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint7", False)
            If Not key7 Is Nothing Then
                txtBottom.Text = key7.GetValue("bottom", 10)
            End If
            key7.Close()
        Catch ex As Exception
        End Try
        lf = 1
    End Sub

    Private Sub LoadPrinters()
        Dim iCount As Integer
        Dim PrinterInstalled As String
        cmbPrinters.BeginUpdate()
        ' Names are added in the order the system reports them. Index 0, which Load selects as a
        ' fallback, is the first installed printer.
        For Each PrinterInstalled In PrinterSettings.InstalledPrinters
            iCount = cmbPrinters.Items.Add(PrinterInstalled.ToString())
        Next
        cmbPrinters.EndUpdate()
    End Sub

    Private Sub LoadPaperSizes()
        ' The items stay PaperSize objects and only PaperName is displayed, so SelectedItem can be
        ' assigned straight to DefaultPageSettings.PaperSize.
        cmbPaperSize.DisplayMember = "PaperName"
        Dim psCount, i As Integer
        Dim ps As PaperSize
        ' The list describes the printer picked in cmbPrinters, or the default printer while none
        ' is picked. It is rebuilt when another printer is picked, so the saved paper index refers
        ' to the list of the saved printer, which Load selects first.
        Dim prntStng As New PrinterSettings
        prntStng.PrinterName = cmbPrinters.SelectedItem
        ps = New PaperSize()
        cmbPaperSize.BeginUpdate()
        ' Clearing is required because this runs on every printer change. Without it, each
        ' printer's sizes would pile up and shift the saved index.
        cmbPaperSize.Items.Clear()
        For Each ps In prntStng.PaperSizes
            psCount = cmbPaperSize.Items.Add(ps)
        Next
        cmbPaperSize.EndUpdate()
    End Sub

    ''' <summary>
    ''' This also fires during Load when the saved printer is selected.
    ''' </summary>
    Private Sub cmbPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinters.SelectedIndexChanged
        LoadPaperSizes()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        ' The Boolean result is ignored. The dialog closes with OK whether printing succeeded,
        ' failed or was cancelled.
        PrintAddressLabels()
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Function PrintAddressLabels() As Boolean
        Dim rtnString As String
        Dim dlgResult As DialogResult
        Try
            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
                Return False
            End If
            ' Removing the handler before adding it keeps exactly one subscription. Without this,
            ' each click would attach another handler and the label would be drawn once more per
            ' page. RemoveHandler does nothing when no handler is attached.
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage

            ' set up print dialog and get settings
            Dim dlg As New PrintDialog
            ' Copies is a Short, so a count above 32767 throws here and ends in the Catch below.
            lbl.PrinterSettings.Copies = CType(Me.PrintCopies, Short)
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem
            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem
            lbl.DefaultPageSettings.Landscape = RadioLandscape.Checked
            ' CInt converts the margin text. "12.5" rounds to even, giving 12, and non-numeric
            ' text throws into the Catch, which logs the error and returns False.
            lbl.DefaultPageSettings.Margins.Left = CInt(txtLeft.Text)
            lbl.DefaultPageSettings.Margins.Right = CInt(txtRight.Text)
            lbl.DefaultPageSettings.Margins.Top = CInt(txtTop.Text)
            lbl.DefaultPageSettings.Margins.Bottom = CInt(txtBottom.Text)
            dlg.Document = lbl
            ' The print dialog starts from lbl's settings, and the user may change the printer
            ' there, so the name is read back from lbl only after OK.
            dlgResult = dlg.ShowDialog()
            If dlgResult = Windows.Forms.DialogResult.OK Then
                Me.Printername = lbl.PrinterSettings.PrinterName
                lbl.Print()
            End If
            ' True is also returned when the user cancels the print dialog.
            Return True
        Catch ex As Exception
            rtnString = Me.Text + " , Error  - unable to print address labels  "
            ' The failure is reported through ErrorMsgWrite with the form title and the exception
            ' message.
            ErrorMsgWrite.WriteMsg(rtnString, ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Draws one label per page. HasMorePages is never set, so each copy is a single page. Text
    ''' runs down a left column at the left margin, and a right column sits 175 units to its right.
    ''' yPos grows by each font's line height after every line.
    ''' </summary>
    Private Sub LBL_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim cfont As Font = New Font("Arial", 10, FontStyle.Regular)
        Dim hfont As Font = New Font("Arial", 10, FontStyle.Regular)
        Dim rfont, afont, bfont, ifont As Font

        Dim hlfstg As Integer = 12
        Dim h4lfstg As Integer = 11
        Dim hqlfstg As Integer = 11
        Dim hrlfstg As Integer = 10
        Dim yPos As Single
        Dim xPos As Single

        Dim txtHeight As Single = 0
        Dim blnkHeight As Single
        Dim smlHeight As Single
        Dim offset As Single = 0


        Dim mFont As Font
        Dim mFont1 As Font

        mFont = New Font("Arial", 8)
        rfont = New Font("Arial", 7)
        ifont = New Font("Arial", 7)

        'Set initial x and y position and left margin
        xPos = e.MarginBounds.Left
        yPos = e.MarginBounds.Top
        smlHeight = mFont.GetHeight(e.Graphics)
        blnkHeight = hfont.GetHeight(e.Graphics)
        bfont = ifont
        ' bfont is the same object as ifont, so txtHeight is the 7-point line height, and
        ' disposing ifont also covers bfont.
        txtHeight = bfont.GetHeight(e.Graphics)

        ' Print shipping Address
        yPos = e.MarginBounds.Top
        xPos = e.MarginBounds.Left

        ' The ship method is drawn 200 units in from the margin, above a 2-unit rule 350 units
        ' long.
        e.Graphics.DrawString(shipMethod, hfont, Brushes.Black, xPos + 200, yPos)
        yPos += blnkHeight
        ' Point takes integers, so the Single yPos is rounded to a whole unit for the rule.
        Dim pt1 As New Point(e.MarginBounds.Left, yPos)
        Dim pt2 As New Point(e.MarginBounds.Left + 350, yPos)
        Dim sp As New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(sp, pt1, pt2)
        yPos += smlHeight
        ' The delivery block prints column 9, the customer name, columns 1 and 2, columns 3 and 4
        ' joined by two spaces, then column 5.
        e.Graphics.DrawString(dtCadr.Rows(sldelivery).Item(9), mFont, Brushes.Black, xPos, yPos)
        yPos += smlHeight
        e.Graphics.DrawString(Customer, hfont, Brushes.Black, xPos, yPos)
        yPos += blnkHeight
        e.Graphics.DrawString(dtCadr.Rows(sldelivery).Item(1), mFont, Brushes.Black, xPos, yPos)
        yPos += smlHeight
        e.Graphics.DrawString(dtCadr.Rows(sldelivery).Item(2), mFont, Brushes.Black, xPos, yPos)
        yPos += smlHeight
        e.Graphics.DrawString(dtCadr.Rows(sldelivery).Item(3) + "  " + dtCadr.Rows(sldelivery).Item(4), mFont, Brushes.Black, xPos, yPos)
        yPos += smlHeight
        e.Graphics.DrawString(dtCadr.Rows(sldelivery).Item(5), mFont, Brushes.Black, xPos, yPos)
        yPos += smlHeight
        ' The extra txtHeight leaves a blank line before the second rule.
        yPos += txtHeight
        Dim pt3 As New Point(e.MarginBounds.Left, yPos)
        Dim pt4 As New Point(e.MarginBounds.Left + 350, yPos)
        Dim sp1 As New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(sp1, pt3, pt4)
        yPos += txtHeight
        e.Graphics.DrawString("Packages: " + shippingNotes, ifont, Brushes.Black, xPos, yPos)
        yPos += txtHeight
        e.Graphics.DrawString("Ref: " + ShippingRefNo.ToString, ifont, Brushes.Black, xPos, yPos)
        ' The sender name comes from the application setting AccountName and shares a row with the
        ' reference.
        e.Graphics.DrawString("From:  " + My.Settings.AccountName, ifont, Brushes.Black, xPos + 175, yPos)
        yPos += txtHeight
        ' From here the left column shows delivery column 6, while the right column prints the
        ' dtBadr row starting with its column 9.
        e.Graphics.DrawString(dtCadr.Rows(sldelivery).Item(6), ifont, Brushes.Black, xPos, yPos)
        e.Graphics.DrawString(dtBadr.Rows(shippingadr).Item(9), rfont, Brushes.Black, xPos + 175, yPos)

        yPos += txtHeight
        ' The optional line is drawn only when column 6 compares greater than an empty string.
        ' yPos advances only in that case, so the lines below close up when it is blank.
        If dtBadr.Rows(shippingadr).Item(6) > "" Then
            e.Graphics.DrawString(dtBadr.Rows(shippingadr).Item(6), rfont, Brushes.Black, xPos + 175, yPos)
            yPos += txtHeight
        End If
        e.Graphics.DrawString(dtBadr.Rows(shippingadr).Item(1), rfont, Brushes.Black, xPos + 175, yPos)
        yPos += txtHeight
        e.Graphics.DrawString(dtBadr.Rows(shippingadr).Item(2), rfont, Brushes.Black, xPos + 175, yPos)
        yPos += txtHeight
        e.Graphics.DrawString(dtBadr.Rows(shippingadr).Item(3) + "   " + dtBadr.Rows(shippingadr).Item(4), rfont, Brushes.Black, xPos + 175, yPos)
        yPos += txtHeight
        e.Graphics.DrawString(dtBadr.Rows(shippingadr).Item(5), rfont, Brushes.Black, xPos + 175, yPos)

        ' Fonts and pens are created on every PrintPage call, so they are disposed at its end.
        cfont.Dispose()
        hfont.Dispose()
        mFont.Dispose()
        rfont.Dispose()
        ifont.Dispose()
        sp.Dispose()
        sp1.Dispose()

    End Sub

    ''' <summary>
    ''' Closes without printing. The Closed handler still saves the current choices.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub txtLeft_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeft.TextChanged
        ' The old message is cleared first so that a corrected value removes it. The preview
        ' button reads these messages to decide whether to proceed.
        ErrorProvider1.SetError(txtLeft, "")
        If Not SharedFunctions.WholeNumber.valid(txtLeft.Text) Then
            ErrorProvider1.SetError(txtLeft, "Value must be a whole number")
        End If
    End Sub
    Private Sub txtRight_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRight.TextChanged
        ErrorProvider1.SetError(txtRight, "")
        If Not SharedFunctions.WholeNumber.valid(txtRight.Text) Then
            ErrorProvider1.SetError(txtRight, "Value must be a whole number")
        End If
    End Sub
    Private Sub txtTop_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTop.TextChanged
        ErrorProvider1.SetError(txtTop, "")
        If Not SharedFunctions.WholeNumber.valid(txtTop.Text) Then
            ErrorProvider1.SetError(txtTop, "Value must be a whole number")
        End If
    End Sub
    Private Sub txtBottom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBottom.TextChanged
        ErrorProvider1.SetError(txtBottom, "")
        If Not SharedFunctions.WholeNumber.valid(txtBottom.Text) Then
            ErrorProvider1.SetError(txtBottom, "Value must be a whole number")
        End If
    End Sub

    ''' <summary>
    ''' Closed runs on every way out of the dialog, so the choices are saved whether or not anything
    ''' was printed.
    ''' </summary>
    Private Sub frmTransferPrintDLG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        saveIndexes()

    End Sub
    Private Sub saveIndexes()
        '******** default printer ***********
        Try
            ' The key is opened writable, and an existing value is overwritten.
            Dim key1a As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint1", True)
            If Not key1a Is Nothing Then
                ' The printer name is stored as a string, the form Load assigns back to
                ' cmbPrinters.SelectedItem.
                key1a.SetValue("Printer", cmbPrinters.SelectedItem)
                key1a.Close()
            Else
                ' Builds the same Software\Beltevex\TrsPrint1 path the Load handler reads.
                ' CreateSubKey also opens a key that already exists.
                Dim rootKey1a As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software1a As RegistryKey = rootKey1a.CreateSubKey("Beltevex")
                Dim app1a As RegistryKey = software1a.CreateSubKey("TrsPrint1")
                app1a.SetValue("Printer", cmbPrinters.SelectedItem)
                app1a.Close()
                software1a.Close()
                rootKey1a.Close()
            End If
        Catch ex As Exception
            ' A failure here leaves the Sub, so none of the later settings are written and their
            ' earlier saved values stay as they were.
            Exit Sub
        End Try
        '******** default paper size printing ***********
        Try

            Dim key1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint2", True)
            If Not key1 Is Nothing Then
                ' The index is saved, not the paper name. It only means something against the
                ' list LoadPaperSizes builds for the printer saved above.
                key1.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                key1.Close()
            Else
                Dim rootKey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software1 As RegistryKey = rootKey1.CreateSubKey("Beltevex")
                Dim app1 As RegistryKey = software1.CreateSubKey("TrsPrint2")
                app1.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                app1.Close()
                software1.Close()
                rootKey1.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        '******** default orientation printing ***********
        Try
            ' The radio state is turned into the 1/0 code that Load tests.
            If RadioLandscape.Checked Then
                landscape = 1
            Else
                landscape = 0
            End If
            Dim key2a As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint3", True)
            If Not key2a Is Nothing Then
                key2a.SetValue("landscape", landscape)
                key2a.Close()
            Else
                Dim rootKey2a As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software2a As RegistryKey = rootKey2a.CreateSubKey("Beltevex")
                Dim app2a As RegistryKey = software2a.CreateSubKey("TrsPrint3")
                app2a.SetValue("landscape", landscape)
                app2a.Close()
                software2a.Close()
                rootKey2a.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        '******** default margin left printing ***********
        Try
            Dim key4 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint4", True)
            If Not key4 Is Nothing Then
                ' Margins are stored as the raw box text and reloaded as text, so whatever was
                ' typed comes back and TextChanged flags it again if it is invalid.
                key4.SetValue("left", txtLeft.Text)
                key4.Close()
            Else
                Dim rootKey4 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software4 As RegistryKey = rootKey4.CreateSubKey("Beltevex")
                Dim app4 As RegistryKey = software4.CreateSubKey("TrsPrint4")
                app4.SetValue("left", txtLeft.Text)
                app4.Close()
                software4.Close()
                rootKey4.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        '******** default margin right printing ***********
        Try
            Dim key5 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint5", True)
            If Not key5 Is Nothing Then
                key5.SetValue("right", txtRight.Text)
                key5.Close()
            Else
                Dim rootKey5 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software5 As RegistryKey = rootKey5.CreateSubKey("Beltevex")
                Dim app5 As RegistryKey = software5.CreateSubKey("TrsPrint5")
                app5.SetValue("right", txtRight.Text)
                app5.Close()
                software5.Close()
                rootKey5.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        '******** default margin top printing ***********
        Try
            Dim key6 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint6", True)
            If Not key6 Is Nothing Then
                key6.SetValue("top", txtTop.Text)
                key6.Close()
            Else
                Dim rootKey6 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software6 As RegistryKey = rootKey6.CreateSubKey("Beltevex")
                Dim app6 As RegistryKey = software6.CreateSubKey("TrsPrint6")
                app6.SetValue("top", txtTop.Text)
                app6.Close()
                software6.Close()
                rootKey6.Close()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        '******** default margin bottom printing ***********
        Try
            ' This is the last block, so its empty Catch has nothing further to skip.
            Dim key7 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\TrsPrint7", True)
            If Not key7 Is Nothing Then
                key7.SetValue("bottom", txtBottom.Text)
                key7.Close()
            Else
                Dim rootKey7 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim software7 As RegistryKey = rootKey7.CreateSubKey("Beltevex")
                Dim app7 As RegistryKey = software7.CreateSubKey("TrsPrint7")
                app7.SetValue("bottom", txtBottom.Text)
                app7.Close()
                software7.Close()
                rootKey7.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same setup as printing, but stops silently when any margin box shows an error,
    ''' before CInt can fail on it.
    ''' </summary>
    Private Sub cmdPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPreview.Click
        Dim rtnString As String
        Dim dlgResult As DialogResult
        Try
            If PrinterSettings.InstalledPrinters.Count <= 0 Then

                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If

            ' GetError returns an empty string when no error is set, so "> """ means a message is
            ' showing.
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
            ' This uses the same remove-then-add pattern as printing, so the shared document never
            ' holds two handlers.
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage
            ' Using disposes the preview window when it closes. lbl itself is kept for later
            ' prints.
            Using prvw As New PrintPreviewDialog
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem
            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem
            lbl.DefaultPageSettings.Landscape = RadioLandscape.Checked
            lbl.DefaultPageSettings.Margins.Left = CInt(txtLeft.Text)
            lbl.DefaultPageSettings.Margins.Right = CInt(txtRight.Text)
            lbl.DefaultPageSettings.Margins.Top = CInt(txtTop.Text)
            lbl.DefaultPageSettings.Margins.Bottom = CInt(txtBottom.Text)
            ' The new name stays on lbl, so a later print through the same document also carries
            ' it.
            lbl.DocumentName = " Label"
            prvw.Document = lbl
            ' The preview renders by raising PrintPage through LBL_PrintPage, and its result is
            ' not used.
            dlgResult = prvw.ShowDialog()
            If dlgResult = Windows.Forms.DialogResult.OK Then
            End If
            End Using

        Catch ex As Exception
            rtnString = Me.Text + " , Error  - unable to preview "
            ErrorMsgWrite.WriteMsg(rtnString, ex.Message, True)

        End Try
    End Sub
End Class
