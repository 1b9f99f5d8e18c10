' Lets the user open, email and print a purchase order that has already been saved as a PDF. The
' PDF path held in fullPath is shared state: opening and emailing both refuse to run while it is
' empty. The email button checks its inputs and then hands the addresses to eMailInvoice, which
' sends the PDF as an attachment and appends a line to a log file. Printing goes through a Windows
' Forms print dialog, and the page drawing is left to PO_PrintPage.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports pmsPrintFunctions
Imports System.Windows.Controls.Primitives

Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' An empty fullPath means no PDF has been saved yet, so the user is told and nothing is
    ''' launched.
    ''' </summary>
    Private Sub btnPDFOpen_Click(sender As Object, e As EventArgs)
        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening",
                            Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim myProcessStartInfo As ProcessStartInfo
            Dim myProcess As New Process()
            ' A ProcessStartInfo built from only a file path lets the shell open the file in
            ' whatever viewer is associated with it. Disposing the Process afterwards releases the
            ' handle without closing that viewer.
            myProcessStartInfo = New ProcessStartInfo(fullPath)
            myProcess.StartInfo = myProcessStartInfo
            myProcess.Start()
            myProcess.Dispose()
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to open PDF file ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in this order: the filename label is not the "pdf filename" placeholder or
    ''' empty, fullPath is set, the sender address is valid, the recipient address is valid, and the
    ''' mail server setting is filled in. The first check that fails shows a message and returns
    ''' before any mail is built.
    ''' </summary>
    Private Sub btneMail_Click(sender As Object, e As EventArgs)
        Try
            Dim scinvoice As Integer
            Dim sssales As Integer = semail.ssales
            scinvoice = semail.cinvoice
            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then        'if blank then return
                MessageBox.Show("PDF file name not available",
                             "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            If fullPath = "" Then                                       'invoice pdf file path required to send
                MessageBox.Show("PDF file path not available",
                             "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            ' Both row indexes come from semail, so an index outside dtBadr or dtSadr throws and
            ' is logged by the Catch below as "unable to create email data".
            If Not SharedFunctions.EMail.valid(semail.dtBadr.Rows(scinvoice).Item("eMail")) Then
                MessageBox.Show("Company email format incorrect",
                             "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            If Not SharedFunctions.EMail.valid(semail.dtSadr.Rows(sssales).Item("eMail")) Then
                MessageBox.Show("Supplier email format incorrect",
                             "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            If My.Settings.MailServer = "" Then                 'If no mail server then return with error message
                MessageBox.Show("Company Mail Server Not specified",
                            "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' The From address is taken from the company row in dtBadr, and the To address from
            ' the supplier row in dtSadr.
            eMailInvoice(semail.dtBadr.Rows(scinvoice).Item("eMail"), semail.dtSadr.Rows(sssales).Item("eMail"), "Purchase Order ", "file attachment " & lblPDFfilename.Text)
        Catch ex As Exception
            Dim mssge As String = Me.Title & " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(mssge, ex.Message, True)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Sends the message through the SMTP server named in settings, using the current Windows
    ''' credentials. The caption update and the log entry come only after Send returns, so a failed
    ''' send leaves no log line.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        Dim msg As System.Net.Mail.MailMessage = Nothing
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim attachment As System.Net.Mail.Attachment
            ' Create Mail Message
            msg = New System.Net.Mail.MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)
            ' Add attachment
            attachment = New System.Net.Mail.Attachment(fullPath) ' Add to Message.Attachments Collection
            msg.Attachments.Add(attachment)

            ' Construct a SmtpClient using App.config defined mail server
            Using client As New System.Net.Mail.SmtpClient(My.Settings.MailServer)
            client.UseDefaultCredentials = True
            client.Send(msg) ' Send the Email
            End Using

            txtCaptionText.Text = "Purchase order emailed"

            ' write data to email log in the PDF directory
            Dim oWrite As New StreamWriter(filepath & "\emailLog-PurchaseOrders.txt", True)
            oWrite.WriteLine()
            oWrite.WriteLine("{0} {1} {2} {3}", Now(), Me.lblPDFfilename.Text, MsgFrom, MsgTo)
            oWrite.Close()
        Catch e As FormatException
            Dim innerMsg As String = ""
            If e.InnerException IsNot Nothing Then innerMsg = e.InnerException.Message
            ErrorMsgWrite.WriteMsg(Me.Title & " - Unable to email", innerMsg & "  " & e.Message, True)
            Return
        Finally
            ' Disposing the MailMessage also disposes its attachments, which releases the PDF
            ' file.
            If msg IsNot Nothing Then msg.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True whether the user prints or cancels the dialog. It returns False only when an
    ''' exception is caught and logged.
    ''' </summary>
    Private Function printPO() As Boolean
        Try
            Dim ppv As PrintDialog
            Dim result As DialogResult
            Dim pd As New PrintDocument

            AddHandler pd.PrintPage, AddressOf PO_PrintPage
            ppv = New System.Windows.Forms.PrintDialog()
            pd.DocumentName = "Purchase Order"
            pd.DefaultPageSettings.Landscape = True
            ' Text in NumericPrintCopies that is not numeric makes CInt throw, and printPO then
            ' returns False.
            pd.PrinterSettings.Copies = CShort(CInt(NumericPrintCopies.Text))
            ppv.Document = pd
            result = ppv.ShowDialog()
            If result = DialogResult.OK Then
                ' These are zeroed only when the user confirms the dialog, just before Print
                ' starts raising PrintPage events for PO_PrintPage.
                lp = 0
                pc = 0
                pd.Print()
            End If
            Return True      'success
        Catch ex As Exception
            Dim mssge As String = Me.Title & " , Error  - unable to print purchase order  "
            ErrorMsgWrite.WriteMsg(mssge, ex.Message, True)
            Return False
        End Try
    End Function

End Class
