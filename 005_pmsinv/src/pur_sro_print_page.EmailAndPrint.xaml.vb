' Opens, emails and prints a purchase order that has already been saved as a PDF, working from the
' class fields fullPath (the PDF's full path) and lblPDFfilename (its display name). Opening and
' emailing both stop with a message box if fullPath is empty, so the PDF must be saved before
' either action can work. Emailing takes the sender and recipient addresses from the semail
' address tables and appends each sent message to a log file in filepath. Printing is separate
' from the PDF and draws pages through the PO_PrintPage handler.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Media.Animation
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Windows.Forms


Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page


    Private Sub btnPDFOpen_Click(sender As Object, e As EventArgs)
        ' Open PDF file

        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim myProcess As New Process()
            ' Passing only a file path lets the operating system start whichever program is
            ' registered for that file type.
            Dim myProcessStartInfo As New ProcessStartInfo(fullPath)
            myProcess.StartInfo = myProcessStartInfo
            myProcess.Start()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to open PDF file ", ex.Message, True)
        End Try

    End Sub

    Private Sub btneMail_Click(sender As Object, e As EventArgs)
        ' create and send email

        Try
            ' ssales and cinvoice are row indexes: cinvoice picks the company row in dtBadr that
            ' supplies the sender address, and ssales picks the supplier row in dtSadr that
            ' supplies the recipient address.
            Dim ssales As Integer = semail.ssales
            Dim cinvoice As Integer = semail.cinvoice

            ' if pdf file not available exit
            If lblPDFfilename.Text = "pdf filename" Or
                lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' if pdf full file path not available exit
            If fullPath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            'check email address format
            If Not SharedFunctions.EMail.valid(semail.dtBadr.Rows(cinvoice).Item("eMail")) Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not SharedFunctions.EMail.valid(semail.dtSadr.Rows(ssales).Item("eMail")) Then
                MessageBox.Show("Supplier email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The mail server setting is checked only after both addresses pass, so address errors
            ' are reported first.
            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The body names the attachment using the label text, and the attached file itself
            ' comes from fullPath.
            eMailInvoice(semail.dtBadr.Rows(cinvoice).Item("eMail"), semail.dtSadr.Rows(ssales).Item("eMail"), "Purchase Order ", "file attachment " & lblPDFfilename.Text)

        Catch ex As Exception
            Dim s As String = Me.Title & " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Attaches the file at fullPath, sends through the MailServer host with the current Windows
    ''' credentials, then appends a log line. Only FormatException is caught here; any other error
    ''' reaches the catch in btneMail_Click.
    ''' </summary>
    Private Sub eMailInvoice(MsgFrom As String, MsgTo As String, MsgSubject As String, MsgBody As String)
        ' send email 
        Dim MailMsg As MailMessage = Nothing
        Dim MailAttach As Attachment

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            MailMsg = New MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)
            MailAttach = New Attachment(fullPath)
            MailMsg.Attachments.Add(MailAttach)

            Using sClient As New SmtpClient(My.Settings.MailServer)
            sClient.UseDefaultCredentials = True
            sClient.Send(MailMsg)
            End Using

            txtCaptionText.Text = "Purchase order emailed"

            ' mail log
            Dim MyFile As New System.IO.StreamWriter(filepath & "\emailLog-PurchaseOrders.txt", True)
            MyFile.WriteLine()
            MyFile.WriteLine("{0} {1} {2} {3}", Now, lblPDFfilename.Text, MsgFrom, MsgTo)
            MyFile.Close()

        Catch exp As System.FormatException
            Dim innerMsg As String = ""
            If exp.InnerException IsNot Nothing Then
                innerMsg = exp.InnerException.Message
            End If
            ErrorMsgWrite.WriteMsg(Me.Title & " - Unable to email", innerMsg & "  " & exp.Message, True)
        Finally
            ' Disposing the message also disposes its attachments, which releases the PDF file.
            If MailMsg IsNot Nothing Then MailMsg.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Returns True both after printing and after the dialog is cancelled, and returns False only
    ''' when an exception is caught.
    ''' </summary>
    Private Function printPO() As Boolean
        ' print purchase order
        Try
            ' initialise and create printDocument   eventhandler
            Dim printDoc As New PrintDocument
            AddHandler printDoc.PrintPage, AddressOf PO_PrintPage

            ' show print dialog  
            Dim printDia As New PrintDialog
            Dim printResult As DialogResult

            printDoc.DocumentName = "Purchase Order"
            printDoc.DefaultPageSettings.Landscape = True
            ' CInt throws if the copies text is not numeric, and the catch below turns that into a
            ' logged error and a False result.
            printDoc.PrinterSettings.Copies = CInt(NumericPrintCopies.Text)

            printDia.Document = printDoc

            printResult = printDia.ShowDialog()


            If printResult = DialogResult.OK Then
                ' setup page parameters
                lp = 0
                pc = 0
                ' print document
                printDoc.Print()

            End If

            Return True

        Catch ex As Exception
            Dim s As String = Title & " , Error  - unable to print purchase order  "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
            Return False
        End Try

    End Function


End Class
