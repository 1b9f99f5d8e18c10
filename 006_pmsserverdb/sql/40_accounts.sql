-- Procedures of the ledgers and the general ledger (TransactionsDB, sjDB, pjDB, rjDB, cjDB,
-- GLAccDB, AccAdmininstrationDB, curDB and accRptDB). Run after 30_orders.sql.
--
-- How postings flow: the pages stage rows that TransactionsDB writes in one transaction. The sub
-- journals hold the documents in the company's currency (sj_jr_trn sales invoices, pj_jr_trn
-- purchase invoices, sl_pl_jr_rt returns, gl_cj the cash book, gl_tx_trn the tax on them); the
-- customer and supplier ledgers (sl_trn, pl_trn) hold the account's postings in its own currency
-- with the running balance, which sl_acc/pl_acc Bal and Prefix (1 Dr, 2 Cr) follow. Posting a sub
-- journal to the general ledger writes gl_acc_trn rows (with each account's running balance) and
-- marks the documents Posted. The balances, trial balance, profit and loss account, balance
-- sheet and trends read gl_acc_trn; statements read the ledgers; ageing and the payment pages
-- read what is still Remaining of each invoice, which payments, discounts and write-offs reduce.
-- Procedures an adapter's Update runs once per row leave NOCOUNT off.

-- ---------------------------------------------------------------------------------- postings

-- A general ledger posting: the account's balance moves by Amount (Debit adds, Credit takes
-- away) and the posting keeps the balance it leaves.
CREATE PROCEDURE gl_post_insert
    @AccountID int,
    @Amount decimal(19,4),
    @DebitCredit varchar(50),
    @JournalNo varchar(50),
    @Reference varchar(50),
    @DateRaised datetime,
    @plClose varchar(50)
AS
SET NOCOUNT ON
DECLARE @Balance decimal(19,4)
IF NOT EXISTS (SELECT 1 FROM gl_acc WHERE AccountID = @AccountID)
BEGIN
    RAISERROR('gl_post_insert: general ledger account %d does not exist', 16, 1, @AccountID)
    RETURN
END
SELECT TOP 1 @Balance = CASE BalancePrefix WHEN 'Cr' THEN -Balance ELSE Balance END
FROM gl_acc_trn WITH (UPDLOCK) WHERE AccountID = @AccountID ORDER BY TransactionID DESC
SET @Balance = isnull(@Balance, 0) + CASE WHEN @DebitCredit LIKE 'D%' THEN @Amount ELSE -@Amount END
INSERT gl_acc_trn(AccountID, Amount, DebitCredit, JournalNo, Reference, Balance, BalancePrefix, plClose, DateRaised)
VALUES (@AccountID, @Amount, @DebitCredit, isnull(@JournalNo, ''), isnull(@Reference, ''), abs(@Balance),
        CASE WHEN @Balance < 0 THEN 'Cr' ELSE 'Dr' END, isnull(@plClose, ''), isnull(@DateRaised, getdate()))
GO

-- A receipt into or payment out of a bank account, in the company's currency (the cash book);
-- the bank's own general ledger account moves with it, on the cash book's side.
CREATE PROCEDURE gl_cashjournal_insert
    @AccountID int,
    @Ledger varchar(50),
    @JournalNo varchar(50),
    @Amount decimal(19,4),
    @Discount decimal(19,4),
    @DebitCredit varchar(50),
    @CurrencyID int,
    @Reference varchar(50),
    @BankID int
AS
SET NOCOUNT ON
INSERT gl_cj(BankID, AccountID, Ledger, JournalNo, Amount, Discount, DebitCredit, CurrencyID, Reference)
VALUES (isnull(@BankID, 0), @AccountID, isnull(@Ledger, ''), isnull(@JournalNo, ''), isnull(@Amount, 0),
        isnull(@Discount, 0), @DebitCredit, isnull(@CurrencyID, 0), isnull(@Reference, ''))
EXEC gl_post_insert @BankID, @Amount, @DebitCredit, @JournalNo, @Reference, NULL, ''
GO

-- A sales invoice into the sales journal. The amounts come in the customer's currency and are
-- kept in the company's at the currency's rate; Remaining is what the customer still owes on it.
CREATE PROCEDURE sj_invoices_insert
    @AccountID int,
    @InvoiceNo varchar(50),
    @JournalNo varchar(50),
    @Net decimal(19,4),
    @Shipping decimal(19,4),
    @CurrencyID int,
    @TotalTax decimal(19,4),
    @TaxCodeID int,
    @Remaining decimal(19,4)
AS
SET NOCOUNT ON
DECLARE @Rate decimal(19,6)
SELECT @Rate = ConversionRate FROM cp_cur WHERE CurrencyID = @CurrencyID
SET @Rate = isnull(nullif(@Rate, 0), 1)
INSERT sj_jr_trn(AccountID, InvoiceNo, JournalNo, Net, Shipping, TotalTax, Remaining, CurrencyID, ConversionRate, TaxCodeID)
VALUES (@AccountID, @InvoiceNo, isnull(@JournalNo, ''), isnull(@Net, 0) / @Rate, isnull(@Shipping, 0) / @Rate,
        isnull(@TotalTax, 0) / @Rate, isnull(@Remaining, 0) / @Rate, isnull(@CurrencyID, 0), @Rate, isnull(@TaxCodeID, 0))
GO

-- A supplier invoice into the purchase journal, kept as sj_invoices_insert keeps a sales invoice;
-- all of it is outstanding.
CREATE PROCEDURE pj_invoices_insert
    @AccountID int,
    @InvoiceNo varchar(50),
    @JournalNo varchar(50),
    @Net decimal(19,4),
    @InputTax decimal(19,4),
    @Shipping decimal(19,4),
    @CurrencyID int
AS
SET NOCOUNT ON
DECLARE @Rate decimal(19,6)
SELECT @Rate = ConversionRate FROM cp_cur WHERE CurrencyID = @CurrencyID
SET @Rate = isnull(nullif(@Rate, 0), 1)
INSERT pj_jr_trn(AccountID, InvoiceNo, JournalNo, Net, Shipping, InputTax, Remaining, CurrencyID, ConversionRate, TaxCodeID)
SELECT @AccountID, @InvoiceNo, isnull(@JournalNo, ''), isnull(@Net, 0) / @Rate, isnull(@Shipping, 0) / @Rate,
       isnull(@InputTax, 0) / @Rate, (isnull(@Net, 0) + isnull(@Shipping, 0) + isnull(@InputTax, 0)) / @Rate,
       isnull(@CurrencyID, 0), @Rate, isnull(pl.TaxCodeID, 0)
FROM (SELECT 1 AS One) x LEFT JOIN pl_acc pl ON pl.AccountID = @AccountID
GO

-- A credit note (DebitCredit 1, customer) or debit note (0, supplier) into the returns journal;
-- Reference is the note's number.
CREATE PROCEDURE rj_jr_insert
    @AccountID int,
    @Reference varchar(50),
    @JournalNo varchar(50),
    @Net decimal(19,4),
    @Tax decimal(19,4),
    @Shipping decimal(19,4),
    @Notes varchar(250),
    @DebitCredit int,
    @CurrencyID int,
    @TaxCodeID int,
    @TaxRate decimal(19,4)
AS
SET NOCOUNT ON
DECLARE @Rate decimal(19,6)
SELECT @Rate = ConversionRate FROM cp_cur WHERE CurrencyID = @CurrencyID
SET @Rate = isnull(nullif(@Rate, 0), 1)
INSERT sl_pl_jr_rt(AccountID, DebitCredit, Reference, JournalNo, Net, Shipping, Tax, Notes, CurrencyID, ConversionRate,
                   TaxCodeID, TaxRate)
VALUES (@AccountID, @DebitCredit, isnull(@Reference, ''), isnull(@JournalNo, ''), isnull(@Net, 0) / @Rate,
        isnull(@Shipping, 0) / @Rate, isnull(@Tax, 0) / @Rate, isnull(@Notes, ''), isnull(@CurrencyID, 0), @Rate,
        isnull(@TaxCodeID, 0), isnull(@TaxRate, 0))
GO

-- A posting to a customer's ledger (in the customer's currency): Debit adds to what the customer
-- owes, Credit takes from it; sl_acc keeps the balance (Prefix 1 Dr, 2 Cr).
CREATE PROCEDURE sl_ledgerPost
    @AccountID int,
    @Reference varchar(100),
    @Amount decimal(19,4),
    @DebitCredit varchar(50),
    @JournalNo varchar(50)
AS
SET NOCOUNT ON
DECLARE @Balance decimal(19,4)
SELECT @Balance = CASE Prefix WHEN 2 THEN -Bal ELSE Bal END FROM sl_acc WITH (UPDLOCK) WHERE AccountID = @AccountID
IF @Balance IS NULL
BEGIN
    RAISERROR('sl_ledgerPost: customer account %d does not exist', 16, 1, @AccountID)
    RETURN
END
SET @Balance = @Balance + CASE WHEN @DebitCredit LIKE 'D%' THEN @Amount ELSE -@Amount END
INSERT sl_trn(AccountID, Reference, JournalNo, Amount, DebitCredit, Balance, BalancePrefix)
VALUES (@AccountID, isnull(@Reference, ''), isnull(@JournalNo, ''), @Amount, @DebitCredit, abs(@Balance),
        CASE WHEN @Balance < 0 THEN 'Cr' ELSE 'Dr' END)
UPDATE sl_acc SET Bal = abs(@Balance), Prefix = CASE WHEN @Balance < 0 THEN 2 ELSE 1 END, LastUpdated = getdate()
WHERE AccountID = @AccountID
GO

-- A posting to a supplier's ledger, kept as sl_ledgerPost keeps a customer's (a supplier's
-- invoice is a Credit, a payment a Debit).
CREATE PROCEDURE pl_ledgerPost
    @AccountID int,
    @Reference varchar(100),
    @Amount decimal(19,4),
    @DebitCredit varchar(50),
    @JournalNo varchar(50)
AS
SET NOCOUNT ON
DECLARE @Balance decimal(19,4)
SELECT @Balance = CASE Prefix WHEN 2 THEN -Bal ELSE Bal END FROM pl_acc WITH (UPDLOCK) WHERE AccountID = @AccountID
IF @Balance IS NULL
BEGIN
    RAISERROR('pl_ledgerPost: supplier account %d does not exist', 16, 1, @AccountID)
    RETURN
END
SET @Balance = @Balance + CASE WHEN @DebitCredit LIKE 'D%' THEN @Amount ELSE -@Amount END
INSERT pl_trn(AccountID, Reference, JournalNo, Amount, DebitCredit, Balance, BalancePrefix)
VALUES (@AccountID, isnull(@Reference, ''), isnull(@JournalNo, ''), @Amount, @DebitCredit, abs(@Balance),
        CASE WHEN @Balance < 0 THEN 'Cr' ELSE 'Dr' END)
UPDATE pl_acc SET Bal = abs(@Balance), Prefix = CASE WHEN @Balance < 0 THEN 2 ELSE 1 END, LastUpdated = getdate()
WHERE AccountID = @AccountID
GO

-- One line of a general journal (the adapter runs it per line). Dr and Cr come as text, blank
-- meaning nothing.
CREATE PROCEDURE gl_gj_trn_insert
    @DebitCredit varchar(50),
    @TransactionID int,
    @AccountID int,
    @Ledger varchar(50),
    @JournalNo varchar(50),
    @Dr varchar(50),
    @Cr varchar(50),
    @Reference varchar(250),
    @Description varchar(250)
AS
INSERT gl_gj_trn(TransactionID, AccountID, Ledger, JournalNo, DebitCredit, Dr, Cr, Reference, Description)
VALUES (@TransactionID, @AccountID, isnull(@Ledger, ''), isnull(@JournalNo, ''), isnull(@DebitCredit, ''),
        isnull(TRY_CONVERT(decimal(19,4), nullif(ltrim(@Dr), '')), 0), isnull(TRY_CONVERT(decimal(19,4), nullif(ltrim(@Cr), '')), 0),
        isnull(@Reference, ''), isnull(@Description, ''))
GO

-- Marks a sub journal's document as posted to the general ledger (the adapter runs it per
-- document). jrn names the journal: SalesInvoices, PurchaseInvoices, SalesReturns,
-- PurchaseReturns or BankCash.
CREATE PROCEDURE gl_jr_postupdate
    @TransactionID int,
    @jrn varchar(50)
AS
IF @jrn = 'SalesInvoices'
    UPDATE sj_jr_trn SET Posted = 1 WHERE TransactionID = @TransactionID
ELSE IF @jrn = 'PurchaseInvoices'
    UPDATE pj_jr_trn SET Posted = 1 WHERE TransactionID = @TransactionID
ELSE IF @jrn = 'SalesReturns'
    UPDATE sl_pl_jr_rt SET Posted = 1 WHERE TransactionID = @TransactionID AND DebitCredit = 1
ELSE IF @jrn = 'PurchaseReturns'
    UPDATE sl_pl_jr_rt SET Posted = 1 WHERE TransactionID = @TransactionID AND DebitCredit = 0
ELSE IF @jrn = 'BankCash'
    UPDATE gl_cj SET Posted = 1 WHERE TransactionID = @TransactionID
ELSE
    RAISERROR('gl_jr_postupdate: unknown journal %s', 16, 1, @jrn)
GO

-- What a payment (with its discount) pays off an invoice (the adapter runs it per invoice paid):
-- Journal SJ a sales invoice, PJ a purchase invoice; SJR and PJR reverse such a payment. TotalPaid
-- and Discount are in the account's currency, ConversionRate the invoice's.
CREATE PROCEDURE pl_ledgerAmtPaid_update
    @TransactionID int,
    @AccountID int,
    @TotalPaid decimal(19,4),
    @Discount decimal(19,4),
    @ConversionRate decimal(19,6),
    @Journal varchar(50)
AS
DECLARE @Amount decimal(19,4)
SET @Amount = (isnull(@TotalPaid, 0) + isnull(@Discount, 0)) / isnull(nullif(@ConversionRate, 0), 1)
IF @Journal = 'SJ'
    UPDATE sj_jr_trn SET Remaining = Remaining - @Amount WHERE TransactionID = @TransactionID
ELSE IF @Journal = 'SJR'
    UPDATE sj_jr_trn SET Remaining = Remaining + @Amount WHERE TransactionID = @TransactionID
ELSE IF @Journal = 'PJ'
    UPDATE pj_jr_trn SET Remaining = Remaining - @Amount WHERE TransactionID = @TransactionID
ELSE IF @Journal = 'PJR'
    UPDATE pj_jr_trn SET Remaining = Remaining + @Amount WHERE TransactionID = @TransactionID
ELSE
    RAISERROR('pl_ledgerAmtPaid_update: unknown journal %s', 16, 1, @Journal)
GO

-- An invoiced order line's final price, discount and shipping (the adapter runs it per line):
-- the line leaves 'Not_Invoiced' for the invoice's number. UnitPrice comes in the customer's
-- currency; the shipment's charges stay on one line of the invoice.
CREATE PROCEDURE sj_invoicelines_update
    @TransactionID int,
    @UnitPrice decimal(19,4),
    @ItemDiscount decimal(19,4),
    @ShipmentCharges decimal(19,4),
    @InvoiceNo varchar(50),
    @TaxCodeID int
AS
UPDATE o SET UnitPrice = isnull(@UnitPrice, 0) / isnull(nullif(o.ConversionRate, 0), 1),
       ItemDiscount = isnull(@ItemDiscount, 0),
       ShipmentCharges = CASE WHEN EXISTS (SELECT 1 FROM ar_oe_lns x WHERE x.InvoiceNo = @InvoiceNo
                                           AND x.TransactionID <> @TransactionID AND x.ShipmentCharges <> 0)
                              THEN 0 ELSE isnull(@ShipmentCharges, 0) END,
       InvoiceNo = @InvoiceNo
FROM ar_oe_lns o
WHERE o.TransactionID = @TransactionID
GO

-- A received line's price and the purchase invoice it was billed on (the adapter runs it per
-- line; the price comes as text, in the supplier's currency).
CREATE PROCEDURE pj_deliverynote_update
    @TransactionID bigint,
    @UnitPrice varchar(50),
    @PurchaseInvoiceNo varchar(50)
AS
UPDATE ar_lns SET UnitPrice = isnull(TRY_CONVERT(decimal(19,4), @UnitPrice), UnitPrice),
       PurchaseInvoiceNo = isnull(@PurchaseInvoiceNo, '')
WHERE TransactionID = @TransactionID
GO

-- The tax of an invoice or note per tax code (the adapter runs it per code), in the company's
-- currency: InputOutput 1 output tax (sales), 0 input tax (purchases).
CREATE PROCEDURE gl_tx_trn_insert
    @TaxCodeID int,
    @Tax decimal(19,4),
    @Reference varchar(50),
    @JournalNo varchar(50),
    @InputOutput int,
    @DebitCredit varchar(50),
    @CurrencyID int,
    @AccountID int
AS
INSERT gl_tx_trn(TaxCodeID, Tax, Reference, JournalNo, InputOutPut, DebitCredit, CurrencyID, AccountID)
VALUES (@TaxCodeID, isnull(@Tax, 0), isnull(@Reference, ''), isnull(@JournalNo, ''), isnull(@InputOutput, 0),
        isnull(@DebitCredit, ''), isnull(@CurrencyID, 0), isnull(@AccountID, 0))
GO

-- ---------------------------------------------------------------------------------- sales journal

-- The shipping references waiting to be invoiced (Invoiced 0), with the customer, delivery
-- address and currency they are invoiced in, ordered by customer and address.
CREATE PROCEDURE gl_shippingref_load
AS
SET NOCOUNT ON
SELECT o.ShippingRefNo, o.AccountID, isnull(sl.AccountName, '') AS AccountName, isnull(sl.CurrencyID, 0) AS CurrencyID,
       isnull(c.CurrencySymbol, '') AS CurrencySymbol, isnull(sl.TaxCodeID, 0) AS TaxCodeID, o.AddressID,
       max(o.ConversionRate) AS ConversionRate, 0 AS Invoiced, min(o.DateShipped) AS DateShipped
FROM ar_oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
LEFT JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID
WHERE o.InvoiceNo = 'Not_Invoiced'
GROUP BY o.ShippingRefNo, o.AccountID, sl.AccountName, sl.CurrencyID, c.CurrencySymbol, sl.TaxCodeID, o.AddressID
ORDER BY o.AccountID, o.AddressID, o.ShippingRefNo
GO

-- The lines of a shipment still to be invoiced, at the customer's prices, with the item's tax
-- code; the shipment's charges come on its first line.
CREATE PROCEDURE sj_invoicedetails_load
    @ShippingRefNo varchar(50)
AS
SET NOCOUNT ON
SELECT o.TransactionID, o.WorkOrderID, o.CustOrderRef AS CustomerRef, o.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description,
       o.ContractNo, o.OrderQty, CONVERT(decimal(19,4), o.UnitPrice * o.ConversionRate) AS UnitPrice, o.ItemDiscount,
       isnull(ty.OrderType, '') AS OrderType, isnull(tx.TaxCode, '') AS ItemTaxCode, isnull(tx.TaxRate, 0) AS ItemTaxRate,
       isnull(i.ItemTaxCodeID, 0) AS ItemTaxCodeID, isnull(sh.ShipMethod, '') AS ShipMethod, o.DateShipped,
       o.ShipmentCharges, o.ShippingRefNo
FROM ar_oe_lns o
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
LEFT JOIN gl_tx tx ON i.ItemTaxCodeID = tx.TaxCodeID
LEFT JOIN oe_ty ty ON o.ItemOrderTypeID = ty.OrderTypeID
LEFT JOIN sh_methods sh ON o.ShipMethodID = sh.ShipMethodID
WHERE o.ShippingRefNo = @ShippingRefNo AND o.InvoiceNo = 'Not_Invoiced'
ORDER BY CASE WHEN o.ShipmentCharges <> 0 THEN 0 ELSE 1 END, o.TransactionID
GO

-- The lines billed on an invoice: Ledger 'SL' a sales invoice's shipped lines (at the customer's
-- prices), 'PL' a purchase invoice's received lines (at the supplier's). Table 1 the account's
-- currency symbol.
CREATE PROCEDURE sl_pl_lines_invoiceno
    @AccountID int,
    @InvoiceNo varchar(50),
    @Ledger varchar(50)
AS
SET NOCOUNT ON
IF @Ledger = 'PL'
BEGIN
    SELECT a.DateCompleted AS DateReceived, a.PurchaseReference AS PurchaseOrder, a.ItemNumber,
           isnull(i.ItemDesc, 'n.a.') AS ItemDescription, a.PurchaseContractNo AS ContractNo, a.OrderQtyReceived,
           a.UnitPrice, CONVERT(decimal(19,4), a.OrderQtyReceived * a.UnitPrice) AS LineTotal, a.AdviceNoteNo AS DeliveryNote,
           isnull(i.ItemTaxCodeID, 0) AS TaxCodeID, a.TransactionID
    FROM ar_lns a
    LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
    WHERE a.Source = CONVERT(varchar(50), @AccountID) AND a.PurchaseInvoiceNo = @InvoiceNo
    ORDER BY a.TransactionID
    SELECT isnull(c.CurrencySymbol, '') AS CurrencySymbol, isnull(c.ConversionRate, 1) AS ConversionRate
    FROM (SELECT 1 AS One) x LEFT JOIN pl_acc pl ON pl.AccountID = @AccountID LEFT JOIN cp_cur c ON pl.CurrencyID = c.CurrencyID
END
ELSE
BEGIN
    SELECT o.DateShipped, o.ShippingRefNo, o.WorkOrderID, o.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS ItemDescription,
           o.ContractNo, o.CustOrderRef, o.OrderQty, CONVERT(decimal(19,4), o.UnitPrice * o.ConversionRate) AS UnitPrice,
           o.ItemDiscount, isnull(tx.TaxCode, '') AS TaxCode, isnull(i.ItemTaxCodeID, 0) AS TaxCodeID,
           CONVERT(decimal(19,4), o.OrderQty * o.UnitPrice * o.ConversionRate * (1 - o.ItemDiscount / 100)) AS LineTotal,
           o.TransactionID
    FROM ar_oe_lns o
    LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
    LEFT JOIN gl_tx tx ON i.ItemTaxCodeID = tx.TaxCodeID
    WHERE o.AccountID = @AccountID AND o.InvoiceNo = @InvoiceNo
    ORDER BY o.ShippingRefNo, o.TransactionID
    SELECT isnull(c.CurrencySymbol, '') AS CurrencySymbol, isnull(c.ConversionRate, 1) AS ConversionRate
    FROM (SELECT 1 AS One) x LEFT JOIN sl_acc sl ON sl.AccountID = @AccountID LEFT JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID
END
GO

-- The sales journal between the dates, in the company's currency, with what is still owed and
-- whether each invoice is posted to the general ledger.
CREATE PROCEDURE sj_invoices_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT s.TransactionID, s.DateRaised AS [Date], s.AccountID, isnull(sl.AccountName, '') AS AccountName, s.InvoiceNo, s.JournalNo,
       s.Net, s.Shipping, s.TotalTax AS Tax, s.Net + s.Shipping + s.TotalTax AS Gross, s.Remaining, s.ConversionRate,
       isnull(c.CurrencySymbol, '') AS CurrencySymbol, s.Posted
FROM sj_jr_trn s
LEFT JOIN sl_acc sl ON s.AccountID = sl.AccountID
LEFT JOIN cp_cur c ON s.CurrencyID = c.CurrencyID
WHERE s.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY s.TransactionID
GO

-- A customer's (AccountID 0: every customer's) invoices with something still owed, raised at
-- least tillDays days ago, in the customer's currency; Paid starts at 0 for the payment the page
-- allocates to them. Table 1 the totals per customer.
CREATE PROCEDURE sj_os_invoices_load
    @AccountID int,
    @tillDays int
AS
SET NOCOUNT ON
SELECT s.TransactionID, s.DateRaised AS [Date], s.AccountID, isnull(sl.AccountName, '') AS AccountName, s.InvoiceNo,
       CONVERT(decimal(19,4), (s.Net + s.Shipping + s.TotalTax) * s.ConversionRate) AS OriginalAmount,
       CONVERT(decimal(19,4), 0) AS Paid,
       CONVERT(decimal(19,4), s.Remaining * s.ConversionRate) AS Remaining, datediff(day, s.DateRaised, getdate()) AS Days,
       s.ConversionRate, CONVERT(decimal(19,4), s.Net * s.ConversionRate) AS Net,
       CONVERT(decimal(19,4), s.TotalTax * s.ConversionRate) AS Tax, CONVERT(decimal(19,4), s.Shipping * s.ConversionRate) AS Shipping,
       s.JournalNo
FROM sj_jr_trn s
LEFT JOIN sl_acc sl ON s.AccountID = sl.AccountID
WHERE (@AccountID = 0 OR s.AccountID = @AccountID) AND s.Remaining > 0.00005
  AND datediff(day, s.DateRaised, getdate()) >= isnull(@tillDays, 0)
ORDER BY s.AccountID, s.DateRaised
SELECT s.AccountID, isnull(sl.AccountName, '') AS AccountName, count(*) AS Invoices,
       CONVERT(decimal(19,4), sum(s.Remaining * s.ConversionRate)) AS Remaining
FROM sj_jr_trn s
LEFT JOIN sl_acc sl ON s.AccountID = sl.AccountID
WHERE (@AccountID = 0 OR s.AccountID = @AccountID) AND s.Remaining > 0.00005
  AND datediff(day, s.DateRaised, getdate()) >= isnull(@tillDays, 0)
GROUP BY s.AccountID, sl.AccountName
ORDER BY s.AccountID
GO

-- A customer's statement: the ledger postings between the dates (or, with
-- ShowFromLastZeroBalance 1, since the balance was last nothing), with the balance after each
-- (BalanceDec and BalancePrefix; Balance is left for the page to fill). Dr and Cr are text, as
-- the page blanks the zero ones. Table 1 the account's current balance.
CREATE PROCEDURE sl_ledgerlog_load
    @AccountID int,
    @fromDate datetime,
    @tillDate datetime,
    @ShowFromLastZeroBalance int
AS
SET NOCOUNT ON
DECLARE @From int
IF @ShowFromLastZeroBalance = 1
    SELECT @From = isnull(max(TransactionID), 0) + 1 FROM sl_trn
    WHERE AccountID = @AccountID AND Balance = 0 AND DateRaised <= @tillDate
SELECT t.TransactionID, t.DateRaised AS [Date], t.Reference, t.JournalNo,
       CONVERT(varchar(50), CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount ELSE 0 END) AS Dr,
       CONVERT(varchar(50), CASE WHEN t.DebitCredit LIKE 'D%' THEN 0 ELSE t.Amount END) AS Cr,
       CONVERT(varchar(50), '') AS Balance, t.BalancePrefix, t.Balance AS BalanceDec
FROM sl_trn t
WHERE t.AccountID = @AccountID AND t.DateRaised <= @tillDate
  AND ((@ShowFromLastZeroBalance = 1 AND t.TransactionID >= @From)
       OR (isnull(@ShowFromLastZeroBalance, 0) <> 1 AND t.DateRaised >= @fromDate))
ORDER BY t.TransactionID
SELECT sl.AccountID, sl.AccountName, CASE sl.Prefix WHEN 1 THEN 'Dr' ELSE 'Cr' END AS BalancePrefix, sl.Bal AS Balance,
       isnull(c.CurrencySymbol, '') AS CurrencySymbol
FROM sl_acc sl LEFT JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID
WHERE sl.AccountID = @AccountID
GO

-- ---------------------------------------------------------------------------------- purchase journal

-- The lines received from a supplier under one advice note (DeliveryNote; empty: every line not
-- yet billed), at the supplier's prices, with the purchase invoice each has been billed on ('' until
-- then). ItemDescription and Description2 are the item's own and its supplier's descriptions.
CREATE PROCEDURE pj_delivery_load
    @AccountID int,
    @DeliveryNote varchar(50)
AS
SET NOCOUNT ON
SELECT a.TransactionID, a.PurchaseReference AS PurchaseOrder, a.JobNo, a.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS ItemDescription,
       isnull(i.SupplierDesc, '') AS Description2, a.PurchaseContractNo AS ContractNo, a.OrderQtyReceived, a.UnitPrice,
       isnull(i.ItemTaxCodeID, 0) AS ItemTaxCodeID, a.PurchaseInvoiceNo, a.DateCompleted AS DateReceived,
       a.AdviceNoteNo AS DeliveryNote, isnull(sh.ShipMethod, '') AS ShipMethod
FROM ar_lns a
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
LEFT JOIN sh_methods sh ON a.ShipMethodID = sh.ShipMethodID
WHERE a.BuildBuyStock = 1 AND a.Source = CONVERT(varchar(50), @AccountID)
  AND ((isnull(@DeliveryNote, '') = '' AND a.PurchaseInvoiceNo = '') OR a.AdviceNoteNo = @DeliveryNote)
ORDER BY a.TransactionID
GO

-- The lines received from a supplier billed on one purchase invoice.
CREATE PROCEDURE pl_delivery_InvoiceNo
    @AccountID int,
    @InvoiceNo varchar(50)
AS
SET NOCOUNT ON
SELECT a.TransactionID, a.PurchaseReference AS PurchaseOrder, a.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description,
       a.OrderQtyReceived, a.UnitPrice, a.AdviceNoteNo AS DeliveryNote, a.DateCompleted AS DateReceived
FROM ar_lns a
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
WHERE a.Source = CONVERT(varchar(50), @AccountID) AND a.PurchaseInvoiceNo = @InvoiceNo
ORDER BY a.TransactionID
GO

-- The purchase journal between the dates, as sj_invoices_load.
CREATE PROCEDURE pj_invoices_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT p.TransactionID, p.DateRaised AS [Date], p.AccountID, isnull(pl.AccountName, '') AS AccountName, p.InvoiceNo, p.JournalNo,
       p.Net, p.Shipping, p.InputTax AS Tax, p.Net + p.Shipping + p.InputTax AS Gross, p.Remaining, p.ConversionRate,
       isnull(c.CurrencySymbol, '') AS CurrencySymbol, p.Posted
FROM pj_jr_trn p
LEFT JOIN pl_acc pl ON p.AccountID = pl.AccountID
LEFT JOIN cp_cur c ON p.CurrencyID = c.CurrencyID
WHERE p.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY p.TransactionID
GO

-- A supplier's (AccountID 0: every supplier's) invoices still to be paid, as sj_os_invoices_load.
CREATE PROCEDURE pj_os_invoices_load
    @AccountID int,
    @tillDays int
AS
SET NOCOUNT ON
SELECT p.TransactionID, p.DateRaised AS [Date], p.AccountID, isnull(pl.AccountName, '') AS AccountName, p.InvoiceNo,
       CONVERT(decimal(19,4), (p.Net + p.Shipping + p.InputTax) * p.ConversionRate) AS OriginalAmount,
       CONVERT(decimal(19,4), 0) AS Paid,
       CONVERT(decimal(19,4), p.Remaining * p.ConversionRate) AS Remaining, datediff(day, p.DateRaised, getdate()) AS Days,
       p.ConversionRate, CONVERT(decimal(19,4), p.Net * p.ConversionRate) AS Net,
       CONVERT(decimal(19,4), p.InputTax * p.ConversionRate) AS Tax, CONVERT(decimal(19,4), p.Shipping * p.ConversionRate) AS Shipping,
       p.JournalNo
FROM pj_jr_trn p
LEFT JOIN pl_acc pl ON p.AccountID = pl.AccountID
WHERE (@AccountID = 0 OR p.AccountID = @AccountID) AND p.Remaining > 0.00005
  AND datediff(day, p.DateRaised, getdate()) >= isnull(@tillDays, 0)
ORDER BY p.AccountID, p.DateRaised
SELECT p.AccountID, isnull(pl.AccountName, '') AS AccountName, count(*) AS Invoices,
       CONVERT(decimal(19,4), sum(p.Remaining * p.ConversionRate)) AS Remaining
FROM pj_jr_trn p
LEFT JOIN pl_acc pl ON p.AccountID = pl.AccountID
WHERE (@AccountID = 0 OR p.AccountID = @AccountID) AND p.Remaining > 0.00005
  AND datediff(day, p.DateRaised, getdate()) >= isnull(@tillDays, 0)
GROUP BY p.AccountID, pl.AccountName
ORDER BY p.AccountID
GO

-- A supplier's balance and what it is made of: table 0 the balance, table 1 the invoices still to
-- be paid (pjDB adds the account's tax codes as a further table).
CREATE PROCEDURE pl_balance_load
    @AccountID int
AS
SET NOCOUNT ON
SELECT pl.AccountID, pl.AccountName, CASE pl.Prefix WHEN 1 THEN 'Dr' ELSE 'Cr' END AS Prefix, pl.Bal, pl.CreditLimit,
       pl.CurrencyID, isnull(c.CurrencySymbol, '') AS CurrencySymbol, isnull(c.ConversionRate, 1) AS ConversionRate
FROM pl_acc pl LEFT JOIN cp_cur c ON pl.CurrencyID = c.CurrencyID
WHERE pl.AccountID = @AccountID
SELECT p.TransactionID, p.DateRaised AS [Date], p.InvoiceNo, CONVERT(decimal(19,4), p.Remaining * p.ConversionRate) AS Remaining
FROM pj_jr_trn p
WHERE p.AccountID = @AccountID AND p.Remaining > 0.00005
ORDER BY p.DateRaised
GO

-- A supplier's statement, as sl_ledgerlog_load.
CREATE PROCEDURE pl_ledgerlog_load
    @AccountID int,
    @fromDate datetime,
    @tillDate datetime,
    @ShowFromLastZeroBalance int
AS
SET NOCOUNT ON
DECLARE @From int
IF @ShowFromLastZeroBalance = 1
    SELECT @From = isnull(max(TransactionID), 0) + 1 FROM pl_trn
    WHERE AccountID = @AccountID AND Balance = 0 AND DateRaised <= @tillDate
SELECT t.TransactionID, t.DateRaised AS [Date], t.Reference, t.JournalNo,
       CONVERT(varchar(50), CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount ELSE 0 END) AS Dr,
       CONVERT(varchar(50), CASE WHEN t.DebitCredit LIKE 'D%' THEN 0 ELSE t.Amount END) AS Cr,
       CONVERT(varchar(50), '') AS Balance, t.BalancePrefix, t.Balance AS BalanceDec
FROM pl_trn t
WHERE t.AccountID = @AccountID AND t.DateRaised <= @tillDate
  AND ((@ShowFromLastZeroBalance = 1 AND t.TransactionID >= @From)
       OR (isnull(@ShowFromLastZeroBalance, 0) <> 1 AND t.DateRaised >= @fromDate))
ORDER BY t.TransactionID
SELECT pl.AccountID, pl.AccountName, CASE pl.Prefix WHEN 1 THEN 'Dr' ELSE 'Cr' END AS BalancePrefix, pl.Bal AS Balance,
       isnull(c.CurrencySymbol, '') AS CurrencySymbol
FROM pl_acc pl LEFT JOIN cp_cur c ON pl.CurrencyID = c.CurrencyID
WHERE pl.AccountID = @AccountID
GO

-- ---------------------------------------------------------------------------------- returns

-- The returns journal between the dates: DebitCredit 1 credit notes, 0 debit notes, in the
-- company's currency.
CREATE PROCEDURE rj_jr_load
    @fromDate datetime,
    @tillDate datetime,
    @DebitCredit int
AS
SET NOCOUNT ON
SELECT r.TransactionID, r.DateRaised AS [Date], r.AccountID,
       isnull(CASE WHEN r.DebitCredit = 1 THEN sl.AccountName ELSE pl.AccountName END, '') AS Account,
       r.Reference, r.JournalNo, r.Net, r.Shipping, r.Tax, r.Net + r.Shipping + r.Tax AS Gross, isnull(tx.TaxCode, '') AS TaxCode,
       r.TaxRate, r.ConversionRate, r.Notes, r.Posted
FROM sl_pl_jr_rt r
LEFT JOIN sl_acc sl ON r.AccountID = sl.AccountID
LEFT JOIN pl_acc pl ON r.AccountID = pl.AccountID
LEFT JOIN gl_tx tx ON r.TaxCodeID = tx.TaxCodeID
WHERE r.DebitCredit = @DebitCredit AND r.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY r.TransactionID
GO

-- One item of a return (the adapter runs it per item). With a transaction type and a location
-- the stock moves: goods a customer returns are credited to it, goods sent back to a supplier
-- debited from it.
CREATE PROCEDURE rj_jr_items_insert
    @Reference varchar(50),
    @AccountID int,
    @ItemNumber varchar(50),
    @Qty int,
    @Notes varchar(250),
    @SupplierCustomer int,
    @StoreName varchar(50),
    @StoreLocation varchar(50),
    @UserID int,
    @TransactionTypeID int
AS
INSERT rj_jr_items(Reference, AccountID, ItemNumber, Qty, Notes, SupplierCustomer, StoreName, StoreLocation,
                   TransactionTypeID, UserID)
VALUES (isnull(@Reference, ''), @AccountID, @ItemNumber, @Qty, isnull(@Notes, ''), isnull(@SupplierCustomer, 0),
        isnull(@StoreName, ''), isnull(@StoreLocation, ''), isnull(@TransactionTypeID, 0), @UserID)
IF isnull(@TransactionTypeID, 0) > 0 AND isnull(@StoreLocation, '') <> '' AND @Qty > 0
BEGIN
    DECLARE @LogType varchar(50), @Ref varchar(50)
    SET @LogType = CASE WHEN EXISTS (SELECT 1 FROM sl_acc WHERE AccountID = @AccountID)
                             AND NOT EXISTS (SELECT 1 FROM pl_acc WHERE AccountID = @AccountID)
                        THEN 'Credit' ELSE 'Debit' END
    SET @Ref = 'Return ' + isnull(@Reference, '')
    EXEC inv_dc @ItemNumber, @LogType, @Qty, @StoreLocation, @TransactionTypeID, @UserID, @Ref, 0, 0
END
GO

-- The items returned by or to an account (AccountID 0: any) between the dates; SupplierCustomer
-- above 0 only that kind of return.
CREATE PROCEDURE rj_jr_items_load
    @AccountID int,
    @fromDate datetime,
    @tillDate datetime,
    @SupplierCustomer int
AS
SET NOCOUNT ON
SELECT r.DateRaised AS [Date], r.Reference, r.AccountID, r.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, r.Qty,
       r.Notes, r.StoreName AS Warehouse, r.StoreLocation AS Location, isnull(u.UserName, '') AS UserName
FROM rj_jr_items r
LEFT JOIN inv_in i ON r.ItemNumber = i.ItemNumber
LEFT JOIN us_users u ON r.UserID = u.UserID
WHERE (@AccountID = 0 OR r.AccountID = @AccountID) AND r.DateRaised BETWEEN @fromDate AND @tillDate
  AND (isnull(@SupplierCustomer, 0) = 0 OR r.SupplierCustomer = @SupplierCustomer)
ORDER BY r.DateRaised
GO

-- ---------------------------------------------------------------------------------- cash book and journals

-- A bank account's cash book between the dates, in the company's currency. Ledger is 3 for a
-- customer, 2 a supplier, 1 a general ledger account; Dr the money received, Cr paid out (as
-- text, blank for none).
CREATE PROCEDURE gl_cjr_load
    @BankID int,
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT j.TransactionID, j.DateRaised AS [Date], j.AccountID,
       isnull(CASE j.Ledger WHEN 'SL' THEN sl.AccountName WHEN 'PL' THEN pl.AccountName ELSE g.AccountName END, '') AS Account,
       CASE j.Ledger WHEN 'SL' THEN 3 WHEN 'PL' THEN 2 ELSE 1 END AS Ledger, j.Reference, j.JournalNo,
       CASE WHEN j.DebitCredit LIKE 'D%' THEN CONVERT(varchar(50), j.Amount) ELSE '' END AS Dr,
       CASE WHEN j.DebitCredit LIKE 'D%' THEN '' ELSE CONVERT(varchar(50), j.Amount) END AS Cr,
       j.Discount, j.Amount, j.DebitCredit, j.BankID, j.Posted, isnull(nullif(c.ConversionRate, 0), 1) AS ConversionRate
FROM gl_cj j
LEFT JOIN sl_acc sl ON j.Ledger = 'SL' AND j.AccountID = sl.AccountID
LEFT JOIN pl_acc pl ON j.Ledger = 'PL' AND j.AccountID = pl.AccountID
LEFT JOIN gl_acc g ON j.Ledger NOT IN ('SL', 'PL') AND j.AccountID = g.AccountID
LEFT JOIN cp_cur c ON j.CurrencyID = c.CurrencyID
WHERE j.BankID = @BankID AND j.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY j.TransactionID
GO

-- Reconciling a bank account: table 0 its general ledger postings between the dates with the
-- running balance, table 1 the cash book entries of the period whose other side is not yet
-- posted, table 2 the balance at the start and at the end of the period.
CREATE PROCEDURE gl_cjr_recon_load
    @AccountID int,
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT t.TransactionID, t.DateRaised AS [Date], t.JournalNo, t.Reference,
       CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount ELSE 0 END AS Dr,
       CASE WHEN t.DebitCredit LIKE 'D%' THEN 0 ELSE t.Amount END AS Cr, t.Balance, t.BalancePrefix
FROM gl_acc_trn t
WHERE t.AccountID = @AccountID AND t.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY t.TransactionID
SELECT j.TransactionID, j.DateRaised AS [Date], j.Ledger, j.AccountID, j.Reference, j.JournalNo, j.Amount, j.Discount,
       j.DebitCredit
FROM gl_cj j
WHERE j.BankID = @AccountID AND j.Posted = 0 AND j.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY j.TransactionID
SELECT isnull((SELECT TOP 1 CASE BalancePrefix WHEN 'Cr' THEN -Balance ELSE Balance END FROM gl_acc_trn
               WHERE AccountID = @AccountID AND DateRaised < @fromDate ORDER BY TransactionID DESC), 0) AS OpeningBalance,
       isnull((SELECT TOP 1 CASE BalancePrefix WHEN 'Cr' THEN -Balance ELSE Balance END FROM gl_acc_trn
               WHERE AccountID = @AccountID AND DateRaised <= @tillDate ORDER BY TransactionID DESC), 0) AS ClosingBalance
GO

-- The general journals posted between the dates: table 0 their lines with the account's name and
-- its balance after the posting (the ledgers keep the posting as 'GJ' and the journal number,
-- the line as its ledger code 'gl', 'bl', 'sl' or 'pl' and the number); Ledger is 1 on a
-- general ledger (or bank) account's line, which the page opens, else 0. Table 1 one row per
-- journal with its totals.
CREATE PROCEDURE gl_gj_trn_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT j.TransactionID, j.DateRaised, j.JournalNo, j.AccountID,
       isnull(CASE j.Ledger WHEN 'sl' THEN sl.AccountName WHEN 'pl' THEN pl.AccountName ELSE g.AccountName END, '') AS Account,
       CASE WHEN j.Ledger IN ('gl', 'bl') THEN 1 ELSE 0 END AS Ledger, j.DebitCredit, j.Dr, j.Cr, j.Reference, j.Description,
       isnull(b.Balance, '') AS Balance
FROM gl_gj_trn j
LEFT JOIN gl_acc g ON j.AccountID = g.AccountID
LEFT JOIN sl_acc sl ON j.AccountID = sl.AccountID
LEFT JOIN pl_acc pl ON j.AccountID = pl.AccountID
OUTER APPLY (SELECT TOP 1 CONVERT(varchar(50), t.Balance) + ' ' + t.BalancePrefix AS Balance
             FROM (SELECT TransactionID, Balance, BalancePrefix FROM gl_acc_trn
                   WHERE j.Ledger IN ('gl', 'bl') AND AccountID = j.AccountID AND JournalNo = 'GJ' + substring(j.JournalNo, 3, 50)
                   UNION ALL
                   SELECT TransactionID, Balance, BalancePrefix FROM sl_trn
                   WHERE j.Ledger = 'sl' AND AccountID = j.AccountID AND JournalNo = 'GJ' + substring(j.JournalNo, 3, 50)
                   UNION ALL
                   SELECT TransactionID, Balance, BalancePrefix FROM pl_trn
                   WHERE j.Ledger = 'pl' AND AccountID = j.AccountID AND JournalNo = 'GJ' + substring(j.JournalNo, 3, 50)) t
             ORDER BY t.TransactionID DESC) b
WHERE j.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY j.TransactionID, j.LineID
SELECT j.TransactionID, min(j.DateRaised) AS [Date], max(j.JournalNo) AS JournalNo, max(j.Description) AS Description,
       sum(j.Dr) AS Dr, sum(j.Cr) AS Cr
FROM gl_gj_trn j
WHERE j.DateRaised BETWEEN @fromDate AND @tillDate
GROUP BY j.TransactionID
ORDER BY j.TransactionID
GO

-- One line of a journal template (the adapter runs it per line; Dr and Cr come as text).
CREATE PROCEDURE gl_gj_temp_insert
    @DebitCredit varchar(50),
    @TransactionID int,
    @AccountID int,
    @Ledger varchar(50),
    @Dr varchar(50),
    @Cr varchar(50),
    @Reference varchar(250),
    @ConversionRate decimal(19,6)
AS
INSERT gl_gj_template(TransactionID, AccountID, Ledger, DebitCredit, Dr, Cr, ConversionRate, Reference)
VALUES (@TransactionID, @AccountID, isnull(@Ledger, ''), isnull(@DebitCredit, ''),
        isnull(TRY_CONVERT(decimal(19,4), nullif(ltrim(@Dr), '')), 0), isnull(TRY_CONVERT(decimal(19,4), nullif(ltrim(@Cr), '')), 0),
        isnull(nullif(@ConversionRate, 0), 1), isnull(@Reference, ''))
GO

-- A journal template's lines, in the shape the journal entry page keeps them (Dr and Cr as text).
CREATE PROCEDURE gl_gj_temp_load
    @TransactionID int
AS
SET NOCOUNT ON
SELECT t.TransactionID, t.AccountID, isnull(g.AccountName, '') AS AccountName, '' AS JournalNo,
       CASE WHEN t.Dr <> 0 THEN CONVERT(varchar(50), t.Dr) ELSE '' END AS Dr,
       CASE WHEN t.Cr <> 0 THEN CONVERT(varchar(50), t.Cr) ELSE '' END AS Cr,
       t.Reference, t.ConversionRate, t.Ledger, t.DebitCredit
FROM gl_gj_template t
LEFT JOIN gl_acc g ON t.AccountID = g.AccountID
WHERE t.TransactionID = @TransactionID
ORDER BY t.LineID
GO

-- One line of a batch (bank payments) template (the adapter runs it per line).
CREATE PROCEDURE gl_bl_temp_insert
    @TransactionID int,
    @AccountID int,
    @Value decimal(19,4),
    @TaxCodeID int,
    @Reference varchar(50),
    @Method varchar(50)
AS
INSERT gl_gj_template(TransactionID, AccountID, Value, TaxCodeID, Method, Reference)
VALUES (@TransactionID, @AccountID, isnull(@Value, 0), isnull(@TaxCodeID, 0), isnull(@Method, ''), isnull(@Reference, ''))
GO

-- A batch template's lines, in the shape the bank payments page keeps them, with each line's tax
-- code and rate (Tax is worked out again by the page).
CREATE PROCEDURE gl_bl_temp_load
    @TransactionID int
AS
SET NOCOUNT ON
SELECT t.AccountID, isnull(g.AccountName, '') AS Account, t.Value, t.Method, t.Reference, t.TaxCodeID,
       isnull(tx.TaxCode, '') AS TaxCode, CONVERT(decimal(19,4), 0) AS Tax, isnull(tx.TaxRate, 0) AS TaxRate
FROM gl_gj_template t
LEFT JOIN gl_acc g ON t.AccountID = g.AccountID
LEFT JOIN gl_tx tx ON t.TaxCodeID = tx.TaxCodeID
WHERE t.TransactionID = @TransactionID
ORDER BY t.LineID
GO

-- ---------------------------------------------------------------------------------- general ledger accounts

-- Table 0 the account types with the range of numbers each covers, table 1 the currencies,
-- table 2 the defaults.
CREATE PROCEDURE gl_attributes_load
AS
SET NOCOUNT ON
SELECT TypeID, TypeDesc, LowerLimit, UpperLimit,
       TypeDesc + '  (' + CONVERT(varchar(20), LowerLimit) + ' - ' + CONVERT(varchar(20), UpperLimit) + ')' AS AccountRange,
       DateRaised
FROM gl_acc_type ORDER BY LowerLimit
SELECT CurrencyID, Currency, CurrencySymbol, BaseCurrency, ConversionRate, LastUpdated FROM cp_cur ORDER BY Currency
SELECT DefaultID, Description FROM gl_acc_defaults ORDER BY Description
GO

-- A new general ledger account under the number the user chose.
CREATE PROCEDURE gl_acc_insert
    @AccountID int,
    @AccountName varchar(50),
    @AccountTypeID int
AS
SET NOCOUNT ON
IF EXISTS (SELECT 1 FROM gl_acc WHERE AccountID = @AccountID)
BEGIN
    RAISERROR('gl_acc_insert: general ledger account %d exists already', 16, 1, @AccountID)
    RETURN
END
INSERT gl_acc(AccountID, AccountName, AccountTypeID) VALUES (@AccountID, @AccountName, @AccountTypeID)
GO

-- An account's postings between the dates with the balance after each; table 1 its balance at
-- the start of the period and now.
CREATE PROCEDURE gl_ledgerLog_load
    @AccountID int,
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT t.TransactionID, t.DateRaised AS [Date], t.JournalNo, t.Reference,
       CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount ELSE 0 END AS Dr,
       CASE WHEN t.DebitCredit LIKE 'D%' THEN 0 ELSE t.Amount END AS Cr, t.Balance, t.BalancePrefix
FROM gl_acc_trn t
WHERE t.AccountID = @AccountID AND t.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY t.TransactionID
SELECT g.AccountID, g.AccountName,
       isnull((SELECT TOP 1 t.Balance FROM gl_acc_trn t WHERE t.AccountID = g.AccountID AND t.DateRaised < @fromDate
               ORDER BY t.TransactionID DESC), 0) AS OpeningBalance,
       isnull((SELECT TOP 1 t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID AND t.DateRaised < @fromDate
               ORDER BY t.TransactionID DESC), '') AS OpeningPrefix,
       isnull((SELECT TOP 1 t.Balance FROM gl_acc_trn t WHERE t.AccountID = g.AccountID ORDER BY t.TransactionID DESC), 0) AS Balance,
       isnull((SELECT TOP 1 t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID ORDER BY t.TransactionID DESC), '') AS BalancePrefix
FROM gl_acc g
WHERE g.AccountID = @AccountID
GO

-- The attributes page edits the account types (list 'gl_acc_type': Description, and CodeID1 and
-- CodeID2 the range of numbers) and the defaults (list 'gl_defaults').
CREATE PROCEDURE admin_attribute_gl_update
    @AttributeTypeID int,
    @Attribute varchar(50),
    @Description varchar(50),
    @CodeID1 int,
    @CodeID2 int
AS
SET NOCOUNT ON
IF @Attribute = 'gl_acc_type'
    UPDATE gl_acc_type SET TypeDesc = @Description, LowerLimit = @CodeID1, UpperLimit = @CodeID2 WHERE TypeID = @AttributeTypeID
ELSE IF @Attribute = 'gl_defaults'
    UPDATE gl_acc_defaults SET Description = @Description WHERE DefaultID = @AttributeTypeID
ELSE
    RAISERROR('admin_attribute_gl_update: unknown attribute list %s', 16, 1, @Attribute)
GO

-- An account type or default no account uses any more.
CREATE PROCEDURE admin_attribute_gl_delete
    @AttributeTypeID int,
    @Attribute varchar(50)
AS
SET NOCOUNT ON
IF @Attribute = 'gl_acc_type'
BEGIN
    IF EXISTS (SELECT 1 FROM gl_acc WHERE AccountTypeID = @AttributeTypeID)
        RAISERROR('admin_attribute_gl_delete: accounts of this type exist', 16, 1)
    ELSE
        DELETE gl_acc_type WHERE TypeID = @AttributeTypeID
END
ELSE IF @Attribute = 'gl_defaults'
BEGIN
    UPDATE gl_acc SET DefaultID = 1 WHERE DefaultID = @AttributeTypeID
    DELETE gl_acc_defaults WHERE DefaultID = @AttributeTypeID
END
ELSE
    RAISERROR('admin_attribute_gl_delete: unknown attribute list %s', 16, 1, @Attribute)
GO

-- ---------------------------------------------------------------------------------- currencies

-- A new currency; its rate comes as text. A new base currency ('Yes') takes over from the old
-- one. Returns its CurrencyID.
CREATE PROCEDURE cur_insert
    @Currency varchar(50),
    @CurrencySymbol varchar(50),
    @BaseCurrency varchar(50),
    @ConversionRate varchar(50)
AS
SET NOCOUNT ON
IF @BaseCurrency = 'Yes'
    UPDATE cp_cur SET BaseCurrency = 'No', LastUpdated = getdate() WHERE BaseCurrency = 'Yes'
INSERT cp_cur(Currency, CurrencySymbol, BaseCurrency, ConversionRate)
VALUES (@Currency, @CurrencySymbol, isnull(@BaseCurrency, 'No'), isnull(TRY_CONVERT(decimal(19,6), @ConversionRate), 1))
SELECT CONVERT(int, SCOPE_IDENTITY()) AS CurrencyID
GO

CREATE PROCEDURE cur_update
    @CurrencyID int,
    @CurrencySymbol varchar(50),
    @Currency varchar(50),
    @ConversionRate varchar(50),
    @BaseCurrency varchar(50)
AS
SET NOCOUNT ON
IF @BaseCurrency = 'Yes'
    UPDATE cp_cur SET BaseCurrency = 'No', LastUpdated = getdate() WHERE BaseCurrency = 'Yes' AND CurrencyID <> @CurrencyID
UPDATE cp_cur SET Currency = @Currency, CurrencySymbol = @CurrencySymbol, BaseCurrency = isnull(@BaseCurrency, 'No'),
       ConversionRate = isnull(TRY_CONVERT(decimal(19,6), @ConversionRate), ConversionRate), LastUpdated = getdate()
WHERE CurrencyID = @CurrencyID
GO

-- ---------------------------------------------------------------------------------- reports

-- The general ledger's activity between the dates per account: the debits and credits posted
-- (as text, '0.00' for none); ShowAll 1 lists the accounts without any too.
CREATE PROCEDURE gl_rpt_gl_load
    @fromDate datetime,
    @tillDate datetime,
    @ShowAll int
AS
SET NOCOUNT ON
SELECT max(t.DateRaised) AS [Date], g.AccountID, g.AccountName AS Account,
       CONVERT(varchar(50), CONVERT(decimal(19,2), isnull(sum(CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount END), 0))) AS [Sum Dr],
       CONVERT(varchar(50), CONVERT(decimal(19,2), isnull(sum(CASE WHEN t.DebitCredit LIKE 'D%' THEN NULL ELSE t.Amount END), 0))) AS [Sum Cr]
FROM gl_acc g
LEFT JOIN gl_acc_trn t ON t.AccountID = g.AccountID AND t.DateRaised BETWEEN @fromDate AND @tillDate
GROUP BY g.AccountID, g.AccountName
HAVING @ShowAll = 1 OR count(t.TransactionID) > 0
ORDER BY g.AccountID
GO

-- The trial balance: every account's balance now, in the Dr or Cr column (text, blank on the other
-- side); table 1 the totals. AccountID is text, as the page's totals row leaves it blank.
CREATE PROCEDURE gl_rpt_trialb_load
AS
SET NOCOUNT ON
SELECT CONVERT(varchar(50), g.AccountID) AS AccountID, isnull(ty.TypeDesc, '') AS Category, g.AccountName AS Account,
       CASE WHEN b.BalancePrefix = 'Dr' THEN CONVERT(varchar(50), b.Balance) ELSE '' END AS Dr,
       CASE WHEN b.BalancePrefix = 'Cr' THEN CONVERT(varchar(50), b.Balance) ELSE '' END AS Cr,
       b.Balance AS ClosingBalance, b.BalancePrefix
FROM gl_acc g
JOIN gl_acc_type ty ON g.AccountTypeID = ty.TypeID
CROSS APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
WHERE b.Balance <> 0
ORDER BY g.AccountID
SELECT isnull(sum(CASE WHEN b.BalancePrefix = 'Dr' THEN b.Balance END), 0) AS SumDr,
       isnull(sum(CASE WHEN b.BalancePrefix = 'Cr' THEN b.Balance END), 0) AS SumCr
FROM gl_acc g
CROSS APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
GO

-- What is waiting to be posted to the general ledger: table 0 the documents of each sub journal
-- not yet posted and their value (company's currency), table 1 the bank accounts (type 9) with
-- their balance.
CREATE PROCEDURE gl_rpt_ledgerpost_rpt
AS
SET NOCOUNT ON
SELECT 'Sales Invoices' AS Journal, count(*) AS Documents, isnull(sum(Net + Shipping + TotalTax), 0) AS [Value]
FROM sj_jr_trn WHERE Posted = 0
UNION ALL
SELECT 'Purchase Invoices', count(*), isnull(sum(Net + Shipping + InputTax), 0) FROM pj_jr_trn WHERE Posted = 0
UNION ALL
SELECT 'Credit Notes', count(*), isnull(sum(Net + Shipping + Tax), 0) FROM sl_pl_jr_rt WHERE Posted = 0 AND DebitCredit = 1
UNION ALL
SELECT 'Debit Notes', count(*), isnull(sum(Net + Shipping + Tax), 0) FROM sl_pl_jr_rt WHERE Posted = 0 AND DebitCredit = 0
UNION ALL
SELECT 'Cash Book', count(*), isnull(sum(Amount), 0) FROM gl_cj WHERE Posted = 0
SELECT g.AccountID, g.AccountName AS Account, isnull(b.Balance, 0) AS Balance, isnull(b.BalancePrefix, '') AS BalancePrefix
FROM gl_acc g
OUTER APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
WHERE g.AccountTypeID = 9
ORDER BY g.AccountID
GO

-- The profit and loss account from the balances now (each year's are closed to the ProfitLoss
-- account): sales, the direct costs (Tag DP), closing stock (CS, at the company's valuation of the
-- stock held) and cost of sales (COS), gross profit (GP), the overheads and net profit (NP), with
-- headings (H1). An account row carries its ClosingBalance and BalancePrefix; Dr and Cr are text.
-- Table 1 the closing stock value.
CREATE PROCEDURE gl_rpt_prls_load
AS
SET NOCOUNT ON
DECLARE @Stock decimal(19,4), @Method varchar(10), @DPDr decimal(19,4), @DPCr decimal(19,4), @GP decimal(19,4), @NP decimal(19,4)
DECLARE @Bal TABLE (AccountID int, Account varchar(50), TypeID int, Category varchar(50), Balance decimal(19,4), Prefix varchar(50))
DECLARE @Rows TABLE (Seq int IDENTITY(1,1), Category varchar(50), AccountID int, Account varchar(50), Dr varchar(50),
                     Cr varchar(50), ClosingBalance decimal(19,4), BalancePrefix varchar(50), Tag varchar(20))
SELECT TOP 1 @Method = ValMethod FROM cp_dt ORDER BY AccountID
SELECT @Stock = isnull(sum(Value), 0) FROM inv_stock_value(isnull(@Method, 'avg'))
INSERT @Bal
SELECT g.AccountID, g.AccountName, g.AccountTypeID, ty.TypeDesc, b.Balance, b.BalancePrefix
FROM gl_acc g
JOIN gl_acc_type ty ON g.AccountTypeID = ty.TypeID
CROSS APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
WHERE g.AccountTypeID IN (6, 7, 8) AND b.Balance <> 0
SELECT @DPDr = isnull(sum(CASE WHEN Prefix = 'Dr' THEN Balance END), 0), @DPCr = isnull(sum(CASE WHEN Prefix = 'Cr' THEN Balance END), 0)
FROM @Bal WHERE TypeID = 7
SELECT @GP = isnull(sum(CASE WHEN Prefix = 'Cr' THEN Balance ELSE -Balance END), 0) + @Stock FROM @Bal WHERE TypeID IN (6, 7)
SELECT @NP = isnull(sum(CASE WHEN Prefix = 'Cr' THEN Balance ELSE -Balance END), 0) + @Stock FROM @Bal
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag) VALUES ('Sales', 0, '', '', '', 0, '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
SELECT Account, AccountID, Account, CASE WHEN Prefix = 'Dr' THEN CONVERT(varchar(50), Balance) ELSE '' END,
       CASE WHEN Prefix = 'Cr' THEN CONVERT(varchar(50), Balance) ELSE '' END, Balance, Prefix, ''
FROM @Bal WHERE TypeID = 6 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag) VALUES ('Cost of Sales', 0, '', '', '', 0, '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
SELECT Account, AccountID, Account, CASE WHEN Prefix = 'Dr' THEN CONVERT(varchar(50), Balance) ELSE '' END,
       CASE WHEN Prefix = 'Cr' THEN CONVERT(varchar(50), Balance) ELSE '' END, Balance, Prefix, 'DP'
FROM @Bal WHERE TypeID = 7 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
VALUES ('Closing Stock', 0, 'Closing Stock', '', CONVERT(varchar(50), @Stock), @Stock, 'Cr', 'CS')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
VALUES ('Cost of Sales', 0, 'Cost of Sales', CONVERT(varchar(50), @Stock + @DPDr - @DPCr), '', @Stock + @DPDr - @DPCr, '', 'COS')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
VALUES ('Gross Profit', 0, 'Gross Profit', '', CONVERT(varchar(50), @GP), 0, '', 'GP')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag) VALUES ('Overheads', 0, '', '', '', 0, '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
SELECT Account, AccountID, Account, CASE WHEN Prefix = 'Dr' THEN CONVERT(varchar(50), Balance) ELSE '' END,
       CASE WHEN Prefix = 'Cr' THEN CONVERT(varchar(50), Balance) ELSE '' END, Balance, Prefix, ''
FROM @Bal WHERE TypeID = 8 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag)
VALUES ('Net Profit', 0, 'Net Profit', '', CONVERT(varchar(50), @NP), 0, '', 'NP')
SELECT Category, AccountID, Account, Dr, Cr, ClosingBalance, BalancePrefix, Tag FROM @Rows ORDER BY Seq
SELECT @Stock AS ClosingStockValue
GO

-- The trading account: the sales and direct cost accounts with closing stock and gross profit,
-- as the first part of gl_rpt_prls_load; table 1 the closing stock value.
CREATE PROCEDURE gl_rpt_trading_load
AS
SET NOCOUNT ON
DECLARE @Stock decimal(19,4), @Method varchar(10), @GP decimal(19,4)
DECLARE @Bal TABLE (AccountID int, Account varchar(50), TypeID int, Balance decimal(19,4), Prefix varchar(50))
SELECT TOP 1 @Method = ValMethod FROM cp_dt ORDER BY AccountID
SELECT @Stock = isnull(sum(Value), 0) FROM inv_stock_value(isnull(@Method, 'avg'))
INSERT @Bal
SELECT g.AccountID, g.AccountName, g.AccountTypeID, b.Balance, b.BalancePrefix
FROM gl_acc g
CROSS APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
WHERE g.AccountTypeID IN (6, 7) AND b.Balance <> 0
SELECT @GP = isnull(sum(CASE WHEN Prefix = 'Cr' THEN Balance ELSE -Balance END), 0) + @Stock FROM @Bal
SELECT d.Category, d.AccountID, d.Account, d.Dr, d.Cr, d.ClosingBalance, d.BalancePrefix, d.Tag
FROM (SELECT CASE TypeID WHEN 6 THEN 1 ELSE 2 END AS Part, AccountID AS Sort, Account AS Category, AccountID, Account,
             CASE WHEN Prefix = 'Dr' THEN CONVERT(varchar(50), Balance) ELSE '' END AS Dr,
             CASE WHEN Prefix = 'Cr' THEN CONVERT(varchar(50), Balance) ELSE '' END AS Cr,
             Balance AS ClosingBalance, Prefix AS BalancePrefix, CASE TypeID WHEN 7 THEN 'DP' ELSE '' END AS Tag
      FROM @Bal
      UNION ALL
      SELECT 3, 0, 'Closing Stock', 0, 'Closing Stock', '', CONVERT(varchar(50), @Stock), @Stock, 'Cr', 'CS'
      UNION ALL
      SELECT 4, 0, 'Gross Profit', 0, 'Gross Profit', '', CONVERT(varchar(50), @GP), 0, '', 'GP') d
ORDER BY d.Part, d.Sort
SELECT @Stock AS ClosingStockValue
GO

-- The balance sheet from the balances now: fixed assets, current assets with closing stock (CS)
-- and their total (CATOTAL), current liabilities and the working capital (WORKINGCAPITAL), long
-- term liabilities and the net assets (NETASSETS), then capital and reserves with the profit
-- not yet closed to them. Dr and Cr are text; a total is in Dr. Table 1 the closing stock value.
CREATE PROCEDURE gl_rpt_balsh_load
AS
SET NOCOUNT ON
DECLARE @Stock decimal(19,4), @Method varchar(10), @FA decimal(19,4), @CA decimal(19,4), @CL decimal(19,4), @LTL decimal(19,4),
        @Other decimal(19,4), @Profit decimal(19,4)
DECLARE @Bal TABLE (AccountID int, Account varchar(50), TypeID int, Signed decimal(19,4))
DECLARE @Rows TABLE (Seq int IDENTITY(1,1), Category varchar(50), AccountID int, Account varchar(50), Dr varchar(50),
                     Cr varchar(50), Tag varchar(20))
SELECT TOP 1 @Method = ValMethod FROM cp_dt ORDER BY AccountID
SELECT @Stock = isnull(sum(Value), 0) FROM inv_stock_value(isnull(@Method, 'avg'))
INSERT @Bal
SELECT g.AccountID, g.AccountName, g.AccountTypeID, CASE b.BalancePrefix WHEN 'Cr' THEN -b.Balance ELSE b.Balance END
FROM gl_acc g
CROSS APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
WHERE b.Balance <> 0
SELECT @FA = isnull(sum(CASE WHEN TypeID = 1 THEN Signed END), 0),
       @CA = isnull(sum(CASE WHEN TypeID IN (2, 9) THEN Signed END), 0) + @Stock,
       @CL = -isnull(sum(CASE WHEN TypeID = 3 THEN Signed END), 0),
       @LTL = -isnull(sum(CASE WHEN TypeID = 4 THEN Signed END), 0),
       @Other = isnull(sum(CASE WHEN TypeID NOT BETWEEN 1 AND 9 THEN Signed END), 0),
       @Profit = -isnull(sum(CASE WHEN TypeID IN (6, 7, 8) THEN Signed END), 0) + @Stock
FROM @Bal
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Fixed Assets', 0, '', '', '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
SELECT Account, AccountID, Account, CASE WHEN Signed >= 0 THEN CONVERT(varchar(50), Signed) ELSE '' END,
       CASE WHEN Signed < 0 THEN CONVERT(varchar(50), -Signed) ELSE '' END, ''
FROM @Bal WHERE TypeID = 1 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Current Assets', 0, '', '', '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
SELECT Account, AccountID, Account, CASE WHEN Signed >= 0 THEN CONVERT(varchar(50), Signed) ELSE '' END,
       CASE WHEN Signed < 0 THEN CONVERT(varchar(50), -Signed) ELSE '' END, ''
FROM @Bal WHERE TypeID IN (2, 9) ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Closing Stock', 0, 'Closing Stock', CONVERT(varchar(50), @Stock), '', 'CS')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Total Current Assets', 0, '', CONVERT(varchar(50), @CA), '', 'CATOTAL')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Current Liabilities', 0, '', '', '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
SELECT Account, AccountID, Account, CASE WHEN Signed > 0 THEN CONVERT(varchar(50), Signed) ELSE '' END,
       CASE WHEN Signed <= 0 THEN CONVERT(varchar(50), -Signed) ELSE '' END, ''
FROM @Bal WHERE TypeID = 3 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Working Capital', 0, '', CONVERT(varchar(50), @CA - @CL), '', 'WORKINGCAPITAL')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Long Term Liabilities', 0, '', '', '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
SELECT Account, AccountID, Account, CASE WHEN Signed > 0 THEN CONVERT(varchar(50), Signed) ELSE '' END,
       CASE WHEN Signed <= 0 THEN CONVERT(varchar(50), -Signed) ELSE '' END, ''
FROM @Bal WHERE TypeID = 4 OR TypeID NOT BETWEEN 1 AND 9 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
VALUES ('Net Assets', 0, '', CONVERT(varchar(50), @FA + @CA - @CL - @LTL + @Other), '', 'NETASSETS')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag) VALUES ('Capital and Reserves', 0, '', '', '', 'H1')
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
SELECT Account, AccountID, Account, CASE WHEN Signed > 0 THEN CONVERT(varchar(50), Signed) ELSE '' END,
       CASE WHEN Signed <= 0 THEN CONVERT(varchar(50), -Signed) ELSE '' END, ''
FROM @Bal WHERE TypeID = 5 ORDER BY AccountID
INSERT @Rows(Category, AccountID, Account, Dr, Cr, Tag)
VALUES ('Profit and Loss', 0, 'Profit and Loss', CASE WHEN @Profit < 0 THEN CONVERT(varchar(50), -@Profit) ELSE '' END,
        CASE WHEN @Profit >= 0 THEN CONVERT(varchar(50), @Profit) ELSE '' END, '')
SELECT Category, AccountID, Account, Dr, Cr, Tag FROM @Rows ORDER BY Seq
SELECT @Stock AS ClosingStockValue
GO

-- One account's balance now.
CREATE PROCEDURE gl_rpt_bal
    @AccountID int
AS
SET NOCOUNT ON
SELECT g.AccountID, g.AccountName, isnull(b.Balance, 0) AS Balance, isnull(b.BalancePrefix, '') AS BalancePrefix
FROM gl_acc g
OUTER APPLY (SELECT TOP 1 t.Balance, t.BalancePrefix FROM gl_acc_trn t WHERE t.AccountID = g.AccountID
             ORDER BY t.TransactionID DESC) b
WHERE g.AccountID = @AccountID
GO

-- The accounts of one type: what was posted to each in the period and in the year to its end
-- (from yrStart), with the balance now.
CREATE PROCEDURE gl_rpt_stat
    @fromDate datetime,
    @tillDate datetime,
    @yrStart datetime,
    @AccountTypeID int
AS
SET NOCOUNT ON
SELECT g.AccountID, g.AccountName AS Account,
       isnull(sum(CASE WHEN t.DateRaised >= @fromDate AND t.DebitCredit LIKE 'D%' THEN t.Amount END), 0) AS [Period Dr],
       isnull(sum(CASE WHEN t.DateRaised >= @fromDate AND t.DebitCredit NOT LIKE 'D%' THEN t.Amount END), 0) AS [Period Cr],
       isnull(sum(CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount END), 0) AS [Year Dr],
       isnull(sum(CASE WHEN t.DebitCredit NOT LIKE 'D%' THEN t.Amount END), 0) AS [Year Cr],
       isnull(max(b.Balance), 0) AS Balance, isnull(max(b.BalancePrefix), '') AS BalancePrefix
FROM gl_acc g
LEFT JOIN gl_acc_trn t ON t.AccountID = g.AccountID AND t.DateRaised BETWEEN @yrStart AND @tillDate AND t.plClose = ''
OUTER APPLY (SELECT TOP 1 x.Balance, x.BalancePrefix FROM gl_acc_trn x WHERE x.AccountID = g.AccountID
             ORDER BY x.TransactionID DESC) b
WHERE g.AccountTypeID = @AccountTypeID
GROUP BY g.AccountID, g.AccountName
ORDER BY g.AccountID
GO

-- A sub journal per month between the dates (who: sj sales invoices, pj purchase invoices, rjsl
-- credit notes, rjpl debit notes; AccountID 0 every account): the documents (Invoiced) and their
-- net, shipping and tax in the company's currency. MonthName is the chart's axis.
CREATE PROCEDURE gl_rpt_trends
    @fromDate datetime,
    @tillDate datetime,
    @who varchar(50),
    @AccountID int
AS
SET NOCOUNT ON
SELECT left(datename(month, min(d.DateRaised)), 3) + ' ' + CONVERT(varchar(4), year(min(d.DateRaised))) AS MonthName,
       count(*) AS Invoiced, CONVERT(decimal(19,2), sum(d.Net)) AS NetValue, CONVERT(decimal(19,2), sum(d.Shipping)) AS Shipping,
       CONVERT(decimal(19,2), sum(d.Tax)) AS Tax
FROM (SELECT AccountID, DateRaised, Net, Shipping, TotalTax AS Tax FROM sj_jr_trn WHERE @who = 'sj'
      UNION ALL SELECT AccountID, DateRaised, Net, Shipping, InputTax FROM pj_jr_trn WHERE @who = 'pj'
      UNION ALL SELECT AccountID, DateRaised, Net, Shipping, Tax FROM sl_pl_jr_rt WHERE @who = 'rjsl' AND DebitCredit = 1
      UNION ALL SELECT AccountID, DateRaised, Net, Shipping, Tax FROM sl_pl_jr_rt WHERE @who = 'rjpl' AND DebitCredit = 0) d
WHERE d.DateRaised BETWEEN @fromDate AND @tillDate AND (@AccountID = 0 OR d.AccountID = @AccountID)
GROUP BY year(d.DateRaised), month(d.DateRaised)
ORDER BY year(d.DateRaised), month(d.DateRaised)
GO

-- As gl_rpt_trends, per day.
CREATE PROCEDURE gl_rpt_trends_days
    @fromDate datetime,
    @tillDate datetime,
    @who varchar(50),
    @AccountID int
AS
SET NOCOUNT ON
SELECT CONVERT(varchar(10), min(d.DateRaised), 120) AS MonthName,
       count(*) AS Invoiced, CONVERT(decimal(19,2), sum(d.Net)) AS NetValue, CONVERT(decimal(19,2), sum(d.Shipping)) AS Shipping,
       CONVERT(decimal(19,2), sum(d.Tax)) AS Tax
FROM (SELECT AccountID, DateRaised, Net, Shipping, TotalTax AS Tax FROM sj_jr_trn WHERE @who = 'sj'
      UNION ALL SELECT AccountID, DateRaised, Net, Shipping, InputTax FROM pj_jr_trn WHERE @who = 'pj'
      UNION ALL SELECT AccountID, DateRaised, Net, Shipping, Tax FROM sl_pl_jr_rt WHERE @who = 'rjsl' AND DebitCredit = 1
      UNION ALL SELECT AccountID, DateRaised, Net, Shipping, Tax FROM sl_pl_jr_rt WHERE @who = 'rjpl' AND DebitCredit = 0) d
WHERE d.DateRaised BETWEEN @fromDate AND @tillDate AND (@AccountID = 0 OR d.AccountID = @AccountID)
GROUP BY CONVERT(date, d.DateRaised)
ORDER BY CONVERT(date, d.DateRaised)
GO

-- A general ledger account's debits and credits per month between the dates (MonthName the
-- chart's axis).
CREATE PROCEDURE gl_rpt_accountid_trends
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT left(datename(month, min(t.DateRaised)), 3) + ' ' + CONVERT(varchar(4), year(min(t.DateRaised))) AS MonthName,
       CONVERT(decimal(19,2), isnull(sum(CASE WHEN t.DebitCredit LIKE 'D%' THEN t.Amount END), 0)) AS Debits,
       CONVERT(decimal(19,2), isnull(sum(CASE WHEN t.DebitCredit NOT LIKE 'D%' THEN t.Amount END), 0)) AS Credits
FROM gl_acc_trn t
WHERE t.AccountID = @AccountID AND t.DateRaised BETWEEN @fromDate AND @tillDate
GROUP BY year(t.DateRaised), month(t.DateRaised)
ORDER BY year(t.DateRaised), month(t.DateRaised)
GO

-- The job costs booked to works orders completed between the dates, per job cost type, of one
-- plant (PlantID 0: all).
CREATE PROCEDURE accounts_rpt_plant_jobcosts_load
    @PlantID int,
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT ty.Code, ty.TypeDC AS CodeDescription, sum(d.Qty) AS Qty, CONVERT(decimal(19,4), sum(d.Qty * d.Unit * d.UnitCost)) AS Amount
FROM ar_lns_dc d
JOIN inv_dc_type ty ON d.CodeID = ty.TypeID
WHERE d.DateRaised BETWEEN @fromDate AND @tillDate AND (@PlantID = 0 OR d.PlantID = @PlantID)
GROUP BY ty.Code, ty.TypeDC
ORDER BY ty.Code
GO

-- The cash book entries of one ledger between the dates: Ledger 'sl' the customers' receipts,
-- 'pl' the suppliers' payments, in the company's currency, with the bank they went through. Dr
-- (money in) and Cr (money out) are text, '0.0000' on the other side, as the pages total and
-- blank them.
CREATE PROCEDURE gl_sl_pl_bk_amounts
    @fromDate datetime,
    @tillDate datetime,
    @Ledger varchar(50)
AS
SET NOCOUNT ON
SELECT j.TransactionID, j.DateRaised AS [Date], j.AccountID,
       isnull(CASE WHEN j.Ledger = 'SL' THEN sl.AccountName ELSE pl.AccountName END, '') AS Account, j.Reference, j.JournalNo,
       CONVERT(varchar(50), CASE WHEN j.DebitCredit LIKE 'D%' THEN j.Amount ELSE CONVERT(decimal(19,4), 0) END) AS Dr,
       CONVERT(varchar(50), CASE WHEN j.DebitCredit LIKE 'D%' THEN CONVERT(decimal(19,4), 0) ELSE j.Amount END) AS Cr, j.Discount,
       isnull(nullif(c.ConversionRate, 0), 1) AS ConversionRate, isnull(b.AccountName, '') AS Bank, j.Posted
FROM gl_cj j
LEFT JOIN sl_acc sl ON j.Ledger = 'SL' AND j.AccountID = sl.AccountID
LEFT JOIN pl_acc pl ON j.Ledger = 'PL' AND j.AccountID = pl.AccountID
LEFT JOIN cp_cur c ON j.CurrencyID = c.CurrencyID
LEFT JOIN gl_acc b ON j.BankID = b.AccountID
WHERE j.Ledger = upper(@Ledger) AND j.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY j.TransactionID
GO

-- The invoices written off between the dates, in the account's currency (the page divides by
-- ConversionRate).
CREATE PROCEDURE gl_rpt_bd
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT b.DateRaised AS [Date], b.AccountID,
       isnull(CASE WHEN b.Ledger = 1 THEN sl.AccountName ELSE pl.AccountName END, '') AS Account,
       CASE WHEN b.Ledger = 1 THEN 'Sales' ELSE 'Purchases' END AS Ledger, b.InvoiceNo, b.BadDebtValue AS BadDebt,
       isnull(nullif(c.ConversionRate, 0), 1) AS ConversionRate, isnull(c.CurrencySymbol, '') AS CurrencySymbol, b.Notes
FROM gl_bd_lg b
LEFT JOIN sl_acc sl ON b.AccountID = sl.AccountID
LEFT JOIN pl_acc pl ON b.AccountID = pl.AccountID
LEFT JOIN cp_cur c ON b.CurrencyID = c.CurrencyID
WHERE b.DateRaised BETWEEN @fromDate AND @tillDate
ORDER BY b.DateRaised
GO

-- The tax charged (InputOutput 1, on sales) or paid (0, on purchases) between the dates per tax
-- code, in the company's currency (notes and refunds count against it).
CREATE PROCEDURE gl_rpt_tx
    @fromDate datetime,
    @tillDate datetime,
    @InputOutput int
AS
SET NOCOUNT ON
SELECT tx.TaxCodeID, tx.TaxCode, tx.TaxRate, tx.Description, count(*) AS Documents,
       CONVERT(decimal(19,4), sum(CASE WHEN (@InputOutput = 1 AND g.DebitCredit LIKE 'C%') OR (@InputOutput = 0 AND g.DebitCredit LIKE 'D%')
                                       THEN g.Tax ELSE -g.Tax END)) AS Tax
FROM gl_tx_trn g
JOIN gl_tx tx ON g.TaxCodeID = tx.TaxCodeID
WHERE g.DateRaised BETWEEN @fromDate AND @tillDate AND g.InputOutPut = @InputOutput
GROUP BY tx.TaxCodeID, tx.TaxCode, tx.TaxRate, tx.Description
ORDER BY tx.TaxCode
GO

-- The items that carry a tax code, with BuildBuy as its text (frmInvRatesDLG adds a mapped item
-- with the item dialog's Build or Buy).
CREATE PROCEDURE gl_rpt_txInv
    @TaxCodeID int
AS
SET NOCOUNT ON
SELECT i.ItemNumber, i.ItemDesc AS ItemDescription, isnull(bb.BuildBuy, '') AS BuildBuy,
       isnull(ty.ItemType, '') AS Category
FROM inv_in i
LEFT JOIN inv_bb bb ON i.BuildBuy = bb.BuildBuyID
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
WHERE i.ItemTaxCodeID = @TaxCodeID
ORDER BY i.ItemNumber
GO

-- Ageing of what is still owed, in the company's currency, by days outstanding (Days the chart's
-- axis): journal 3 the customers' invoices (Debtors), 2 the suppliers' (Creditors), 99 both.
-- AccountID 0 means every account.
CREATE PROCEDURE gl_rpt_age_invoices
    @AccountID int,
    @journal int
AS
SET NOCOUNT ON
SELECT b.Days,
       CONVERT(decimal(19,2), isnull(sum(CASE WHEN d.Ledger = 3 THEN d.Remaining END), 0)) AS Debtors,
       CONVERT(decimal(19,2), isnull(sum(CASE WHEN d.Ledger = 2 THEN d.Remaining END), 0)) AS Creditors
FROM (SELECT 1 AS Bucket, '0-30' AS Days UNION ALL SELECT 2, '31-60' UNION ALL SELECT 3, '61-90' UNION ALL SELECT 4, '90+') b
LEFT JOIN (SELECT 3 AS Ledger, AccountID, Remaining, datediff(day, DateRaised, getdate()) AS Age FROM sj_jr_trn
           WHERE Remaining > 0.00005 AND @journal IN (3, 99)
           UNION ALL
           SELECT 2, AccountID, Remaining, datediff(day, DateRaised, getdate()) FROM pj_jr_trn
           WHERE Remaining > 0.00005 AND @journal IN (2, 99)) d
       ON (@AccountID = 0 OR d.AccountID = @AccountID)
      AND b.Bucket = CASE WHEN d.Age <= 30 THEN 1 WHEN d.Age <= 60 THEN 2 WHEN d.Age <= 90 THEN 3 ELSE 4 END
GROUP BY b.Bucket, b.Days
ORDER BY b.Bucket
GO
