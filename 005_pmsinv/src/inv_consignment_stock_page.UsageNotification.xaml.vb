' Prints a consignment usage notification on a WPF page. addressData checks that a customer
' address type is selected and that the PDF folder exists, then loads the company addresses and
' finds the Sales row. printSN opens a print dialog and starts printing, and SN_PrintPage draws
' each page. It uses the Sales row in dtcmpAdr, the chosen dtCadr row, the customer in dtIndex and
' the used items in dtStatus. The fields cmpSales, lp and pc are shared between these methods, so
' addressData must succeed before printSN is called. loadContracts and getAttributes fetch data
' through .NET remoting proxies at locationURI and log any failure.
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Drawing
Imports System.Drawing.Printing

Partial Public Class inv_consignment_stock_page
    Inherits System.Windows.Controls.Page

    Private Function addressData() As Boolean
        ' A negative SelectedIndex means no address type is chosen. SN_PrintPage later uses this
        ' same index as the row number in dtCadr.
        If Me.cmbAddressType.SelectedIndex < 0 Then
            MsgBox("Select customer address type", MsgBoxStyle.Information, Title)
            Return False
        End If

        If My.Computer.FileSystem.DirectoryExists(filePath) = False Then
            System.Windows.Forms.MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            ' In a Boolean function, Return Nothing yields False, so callers see this the same way
            ' as the other failures.
            Return Nothing
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim ado As New Addresses
        'Addresses

        Me.dtcmpAdr.Clear()
        ' The table is cleared and loaded again on every call, so the labels added below never
        ' stack up over repeated calls.
        dtcmpAdr = ado.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy

        ' The view is sorted on AddressType so that Find can search that column. Find returns a
        ' position in the sorted view, not in the table.
        Dim dv As New DataView(Me.dtcmpAdr)
        dv.Sort = "AddressType"
        cmpSales = dv.Find("Sales")
        If cmpSales = -1 Then
            System.Windows.Forms.MessageBox.Show("Company sales address not defined.", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        ' This maps the view position back to the table row. For example, if the Sales row is
        ' table row 3 but sorts first, Find returns 0 and IndexOf gives 3.
        cmpSales = Me.dtcmpAdr.Rows.IndexOf(dv(cmpSales).Row)

        ' The labels are written into the table itself. SN_PrintPage then prints columns 6 and 8
        ' together on one line, then 7, then 9, skipping any that are empty.
        If Me.dtcmpAdr.Rows(cmpSales)(6) > "" Then Me.dtcmpAdr.Rows(cmpSales)(6) = "tel: " + Me.dtcmpAdr.Rows(cmpSales)(6)
        If Me.dtcmpAdr.Rows(cmpSales)(8) > "" Then Me.dtcmpAdr.Rows(cmpSales)(8) = "fax: " + Me.dtcmpAdr.Rows(cmpSales)(8)
        If Me.dtcmpAdr.Rows(cmpSales)(7) > "" Then Me.dtcmpAdr.Rows(cmpSales)(7) = "email: " + Me.dtcmpAdr.Rows(cmpSales)(7)
        If Me.dtcmpAdr.Rows(cmpSales)(9) > "" Then Me.dtcmpAdr.Rows(cmpSales)(9) = "contact: " + Me.dtcmpAdr.Rows(cmpSales)(9)

        Return True

    End Function


    Private Function loadContracts(ByVal id As Integer) As Boolean
        Me.dtContracts.Clear()
        Dim INTF As rem_gen.IadminCustomer
        Try
            ' Each call builds a new remoting proxy. If anything fails, dtContracts stays cleared
            ' and the method returns False.
            INTF = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim strSelect As New rem_gen.glExtTransactionsdata
            strSelect.AccountID = id
            ' The customer's account id and the entity code "SL" are passed as the selection.
            strSelect.strEntity = "SL"
            dtContracts = INTF.loadContracts(strSelect, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strMsg As String = Me.Title + " , Error  - unable to load contracts. " + ex.Message
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    Private Function getAttributes(ByVal AccountID As Integer) As DataTable
        Dim dtAttributes As New DataTable
        Dim INTF As rem_gen.IadminSupplier
        Try

            INTF = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            ' If the call fails, the error is logged and the new empty table is returned, so
            ' callers get zero rows instead of an exception.
            dtAttributes = INTF.getAttributes(AccountID, "sl", My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strMsg As String = Me.Title + " , Error  - unable to get customer attributes "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return dtAttributes
        End Try

        Return dtAttributes

    End Function

    Private Function printSN() As Boolean
        Try

            ' With no printer installed, printing stops before any dialog is built.
            If Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Title)
                Return False
            End If

            Dim pdoc As New PrintDocument
            ' PrintDocument raises PrintPage once per page for as long as SN_PrintPage sets
            ' HasMorePages.
            AddHandler pdoc.PrintPage, AddressOf SN_PrintPage
            pdoc.DocumentName = "Consignment Usage Notification"

            Dim pdia As New System.Windows.Forms.PrintDialog
            pdia.AllowSomePages = True

            ' A copy count that is not numeric throws here and is handled by the Catch below.
            pdoc.PrinterSettings.Copies = CType(Me.NumericPrintCopies.Text, Short)
            pdoc.DefaultPageSettings.Landscape = False
            pdia.Document = pdoc
            Dim r As System.Windows.Forms.DialogResult = pdia.ShowDialog()
            If r = System.Windows.Forms.DialogResult.OK Then
                ' lp (the next dtStatus row) and pc (the page number) are carried across PrintPage
                ' calls, so both must be reset before each print run. They are reset only when the
                ' user confirms the dialog.
                lp = 0
                pc = 0
                pdoc.Print()
            End If

            ' A cancelled dialog also returns True.
            Return True

        Catch ex As Exception
            Dim strMsg As String = Me.Title + " , Error  - unable to print receipt note  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Draws one page: the company header and logo, the customer block, a table of dtStatus rows
    ''' with a used quantity above zero, and a footer. It resumes at row lp and, while rows remain,
    ''' asks for another page.
    ''' </summary>
    Private Sub SN_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim titleFont As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim f10 As New Font("Arial", 10)
        Dim smallFont As New Font("Arial", 7)
        Dim f7 As New Font("Arial", 7)

        Dim lm As Single = e.MarginBounds.Left
        Dim tm As Single = e.MarginBounds.Top

        ' hgt is the height of a 7pt line and vgt the height of a 10pt line. tm is moved down by
        ' these amounts as the page is drawn.
        Dim hgt As Single = smallFont.GetHeight(e.Graphics)

        Dim vgt As Single = f10.GetHeight(e.Graphics)
        'company address
        e.Graphics.DrawString(My.Settings.AccountName, titleFont, Brushes.Black, lm, tm)
        ' For example, a margin width of 650 gives wdt = 325 + 65 = 390, and the logo is drawn at
        ' x = 440, with no lm offset added.
        Dim wdt As Single = (e.MarginBounds.Right - e.MarginBounds.Left) / 2
        wdt = wdt + 65

        Dim img As System.Drawing.Image
        'include log
        Dim dtLogo As New DataTable
        Dim ado As New Bse
        ' The logo is loaded again on every page.
        dtLogo = ado.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
        If dtLogo.Rows.Count > 0 Then
            If IsDBNull(dtLogo.Rows(0).Item("Logo")) = False Then

                ' Image.FromStream needs the stream to stay open for the image's lifetime, so
                ' the stream is disposed only after the image.
                Dim ImageData As Byte() = CType(dtLogo.Rows(0).Item("Logo"), Byte())
                Dim aStream As New System.IO.MemoryStream(ImageData)
                aStream.Position = 0
                img = System.Drawing.Image.FromStream(aStream)

                e.Graphics.DrawImage(img, wdt + 50, tm, img.Width, img.Height)
                img.Dispose()
                aStream.Dispose()

            End If
        End If

        tm = tm + vgt
        tm = tm + hgt
        Dim strCmc As String
        ' Columns 1 to 4 of the Sales row are always printed. Column 5 is printed only when it is
        ' not empty.
        strCmc = Me.dtcmpAdr.Rows(cmpSales)(1)
        e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
        tm = tm + hgt
        strCmc = Me.dtcmpAdr.Rows(cmpSales)(2)
        e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
        tm = tm + hgt
        strCmc = Me.dtcmpAdr.Rows(cmpSales)(3) + "  " + Me.dtcmpAdr.Rows(cmpSales)(4)
        e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
        'postcode
        tm = tm + hgt
        If Me.dtcmpAdr.Rows(cmpSales)(5) > "" Then
            strCmc = Me.dtcmpAdr.Rows(cmpSales)(5)
            e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
            tm = tm + hgt

        End If
        'company phone no
        tm = tm + hgt
        If Me.dtcmpAdr.Rows(cmpSales)(6) > "" Then
            strCmc = Me.dtcmpAdr.Rows(cmpSales)(6) + "     " + Me.dtcmpAdr.Rows(cmpSales)(8)
            e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
            tm = tm + hgt
        End If
        'company email
        If Me.dtcmpAdr.Rows(cmpSales)(7) > "" Then
            strCmc = Me.dtcmpAdr.Rows(cmpSales)(7)
            e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
            tm = tm + hgt
        End If

        If Me.dtcmpAdr.Rows(cmpSales)(9) > "" Then
            strCmc = Me.dtcmpAdr.Rows(cmpSales)(9)
            e.Graphics.DrawString(strCmc, smallFont, Brushes.Black, lm, tm)
            tm = tm + hgt
        End If

        tm = tm + hgt
        ' The document heading uses SalesOrderID.
        e.Graphics.DrawString("Consignment Receipt " + SalesOrderID, f10, Brushes.Black, lm, tm)
        tm = tm + vgt
        e.Graphics.DrawString("Date:  " & Now.ToShortDateString & "    Customer Ref." & Me.txtReference.Text, smallFont, Brushes.Black, lm, tm)

        tm = tm + vgt
        Dim pFm, pTo As Point
        pFm = New Point(e.MarginBounds.Left, tm)
        pTo = New Point(e.MarginBounds.Right, tm)
        Dim penPr As New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(penPr, pFm, pTo)
        tm = tm + hgt

        ' The customer name is fetched remotely on every page. The key is the ConsignmentCustomer
        ' value of the dtIndex row selected in cmbSearchIndex.
        e.Graphics.DrawString("Customer:   " + getAttributes(Me.dtIndex.Rows(Me.cmbSearchIndex.SelectedIndex)("ConsignmentCustomer")).Rows(0)("AccountName"), f10, Brushes.Black, lm, tm)
        tm = tm + hgt
        tm = tm + hgt
        Dim ii As Integer
        ii = Me.cmbAddressType.SelectedIndex
        ' The customer address row is chosen by the address type index that addressData checked.
        e.Graphics.DrawString(Me.dtCadr.Rows(ii)(1), smallFont, Brushes.Black, lm, tm)

        tm = tm + hgt
        e.Graphics.DrawString(Me.dtCadr.Rows(ii)(2), smallFont, Brushes.Black, lm, tm)
        tm = tm + hgt
        e.Graphics.DrawString(Me.dtCadr.Rows(ii)(3) + "  " + Me.dtCadr.Rows(ii)(4), smallFont, Brushes.Black, lm, tm)
        tm = tm + hgt
        e.Graphics.DrawString(Me.dtCadr.Rows(ii)(5), smallFont, Brushes.Black, lm, tm)
        tm = tm + hgt
        tm = tm + hgt

        'telno
        Dim blksp As Integer
        ' The fax number is printed only on the same line as a telephone number. blksp marks
        ' whether a line was drawn, so tm moves down only when something was printed.
        Dim fx As String = ""
        If Me.dtCadr.Rows(ii)(8) > "" Then fx = "fax:  " + Me.dtCadr.Rows(ii)(8)
        If Me.dtCadr.Rows(ii)(6) > "" Then
            e.Graphics.DrawString("tel: " + Me.dtCadr.Rows(ii)(6) + "    " + fx, smallFont, Brushes.Black, lm, tm)
            blksp = 1
        End If
        If blksp >= 1 Then tm = tm + hgt
        'email
        blksp = 0
        If Me.dtCadr.Rows(ii)(7) > "" Then
            e.Graphics.DrawString("email: " + Me.dtCadr.Rows(ii)(7), smallFont, Brushes.Black, lm, tm)
            blksp = 1
        End If
        If blksp >= 1 Then tm = tm + hgt
        'contact
        blksp = 0
        If Me.dtCadr.Rows(ii)(9) > "" Then
            e.Graphics.DrawString("contact: " + Me.dtCadr.Rows(ii)(9), smallFont, Brushes.Black, lm, tm)
            blksp = 1
        End If

        If blksp >= 1 Then tm = tm + hgt

        tm = tm + hgt
        Dim column As Integer
        pFm = New Point(e.MarginBounds.Left, tm)
        pTo = New Point(e.MarginBounds.Right, tm)
        Dim pen As New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(pen, pFm, pTo)
        tm = tm + hgt

        ' Assigning to an Integer rounds the result. For a margin width of 650, column is 130.
        column = e.MarginBounds.Right - e.MarginBounds.Left
        column = column / 5

        ' With column 130, the headings fall at left +0, +110, +240, +370 and +560. The row code
        ' below uses the same offsets, so each value lines up under its heading.
        e.Graphics.DrawString("Order Ref", smallFont, Brushes.Black, lm, tm)
        lm = lm + column - 20
        e.Graphics.DrawString("Contract No", smallFont, Brushes.Black, lm, tm)
        lm = lm + column
        e.Graphics.DrawString("ItemNumber", smallFont, Brushes.Black, lm, tm)
        lm = lm + column
        e.Graphics.DrawString("Description", smallFont, Brushes.Black, lm, tm)
        lm = lm + column + 60
        e.Graphics.DrawString("Qty Used", smallFont, Brushes.Black, lm, tm)
        lm = lm + CInt(column / 2)
        tm = tm + vgt

        lm = e.MarginBounds.Left
        Dim nm As String = ""

        Dim i As Integer
        Dim sLine As Single
        Dim nLine As Integer

        ' The number of rows that fit between tm and 75 units above the bottom margin. For
        ' example, (1050 - 75 - 400) / 16 = 35.9, which rounds to 36.
        sLine = CType((e.MarginBounds.Bottom - 75 - tm) / vgt, Integer)


        Dim fmt As New StringFormat
        fmt.Trimming = StringTrimming.EllipsisCharacter
        i = 0
        ' i counts every dtStatus row examined, including skipped rows with Used = 0. A page
        ' therefore takes at most sLine table rows, not sLine printed lines.
        While i < sLine
            If lp = dtStatus.Rows.Count Then Exit While
            If dtStatus.Rows(lp)("Used") > 0 Then

                Dim r As New RectangleF(lm, tm, column, hgt)

                e.Graphics.DrawString(dtStatus.Rows(lp)("WorkOrderID"), smallFont, Brushes.Black, r, fmt)
                lm = lm + r.Width - 20
                r.X = lm
                e.Graphics.DrawString(dtStatus.Rows(lp)("ContractNo"), smallFont, Brushes.Black, r, fmt)
                lm = lm + r.Width
                r.X = lm
                e.Graphics.DrawString(dtStatus.Rows(lp)("ItemNumber"), smallFont, Brushes.Black, r, fmt)
                lm = lm + r.Width
                r.X = lm
                ' Widening the rectangle by 60 gives Description the extra room that the Qty Used
                ' heading offset allows for.
                r.Width = r.Width + 60
                e.Graphics.DrawString(dtStatus.Rows(lp)("Description"), smallFont, Brushes.Black, r, fmt)
                lm = lm + r.Width
                r.X = lm

                e.Graphics.DrawString(dtStatus.Rows(lp)("Used").ToString, smallFont, Brushes.Black, lm, tm)
                lm = lm + CInt(column / 2)
                lm = e.MarginBounds.Left
                tm = tm + vgt

            End If
            i = i + 1
            lp = lp + 1
        End While

        ' lp keeps its value between calls, so the next page continues from the first row not yet
        ' examined.
        If lp < dtStatus.Rows.Count Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

        lm = e.MarginBounds.Left

        tm = tm + hgt
        tm = tm + hgt


        pFm = New Point(e.MarginBounds.Left, tm)
        pTo = New Point(e.MarginBounds.Right, tm)
        e.Graphics.DrawLine(pen, pFm, pTo)
        tm = tm + vgt

        lm = e.MarginBounds.Left
        tm = e.MarginBounds.Bottom - 15

        ' The footer is split into thirds. The customer and registration text start at the left
        ' edge, the tax number at one third plus 75, and the page number near the right margin.
        column = (e.MarginBounds.Right - e.MarginBounds.Left) / 3

        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(dtIndex.Rows(Me.cmbSearchIndex.SelectedIndex)("ConsignmentCustomer").ToString + "   Registration No: " + My.Settings.RegNo, f7, Brushes.Black, lm, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(dtIndex.Rows(Me.cmbSearchIndex.SelectedIndex)("ConsignmentCustomer").ToString, f7, Brushes.Black, lm, e.MarginBounds.Bottom)
        End If
        lm = lm + column + 75

        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " + My.Settings.VatNo, f7, Brushes.Black, lm, e.MarginBounds.Bottom)
            lm = lm + column
        End If
        ' pc counts pages within one print run because printSN resets it to 0.
        pc = pc + 1

        e.Graphics.DrawString("Page: " + pc.ToString, smallFont, Brushes.Black, e.MarginBounds.Right - 40, e.MarginBounds.Bottom)
        ' The fonts, pens and format are created on every page, so they are released before the
        ' handler returns.
        fmt.Dispose()
        penPr.Dispose()
        pen.Dispose()
        titleFont.Dispose()
        f10.Dispose()
        smallFont.Dispose()
        f7.Dispose()

    End Sub
End Class
