Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels 
Imports System.Runtime.Remoting.Channels.Tcp
Public Class glTransactions
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Rows accumulate here across calls and nothing in this class removes them. Each post method
    ''' sends every row staged since construction, including rows an earlier post already sent,
    ''' unless the caller clears the table. Columns an add method does not set stay DBNull.
    ''' </summary>
    Public dtTransactions As New DataTable

    ''' <summary>
    ''' DATASET SCHEMA: the creates a table from which to collect the rows to insert. The rows are filled from the point of calling
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' The schema must exist before any add method runs. Each one sets columns by name, and an
        ' unknown column name throws inside its Try.
        tableSchema()
    End Sub

    Private Sub tableSchema()
        ' Every add method assigns by these exact names. Renaming or retyping a column here breaks
        ' each Item assignment that uses it.
        dtTransactions.Columns.Add("TransactionID", GetType(System.Int32))
        dtTransactions.Columns.Add("JournalName", GetType(System.String))
        dtTransactions.Columns.Add("AccountID", GetType(System.Int32))
        dtTransactions.Columns.Add("Value", GetType(System.Decimal))
        dtTransactions.Columns.Add("Notes", GetType(System.String))
        dtTransactions.Columns.Add("DebitCredit", GetType(System.String))
        dtTransactions.Columns.Add("JournalNo", GetType(System.String))
        dtTransactions.Columns.Add("InvoiceNo", GetType(System.String))
        dtTransactions.Columns.Add("Shipping", GetType(System.Decimal))
        dtTransactions.Columns.Add("Discount", GetType(System.Decimal))
        dtTransactions.Columns.Add("Ledger", GetType(System.String))
        dtTransactions.Columns.Add("CurrencyID", GetType(System.Int32))
        dtTransactions.Columns.Add("TaxCodeID", GetType(System.Int32))
        dtTransactions.Columns.Add("TaxRate", GetType(System.Decimal))
        dtTransactions.Columns.Add("Reference", GetType(System.String))
        dtTransactions.Columns.Add("Tax", GetType(System.Decimal))
        dtTransactions.Columns.Add("TaxCode", GetType(System.String))
        dtTransactions.Columns.Add("Remaining", GetType(System.Decimal))
        dtTransactions.Columns.Add("BankID", GetType(System.Int32))
        dtTransactions.Columns.Add("InputOutput", GetType(System.Int32))

    End Sub

    ''' <summary>
    ''' adds rows to the dtTransactions table for gl posting 
    ''' </summary>
    ''' <param name="AccountID">account number</param>
    ''' <param name="Value">value being posted</param>
    ''' <param name="Notes">notes</param>
    ''' <param name="DebitCredit">debit or credit</param>
    ''' <param name="JournalNo">journal number</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="InvoiceNo">invoice no</param>  
    ''' <param name="UserS">user show</param>
    ''' <remarks>all Dataset adds are contained in trap</remarks>
    Public Function addLedgerPostGL(ByVal AccountID As Integer, ByVal Value As Decimal, ByVal Notes As String, ByVal DebitCredit As String, ByVal JournalNo As String, ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "GL"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            dtRow.Item("Notes") = Notes
            dtRow.Item("DebitCredit") = DebitCredit
            dtRow.Item("JournalNo") = JournalNo
            ' The invoice number is stored in Reference, so the InvoiceNo column stays DBNull for
            ' GL rows.
            dtRow.Item("Reference") = InvoiceNo
            dtTransactions.Rows.Add(dtRow)
            ' AcceptChanges marks the new row Unchanged, and Copy keeps row states. The service
            ' therefore receives every staged row as Unchanged rather than Added. Anything that
            ' selects rows by RowState or GetChanges finds none.
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            ' A failed add logs and returns False. Rows staged earlier stay, and the new row is
            ' absent when the failure came before Rows.Add.
            Dim strEr As String = "GL,Error unable to add account post"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' post and update goods receiving files - puts the transactions table 
    ''' </summary>
    ''' <param name="dtGoodsReceiving">defaults table for the goods receiving transaction - which account information has been collected</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param> 
    ''' <returns>IglJournalTransactions.updateGoodsReceiving boolean</returns>
    ''' <remarks></remarks>
    Public Function PostandUpdateGoodsReceiving(ByVal dtGoodsReceiving As DataTable, ByVal dtTax As DataTable, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            ' Staged rows, goods receiving defaults and tax go together in one DataSet, so
            ' updateGoodsReceiving gets all three in a single call.
            Dim dsTransactions As New DataSet
            Dim dtTransactionsClone As New DataTable("Table1")
            ' Copy duplicates schema and rows, so the DataSet gets a table of its own and
            ' dtTransactions keeps its rows, name and membership. The empty table created on the
            ' line above is replaced and never used.
            dtTransactionsClone = dtTransactions.Copy
            Dim dtGoodsReceivingClone As New DataTable
            dtGoodsReceivingClone = dtGoodsReceiving.Copy
            ' Copy keeps the source table name, so each copy is renamed to a fixed, distinct name.
            ' A DataSet refuses two tables with the same name.
            dtGoodsReceivingClone.TableName = "Table2"
            Dim dtTaxClone As New DataTable
            dtTaxClone = dtTax.Copy
            dtTaxClone.TableName = "Tax"
            dsTransactions.Tables.Add(dtTransactionsClone)
            dsTransactions.Tables.Add(dtGoodsReceivingClone)
            dsTransactions.Tables.Add(dtTaxClone)
            ' Activator.GetObject only builds a proxy and makes no connection. An unreachable
            ' server shows up as an exception from updateGoodsReceiving, which the Catch logs
            ' before returning False.
            Dim tProxy As rem_gen.IglJournalTransactions = CType(Activator.GetObject _
         (GetType(rem_gen.IglJournalTransactions), locationURI), rem_gen.IglJournalTransactions)
            ' Nothing here looks at the call's outcome. True from this method means only that no
            ' exception came back.
            tProxy.updateGoodsReceiving(dsTransactions, UserID, UserS)
        Catch ex As Exception
            Dim strEr As String = "GL,Error -  unable to update goods receiving and post to journal"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' posts the transactions in the dtTransactions table to the journal
    ''' </summary>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean - IglJournalTransactions.postToJournal boolean and errors</returns>
    ''' <remarks>see rem_gen,IglJournalTransactions for function return values and errors</remarks>
    Public Function postToJournal(ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtTransactionsClone As New DataTable
            ' Sent as a single DataTable, not wrapped in a DataSet as the other post methods do.
            dtTransactionsClone = dtTransactions.Copy
            Dim tProxy As rem_gen.IglJournalTransactions = CType(Activator.GetObject _
         (GetType(rem_gen.IglJournalTransactions), locationURI), rem_gen.IglJournalTransactions)
            ' The staged rows stay in dtTransactions after this call, whether it succeeds or
            ' fails.
            tProxy.postToJournal(dtTransactionsClone, UserID, UserS)
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to post to journal - transactions cancelled"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Works like postToJournal, but wraps the staged rows and a copy of dtTax, renamed Tax, in one
    ''' DataSet.
    ''' </summary>
    Public Function postToJournalTax(ByVal dtTax As DataTable, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dsTransactions As New DataSet
            Dim dtTransactionsClone As New DataTable("Table1")
            dtTransactionsClone = dtTransactions.Copy
            dsTransactions.Tables.Add(dtTransactionsClone)
            Dim dtTaxClone As New DataTable
            dtTaxClone = dtTax.Copy
            ' The caller's dtTax is left with its own name; only the copy becomes Tax.
            dtTaxClone.TableName = "Tax"
            dsTransactions.Tables.Add(dtTaxClone)
            Dim tProxy As rem_gen.IglJournalTransactions = CType(Activator.GetObject _
            (GetType(rem_gen.IglJournalTransactions), locationURI), rem_gen.IglJournalTransactions)
            tProxy.postToJournalTax(dsTransactions, UserID, UserS)
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to post to journal - transactions cancelled"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' subroutine to update journal as posted after it has been posted to journal 
    ''' </summary>
    ''' <param name="dtDefaults">defaults table</param>
    ''' <param name="JournalName">name of journal being updated</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>nothing IglJournalTransactions.updateAsPosted</returns>
    ''' <remarks>all errors collected via call to this subroutine</remarks>
    Public Function PostandUpdateJournal(ByVal dtDefaults As DataTable, ByVal JournalName As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            ' The proxy is obtained before the tables are copied. No connection is made until
            ' updateAsPosted, so copy failures and connection failures land in the same Catch.
            Dim tProxy As rem_gen.IglJournalTransactions = CType(Activator.GetObject _
           (GetType(rem_gen.IglJournalTransactions), locationURI), rem_gen.IglJournalTransactions)
            Dim dsTransactions As New DataSet

            Dim dtTransactionsClone As New DataTable("Table1")
            dtTransactionsClone = dtTransactions.Copy
            dsTransactions.Tables.Add(dtTransactionsClone)
            Dim dtDefaultsClone As New DataTable
            dtDefaultsClone = dtDefaults.Copy
            dtDefaultsClone.TableName = "Table2"
            dsTransactions.Tables.Add(dtDefaultsClone)
            ' JournalName travels as a separate argument, while the staged rows and the defaults
            ' copy travel together in one DataSet.
            tProxy.updateAsPosted(dsTransactions, JournalName, UserID, UserS)
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to update journal transactions as posted - transactions cancelled"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' adds to the Dataset dtTransactions
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="Ledger">sales, purchases, general,bank</param>
    ''' <param name="JournalNo">journal number</param>
    ''' <param name="Cash">amount paid in cash</param>
    ''' <param name="Discount">amount of discount allowed</param>
    ''' <param name="DebitCredit">either debit or credit</param>
    ''' <param name="CurrencyID">currency</param>
    ''' <param name="Reference">invoice no</param>
    ''' <param name="BankID">bank id</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>collects rows to be inserted in updatIglJournalTransactions</remarks>
    Public Function addJournalPostBank(ByVal AccountID As Integer, ByVal Ledger As String, ByVal JournalNo As String, ByVal Cash As Decimal, ByVal Discount As Decimal, ByVal DebitCredit As String, ByVal CurrencyID As Integer, ByVal Reference As String, ByVal BankID As Integer, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "Bank"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Ledger") = Ledger
            dtRow.Item("JournalNo") = JournalNo
            ' The cash amount goes into Value, the column every journal here uses for its main
            ' amount.
            dtRow.Item("Value") = Cash
            dtRow.Item("Discount") = Discount
            dtRow.Item("DebitCredit") = DebitCredit
            dtRow.Item("CurrencyID") = CurrencyID
            dtRow.Item("Reference") = Reference
            dtRow.Item("BankID") = BankID
            dtTransactions.Rows.Add(dtRow)
            ' Bank rows carry both Ledger and BankID; the other add methods leave those columns
            ' DBNull.
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to post to bank journal"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' adds to the Dataset dtTransactions
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="InvoiceNo">invoice no</param>
    ''' <param name="JournalNo"> journal no</param>
    ''' <param name="Value">amount</param>
    ''' <param name="Shipping">amount of shipping</param>
    ''' <param name="CurrencyID">currency</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtGoodsReceiving tables</remarks>
    Public Function addJournalPostSJ(ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal JournalNo As String, ByVal Value As Decimal, ByVal Shipping As Decimal, ByVal CurrencyID As Integer, ByVal TotalTax As Decimal, ByVal ShipMethodID As Integer, ByVal Remaining As Decimal, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "SalesInvoices"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            ' Sales invoice, PJ, PJR and SJR rows are always marked Credit. The caller cannot
            ' choose the side for these journals.
            dtRow.Item("DebitCredit") = "Credit"
            dtRow.Item("JournalNo") = JournalNo
            dtRow.Item("InvoiceNo") = InvoiceNo
            dtRow.Item("Shipping") = Shipping
            dtRow.Item("CurrencyID") = CurrencyID
            dtRow.Item("Tax") = TotalTax
            ' For sales invoice rows the TaxCodeID column holds the ShipMethodID argument, not a
            ' tax code. Code that reads SalesInvoices rows finds the shipping method there.
            dtRow.Item("TaxCodeID") = ShipMethodID
            ' Remaining is set only for sales invoice rows.
            dtRow.Item("Remaining") = Remaining
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to add to sales journal post"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' adds to the Dataset dtTransactions
    ''' </summary>
    ''' <param name="TransactionID">Id of SBD transaction</param>
    ''' <param name="Notes">notes</param>
    ''' <param name="Value">amount</param>
    ''' <param name="AccountID">account</param>
    ''' <param name="InvoiceNo">invoice no</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtSBD tables</remarks>
    Public Function addSalesBadDebtPost(ByVal TransactionID As Integer, ByVal Notes As String, ByVal Value As Decimal, ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "SBD"
            ' Only the two bad-debt methods set TransactionID. For every other journal it stays
            ' DBNull.
            dtRow.Item("TransactionID") = TransactionID
            dtRow.Item("Value") = Value
            dtRow.Item("Notes") = Notes
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("InvoiceNo") = InvoiceNo
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to add  sales bad debt"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' adds to the Dataset dtTransactions
    ''' </summary>
    ''' <param name="TransactionID">id of PBD transaction</param>
    ''' <param name="Notes">notes</param>
    ''' <param name="Value">Amount</param>
    ''' <param name="AccountID">account</param>
    ''' <param name="InvoiceNo">invoice no</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtPIWD tables</remarks>
    Public Function addPurchaseInvoiceWriteDown(ByVal TransactionID As Integer, ByVal Notes As String, ByVal Value As Decimal, ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            ' Rows from this method are tagged PBD and differ from SBD rows only by that journal
            ' name.
            dtRow.Item("JournalName") = "PBD"
            dtRow.Item("TransactionID") = TransactionID
            dtRow.Item("Value") = Value
            dtRow.Item("Notes") = Notes
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("InvoiceNo") = InvoiceNo
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to add purchase invoice write down"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' adds to the Dataset dtTransactions
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="Value">amount</param>
    ''' <param name="Reference">reference field - usually a purchase invoice no</param>
    ''' <param name="DebitCredit">debit or credit</param>
    ''' <param name="JournalNo">journal no</param>
    ''' <param name="UserID">user</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtSLF tables</remarks>
    Public Function addLedgerPostPL(ByVal AccountID As Integer, ByVal Value As Decimal, ByVal Reference As String, ByVal DebitCredit As String, ByVal JournalNo As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "PL"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            dtRow.Item("Reference") = Reference
            dtRow.Item("DebitCredit") = DebitCredit
            dtRow.Item("JournalNo") = JournalNo
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to add to purchase ledger post"
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Sends the staged rows as Table1 and a copy of the payments table as Table2 in one DataSet to
    ''' updateAmtPaid. A failure is logged and returns False.
    ''' </summary>
    Public Function PostandUpdateAmtPaid(ByVal dtLedgerPayments As DataTable, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dsTrans As New DataSet
            Dim dtTransactionsClone As DataTable = dtTransactions.Copy
            ' The copy is named directly, with no throwaway table created first.
            dtTransactionsClone.TableName = "Table1"
            dsTrans.Tables.Add(dtTransactionsClone)
            Dim dtLedgerPaymentsClone As DataTable = dtLedgerPayments.Copy
            dtLedgerPaymentsClone.TableName = "Table2"
            dsTrans.Tables.Add(dtLedgerPaymentsClone)

            Dim tProxy As rem_gen.IglJournalTransactions = CType(Activator.GetObject _
            (GetType(rem_gen.IglJournalTransactions), locationURI), rem_gen.IglJournalTransactions)
            tProxy.updateAmtPaid(dsTrans, UserID, UserS)
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to update journal - transaction failed"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' adds to the Dataset dtTransactions table
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="Value">amount</param>
    ''' <param name="Reference">reference e.g sales invoice no</param>
    ''' <param name="DebitCredit">debit or credit</param>
    ''' <param name="JournalNo">journal no</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtSL tables</remarks>
    Public Function addLedgerPostSL(ByVal AccountID As Integer, ByVal Value As Decimal, ByVal Reference As String, ByVal DebitCredit As String, ByVal JournalNo As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            ' SL rows hold the same columns as PL rows and differ only in the journal name.
            dtRow.Item("JournalName") = "SL"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            dtRow.Item("Reference") = Reference
            dtRow.Item("DebitCredit") = DebitCredit
            dtRow.Item("JournalNo") = JournalNo
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error unable to add to sl post"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' adds tot he Data table dtTransactions
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="InvoiceNo">invoice no</param>
    ''' <param name="JournalNo">journal no</param>
    ''' <param name="Value">amount</param>
    ''' <param name="InputTax">input tax</param>
    ''' <param name="Shipping">shipping cost</param>
    ''' <param name="CurrencyID">currency</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtPJ tables</remarks>
    Public Function addJournalPostPJ(ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal JournalNo As String, ByVal Value As Decimal, ByVal InputTax As Decimal, ByVal Shipping As Decimal, ByVal CurrencyID As Integer, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "PJ"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            dtRow.Item("DebitCredit") = "Credit"
            dtRow.Item("JournalNo") = JournalNo
            dtRow.Item("InvoiceNo") = InvoiceNo
            dtRow.Item("Tax") = InputTax
            dtRow.Item("Shipping") = Shipping
            dtRow.Item("CurrencyID") = CurrencyID
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error - unable to add pj post"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' adds to the Data Table dtTransactions
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="InvoiceNo">invoice no</param>
    ''' <param name="JournalNo">journal no</param>
    ''' <param name="Value">amount</param>
    ''' <param name="InputTax">input tax</param>
    ''' <param name="Shipping">shipping cost</param>
    ''' <param name="CurrencyID">currency id</param>
    ''' <param name="TaxCodeID">tax code id</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtPJR tables</remarks>
    Public Function addJournalPostPJR(ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal JournalNo As String, ByVal Value As Decimal, _
                                      ByVal InputTax As Decimal, ByVal Shipping As Decimal, ByVal Notes As String, ByVal CurrencyID As Integer, ByVal TaxCodeID As Integer, ByVal TaxRate As Decimal, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "PJR"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            ' Notes comes after Shipping in this signature but before Shipping in
            ' addJournalPostSJR. Positional callers must follow each signature separately, because
            ' Decimal and String arguments in swapped places may convert silently or fail.
            dtRow.Item("Notes") = Notes
            dtRow.Item("DebitCredit") = "Credit"
            dtRow.Item("JournalNo") = JournalNo
            dtRow.Item("InvoiceNo") = InvoiceNo
            dtRow.Item("Shipping") = Shipping
            dtRow.Item("Tax") = InputTax
            dtRow.Item("CurrencyID") = CurrencyID
            dtRow.Item("TaxCodeID") = TaxCodeID
            ' TaxRate is set only by the PJR and SJR methods; for other journals it stays DBNull.
            dtRow.Item("TaxRate") = TaxRate
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error - unable to add pjr post "
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' adds to the Data table dtTransactions
    ''' </summary>
    ''' <param name="AccountID">account id</param>
    ''' <param name="InvoiceNo">invoice no</param>
    ''' <param name="JournalNo">Journal no</param>
    ''' <param name="Value">amount</param>
    ''' <param name="OutputTax">output tax</param>
    ''' <param name="Shipping">cost of shipping</param>
    ''' <param name="CurrencyID">currency id</param>
    ''' <param name="TaxCodeID">tax code id</param>
    ''' <param name="UserID">user id</param>
    ''' <param name="UserS">user show</param>
    ''' <returns>boolean</returns>
    ''' <remarks>adds rows for posting into IglJournalTransactions.dtSIR tables</remarks>
    Public Function addJournalPostSJR(ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal JournalNo As String, ByVal Value As Decimal, _
                                      ByVal OutputTax As Decimal, ByVal Notes As String, ByVal Shipping As Decimal, ByVal CurrencyID As Integer, ByVal TaxCodeID As Integer, ByVal TaxRate As Decimal, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dtRow As DataRow = dtTransactions.NewRow
            dtRow.Item("JournalName") = "SJR"
            dtRow.Item("AccountID") = AccountID
            dtRow.Item("Value") = Value
            ' Notes precedes Shipping in this signature, the reverse of addJournalPostPJR.
            dtRow.Item("Notes") = Notes
            dtRow.Item("DebitCredit") = "Credit"
            dtRow.Item("JournalNo") = JournalNo
            dtRow.Item("InvoiceNo") = InvoiceNo
            dtRow.Item("Tax") = OutputTax
            dtRow.Item("Shipping") = Shipping
            dtRow.Item("CurrencyID") = CurrencyID
            dtRow.Item("TaxCodeID") = TaxCodeID
            dtRow.Item("TaxRate") = TaxRate
            dtTransactions.Rows.Add(dtRow)
            dtTransactions.AcceptChanges()
        Catch ex As Exception
            Dim strEr As String = "GL,Error - unable to add sjr post "
            Dim err As New ErrorMsgWrite
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Post to the General journal before posting auto reverse journals
    ''' </summary>
    ''' <param name="transactionID">transaction ID the reversal transaction is copied from</param>
    ''' <param name="dt">Reversal Transaction to use as template for creating reversal</param>
    ''' <param name="pl">p and l account number</param>
    ''' <param name="Description">description of reversal</param>
    ''' <param name="UserID"></param>
    ''' <param name="UserS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function postToGeneralJournal(ByVal transactionID As Integer, ByVal dt As DataTable, ByVal pl As String, ByVal Description As String, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            Dim dsTransactions As New DataSet
            Dim dtTransactionsClone As New DataTable("Table1")
            dtTransactionsClone = dtTransactions.Copy
            dsTransactions.Tables.Add(dtTransactionsClone)
            Dim dtClone As New DataTable
            dtClone = dt.Copy
            dtClone.TableName = "Table2"
            dsTransactions.Tables.Add(dtClone)

            ' This call goes through the IcJgJ interface at the same endpoint as the journal
            ' calls.
            Dim tProxy As rem_gen.IcJgJ = CType(Activator.GetObject _
(GetType(rem_gen.IcJgJ), locationURI), rem_gen.IcJgJ)
            ' transactionID, pl and Description are passed as separate arguments. The template
            ' table goes as Table2 beside the staged rows.
            tProxy.gjTrnLoad(transactionID, dsTransactions, pl, Description, UserID, UserS)
        Catch ex As Exception
            Dim strEr As String = "GL, Error unable to post to general journal"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Update Order Commercial Invoice Lines as invoiced
    ''' </summary>
    ''' <param name="dtInvoiceLines">Datatable containing the invoice order lines</param>
    ''' <param name="InvoiceNo">Commercial Invoice Number</param>
    ''' <param name="UserID">User ID</param>
    ''' <param name="UserS">User Show ID</param>
    ''' <returns>True or false. 
    ''' False indicates update failed</returns>
    ''' <remarks>Datasets are different for different types of invoices</remarks>
    Public Function UpdateOrderLinesAsInvoiced(ByVal dtInvoiceLines As DataTable, ByVal InvoiceNo As String, ByVal dtTax As DataTable, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        Try
            'Create rem_gen.dtDSParameters and add the relevant invoice files to it
            Dim iProxy As rem_gen.Isj
            ' The tables are carried inside this parameter object rather than in a plain DataSet,
            ' together with the invoice number.
            Dim gpDS As New rem_gen.dtDSParameters     'Create Dataset parameter objects to send
            'clones
            Dim dtTransactionsClone As New DataTable("Table1")
            dtTransactionsClone = dtTransactions.Copy
            Dim dtInvoiceLinesClone As New DataTable
            dtInvoiceLinesClone = dtInvoiceLines.Copy
            dtInvoiceLinesClone.TableName = "Table2"
            Dim dtTaxClone As New DataTable
            dtTaxClone = dtTax.Copy
            dtTaxClone.TableName = "Tax"
            ' The order of adding is the staged rows, then the invoice lines as Table2, then the
            ' tax copy as Tax, the same order as PostandUpdateGoodsReceiving.
            gpDS.GeneralPurposeDS.Tables.Add(dtTransactionsClone)
            gpDS.GeneralPurposeDS.Tables.Add(dtInvoiceLinesClone)
            gpDS.GeneralPurposeDS.Tables.Add(dtTaxClone)
            gpDS.GeneralPurpose.AcceptChanges()
            'Invoke the Datasets for the relevant files

            iProxy = CType(Activator.GetObject _
                (GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            ' The invoice number is set on the parameter object before the call so it reaches
            ' InvoiceUpdate along with the tables.
            gpDS.strEntity = InvoiceNo
            iProxy.InvoiceUpdate(gpDS, UserID, UserS)
            ' Reached only when InvoiceUpdate returns without an exception; the outcome of the
            ' remote update is not examined.
            Return True
        Catch ex As Exception
            Dim strEr As String = "GL, Error unable to update order lines as invoiced"
            ErrorMsgWrite.WriteMsg(strEr, ex.Message, True)
            Return False
        End Try
    End Function
End Class
