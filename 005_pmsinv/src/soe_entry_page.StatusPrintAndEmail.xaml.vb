' Prints a paged sales-order status report from the acknowledged-orders grid, and handles the PDF
' folder, PDF opening and emailing buttons on the same page. The print handler runs once per page
' and keeps its place in two page-level fields: lp, the next grid row to print, and pc, the page
' number. Both are only incremented here, so they must be reset before each print job starts.
' addressData reloads the company addresses into dtBadr and sets adrFr (sender row) and adrTo
' (customer address index). The PDF button needs addressData to succeed before it calls
' OrderStatusPDF, and the email button later reads the same adrFr, adrTo and fullPath.
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Windows.Markup
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports SharedFunctions


Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page


#Region "Pdf class"


#End Region

    ''' <summary>
    ''' Draws one page: a title block, a rule, column headings, then up to linesPerPage grid rows
    ''' starting at lp. It sets HasMorePages so that the print engine calls it again for the
    ''' remaining rows.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim font12cn As Font
        Dim i, j As Integer
        Dim fontHead As Font
        Dim k, m As Integer
        Dim line, lineHt, linesPerPage As Single
        Dim stringFormat As StringFormat
        Dim printFont As Font
        Dim left As Single
        Dim hLine1, hLine2 As Point
        Dim Top As Single
        Dim CustomerRect, WorkOrderIDRect, ItemNumberRect,
            DescriptionRect, OrderQtyRect, DateRequiredRect,
            StatusRect, AckDateRect As RectangleF

        Try

            m = cmbAccountIDs.SelectedIndex
            ' With no customer selected, unless all customers are listed, the handler leaves
            ' before setting HasMorePages, which stays False, so the job ends after this page.
            If m < 0 AndAlso Not chkAllCust.IsChecked Then Exit Sub

            fontHead = New Font("Times New Roman", 14, FontStyle.Bold)
            printFont = New Font("Arial", 10)
            font12cn = New Font("Arial", 7)
            left = e.MarginBounds.Left
            Top = e.MarginBounds.Top
            ' line is the height of the 7-point font and lineHt the height of the 10-point font.
            ' Each data row advances by two lines, which leaves a blank gap between rows.
            line = font12cn.GetHeight(e.Graphics)
            lineHt = printFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fontHead, Brushes.Black, left, Top)
            Top += lineHt
            Top += line
            e.Graphics.DrawString("Sales Orders Status ", printFont, Brushes.Black, left, Top)

            Top += lineHt
            Top += line

            If Me.chkAllCust.IsChecked = False Then
                e.Graphics.DrawString("Customer: " + dtIndex.Rows(m).Item("AccountName"), font12cn, Brushes.Black, left, Top)
            Else
                e.Graphics.DrawString("All Customers ", font12cn, Brushes.Black, left, Top)
            End If
            Top += lineHt
            e.Graphics.DrawString("Date: " & Now.ToLongDateString(),
                printFont, Brushes.Black, left, Top)
            Top += lineHt
            hLine1 = New Point(e.MarginBounds.Left, Top)
            hLine2 = New Point(e.MarginBounds.Right, Top)
            e.Graphics.DrawLine(Pens.Black, hLine1, hLine2)
            Top += line
            j = e.MarginBounds.Right - e.MarginBounds.Left

            ' j is one eighth of the printable width and is the base column width. For example, a
            ' width of 650 gives j = CInt(81.25) = 81, so the widths are Customer 71, WorkOrderID
            ' 61, ItemNumber 91, Description 141, Qty 50, Required 110, Status 51 and Acknowledged
            ' 81, with Notes after that. The heading offsets below must stay equal to the
            ' rectangle widths in the row loop, or the headings will not line up with their cells.
            j = CInt(j / 8)
            ' The Customer column appears only when all customers are listed; otherwise
            ' WorkOrderID starts at the left margin.
            If Me.chkAllCust.IsChecked Then
                e.Graphics.DrawString("Customer", font12cn, Brushes.Black, left, Top)
                left += j - 10
            End If
            e.Graphics.DrawString("WorkOrderID", font12cn, Brushes.Black, left, Top)
            left += j - 20
            e.Graphics.DrawString("ItemNumber", font12cn, Brushes.Black, left, Top)
            left += j + 10
            e.Graphics.DrawString("Description", font12cn, Brushes.Black, left, Top)
            left += j + 60
            e.Graphics.DrawString("Qty", font12cn, Brushes.Black, left, Top)
            left += 50
            e.Graphics.DrawString("Required", font12cn, Brushes.Black, left, Top)
            left += 110
            e.Graphics.DrawString("Status", font12cn, Brushes.Black, left, Top)
            left += j - 30
            e.Graphics.DrawString("Acknowledged", font12cn, Brushes.Black, left, Top)
            left += j
            e.Graphics.DrawString("Notes", font12cn, Brushes.Black, left, Top)
            left += j

            Top += lineHt
            left = e.MarginBounds.Left
            ' The number of rows that fit is the space from Top down to 25 units above the bottom
            ' margin, divided by the row pitch of two lines. For example, 700 / 22 = 31.8, which
            ' rounds to 32 rows. CInt rounds to the nearest whole number, so the last row can
            ' reach slightly into that reserve.
            linesPerPage = CInt((e.MarginBounds.Bottom - 25 - Top) / (line + line))
            stringFormat = New StringFormat()
            ' Text longer than its cell rectangle is cut off with an ellipsis instead of spilling
            ' into the next column.
            stringFormat.Trimming = StringTrimming.EllipsisCharacter
            i = 0
            While i < linesPerPage
                ' lp persists between calls, so each new page continues where the previous one
                ' stopped, and the loop ends early once every grid row has been printed.
                If lp = dgvAcknowledgedOrders.Rows.Count Then
                    Exit While
                End If

                ' Cells are matched by column name, not by position, so the grid's column order
                ' decides the print order. Columns with other names are skipped and take up no
                ' space. A Customer column is also skipped when a single customer is shown,
                ' because no later branch matches it.
                For k = 0 To dgvAcknowledgedOrders.Columns.Count - 1 Step 1

                    If Me.chkAllCust.IsChecked And dgvAcknowledgedOrders.Columns(k).Name.ToString = "Customer" Then

                        CustomerRect = New RectangleF(left, Top, j - 10, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value,
                            font12cn, Brushes.Black, CustomerRect, stringFormat)
                        left += CustomerRect.Width

                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "WorkOrderID" Then


                        WorkOrderIDRect = New RectangleF(left, Top, j - 20, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value,
                            font12cn, Brushes.Black, WorkOrderIDRect, stringFormat)
                        left += WorkOrderIDRect.Width

                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "ItemNumber" Then


                        ItemNumberRect = New RectangleF(left, Top, j + 10, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value,
                            font12cn, Brushes.Black, ItemNumberRect, stringFormat)
                        left += ItemNumberRect.Width

                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "Description" Then

                        DescriptionRect = New RectangleF(left, Top, j + 60, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value,
                            font12cn, Brushes.Black, DescriptionRect, stringFormat)
                        left += DescriptionRect.Width


                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "OrderQty" Then
                        OrderQtyRect = New RectangleF(left, Top, 50, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value.ToString,
                            font12cn, Brushes.Black, OrderQtyRect, stringFormat)
                        left += 50

                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "DateRequired" Then
                        DateRequiredRect = New RectangleF(left, Top, 110, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value.ToString,
                            font12cn, Brushes.Black, DateRequiredRect, stringFormat)
                        left += 110

                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "Status" Then


                        StatusRect = New RectangleF(left, Top, j - 30, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value.ToString,
                            font12cn, Brushes.Black, StatusRect, stringFormat)
                        left += StatusRect.Width


                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "AckDate" Then
                        AckDateRect = New RectangleF(left, Top, j, line)
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value.ToString,
                            font12cn, Brushes.Black, AckDateRect, stringFormat)
                        left += AckDateRect.Width

                    ElseIf dgvAcknowledgedOrders.Columns(k).Name.ToString = "Notes" Then

                        ' Notes is drawn at a point rather than in a rectangle, so it is neither
                        ' trimmed nor clipped and takes whatever room is left on the line.
                        e.Graphics.DrawString(dgvAcknowledgedOrders.Rows(lp).Cells(k).Value.ToString,
                            font12cn, Brushes.Black, left, Top)

                    End If
                Next
                Top += line
                Top += line
                left = e.MarginBounds.Left
                i += 1
                lp += 1
            End While

            ' Returning with HasMorePages True makes the print engine raise PrintPage again for
            ' another page; False ends the job.
            If lp < dgvAcknowledgedOrders.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin, and the page number and
            ' footer text are drawn at the margin itself, inside the bottom margin area.
            hLine1 = New Point(e.MarginBounds.Left, (e.MarginBounds.Bottom - 15))
            hLine2 = New Point(e.MarginBounds.Right, (e.MarginBounds.Bottom - 15))
            e.Graphics.DrawLine(Pens.Black, hLine1, hLine2)

            pc += 1

            e.Graphics.DrawString("Page: " & pc.ToString, font12cn, Brushes.Black,
                 e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            ' In single-customer mode, m still indexes the selected customer's row in dtIndex,
            ' which is the same row used for the heading.
            If Me.chkAllCust.IsChecked = False Then
                e.Graphics.DrawString(dtIndex.Rows(m).Item("AccountID").ToString + "    Date Printed: " + Now +
                              "  Printed by: " + My.Settings.UserName, font12cn, Brushes.Black,
                                      e.MarginBounds.Left, (e.MarginBounds.Bottom))
            Else
                e.Graphics.DrawString("Date Printed: " + Now +
                              "  Printed by: " + My.Settings.UserName, font12cn, Brushes.Black,
                                      e.MarginBounds.Left, (e.MarginBounds.Bottom))
            End If
            stringFormat.Dispose()
            fontHead.Dispose()
            printFont.Dispose()
            font12cn.Dispose()

        Catch ex As Exception
            ' On any exception the error is logged. HasMorePages may not have been set yet, and
            ' then the job ends after this page.
            Dim strS = Me.Title + " , Error  - unable to print order status  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)

        End Try


    End Sub
    ''' <summary>
    ''' Opens the folder picker at the current filePath when that folder exists. Choosing OK stores
    ''' the new path and shows it in the label and tooltip. Any error is swallowed silently.
    ''' </summary>
    Private Sub btnFilePath_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim FBrowserDlg As New FolderBrowserDialog
        Try
            If My.Computer.FileSystem.DirectoryExists(filePath) Then FBrowserDlg.SelectedPath = filePath
            If FBrowserDlg.ShowDialog = DialogResult.OK Then
                filePath = FBrowserDlg.SelectedPath
                Me.lblpdfFilepath.Text = "filepath: " & filePath
                Me.btnFilePath.ToolTip = "filepath: " & filePath
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' An empty fullPath means no PDF has been recorded yet. Otherwise a process is started with
    ''' the PDF path as its file name. The Using block disposes the Process object, not the program
    ''' it started.
    ''' </summary>
    Private Sub btnPDFOpenOrderStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If fullPath = "" Then
            Dim strErrMsg As String
            strErrMsg = "Save as PDF file before opening"
            MessageBox.Show(strErrMsg, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Using proc As New Process
            Dim info As New ProcessStartInfo(fullPath)
            proc.StartInfo = info
            proc.Start()
            End Using
        Catch ex As Exception
            Dim strS = Me.Title + " , Error  - unable to open PDF file "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Does nothing when the grid is empty. The PDF is built only after addressData has loaded the
    ''' sender address and set adrFr and adrTo.
    ''' </summary>
    Private Sub btnPDFOrderStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvAcknowledgedOrders.Rows.Count = 0 Then
            Exit Sub
        End If
        If Not addressData() Then Exit Sub
        OrderStatusPDF()
    End Sub
    ''' <summary>
    ''' Runs the checks in order and stops at the first one that fails. The label's default text
    ''' "pdf filename" counts as no file, and then both sender and recipient must pass EMail.valid
    ''' before anything is sent.
    ''' </summary>
    Private Sub btneMail_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            If Me.lblPDFfilename.Text = "pdf filename" Or
               Me.lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If



            If fullPath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If Not EMail.valid(dtBadr.Rows(adrFr)("eMail")) Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If
            ' addressData sets adrTo to -1 in all-customers mode, so emailing is refused after an
            ' all-customers PDF.
            If adrTo < 0 Then
                MessageBox.Show("Customer address not defined", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' adrTo is a combo box index used directly as a row index into dtLocations, so this
            ' lookup depends on cmbAddressType listing its items in dtLocations row order.
            If Not EMail.valid(dtLocations.Rows(adrTo)("eMail")) Then
                MessageBox.Show("Customer email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            eMailInvoice(dtBadr.Rows(adrFr)("eMail"), dtLocations.Rows(adrTo)("eMail"),
                  "Sales Order Status ", "file attachment " & Me.lblPDFfilename.Text)
        Catch ex As Exception
            Dim strS = Me.Title + " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try


    End Sub
    ''' <summary>
    ''' Builds a message with the PDF at fullPath attached and sends it through the configured SMTP
    ''' server using the current Windows user's default credentials. The status label changes only
    ''' after a successful send. Only FormatException is handled here; other exceptions go to the
    ''' caller's handler. The Finally block disposes the message, which also releases the
    ''' attachment's file stream.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        Dim msg As System.Net.Mail.MailMessage = Nothing
        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            msg = New System.Net.Mail.MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)
            Dim attach As System.Net.Mail.Attachment
            attach = New System.Net.Mail.Attachment(fullPath)
            msg.Attachments.Add(attach)


            Using client As New System.Net.Mail.SmtpClient(My.Settings.MailServer)
            client.UseDefaultCredentials = True
            client.Send(msg)
            End Using
            Me.lblStatus.Text = "Document emailed"

        Catch ex As System.FormatException
            ErrorMsgWrite.WriteMsg(Me.Title + " - Unable to email", If(ex.InnerException IsNot Nothing, ex.InnerException.Message, "") + "  " + ex.Message, True)
        Finally
            If msg IsNot Nothing Then msg.Dispose()
        End Try


    End Sub
    ''' <summary>
    ''' Returns True only when an address type is chosen (or all customers are listed), the PDF
    ''' folder exists, and the company has a "Sales" address. It also sets adrFr and adrTo for later
    ''' PDF and email steps.
    ''' </summary>
    Private Function addressData() As Boolean
        If Me.cmbAddressType.SelectedIndex < 0 AndAlso Not chkAllCust.IsChecked Then
            MsgBox("Select customer address type", MsgBoxStyle.Information, Title)
            Return False
        End If

        If Not My.Computer.FileSystem.DirectoryExists(filePath) Then
            Dim strErrMsg As String
            strErrMsg = "The file path where PDF documents are saved must be specified."
            MessageBox.Show(strErrMsg, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Exit Function returns the Boolean default, False, so the caller stops just as it
            ' does for the other failures.
            Exit Function
        End If

        Dim adrab As New Addresses

        dtBadr.Clear()
        ' The company addresses are reloaded on every call, and Copy gives the page its own table.
        ' The label prefixes added below therefore start from fresh data each time and never stack
        ' up, for example into "tel: tel: ".
        dtBadr = adrab.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy


        Dim dvW As New DataView(dtBadr)
        dvW.Sort = "AddressType"
        ' The view is sorted on AddressType so that Find can locate "Sales". Find returns a
        ' position in the sorted view, not in the table, which is why the next line maps it back
        ' to a dtBadr row index.
        adrFr = dvW.Find("Sales")
        If adrFr = -1 Then
            MessageBox.Show("Company sales address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        adrFr = dtBadr.Rows.IndexOf(dvW(adrFr).Row)
        If Me.chkAllCust.IsChecked = False Then
            ' The selected address type's index becomes the customer address row; in all-customers
            ' mode adrTo is -1.
            adrTo = Me.cmbAddressType.SelectedIndex
            If adrTo = -1 Then
                MessageBox.Show("Customer address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Else
            adrTo = -1
        End If

        ' Non-empty fields in columns 6, 8, 7 and 9 of the sender row get a label prefix such as
        ' "tel: " for the printed document. Empty fields stay empty, so no bare label is printed.
        If dtBadr.Rows(adrFr).Item(6) > "" Then
            dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
        End If
        If dtBadr.Rows(adrFr).Item(8) > "" Then
            dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
        End If
        If dtBadr.Rows(adrFr).Item(7) > "" Then
            dtBadr.Rows(adrFr).Item(7) = "email: " + dtBadr.Rows(adrFr).Item(7)
        End If
        If dtBadr.Rows(adrFr).Item(9) > "" Then
            dtBadr.Rows(adrFr).Item(9) = "contact: " + dtBadr.Rows(adrFr).Item(9)
        End If

        Return True
    End Function
End Class
