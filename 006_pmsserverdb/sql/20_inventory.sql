-- Stored procedures: inventory (InvBaseDB, InvRptDB, StorDB, IndexDB, bmDB, InvSRODB, InvTrnDB).
-- Run after 01_tables.sql.
--
-- Stock model: inv_sf.LocStock is the free stock of an item at a location; inv_sa holds the stock
-- allocated (reserved) to a job from a location, still there but no longer free. Every stock that
-- comes into or leaves a location is written to inv_sa_sf_mov as a 'Credit' or 'Debit' row, which
-- the movement, debit/credit, usage and valuation reports read.

-- ---------------------------------------------------------------------------------- item index

-- Items whose ItemNumber (Col 0), ItemDesc (1) or SupplierDesc (2) starts with str, ten at a time
-- in that column's order; CategoryID above 0 keeps one item type. BuildBuyID is BuildBuy again for
-- the item dialog, which takes it as its build or buy choice; the storage page binds the
-- ItemMaterialID.
CREATE PROCEDURE inv_in_str
    @str varchar(50),
    @Col int,
    @CategoryID int = 0
AS
SET NOCOUNT ON
SELECT TOP 10 i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.ItemTypeID, isnull(ty.ItemType, 'n.a.') AS Category,
       i.LevelsID, i.BuildBuy, i.ProcessID, i.NonStock, i.Discontinued, i.Unit, i.UnitDesc, i.AvgVal,
       i.BuildBuy AS BuildBuyID, i.ItemTaxCodeID, i.ReOrderLevel, i.ItemMaterialID
FROM inv_in i
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
WHERE (isnull(@CategoryID, 0) <= 0 OR i.ItemTypeID = @CategoryID)
  AND ((@Col = 0 AND i.ItemNumber LIKE @str + '%') OR (@Col = 1 AND i.ItemDesc LIKE @str + '%')
       OR (@Col = 2 AND i.SupplierDesc LIKE @str + '%'))
ORDER BY CASE @Col WHEN 1 THEN i.ItemDesc WHEN 2 THEN i.SupplierDesc ELSE i.ItemNumber END, i.ItemNumber
GO

-- The ten items after (Dir 1) or before (Dir 0) ItemNumber, in ItemNumber order.
CREATE PROCEDURE inv_in_seamless
    @ItemNumber varchar(50),
    @Dir int,
    @CategoryID int = 0
AS
SET NOCOUNT ON
SELECT * FROM (
    SELECT TOP 10 i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.ItemTypeID, isnull(ty.ItemType, 'n.a.') AS Category,
           i.LevelsID, i.BuildBuy, i.ProcessID, i.NonStock, i.Discontinued, i.Unit, i.UnitDesc, i.AvgVal,
           i.BuildBuy AS BuildBuyID, i.ItemTaxCodeID, i.ReOrderLevel, i.ItemMaterialID
    FROM inv_in i
    LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
    WHERE (isnull(@CategoryID, 0) <= 0 OR i.ItemTypeID = @CategoryID)
      AND ((@Dir = 1 AND i.ItemNumber > @ItemNumber) OR (@Dir <> 1 AND i.ItemNumber < @ItemNumber))
    ORDER BY CASE WHEN @Dir = 1 THEN i.ItemNumber END, CASE WHEN @Dir <> 1 THEN i.ItemNumber END DESC
) d
ORDER BY d.ItemNumber
GO

-- As inv_in_seamless, stepping by item description.
CREATE PROCEDURE inv_in_seamlessb
    @ItemDesc varchar(50),
    @Dir int,
    @CategoryID int = 0
AS
SET NOCOUNT ON
SELECT * FROM (
    SELECT TOP 10 i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.ItemTypeID, isnull(ty.ItemType, 'n.a.') AS Category,
           i.LevelsID, i.BuildBuy, i.ProcessID, i.NonStock, i.Discontinued, i.Unit, i.UnitDesc, i.AvgVal,
           i.BuildBuy AS BuildBuyID, i.ItemTaxCodeID, i.ReOrderLevel, i.ItemMaterialID
    FROM inv_in i
    LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
    WHERE (isnull(@CategoryID, 0) <= 0 OR i.ItemTypeID = @CategoryID)
      AND ((@Dir = 1 AND i.ItemDesc > @ItemDesc) OR (@Dir <> 1 AND i.ItemDesc < @ItemDesc))
    ORDER BY CASE WHEN @Dir = 1 THEN i.ItemDesc END, CASE WHEN @Dir <> 1 THEN i.ItemDesc END DESC
) d
ORDER BY d.ItemDesc
GO

-- As inv_in_seamless, stepping by supplier description.
CREATE PROCEDURE inv_in_seamlessc
    @SupplierDesc varchar(50),
    @Dir int,
    @CategoryID int = 0
AS
SET NOCOUNT ON
SELECT * FROM (
    SELECT TOP 10 i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.ItemTypeID, isnull(ty.ItemType, 'n.a.') AS Category,
           i.LevelsID, i.BuildBuy, i.ProcessID, i.NonStock, i.Discontinued, i.Unit, i.UnitDesc, i.AvgVal,
           i.BuildBuy AS BuildBuyID, i.ItemTaxCodeID, i.ReOrderLevel, i.ItemMaterialID
    FROM inv_in i
    LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
    WHERE (isnull(@CategoryID, 0) <= 0 OR i.ItemTypeID = @CategoryID)
      AND ((@Dir = 1 AND i.SupplierDesc > @SupplierDesc) OR (@Dir <> 1 AND i.SupplierDesc < @SupplierDesc))
    ORDER BY CASE WHEN @Dir = 1 THEN i.SupplierDesc END, CASE WHEN @Dir <> 1 THEN i.SupplierDesc END DESC
) d
ORDER BY d.SupplierDesc
GO

-- ---------------------------------------------------------------------------------- item details

-- Table 0: the item, with OnOrder (open works and purchase orders) and Req (open sales order
-- lines). Table 1: its stock per location (Stock, JobNo 'n.a.') and its allocations (Reserved, with
-- the job); Stock and Reserved are text, the page puts 'n.a.' in the empty ones.
CREATE PROCEDURE inv_details_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.ItemTypeID, i.ItemClassID, i.ItemMaterialID, i.LevelsID,
       i.BuildBuy, i.ProcessID, i.NonStock, i.Unit, i.UnitDesc, i.Weight, i.AvgVal, i.ReOrderLevel,
       i.ReOrderQty, i.Discontinued, i.ItemTaxCodeID, i.DefaultLeadTime, i.LastUpdated,
       isnull((SELECT sum(p.OrderQty - p.QtyReceived) FROM pro_cur p
               WHERE p.ItemNumber = i.ItemNumber AND p.StockOrderX = 0), 0) AS OnOrder,
       isnull((SELECT sum(o.OrderQty) FROM oe_lns o WHERE o.ItemNumber = i.ItemNumber), 0) AS Req
FROM inv_in i
WHERE i.ItemNumber = @ItemNumber
SELECT Warehouse, Location, LocationCode, Stock, Reserved, LotReference, JobNo, WorkOrderID
FROM (
    SELECT isnull(pd.PlantName, '') AS Warehouse, sf.Location, isnull(lt.LocationCode, '') AS LocationCode,
           CONVERT(varchar(20), sf.LocStock) AS Stock, CONVERT(varchar(20), NULL) AS Reserved,
           sf.LotReference, CONVERT(varchar(50), 'n.a.') AS JobNo, CONVERT(varchar(50), '') AS WorkOrderID, 0 AS Part
    FROM inv_sf sf
    LEFT JOIN plant_description pd ON sf.StoreID = pd.PlantID
    LEFT JOIN inv_loc_ty lt ON sf.LocationTypeID = lt.LocationTypeID
    WHERE sf.ItemNumber = @ItemNumber
    UNION ALL
    SELECT isnull(pd.PlantName, ''), sa.StoreLocation, isnull(lt.LocationCode, ''), NULL,
           CONVERT(varchar(20), sa.Qtya), NULL, sa.JobNo, sa.JobNo, 1
    FROM inv_sa sa
    LEFT JOIN plant_description pd ON sa.StoreID = pd.PlantID
    LEFT JOIN inv_loc_ty lt ON sa.LocationTypeID = lt.LocationTypeID
    WHERE sa.ItemNumber = @ItemNumber
) d
ORDER BY d.Part, d.Warehouse, d.Location
GO

-- ItemDesc 'n.a.' sends only the re-order level and quantity (the re-order pages).
CREATE PROCEDURE inv_details_update
    @ItemNumber varchar(50),
    @ItemDesc varchar(50),
    @SupplierDesc varchar(50),
    @BuildBuy int,
    @UnitDesc varchar(50),
    @Weight decimal(19,4),
    @ReOrderLevel int,
    @ReOrderQty int,
    @BaseUnit int,
    @LevelsID int,
    @NonStock int,
    @ItemTypeID int,
    @ItemMaterialID int
AS
SET NOCOUNT ON
IF @ItemDesc = 'n.a.'
    UPDATE inv_in SET ReOrderLevel = @ReOrderLevel, ReOrderQty = @ReOrderQty, LastUpdated = getdate()
    WHERE ItemNumber = @ItemNumber
ELSE
    UPDATE inv_in SET ItemDesc = @ItemDesc, SupplierDesc = isnull(@SupplierDesc, ''), BuildBuy = @BuildBuy,
           UnitDesc = isnull(@UnitDesc, ''), Weight = isnull(@Weight, 0), ReOrderLevel = @ReOrderLevel,
           ReOrderQty = @ReOrderQty, Unit = @BaseUnit, LevelsID = @LevelsID, NonStock = @NonStock,
           ItemTypeID = @ItemTypeID, ItemMaterialID = @ItemMaterialID, LastUpdated = getdate()
    WHERE ItemNumber = @ItemNumber
GO

-- Table 0: the item's build details and its primary supplier's terms (su_con DefaultContract 1).
-- Table 1: OtherCostsFixed, the sum of its fixed build costs (inv_bf).
CREATE PROCEDURE inv_buildpurch_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.BuildBuy, i.ProcessID, i.BuildDetails, i.BuildDetailsLastUpdated,
       i.DefaultLeadTime AS LeadTimeB, i.ReSetCostsOnOrderComp, i.AvgVal,
       isnull(c.AccountID, 0) AS AccountID, isnull(p.AccountName, '') AS AccountName,
       isnull(c.ContractNo, '') AS ContractNo, isnull(c.LeadTime, 0) AS LeadTime, isnull(c.MinQty, 0) AS MinQty,
       isnull(c.UnitPrice, 0) AS UnitPrice
FROM inv_in i
LEFT JOIN su_con c ON c.TransactionID = (SELECT TOP 1 s.TransactionID FROM su_con s
                                         WHERE s.ItemNumber = i.ItemNumber AND s.DefaultContract = 1
                                         ORDER BY s.TransactionID)
LEFT JOIN pl_acc p ON c.AccountID = p.AccountID
WHERE i.ItemNumber = @ItemNumber
SELECT isnull(sum(Units * UnitValue), 0) AS OtherCostsFixed FROM inv_bf WHERE ItemNumber = @ItemNumber
GO

CREATE PROCEDURE inv_build_update
    @ItemNumber varchar(50),
    @ItemDesc varchar(50),
    @SupplierDesc varchar(50),
    @BuildDetails varchar(1500),
    @BuildProcessID varchar(50),
    @LeadTime int,
    @ResetCosts int
AS
SET NOCOUNT ON
UPDATE inv_in SET ItemDesc = @ItemDesc, SupplierDesc = isnull(@SupplierDesc, ''),
       BuildDetails = isnull(@BuildDetails, ''), BuildDetailsLastUpdated = getdate(),
       ProcessID = isnull(@BuildProcessID, ''), DefaultLeadTime = @LeadTime, ReSetCostsOnOrderComp = @ResetCosts,
       LastUpdated = getdate()
WHERE ItemNumber = @ItemNumber
GO

-- Table 0: the item's analysis attributes, its standard selling price (lowest quantity break of the
-- first price type) and UsageAg, the quantity debited from stock over the last year. Table 1: its
-- child items (bill of materials) with their unit values, named as bm_assy names them. Table 2: its
-- similar items.
CREATE PROCEDURE inv_stockanalysis_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT i.ItemNumber, i.ItemDesc, i.SupplierDesc, i.ItemClassID, i.ItemTypeID, i.ItemMaterialID, i.Discontinued,
       i.AvgVal, i.LevelsID,
       isnull((SELECT TOP 1 sp.UnitPrice FROM inv_sp sp WHERE sp.ItemNumber = i.ItemNumber
               ORDER BY sp.PriceTypeID, sp.QtyBreak), 0) AS StandardSellingPrice,
       (SELECT sum(m.Qty) FROM inv_sa_sf_mov m WHERE m.ItemNumber = i.ItemNumber AND m.LogType = 'Debit'
          AND m.DateLogged >= dateadd(year, -1, getdate())) AS UsageAg
FROM inv_in i
WHERE i.ItemNumber = @ItemNumber
SELECT isnull(ty.ItemType, 'n.a.') AS Category, b.ChildItem, isnull(c.ItemDesc, '') AS Description, b.Qty,
       isnull(lv.Levels, '') AS Bom, isnull(m.ItemMaterial, 'n.a.') AS Material, isnull(bb.BuildBuy, '') AS BuildBuy,
       isnull(c.AvgVal, 0) AS UnitValue, isnull(c.LevelsID, 1) AS LevelsID, b.LastUpdated
FROM bm_prs b
LEFT JOIN inv_in c ON b.ChildItem = c.ItemNumber
LEFT JOIN inv_ty ty ON c.ItemTypeID = ty.ItemTypeID
LEFT JOIN bm_ty lv ON c.LevelsID = lv.LevelsID
LEFT JOIN inv_mat m ON c.ItemMaterialID = m.ItemMaterialID
LEFT JOIN inv_bb bb ON c.BuildBuy = bb.BuildBuyID
WHERE b.ItemNumber = @ItemNumber
ORDER BY b.ChildItem
SELECT s.Similar, s.Similar + '  ' + isnull(c.ItemDesc, '') AS SimilarDesc
FROM inv_sim s
LEFT JOIN inv_in c ON s.Similar = c.ItemNumber
WHERE s.ItemNumber = @ItemNumber AND s.SL = 'SIM'
ORDER BY s.Similar
GO

CREATE PROCEDURE inv_stockanalysis_update
    @ItemNumber varchar(50),
    @ItemDesc varchar(50),
    @SupplierDesc varchar(50),
    @ItemClassID int,
    @ItemTypeID int,
    @ItemMaterialID int,
    @Discontinued bit
AS
SET NOCOUNT ON
UPDATE inv_in SET ItemDesc = @ItemDesc, SupplierDesc = isnull(@SupplierDesc, ''), ItemClassID = @ItemClassID,
       ItemTypeID = @ItemTypeID, ItemMaterialID = @ItemMaterialID, Discontinued = @Discontinued,
       LastUpdated = getdate()
WHERE ItemNumber = @ItemNumber
GO

-- Table 0: the item's open sales order works orders (ItemOrderSourceID 2; StockOrder the stock
-- order a line is reserved against), table 1 its open stock orders (ItemOrderSourceID 1), table 2
-- its completed works and purchase orders.
CREATE PROCEDURE inv_order_details
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT p.JobNo, p.PurchaseReference AS StockOrder, p.ItemNumber, p.OrderQty, p.QtyReceived,
       isnull(bb.BuildBuy, '') AS BuildBuy, p.Source, p.StatusID, isnull(st.Status, '') AS Status, p.DateRaised,
       p.DateReq, p.AckDate, p.StockOrderX, i.NonStock, i.ReSetCostsOnOrderComp
FROM pro_cur p
JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
WHERE p.ItemNumber = @ItemNumber AND p.ItemOrderSourceID = 2
ORDER BY p.DateReq
SELECT p.JobNo, p.ItemNumber, p.OrderQty, p.QtyReceived, isnull(bb.BuildBuy, '') AS BuildBuy,
       p.Source, p.StatusID, isnull(st.Status, '') AS Status, p.DateRaised, p.DateReq, p.AckDate, p.StockOrderX,
       i.NonStock, i.ReSetCostsOnOrderComp
FROM pro_cur p
JOIN inv_in i ON p.ItemNumber = i.ItemNumber
LEFT JOIN inv_bb bb ON p.BuildBuy = bb.BuildBuyID
LEFT JOIN pro_st st ON p.StatusID = st.StatusID
WHERE p.ItemNumber = @ItemNumber AND p.ItemOrderSourceID = 1 AND p.StockOrderX = 0
ORDER BY p.DateReq
SELECT a.JobNo AS StockOrder, a.ItemNumber, a.OrderQty, a.OrderQtyReceived AS QtyReceived,
       isnull(bb.BuildBuy, '') AS BuildBuy, a.Source, 0 AS StatusID, a.DateRaised, a.DateReq,
       a.DateCompleted AS Completed
FROM ar_lns a
LEFT JOIN inv_bb bb ON a.BuildBuyStock = bb.BuildBuyID
WHERE a.ItemNumber = @ItemNumber
ORDER BY a.DateCompleted DESC
GO

-- Stock debited and credited per month between the dates, for the usage chart (Month is the axis).
CREATE PROCEDURE inv_usage_load
    @ItemNumber varchar(50),
    @fromDate datetime,
    @tillDate datetime
AS
SET NOCOUNT ON
SELECT CONVERT(varchar(7), m.DateLogged, 120) AS [Month],
       sum(CASE WHEN m.LogType = 'Debit' THEN m.Qty ELSE 0 END) AS Used,
       sum(CASE WHEN m.LogType = 'Credit' THEN m.Qty ELSE 0 END) AS Received
FROM inv_sa_sf_mov m
WHERE m.ItemNumber = @ItemNumber AND m.DateLogged BETWEEN @fromDate AND @tillDate
GROUP BY CONVERT(varchar(7), m.DateLogged, 120)
ORDER BY [Month]
GO

-- The stock transaction log of an item (every item when ItemNumber is empty) from fromDate on.
CREATE PROCEDURE inv_trans_load
    @ItemNumber varchar(50),
    @fromDate datetime
AS
SET NOCOUNT ON
SELECT m.DateLogged AS [Date], m.ItemNumber, m.LogType, m.Qty, m.StoreLocation AS Location,
       isnull(ty.TransactionType, 'n.a.') AS TransactionType, m.Reference, isnull(u.UserName, '') AS Username,
       m.JobNo, m.TransactionID
FROM inv_sa_sf_mov m
LEFT JOIN inv_trn_ty ty ON m.TransactionTypeID = ty.TransactionTypeID
LEFT JOIN us_users u ON m.UserID = u.UserID
WHERE (isnull(@ItemNumber, '') = '' OR m.ItemNumber = @ItemNumber) AND m.DateLogged >= @fromDate
ORDER BY m.TransactionID DESC
GO

-- ---------------------------------------------------------------------------------- suppliers of an item

CREATE PROCEDURE inv_alternatesuppliers_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT c.TransactionID, c.AccountID, isnull(p.AccountName, '') AS Supplier, c.ContractNo, c.LeadTime, c.MinQty,
       c.UnitPrice, c.ShipMethodID, c.DefaultContract, isnull(cur.CurrencySymbol, '') AS CurrencySymbol,
       isnull(cur.ConversionRate, 1.0) AS ConversionRate
FROM su_con c
LEFT JOIN pl_acc p ON c.AccountID = p.AccountID
LEFT JOIN cp_cur cur ON p.CurrencyID = cur.CurrencyID
WHERE c.ItemNumber = @ItemNumber
ORDER BY c.DefaultContract DESC, p.AccountName
GO

-- One supplier contract's terms (su_con TransactionID); the price comes as text.
CREATE PROCEDURE inv_vu
    @TransactionID int,
    @LeadTime int,
    @UnitPrice varchar(50),
    @ShipMethodID int,
    @MinQty int
AS
SET NOCOUNT ON
UPDATE su_con SET LeadTime = @LeadTime, UnitPrice = CONVERT(decimal(19,4), isnull(nullif(@UnitPrice, ''), '0')),
       ShipMethodID = @ShipMethodID, MinQty = @MinQty, LastUpdated = getdate()
WHERE TransactionID = @TransactionID
GO

-- ---------------------------------------------------------------------------------- catalog

CREATE PROCEDURE inv_image_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT ItemNumber, ImageID, DisplayTitle, DescriptionText1, DescriptionText2, DisplayInCatalog, LastUpdated
FROM inv_image WHERE ItemNumber = @ItemNumber
GO

CREATE PROCEDURE inv_image_insert
    @ItemNumber varchar(50),
    @ImageID varchar(50)
AS
SET NOCOUNT ON
IF EXISTS (SELECT 1 FROM inv_image WHERE ItemNumber = @ItemNumber)
    UPDATE inv_image SET ImageID = @ImageID, LastUpdated = getdate() WHERE ItemNumber = @ItemNumber
ELSE
    INSERT inv_image(ItemNumber, ImageID) VALUES (@ItemNumber, @ImageID)
GO

CREATE PROCEDURE inv_catalog_update
    @ItemNumber varchar(50),
    @ImageID varchar(50),
    @DisplayTitle varchar(75),
    @DescriptionText1 varchar(500),
    @DescriptionText2 varchar(500),
    @DisplayinCatalog int
AS
SET NOCOUNT ON
IF EXISTS (SELECT 1 FROM inv_image WHERE ItemNumber = @ItemNumber)
    UPDATE inv_image SET ImageID = isnull(@ImageID, ''), DisplayTitle = isnull(@DisplayTitle, ''),
           DescriptionText1 = isnull(@DescriptionText1, ''), DescriptionText2 = isnull(@DescriptionText2, ''),
           DisplayInCatalog = @DisplayinCatalog, LastUpdated = getdate()
    WHERE ItemNumber = @ItemNumber
ELSE
    INSERT inv_image(ItemNumber, ImageID, DisplayTitle, DescriptionText1, DescriptionText2, DisplayInCatalog)
    VALUES (@ItemNumber, isnull(@ImageID, ''), isnull(@DisplayTitle, ''), isnull(@DescriptionText1, ''),
            isnull(@DescriptionText2, ''), @DisplayinCatalog)
GO

-- ---------------------------------------------------------------------------------- sales prices

-- SingleItem 'yes' lists the price breaks of ItemNumber; otherwise every item's, of one item type
-- when ItemTypeID is above 0. AvgInvValue is the item's average value, which the page marks the
-- price up from.
CREATE PROCEDURE inv_sp_load
    @ItemNumber varchar(50),
    @SingleItem varchar(50),
    @ItemTypeID int
AS
SET NOCOUNT ON
SELECT s.PriceBreakID, s.ItemNumber, i.ItemDesc AS Description, isnull(ty.ItemType, 'n.a.') AS Category,
       s.PriceTypeID, isnull(pt.PriceType, '') AS PriceType, isnull(pt.PriceType, '') AS [Type], s.QtyBreak,
       s.QtyBreak AS MinQty, s.UnitPrice, s.LeadTime, CONVERT(varchar(50), i.Unit) AS UnitQty,
       i.UnitDesc AS UnitDescription, s.LastUpdated, i.AvgVal AS AvgInvValue
FROM inv_sp s
JOIN inv_in i ON s.ItemNumber = i.ItemNumber
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
LEFT JOIN inv_sp_ty pt ON s.PriceTypeID = pt.PriceTypeID
WHERE (@SingleItem = 'yes' AND s.ItemNumber = @ItemNumber)
   OR (@SingleItem <> 'yes' AND (isnull(@ItemTypeID, 0) <= 0 OR i.ItemTypeID = @ItemTypeID))
ORDER BY s.ItemNumber, s.PriceTypeID, s.QtyBreak
GO

-- Returns the new PriceBreakID.
CREATE PROCEDURE inv_sp_insert
    @ItemNumber varchar(50),
    @UnitPrice decimal(19,4),
    @PriceTypeID int,
    @LeadTime int,
    @QtyBreak int
AS
SET NOCOUNT ON
INSERT inv_sp(ItemNumber, UnitPrice, PriceTypeID, LeadTime, QtyBreak)
VALUES (@ItemNumber, @UnitPrice, @PriceTypeID, isnull(@LeadTime, 0), isnull(@QtyBreak, 1))
SELECT CONVERT(int, SCOPE_IDENTITY()) AS PriceBreakID
GO

CREATE PROCEDURE inv_sp_update
    @PriceBreakID bigint,
    @UnitPrice decimal(19,4),
    @PriceTypeID int,
    @LeadTime int,
    @QtyBreak int
AS
SET NOCOUNT ON
UPDATE inv_sp SET UnitPrice = @UnitPrice, PriceTypeID = @PriceTypeID, LeadTime = @LeadTime, QtyBreak = @QtyBreak,
       LastUpdated = getdate()
WHERE PriceBreakID = @PriceBreakID
GO

CREATE PROCEDURE inv_sp_delete
    @PriceBreakID bigint
AS
SET NOCOUNT ON
DELETE inv_sp WHERE PriceBreakID = @PriceBreakID
GO

-- ---------------------------------------------------------------------------------- fixed build costs

-- SingleItem 'yes' lists ItemNumber's costs; otherwise every item's of the item type (SearchAttribute
-- 'cat') or bill of materials level ('bom') SearchID.
CREATE PROCEDURE inv_buildfixed_load
    @ItemNumber varchar(50),
    @SingleItem varchar(50),
    @SearchID int,
    @SearchAttribute varchar(50)
AS
SET NOCOUNT ON
SELECT f.CostID, f.ItemNumber, i.ItemDesc, f.CodeID AS TypeID, isnull(dc.Code, '') AS Code,
       isnull(dc.TypeDC, 'n.a.') AS Description, f.Units, f.UnitValue, f.Units * f.UnitValue AS Total,
       f.LastUpdated
FROM inv_bf f
JOIN inv_in i ON f.ItemNumber = i.ItemNumber
LEFT JOIN inv_dc_type dc ON f.CodeID = dc.TypeID
WHERE (@SingleItem = 'yes' AND f.ItemNumber = @ItemNumber)
   OR (@SingleItem <> 'yes' AND ((@SearchAttribute = 'cat' AND i.ItemTypeID = @SearchID)
                                 OR (@SearchAttribute = 'bom' AND i.LevelsID = @SearchID)))
ORDER BY f.ItemNumber, dc.Code
GO

-- Units and UnitValue come as text.
CREATE PROCEDURE inv_buildfixed_insert
    @ItemNumber varchar(50),
    @UnitValue varchar(50),
    @Units varchar(50),
    @CostTypeID int
AS
SET NOCOUNT ON
INSERT inv_bf(ItemNumber, CodeID, UnitValue, Units)
VALUES (@ItemNumber, @CostTypeID, CONVERT(decimal(19,4), isnull(nullif(@UnitValue, ''), '0')),
        CONVERT(decimal(19,4), isnull(nullif(@Units, ''), '0')))
GO

CREATE PROCEDURE inv_buildfixed_update
    @CostID int,
    @CodeID int,
    @UnitValue varchar(50),
    @Units varchar(50)
AS
SET NOCOUNT ON
UPDATE inv_bf SET CodeID = @CodeID, UnitValue = CONVERT(decimal(19,4), isnull(nullif(@UnitValue, ''), '0')),
       Units = CONVERT(decimal(19,4), isnull(nullif(@Units, ''), '0')), LastUpdated = getdate()
WHERE CostID = @CostID
GO

CREATE PROCEDURE inv_buildfixed_delete
    @CostID int
AS
SET NOCOUNT ON
DELETE inv_bf WHERE CostID = @CostID
GO

-- ---------------------------------------------------------------------------------- similar and linked items

-- Table 0 similar items, table 1 linked items.
CREATE PROCEDURE inv_sim_linked_load
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT s.Similar, s.Similar + '  ' + isnull(c.ItemDesc, '') AS SimilarDesc
FROM inv_sim s LEFT JOIN inv_in c ON s.Similar = c.ItemNumber
WHERE s.ItemNumber = @ItemNumber AND s.SL = 'SIM' ORDER BY s.Similar
SELECT s.Similar AS Linked, s.Similar + '  ' + isnull(c.ItemDesc, '') AS LinkedDesc
FROM inv_sim s LEFT JOIN inv_in c ON s.Similar = c.ItemNumber
WHERE s.ItemNumber = @ItemNumber AND s.SL <> 'SIM' ORDER BY s.Similar
GO

-- SL 'SIM' names a similar item (Similar), anything else a linked one (Linked); AssignDeAssign 1
-- adds it, 0 removes it.
CREATE PROCEDURE inv_sim_link_delete_insert
    @ItemNumber varchar(50),
    @Similar varchar(50),
    @Linked varchar(50),
    @SL varchar(50),
    @AssignDeAssign int
AS
SET NOCOUNT ON
DECLARE @Other varchar(50), @Kind varchar(10)
SET @Kind = CASE WHEN @SL = 'SIM' THEN 'SIM' ELSE 'LINK' END
SET @Other = CASE WHEN @Kind = 'SIM' THEN @Similar ELSE @Linked END
IF @AssignDeAssign = 1
BEGIN
    IF NOT EXISTS (SELECT 1 FROM inv_sim WHERE ItemNumber = @ItemNumber AND Similar = @Other AND SL = @Kind)
        INSERT inv_sim(ItemNumber, Similar, SL) VALUES (@ItemNumber, @Other, @Kind)
END
ELSE
    DELETE inv_sim WHERE ItemNumber = @ItemNumber AND Similar = @Other AND SL = @Kind
GO

-- ---------------------------------------------------------------------------------- allocations

-- Releases Qtya of the job's allocation at StoreLocation back into free stock there.
CREATE PROCEDURE inv_del_sa
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @StoreLocation varchar(50),
    @Qtya int,
    @UserID int
AS
SET NOCOUNT ON
DECLARE @Allocated int
SELECT @Allocated = isnull(sum(Qtya), 0) FROM inv_sa
WHERE JobNo = @JobNo AND ItemNumber = @ItemNumber AND StoreLocation = @StoreLocation
IF @Qtya > @Allocated
BEGIN
    RAISERROR('inv_del_sa: %d allocated, %d to release', 16, 1, @Allocated, @Qtya)
    RETURN
END
DELETE inv_sa WHERE JobNo = @JobNo AND ItemNumber = @ItemNumber AND StoreLocation = @StoreLocation
IF @Allocated > @Qtya
    INSERT inv_sa(JobNo, ItemNumber, StoreID, StoreLocation, LocationTypeID, Qtya, UserID)
    SELECT @JobNo, @ItemNumber, StoreID, Location, LocationTypeID, @Allocated - @Qtya, @UserID
    FROM inv_sf WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
UPDATE inv_sf SET LocStock = LocStock + @Qtya, LastUpdated = getdate()
WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
IF @@ROWCOUNT = 0
    INSERT inv_sf(ItemNumber, Location, LocStock) VALUES (@ItemNumber, @StoreLocation, @Qtya)
GO

-- Issues Qtya of the job's allocation at StoreLocation: it leaves the stock and is logged as a
-- debit of that transaction type.
CREATE PROCEDURE inv_sa_issue
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @StoreLocation varchar(50),
    @Qtya int,
    @UserID int,
    @TransactionTypeID int
AS
SET NOCOUNT ON
DECLARE @Allocated int, @StoreID int, @LocationTypeID int
SELECT @Allocated = isnull(sum(Qtya), 0), @StoreID = max(StoreID), @LocationTypeID = max(LocationTypeID)
FROM inv_sa WHERE JobNo = @JobNo AND ItemNumber = @ItemNumber AND StoreLocation = @StoreLocation
IF @Qtya > @Allocated
BEGIN
    RAISERROR('inv_sa_issue: %d allocated, %d to issue', 16, 1, @Allocated, @Qtya)
    RETURN
END
DELETE inv_sa WHERE JobNo = @JobNo AND ItemNumber = @ItemNumber AND StoreLocation = @StoreLocation
IF @Allocated > @Qtya
    INSERT inv_sa(JobNo, ItemNumber, StoreID, StoreLocation, LocationTypeID, Qtya, UserID)
    VALUES (@JobNo, @ItemNumber, @StoreID, @StoreLocation, @LocationTypeID, @Allocated - @Qtya, @UserID)
INSERT inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, LocationTypeID, TransactionTypeID,
                     Reference, JobNo, UnitValue, UserID)
SELECT @ItemNumber, 'Debit', @Qtya, @StoreID, @StoreLocation, @LocationTypeID, @TransactionTypeID,
       'Issued to ' + @JobNo, @JobNo, AvgVal, @UserID
FROM inv_in WHERE ItemNumber = @ItemNumber
GO

-- ---------------------------------------------------------------------------------- stock locations

-- The stock locations: one item's (ItemNumber) or every item's, of one plant (StoreID above 0).
-- InvBuffer picks the location type (1, 2, 3; 99 or 199 any type); ConsignmentLocation 1 adds the
-- consignment (type 3) locations, and locations in consignment stores come only with it.
-- StockTakeAllLocations 1 orders the list by location for a stock take. UnitValue is the item's
-- average value; [+/-] and Used start at 0 for the pages' own entries, and WorkOrderID, UnitPrice,
-- ItemDiscount and ContractNo empty for the consignment page, which fills them for the lines it
-- issues.
CREATE PROCEDURE inv_index_locations
    @ItemNumber varchar(50),
    @InvBuffer int,
    @ConsignmentLocation int,
    @StoreID int,
    @StockTakeAllLocations int = 0
AS
SET NOCOUNT ON
SELECT sf.ItemNumber, i.ItemDesc AS Description, i.ItemDesc AS ItemDescription, sf.StoreID, sf.StoreID AS PlantID,
       isnull(pd.PlantName, '') AS PlantName, isnull(pd.PlantName, '') AS Warehouse, sf.Location,
       sf.Location AS StoreLocation, isnull(pd.PlantName, '') + ': ' + sf.Location AS FullLocation,
       sf.LocationTypeID, sf.LocationTypeID AS TypeID, isnull(lt.LocationCode, '') AS LocationCode,
       isnull(lt.LocationType, '') + ' (' + isnull(lt.LocationCode, '') + ')' AS Both,
       sf.LocStock AS Qty, sf.LotReference, sf.ReOrderLevel, sf.ReOrderQty, sf.LastUpdated,
       i.AvgVal AS UnitValue, 0 AS [+/-], 0 AS Used, i.Unit, i.UnitDesc, CONVERT(varchar(50), '') AS WorkOrderID,
       CONVERT(decimal(19,4), 0) AS UnitPrice, CONVERT(decimal(19,4), 0) AS ItemDiscount, CONVERT(varchar(50), '') AS ContractNo
FROM inv_sf sf
JOIN inv_in i ON sf.ItemNumber = i.ItemNumber
LEFT JOIN plant_description pd ON sf.StoreID = pd.PlantID
LEFT JOIN inv_loc_ty lt ON sf.LocationTypeID = lt.LocationTypeID
WHERE (isnull(@ItemNumber, '') = '' OR sf.ItemNumber = @ItemNumber)
  AND (isnull(@StoreID, 0) <= 0 OR sf.StoreID = @StoreID)
  AND (@InvBuffer IN (99, 199) OR sf.LocationTypeID = @InvBuffer OR (@ConsignmentLocation = 1 AND sf.LocationTypeID = 3))
  AND (@ConsignmentLocation = 1 OR isnull(pd.PlantTypeID, 1) <> 2)
ORDER BY CASE WHEN @StockTakeAllLocations = 1 THEN sf.Location ELSE sf.ItemNumber END, sf.Location, sf.ItemNumber
GO

-- The item's stock at Location (any item's when ItemNumber is empty), with the item's details.
CREATE PROCEDURE inv_loc_verifyLocation
    @Location varchar(50),
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT sf.ItemNumber, sf.Location, sf.LocStock, sf.StoreID, sf.StoreID AS PlantID,
       isnull(pd.PlantName, '') AS Warehouse, sf.LocationTypeID, sf.LotReference, i.ItemDesc, i.SupplierDesc,
       i.Unit AS Units, i.UnitDesc, i.AvgVal
FROM inv_sf sf
JOIN inv_in i ON sf.ItemNumber = i.ItemNumber
LEFT JOIN plant_description pd ON sf.StoreID = pd.PlantID
WHERE sf.Location = @Location AND (isnull(@ItemNumber, '') = '' OR sf.ItemNumber = @ItemNumber)
GO

-- Locations whose item number (findWhat 'itemno') or location (otherwise) starts with SearchString.
CREATE PROCEDURE inv_locindex_str
    @SearchString varchar(50),
    @findWhat varchar(50),
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT TOP 100 sf.ItemNumber, i.ItemDesc AS Description, isnull(pd.PlantName, '') AS Warehouse, sf.StoreID,
       sf.Location, isnull(lt.LocationCode, '') AS LocationCode, sf.LocationTypeID, sf.LotReference,
       sf.LocStock AS Qty, sf.ReOrderLevel, sf.ReOrderQty, sf.LastUpdated
FROM inv_sf sf
JOIN inv_in i ON sf.ItemNumber = i.ItemNumber
LEFT JOIN plant_description pd ON sf.StoreID = pd.PlantID
LEFT JOIN inv_loc_ty lt ON sf.LocationTypeID = lt.LocationTypeID
WHERE (@findWhat = 'itemno' AND sf.ItemNumber LIKE @SearchString + '%')
   OR (@findWhat <> 'itemno' AND sf.Location LIKE @SearchString + '%')
ORDER BY CASE WHEN @findWhat = 'itemno' THEN sf.ItemNumber ELSE sf.Location END, sf.Location, sf.ItemNumber
GO

-- The twenty locations after (Direction 1) or before (0) StoreLocation and ItemNumber, in location
-- order.
CREATE PROCEDURE inv_loc_index_next
    @StoreLocation varchar(50),
    @Direction int,
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT * FROM (
    SELECT TOP 20 sf.ItemNumber, i.ItemDesc AS Description, isnull(pd.PlantName, '') AS Warehouse, sf.StoreID,
           sf.Location, isnull(lt.LocationCode, '') AS LocationCode, sf.LocationTypeID, sf.LotReference,
           sf.LocStock AS Qty, sf.ReOrderLevel, sf.ReOrderQty, sf.LastUpdated
    FROM inv_sf sf
    JOIN inv_in i ON sf.ItemNumber = i.ItemNumber
    LEFT JOIN plant_description pd ON sf.StoreID = pd.PlantID
    LEFT JOIN inv_loc_ty lt ON sf.LocationTypeID = lt.LocationTypeID
    WHERE (@Direction = 1 AND (sf.Location > @StoreLocation OR (sf.Location = @StoreLocation AND sf.ItemNumber > @ItemNumber)))
       OR (@Direction <> 1 AND (sf.Location < @StoreLocation OR (sf.Location = @StoreLocation AND sf.ItemNumber < @ItemNumber)))
    ORDER BY CASE WHEN @Direction = 1 THEN sf.Location END, CASE WHEN @Direction = 1 THEN sf.ItemNumber END,
             CASE WHEN @Direction <> 1 THEN sf.Location END DESC, CASE WHEN @Direction <> 1 THEN sf.ItemNumber END DESC
) d
ORDER BY d.Location, d.ItemNumber
GO

-- Removes an item's location. A location still holding stock or allocations is refused, since its
-- stock would leave without a log entry.
CREATE PROCEDURE inv_stores_loc_index_delete
    @StoreLocation varchar(50),
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
IF EXISTS (SELECT 1 FROM inv_sf WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation AND LocStock <> 0)
   OR EXISTS (SELECT 1 FROM inv_sa WHERE ItemNumber = @ItemNumber AND StoreLocation = @StoreLocation)
BEGIN
    RAISERROR('inv_stores_loc_index_delete: %s at %s still holds stock', 16, 1, @ItemNumber, @StoreLocation)
    RETURN
END
DELETE inv_sf WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
GO

-- Stocked items that have no location yet, in the shape StorDB.insertLocation takes back (a
-- location and opening CreditQty to fill in, UnitValue the item's average value), in the column
-- order of the import page's table, which a CSV file is then loaded into by position.
CREATE PROCEDURE inv_no_locations
AS
SET NOCOUNT ON
SELECT i.ItemNumber, i.ItemDesc AS Description, CONVERT(varchar(50), '') AS Warehouse,
       CONVERT(varchar(50), '') AS Location, 0 AS CreditQty, i.AvgVal AS UnitValue, 0 AS StoreID, 1 AS LocationTypeID
FROM inv_in i
WHERE i.NonStock = 0 AND NOT EXISTS (SELECT 1 FROM inv_sf sf WHERE sf.ItemNumber = i.ItemNumber)
ORDER BY i.ItemNumber
GO

-- ---------------------------------------------------------------------------------- bills of materials

-- The child items of an assembly, with each child's item type (Category), level (Bom), material
-- and whether it is built or bought, by name as the assembly page shows them. With ShowChildCosts 0
-- the child costs (UnitValue, Value) are hidden as 0.
CREATE PROCEDURE bm_assy
    @ItemNumber varchar(30),
    @ShowChildCosts int
AS
SET NOCOUNT ON
SELECT b.ItemNumber, isnull(ty.ItemType, 'n.a.') AS Category, b.ChildItem, isnull(c.ItemDesc, '') AS Description, b.Qty,
       isnull(lv.Levels, '') AS Bom, isnull(m.ItemMaterial, 'n.a.') AS Material, isnull(bb.BuildBuy, '') AS BuildBuy,
       CASE WHEN @ShowChildCosts = 0 THEN 0 ELSE isnull(c.AvgVal, 0) END AS UnitValue,
       CASE WHEN @ShowChildCosts = 0 THEN 0 ELSE isnull(c.AvgVal, 0) * b.Qty END AS Value, isnull(c.LevelsID, 1) AS LevelsID,
       isnull(c.Unit, 1) AS Unit, isnull(c.UnitDesc, '') AS UnitDesc, b.DateRaised, b.LastUpdated
FROM bm_prs b
LEFT JOIN inv_in c ON b.ChildItem = c.ItemNumber
LEFT JOIN inv_ty ty ON c.ItemTypeID = ty.ItemTypeID
LEFT JOIN bm_ty lv ON c.LevelsID = lv.LevelsID
LEFT JOIN inv_mat m ON c.ItemMaterialID = m.ItemMaterialID
LEFT JOIN inv_bb bb ON c.BuildBuy = bb.BuildBuyID
WHERE b.ItemNumber = @ItemNumber
ORDER BY b.ChildItem
GO

-- Where used: the assemblies that hold the item (LevelsID is the item's own level; every parent is
-- listed whatever its level), with the quantity of the item in each (QtyItemNo).
CREATE PROCEDURE bm_assy_nos
    @ItemNumber varchar(30),
    @LevelsID int
AS
SET NOCOUNT ON
SELECT b.ItemNumber, isnull(p.ItemDesc, '') AS Description, b.Qty AS QtyItemNo, isnull(p.LevelsID, 0) AS LevelsID,
       b.ChildItem
FROM bm_prs b
LEFT JOIN inv_in p ON b.ItemNumber = p.ItemNumber
WHERE b.ChildItem = @ItemNumber
ORDER BY b.ItemNumber
GO

-- The items that may be added as a child of the item Child, whose level is LevelsID: items at
-- that level or below (LevelsID 0 an assembly takes assemblies and items, 1 an item only items),
-- leaving out Child itself. SearchString 1 finds the ten whose item number (Col 0) or description
-- (Col 1) starts with ChildItem; 0 pages: the ten after (Direction 1) or before (0) ChildItem.
CREATE PROCEDURE bm_subassy_seamless
    @Child varchar(30),
    @ChildItem varchar(30),
    @LevelsID int,
    @Direction int,
    @Col int,
    @SearchString int
AS
SET NOCOUNT ON
SET @ChildItem = isnull(@ChildItem, '')
SELECT * FROM (
    SELECT TOP 10 i.ItemNumber, i.ItemDesc, i.ProcessID
    FROM inv_in i
    WHERE i.LevelsID >= isnull(@LevelsID, 0) AND i.ItemNumber <> isnull(@Child, '')
      AND ((@SearchString = 1 AND ((@Col = 1 AND i.ItemDesc LIKE @ChildItem + '%') OR (@Col <> 1 AND i.ItemNumber LIKE @ChildItem + '%')))
        OR (@SearchString <> 1 AND @Direction = 1 AND ((@Col = 1 AND i.ItemDesc > @ChildItem) OR (@Col <> 1 AND i.ItemNumber > @ChildItem)))
        OR (@SearchString <> 1 AND @Direction <> 1 AND ((@Col = 1 AND i.ItemDesc < @ChildItem) OR (@Col <> 1 AND i.ItemNumber < @ChildItem))))
    ORDER BY CASE WHEN @SearchString <> 1 AND @Direction <> 1 THEN CASE WHEN @Col = 1 THEN i.ItemDesc ELSE i.ItemNumber END END DESC,
             CASE WHEN @Col = 1 THEN i.ItemDesc ELSE i.ItemNumber END
) d
ORDER BY CASE WHEN @Col = 1 THEN d.ItemDesc ELSE d.ItemNumber END
GO

-- ---------------------------------------------------------------------------------- stock orders

-- One stock (re-order) line into the open order book, as a stock order (ItemOrderSourceID 1).
-- Source is the supplier's AccountID; an empty AckDate means not yet acknowledged.
CREATE PROCEDURE inv_sro_insert
    @StockWorkOrderID varchar(50),
    @ItemNumber varchar(50),
    @OrderQty int,
    @Source varchar(50),
    @DateReq datetime,
    @UserID int,
    @UnitPrice decimal(19,4),
    @ShipMethodID int,
    @AckDate varchar(50),
    @DateRaised datetime,
    @StatusID int,
    @OrderLoaded int,
    @PurchaseContractNo varchar(50),
    @PurchaseReference varchar(50)
AS
SET NOCOUNT ON
INSERT pro_cur(JobNo, ItemNumber, OrderQty, ItemOrderSourceID, BuildBuy, Source, StatusID, UnitPrice, ShipMethodID,
               PurchaseContractNo, PurchaseReference, OrderLoaded, UserID, DateRaised, DateReq, AckDate)
SELECT @StockWorkOrderID, @ItemNumber, @OrderQty, 1, isnull(i.BuildBuy, 1), isnull(@Source, '0'), @StatusID,
       isnull(@UnitPrice, 0), isnull(@ShipMethodID, 0), isnull(@PurchaseContractNo, ''),
       isnull(@PurchaseReference, ''), isnull(@OrderLoaded, 0), @UserID, isnull(@DateRaised, getdate()), @DateReq,
       CASE WHEN isdate(@AckDate) = 1 THEN CONVERT(datetime, @AckDate) END
FROM (SELECT 1 AS One) x
LEFT JOIN inv_in i ON i.ItemNumber = @ItemNumber
GO

-- ---------------------------------------------------------------------------------- reports

-- The stock of every item and its value by the company's valuation method: 'avg' at the item's
-- average value, 'fifo' as its latest receipts (the oldest were used first), 'lifo' as its
-- earliest receipts; receipts are the credits of the transaction log, at their logged unit value.
CREATE FUNCTION inv_stock_value(@Method varchar(10))
RETURNS TABLE
AS
RETURN
WITH stock AS (
    SELECT i.ItemNumber, i.AvgVal,
           isnull((SELECT sum(sf.LocStock) FROM inv_sf sf WHERE sf.ItemNumber = i.ItemNumber), 0)
         + isnull((SELECT sum(sa.Qtya) FROM inv_sa sa WHERE sa.ItemNumber = i.ItemNumber), 0) AS Qty
    FROM inv_in i
    WHERE i.NonStock = 0
),
receipts AS (
    SELECT m.ItemNumber, m.Qty, m.UnitValue,
           sum(m.Qty) OVER (PARTITION BY m.ItemNumber
                            ORDER BY CASE WHEN @Method = 'lifo' THEN m.TransactionID ELSE -m.TransactionID END
                            ROWS UNBOUNDED PRECEDING) - m.Qty AS Before
    FROM inv_sa_sf_mov m
    WHERE m.LogType = 'Credit'
),
layered AS (
    SELECT s.ItemNumber, sum(CASE WHEN s.Qty - r.Before < r.Qty THEN s.Qty - r.Before ELSE r.Qty END
                             * isnull(r.UnitValue, s.AvgVal)) AS Value,
           sum(CASE WHEN s.Qty - r.Before < r.Qty THEN s.Qty - r.Before ELSE r.Qty END) AS Layered
    FROM stock s JOIN receipts r ON s.ItemNumber = r.ItemNumber AND r.Before < s.Qty
    GROUP BY s.ItemNumber
)
SELECT s.ItemNumber, s.Qty, s.AvgVal,
       CASE WHEN @Method IN ('fifo', 'lifo')
            THEN isnull(l.Value, 0) + (s.Qty - isnull(l.Layered, 0)) * s.AvgVal
            ELSE s.Qty * s.AvgVal END AS Value
FROM stock s
LEFT JOIN layered l ON s.ItemNumber = l.ItemNumber
GO

-- Valuation reports, one per method. filterBy 'Type' totals per item type, 'Material' per material,
-- anything else ('None') lists the items.
CREATE PROCEDURE inv_rpt_av
    @filterBy varchar(50)
AS
SET NOCOUNT ON
IF @filterBy = 'Type'
    SELECT isnull(ty.ItemType, 'n.a.') AS Category, sum(v.Qty) AS Qty, CONVERT(decimal(19,2), sum(v.Value)) AS Value
    FROM inv_stock_value('avg') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
    GROUP BY ty.ItemType ORDER BY ty.ItemType
ELSE IF @filterBy = 'Material'
    SELECT isnull(m.ItemMaterial, 'n.a.') AS Material, sum(v.Qty) AS Qty, CONVERT(decimal(19,2), sum(v.Value)) AS Value
    FROM inv_stock_value('avg') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    LEFT JOIN inv_mat m ON i.ItemMaterialID = m.ItemMaterialID
    GROUP BY m.ItemMaterial ORDER BY m.ItemMaterial
ELSE
    SELECT v.ItemNumber, i.ItemDesc AS Description, v.Qty, v.AvgVal AS UnitValue, CONVERT(decimal(19,2), v.Value) AS Value
    FROM inv_stock_value('avg') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    WHERE v.Qty <> 0 ORDER BY v.ItemNumber
GO

CREATE PROCEDURE inv_rpt_fi
    @filterBy varchar(50)
AS
SET NOCOUNT ON
IF @filterBy = 'Type'
    SELECT isnull(ty.ItemType, 'n.a.') AS Category, sum(v.Qty) AS Qty, CONVERT(decimal(19,2), sum(v.Value)) AS Value
    FROM inv_stock_value('fifo') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
    GROUP BY ty.ItemType ORDER BY ty.ItemType
ELSE IF @filterBy = 'Material'
    SELECT isnull(m.ItemMaterial, 'n.a.') AS Material, sum(v.Qty) AS Qty, CONVERT(decimal(19,2), sum(v.Value)) AS Value
    FROM inv_stock_value('fifo') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    LEFT JOIN inv_mat m ON i.ItemMaterialID = m.ItemMaterialID
    GROUP BY m.ItemMaterial ORDER BY m.ItemMaterial
ELSE
    SELECT v.ItemNumber, i.ItemDesc AS Description, v.Qty, CONVERT(decimal(19,2), v.Value) AS Value
    FROM inv_stock_value('fifo') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    WHERE v.Qty <> 0 ORDER BY v.ItemNumber
GO

CREATE PROCEDURE inv_rpt_li
    @filterBy varchar(50)
AS
SET NOCOUNT ON
IF @filterBy = 'Type'
    SELECT isnull(ty.ItemType, 'n.a.') AS Category, sum(v.Qty) AS Qty, CONVERT(decimal(19,2), sum(v.Value)) AS Value
    FROM inv_stock_value('lifo') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
    GROUP BY ty.ItemType ORDER BY ty.ItemType
ELSE IF @filterBy = 'Material'
    SELECT isnull(m.ItemMaterial, 'n.a.') AS Material, sum(v.Qty) AS Qty, CONVERT(decimal(19,2), sum(v.Value)) AS Value
    FROM inv_stock_value('lifo') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    LEFT JOIN inv_mat m ON i.ItemMaterialID = m.ItemMaterialID
    GROUP BY m.ItemMaterial ORDER BY m.ItemMaterial
ELSE
    SELECT v.ItemNumber, i.ItemDesc AS Description, v.Qty, CONVERT(decimal(19,2), v.Value) AS Value
    FROM inv_stock_value('lifo') v JOIN inv_in i ON v.ItemNumber = i.ItemNumber
    WHERE v.Qty <> 0 ORDER BY v.ItemNumber
GO

-- Items of one type ('Type'), class ('Class') or material ('Material') with their stock.
CREATE PROCEDURE inv_rpt_attrib
    @typeclassmatID int,
    @TypeClassMat varchar(50)
AS
SET NOCOUNT ON
SELECT i.ItemNumber, i.ItemDesc AS Description, i.SupplierDesc AS Description2, i.Unit, i.UnitDesc,
       isnull((SELECT sum(sf.LocStock) FROM inv_sf sf WHERE sf.ItemNumber = i.ItemNumber), 0) AS Stock, i.AvgVal
FROM inv_in i
WHERE (@TypeClassMat = 'Type' AND i.ItemTypeID = @typeclassmatID)
   OR (@TypeClassMat = 'Class' AND i.ItemClassID = @typeclassmatID)
   OR (@TypeClassMat = 'Material' AND i.ItemMaterialID = @typeclassmatID)
ORDER BY i.ItemNumber
GO

-- Re-order levels of the items of one item type (CategoryID above 0) or, sent negated, one bill
-- of materials level, with their free stock, open orders and whether they are due (Restock 1).
CREATE PROCEDURE inv_rpt_restk
    @CategoryID int
AS
SET NOCOUNT ON
SELECT d.*, CASE WHEN d.ReOrderLevel > d.Stock + d.OnOrder THEN 1 ELSE 0 END AS Restock
FROM (
    SELECT i.ItemNumber, i.ItemDesc AS ItemDescription, i.ReOrderLevel, i.ReOrderQty, i.Unit, i.UnitDesc,
           isnull(bb.BuildBuy, '') AS BuildBuy, isnull(bm.Levels, '') AS Bom,
           isnull((SELECT sum(sf.LocStock) FROM inv_sf sf WHERE sf.ItemNumber = i.ItemNumber), 0) AS Stock,
           isnull((SELECT sum(p.OrderQty - p.QtyReceived) FROM pro_cur p
                   WHERE p.ItemNumber = i.ItemNumber AND p.StockOrderX = 0), 0) AS OnOrder
    FROM inv_in i
    LEFT JOIN inv_bb bb ON i.BuildBuy = bb.BuildBuyID
    LEFT JOIN bm_ty bm ON i.LevelsID = bm.LevelsID
    WHERE (@CategoryID > 0 AND i.ItemTypeID = @CategoryID) OR (@CategoryID <= 0 AND i.LevelsID = -@CategoryID)
) d
ORDER BY d.ItemNumber
GO

-- Stock-take sheet: the stock per location of the items of one item type (TypeID above 0) or, sent
-- negated, one bill of materials level; Val 199 gives the unit values (99 leaves them 0), All 1
-- keeps locations with no stock.
CREATE PROCEDURE inv_rpt_stk_tk_mat
    @TypeID int,
    @Val int,
    @All int
AS
SET NOCOUNT ON
SELECT sf.ItemNumber, i.ItemDesc AS Description, i.ItemDesc AS ItemDescription, isnull(pd.PlantName, '') AS Warehouse,
       sf.Location, isnull(lt.LocationCode, '') AS LocationCode, sf.LocStock AS Qty, 0 AS [+/-],
       CASE WHEN @Val = 199 THEN i.AvgVal ELSE 0 END AS UnitValue, sf.LotReference, sf.LastUpdated
FROM inv_sf sf
JOIN inv_in i ON sf.ItemNumber = i.ItemNumber
LEFT JOIN plant_description pd ON sf.StoreID = pd.PlantID
LEFT JOIN inv_loc_ty lt ON sf.LocationTypeID = lt.LocationTypeID
WHERE ((@TypeID > 0 AND i.ItemTypeID = @TypeID) OR (@TypeID <= 0 AND i.LevelsID = -@TypeID)) AND (@All = 1 OR sf.LocStock <> 0)
ORDER BY sf.Location, sf.ItemNumber
GO

-- ---------------------------------------------------------------------------------- stock transactions

-- Credits (LogType 'Credit') or debits ('Debit') Qty of the item at Location and logs it. A credit
-- with SetOpeningValue 1 brings OpeningValue into the item's average value (weighted by the stock
-- already held). A debit may not take a location below nothing; a credit to a location the item
-- has not got yet opens it (in the plant and of the type of the item's other locations by that
-- name, else plant 0, type 1).
CREATE PROCEDURE inv_dc
    @ItemNumber varchar(50),
    @LogType varchar(50),
    @Qty int,
    @Location varchar(50),
    @TransactionTypeID int,
    @UserID int,
    @Reference varchar(50),
    @SetOpeningValue int = 0,
    @OpeningValue decimal(19,4) = 0
AS
SET NOCOUNT ON
DECLARE @Held int, @StoreID int, @LocationTypeID int, @Stock int, @AvgVal decimal(19,4)
IF @LogType NOT IN ('Credit', 'Debit')
BEGIN
    RAISERROR('inv_dc: LogType %s is neither Credit nor Debit', 16, 1, @LogType)
    RETURN 1
END
SELECT @Held = LocStock, @StoreID = StoreID, @LocationTypeID = LocationTypeID
FROM inv_sf WITH (UPDLOCK) WHERE ItemNumber = @ItemNumber AND Location = @Location
IF @LogType = 'Debit' AND isnull(@Held, 0) < @Qty
BEGIN
    RAISERROR('inv_dc: %s at %s holds less than the %d to debit', 16, 1, @ItemNumber, @Location, @Qty)
    RETURN 1
END
IF @LogType = 'Credit' AND @SetOpeningValue = 1
BEGIN
    SELECT @Stock = isnull(sum(LocStock), 0) FROM inv_sf WHERE ItemNumber = @ItemNumber
    SELECT @AvgVal = AvgVal FROM inv_in WHERE ItemNumber = @ItemNumber
    IF @Stock + @Qty > 0
        UPDATE inv_in SET AvgVal = (isnull(@AvgVal, 0) * @Stock + @OpeningValue * @Qty) / (@Stock + @Qty)
        WHERE ItemNumber = @ItemNumber
END
IF @Held IS NULL
BEGIN
    SELECT TOP 1 @StoreID = StoreID, @LocationTypeID = LocationTypeID FROM inv_sf WHERE Location = @Location
    INSERT inv_sf(ItemNumber, StoreID, Location, LocationTypeID, LocStock)
    VALUES (@ItemNumber, isnull(@StoreID, 0), @Location, isnull(@LocationTypeID, 1), @Qty)
END
ELSE
    UPDATE inv_sf SET LocStock = LocStock + CASE @LogType WHEN 'Credit' THEN @Qty ELSE -@Qty END,
           LastUpdated = getdate()
    WHERE ItemNumber = @ItemNumber AND Location = @Location
INSERT inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, LocationTypeID, TransactionTypeID, Reference,
                     UnitValue, UserID)
SELECT @ItemNumber, @LogType, @Qty, isnull(@StoreID, 0), @Location, isnull(@LocationTypeID, 1), @TransactionTypeID,
       isnull(@Reference, ''), CASE WHEN @LogType = 'Credit' AND @SetOpeningValue = 1 THEN @OpeningValue ELSE i.AvgVal END,
       @UserID
FROM (SELECT 1 AS One) x LEFT JOIN inv_in i ON i.ItemNumber = @ItemNumber
GO

-- Moves Qty of the item from FromLocation to ToLocation: a debit there and a credit here, both
-- logged. A ToLocation the item has not got yet is opened with location type InvBufferTo, in the
-- plant of FromLocation; InvBufferFrom is the type FromLocation must have.
CREATE PROCEDURE inv_dc_transfer
    @ItemNumber varchar(50),
    @Qty int,
    @FromLocation varchar(50),
    @ToLocation varchar(50),
    @TransactionTypeID int,
    @UserID int,
    @Reference varchar(50),
    @InvBufferFrom int,
    @InvBufferTo int
AS
SET NOCOUNT ON
DECLARE @Held int, @StoreID int, @FromType int, @ToStoreID int, @ToType int, @AvgVal decimal(19,4)
SELECT @Held = LocStock, @StoreID = StoreID, @FromType = LocationTypeID
FROM inv_sf WITH (UPDLOCK) WHERE ItemNumber = @ItemNumber AND Location = @FromLocation
IF isnull(@Held, 0) < @Qty OR (@InvBufferFrom > 0 AND @FromType <> @InvBufferFrom)
BEGIN
    RAISERROR('inv_dc_transfer: %s at %s cannot give %d', 16, 1, @ItemNumber, @FromLocation, @Qty)
    RETURN
END
SELECT @AvgVal = AvgVal FROM inv_in WHERE ItemNumber = @ItemNumber
UPDATE inv_sf SET LocStock = LocStock - @Qty, LastUpdated = getdate()
WHERE ItemNumber = @ItemNumber AND Location = @FromLocation
SELECT @ToStoreID = StoreID, @ToType = LocationTypeID FROM inv_sf WHERE ItemNumber = @ItemNumber AND Location = @ToLocation
IF @ToStoreID IS NULL
BEGIN
    SELECT TOP 1 @ToStoreID = StoreID FROM inv_sf WHERE Location = @ToLocation
    SET @ToStoreID = isnull(@ToStoreID, @StoreID)
    SET @ToType = CASE WHEN @InvBufferTo > 0 THEN @InvBufferTo ELSE @FromType END
    INSERT inv_sf(ItemNumber, StoreID, Location, LocationTypeID, LocStock)
    VALUES (@ItemNumber, @ToStoreID, @ToLocation, @ToType, @Qty)
END
ELSE
    UPDATE inv_sf SET LocStock = LocStock + @Qty, LastUpdated = getdate()
    WHERE ItemNumber = @ItemNumber AND Location = @ToLocation
INSERT inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, LocationTypeID, TransactionTypeID, Reference,
                     UnitValue, UserID)
VALUES (@ItemNumber, 'Debit', @Qty, @StoreID, @FromLocation, @FromType, @TransactionTypeID, isnull(@Reference, ''),
        @AvgVal, @UserID)
INSERT inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, LocationTypeID, TransactionTypeID, Reference,
                     UnitValue, UserID)
VALUES (@ItemNumber, 'Credit', @Qty, @ToStoreID, @ToLocation, @ToType, @TransactionTypeID, isnull(@Reference, ''),
        @AvgVal, @UserID)
GO

-- Stock sent to (LogType 'Debit') or taken back from ('Credit') the branch BranchID at Location:
-- the location's stock and log change as in inv_dc, and the branch transfer log gets the line
-- (Qty negative when the stock comes back).
CREATE PROCEDURE inv_dept_transfer
    @ItemNumber varchar(50),
    @LogType varchar(50),
    @Qty int,
    @Location varchar(50),
    @UnitValue decimal(19,4),
    @LotReference varchar(50),
    @TransactionTypeID int,
    @Reference varchar(50),
    @BranchID int,
    @UserID int
AS
SET NOCOUNT ON
DECLARE @StoreID int, @rc int
EXEC @rc = inv_dc @ItemNumber = @ItemNumber, @LogType = @LogType, @Qty = @Qty, @Location = @Location,
     @TransactionTypeID = @TransactionTypeID, @UserID = @UserID, @Reference = @Reference
IF @rc <> 0 RETURN 1
SELECT @StoreID = StoreID FROM inv_sf WHERE ItemNumber = @ItemNumber AND Location = @Location
INSERT inv_sf_br_mov(BranchID, ItemNumber, PlantID, Location, Qty, UnitValue, Reference, UserID)
VALUES (@BranchID, @ItemNumber, isnull(@StoreID, 0), @Location, CASE @LogType WHEN 'Credit' THEN -@Qty ELSE @Qty END,
        isnull(@UnitValue, 0), isnull(nullif(@LotReference, ''), isnull(@Reference, '')), @UserID)
GO

-- Stock take: sets the item's stock at Location to Qty and logs the difference as a credit or debit.
CREATE PROCEDURE inv_stock_overwrite
    @ItemNumber varchar(50),
    @Qty int,
    @Location varchar(50),
    @TransactionTypeID int,
    @UserID int
AS
SET NOCOUNT ON
DECLARE @Held int, @Diff int, @LogType varchar(10)
SELECT @Held = LocStock FROM inv_sf WITH (UPDLOCK) WHERE ItemNumber = @ItemNumber AND Location = @Location
SET @Diff = @Qty - isnull(@Held, 0)
IF @Diff = 0 RETURN
SET @LogType = CASE WHEN @Diff > 0 THEN 'Credit' ELSE 'Debit' END
SET @Diff = abs(@Diff)
EXEC inv_dc @ItemNumber = @ItemNumber, @LogType = @LogType, @Qty = @Diff, @Location = @Location,
     @TransactionTypeID = @TransactionTypeID, @UserID = @UserID, @Reference = 'Stock take'
GO

-- Allocates Qtya of the item's free stock at StoreLocation to the job (JobNo, for ParentItem):
-- the stock stays at the location but moves from inv_sf into inv_sa until inv_sa_issue issues it or
-- inv_del_sa releases it. An allocation is added to the job's row for the item and location, so
-- the job keeps one row each. The transaction type and BuildBuy of the caller are not part of an
-- allocation.
CREATE PROCEDURE inv_sa_insert
    @JobNo varchar(50),
    @ItemNumber varchar(50),
    @Qtya int,
    @StoreID int,
    @StoreLocation varchar(50),
    @ParentItem varchar(50),
    @TransactionTypeID int,
    @UserID int,
    @BuildBuy int
AS
SET NOCOUNT ON
DECLARE @Held int, @LocationTypeID int, @Store int
SELECT @Held = LocStock, @LocationTypeID = LocationTypeID, @Store = StoreID
FROM inv_sf WITH (UPDLOCK) WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
IF isnull(@Held, 0) < @Qtya
BEGIN
    RAISERROR('inv_sa_insert: %s at %s holds less than the %d to allocate', 16, 1, @ItemNumber, @StoreLocation, @Qtya)
    RETURN
END
UPDATE inv_sf SET LocStock = LocStock - @Qtya, LastUpdated = getdate()
WHERE ItemNumber = @ItemNumber AND Location = @StoreLocation
UPDATE inv_sa SET Qtya = Qtya + @Qtya WHERE JobNo = @JobNo AND ItemNumber = @ItemNumber AND StoreLocation = @StoreLocation
IF @@ROWCOUNT = 0
    INSERT inv_sa(JobNo, ItemNumber, ParentItem, StoreID, StoreLocation, LocationTypeID, Qtya, UserID)
    VALUES (@JobNo, @ItemNumber, isnull(@ParentItem, ''), CASE WHEN @StoreID > 0 THEN @StoreID ELSE @Store END,
            @StoreLocation, @LocationTypeID, @Qtya, @UserID)
GO
