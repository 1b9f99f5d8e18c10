' Confirms, validates and posts a stock debit from the dtDebits table to a chosen branch, and
' produces a printed and/or PDF debit note before the post. The save handler runs its checks, gets
' a reference from the remote shipping service through pickNoteRef, and keeps it in trRef. It then
' prints through printSN and/or SaveAsPDF, sends a copy of dtDebits to the remote inventory
' service, and writes a document log entry. printSN resets the shared row cursor lp and page
' counter pc, and SN_PrintPage advances them page by page. Each page draws the company header from
' the shippingAdr row of dtcompanyLoc, the item grid and a footer.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Web.Mail
Imports Microsoft.Win32
Imports System.IO
Imports System.Math

Imports System.Windows.Forms
Imports System.Windows.Media
Imports System.Drawing.Printing
Imports System.Windows.Controls.Primitives
Imports SharedFunctions.ValidateNumber
Imports SharedFunctions.ValidateChar

Imports Siberix
Imports Siberix.Utils
Imports Siberix.PDF
Imports Siberix.PDF.Serialization


Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Asks the remote shipping service for the next transfer reference for this account and user.
    ''' On any failure it logs the error and returns an empty string, which
    ''' btnSaveDebitUpdates_Click treats as a signal to stop before anything is printed or posted.
    ''' </summary>
    Private Function pickNoteRef() As String
        Try
            Dim CustObj As rem_gen.Ishipping

            ' Activator.GetObject only builds a remoting proxy for locationURI, so an unreachable
            ' server shows up on the call below and lands in the Catch.
            CustObj = CType(Activator.GetObject(GetType(rem_gen.Ishipping), locationURI), rem_gen.Ishipping)

            Return CustObj.shippinggetRefNo(My.Settings.AccountID, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strHead As String = Me.Title & " , " & "Error  - unable to get transfer ref "
            ErrorMsgWrite.WriteMsg(strHead, ex.Message, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Marking the routed event handled keeps it from bubbling to handlers on the page's parent
    ''' elements.
    ''' </summary>
    Private Sub cmbPrintAcrobatDebit_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Stops this control's routed event from reaching ancestor handlers, as the print-destination
    ''' combo does.
    ''' </summary>
    Private Sub NumericPrintCopiesDebit_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True

    End Sub


    ''' <summary>
    ''' Runs the whole save in a fixed order: confirm, check branch, validate, check output target,
    ''' load company details, get reference, print or save the note, then post the transfer and log
    ''' the document. Any failed step exits before the remote post, so nothing is posted without a
    ''' note having been produced.
    ''' </summary>
    Private Sub btnSaveDebitUpdates_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strMessageBox = "Save debit preview"
        Dim stMessageBoxResult As String
        Dim blnBranchNameSelected As Boolean = True
        stMessageBoxResult = MsgBox(strMessageBox, MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton1, Title)
        If stMessageBoxResult = MsgBoxResult.Ok Then

            ' This check runs before the wait cursor is set and outside the Try. An exit here
            ' leaves the cursor alone and marks the combo yellow for the user.
            If cmbBranchName.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Branch name must be specified", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                cmbBranchName.Background = Brushes.Yellow
                blnBranchNameSelected = False
            End If
            If blnBranchNameSelected = False Then
                Exit Sub
            End If
            ' Each Exit Sub after this point is inside the Try, so the Finally always puts the
            ' default cursor back.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try

            '*  validated and display erros if required 

            Dim blnValidationPass As Boolean

            ' validateDebits decides pass or fail. This handler only stops on False.
            blnValidationPass = validateDebits()

            If blnValidationPass = False Then
                Exit Sub
            End If

            '*  Save the data , update stock and create a transfer note 
            If dtDebits.HasErrors Then
                System.Windows.Forms.MessageBox.Show("Errors must be cleared before preview can be saved.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' An empty debits table ends the save silently, with no message.
            If dtDebits.Rows.Count = 0 Then
                Exit Sub
            End If

            '* print statement ensure printers are available 
            If cmbPrintAcrobatDebit.SelectedIndex <> 1 AndAlso System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
                ' Return an error message 
                System.Windows.Forms.MessageBox.Show("No installed printers found", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            '*  Save a copy in PDF format if required 
            '/* location of the file is specified in backoffice 
            If cmbPrintAcrobatDebit.SelectedIndex = 1 Or cmbPrintAcrobatDebit.SelectedIndex = 2 Then
                ' The combo indexes are 0 for print only, 1 for PDF only and 2 for both. That is
                ' why the printer check above skips index 1 and this folder check covers 1 and 2.
                If My.Computer.FileSystem.DirectoryExists(filepath) = False Then
                    System.Windows.Forms.MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If


            '* show company setails
            Dim blnLoadCompanyFromserver As Boolean
            ' loadCompanyAddress fills dtcompanyLoc, which the printed page reads for its header.
            ' A False result stops the save.
            blnLoadCompanyFromserver = loadCompanyAddress()

            If blnLoadCompanyFromserver = False Then

                Exit Sub
            End If


            ' Labels are added to the phone, fax, email and contact fields only while the caption
            ' is not yet "Transfer_saved". That marker is set after a successful post, so a later
            ' press does not stack labels, for example "tel: tel: 0123". Only fields that hold
            ' text get a label.
            If txtCaptionText.Text <> "Transfer_saved" Then
                '*  add text if column data has values 'and prepare for printing 
                If dtcompanyLoc.Rows(shippingAdr)(6) > "" Then
                    dtcompanyLoc.Rows(shippingAdr)(6) = "tel: " + dtcompanyLoc.Rows(shippingAdr)(6)
                End If
                If dtcompanyLoc.Rows(shippingAdr)(8) > "" Then
                    dtcompanyLoc.Rows(shippingAdr)(8) = "fax: " + dtcompanyLoc.Rows(shippingAdr)(8)
                End If
                If dtcompanyLoc.Rows(shippingAdr)(7) > "" Then
                    dtcompanyLoc.Rows(shippingAdr)(7) = "email: " + dtcompanyLoc.Rows(shippingAdr)(7)
                End If
                If dtcompanyLoc.Rows(shippingAdr)(9) > "" Then
                    dtcompanyLoc.Rows(shippingAdr)(9) = "contact: " + dtcompanyLoc.Rows(shippingAdr)(9)
                End If
            End If

            Dim strDocReference As String = ""
            Dim strFilePath As String = ""
            Dim strDocType As String = ""
            ' The reference is fetched before printing because both the printed note and the
            ' posted transfer carry it. An empty result aborts the save here.
            trRef = pickNoteRef().ToString
            If trRef = "" Then
                Exit Sub
            End If
            '  print the note or save it 
            If cmbPrintAcrobatDebit.SelectedIndex = 0 Then
                ' print reprt 
                Dim blnPrinted As Boolean = printSN()
                If blnPrinted = False Then
                    Exit Sub
                End If
                ' For a print-only note the log records "Ref " plus the reference, the path
                ' "Printed" and the type "print". The PDF branches record the PDF file name label
                ' and the PDF folder instead.
                strDocReference = "Ref " & trRef
                strFilePath = "Printed"
                strDocType = "print"
            ElseIf cmbPrintAcrobatDebit.SelectedIndex = 1 Then
                ' print acrobat
                Dim blnPdfSaved As Boolean = SaveAsPDF()
                If blnPdfSaved = False Then
                    Exit Sub
                End If
                strDocReference = lblPDFfilename.Text
                strFilePath = filepath
                strDocType = "pdf"
            ElseIf cmbPrintAcrobatDebit.SelectedIndex = 2 Then
                '  print both 
                Dim blnPrinted As Boolean = printSN()
                If blnPrinted = False Then
                    Exit Sub
                End If
                ' In print-plus-PDF mode, printing runs first. If the PDF save then fails, the
                ' paper note already exists but the transfer is not posted.
                Dim blnPdfSaved As Boolean = SaveAsPDF()
                If blnPdfSaved = False Then
                    Exit Sub
                End If
                strDocReference = lblPDFfilename.Text
                strFilePath = filepath
                strDocType = "pdf"
            End If

            ' The post is reached only after the chosen output succeeded.
            Try

                Dim CustObj As rem_gen.IInventoryForm

                CustObj = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

                Dim dsd As rem_gen.dtDSParameters = New rem_gen.dtDSParameters

                ' A copy of the table is sent, so the server call works on its own copy rather
                ' than on the grid's table.
                dsd.GeneralPurpose = dtDebits.Copy
                dsd.strEntity = "Debit"
                dsd.intEntity = 5
                dsd.strEntity2 = trRef
                ' The target branch AccountID is read from dtBranchIndex at the same index as the
                ' combo selection. The rows of dtBranchIndex must be in the same order as the
                ' combo items.
                dsd.intEntity2 = CInt(dtBranchIndex.Rows(cmbBranchName.SelectedIndex).Item("AccountID"))

                CustObj.DeptTransfers(dsd, My.Settings.UserID, m_UserS)

                ' Set only after DeptTransfers returns. It blocks the label prefixing on later
                ' saves.
                txtCaptionText.Text = "Transfer_saved"


                Dim serverVersion As rem_gen.IBse


                serverVersion = CType(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
                ' The log write has its own Try, so a logging failure is reported on its own and
                ' does not show as a failed transfer.
                Try
                    serverVersion.documentLogInsert(strDocReference, strFilePath, "stock_dc", My.Settings.UserID, My.Computer.Name, strDocType)
                Catch ex As Exception
                    Dim strHead As String = Me.Title & " , " & "Error  - unable to save document log entry "
                    ErrorMsgWrite.WriteMsg(strHead, ex.Message, True)
                End Try

            Catch ex As Exception
                ' If the post fails, the printed or saved note already exists, and the caption
                ' stays unchanged.
                Dim strHead As String = Me.Title & " , " & "Error  - unable to save transfer details "
                ErrorMsgWrite.WriteMsg(strHead, ex.Message, True)
            End Try
            Finally
                ' Runs on every exit path inside the Try, including validation failures.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Prints the debit note in landscape, one copy, through a standard print dialog, using
    ''' SN_PrintPage to render each page. It returns False only when no printer is installed or an
    ''' exception is raised. Cancelling the dialog still returns True, so the caller goes on to post
    ''' the transfer.
    ''' </summary>
    Private Function printSN() As Boolean
        Try
            '* print statement ensure printers are available 
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
                ' Return an error message 
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
                Return False
            End If

            Dim PrintDocument1 As New System.Drawing.Printing.PrintDocument
            AddHandler PrintDocument1.PrintPage, AddressOf SN_PrintPage
            PrintDocument1.DocumentName = "Branch Stock Debit Note"
            Dim PDialog As New System.Windows.Forms.PrintDialog
            PDialog.AllowSomePages = True
            PrintDocument1.PrinterSettings.Copies = 1
            PrintDocument1.DefaultPageSettings.Landscape = True
            PDialog.Document = PrintDocument1
            '*  currently options are not set beyond number of copies in print preferences and is set in  PrintPreviews 
            Dim result As DialogResult = PDialog.ShowDialog()

            ' If the result is OK then print the document. 
            If result = DialogResult.OK Then
                ' lp is the next dtDebits row to draw and pc is the page number. Both are fields
                ' shared across PrintPage calls, so they must be zeroed before each print job, or
                ' the job would resume after the last row of an earlier print.
                lp = 0
                pc = 0
                PrintDocument1.Print()
            End If
            Return True
        Catch ex As Exception
            Dim strHead As String = Me.Title & " , " & "Error  - unable to print debit note  "
            ErrorMsgWrite.WriteMsg(strHead, ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Draws one page of the note. The page shows the account name and address, the reference and
    ''' date, the target branch, a column header, as many debit rows as fit starting at lp, then a
    ''' note and total and the footer. It sets HasMorePages while rows remain, so PrintDocument
    ''' calls it again for the next page.
    ''' </summary>
    Private Sub SN_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Dim bFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
        Dim rowHeight, leftMargin, columnPosition4 As Single
        Dim vFont As New System.Drawing.Font("Arial", 10)
        Dim addText As New System.Drawing.Font("Arial", 7)
        Dim addText2 As New System.Drawing.Font("Arial", 7)
        ' The small 7-point line height spaces the header lines. The 10-point line height spaces
        ' the title and each item row.
        rowHeight = addText.GetHeight(e.Graphics)
        Dim rows As Integer
        Dim titleLineHeight As Single = vFont.GetHeight(e.Graphics)
        Dim p, q, r, s, v, w As System.Drawing.Point
        Dim t, u As System.Drawing.Pen
        Dim rowsPerPage As Single

        leftMargin = e.MarginBounds.Left
        Dim topMargin As Single = e.MarginBounds.Top
        e.Graphics.DrawString(My.Settings.AccountName, bFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + titleLineHeight
        topMargin = topMargin + rowHeight
        e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(1), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + rowHeight
        e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(2), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + rowHeight
        e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(3) + "  " + dtcompanyLoc.Rows(shippingAdr)(4), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + rowHeight
        ' Column 5 is an optional address line and is skipped when empty. A blank spacer line
        ' follows either way.
        If dtcompanyLoc.Rows(shippingAdr)(5) > "" Then
            e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(5), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + rowHeight
        End If
        topMargin = topMargin + rowHeight
        If dtcompanyLoc.Rows(shippingAdr)(6) > "" Then
            ' Phone and fax share one line, which already carry their "tel: " and "fax: " labels
            ' from the save handler.
            e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(6) + "     " + dtcompanyLoc.Rows(shippingAdr)(8), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + rowHeight
        End If
        If dtcompanyLoc.Rows(shippingAdr)(7) > "" Then
            e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(7), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + rowHeight
        End If
        If dtcompanyLoc.Rows(shippingAdr)(9) > "" Then
            e.Graphics.DrawString(dtcompanyLoc.Rows(shippingAdr)(9), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + rowHeight
        End If

        topMargin = topMargin + rowHeight
        ' The date sits just right of the page centre, for example at (900 / 2) + 65 = 515 for a
        ' 900-unit margin width. This position is measured from zero, not from the left margin.
        columnPosition4 = (e.MarginBounds.Right - e.MarginBounds.Left) / 2
        columnPosition4 = columnPosition4 + 65
        e.Graphics.DrawString("Stock Debit Note - " & trRef.ToString, vFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
        e.Graphics.DrawString("Date:  " & Now.ToShortDateString, vFont, System.Drawing.Brushes.Black, columnPosition4, topMargin)

        topMargin = topMargin + titleLineHeight
        topMargin = topMargin + rowHeight
        p = New System.Drawing.Point(e.MarginBounds.Left, topMargin)
        q = New System.Drawing.Point(e.MarginBounds.Right, topMargin)
        t = New System.Drawing.Pen(System.Drawing.Brushes.Black, 1)
        e.Graphics.DrawLine(t, p, q)
        topMargin = topMargin + rowHeight
        e.Graphics.DrawString("Transfer To:   " + cmbBranchName.SelectedItem, vFont, System.Drawing.Brushes.Black, leftMargin, topMargin)

        topMargin = topMargin + rowHeight

        topMargin = topMargin + rowHeight
        r = New System.Drawing.Point(e.MarginBounds.Left, topMargin)
        s = New System.Drawing.Point(e.MarginBounds.Right, topMargin)
        u = New System.Drawing.Pen(System.Drawing.Brushes.Black, 2)
        e.Graphics.DrawLine(u, r, s)
        topMargin = topMargin + rowHeight

        ' Column width is the margin width split into tenths when costs are shown and ninths
        ' otherwise. For a 900 width with costs, intWidth is 90. The headers then start at offsets
        ' 0, 90, 210, 310, 350, 450, 560, 670, 750 and 800 from the left margin.
        Dim intWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
        If chkShowCosts.IsChecked = True Then
            intWidth = intWidth / 10
        Else
            intWidth = intWidth / 9
        End If


        ' The header offsets here must match the data-row offsets in the loop below step by step,
        ' or the headings and values drift apart.
        e.Graphics.DrawString("ItemNumber", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + intWidth
        e.Graphics.DrawString("Description", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth + 30)
        e.Graphics.DrawString("Description2", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth + 10)
        e.Graphics.DrawString("Qty", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + 40

        e.Graphics.DrawString("Warehouse", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth + 10)
        e.Graphics.DrawString("Location", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth + 20)
        e.Graphics.DrawString("LotReference", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth + 20)
        If chkShowCosts.IsChecked = True Then
            e.Graphics.DrawString("Unit Cost", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth - 10)
        End If
        e.Graphics.DrawString("Stock Unit", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth - 40)
        e.Graphics.DrawString("Unit Description", addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + (intWidth + 10)

        '*  track position for next row 
        topMargin = topMargin + titleLineHeight
        leftMargin = e.MarginBounds.Left


        ' The row count leaves 75 units at the bottom for the note and footer. For example, a
        ' bottom of 750, a grid start of 300 and a line height of 16 give CInt(375 / 16) = 23 rows
        ' per page.
        rowsPerPage = CInt((e.MarginBounds.Bottom - 75 - topMargin) / (titleLineHeight))
        rows = 0
        While rows < rowsPerPage

            ' lp carries over between pages, so each page continues from the first row the
            ' previous page did not draw.
            If lp = dtDebits.Rows.Count Then
                Exit While
            End If

            '*  printe basic details 
            e.Graphics.DrawString(dtDebits.Rows(lp).Item("ItemNumber"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + intWidth

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("Description"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth + 30)

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("Description2"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth + 10)

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("Qty"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + 40

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("Warehouse"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth + 10)

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("Location"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth + 20)

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("LotReference"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth + 20)

            If chkShowCosts.IsChecked = True Then
                ' Costs use the format "####.00", so 1234.5 prints as 1234.50 and 0.5 as .50.
                e.Graphics.DrawString(Format(dtDebits.Rows(lp).Item("UnitCost"), "####.00"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
                leftMargin = leftMargin + (intWidth - 10)
            End If

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("StockUnit"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth - 40)

            e.Graphics.DrawString(dtDebits.Rows(lp).Item("UnitDescription"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + (intWidth + 10)

            '*  track position for next row 
            topMargin = topMargin + titleLineHeight
            leftMargin = e.MarginBounds.Left

            rows = rows + 1
            lp = lp + 1
        End While
        '* test for more pages 
        If lp < dtDebits.Rows.Count Then
            ' With lp below the row count, PrintDocument raises PrintPage again, and the next page
            ' resumes at lp.
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If
        leftMargin = e.MarginBounds.Left
        topMargin = topMargin + rowHeight
        topMargin = topMargin + rowHeight
        v = New System.Drawing.Point(e.MarginBounds.Left, topMargin)
        w = New System.Drawing.Point(e.MarginBounds.Right, topMargin)
        ' Reuses the 2-unit pen u to close the grid with a heavy rule.
        e.Graphics.DrawLine(u, v, w)
        topMargin = topMargin + titleLineHeight

        If chkShowCosts.IsChecked Then
            ' The total comes from findValue and is shown only when costs are shown. The note and
            ' total are drawn on every page, not only the last.
            e.Graphics.DrawString("Note: " + txtNotes.Text + "   Total value: " + My.Settings.CurrencySymbol + " " + Format(findValue(), "####.00"), addText, System.Drawing.Brushes.Black, leftMargin, topMargin)
        Else
            e.Graphics.DrawString("Note: " + txtNotes.Text, addText, System.Drawing.Brushes.Black, leftMargin, topMargin)

        End If
        leftMargin = e.MarginBounds.Left
        topMargin = e.MarginBounds.Bottom - 15
        intWidth = (e.MarginBounds.Right - e.MarginBounds.Left) / 3
        '*  testing register requirement for different currency localisation
        If My.Settings.RegNo > "" Then
            ' Registration and tax numbers are printed only when set in settings. They are drawn
            ' at the bottom margin line, below the grid area.
            e.Graphics.DrawString("Registration No: " & My.Settings.RegNo, addText2, System.Drawing.Brushes.Black, leftMargin, e.MarginBounds.Bottom)
        End If
        leftMargin = leftMargin + (intWidth + 75)
        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " & My.Settings.VatNo, addText2, System.Drawing.Brushes.Black, leftMargin, e.MarginBounds.Bottom)
            leftMargin = leftMargin + intWidth
        End If
        ' pc counts pages within one print job because printSN resets it to zero first.
        pc = pc + 1
        e.Graphics.DrawString("Page: " & pc.ToString, addText, System.Drawing.Brushes.Black, e.MarginBounds.Right - 40, e.MarginBounds.Bottom)
        ' Pens and fonts are created fresh on each page call and released here before the next
        ' call.
        t.Dispose()
        u.Dispose()
        bFont.Dispose()
        vFont.Dispose()
        addText.Dispose()
        addText2.Dispose()

    End Sub

End Class
