' Handles the sales-invoice page's output actions: opening the saved invoice PDF, emailing it to
' the customer, and saving page settings to the current user's registry. Both PDF actions depend
' on fullPath being set beforehand; an empty value means the invoice has not been saved as PDF.
' The email button checks the PDF name and path, both email addresses and the mail server setting.
' It then passes the addresses to eMailInvoice, which attaches the file at fullPath, sends it
' through SMTP and appends a line to a log in filePath. When the page unloads, saveIndexes stores
' the folder path, the notes text and the decimals choice under a subkey named after the page.
Imports System.IO
Imports System.Net.Mail
Imports System.Windows.Forms
Imports SharedFunctions

Partial Public Class acc_sales_invoices_page
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Clears the invoice total boxes and puts the labels back to caption-only text, so no figures
    ''' from a previous invoice remain on screen.
    ''' </summary>
    Private Sub clearfields()
        'subroutine sets textboxes to blank
        txtTotalInvoiceValue.Text = ""
        txtShipmentCharges.Text = ""
        txtTotalDiscount.Text = ""
        txtOutstanding.Text = ""
        txtNet.Text = ""
        lblTaxStatus.Text = "Tax Status:"
        lblShipMethod.Text = "ShipMethod: "
        lblTax.Text = "Tax:"
        lblTax.ToolTip = "Total Tax "
        lblAddress.Text = "Address: "
    End Sub

    Private Sub btnPDFOpen_Click(sender As Object, e As EventArgs)

        ' An empty fullPath means no PDF has been saved yet, so there is nothing to open.
        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Starting the PDF path itself opens it in whatever program Windows associates with
            ' the file; any failure is reported by the Catch.
            Dim processRecord As New  _
        ProcessStartInfo(fullPath)

            Dim procRecord As New Process
            procRecord.StartInfo = processRecord
            procRecord.Start()
            ' Disposing the Process object only releases its handle; the viewer program that was
            ' started keeps running.
            procRecord.Dispose()

        Catch ex As Exception
            ' Restores the normal cursor before the error is reported.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Dim message As String = Title & " , Error  - unable to open file "
            ErrorMsgWrite.WriteMsg(message, ex.Message, True)
        End Try
    End Sub

    Private Sub btneMail_Click(sender As Object, e As EventArgs)
        ' subroutine sends email from user to Customer

        'check printed docuemnt file exists sent as file attachement and 

        Try

            ' cmpDetail and cusDetail are row indexes into the company and customer address tables
            ' held by semail; both addresses come from the "eMail" column of those rows.
            Dim cmpDetail As Integer = semail.cmpAcc
            Dim cusDetail As Integer = semail.slAcc

            ' "pdf filename" is the label's placeholder text, so it counts as no file, just as an
            ' empty label does.
            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End If
            If fullPath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End If
            ' The checks run in order and the first failure shows a message and stops, so nothing
            ' is sent unless every check passes.
            If EMail.valid(semail.dtBadr.Rows(cmpDetail)("eMail")) = False Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End If
            If EMail.valid(semail.dtCadr.Rows(cusDetail)("eMail")) = False Then
                MessageBox.Show("Customer email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End If
            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End If

            ' The subject is fixed and the body only names the file; the attachment itself is read
            ' from fullPath inside eMailInvoice.
            eMailInvoice(semail.dtBadr.Rows(cmpDetail)("eMail"), semail.dtCadr.Rows(cusDetail)("eMail"), "Sales Invoice ", "file attachment " & lblPDFfilename.Text)
        Catch ex As Exception
            Dim message As String = Title & " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(message, ex.Message, True)
        End Try
    End Sub

    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        ' sends email to MsgTo at MsgFrom, email also includes filename as file  - uses the configured smtp server

        Dim email As MailMessage = Nothing
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            email = New MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)

            ' The attachment reads from fullPath, so a PDF moved or deleted after saving fails
            ' here, before any mail is sent.
            Dim attachFile As New Attachment(fullPath)
            email.Attachments.Add(attachFile)
            Using mailer As New SmtpClient(My.Settings.MailServer)

                ' Sends as the logged-on Windows user instead of using a stored user name and
                ' password.
                mailer.UseDefaultCredentials = True
                mailer.Send(email)
            End Using

            txtCaptionText.Text = "Invoice emailed"
            ' Opened in append mode, so earlier entries are kept; each send adds a blank line,
            ' then the timestamp, PDF name, sender and recipient separated by spaces.
            Dim logFile As New StreamWriter(filePath & "\emailLog-SalesInvoices.txt", True)
            logFile.WriteLine()
            logFile.WriteLine("{0} {1} {2} {3}", Now(), lblPDFfilename.Text, MsgFrom, MsgTo)
            logFile.Close()

        Catch ex As FormatException
            ' A malformed address makes MailMessage throw FormatException; the inner exception's
            ' message, when there is one, is put before the outer message.
            ErrorMsgWrite.WriteMsg(Title & " - Unable to email", If(ex.InnerException IsNot Nothing, ex.InnerException.Message, "") & "  " & ex.Message, True)

        Finally
            ' Disposing the message also releases the attachment's hold on the PDF.
            If email IsNot Nothing Then email.Dispose()
        End Try

    End Sub

    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Marks Backspace as handled wherever this handler is attached, so the key has no further
        ' effect there, including the back navigation that WPF navigation hosts bind to it.
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

    Private Sub Page_UnLoaded(sender As Object, e As EventArgs)
        ' Saving on unload means the values are stored when the user leaves the page and are
        ' available on the next visit.
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Three independent blocks each write one value under the current user's Software key, in the
    ''' application subkey and then a subkey named after the page; a failure in one block is
    ''' swallowed and the next still runs.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim pmysubkey As Microsoft.Win32.RegistryKey
            ' Opened writable; if the subkey does not exist yet the result is Nothing, which
            ' selects the create branch.
            pmysubkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If pmysubkey IsNot Nothing Then
                pmysubkey.SetValue("filepath", filePath)
                pmysubkey.Close()
            Else
                ' object doesn't exist, create keys
                Dim regHKCU As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                ' CreateSubKey opens a key that already exists, so this branch works whether only
                ' the page subkey or the whole path is missing.
                Dim schkey As Microsoft.Win32.RegistryKey = regHKCU.CreateSubKey("Beltevex")
                Dim pmysubkey1 As Microsoft.Win32.RegistryKey = schkey.CreateSubKey(Name)
                pmysubkey1.SetValue("filepath", filePath)
                pmysubkey1.Close()
                schkey.Close()
                regHKCU.Close()
            End If

        Catch ex As Exception
        End Try

        Try
            Dim pmysubkey As Microsoft.Win32.RegistryKey
            pmysubkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If pmysubkey IsNot Nothing Then
                ' The notes box content is stored as a single string value.
                pmysubkey.SetValue("Notes", txtNotes.Text)
                pmysubkey.Close()
            Else
                ' object doesn't exist, create keys
                Dim regHKCU As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim schkey As Microsoft.Win32.RegistryKey = regHKCU.CreateSubKey("Beltevex")
                Dim pmysubkey1 As Microsoft.Win32.RegistryKey = schkey.CreateSubKey(Name)
                pmysubkey1.SetValue("Notes", txtNotes.Text)
                pmysubkey1.Close()
                schkey.Close()
                regHKCU.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim pmysubkey As Microsoft.Win32.RegistryKey
            pmysubkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If pmysubkey IsNot Nothing Then
                ' Stores the selected index as a string, for example "2" for the third entry,
                ' rather than the displayed text; with nothing selected it stores "-1".
                pmysubkey.SetValue("decimals", cmbDecimals.SelectedIndex.ToString)
                pmysubkey.Close()
            Else
                ' object doesn't exist, create keys
                Dim regHKCU As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim schkey As Microsoft.Win32.RegistryKey = regHKCU.CreateSubKey("Beltevex")
                Dim pmysubkey1 As Microsoft.Win32.RegistryKey = schkey.CreateSubKey(Name)
                pmysubkey1.SetValue("decimals", cmbDecimals.SelectedIndex.ToString)
                pmysubkey1.Close()
                schkey.Close()
                regHKCU.Close()
            End If
        Catch ex As Exception
        End Try

    End Sub
End Class
