-- Procedures of sales orders, quotations, shipping, purchasing, receiving and production
-- planning (oeDB, ShippingDB, poDB, recDB, PlnUpdatesDB, PlnReportsDB, WorkCentresDB and masDB).
-- Run after 01_tables.sql, 10_company.sql and 20_inventory.sql.
--
-- How an order moves: order entry writes the sales order lines (oe_lns) and one job per line in
-- the order book (pro_cur, JobNo = the line's WorkOrderID). Planning builds it (works order) or
-- buys it (purchase order released to a supplier and received), or reserves it against a stock
-- order; stock made, received or picked for the line is allocated to its job (inv_sa). Shipping
-- issues the allocated stock and moves the line to ar_oe_lns with a shipping reference and
-- InvoiceNo 'Not_Invoiced', which the sales invoice page then loads. Goods received are written
-- to ar_lns with the supplier's advice note, which the purchase invoice page then loads.
-- Procedures an adapter's Update runs once per row, and shipping_update whose row count the
-- server checks, leave NOCOUNT off.

-- ---------------------------------------------------------------------------------- order entry

-- Table 0 the sales order line types in name order (the page indexes them by a view sorted on
-- OrderType), table 1 the ship methods with their standard charge (Both, the two as the
-- attributes page and the ship-methods report list them).
CREATE PROCEDURE oe_attributes_load
AS
SET NOCOUNT ON
SELECT OrderTypeID, OrderType FROM oe_ty ORDER BY OrderType
SELECT ShipMethodID, ShipMethod, StdCharge, ShipMethod + '  ' + ltrim(str(StdCharge, 10, 2)) AS Both
FROM sh_methods ORDER BY ShipMethod
GO

-- The next sales order (or job) number, from the company's counter. The caller passes an account
-- (the company's or a customer's); the counter is the company's either way.
CREATE PROCEDURE oe_jobno
    @AccountID int
AS
SET NOCOUNT ON
DECLARE @No int, @Prefix varchar(50)
UPDATE cp_dt SET @No = oeIDS, @Prefix = oePrefix, oeIDS = oeIDS + 1
WHERE AccountID = (SELECT min(AccountID) FROM cp_dt)
IF @No IS NULL
BEGIN
    RAISERROR('oe_jobno: the company record is not set up', 16, 1)
    RETURN
END
SELECT isnull(@Prefix, '') + CONVERT(varchar(20), @No) AS WorkOrderID
GO

-- The prices the customer can be sold the item at, in the customer's currency: its active
-- contracts first (PriceType 'Contract'), then the item's price breaks.
CREATE PROCEDURE oe_contract_check
    @AccountID int,
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
DECLARE @Rate decimal(19,6)
SELECT @Rate = c.ConversionRate FROM sl_acc sl JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID WHERE sl.AccountID = @AccountID
SET @Rate = isnull(nullif(@Rate, 0), 1)
SELECT 'Contract' AS PriceType, c.ContractNo, c.MinQty, c.UnitPrice, c.LeadTime, c.EffectiveFrom, c.EffectiveTill, c.Notes
FROM cu_con c
WHERE c.AccountID = @AccountID AND c.ItemNumber = @ItemNumber AND c.StatusID = 22
  AND c.EffectiveFrom <= getdate()
  AND isnull(TRY_CONVERT(datetime, nullif(c.EffectiveTill, '')), '99991231') >= CONVERT(date, getdate())
UNION ALL
SELECT isnull(t.PriceType, 'Standard'), '', sp.QtyBreak, CONVERT(decimal(19,4), sp.UnitPrice * @Rate), sp.LeadTime,
       NULL, '', ''
FROM inv_sp sp
LEFT JOIN inv_sp_ty t ON sp.PriceTypeID = t.PriceTypeID
WHERE sp.ItemNumber = @ItemNumber
ORDER BY ContractNo DESC, MinQty
GO

-- One sales order line (the adapter runs it per row) and its job in the order book. The price
-- comes in the customer's currency and is kept in the company's; the item's average value is
-- kept as its build or buy cost. A bought item's job gets the item's default supplier.
CREATE PROCEDURE oe_insert_work_order
    @AccountID int,
    @UserID int,
    @ItemDiscount decimal(19,4),
    @ItemNumber varchar(50),
    @ItemOrderTypeID int,
    @ContractNo varchar(50),
    @OrderQty int,
    @UnitPrice decimal(19,4),
    @DateReq datetime,
    @WorkOrderID varchar(50),
    @ShipMethodID int,
    @AddressID int,
    @Notes varchar(250),
    @CustOrderRef varchar(50),
    @SalesOrderRef varchar(50),
    @PP int
AS
DECLARE @Rate decimal(19,6), @ItemTypeID int, @AvgVal decimal(19,4), @BuildBuy int, @Supplier varchar(50),
        @Price decimal(19,4), @Contract varchar(50)
SELECT @Rate = c.ConversionRate FROM sl_acc sl JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID WHERE sl.AccountID = @AccountID
SET @Rate = isnull(nullif(@Rate, 0), 1)
SELECT @ItemTypeID = ItemTypeID, @AvgVal = AvgVal, @BuildBuy = BuildBuy FROM inv_in WHERE ItemNumber = @ItemNumber
SELECT TOP 1 @Supplier = CONVERT(varchar(50), AccountID), @Price = UnitPrice, @Contract = ContractNo
FROM su_con WHERE ItemNumber = @ItemNumber AND StatusID = 22 ORDER BY DefaultContract DESC, UnitPrice
INSERT oe_lns(WorkOrderID, SalesOrderRef, AccountID, AddressID, CustOrderRef, ContractNo, ItemNumber, ItemTypeID,
              ItemOrderTypeID, OrderQty, UnitPrice, ItemDiscount, ConversionRate, CostBuild, CostBuy, PP, ShipMethodID,
              Notes, WorkOrderStatusID, UserID, DateReq)
VALUES (@WorkOrderID, isnull(@SalesOrderRef, ''), @AccountID, isnull(@AddressID, 0), isnull(@CustOrderRef, ''),
        isnull(@ContractNo, ''), @ItemNumber, isnull(@ItemTypeID, 0), isnull(@ItemOrderTypeID, 0), @OrderQty,
        isnull(@UnitPrice, 0) / @Rate, isnull(@ItemDiscount, 0), @Rate,
        CASE WHEN @BuildBuy = 0 THEN isnull(@AvgVal, 0) ELSE 0 END,
        CASE WHEN @BuildBuy = 1 THEN isnull(@AvgVal, 0) ELSE 0 END,
        isnull(@PP, 0), isnull(@ShipMethodID, 0), isnull(@Notes, ''), 1, @UserID, @DateReq)
INSERT pro_cur(JobNo, ItemNumber, OrderQty, ItemOrderSourceID, BuildBuy, Source, StatusID, UnitPrice, ShipMethodID,
               PurchaseContractNo, SaleItem, WorkOrderID, UserID, DateReq, AckDate)
VALUES (@WorkOrderID, @ItemNumber, @OrderQty, 2, isnull(@BuildBuy, 1),
        CASE WHEN isnull(@BuildBuy, 1) = 1 THEN isnull(@Supplier, '0') ELSE '0' END, 1,
        CASE WHEN isnull(@BuildBuy, 1) = 1 THEN isnull(@Price, 0) ELSE 0 END, isnull(@ShipMethodID, 0),
        CASE WHEN isnull(@BuildBuy, 1) = 1 THEN isnull(@Contract, '') ELSE '' END, 1, @WorkOrderID, @UserID,
        @DateReq, '')
GO

-- The open order lines of a customer (AccountID 0: every customer), with the job's planning
-- status and acknowledged date. OriginalQty is what was ordered, OrderQty what is still to ship.
-- Prices are in the customer's currency; Item Value is the line's net value in the company's.
CREATE PROCEDURE oe_acknowledged_orders_load
    @AccountID int
AS
SET NOCOUNT ON
SELECT o.WorkOrderRaised AS [Date], o.WorkOrderID, isnull(sl.AccountName, '') AS Customer,
       o.CustOrderRef AS CustomerRef, o.ContractNo, o.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description,
       o.OrderQty + isnull((SELECT sum(a.OrderQty) FROM ar_oe_lns a WHERE a.WorkOrderID = o.WorkOrderID), 0) AS OriginalQty,
       o.OrderQty, CONVERT(decimal(19,4), o.UnitPrice * o.ConversionRate) AS UnitPrice, o.ItemDiscount AS Discount,
       CONVERT(decimal(19,4), o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100)) AS [Item Value],
       o.DateReq AS DateRequired, isnull(p.AckDate, isnull(o.WorkOrderAckDate, '')) AS AckDate,
       isnull(st.Status, 'New') AS Status, isnull(i.NonStock, 0) AS NonStock, o.WorkOrderRaised AS DateRaised,
       o.SalesOrderRef, o.AccountID, o.Notes
FROM oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
LEFT JOIN pro_cur p ON p.JobNo = o.WorkOrderID AND p.SaleItem = 1
LEFT JOIN pro_st st ON isnull(p.StatusID, o.WorkOrderStatusID) = st.StatusID
WHERE @AccountID = 0 OR o.AccountID = @AccountID
ORDER BY o.DateReq, o.WorkOrderID
GO

-- The open order book per customer: lines and their net value in the company's currency.
CREATE PROCEDURE oe_acknowledged_orders_load_ct
    @AccountID int
AS
SET NOCOUNT ON
SELECT o.AccountID, isnull(sl.AccountName, '') AS Customer, count(*) AS Lines, sum(o.OrderQty) AS OrderQty,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100))) AS [Item Value]
FROM oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
WHERE @AccountID = 0 OR o.AccountID = @AccountID
GROUP BY o.AccountID, sl.AccountName
ORDER BY sl.AccountName
GO

-- A new required date and quantity for an open line and its job.
CREATE PROCEDURE oe_ackOrders_update
    @WorkOrderID varchar(50),
    @RequiredDate datetime,
    @OrderQty int
AS
SET NOCOUNT ON
UPDATE oe_lns SET DateReq = @RequiredDate, OrderQty = @OrderQty WHERE WorkOrderID = @WorkOrderID
UPDATE pro_cur SET DateReq = @RequiredDate, OrderQty = @OrderQty WHERE JobNo = @WorkOrderID AND SaleItem = 1
GO

-- Removes an open line, its job and the sub-assembly jobs raised for it; stock allocated to them
-- goes back to free stock.
CREATE PROCEDURE oe_ackOrders_delete
    @WorkOrderID varchar(50)
AS
SET NOCOUNT ON
UPDATE sf SET LocStock = sf.LocStock + a.Qty, LastUpdated = getdate()
FROM inv_sf sf
JOIN (SELECT sa.ItemNumber, sa.StoreLocation, sum(sa.Qtya) AS Qty FROM inv_sa sa
      WHERE sa.JobNo = @WorkOrderID OR sa.JobNo IN (SELECT JobNo FROM pro_cur WHERE WorkOrderID = @WorkOrderID)
      GROUP BY sa.ItemNumber, sa.StoreLocation) a ON sf.ItemNumber = a.ItemNumber AND sf.Location = a.StoreLocation
DELETE inv_sa WHERE JobNo = @WorkOrderID OR JobNo IN (SELECT JobNo FROM pro_cur WHERE WorkOrderID = @WorkOrderID)
DELETE pro_cur WHERE JobNo = @WorkOrderID OR WorkOrderID = @WorkOrderID
DELETE oe_lns WHERE WorkOrderID = @WorkOrderID
GO

-- Consignment stock issued to a customer is written by oeDB.consIssue itself (inv_dc and an
-- ar_oe_lns line); its history by oeDB.loadConsHistory.

-- ---------------------------------------------------------------------------------- prepaid (point of sale)

-- One payment taken with a prepaid order (the adapter runs it per payment row).
CREATE PROCEDURE oe_insert_pos_trn
    @SalesRef varchar(50),
    @PayMethod varchar(50),
    @CCType varchar(50),
    @CCNO varchar(50),
    @CName varchar(50),
    @ValidFrom varchar(50),
    @ValidTo varchar(50),
    @AuthNo varchar(50),
    @TotalValue decimal(19,4),
    @Paid decimal(19,4),
    @CHQNo varchar(50),
    @AccountID int,
    @UserID int,
    @CurrencyID int,
    @StatusID int
AS
INSERT oe_pos_trn(SalesRef, AccountID, PayMethod, CCType, CCNO, CName, ValidFrom, ValidTo, AuthNo, CHQNo, TotalValue,
                  Paid, CurrencyID, StatusID, UserID)
VALUES (@SalesRef, @AccountID, isnull(@PayMethod, ''), isnull(@CCType, ''), isnull(@CCNO, ''), isnull(@CName, ''),
        isnull(@ValidFrom, ''), isnull(@ValidTo, ''), isnull(@AuthNo, ''), isnull(@CHQNo, ''), isnull(@TotalValue, 0),
        isnull(@Paid, 0), isnull(@CurrencyID, 0), isnull(@StatusID, 20), @UserID)
GO

-- The payments taken with prepaid orders between the dates, of one customer (AccountID 0: all),
-- in the customer's currency (the page divides by ConversionRate for all customers); table 1
-- totals them per payment method.
CREATE PROCEDURE oe_rpt_pos_trn_load
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT t.DateRaised AS [Date], t.SalesRef, isnull(sl.AccountName, '') AS Customer, t.PayMethod, t.CCType, t.CName,
       t.AuthNo, t.CHQNo, t.TotalValue, t.Paid, isnull(c.CurrencySymbol, '') AS CurrencySymbol,
       isnull(nullif(c.ConversionRate, 0), 1) AS ConversionRate, isnull(u.UserName, '') AS UserName, t.AccountID,
       t.TransactionID
FROM oe_pos_trn t
LEFT JOIN sl_acc sl ON t.AccountID = sl.AccountID
LEFT JOIN cp_cur c ON t.CurrencyID = c.CurrencyID
LEFT JOIN us_users u ON t.UserID = u.UserID
WHERE t.DateRaised BETWEEN @fromDate AND @tillDate AND (@AccountID = 0 OR t.AccountID = @AccountID)
ORDER BY t.DateRaised
SELECT t.PayMethod, count(*) AS Payments,
       CONVERT(decimal(19,4), sum(t.Paid / isnull(nullif(c.ConversionRate, 0), 1))) AS Paid
FROM oe_pos_trn t
LEFT JOIN cp_cur c ON t.CurrencyID = c.CurrencyID
WHERE t.DateRaised BETWEEN @fromDate AND @tillDate AND (@AccountID = 0 OR t.AccountID = @AccountID)
GROUP BY t.PayMethod
ORDER BY t.PayMethod
GO

-- ---------------------------------------------------------------------------------- quotations

-- The next quotation number (customer and non-customer quotations share them).
CREATE PROCEDURE oe_get_quo_ids
AS
SET NOCOUNT ON
INSERT oe_quo_ids(DateRaised) VALUES (getdate())
SELECT CONVERT(int, SCOPE_IDENTITY()) AS QuotationID
GO

-- One item of a quotation (the adapter runs it per row); SourceID 1 a customer's quotation, 2 a
-- non-customer's.
CREATE PROCEDURE oe_quotation_itemsinsert
    @ItemNumber varchar(50),
    @UnitPrice decimal(19,4),
    @OrderQty int,
    @QuotationID int,
    @SourceID int,
    @OrderTypeID int,
    @ItemDiscount decimal(19,4)
AS
INSERT oe_quo_lns(QuotationID, SourceID, ItemNumber, OrderQty, UnitPrice, ItemDiscount, OrderTypeID)
VALUES (@QuotationID, @SourceID, @ItemNumber, @OrderQty, isnull(@UnitPrice, 0), isnull(@ItemDiscount, 0),
        isnull(@OrderTypeID, 0))
GO

-- The header of a customer's quotation, after its items.
CREATE PROCEDURE oe_insert_quotation
    @AccountID int,
    @QuotationID int,
    @ShipMethodID int,
    @AddressID int,
    @QuotationName varchar(50),
    @StatusID int,
    @TotalValue decimal(19,4)
AS
SET NOCOUNT ON
INSERT oe_quo(QuotationID, AccountID, QuotationName, StatusID, TotalValue, ShipMethodID, AddressID)
VALUES (@QuotationID, @AccountID, isnull(@QuotationName, ''), isnull(@StatusID, 1), isnull(@TotalValue, 0),
        isnull(@ShipMethodID, 0), isnull(@AddressID, 0))
GO

-- The header of a quotation to a non-customer, with the address it goes to.
CREATE PROCEDURE oe_quotation_nc_insert
    @QuotationID int,
    @CustomerName varchar(50),
    @Discount varchar(50),
    @TotalValue decimal(19,4),
    @ShipMethodID int,
    @email varchar(50),
    @TelNo varchar(50),
    @Contact varchar(50),
    @AddLine1 varchar(50),
    @AddLine2 varchar(50),
    @AddLine3 varchar(50),
    @AddPostCode varchar(50),
    @AddCountry varchar(50)
AS
SET NOCOUNT ON
INSERT oe_quo_nc(QuotationID, CustomerName, Discount, TotalValue, ShipMethodID, eMail, TelNo, Contact, AddLine1,
                 AddLine2, AddLine3, AddPostCode, AddCountry)
VALUES (@QuotationID, isnull(@CustomerName, ''), isnull(TRY_CONVERT(decimal(19,4), @Discount), 0),
        isnull(@TotalValue, 0), isnull(@ShipMethodID, 0), isnull(@email, ''), isnull(@TelNo, ''), isnull(@Contact, ''),
        isnull(@AddLine1, ''), isnull(@AddLine2, ''), isnull(@AddLine3, ''), isnull(@AddPostCode, ''),
        isnull(@AddCountry, ''))
GO

-- The items of a quotation with the item's description, unit and tax code.
CREATE PROCEDURE oe_quotation_itemsload
    @QuotationID int,
    @SourceID int
AS
SET NOCOUNT ON
SELECT q.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, q.OrderQty, q.UnitPrice, q.ItemDiscount,
       q.OrderTypeID, isnull(i.Unit, 1) AS UnitQty, isnull(i.UnitDesc, '') AS UnitDescription,
       isnull(i.ItemTaxCodeID, 0) AS ItemTaxCodeID
FROM oe_quo_lns q
LEFT JOIN inv_in i ON q.ItemNumber = i.ItemNumber
WHERE q.QuotationID = @QuotationID AND q.SourceID = @SourceID
ORDER BY q.TransactionID
GO

-- The quotations of one kind: SourceID 1 customers' (one customer, or all with AccountID 0),
-- 2 non-customers'. filterID 99 lists them whatever their date; any other value those raised
-- between the dates.
CREATE PROCEDURE oe_quotation_index_load
    @fromDate datetime,
    @tillDate datetime,
    @filterID int,
    @SourceID int,
    @AccountID int
AS
SET NOCOUNT ON
IF @SourceID = 2
    SELECT q.QuotationID, q.DateRaised AS [Date], q.CustomerName AS Customer, q.Contact, q.TotalValue, q.Discount,
           isnull(st.Status, '') AS Status, q.StatusID, q.LastContacted, q.eMail, q.TelNo AS telNo, q.AddLine1,
           q.AddLine2, q.AddLine3, q.AddPostCode, q.AddCountry, q.ShipMethodID, q.DateRaised
    FROM oe_quo_nc q
    LEFT JOIN pro_st st ON q.StatusID = st.StatusID
    WHERE @filterID = 99 OR q.DateRaised BETWEEN @fromDate AND @tillDate
    ORDER BY q.QuotationID DESC
ELSE
    SELECT q.QuotationID, q.DateRaised AS [Date], q.AccountID, isnull(sl.AccountName, '') AS Customer, q.QuotationName,
           q.TotalValue, isnull(c.CurrencySymbol, '') AS CurrencySymbol,
           isnull(nullif(c.ConversionRate, 0), 1) AS ConversionRate, isnull(st.Status, '') AS Status, q.StatusID,
           q.ShipMethodID, q.AddressID, q.DateRaised
    FROM oe_quo q
    LEFT JOIN sl_acc sl ON q.AccountID = sl.AccountID
    LEFT JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID
    LEFT JOIN pro_st st ON q.StatusID = st.StatusID
    WHERE (@AccountID = 0 OR q.AccountID = @AccountID)
      AND (@filterID = 99 OR q.DateRaised BETWEEN @fromDate AND @tillDate)
    ORDER BY q.QuotationID DESC
GO

-- Renames a customer's quotation and sets its status; Delete 99 removes it with its items.
CREATE PROCEDURE oe_quotation_update
    @QuotationID int,
    @QuotationName varchar(50),
    @StatusID int,
    @Delete int
AS
SET NOCOUNT ON
IF @Delete = 99
BEGIN
    DELETE oe_quo_lns WHERE QuotationID = @QuotationID AND SourceID = 1
    DELETE oe_quo WHERE QuotationID = @QuotationID
END
ELSE
    UPDATE oe_quo SET QuotationName = isnull(@QuotationName, ''), StatusID = @StatusID, LastUpdated = getdate()
    WHERE QuotationID = @QuotationID
GO

-- Sets a non-customer quotation's status and the date the customer was last contacted; Delete 99
-- removes it with its items.
CREATE PROCEDURE oe_quotation_nc_update
    @QuotationID int,
    @StatusID int,
    @LastContacted datetime,
    @Delete int
AS
SET NOCOUNT ON
IF @Delete = 99
BEGIN
    DELETE oe_quo_lns WHERE QuotationID = @QuotationID AND SourceID = 2
    DELETE oe_quo_nc WHERE QuotationID = @QuotationID
END
ELSE
    UPDATE oe_quo_nc SET StatusID = @StatusID, LastContacted = isnull(@LastContacted, getdate())
    WHERE QuotationID = @QuotationID
GO

-- ---------------------------------------------------------------------------------- sales charts

-- New sales (order lines taken) in the company's currency for the chart: per hour of the day
-- between the dates, or (_mth) per month over the six months ending with tillDate's month.
-- MonthName is the chart's axis. AccountID 0 means every customer.
CREATE PROCEDURE rpt_period_srec_load_values
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT RIGHT('0' + CONVERT(varchar(2), datepart(hour, o.WorkOrderRaised)), 2) + ':00' AS MonthName,
       CONVERT(decimal(19,2), sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100))) AS [Orders Received]
FROM (SELECT AccountID, OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM oe_lns
      UNION ALL SELECT AccountID, OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM ar_oe_lns) o
WHERE o.WorkOrderRaised BETWEEN @fromDate AND @tillDate AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY datepart(hour, o.WorkOrderRaised)
ORDER BY datepart(hour, o.WorkOrderRaised)
GO

CREATE PROCEDURE rpt_period_srec_load_values_mth
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
DECLARE @Start datetime = dateadd(month, -5, datefromparts(year(@fromDate), month(@fromDate), 1))
SELECT left(datename(month, min(o.WorkOrderRaised)), 3) + ' ' + CONVERT(varchar(4), year(min(o.WorkOrderRaised))) AS MonthName,
       CONVERT(decimal(19,2), sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100))) AS [Orders Received]
FROM (SELECT AccountID, OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM oe_lns
      UNION ALL SELECT AccountID, OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM ar_oe_lns) o
WHERE o.WorkOrderRaised BETWEEN @Start AND @tillDate AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY year(o.WorkOrderRaised), month(o.WorkOrderRaised)
ORDER BY year(o.WorkOrderRaised), month(o.WorkOrderRaised)
GO

-- Quotations to customers, valued in the company's currency, per hour or (_mth) per month.
CREATE PROCEDURE rpt_period_quo
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT RIGHT('0' + CONVERT(varchar(2), datepart(hour, q.DateRaised)), 2) + ':00' AS MonthName,
       CONVERT(decimal(19,2), sum(q.TotalValue / isnull(nullif(c.ConversionRate, 0), 1))) AS Quotations
FROM oe_quo q
LEFT JOIN sl_acc sl ON q.AccountID = sl.AccountID
LEFT JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID
WHERE q.DateRaised BETWEEN @fromDate AND @tillDate AND (@AccountID = 0 OR q.AccountID = @AccountID)
GROUP BY datepart(hour, q.DateRaised)
ORDER BY datepart(hour, q.DateRaised)
GO

CREATE PROCEDURE rpt_period_quo_mth
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
DECLARE @Start datetime = dateadd(month, -5, datefromparts(year(@fromDate), month(@fromDate), 1))
SELECT left(datename(month, min(q.DateRaised)), 3) + ' ' + CONVERT(varchar(4), year(min(q.DateRaised))) AS MonthName,
       CONVERT(decimal(19,2), sum(q.TotalValue / isnull(nullif(c.ConversionRate, 0), 1))) AS Quotations
FROM oe_quo q
LEFT JOIN sl_acc sl ON q.AccountID = sl.AccountID
LEFT JOIN cp_cur c ON sl.CurrencyID = c.CurrencyID
WHERE q.DateRaised BETWEEN @Start AND @tillDate AND (@AccountID = 0 OR q.AccountID = @AccountID)
GROUP BY year(q.DateRaised), month(q.DateRaised)
ORDER BY year(q.DateRaised), month(q.DateRaised)
GO

-- Quotations to non-customers (AccountID is not theirs, so it is not filtered on).
CREATE PROCEDURE rpt_period_quo_nc
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT RIGHT('0' + CONVERT(varchar(2), datepart(hour, q.DateRaised)), 2) + ':00' AS MonthName,
       CONVERT(decimal(19,2), sum(q.TotalValue)) AS Quotations
FROM oe_quo_nc q
WHERE q.DateRaised BETWEEN @fromDate AND @tillDate
GROUP BY datepart(hour, q.DateRaised)
ORDER BY datepart(hour, q.DateRaised)
GO

CREATE PROCEDURE rpt_period_quo_nc_mth
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
DECLARE @Start datetime = dateadd(month, -5, datefromparts(year(@fromDate), month(@fromDate), 1))
SELECT left(datename(month, min(q.DateRaised)), 3) + ' ' + CONVERT(varchar(4), year(min(q.DateRaised))) AS MonthName,
       CONVERT(decimal(19,2), sum(q.TotalValue)) AS Quotations
FROM oe_quo_nc q
WHERE q.DateRaised BETWEEN @Start AND @tillDate
GROUP BY year(q.DateRaised), month(q.DateRaised)
ORDER BY year(q.DateRaised), month(q.DateRaised)
GO

-- ---------------------------------------------------------------------------------- shipping

-- The next shipping reference, from the company's counter.
CREATE PROCEDURE shipping_ref_raise
    @AccountID varchar(50)
AS
SET NOCOUNT ON
DECLARE @No int, @Prefix varchar(50)
UPDATE cp_dt SET @No = shIDS, @Prefix = shPrefix, shIDS = shIDS + 1
WHERE AccountID = (SELECT min(AccountID) FROM cp_dt)
IF @No IS NULL
BEGIN
    RAISERROR('shipping_ref_raise: the company record is not set up', 16, 1)
    RETURN
END
SELECT isnull(@Prefix, '') + CONVERT(varchar(20), @No) AS ShippingRefNo
GO

-- The open lines to pick and ship: one row per location stock is allocated to the line at, with
-- the quantity allocated there (StockQty). With a SalesOrderRef, that order's lines (a line with
-- nothing allocated comes with StockQty 0); without one, every line of the customer that has
-- stock allocated. The second argument is the customer's AccountID (0: any). Prices are in the
-- customer's currency.
CREATE PROCEDURE shipping_load
    @SalesOrderRef varchar(50),
    @ShowAllOrders int
AS
SET NOCOUNT ON
SELECT o.WorkOrderID, o.SalesOrderRef, o.AccountID, o.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS ItemDescription,
       o.ContractNo, o.CustOrderRef AS CustRef, o.CustOrderRef AS CustomerRef,
       isnull(pd.PlantName, '') AS Warehouse, isnull(sa.StoreLocation, '') AS Location, isnull(sa.Qtya, 0) AS StockQty,
       o.OrderQty, isnull(i.Unit, 1) AS UnitQty, isnull(i.UnitDesc, '') AS UnitDescription,
       CONVERT(decimal(19,4), o.UnitPrice * o.ConversionRate) AS UnitPrice, o.ItemDiscount, o.ShipMethodID, o.AddressID,
       isnull(sa.StoreID, 0) AS StoreID, isnull(i.NonStock, 0) AS NonStock, o.DateReq
FROM oe_lns o
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
LEFT JOIN (SELECT JobNo, ItemNumber, StoreLocation, max(StoreID) AS StoreID, sum(Qtya) AS Qtya
           FROM inv_sa GROUP BY JobNo, ItemNumber, StoreLocation) sa
       ON sa.JobNo = o.WorkOrderID AND sa.ItemNumber = o.ItemNumber
LEFT JOIN plant_description pd ON sa.StoreID = pd.PlantID
WHERE (@ShowAllOrders = 0 OR o.AccountID = @ShowAllOrders)
  AND ((isnull(@SalesOrderRef, '') <> '' AND o.SalesOrderRef = @SalesOrderRef)
       OR (isnull(@SalesOrderRef, '') = '' AND sa.Qtya > 0))
ORDER BY o.SalesOrderRef, o.WorkOrderID, sa.StoreLocation
GO

-- The customer's sales orders (AccountID '0': every customer's) with open lines due within
-- ForwardWindow days: one row per sales order, with its customer, delivery address and ship
-- method, the earliest date a line is required and how many lines are open.
CREATE PROCEDURE shipping_salesorders_load
    @AccountID varchar(50),
    @ForwardWindow int
AS
SET NOCOUNT ON
SELECT o.SalesOrderRef, isnull(sl.AccountName, '') AS Customer, max(o.CustOrderRef) AS CustomerRef,
       min(o.DateReq) AS DateReq, count(*) AS Lines, o.AccountID, min(o.AddressID) AS AddressID,
       min(o.ShipMethodID) AS ShipMethodID
FROM oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
WHERE (isnull(@AccountID, '0') = '0' OR CONVERT(varchar(50), o.AccountID) = @AccountID)
  AND (o.DateReq IS NULL OR o.DateReq < dateadd(day, @ForwardWindow + 1, CONVERT(date, getdate())))
GROUP BY o.SalesOrderRef, o.AccountID, sl.AccountName
ORDER BY min(o.DateReq), o.SalesOrderRef
GO

-- Ships ShipQty of an open line from the stock allocated to it at Location: the allocation is
-- issued (logged as a debit under the shipping reference), the quantity is written to ar_oe_lns
-- as shipped and not invoiced, and the open line is reduced; a line shipped in full is closed
-- with its job (what is still allocated to it goes back to stock). The shipment's charges go on
-- its first line. A prepaid line is invoiced already: its receipt (the SalesOrderRef) is its
-- invoice. A line that does not exist changes nothing, so the call reports no rows (-1).
CREATE PROCEDURE shipping_update
    @AccountID int,
    @WorkOrderID varchar(50),
    @ShippingRefNo varchar(50),
    @ShipMethodID int,
    @ShipQty int,
    @ShipmentCharges varchar(50),
    @Location varchar(50),
    @ItemNumber varchar(50),
    @TransactionTypeID int,
    @UserID int
AS
IF NOT EXISTS (SELECT 1 FROM oe_lns WHERE WorkOrderID = @WorkOrderID AND AccountID = @AccountID)
    RETURN
DECLARE @Allocated int, @StoreID int, @LocationTypeID int, @Charges decimal(19,4), @Lot varchar(50)
SELECT @Allocated = isnull(sum(Qtya), 0), @StoreID = max(StoreID), @LocationTypeID = max(LocationTypeID)
FROM inv_sa WHERE JobNo = @WorkOrderID AND ItemNumber = @ItemNumber AND StoreLocation = @Location
IF @ShipQty > @Allocated
BEGIN
    RAISERROR('shipping_update: %d of %s allocated to %s at %s, %d to ship', 16, 1, @Allocated, @ItemNumber,
              @WorkOrderID, @Location, @ShipQty)
    RETURN
END
SELECT @Lot = LotReference FROM inv_sf WHERE ItemNumber = @ItemNumber AND Location = @Location
SET @Charges = CASE WHEN EXISTS (SELECT 1 FROM ar_oe_lns WHERE ShippingRefNo = @ShippingRefNo) THEN 0
                    ELSE isnull(TRY_CONVERT(decimal(19,4), @ShipmentCharges), 0) END
DELETE inv_sa WHERE JobNo = @WorkOrderID AND ItemNumber = @ItemNumber AND StoreLocation = @Location
IF @Allocated > @ShipQty
    INSERT inv_sa(JobNo, ItemNumber, StoreID, StoreLocation, LocationTypeID, Qtya, UserID)
    VALUES (@WorkOrderID, @ItemNumber, isnull(@StoreID, 0), @Location, isnull(@LocationTypeID, 1), @Allocated - @ShipQty, @UserID)
INSERT inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, LocationTypeID, TransactionTypeID, Reference,
                     JobNo, UnitValue, UserID)
SELECT @ItemNumber, 'Debit', @ShipQty, isnull(@StoreID, 0), @Location, isnull(@LocationTypeID, 1), @TransactionTypeID,
       @ShippingRefNo, @WorkOrderID, i.AvgVal, @UserID
FROM (SELECT 1 AS One) x LEFT JOIN inv_in i ON i.ItemNumber = @ItemNumber
INSERT ar_oe_lns(WorkOrderID, SalesOrderRef, AccountID, AddressID, CustOrderRef, ContractNo, ItemNumber, ItemTypeID,
                 ItemOrderTypeID, OrderQty, UnitPrice, ItemDiscount, ConversionRate, CostBuild, CostBuy, PP,
                 ShipMethodID, ShipmentCharges, ShippingRefNo, StockLocationReference, InvoiceNo, Notes,
                 WorkOrderStatusID, UserID, WorkOrderRaised, WorkOrderAckDate, DateReq, DateShipped)
SELECT WorkOrderID, SalesOrderRef, AccountID, AddressID, CustOrderRef, ContractNo, ItemNumber, ItemTypeID,
       ItemOrderTypeID, @ShipQty, UnitPrice, ItemDiscount, ConversionRate, CostBuild, CostBuy, PP,
       isnull(nullif(@ShipMethodID, 0), ShipMethodID), @Charges, @ShippingRefNo, isnull(@Lot, ''),
       CASE WHEN PP = 1 THEN SalesOrderRef ELSE 'Not_Invoiced' END, Notes,
       5, UserID, WorkOrderRaised, WorkOrderAckDate, DateReq, getdate()
FROM oe_lns WHERE WorkOrderID = @WorkOrderID AND AccountID = @AccountID
UPDATE oe_lns SET OrderQty = OrderQty - @ShipQty, ShippingRefNo = @ShippingRefNo, DateShipped = getdate()
WHERE WorkOrderID = @WorkOrderID AND AccountID = @AccountID
IF EXISTS (SELECT 1 FROM oe_lns WHERE WorkOrderID = @WorkOrderID AND AccountID = @AccountID AND OrderQty <= 0)
BEGIN
    UPDATE sf SET LocStock = sf.LocStock + a.Qty, LastUpdated = getdate()
    FROM inv_sf sf
    JOIN (SELECT ItemNumber, StoreLocation, sum(Qtya) AS Qty FROM inv_sa WHERE JobNo = @WorkOrderID
          GROUP BY ItemNumber, StoreLocation) a ON sf.ItemNumber = a.ItemNumber AND sf.Location = a.StoreLocation
    DELETE inv_sa WHERE JobNo = @WorkOrderID
    DELETE pro_cur WHERE JobNo = @WorkOrderID AND SaleItem = 1
    DELETE oe_lns WHERE WorkOrderID = @WorkOrderID AND AccountID = @AccountID
END
GO

-- ---------------------------------------------------------------------------------- purchasing

-- Purchase order lines of a supplier (AccountID 0: every supplier): OrderLoaded 0 the bought
-- lines not yet released (printed) to a supplier, 1 those released and not yet received in full
-- (OrderQty is what is still to come, QtyReceived what has come). UnitPrice is the line's price,
-- else the supplier's contract price, in the supplier's currency.
CREATE PROCEDURE po_orderlines_load
    @AccountID int,
    @OrderLoaded int
AS
SET NOCOUNT ON
SELECT p.JobNo AS PurchaseOrder, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description,
       CASE WHEN p.PurchaseContractNo <> '' THEN p.PurchaseContractNo ELSE isnull(c.ContractNo, '') END AS ContractNo,
       p.OrderQty - p.QtyReceived AS OrderQty, p.QtyReceived,
       CASE WHEN p.UnitPrice <> 0 THEN p.UnitPrice ELSE c.UnitPrice END AS UnitPrice,
       isnull(i.Unit, 1) AS UnitQty, isnull(i.UnitDesc, '') AS UnitDescription, p.DateReq,
       isnull(p.AckDate, '') AS AckDate, isnull(st.Status, '') AS Status, p.StatusID, p.Source,
       isnull(pl.AccountName, '') AS Supplier, p.ItemOrderSourceID, isnull(i.NonStock, 0) AS NonStock,
       p.PurchaseReference, p.ShipMethodID, p.DateRaised
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN pl_acc pl ON p.Source = CONVERT(varchar(50), pl.AccountID)
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
OUTER APPLY (SELECT TOP 1 s.ContractNo, s.UnitPrice FROM su_con s
             WHERE s.ItemNumber = p.ItemNumber AND CONVERT(varchar(50), s.AccountID) = p.Source AND s.StatusID = 22
             ORDER BY s.DefaultContract DESC) c
WHERE p.BuildBuy = 1 AND p.StockOrderX = 0 AND p.OrderLoaded = @OrderLoaded
  AND (p.OrderQty > p.QtyReceived OR p.QtyReceived = 0)
  AND (@AccountID = 0 OR p.Source = CONVERT(varchar(50), @AccountID))
ORDER BY p.Source, p.JobNo
GO

-- Takes a released purchase order line back out of the supplier's order: it returns to the lines
-- waiting to be released.
CREATE PROCEDURE po_released_line_delete
    @JobNo varchar(50)
AS
SET NOCOUNT ON
UPDATE pro_cur SET OrderLoaded = 0, StatusID = 1, AckDate = '', PurchaseReference = ''
WHERE JobNo = @JobNo AND BuildBuy = 1
GO

-- Releases a purchase order line to the supplier (the adapter runs it per printed line): the
-- supplier, price, contract and purchase order reference are set and the line waits for the
-- supplier's acknowledgement.
CREATE PROCEDURE po_orderline_update
    @JobNo varchar(50),
    @OrderQty int,
    @AckDate varchar(50),
    @ShipMethodID int,
    @UnitPricePurch decimal(19,4),
    @AccountID int,
    @StatusID int,
    @PurchaseContractNo varchar(50),
    @PurchaseReference varchar(50)
AS
UPDATE pro_cur SET Source = CONVERT(varchar(50), @AccountID), OrderQty = QtyReceived + @OrderQty, AckDate = @AckDate,
       ShipMethodID = isnull(@ShipMethodID, 0), UnitPrice = isnull(@UnitPricePurch, 0), StatusID = @StatusID,
       PurchaseContractNo = isnull(@PurchaseContractNo, ''), PurchaseReference = isnull(@PurchaseReference, ''),
       OrderLoaded = 1
WHERE JobNo = @JobNo
GO

-- ---------------------------------------------------------------------------------- receiving

-- Qty of the order line JobNo's item, received or made at StoreLocation, is allocated to the job it
-- is for: the sales order line or sub-assembly it was ordered for or, for a stock order, the jobs
-- reserved against it, earliest first.
CREATE PROCEDURE pro_cur_allocate_in
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @Qty int,
    @StoreID int,
    @StoreLocation varchar(50),
    @TransactionTypeID int,
    @UserID int
AS
SET NOCOUNT ON
DECLARE @ForJob varchar(50), @Parent varchar(50), @BuildBuy int, @Left int, @Need int, @Part int
SELECT @ForJob = CASE WHEN SaleItem = 1 THEN JobNo WHEN WorkOrderID <> '' THEN WorkOrderID END,
       @Parent = ParentItem, @BuildBuy = BuildBuy
FROM pro_cur WHERE JobNo = @JobNo
IF @ForJob IS NOT NULL
    EXEC inv_sa_insert @ForJob, @ItemNumber, @Qty, @StoreID, @StoreLocation, @Parent, @TransactionTypeID, @UserID, @BuildBuy
ELSE
BEGIN
    SET @Left = @Qty
    WHILE @Left > 0
    BEGIN
        SET @ForJob = NULL
        SELECT TOP 1 @ForJob = r.JobNo,
               @Need = r.OrderQty - isnull((SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.JobNo = r.JobNo AND sa.ItemNumber = r.ItemNumber), 0)
        FROM pro_cur r
        WHERE r.StockOrderX = 1 AND r.PurchaseReference = @JobNo AND r.ItemNumber = @ItemNumber
          AND r.OrderQty > isnull((SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.JobNo = r.JobNo AND sa.ItemNumber = r.ItemNumber), 0)
        ORDER BY r.DateReq, r.TransactionID
        IF @ForJob IS NULL BREAK
        SET @Part = CASE WHEN @Need < @Left THEN @Need ELSE @Left END
        EXEC inv_sa_insert @ForJob, @ItemNumber, @Part, @StoreID, @StoreLocation, '', @TransactionTypeID, @UserID, @BuildBuy
        SET @Left = @Left - @Part
    END
END
GO

-- Receives QtyReceived of a purchase order line (the adapter runs it per line received): the
-- stock is credited to the location (a non-stock item has none), the receipt is written to ar_lns
-- under the supplier's advice note for the purchase invoice, and the line is closed once received
-- in full. What is received for a sales order line or a sub-assembly is allocated to that job.
CREATE PROCEDURE rec_ins
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @AdviceNoteNo varchar(50),
    @QtyReceived int,
    @AccountID int,
    @StoreID int,
    @StoreLocation varchar(50),
    @UserID int,
    @TransactionTypeID int,
    @LotReference varchar(50),
    @dropShipRef varchar(50)
AS
DECLARE @Reference varchar(50)
SET @Reference = 'Rec ' + isnull(@AdviceNoteNo, '')
INSERT ar_lns(JobNo, ItemNumber, OrderQty, OrderQtyReceived, BuildBuyStock, StockOrderX, ItemOrderSourceID, UnitPrice,
              Source, WorkOrderID, PurchaseReference, PurchaseContractNo, ShipMethodID, AdviceNoteNo, DropShipRef,
              StoreID, StoreLocation, LotReference, UserID, DateRaised, DateReq, DateCompleted)
SELECT p.JobNo, p.ItemNumber, p.OrderQty, @QtyReceived, 1, p.StockOrderX, p.ItemOrderSourceID, p.UnitPrice,
       CONVERT(varchar(50), @AccountID), p.WorkOrderID, p.PurchaseReference, p.PurchaseContractNo, p.ShipMethodID,
       isnull(@AdviceNoteNo, ''), isnull(@dropShipRef, ''), isnull(@StoreID, 0), isnull(@StoreLocation, ''),
       isnull(@LotReference, ''), @UserID, p.DateRaised, p.DateReq, getdate()
FROM pro_cur p WHERE p.JobNo = @JobNo
IF @@ROWCOUNT = 0
BEGIN
    RAISERROR('rec_ins: purchase order line %s does not exist', 16, 1, @JobNo)
    RETURN
END
IF isnull(@StoreLocation, '') <> '' AND @QtyReceived > 0
   AND NOT EXISTS (SELECT 1 FROM inv_in WHERE ItemNumber = @ItemNumber AND NonStock = 1)
BEGIN
    EXEC inv_dc @ItemNumber, 'Credit', @QtyReceived, @StoreLocation, @TransactionTypeID, @UserID, @Reference, 0, 0
    IF isnull(@LotReference, '') <> ''
        UPDATE inv_sf SET LotReference = @LotReference WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
    EXEC pro_cur_allocate_in @JobNo, @ItemNumber, @QtyReceived, @StoreID, @StoreLocation, @TransactionTypeID, @UserID
END
UPDATE pro_cur SET QtyReceived = QtyReceived + @QtyReceived WHERE JobNo = @JobNo
DELETE pro_cur WHERE JobNo = @JobNo AND QtyReceived >= OrderQty
GO

-- ---------------------------------------------------------------------------------- planning

-- Table 0 the open works and purchase order lines (the order book) with their item, status and
-- what is allocated to them; table 1 the count and quantity per status.
CREATE PROCEDURE pln_wo_index_load
AS
SET NOCOUNT ON
SELECT p.JobNo, p.WorkOrderID, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, p.OrderQty, p.QtyReceived,
       isnull(bb.BuildBuy, '') AS BuildBuy, isnull(st.Status, '') AS Status, p.StatusID, p.ItemOrderSourceID,
       p.Source, isnull(pl.AccountName, '') AS Supplier, p.DateRaised, p.DateReq, isnull(p.AckDate, '') AS AckDate,
       p.StockOrderX, p.ParentItem,
       isnull((SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.JobNo = p.JobNo AND sa.ItemNumber = p.ItemNumber), 0) AS Allocated
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
LEFT JOIN pl_acc pl ON p.Source = CONVERT(varchar(50), pl.AccountID)
ORDER BY p.DateReq, p.JobNo
SELECT isnull(st.Status, '') AS Status, p.StatusID, count(*) AS Lines, sum(p.OrderQty - p.QtyReceived) AS OrderQty
FROM pro_cur p
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
GROUP BY st.Status, p.StatusID
ORDER BY p.StatusID
GO

-- Table 0 the works and purchase order lines completed or received between the dates; table 1
-- their totals per item.
CREATE PROCEDURE pln_wo_arindex_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT a.DateCompleted, a.JobNo, a.WorkOrderID, a.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, a.OrderQty,
       a.OrderQtyReceived AS QtyCompleted, isnull(bb.BuildBuy, '') AS BuildBuy, a.Source, a.AdviceNoteNo,
       a.DateRaised, a.DateReq
FROM ar_lns a
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON a.BuildBuyStock = bb.BuildBuyID
WHERE a.DateCompleted BETWEEN @fromDate AND @tillDate
ORDER BY a.DateCompleted DESC
SELECT a.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, count(*) AS Lines, sum(a.OrderQtyReceived) AS QtyCompleted
FROM ar_lns a
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
WHERE a.DateCompleted BETWEEN @fromDate AND @tillDate
GROUP BY a.ItemNumber, i.ItemDesc
ORDER BY a.ItemNumber
GO

-- The jobs of a sales order line or works order: its own and the sub-assembly jobs raised for it.
CREATE PROCEDURE pln_workorderstatus_load
    @WorkOrderID varchar(50)
AS
SET NOCOUNT ON
SELECT p.JobNo, p.WorkOrderID, p.ParentItem, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, p.OrderQty,
       p.QtyReceived, isnull(bb.BuildBuy, '') AS BuildBuy, isnull(st.Status, '') AS Status, p.StatusID,
       p.DateRaised, p.DateReq, isnull(p.AckDate, '') AS AckDate, p.Source,
       isnull((SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.JobNo = p.JobNo AND sa.ItemNumber = p.ItemNumber), 0) AS Allocated
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
WHERE p.JobNo = @WorkOrderID OR p.WorkOrderID = @WorkOrderID
ORDER BY CASE WHEN p.JobNo = @WorkOrderID THEN 0 ELSE 1 END, p.JobNo
GO

-- The item's open stock orders a job can be reserved against, with what is already reserved
-- against each (Allocated).
CREATE PROCEDURE pln_stockorder_availability
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT s.JobNo, s.OrderQty - s.QtyReceived AS OrderQty,
       isnull((SELECT sum(r.OrderQty) FROM pro_cur r WHERE r.StockOrderX = 1 AND r.PurchaseReference = s.JobNo), 0) AS Allocated,
       s.DateReq, isnull(s.AckDate, '') AS AckDate, isnull(st.Status, '') AS Status, isnull(bb.BuildBuy, '') AS BuildBuy
FROM pro_cur s
LEFT JOIN pro_st st ON s.StatusID = st.StatusID
LEFT JOIN inv_bb bb ON s.BuildBuy = bb.BuildBuyID
WHERE s.ItemNumber = @ItemNumber AND s.ItemOrderSourceID = 1 AND s.StockOrderX = 0 AND s.OrderQty > s.QtyReceived
ORDER BY s.DateReq, s.JobNo
GO

-- Deletes a job from the order book: what is allocated to it goes back to stock, and jobs that
-- were reserved against it (a stock order) are open again.
CREATE PROCEDURE pln_wo_line_delete
    @UserID int,
    @JobNo varchar(50)
AS
SET NOCOUNT ON
UPDATE sf SET LocStock = sf.LocStock + a.Qty, LastUpdated = getdate()
FROM inv_sf sf
JOIN (SELECT ItemNumber, StoreLocation, sum(Qtya) AS Qty FROM inv_sa WHERE JobNo = @JobNo
      GROUP BY ItemNumber, StoreLocation) a ON sf.ItemNumber = a.ItemNumber AND sf.Location = a.StoreLocation
DELETE inv_sa WHERE JobNo = @JobNo
UPDATE o SET WorkOrderAckDate = '', WorkOrderStatusID = 1
FROM oe_lns o JOIN pro_cur r ON r.JobNo = o.WorkOrderID AND r.SaleItem = 1
WHERE r.StockOrderX = 1 AND r.PurchaseReference = @JobNo
UPDATE pro_cur SET StockOrderX = 0, OrderLoaded = 0, StatusID = 1, AckDate = '', PurchaseReference = ''
WHERE StockOrderX = 1 AND PurchaseReference = @JobNo
DELETE pro_cur WHERE JobNo = @JobNo
GO

-- A new required date for a job; toplevel 1 moves the whole order with it (the sales order line
-- WorkOrderID and every job raised for it).
CREATE PROCEDURE pln_line_datereq_update
    @WorkOrderID varchar(50),
    @JobNo varchar(50),
    @DateReq datetime,
    @toplevel int
AS
SET NOCOUNT ON
UPDATE pro_cur SET DateReq = @DateReq
WHERE JobNo = @JobNo OR (@toplevel = 1 AND (JobNo = @WorkOrderID OR WorkOrderID = @WorkOrderID))
IF @toplevel = 1
    UPDATE oe_lns SET DateReq = @DateReq WHERE WorkOrderID = @WorkOrderID
GO

-- The date a job (and the sales order line it is) was acknowledged for.
CREATE PROCEDURE pln_line_ackdate_update
    @JobNo varchar(50),
    @AckDate datetime
AS
SET NOCOUNT ON
UPDATE pro_cur SET AckDate = CONVERT(varchar(50), @AckDate, 120) WHERE JobNo = @JobNo
UPDATE oe_lns SET WorkOrderAckDate = CONVERT(varchar(50), @AckDate, 120) WHERE WorkOrderID = @JobNo
GO

-- A job's status (and its sales order line's).
CREATE PROCEDURE pln_line_status_update
    @JobNo varchar(50),
    @StatusID int
AS
SET NOCOUNT ON
UPDATE pro_cur SET StatusID = @StatusID WHERE JobNo = @JobNo
UPDATE oe_lns SET WorkOrderStatusID = @StatusID WHERE WorkOrderID = @JobNo
GO

-- Completes a works order: QR made are credited to StoreLocation (none for a non-stock item) at the
-- item's average value, the materials allocated to the job are issued to it, the completion and
-- the job's fixed build costs are logged, and QR is added to the job's QtyReceived; the job leaves
-- the order book once QtyReceived and rjQty cover its OrderQty, else the rest stays on back order.
-- The stock made for a sales order line, a sub-assembly or a reserved stock order is allocated to
-- the job it is for. rjQty is the shortfall written off; its reject is logged by inv_rj_log_insert.
CREATE PROCEDURE oblelio_wip_opcomplete_finalupdate
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @QR int,
    @UserID int,
    @TransactionTypeID int,
    @StoreLocation varchar(50),
    @rjQty int
AS
SET NOCOUNT ON
DECLARE @Reference varchar(50), @StoreID int, @PlantID int
SET @Reference = 'Completed ' + @JobNo
IF NOT EXISTS (SELECT 1 FROM pro_cur WHERE JobNo = @JobNo)
BEGIN
    RAISERROR('oblelio_wip_opcomplete_finalupdate: job %s is not in the order book', 16, 1, @JobNo)
    RETURN
END
-- the materials allocated to the job are used up
SELECT @PlantID = max(StoreID) FROM inv_sa WHERE JobNo = @JobNo AND ItemNumber <> @ItemNumber
INSERT inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, LocationTypeID, TransactionTypeID, Reference,
                     JobNo, UnitValue, UserID)
SELECT sa.ItemNumber, 'Debit', sa.Qtya, sa.StoreID, sa.StoreLocation, sa.LocationTypeID, @TransactionTypeID,
       'Issued to ' + @JobNo, @JobNo, i.AvgVal, @UserID
FROM inv_sa sa LEFT JOIN inv_in i ON sa.ItemNumber = i.ItemNumber
WHERE sa.JobNo = @JobNo AND sa.ItemNumber <> @ItemNumber
DELETE inv_sa WHERE JobNo = @JobNo AND ItemNumber <> @ItemNumber
INSERT ar_lns(JobNo, ItemNumber, OrderQty, OrderQtyReceived, BuildBuyStock, StockOrderX, ItemOrderSourceID, UnitPrice,
              Source, WorkOrderID, StoreLocation, UserID, DateRaised, DateReq, DateCompleted)
SELECT p.JobNo, p.ItemNumber, p.OrderQty, @QR, p.BuildBuy, p.StockOrderX, p.ItemOrderSourceID, isnull(i.AvgVal, 0),
       p.Source, p.WorkOrderID, isnull(@StoreLocation, ''), @UserID, p.DateRaised, p.DateReq, getdate()
FROM pro_cur p LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
WHERE p.JobNo = @JobNo
IF @QR > 0
    INSERT ar_lns_dc(JobNo, ItemNumber, CodeID, Qty, Unit, UnitCost, PlantID)
    SELECT @JobNo, @ItemNumber, bf.CodeID, @QR, bf.Units, bf.UnitValue, isnull(@PlantID, 0)
    FROM inv_bf bf WHERE bf.ItemNumber = @ItemNumber
IF isnull(@StoreLocation, '') <> '' AND @QR > 0
   AND NOT EXISTS (SELECT 1 FROM inv_in WHERE ItemNumber = @ItemNumber AND NonStock = 1)
BEGIN
    EXEC inv_dc @ItemNumber, 'Credit', @QR, @StoreLocation, @TransactionTypeID, @UserID, @Reference, 0, 0
    SELECT @StoreID = StoreID FROM inv_sf WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
    EXEC pro_cur_allocate_in @JobNo, @ItemNumber, @QR, @StoreID, @StoreLocation, @TransactionTypeID, @UserID
END
UPDATE oblelio_wip SET DateCompleted = getdate() WHERE JobNo = @JobNo AND DateCompleted IS NULL
UPDATE pro_cur SET QtyReceived = QtyReceived + @QR WHERE JobNo = @JobNo
DELETE pro_cur WHERE JobNo = @JobNo AND QtyReceived + @rjQty >= OrderQty
GO

-- The reject (discrepancy) of a completed job.
CREATE PROCEDURE inv_rj_log_insert
    @ItemNumber varchar(50),
    @TypeID int,
    @Qty int,
    @JobNo varchar(50)
AS
SET NOCOUNT ON
INSERT inv_rj_log(JobNo, ItemNumber, TypeID, Qty) VALUES (@JobNo, @ItemNumber, @TypeID, @Qty)
GO

-- Raises a sub-assembly job JobNo for WorkOrderID's assembly ParentItem, due when the order is.
CREATE PROCEDURE pln_add_assywo
    @ItemNumber varchar(50),
    @OrderQty int,
    @WorkOrderID varchar(50),
    @JobNo varchar(50),
    @ParentItem varchar(50)
AS
SET NOCOUNT ON
INSERT pro_cur(JobNo, ItemNumber, OrderQty, ItemOrderSourceID, BuildBuy, Source, StatusID, WorkOrderID, ParentItem,
               UserID, DateReq, AckDate)
SELECT @JobNo, @ItemNumber, @OrderQty, isnull(w.ItemOrderSourceID, 2), isnull(i.BuildBuy, 0), '0', 1, @WorkOrderID,
       isnull(@ParentItem, ''), isnull(w.UserID, 0), w.DateReq, ''
FROM (SELECT 1 AS One) x
LEFT JOIN inv_in i ON i.ItemNumber = @ItemNumber
LEFT JOIN pro_cur w ON w.JobNo = @WorkOrderID
GO

-- Reserves UseQty of the item's free stock for the job, taking the inventory locations holding
-- most first. A job whose need is then covered leaves the open order book as reserved.
CREATE PROCEDURE pln_sa_function
    @WorkOrderID varchar(50),
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @UseQty int
AS
SET NOCOUNT ON
DECLARE @Left int, @Location varchar(50), @Held int, @Qty int, @StoreID int, @Parent varchar(50)
IF (SELECT isnull(sum(LocStock), 0) FROM inv_sf WHERE ItemNumber = @ItemNumber AND LocationTypeID = 1 AND LocStock > 0) < @UseQty
BEGIN
    RAISERROR('pln_sa_function: less than %d of %s is free', 16, 1, @UseQty, @ItemNumber)
    RETURN
END
SELECT @Parent = ParentItem FROM pro_cur WHERE JobNo = @JobNo
SET @Left = @UseQty
WHILE @Left > 0
BEGIN
    SELECT TOP 1 @Location = Location, @Held = LocStock, @StoreID = StoreID
    FROM inv_sf WITH (UPDLOCK)
    WHERE ItemNumber = @ItemNumber AND LocationTypeID = 1 AND LocStock > 0
    ORDER BY LocStock DESC, Location
    SET @Qty = CASE WHEN @Held < @Left THEN @Held ELSE @Left END
    EXEC inv_sa_insert @JobNo, @ItemNumber, @Qty, @StoreID, @Location, @Parent, 0, 0, 0
    SET @Left = @Left - @Qty
END
UPDATE p SET StockOrderX = 1, StatusID = 27, AckDate = 'Reserved: stock'
FROM pro_cur p
WHERE p.JobNo = @JobNo AND p.ItemNumber = @ItemNumber
  AND p.OrderQty <= (SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.JobNo = @JobNo AND sa.ItemNumber = @ItemNumber)
UPDATE oe_lns SET WorkOrderStatusID = 27, WorkOrderAckDate = 'Reserved: stock'
WHERE WorkOrderID = @JobNo AND ItemNumber = @ItemNumber
  AND OrderQty <= (SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.JobNo = @JobNo AND sa.ItemNumber = @ItemNumber)
GO

-- The materials (first level of the bill of materials) OrderQty of the item needs, with the free
-- stock of each.
CREATE PROCEDURE oblelio_wip_rawmat_load
    @ItemNumber varchar(50),
    @OrderQty int
AS
SET NOCOUNT ON
SELECT b.ChildItem AS ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, b.Qty AS QtyPer,
       b.Qty * @OrderQty AS Required, isnull(i.UnitDesc, '') AS UnitDescription, isnull(bb.BuildBuy, '') AS BuildBuy,
       isnull(i.LevelsID, 1) AS LevelsID,
       isnull((SELECT sum(sf.LocStock) FROM inv_sf sf WHERE sf.ItemNumber = b.ChildItem AND sf.LocationTypeID = 1), 0) AS Stock
FROM bm_prs b
LEFT JOIN inv_in i ON b.ChildItem = i.ItemNumber
LEFT JOIN inv_bb bb ON i.BuildBuy = bb.BuildBuyID
WHERE b.ItemNumber = @ItemNumber
ORDER BY b.ChildItem
GO

-- ---------------------------------------------------------------------------------- planning reports

-- The rejects logged for an item.
CREATE PROCEDURE rpt_pro_discrepancylog_itemno_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT rj.DateRaised AS [Date], rj.JobNo, rj.ItemNumber, isnull(ty.Code, '') AS Code, isnull(ty.TypeRJ, '') AS Discrepancy,
       rj.Qty
FROM inv_rj_log rj
LEFT JOIN inv_rj_ty ty ON rj.TypeID = ty.TypeID
WHERE rj.ItemNumber = @ItemNumber
ORDER BY rj.TransactionID DESC
GO

-- The rejects logged of one reject type.
CREATE PROCEDURE rpt_pro_discrepancylog_type_load
    @DiscrepancyTypeID int
AS
SET NOCOUNT ON
SELECT rj.DateRaised AS [Date], rj.JobNo, rj.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, rj.Qty
FROM inv_rj_log rj
LEFT JOIN inv_in i ON rj.ItemNumber = i.ItemNumber
WHERE rj.TypeID = @DiscrepancyTypeID
ORDER BY rj.TransactionID DESC
GO

-- Open jobs past their required date, most overdue first.
CREATE PROCEDURE rpt_pro_lateness_currentdate
AS
SET NOCOUNT ON
SELECT p.JobNo, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, p.OrderQty - p.QtyReceived AS OrderQty,
       p.DateReq, datediff(day, p.DateReq, getdate()) AS DaysLate, isnull(st.Status, '') AS Status,
       isnull(p.AckDate, '') AS AckDate, isnull(bb.BuildBuy, '') AS BuildBuy
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
WHERE p.DateReq < getdate() AND p.StockOrderX = 0
ORDER BY p.DateReq
GO

-- Works orders completed between the dates, at the unit cost they were made at.
CREATE PROCEDURE rpt_pro_completedorders_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT a.DateCompleted AS [Date], a.JobNo, a.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, a.OrderQty,
       a.OrderQtyReceived AS QtyCompleted, a.UnitPrice, isnull(ty.ItemType, '') AS Category
FROM ar_lns a
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
WHERE a.BuildBuyStock = 0 AND a.DateCompleted BETWEEN @fromDate AND @tillDate
ORDER BY a.DateCompleted
GO

-- The order book of one item type (CategoryID 0: all).
CREATE PROCEDURE pln_pro_lines_load
    @CategoryID int
AS
SET NOCOUNT ON
SELECT p.JobNo, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, isnull(st.Status, '') AS Status,
       p.OrderQty - p.QtyReceived AS OrderQty, p.DateReq, isnull(p.AckDate, '') AS AckDate,
       isnull(bb.BuildBuy, '') AS BuildBuy, p.Source, p.ItemOrderSourceID, isnull(i.LevelsID, 1) AS LevelsID,
       isnull(i.NonStock, 0) AS NonStock, isnull(i.ReSetCostsOnOrderComp, 0) AS ReSetCostsOnOrderComp,
       isnull(ty.ItemType, '') AS ItemType, p.DateRaised
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
WHERE p.StockOrderX = 0 AND (@CategoryID = 0 OR i.ItemTypeID = @CategoryID)
ORDER BY p.DateReq, p.JobNo
GO

-- The jobs still open for customers' orders of assemblies: the assembly's own job and the
-- sub-assembly jobs raised for it.
CREATE PROCEDURE pln_assy_rmdr
AS
SET NOCOUNT ON
SELECT p.WorkOrderID, p.JobNo, p.ParentItem, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description,
       p.OrderQty - p.QtyReceived AS OrderQty, isnull(bb.BuildBuy, '') AS BuildBuy, isnull(st.Status, '') AS Status,
       p.DateReq, isnull(p.AckDate, '') AS AckDate, isnull(sl.AccountName, '') AS Customer
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
LEFT JOIN oe_lns o ON o.WorkOrderID = p.WorkOrderID
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
WHERE p.ItemOrderSourceID = 2 AND (p.JobNo <> p.WorkOrderID OR i.LevelsID = 0)
ORDER BY p.WorkOrderID, p.JobNo
GO

-- What the works orders due between the dates need of their materials (first level of their
-- bills of materials), against the free stock and what is on order.
CREATE PROCEDURE pln_pro_rawmat_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT d.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, d.Required,
       isnull((SELECT sum(sf.LocStock) FROM inv_sf sf WHERE sf.ItemNumber = d.ItemNumber AND sf.LocationTypeID = 1), 0) AS Stock,
       isnull((SELECT sum(p.OrderQty - p.QtyReceived) FROM pro_cur p WHERE p.ItemNumber = d.ItemNumber AND p.StockOrderX = 0), 0) AS OnOrder,
       isnull(i.UnitDesc, '') AS UnitDescription, isnull(bb.BuildBuy, '') AS BuildBuy
FROM (SELECT b.ChildItem AS ItemNumber, sum(b.Qty * (p.OrderQty - p.QtyReceived)) AS Required
      FROM pro_cur p JOIN bm_prs b ON b.ItemNumber = p.ItemNumber
      WHERE p.BuildBuy = 0 AND p.StockOrderX = 0 AND p.DateReq BETWEEN @fromDate AND @tillDate
      GROUP BY b.ChildItem) d
LEFT JOIN inv_in i ON d.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON i.BuildBuy = bb.BuildBuyID
ORDER BY d.ItemNumber
GO

-- ---------------------------------------------------------------------------------- period reports

-- Order lines shipped between the dates (one customer, or all with AccountID 0), at the
-- customer's prices.
CREATE PROCEDURE rpt_period_sales_load
    @from datetime,
    @till datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT o.DateShipped AS [Date], isnull(sl.AccountName, '') AS Customer, o.ShippingRefNo AS ShippingRef, o.WorkOrderID,
       o.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, o.ContractNo, o.OrderQty AS QtyShipped,
       CONVERT(decimal(19,4), o.UnitPrice * o.ConversionRate) AS UnitPrice, o.ItemDiscount AS Discount,
       isnull(sh.ShipMethod, '') AS ShipMethod, isnull(u.UserName, '') AS SalesUserName, o.InvoiceNo, o.AccountID,
       o.AddressID, isnull(ty.OrderType, '') AS OrderType, o.StockLocationReference AS LotReference, o.ConversionRate
FROM ar_oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
LEFT JOIN sh_methods sh ON o.ShipMethodID = sh.ShipMethodID
LEFT JOIN us_users u ON o.UserID = u.UserID
LEFT JOIN oe_ty ty ON o.ItemOrderTypeID = ty.OrderTypeID
WHERE o.DateShipped BETWEEN @from AND @till AND (@AccountID = 0 OR o.AccountID = @AccountID)
ORDER BY o.DateShipped, o.ShippingRefNo, o.WorkOrderID
GO

-- The shipments made between the dates, one row per shipping reference, with their net value in
-- the customer's currency.
CREATE PROCEDURE rpt_period_sales_load2
    @from datetime,
    @till datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT min(o.DateShipped) AS [Date], o.ShippingRefNo AS ShippingRef, o.AccountID, isnull(sl.AccountName, '') AS Customer,
       count(*) AS Lines, sum(o.OrderQty) AS QtyShipped,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.UnitPrice * o.ConversionRate * (1 - o.ItemDiscount / 100))) AS NetValue,
       sum(o.ShipmentCharges) AS ShipmentCharges, max(o.ConversionRate) AS ConversionRate, max(o.InvoiceNo) AS InvoiceNo
FROM ar_oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
WHERE o.DateShipped BETWEEN @from AND @till AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY o.ShippingRefNo, o.AccountID, sl.AccountName
ORDER BY min(o.DateShipped)
GO

-- Order lines taken between the dates, open or shipped (one row per line), at the customer's
-- prices; Item Value is the line's net value in the company's currency.
CREATE PROCEDURE rpt_period_ordersreceived_load
    @DateFrom datetime,
    @DateTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT min(o.WorkOrderRaised) AS [Date], o.WorkOrderID, o.SalesOrderRef, isnull(sl.AccountName, '') AS Customer,
       o.CustOrderRef AS CustomerRef, o.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, o.ContractNo,
       sum(o.OrderQty) AS OrderQty, CONVERT(decimal(19,4), max(o.UnitPrice * o.ConversionRate)) AS UnitPrice,
       o.ItemDiscount AS Discount, isnull(ty.OrderType, '') AS OrderType, o.ConversionRate,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100))) AS [Item Value], o.AccountID
FROM (SELECT WorkOrderID, SalesOrderRef, AccountID, CustOrderRef, ItemNumber, ContractNo, OrderQty, UnitPrice,
             ItemDiscount, ItemOrderTypeID, ConversionRate, WorkOrderRaised FROM oe_lns
      UNION ALL
      SELECT WorkOrderID, SalesOrderRef, AccountID, CustOrderRef, ItemNumber, ContractNo, OrderQty, UnitPrice,
             ItemDiscount, ItemOrderTypeID, ConversionRate, WorkOrderRaised FROM ar_oe_lns) o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
LEFT JOIN oe_ty ty ON o.ItemOrderTypeID = ty.OrderTypeID
WHERE o.WorkOrderRaised BETWEEN @DateFrom AND @DateTill AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY o.WorkOrderID, o.SalesOrderRef, sl.AccountName, o.CustOrderRef, o.ItemNumber, i.ItemDesc, o.ContractNo,
         o.ItemDiscount, ty.OrderType, o.ConversionRate, o.AccountID
ORDER BY min(o.WorkOrderRaised), o.WorkOrderID
GO

-- Order lines taken between the dates per customer, valued in the company's currency.
CREATE PROCEDURE rpt_period_ordersreceived_load_ct
    @DateFrom datetime,
    @DateTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT o.AccountID, isnull(sl.AccountName, '') AS Customer, count(DISTINCT o.WorkOrderID) AS Lines,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100))) AS [Item Value]
FROM (SELECT WorkOrderID, AccountID, OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM oe_lns
      UNION ALL
      SELECT WorkOrderID, AccountID, OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM ar_oe_lns) o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
WHERE o.WorkOrderRaised BETWEEN @DateFrom AND @DateTill AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY o.AccountID, sl.AccountName
ORDER BY sl.AccountName
GO

-- Goods received between the dates from one supplier (AccountID 0: all), at the purchase price in
-- the supplier's currency, with the advice note they came with (DeliveryNote) and where they were
-- put.
CREATE PROCEDURE rpt_period_purchasing_load
    @DateFrom datetime,
    @DateTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT a.DateCompleted AS [Date], isnull(pl.AccountName, '') AS Supplier, a.PurchaseReference AS PurchaseOrder,
       a.JobNo, a.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, a.PurchaseContractNo AS ContractNo,
       a.OrderQty, a.OrderQtyReceived AS QtyReceived, a.UnitPrice, isnull(nullif(c.ConversionRate, 0), 1) AS ConversionRate,
       CONVERT(decimal(19,4), a.OrderQtyReceived * a.UnitPrice / isnull(nullif(c.ConversionRate, 0), 1)) AS [Item Value],
       a.AdviceNoteNo AS DeliveryNote, isnull(pd.PlantName, '') AS Warehouse, a.StoreLocation AS StockLocation, a.LotReference,
       isnull(sh.ShipMethod, '') AS ShipMethod, a.StockOrderX, a.PurchaseInvoiceNo, a.Source
FROM ar_lns a
LEFT JOIN pl_acc pl ON a.Source = CONVERT(varchar(50), pl.AccountID)
LEFT JOIN cp_cur c ON pl.CurrencyID = c.CurrencyID
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
LEFT JOIN sh_methods sh ON a.ShipMethodID = sh.ShipMethodID
LEFT JOIN plant_description pd ON a.StoreID = pd.PlantID
WHERE a.BuildBuyStock = 1 AND a.DateCompleted BETWEEN @DateFrom AND @DateTill
  AND (@AccountID = 0 OR a.Source = CONVERT(varchar(50), @AccountID))
ORDER BY a.DateCompleted
GO

-- Purchase order lines placed between the dates, per supplier, valued in the company's currency.
CREATE PROCEDURE rpt_period_purchasing_load_new_ct
    @DateFrom datetime,
    @DateTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT p.Source, isnull(pl.AccountName, 'n.a.') AS Supplier, count(*) AS Lines,
       CONVERT(decimal(19,4), sum(p.OrderQty * p.UnitPrice / isnull(nullif(c.ConversionRate, 0), 1))) AS [Item Value]
FROM (SELECT JobNo, Source, OrderQty, UnitPrice, DateRaised FROM pro_cur WHERE BuildBuy = 1 AND OrderLoaded = 1
      UNION ALL
      SELECT JobNo, Source, max(OrderQty), max(UnitPrice), max(DateRaised) FROM ar_lns WHERE BuildBuyStock = 1
      AND JobNo NOT IN (SELECT JobNo FROM pro_cur) GROUP BY JobNo, Source) p
LEFT JOIN pl_acc pl ON p.Source = CONVERT(varchar(50), pl.AccountID)
LEFT JOIN cp_cur c ON pl.CurrencyID = c.CurrencyID
WHERE p.DateRaised BETWEEN @DateFrom AND @DateTill AND (@AccountID = 0 OR p.Source = CONVERT(varchar(50), @AccountID))
GROUP BY p.Source, pl.AccountName
ORDER BY pl.AccountName
GO

-- Sales invoiced between the dates, per invoice: the net sale in the company's currency against
-- the build and buy cost of what was shipped.
CREATE PROCEDURE rpt_period_grossprofit_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT max(isnull(sj.DateRaised, o.DateShipped)) AS [Date], o.InvoiceNo, o.AccountID, isnull(sl.AccountName, '') AS Customer,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100))) AS NetSale,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.CostBuild)) AS CostBuild,
       CONVERT(decimal(19,4), sum(o.OrderQty * o.CostBuy)) AS CostBuy,
       CONVERT(decimal(19,4), sum(o.OrderQty * (o.UnitPrice * (1 - o.ItemDiscount / 100) - o.CostBuild - o.CostBuy))) AS GrossProfit
FROM ar_oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
OUTER APPLY (SELECT TOP 1 sj.DateRaised FROM sj_jr_trn sj WHERE sj.InvoiceNo = o.InvoiceNo ORDER BY sj.TransactionID) sj
WHERE o.InvoiceNo <> 'Not_Invoiced' AND isnull(sj.DateRaised, o.DateShipped) BETWEEN @fromDate AND @tillDate
GROUP BY o.InvoiceNo, o.AccountID, sl.AccountName
ORDER BY max(o.DateShipped)
GO

-- ---------------------------------------------------------------------------------- work centres

-- The attributes page keeps the work station types (list 'oblelio_ws_type') through these.
CREATE PROCEDURE admin_attribute_oblelio_insert
    @attributename varchar(50),
    @tablename varchar(50),
    @attributetypeID int = 0,
    @attributecode varchar(50) = '',
    @Value decimal(19,4) = 0,
    @Code varchar(50) = ''
AS
SET NOCOUNT ON
IF @tablename = 'oblelio_ws_type'
    INSERT oblelio_ws_type(WorkStationType) VALUES (@attributename)
ELSE
    RAISERROR('admin_attribute_oblelio_insert: unknown attribute list %s', 16, 1, @tablename)
GO

CREATE PROCEDURE admin_attribute_oblelio_update
    @AttributeTypeID int,
    @Attribute varchar(50),
    @Description varchar(50),
    @Value decimal(19,4) = 0,
    @Code varchar(50) = ''
AS
SET NOCOUNT ON
IF @Attribute = 'oblelio_ws_type'
    UPDATE oblelio_ws_type SET WorkStationType = @Description WHERE WorkStationTypeID = @AttributeTypeID
ELSE
    RAISERROR('admin_attribute_oblelio_update: unknown attribute list %s', 16, 1, @Attribute)
GO

CREATE PROCEDURE admin_attribute_oblelio_del
    @AttributeTypeID int,
    @Attribute varchar(50)
AS
SET NOCOUNT ON
IF @Attribute = 'oblelio_ws_type'
    DELETE oblelio_ws_type WHERE WorkStationTypeID = @AttributeTypeID
ELSE
    RAISERROR('admin_attribute_oblelio_del: unknown attribute list %s', 16, 1, @Attribute)
GO

-- The work centres with their plant.
CREATE PROCEDURE oblelio_index_load
AS
SET NOCOUNT ON
SELECT o.OpID, o.OpNo, o.OpName, o.PlantID, isnull(pd.PlantName, '') AS PlantName, o.OperationTypeID,
       o.OpNo + ' - ' + o.OpName AS Both
FROM oblelio_op o
LEFT JOIN plant_description pd ON o.PlantID = pd.PlantID
ORDER BY o.OpNo
GO

-- A new work centre; returns its OpID.
CREATE PROCEDURE oblelio_insert
    @OperationName varchar(50),
    @PlantID int,
    @OpNo varchar(50),
    @OperationTypeID int
AS
SET NOCOUNT ON
INSERT oblelio_op(OpNo, OpName, PlantID, OperationTypeID)
VALUES (@OpNo, isnull(@OperationName, ''), isnull(@PlantID, 0), isnull(@OperationTypeID, 0))
SELECT CONVERT(int, SCOPE_IDENTITY()) AS OpID
GO

CREATE PROCEDURE oblelio_details_load
    @OpID int
AS
SET NOCOUNT ON
SELECT o.OpID, o.OpNo, o.OpName, o.PlantID, isnull(pd.PlantName, '') AS PlantName, o.OperationTypeID, o.OperationDesc,
       o.CycleTimeStd, o.OpLabourRate, o.OpLabourRateLastUpdated, o.OpExpensesRate, o.OpExpensesRateLastUpdated,
       o.UnitSetUpCostStd, o.ForwardReleasePeriod, o.InfiniteCapacity, o.ContFeedBatchSched, o.DateRaised
FROM oblelio_op o
LEFT JOIN plant_description pd ON o.PlantID = pd.PlantID
WHERE o.OpID = @OpID
GO

CREATE PROCEDURE oblelio_details_image_load
    @OpID int
AS
SET NOCOUNT ON
SELECT OpID, CategoryID, ImageID, OpImage, CaptionText FROM oblelio_op_image WHERE OpID = @OpID ORDER BY CategoryID, ImageID
GO

-- The standard cycle time and cost rates of a work centre (rates come as text).
CREATE PROCEDURE oblelio_details_costdetails_update
    @OpID int,
    @CycleTimeStd int,
    @OpLabourRate varchar(50),
    @OpLabourRateLastUpdated datetime,
    @OpExpensesRate varchar(50),
    @OpExpensesRateLastUpdated datetime,
    @UnitSetUpCostStd varchar(50)
AS
SET NOCOUNT ON
UPDATE oblelio_op SET CycleTimeStd = @CycleTimeStd,
       OpLabourRate = isnull(TRY_CONVERT(decimal(19,4), @OpLabourRate), 0), OpLabourRateLastUpdated = @OpLabourRateLastUpdated,
       OpExpensesRate = isnull(TRY_CONVERT(decimal(19,4), @OpExpensesRate), 0), OpExpensesRateLastUpdated = @OpExpensesRateLastUpdated,
       UnitSetUpCostStd = isnull(TRY_CONVERT(decimal(19,4), @UnitSetUpCostStd), 0)
WHERE OpID = @OpID
GO

CREATE PROCEDURE oblelio_details_update
    @OpID int,
    @OpNo varchar(50),
    @OpName varchar(50),
    @PlantID int,
    @OperationDesc varchar(1000),
    @OperationTypeID int,
    @CycleTimeStd int,
    @OpLabourRate varchar(50),
    @OpLabourRateLastUpdated datetime,
    @OpExpensesRate varchar(50),
    @OpExpensesRateLastUpdated datetime,
    @ForwardReleasePeriod int,
    @InfiniteCapacity bit,
    @UnitSetUpCostStd varchar(50),
    @ContFeedBatchSched int
AS
SET NOCOUNT ON
UPDATE oblelio_op SET OpNo = @OpNo, OpName = isnull(@OpName, ''), PlantID = @PlantID, OperationDesc = isnull(@OperationDesc, ''),
       OperationTypeID = @OperationTypeID, CycleTimeStd = @CycleTimeStd,
       OpLabourRate = isnull(TRY_CONVERT(decimal(19,4), @OpLabourRate), 0), OpLabourRateLastUpdated = @OpLabourRateLastUpdated,
       OpExpensesRate = isnull(TRY_CONVERT(decimal(19,4), @OpExpensesRate), 0), OpExpensesRateLastUpdated = @OpExpensesRateLastUpdated,
       ForwardReleasePeriod = @ForwardReleasePeriod, InfiniteCapacity = @InfiniteCapacity,
       UnitSetUpCostStd = isnull(TRY_CONVERT(decimal(19,4), @UnitSetUpCostStd), 0), ContFeedBatchSched = @ContFeedBatchSched
WHERE OpID = @OpID
GO

-- Removes a work centre with its work station assignments, images and overtime.
CREATE PROCEDURE oblelio_index_delete
    @OpID int
AS
SET NOCOUNT ON
DELETE oblelio_op_ws WHERE OpID = @OpID
DELETE oblelio_op_image WHERE OpID = @OpID
DELETE oblelio_overtime WHERE OpID = @OpID
DELETE oblelio_op WHERE OpID = @OpID
GO

-- The work stations (plant equipment) of the work centre's plant, Assigned 1 for those assigned
-- to it.
CREATE PROCEDURE oblelio_ws_loadAssigned_workstations
    @OpID int
AS
SET NOCOUNT ON
SELECT e.EquipID AS WorkStationID, e.TagNo, e.TagName, e.EquipTypeID AS WorkStationTypeID,
       isnull(t.WorkStationType, '') AS WorkStationType,
       CASE WHEN a.OpID IS NULL THEN 0 ELSE 1 END AS Assigned
FROM plant_equip_ref e
LEFT JOIN oblelio_ws_type t ON e.EquipTypeID = t.WorkStationTypeID
LEFT JOIN oblelio_op_ws a ON a.WorkStationID = e.EquipID AND a.OpID = @OpID
ORDER BY CASE WHEN a.OpID IS NULL THEN 1 ELSE 0 END, e.TagNo
GO

-- AssignDeassign 1 assigns the work station to the work centre, anything else takes it off.
CREATE PROCEDURE oblelio_ws_assign_deassign_workstation
    @WorkStationID int,
    @OpID int,
    @AssignDeassign int
AS
SET NOCOUNT ON
IF @AssignDeassign = 1
BEGIN
    IF NOT EXISTS (SELECT 1 FROM oblelio_op_ws WHERE OpID = @OpID AND WorkStationID = @WorkStationID)
        INSERT oblelio_op_ws(OpID, WorkStationID) VALUES (@OpID, @WorkStationID)
END
ELSE
    DELETE oblelio_op_ws WHERE OpID = @OpID AND WorkStationID = @WorkStationID
GO

CREATE PROCEDURE oblelio_details_Imageindex_load
    @OpID int,
    @CategoryID int
AS
SET NOCOUNT ON
SELECT ImageID, CaptionText, DateRaised FROM oblelio_op_image WHERE OpID = @OpID AND CategoryID = @CategoryID ORDER BY ImageID
GO

-- Hours each work station (WorkStationID 0: all) of the work centre was busy per day between the
-- dates, against the days' hours, from the operations run there.
CREATE PROCEDURE oblelio_wip_utilisation_load
    @OpID int,
    @fromDate datetime,
    @tillDate datetime,
    @WorkStationID int
AS
SET NOCOUNT ON
SELECT CONVERT(date, w.DateStarted) AS [Date], w.WorkStationID,
       CONVERT(decimal(19,2), sum(datediff(minute, w.DateStarted, isnull(w.DateCompleted, getdate()))) / 60.0) AS HoursBusy,
       count(*) AS Operations, sum(w.Qty) AS Qty
FROM oblelio_wip w
WHERE w.OpID = @OpID AND w.DateStarted BETWEEN @fromDate AND @tillDate
  AND (@WorkStationID = 0 OR w.WorkStationID = @WorkStationID)
GROUP BY CONVERT(date, w.DateStarted), w.WorkStationID
ORDER BY CONVERT(date, w.DateStarted), w.WorkStationID
GO

-- As oblelio_wip_utilisation_load for work centres scheduled in batches: per batch (the jobs
-- started together) rather than per operation.
CREATE PROCEDURE oblelio_wip_scheduledbatch_utilisation_load
    @OpID int,
    @fromDate datetime,
    @tillDate datetime,
    @WorkStationID int
AS
SET NOCOUNT ON
SELECT CONVERT(date, w.DateStarted) AS [Date], w.WorkStationID, w.DateStarted AS BatchStarted,
       CONVERT(decimal(19,2), max(datediff(minute, w.DateStarted, isnull(w.DateCompleted, getdate()))) / 60.0) AS HoursBusy,
       count(*) AS Operations, sum(w.Qty) AS Qty
FROM oblelio_wip w
WHERE w.OpID = @OpID AND w.DateStarted BETWEEN @fromDate AND @tillDate
  AND (@WorkStationID = 0 OR w.WorkStationID = @WorkStationID)
GROUP BY CONVERT(date, w.DateStarted), w.WorkStationID, w.DateStarted
ORDER BY w.DateStarted, w.WorkStationID
GO

-- How long jobs waited at the work centre before they were started, per day.
CREATE PROCEDURE oblelio_wip_waitingtime_load
    @OpID int,
    @fromDate datetime,
    @tillDate datetime,
    @WorkStationID int
AS
SET NOCOUNT ON
SELECT CONVERT(date, w.DateArrived) AS [Date], count(*) AS Jobs,
       CONVERT(decimal(19,2), avg(datediff(minute, w.DateArrived, isnull(w.DateStarted, getdate())) / 60.0)) AS AvgHoursWaiting,
       CONVERT(decimal(19,2), max(datediff(minute, w.DateArrived, isnull(w.DateStarted, getdate())) / 60.0)) AS MaxHoursWaiting
FROM oblelio_wip w
WHERE w.OpID = @OpID AND w.DateArrived BETWEEN @fromDate AND @tillDate
  AND (@WorkStationID = 0 OR w.WorkStationID = @WorkStationID)
GROUP BY CONVERT(date, w.DateArrived)
ORDER BY CONVERT(date, w.DateArrived)
GO

CREATE PROCEDURE oblelio_details_Image_delete
    @OpID int,
    @ImageID varchar(50),
    @CategoryID int
AS
SET NOCOUNT ON
DELETE oblelio_op_image WHERE OpID = @OpID AND ImageID = @ImageID AND CategoryID = @CategoryID
GO

CREATE PROCEDURE oblelio_details_image_insert
    @OpID int,
    @CategoryID int,
    @ImageID varchar(50),
    @OpImage varbinary(max)
AS
SET NOCOUNT ON
DELETE oblelio_op_image WHERE OpID = @OpID AND ImageID = @ImageID AND CategoryID = @CategoryID
INSERT oblelio_op_image(OpID, CategoryID, ImageID, OpImage) VALUES (@OpID, @CategoryID, @ImageID, @OpImage)
GO

CREATE PROCEDURE oblelio_details_caption_update
    @OpID int,
    @ImageID varchar(50),
    @CategoryID int,
    @CaptionText varchar(2500)
AS
SET NOCOUNT ON
UPDATE oblelio_op_image SET CaptionText = isnull(@CaptionText, '')
WHERE OpID = @OpID AND ImageID = @ImageID AND CategoryID = @CategoryID
GO

-- The overtime planned on the shift of the work centre (OpID 0: every work centre of the plant)
-- for the 31 days from fromDate.
CREATE PROCEDURE oblelio_overtime_graph_load
    @PlantID int,
    @ShiftName varchar(50),
    @fromDate datetime,
    @OpID int
AS
SET NOCOUNT ON
SELECT o.OTDate AS [Date], o.OpID, o.OverTime, o.OverTimeRatio
FROM (SELECT OpID, OverTime, OverTimeRatio, dateadd(day, DayID - 1, datefromparts(YearID, 1, 1)) AS OTDate
      FROM oblelio_overtime
      WHERE PlantID = @PlantID AND ShiftName = @ShiftName AND (@OpID = 0 OR OpID = @OpID)) o
WHERE o.OTDate >= CONVERT(date, @fromDate) AND o.OTDate < dateadd(day, 31, CONVERT(date, @fromDate))
ORDER BY o.OTDate, o.OpID
GO

-- Overtime for a day (DayID of YearID) replaces what was planned for it.
CREATE PROCEDURE oblelio_overtime_insert
    @OpID int,
    @PlantID int,
    @ShiftName varchar(50),
    @YearID int,
    @DayID int,
    @OverTime int,
    @OverTimeRatio decimal(19,4),
    @UserID int
AS
SET NOCOUNT ON
DELETE oblelio_overtime WHERE OpID = @OpID AND PlantID = @PlantID AND ShiftName = @ShiftName AND YearID = @YearID AND DayID = @DayID
INSERT oblelio_overtime(OpID, PlantID, ShiftName, YearID, DayID, OverTime, OverTimeRatio, UserID)
VALUES (@OpID, @PlantID, @ShiftName, @YearID, @DayID, @OverTime, isnull(@OverTimeRatio, 1), @UserID)
GO

CREATE PROCEDURE oblelio_overtime_delete
    @OpID int,
    @PlantID int,
    @ShiftName varchar(50),
    @YearID int,
    @DayID int
AS
SET NOCOUNT ON
DELETE oblelio_overtime WHERE OpID = @OpID AND PlantID = @PlantID AND ShiftName = @ShiftName AND YearID = @YearID AND DayID = @DayID
GO

-- Works order lines to build (OrderLoaded 0 not yet loaded onto the work centres, 1 loaded) due
-- within ForwardWindow days.
CREATE PROCEDURE oblelio_orderlines_load
    @OrderLoaded int,
    @ForwardWindow int
AS
SET NOCOUNT ON
SELECT p.JobNo, p.WorkOrderID, p.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, p.OrderQty - p.QtyReceived AS OrderQty,
       p.DateReq, isnull(p.AckDate, '') AS AckDate, isnull(st.Status, '') AS Status, p.StatusID, isnull(i.ProcessID, '') AS ProcessID
FROM pro_cur p
LEFT JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
WHERE p.BuildBuy = 0 AND p.StockOrderX = 0 AND p.OrderLoaded = @OrderLoaded
  AND (p.DateReq IS NULL OR p.DateReq < dateadd(day, @ForwardWindow + 1, CONVERT(date, getdate())))
ORDER BY p.DateReq, p.JobNo
GO

-- ---------------------------------------------------------------------------------- production plan (masDB)

-- The planned stock orders required between the dates, with the state of the job each was
-- released as (pro_cur; 'Loaded' once it has left the order book). mas_newstockorders_page
-- imports CSV rows into this table by position, so the columns keep this order: StockOrder,
-- ItemNumber, Description, OrderQty, UnitDescription, Unit, DateReq, LeadTime, UnitPrice,
-- ShipMethodID, BuildBuy, TransactionID, ContractNo, AccountID (the job's source, text as the
-- page writes a process into it), Status, StatusID; ForeCastID follows for mas_forecast_update.
CREATE PROCEDURE mas_forecast_load
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT f.StockOrder, f.ItemNumber, isnull(i.ItemDesc, 'n.a.') AS Description, f.OrderQty,
       isnull(i.UnitDesc, '') AS UnitDescription, isnull(i.Unit, 1) AS Unit, f.DateReq,
       isnull(i.DefaultLeadTime, 0) AS LeadTime, isnull(p.UnitPrice, 0) AS UnitPrice,
       isnull(p.ShipMethodID, 0) AS ShipMethodID, isnull(bb.BuildBuy, '') AS BuildBuy, f.ForeCastID AS TransactionID,
       isnull(p.PurchaseContractNo, '') AS ContractNo, isnull(p.Source, '0') AS AccountID,
       isnull(st.Status, 'Loaded') AS Status, isnull(nullif(p.StatusID, 0), 12) AS StatusID, f.ForeCastID
FROM mas_forecast f
LEFT JOIN inv_in i ON f.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON i.BuildBuy = bb.BuildBuyID
OUTER APPLY (SELECT TOP 1 c.UnitPrice, c.ShipMethodID, c.PurchaseContractNo, c.Source, c.StatusID FROM pro_cur c
             WHERE c.JobNo = f.StockOrder AND c.ItemNumber = f.ItemNumber ORDER BY c.TransactionID) p
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
WHERE f.DateReq BETWEEN @fromDate AND @tillDate
ORDER BY f.DateReq, f.ItemNumber
GO

CREATE PROCEDURE mas_forecast_insert
    @StockOrder varchar(50),
    @ItemNumber varchar(50),
    @OrderQty int,
    @DateReq datetime,
    @UserID int
AS
SET NOCOUNT ON
INSERT mas_forecast(StockOrder, ItemNumber, OrderQty, DateReq, UserID)
VALUES (isnull(@StockOrder, ''), @ItemNumber, @OrderQty, isnull(@DateReq, getdate()), @UserID)
GO

CREATE PROCEDURE mas_forecast_update
    @ForeCastID int,
    @OrderQty int,
    @DateReq datetime,
    @UserID int
AS
SET NOCOUNT ON
UPDATE mas_forecast SET OrderQty = @OrderQty, DateReq = isnull(@DateReq, DateReq), UserID = @UserID, LastUpdated = getdate()
WHERE ForeCastID = @ForeCastID
GO

CREATE PROCEDURE mas_forecast_delete
    @ForeCastID int
AS
SET NOCOUNT ON
DELETE mas_forecast WHERE ForeCastID = @ForeCastID
GO

-- An item's plan for the year by Month (the chart's axis): what was planned, made or received,
-- and shipped each month. Table 1: its free stock now (first column).
CREATE PROCEDURE mas_forecast_item_load
    @YearID int,
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT left(datename(month, datefromparts(@YearID, m.MonthNo, 1)), 3) AS Month,
       isnull((SELECT sum(f.OrderQty) FROM mas_forecast f WHERE f.ItemNumber = @ItemNumber
               AND year(f.DateReq) = @YearID AND month(f.DateReq) = m.MonthNo), 0) AS Planned,
       isnull((SELECT sum(a.OrderQtyReceived) FROM ar_lns a WHERE a.ItemNumber = @ItemNumber
               AND year(a.DateCompleted) = @YearID AND month(a.DateCompleted) = m.MonthNo), 0) AS Made,
       isnull((SELECT sum(o.OrderQty) FROM ar_oe_lns o WHERE o.ItemNumber = @ItemNumber
               AND year(o.DateShipped) = @YearID AND month(o.DateShipped) = m.MonthNo), 0) AS Shipped
FROM (VALUES (1), (2), (3), (4), (5), (6), (7), (8), (9), (10), (11), (12)) m(MonthNo)
ORDER BY m.MonthNo
SELECT isnull(sum(LocStock), 0) AS Available FROM inv_sf WHERE ItemNumber = @ItemNumber AND LocationTypeID = 1
GO

-- Per stock item: what is held, what of it is allocated to jobs, what the open sales order lines
-- need, what is on order and what is left free against them.
CREATE PROCEDURE mas_commitments_stock_load
AS
SET NOCOUNT ON
SELECT d.ItemNumber, d.Description, d.Stock, d.Allocated, d.Committed, d.OnOrder,
       d.Stock + d.Allocated - d.Committed AS Free
FROM (SELECT i.ItemNumber, i.ItemDesc AS Description,
             isnull((SELECT sum(sf.LocStock) FROM inv_sf sf WHERE sf.ItemNumber = i.ItemNumber AND sf.LocationTypeID = 1), 0) AS Stock,
             isnull((SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.ItemNumber = i.ItemNumber), 0) AS Allocated,
             isnull((SELECT sum(o.OrderQty) FROM oe_lns o WHERE o.ItemNumber = i.ItemNumber), 0) AS Committed,
             isnull((SELECT sum(p.OrderQty - p.QtyReceived) FROM pro_cur p WHERE p.ItemNumber = i.ItemNumber
                     AND p.StockOrderX = 0), 0) AS OnOrder
      FROM inv_in i
      WHERE i.NonStock = 0) d
WHERE d.Stock <> 0 OR d.Allocated <> 0 OR d.Committed <> 0 OR d.OnOrder <> 0
ORDER BY d.ItemNumber
GO
