' Lets the user pick a printer, paper size, orientation and margins, then prints or previews a
' two-line label built from the public label fields. On load, the printer and paper lists are
' filled and the previous choices are restored from a per-user registry key. On close, saveIndexes
' writes the choices back to that key. Print and preview copy the current control values onto the
' shared PrintDocument lbl, and its PrintPage handler, LBL_PrintPage, draws the text inside the
' margins. The printer must be restored before the paper size, because picking a printer rebuilds
' the paper list.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Drawing.Printing

Public Class frmStoresLocPrintDLG

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' These four values and StoreName are set by the caller before printing; LBL_PrintPage draws
    ''' StoreName, location and code on the first line and item number and description on the
    ''' second.
    ''' </summary>
    Public locLocation As String
    Public locCode As String
    Public locItemNumber As String
    Public locDescription As String

    Public StoreName As String = ""

    ''' <summary>
    ''' Print and preview both use this one document, so the page settings and the PrintPage handler
    ''' carry over from one click to the next.
    ''' </summary>
    Private lbl As New PrintDocument
    Private Printername As String


    Private printDoc As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Orientation as stored in the registry: 1 for landscape, 0 for portrait. Load and saveIndexes
    ''' both use this field.
    ''' </summary>
    Private landscape As Integer = 0

    Dim lf As Integer


    Private Sub frmStoresLocPrintDLG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Centres the form on the primary screen rather than on its owner.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        printDoc = New System.Drawing.Printing.PrintDocument
        printDoc.DocumentName = "Store Label"

        ' With no printers installed, the lists stay empty and no settings are restored.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Text)
            Exit Sub
        End If

        LoadPrinters()
        LoadPaperSizes()

        Try
            ' Selecting index 0 raises cmbPrinters_SelectedIndexChanged, which lists the paper
            ' sizes of the first printer. Restoring the saved printer name next raises it again,
            ' so the paper list matches the restored printer before the paper index below is
            ' applied.
            cmbPrinters.SelectedIndex = 0
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                cmbPrinters.SelectedItem = registrykey1.GetValue("Printer", 0)
            End If
            registrykey1.Close()
        Catch ex As Exception
        End Try



        Try
            ' Index 0 is the fallback. A saved index past the end of the list throws, the
            ' exception is ignored, and the first size stays selected.
            cmbPaperSize.SelectedIndex = 0
            Dim registrykey2 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey2 Is Nothing Then
                ' The stored value is an index into the list from LoadPaperSizes, which comes from
                ' the printer selected above. If that printer's paper list changes, the same index
                ' selects a different size.
                Dim paperIndex As Object = registrykey2.GetValue("PaperSize", 0)
                registrykey2.Close()
                cmbPaperSize.SelectedIndex = paperIndex
            End If

        Catch ex As Exception
        End Try


        ' The registry value is read into the field, so saveIndexes later overwrites the same
        ' field from the radio buttons.
        Try
            Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey3 Is Nothing Then
                landscape = registrykey3.GetValue("landscape", 0)
            Else
                landscape = 0
            End If
            registrykey3.Close()

        Catch ex As Exception
        End Try


        ' Only 0 and 1 are handled; any other stored value leaves both radio buttons as they were
        ' in the designer.
        If landscape = 1 Then
            RadioLandscape.Checked = True
        ElseIf landscape = 0 Then
            RadioPortrait.Checked = True
        End If

        Try
            ' Margins are whole numbers in hundredths of an inch, as PrintDocument uses them; a
            ' left margin of 100 starts the text one inch from the left edge. Each default is
            ' written before the registry read, so any failure during the read leaves the default
            ' in place. Setting Text also runs the TextChanged check.
            txtLeft.Text = 100
            Dim registrykey4 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey4 Is Nothing Then
                txtLeft.Text = registrykey4.GetValue("left", 100)
            End If
            registrykey4.Close()
        Catch ex As Exception
        End Try

        Try
            txtRight.Text = 30
            Dim registrykey5 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey5 Is Nothing Then
                txtRight.Text = registrykey5.GetValue("right", 30)
            Else
                txtRight.Text = 30
            End If
            registrykey5.Close()

        Catch ex As Exception
        End Try

        Try
            txtTop.Text = 30
            Dim registrykey6 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey6 Is Nothing Then
                txtTop.Text = registrykey6.GetValue("top", 30)
            Else
                txtTop.Text = 30
            End If
            registrykey6.Close()
        Catch ex As Exception
        End Try

        Try
            txtBottom.Text = 10
            Dim registrykey7 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey7 Is Nothing Then
                txtBottom.Text = registrykey7.GetValue("bottom", 10)
            Else
                txtBottom.Text = 10
            End If
            registrykey7.Close()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Draws both lines at the top-left corner of the margin bounds. The second line is moved down
    ''' by the font's height on this Graphics, so a 12-point line lands one line below the first.
    ''' HasMorePages is never set, so the output is a single page.
    ''' </summary>
    Private Sub LBL_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim font2 As New Font("Arial", 12, FontStyle.Regular)
        Dim left As Single
        Dim top As Single
        Dim lineheight As Single
        left = e.MarginBounds.Left
        top = e.MarginBounds.Top
        lineheight = font2.GetHeight(e.Graphics)
        e.Graphics.DrawString(StoreName & "  " & locLocation & "  " & locCode, _
                             font2, Brushes.Black, left, top)


        top += lineheight
        e.Graphics.DrawString(locItemNumber & "  " & locDescription, _
                             font2, Brushes.Black, left, top)
        ' The font is created on each page and disposed here, once both lines have been drawn.
        font2.Dispose()

    End Sub


    Private Sub LoadPrinters()

        cmbPrinters.BeginUpdate()
        Dim strprinter As String
        ' Printer names are added in the order InstalledPrinters returns them; BeginUpdate and
        ' EndUpdate stop the list redrawing after each Add.
        For Each strprinter In Printing.PrinterSettings.InstalledPrinters
            cmbPrinters.Items.Add(strprinter.ToString)
        Next

        cmbPrinters.EndUpdate()


    End Sub

    Private Sub LoadPaperSizes()

        ' The items are PaperSize objects with PaperName shown as their text, so the selected item
        ' can be assigned straight to DefaultPageSettings.PaperSize when printing.
        cmbPaperSize.DisplayMember = "PaperName"
        ' The paper sizes listed belong to the printer picked in cmbPrinters, or to the default
        ' printer while none is picked. They are listed again when another printer is picked.
        Dim pgs As New PrinterSettings
        pgs.PrinterName = cmbPrinters.SelectedItem
        Dim ps As New PaperSize
        cmbPaperSize.BeginUpdate()
        ' The list is cleared before it is refilled, so sizes from a previous printer do not pile
        ' up.
        cmbPaperSize.Items.Clear()
        For Each ps In pgs.PaperSizes
            cmbPaperSize.Items.Add(ps)
        Next
        cmbPaperSize.EndUpdate()



    End Sub

    ''' <summary>
    ''' Keeps the paper list in step with whichever printer is selected.
    ''' </summary>
    Private Sub cmbPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinters.SelectedIndexChanged
        LoadPaperSizes()
    End Sub


    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        PrintAddressLabels()
        ' Resetting DialogResult to None keeps the form open after printing, so the user can print
        ' again or adjust the settings.
        Me.DialogResult = System.Windows.Forms.DialogResult.None
    End Sub


    Private Function PrintAddressLabels() As Boolean
        Try
            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Text)
                Return False
            End If


            ' Removing the handler before adding it means exactly one PrintPage handler stays
            ' attached to lbl, however many times print or preview is clicked. Otherwise each
            ' handler would draw the label again on the same page. Removing a handler that is not
            ' attached has no effect.
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage

            Dim pd As New PrintDialog
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem

            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem

            lbl.DefaultPageSettings.Landscape = RadioLandscape.Checked
            ' CInt throws on text it cannot convert, such as an empty box. The Catch below then
            ' logs the error and the function returns False.
            lbl.DefaultPageSettings.Margins.Left = CInt(txtLeft.Text)
            lbl.DefaultPageSettings.Margins.Right = CInt(txtRight.Text)
            lbl.DefaultPageSettings.Margins.Top = CInt(txtTop.Text)
            lbl.DefaultPageSettings.Margins.Bottom = CInt(txtBottom.Text)




            'tell the PrintDialog the name of the document to show
            pd.Document = lbl
            ' The PrintDialog may switch to a different printer; once the user accepts it, the
            ' name it holds is kept in Printername and the label is printed.
            Dim dr As DialogResult = pd.ShowDialog()
            If (dr = System.Windows.Forms.DialogResult.OK) Then 'If the user clicked OK
                Printername = lbl.PrinterSettings.PrinterName ' My object to hold the settings

                lbl.Print()

            End If
            ' True is also returned when the user cancels the PrintDialog, since only exceptions
            ' give False.
            Return True

        Catch ex As Exception
            Dim MyErr As Exception
            Dim Msg As String
            MyErr = ex
            Msg = Me.Text + " , Error  - unable to print address labels  "
            ErrorMsgWrite.WriteMsg(Msg, MyErr.Message, True)
            Return False
        End Try


    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult closes the modal form, which raises Closed and saves the settings.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub txtLeft_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLeft.TextChanged
        ' The error text is cleared first and only set again when the value is invalid, so an
        ' empty error string means a valid number. The preview relies on this before it uses the
        ' margins.
        ErrorProvider1.SetError(txtLeft, "")
        If SharedFunctions.WholeNumber.valid(txtLeft.Text) = False Then
            ErrorProvider1.SetError(txtLeft, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtRight_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRight.TextChanged
        ErrorProvider1.SetError(txtRight, "")
        If SharedFunctions.WholeNumber.valid(txtRight.Text) = False Then
            ErrorProvider1.SetError(txtRight, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtTop_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTop.TextChanged
        ErrorProvider1.SetError(txtTop, "")
        If SharedFunctions.WholeNumber.valid(txtTop.Text) = False Then
            ErrorProvider1.SetError(txtTop, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtBottom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBottom.TextChanged
        ErrorProvider1.SetError(txtBottom, "")
        If SharedFunctions.WholeNumber.valid(txtBottom.Text) = False Then
            ErrorProvider1.SetError(txtBottom, "Value must be a whole number")
        End If
    End Sub

    ''' <summary>
    ''' Every way the form closes ends here, so the settings are saved whether OK was clicked or
    ''' not.
    ''' </summary>
    Private Sub frmShippingPrintDLG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Each setting is written in its own Try, always to the same per-user key. When the key does
    ''' not exist yet, it is created one level at a time under Software. A failure while writing any
    ''' setting returns at once, so the settings after it are not saved.
    ''' </summary>
    Private Sub saveIndexes()

        Try
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                ' The printer is stored by name, which Load then matches against the list items
                ' through SelectedItem.
                registrykey1.SetValue("Printer", cmbPrinters.SelectedItem)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("Printer", cmbPrinters.SelectedItem)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception
            Return
        End Try


        Try
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                ' The paper size is stored as a list index, not a name; the comment in Load
                ' explains what that means when the printer's list changes.
                registrykey1.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception
            Return
        End Try


        Try
            ' The radio buttons are turned back into the 0 or 1 that Load expects.
            If RadioLandscape.Checked Then
                landscape = 1
            Else
                landscape = 0
            End If

            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                registrykey1.SetValue("landscape", landscape)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("landscape", landscape)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception
            Return
        End Try

        Try
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                ' Margins are stored as the text in the boxes, which Load writes back into Text
                ' without conversion.
                registrykey1.SetValue("left", txtLeft.Text)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("left", txtLeft.Text)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception
            Return
        End Try

        Try
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                registrykey1.SetValue("right", txtRight.Text)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("right", txtRight.Text)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception
            Return
        End Try

        Try
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                registrykey1.SetValue("top", txtTop.Text)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("top", txtTop.Text)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception
            Return
        End Try


        ' The last write has no Return in its Catch, because nothing comes after it.
        Try
            Dim registrykey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\StorePrint1", True)
            If Not registrykey1 Is Nothing Then
                registrykey1.SetValue("bottom", txtBottom.Text)
                registrykey1.Close()
            Else
                Dim registrykey3 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim registrykey4 As RegistryKey = registrykey3.CreateSubKey("Beltevex")
                Dim registrykey5 As RegistryKey = registrykey4.CreateSubKey("StorePrint1")
                registrykey5.SetValue("bottom", txtBottom.Text)
                registrykey5.Close()
                registrykey4.Close()
                registrykey3.Close()
            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub cmdPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPreview.Click
        Try
            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Text)
                Exit Sub
            End If
            ' Any non-empty error text compares greater than "", so the preview is silently
            ' skipped while any margin box holds a value that is not a whole number.
            If ErrorProvider1.GetError(txtTop) > "" Then Exit Sub
            If ErrorProvider1.GetError(txtLeft) > "" Then Exit Sub
            If ErrorProvider1.GetError(txtRight) > "" Then Exit Sub
            If ErrorProvider1.GetError(txtBottom) > "" Then Exit Sub
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage

            ' Using disposes the preview window after it closes, while lbl keeps the settings
            ' applied to it below.
            Using pdv As New PrintPreviewDialog
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem

            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem
            lbl.DefaultPageSettings.Landscape = RadioLandscape.Checked
            lbl.DefaultPageSettings.Margins.Left = CInt(txtLeft.Text)
            lbl.DefaultPageSettings.Margins.Right = CInt(txtRight.Text)
            lbl.DefaultPageSettings.Margins.Top = CInt(txtTop.Text)
            lbl.DefaultPageSettings.Margins.Bottom = CInt(txtBottom.Text)
            lbl.DocumentName = " Label"
            'tell the PrintDialog the name of the document to show
            pdv.Document = lbl
            Dim dr As DialogResult = pdv.ShowDialog()
            If (dr = System.Windows.Forms.DialogResult.OK) Then 'If the user clicked OK

            End If
            End Using


        Catch ex As Exception
            Dim MyErr As Exception
            Dim Msg As String
            MyErr = ex
            Msg = Me.Text + " , Error  - unable to preview "
            ErrorMsgWrite.WriteMsg(Msg, MyErr.Message, True)
        End Try


    End Sub



End Class
