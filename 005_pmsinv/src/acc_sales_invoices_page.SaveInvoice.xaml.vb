' Handles shipment charge edits, extra tax codes and the saving of a sales invoice on this page.
' Shipment charges are validated and copied onto every preview line, and totals are then
' recomputed through linesTotals. The extra-tax dialog receives copies of the tax codes and the
' current totals, and on OK a row is appended to dtCustCodes. Saving posts journal and ledger
' entries, builds tax credit rows and marks the order lines as invoiced, then writes and logs a
' PDF. The caption value "Invoice_saved" stops the posting from being repeated when only the PDF
' step runs again.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports rem_gen
Imports SharedFunctions
Partial Public Class acc_sales_invoices_page
	Inherits System.Windows.Controls.Page

	Private Sub txtShipmentCharges_KeyDown(sender As Object, e As KeyEventArgs)

		' Escape or Return commits the typed charges.
		If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then changeDetails()
	End Sub

	Private Sub changeDetails()
		txtShipmentCharges.Background = Brushes.White
		' The background is reset first so that an earlier yellow warning clears, even when there
		' are no preview lines to update.
		If dtPreview.Rows.Count = 0 Then Exit Sub

		Dim ok As Boolean = True
		If Not verifyDecimal.valid(txtShipmentCharges.Text) Then
			txtShipmentCharges.ToolTip = "Charges must be in a ##.00 format"
			txtShipmentCharges.Background = Brushes.Yellow
			ok = False
		End If
		If ok Then

			For n As Integer = 0 To dtPreview.Rows.Count - 1
				' Every line carries the same invoice-level charge rounded to 4 places, so
				' "12.34567" is stored as 12.3457.
				dtPreview.Rows(n)("ShipmentCharges") = Decimal.Round(CDec(txtShipmentCharges.Text), 4)
			Next
			dtPreview.AcceptChanges()
			linesTotals()
		End If
	End Sub

	Private Sub btnAdditionalTaxes_Click(sender As Object, e As EventArgs)

		Try
			Using frmDLG As New frmAddTaxesDLG
			' The tax codes are copied before the checks below, and an Exit Sub inside the Using
			' block still disposes the dialog.
			frmDLG.dtTaxes = dtCodes.Copy
			If dtCodes.Rows.Count = 0 Then Exit Sub
			If dtPreview.Rows.Count = 0 Then Exit Sub
			frmDLG.netValue = txtNet.Text
			frmDLG.TotalValue = txtTotalInvoiceValue.Text
			frmDLG.shippingcharges = txtShipmentCharges.Text
			frmDLG.taxTillNow = totalTax()

			If frmDLG.ShowDialog = System.Windows.Forms.DialogResult.OK Then
				' The dialog's Cancel flag is honoured even when it returned OK.
				If frmDLG.Cancel Then Exit Sub
				If Not verifyDecimal.valid(frmDLG.txtTaxCharged.Text) Then
					System.Windows.Forms.MessageBox.Show("Tax code not selected", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
					Exit Sub
				End If
				Dim xCnt As Integer = dtInvoiceTaxCodes.Rows.Count
				Dim newVal As Decimal = frmDLG.txtTaxCharged.Text


				Dim NewRowCusTax As DataRow
				NewRowCusTax = dtCustCodes.NewRow           'insert a new row

				NewRowCusTax.Item("TaxCodeID") = frmDLG.TaxCodeID
				NewRowCusTax.Item("TaxRate") = frmDLG.TaxRate
				NewRowCusTax.Item("TaxCode") = frmDLG.TaxCode
				NewRowCusTax.Item("TaxShipping") = frmDLG.TaxShipping
				NewRowCusTax.Item("Standard") = 299
				NewRowCusTax.Item("Tax") = Decimal.Round(CDec(frmDLG.txtTaxCharged.Text), 4)
				NewRowCusTax.Item("Accum") = frmDLG.chkTaxTotal.Checked
				' ReCalc is stored as the inverse of the checkbox: unchecked gives 1 and checked
				' gives 0.
				If Not frmDLG.chkReCalc.Checked Then
					NewRowCusTax.Item("ReCalc") = 1
				Else
					NewRowCusTax.Item("ReCalc") = 0
				End If

				dtCustCodes.Rows.Add(NewRowCusTax)
				dtCustCodes.AcceptChanges()
				linesTotals()
			End If
			End Using

		Catch ex As Exception
			Dim msg As String = Title + " , Error  - unable to edit tax codes  "
			ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

		End Try

	End Sub

	Private Sub btnSaveTrans_Click(sender As Object, e As EventArgs)

		If dtPreview.Rows.Count = 0 Then Exit Sub

		' The binding position selects the dtShippingIndex row used throughout, and a negative
		' position means nothing is selected.
		Dim ndx As Integer = bindingIndex.Position
		If ndx < 0 Then Exit Sub

		txtShipmentCharges.Background = Brushes.White
		If Not verifyDecimal.valid(txtShipmentCharges.Text) Then
			txtShipmentCharges.ToolTip = "Charges must be in a ##.00 format"
			txtShipmentCharges.Background = Brushes.Yellow
			Exit Sub
		End If

		' The wait cursor is restored in the catch when the address load fails.
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		Try
			semail.loadCmpAddr(My.Settings.UserID, m_UserS)
			semail.loadSLAddr(dtShippingIndex.Rows(ndx)("AccountID"), My.Settings.UserID, m_UserS)
		Catch ex As Exception
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Dim msg As String = Title + " , Error  - unable to load addresses  "
			ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
			Exit Sub
		End Try
		' A value of -1 means an address could not be resolved, and saving stops without a
		' message.
		Dim cmpAddr As Integer = semail.cmpAcc
		If cmpAddr = -1 Then Return
		Dim slAdr As Integer = semail.slAcc
		If slAdr = -1 Then Exit Sub
		Dim custAdr As Integer = semail(dtShippingIndex.Rows(ndx)("AddressID"))
		If custAdr = -1 Then Exit Sub

		If Not My.Computer.FileSystem.DirectoryExists(filePath) Then
			System.Windows.Forms.MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
			Exit Sub
		End If
		' Posting is skipped once the caption says the invoice was saved, so a second click only
		' regenerates the PDF.
		If txtCaptionText.Text <> "Invoice_saved" Then
			Dim gtfsJNO As New getJournalNo
			If Not gtfsJNO.fetch(My.Settings.UserID, m_UserS) Then
				Exit Sub
			End If
			Dim JournalNo As String = gtfsJNO.JournalNo
			' The invoice number is "I" followed by the selected shipping reference, so reference
			' 1045 gives "I1045".
			Dim salesInvoiceNo As String = "I" & cmbShippingRefs.SelectedValue
			semail.InvoiceNo = salesInvoiceNo
			Dim invoiceGL As New glTransactions
			Dim indx1 As Integer = taxCodeRowIndex(dtShippingIndex.Rows(ndx)("TaxCodeID"))
			Dim taxinpercentage As Decimal = dtCodes.Rows(indx1)("TaxRate")
			' The journal takes the net, shipping, tax and outstanding values rounded to
			' decimalsInv. The control account below is debited with net plus shipping plus tax,
			' for example 100 + 10 + 22 = 132. A failed step stops the save.
			If Not invoiceGL.addJournalPostSJ(dtShippingIndex.Rows(ndx)("AccountID"), salesInvoiceNo, "SL" & JournalNo, Decimal.Round(CDec(txtNet.Text), decimalsInv),
			Decimal.Round(CDec(txtShipmentCharges.Text), decimalsInv), dtShippingIndex.Rows(ndx)("CurrencyID"), Decimal.Round(totalTax(), decimalsInv), dtShippingIndex.Rows(ndx)("TaxCodeID"),
				Decimal.Round(CDec(txtOutstanding.Text), decimalsInv), My.Settings.UserID, m_UserS) Then
				Exit Sub
			End If
			'/////////insert balance sheet control a/c
			If Not invoiceGL.addLedgerPostSL(dtShippingIndex.Rows(ndx)("AccountID"),
											Decimal.Round((CDec(txtNet.Text) + CDec(txtShipmentCharges.Text) + totalTax()), decimalsInv),
											salesInvoiceNo, "Debit", "SJ" & JournalNo, My.Settings.UserID, m_UserS) Then
				Exit Sub

			End If

			dtPreview.AcceptChanges()

			Dim dtTrans As New DataTable
			' Clone copies only the schema, so the new rows match the posting layer's transaction
			' columns.
			dtTrans = invoiceGL.dtTransactions.Clone
			Dim newRow As DataRow
			For n As Integer = 0 To dtInvoiceTaxCodes.Rows.Count - 1
				' Only positive tax amounts produce credit rows, and each is divided by the
				' conversion rate, so 50 at rate 1.25 becomes 40.
				If dtInvoiceTaxCodes.Rows(n)("Tax") > 0 Then
					newRow = dtTrans.NewRow
					newRow("Tax") = Decimal.Round(dtInvoiceTaxCodes.Rows(n)("Tax") / dtShippingIndex.Rows(ndx)("ConversionRate"), decimalsInv)
					newRow("TaxCodeID") = dtInvoiceTaxCodes.Rows(n)("TaxCodeID")
					newRow("Reference") = salesInvoiceNo
					newRow("JournalNo") = "SJ" & JournalNo
					newRow("InputOutput") = 1
					newRow("DebitCredit") = "Credit"
					newRow("AccountID") = dtShippingIndex.Rows(ndx)("AccountID")
					newRow("CurrencyID") = dtShippingIndex.Rows(ndx)("CurrencyID")
					dtTrans.Rows.Add(newRow)
				End If
			Next
			dtTrans.AcceptChanges()



			For n As Integer = 0 To dtPreview.Rows.Count - 1
				' Unit prices are rounded to decimalsInv before the lines are marked as invoiced.
				dtPreview.Rows(n)("UnitPrice") = Decimal.Round(dtPreview.Rows(n)("UnitPrice"), decimalsInv)
			Next
			dtPreview.AcceptChanges()

			If Not invoiceGL.UpdateOrderLinesAsInvoiced(dtPreview, salesInvoiceNo, dtTrans, My.Settings.UserID, m_UserS) Then Exit Sub
			' This is set only after the order lines update succeeds, which arms the guard above.
			txtCaptionText.Text = "Invoice_saved"
		End If
		' If the PDF fails, the preview is kept and the caption stays set, so a retry skips
		' posting.
		If Not SaveAsPDF() Then Exit Sub
		Try
			Dim dbE As IBse
			' A failure in the remote document log is reported but does not stop the page from
			' resetting.
			dbE = Activator.GetObject(GetType(IBse), locationURI)
			dbE.documentLogInsert(lblPDFfilename.Text, filePath, "salesinvoice", My.Settings.UserID, My.Computer.Name, "pdf")
		Catch ex As Exception
			Dim msg As String = Title + " , Error  - unable to log document  "
			ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
		End Try
		' After the tables are cleared, linesTotals recomputes the totals as empty before focus
		' returns to the shipping reference.
		dtPreview.Clear()
		dtInvoiceTaxCodes.Clear()
		linesTotals()
		ShippingRefIndexFocus()

	End Sub
	Private Sub btnFilePath_Click(sender As Object, e As EventArgs)
		Dim fileDialog = New System.Windows.Forms.FolderBrowserDialog()
		Try
			' The browser opens at the current folder only when that folder still exists, and any
			' dialog error is silently ignored.
			If My.Computer.FileSystem.DirectoryExists(filePath) Then fileDialog.SelectedPath = filePath
			If fileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				filePath = fileDialog.SelectedPath
				lblpdfFilepath.Text = "filepath: " & filePath
				btnFilePath.ToolTip = "filepath: " & filePath
			End If
		Catch
		End Try

	End Sub

End Class
