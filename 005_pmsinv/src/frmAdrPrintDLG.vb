' Lets the user pick a printer, paper size, orientation and four margins, then prints or previews
' one address label drawn from the public fields the caller sets before showing the form. On load
' the choices are read back from an AddPrint key under the current user's Software hive.
' saveIndexes writes them again on OK, after Print and when the form closes. Printers must be
' listed before paper sizes, because the paper list is rebuilt from whichever printer is selected.
' Print and preview both configure the shared lbl document, which draws the label through
' LBL_PrintPage.
#Region "Imports"

Imports Microsoft.Win32

Imports System.Drawing.Printing


#End Region

Public Class frmAdrPrintDLG

#Region "Public varables"

    ''' <summary>
    ''' LBL_PrintPage reads these address fields when a page is drawn, so the caller must fill them
    ''' before Print or Preview is pressed.
    ''' </summary>
    Public AccountName As String
    Public AccountID As Integer
    Public Line1 As String
    Public Line2 As String
    Public Line3 As String
    Public PostCode As String
    Public Country As String
    Public Contact As String

#End Region

    ''' <summary>
    ''' Both print and preview use this document, so it keeps the page settings of whichever of them
    ''' ran last.
    ''' </summary>
    Dim lbl As New PrintDocument
    Dim Printername As String

#Region "Private parameters"

    Private printDoc As PrintDocument

    ''' <summary>
    ''' Holds 1 for landscape and 0 for portrait, matching the registry value and the two radio
    ''' buttons.
    ''' </summary>
    Private landscape As Integer = 0

    Private lf As Integer

#End Region

#Region "Form load / close"

    Private Sub frmAdrPrintDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centres the form on the primary screen. For example, a 1920-pixel-wide screen and a
        ' 400-pixel form give Left = (1920 - 400) / 2 = 760.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2


        printDoc = New PrintDocument
        printDoc.DocumentName = "Address Label"

        ' check that printers are installed and if not then exit 
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Me.Text)
            ' Leaving here skips loading the lists and the saved settings, so the combos stay
            ' empty.
            Exit Sub

        End If
        ' *********************************************************
        ' if installed load the running computer printers 
        LoadPrinters()
        ' set the papers sizes 
        LoadPaperSizes()
        ' get the printer 
        Try
            ' Selecting index 0 fires cmbPrinters_SelectedIndexChanged, which rebuilds the paper
            ' list for the first printer. That printer is the fallback when no saved name matches.
            Me.cmbPrinters.SelectedIndex = 0
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                ' When no value is saved, GetValue returns 0, which is not in the list. ComboBox
                ' then keeps its current index, so the first printer stays selected.
                Me.cmbPrinters.SelectedItem = regKey.GetValue("Printer", 0)

            End If
            regKey.Close()

        Catch ex As Exception
        End Try
        ' get the paper size 
        Try
            ' This must run after the printer is chosen, because choosing a printer clears and
            ' refills cmbPaperSize.
            Me.cmbPaperSize.SelectedIndex = 0
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                Dim paperIndex As Object = regKey.GetValue("PaperSize", 0)
                regKey.Close()
                ' The saved value is a list index, not a paper name. If it is past the end of this
                ' printer's list, the assignment throws and the catch leaves index 0 selected.
                Me.cmbPaperSize.SelectedIndex = paperIndex

            End If

        Catch ex As Exception

        End Try
        ' get the landscape value 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                landscape = CInt(regKey.GetValue("landscape", 0))
            Else
                landscape = 0
            End If
            regKey.Close()

        Catch ex As Exception

        End Try

        ' Only 1 and 0 are mapped, so any other stored value leaves both radio buttons as the
        ' designer set them.
        If landscape = 1 Then
            Me.RadioLandscape.Checked = True
        ElseIf landscape = 0 Then
            Me.RadioPortrait.Checked = True

        End If
        ' get the value for left margin 
        Try
            ' PrintDocument margins are in hundredths of an inch, so the default 300 is 3 inches.
            ' Setting the text also runs the whole-number check in txtLeft_TextChanged.
            Me.txtLeft.Text = 300
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                ' saveIndexes stores the margins as strings, so the saved text is put back as it
                ' was typed.
                Me.txtLeft.Text = (regKey.GetValue("left", 300))

            Else
                Me.txtLeft.Text = 300
            End If
            regKey.Close()

        Catch ex As Exception

        End Try
        ' get the value for right margin 
        Try
            Me.txtRight.Text = 20
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                Me.txtRight.Text = (regKey.GetValue("right", 20))

            Else
                Me.txtRight.Text = 20
            End If
            regKey.Close()

        Catch ex As Exception

        End Try
        ' get the value for top margin 
        Try
            Me.txtTop.Text = 150
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                Me.txtTop.Text = (regKey.GetValue("top", 150))
            Else
                Me.txtTop.Text = 150
            End If
            regKey.Close()

        Catch ex As Exception

        End Try
        'get the value for bottom margin 
        Try

            Me.txtBottom.Text = 10
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)
            If Not regKey Is Nothing Then
                Me.txtBottom.Text = (regKey.GetValue("bottom", 10))
            Else
                Me.txtBottom.Text = 10
            End If
            regKey.Close()

        Catch ex As Exception

        End Try

    End Sub



#End Region

#Region "Load printers"

    ' ********************************************************************************
    ' Load all the running computer printers avlaible to the program.
    ' ********************************************************************************

    Private Sub LoadPrinters()

        ' BeginUpdate and EndUpdate stop the combo from repainting after each added printer.
        cmbPrinters.BeginUpdate()

        For Each sPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPrinters.Items.Add(sPrinter.ToString)
        Next
        cmbPrinters.EndUpdate()

    End Sub



#End Region

#Region "Load Paper sizes"

    ' ********************************************************************************
    ' Load all the available paper sizes for printing .
    ' ********************************************************************************

    Private Sub LoadPaperSizes()

        ' The items are PaperSize objects. DisplayMember shows each one's PaperName, while
        ' PrintAddressLabels can assign the selected object straight to the page settings.
        cmbPaperSize.DisplayMember = "PaperName"

        Dim pkSize As PaperSize
        ' The list shows the paper sizes of the printer chosen in cmbPrinters, or of the default
        ' printer while none is chosen. It is built again each time another printer is chosen.
        Dim pS As New PrinterSettings
        pS.PrinterName = cmbPrinters.SelectedItem
        pkSize = New PaperSize
        cmbPaperSize.BeginUpdate()
        ' Clearing first keeps sizes from an earlier printer out of the list.
        cmbPaperSize.Items.Clear()
        For Each pkSize In pS.PaperSizes
            cmbPaperSize.Items.Add(pkSize)
        Next
        cmbPaperSize.EndUpdate()

    End Sub

    ''' <summary>
    ''' Each change of printer rebuilds the paper list, so any earlier paper selection is lost.
    ''' </summary>
    Private Sub cmbPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinters.SelectedIndexChanged
        LoadPaperSizes()
    End Sub

#End Region

#Region "Print"


    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        PrintAddressLabels()
        saveIndexes()
        ' Setting None keeps the dialog open after printing, so further labels can be printed.
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub


    ''' <summary>
    ''' Copies the form's choices into lbl, shows the system print dialog and prints one label if
    ''' the user confirms. It returns True even when the user cancels, and False when there is no
    ''' printer or an exception is logged.
    ''' </summary>
    Private Function PrintAddressLabels() As Boolean


        Try

            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", , Me.Text)
                Return False
            End If

            ' Removing before adding leaves exactly one subscription, so repeated clicks do not
            ' draw the label more than once per page.
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage

            Dim pd As New PrintDialog()

            ' The printer name and the paper object come straight from the combos. The paper list
            ' was built for that same printer.
            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem
            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem

            If RadioLandscape.Checked = True Then
                lbl.DefaultPageSettings.Landscape = True
            Else
                lbl.DefaultPageSettings.Landscape = False
            End If

            ' Each margin string is converted implicitly to an integer. Text that is not a number
            ' throws here, and the catch below logs it.
            lbl.DefaultPageSettings.Margins.Left = txtLeft.Text
            lbl.DefaultPageSettings.Margins.Right = txtRight.Text
            lbl.DefaultPageSettings.Margins.Top = txtTop.Text
            lbl.DefaultPageSettings.Margins.Bottom = txtBottom.Text


            ' Attaching lbl lets the print dialog show and change lbl's own printer settings, so a
            ' printer picked in the dialog is the one used.
            pd.Document = lbl
            Dim result As DialogResult = pd.ShowDialog()

            If result = DialogResult.OK Then
                ' Records the printer the user finally chose in the dialog, which may differ from
                ' cmbPrinters.
                Printername = lbl.PrinterSettings.PrinterName
                lbl.Print()

            End If
            Return True
        Catch ex As Exception
            Dim strMsg As String = Me.Text + " , Error  - unable to print address labels  "
            ' The exception message goes to the shared error writer instead of reaching the user
            ' as an unhandled error.
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Draws the label on a single page, because HasMorePages is never set. Text starts at the
    ''' top-left of the margin bounds, and each drawn line moves the pen down by its font's height.
    ''' </summary>
    Private Sub LBL_PrintPage(ByVal sender As Object, _
    ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Create a font for printing
        Dim printFontB As New Font("Arial", 10, _
                System.Drawing.FontStyle.Regular)
        Dim printFontT As New Font("Arial", 10, _
                 System.Drawing.FontStyle.Regular)

        Dim printFont As New Font("Arial", 9)
        Dim printFont1 As New Font("Arial", 7)
        ' MarginBounds already subtracts the page margins. A left margin of 300 starts the text 3
        ' inches in from the page's left edge.
        Dim leftMargin As Single = e.MarginBounds.Left
        Dim topMargin As Single = e.MarginBounds.Top
        Dim LineHeight As Single = printFont.GetHeight(e.Graphics)
        Dim LineHeightT As Single = printFontB.GetHeight(e.Graphics)

        ' add the data to the prrinting object 
        If Contact > "" Then
            ' VB string comparison treats Nothing as empty, so an unset Contact skips this line
            ' without throwing.
            e.Graphics.DrawString(Contact, printFont, Brushes.Black, _
            leftMargin, topMargin)
            topMargin = topMargin + LineHeight
        End If

        ' The account name uses the second 10-point font, so the step after it is LineHeightT
        ' rather than the 9-point LineHeight.
        e.Graphics.DrawString(AccountName, printFontB, Brushes.Black, _
            leftMargin, topMargin)
        topMargin = topMargin + LineHeightT

        e.Graphics.DrawString(Line1, printFont, Brushes.Black, _
            leftMargin, topMargin)
        topMargin = topMargin + LineHeight
        ' An empty Line2 takes no vertical space. With both Contact and Line2 empty, the label has
        ' four lines: name, Line1, Line3 with postcode, and Country.
        If Line2 > "" Then
            e.Graphics.DrawString(Line2, printFont, Brushes.Black, _
            leftMargin, topMargin)
            topMargin = topMargin + LineHeight
        End If
        ' Line3 and the postcode share one line, separated by four spaces.
        e.Graphics.DrawString(Line3 + "    " + PostCode, printFont, Brushes.Black, _
            leftMargin, topMargin)
        topMargin = topMargin + LineHeight
        e.Graphics.DrawString(Country, printFont, Brushes.Black, _
            leftMargin, topMargin)

        topMargin = e.MarginBounds.Bottom

        printFontB.Dispose()
        printFontT.Dispose()
        printFont.Dispose()
        printFont1.Dispose()

    End Sub


#End Region

    ''' <summary>
    ''' Saves the settings, then setting OK closes the dialog when it is shown modally and tells the
    ''' caller it was accepted.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        saveIndexes()
        'then set the result
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


#Region "Error code"

    ''' <summary>
    ''' The error is cleared and then set again, so the error text stays non-empty exactly while the
    ''' shared whole-number check rejects the text. Preview reads that text to decide whether to go
    ''' on.
    ''' </summary>
    Private Sub txtLeft_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeft.TextChanged
        Me.ErrorProvider1.SetError(txtLeft, "")
        If Not SharedFunctions.WholeNumber.valid(txtLeft.Text) Then
            Me.ErrorProvider1.SetError(txtLeft, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtRight_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRight.TextChanged
        Me.ErrorProvider1.SetError(txtRight, "")
        If Not SharedFunctions.WholeNumber.valid(txtRight.Text) Then
            Me.ErrorProvider1.SetError(txtRight, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtTop_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTop.TextChanged
        Me.ErrorProvider1.SetError(txtTop, "")
        If Not SharedFunctions.WholeNumber.valid(txtTop.Text) Then
            Me.ErrorProvider1.SetError(txtTop, "Value must be a whole number")
        End If
    End Sub

    Private Sub txtBottom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBottom.TextChanged
        Me.ErrorProvider1.SetError(txtBottom, "")
        If Not SharedFunctions.WholeNumber.valid(txtBottom.Text) Then
            Me.ErrorProvider1.SetError(txtBottom, "Value must be a whole number")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Saving on close keeps the settings even when the form is closed without OK or Print.
    ''' </summary>
    Private Sub frmShippingPrintDLG_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        saveIndexes()

    End Sub

    ''' <summary>
    ''' Writes printer, paper index, orientation and the four margins, one block per value. Each
    ''' block writes to the existing key and leaves with Exit Try. Otherwise it creates the key
    ''' chain under Software and writes there. An exception in any block ends the whole method, so
    ''' the values after it are not saved.
    ''' </summary>
    Private Sub saveIndexes()

        'set the list item 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                ' The printer is stored by name, which the load step matches against the listed
                ' printers.
                regKey.SetValue("Printer", cmbPrinters.SelectedItem)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            ' CreateSubKey opens a key that already exists and creates one that does not, so this
            ' path works whether or not the parent keys exist.
            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("Printer", cmbPrinters.SelectedItem)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try
        ' set the paper size 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                ' Storing SelectedIndex ties the saved paper to the list order of the printer
                ' selected now.
                regKey.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("PaperSize", cmbPaperSize.SelectedIndex)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try
        ' set the landsccape value 
        Try
            ' Updates the landscape field from the radio button before writing, so the field and
            ' the registry agree.
            If Me.RadioLandscape.Checked Then
                landscape = 1
            Else : landscape = 0
            End If
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                regKey.SetValue("landscape", landscape)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("landscape", landscape)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try
        'set the left margin 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                ' Margins are written as the raw text, so whatever the box holds is what the next
                ' load restores.
                regKey.SetValue("left", Me.txtLeft.Text)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("left", Me.txtLeft.Text)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try
        ' set the right margin 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                regKey.SetValue("right", Me.txtRight.Text)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("right", Me.txtRight.Text)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try
        ' set the top margin 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                regKey.SetValue("top", Me.txtTop.Text)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("top", Me.txtTop.Text)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try
        'set the bottom margin 
        Try

            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AddPrint", True)

            If Not regKey Is Nothing Then

                regKey.SetValue("bottom", Me.txtBottom.Text)
                regKey.Close()
                Exit Try

            End If
            Dim regKey1 As RegistryKey
            Dim regKey2 As RegistryKey
            Dim regKey3 As RegistryKey

            regKey1 = Registry.CurrentUser.OpenSubKey("Software", True)
            regKey2 = regKey1.CreateSubKey("Beltevex")
            regKey3 = regKey2.CreateSubKey("AddPrint")
            regKey3.SetValue("bottom", Me.txtBottom.Text)
            regKey3.Close()
            regKey2.Close()
            regKey1.Close()
            Exit Try

        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Opens a preview of the label with the same settings as printing, using the standard preview
    ''' dialog.
    ''' </summary>
    Private Sub cmdPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintPreview.Click

        Try
            ' check that printers are installed and if not then exit 
            If PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", , Me.Text)
                Exit Sub
            End If

            ' A non-empty error on any margin box ends the preview without a message. The red
            ' error icon is the only sign to the user.
            If Me.ErrorProvider1.GetError(txtTop) > "" Then Exit Sub
            If Me.ErrorProvider1.GetError(txtLeft) > "" Then Exit Sub
            If Me.ErrorProvider1.GetError(txtRight) > "" Then Exit Sub
            If Me.ErrorProvider1.GetError(txtBottom) > "" Then Exit Sub

            ' Same single-subscription step as in printing, because both paths share lbl.
            RemoveHandler lbl.PrintPage, AddressOf LBL_PrintPage
            AddHandler lbl.PrintPage, AddressOf LBL_PrintPage

            ' The Using block disposes the preview dialog once it closes.
            Using pd As New PrintPreviewDialog

            lbl.DefaultPageSettings.PrinterSettings.PrinterName = cmbPrinters.SelectedItem
            lbl.DefaultPageSettings.PaperSize = cmbPaperSize.SelectedItem

            If RadioLandscape.Checked = True Then
                lbl.DefaultPageSettings.Landscape = True
            Else
                lbl.DefaultPageSettings.Landscape = False
            End If

            lbl.DefaultPageSettings.Margins.Left = txtLeft.Text
            lbl.DefaultPageSettings.Margins.Right = txtRight.Text
            lbl.DefaultPageSettings.Margins.Top = txtTop.Text
            lbl.DefaultPageSettings.Margins.Bottom = txtBottom.Text

            ' Renames the shared document, so a later print through lbl also carries this name.
            lbl.DocumentName = " Label"

            pd.Document = lbl
            Dim result As DialogResult = pd.ShowDialog()

            If result = DialogResult.OK Then

            End If
            End Using


        Catch ex As Exception
            Dim strMsg As String = Me.Text + " , Error  - unable to preview "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)

        End Try
    End Sub

End Class
