-- Stored procedures: company, users, customers, suppliers, plant and addresses (cpDB, UserFormDB,
-- UserLoginDB, AdminDB, AddressDB, cuAdminDB, curptDB, suAdminDB, suRptDB, PlantSetUpDB,
-- PlantEquipmentDB, PlantAdministrationDB and rem_gen's ServerException). Run after 01_tables.sql.

-- ---------------------------------------------------------------------------------- company

-- The company details FirstPage and the server window read. No row means no company is set up yet.
CREATE PROCEDURE cp_details_load
AS
SET NOCOUNT ON
SELECT TOP 1 cp.AccountID, cp.AccountName, cp.RegistrationNo, cp.VatNo, cp.AccountYearStart,
       cp.ValMethod, cp.UseLogo, cp.CatalogImagePath, cp.MailServer, cp.CurrencyID,
       isnull(c.CurrencySymbol, '') AS CurrencySymbol, isnull(c.Currency, '') AS Currency,
       cp.QuotationText1, cp.SalesInvoiceText, cp.SalesInvoiceText2, cp.PurchaseOrderText,
       cp.PurchaseOrderText2, cp.oeStart, cp.oeIDS, cp.oePrefix, cp.shStart, cp.shIDS, cp.shPrefix,
       cp.slStart, cp.plStart, cp.LastUpdated
FROM cp_dt cp
LEFT JOIN cp_cur c ON cp.CurrencyID = c.CurrencyID
ORDER BY cp.AccountID
GO

-- A new company: its base currency, then the company row with the sales order and shipping start
-- numbers and prefixes. Returns the new company AccountID.
CREATE PROCEDURE cp_ins
    @AccountName varchar(50),
    @shStart int,
    @shPrefix varchar(50),
    @oeStart int,
    @oePrefix varchar(50),
    @curSymb varchar(50),
    @curName varchar(50)
AS
SET NOCOUNT ON
DECLARE @CurrencyID int
INSERT cp_cur(Currency, CurrencySymbol, BaseCurrency, ConversionRate)
VALUES (@curName, @curSymb, 'Yes', 1)
SET @CurrencyID = SCOPE_IDENTITY()
INSERT cp_dt(AccountName, CurrencyID, oeStart, oeIDS, oePrefix, shStart, shIDS, shPrefix)
VALUES (@AccountName, @CurrencyID, @oeStart, @oeStart, @oePrefix, @shStart, @shStart, @shPrefix)
SELECT CONVERT(int, SCOPE_IDENTITY()) AS AccountID
GO

CREATE PROCEDURE cp_update
    @AccountID int,
    @AccountName varchar(50),
    @RegistrationNo varchar(50),
    @VatNo varchar(50),
    @AccountYearStart datetime,
    @ValMethod varchar(50),
    @UseLogo int,
    @CatalogImagePath varchar(100),
    @MailServer varchar(50),
    @OePrefix varchar(50),
    @shPrefix varchar(50)
AS
SET NOCOUNT ON
UPDATE cp_dt SET AccountName = @AccountName, RegistrationNo = @RegistrationNo, VatNo = @VatNo,
       AccountYearStart = @AccountYearStart, ValMethod = @ValMethod, UseLogo = @UseLogo,
       CatalogImagePath = @CatalogImagePath, MailServer = @MailServer, oePrefix = @OePrefix,
       shPrefix = @shPrefix, LastUpdated = getdate()
WHERE AccountID = @AccountID
GO

CREATE PROCEDURE cp_quotext_update
    @AccountID int,
    @QuotationText1 varchar(500),
    @SalesInvoiceText varchar(250),
    @SalesInvoiceText2 varchar(250),
    @PurchaseOrderText varchar(250),
    @PurchaseOrderText2 varchar(250)
AS
SET NOCOUNT ON
UPDATE cp_dt SET QuotationText1 = @QuotationText1, SalesInvoiceText = @SalesInvoiceText,
       SalesInvoiceText2 = @SalesInvoiceText2, PurchaseOrderText = @PurchaseOrderText,
       PurchaseOrderText2 = @PurchaseOrderText2, LastUpdated = getdate()
WHERE AccountID = @AccountID
GO

CREATE PROCEDURE cp_logo
    @AccountID int
AS
SET NOCOUNT ON
SELECT AccountID, Logo, UseLogo FROM cp_dt WHERE AccountID = @AccountID
GO

CREATE PROCEDURE cp_logo_insert
    @AccountID int,
    @CompLogo varbinary(max)
AS
SET NOCOUNT ON
UPDATE cp_dt SET Logo = @CompLogo, LastUpdated = getdate() WHERE AccountID = @AccountID
GO

-- The day's activity: sales orders received today and yesterday, lines shipped today and
-- yesterday, and open lines due to ship within the next ShippingWindow days (five tables).
CREATE PROCEDURE cp_act_sum
    @ShippingWindow int,
    @todayFrom datetime,
    @yesterdayFrom datetime,
    @yesterdayTill datetime
AS
SET NOCOUNT ON
SELECT count(*) AS Lines, isnull(sum(OrderQty * UnitPrice * (1 - ItemDiscount / 100)), 0) AS [Value]
FROM (SELECT OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM oe_lns
      UNION ALL SELECT OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM ar_oe_lns) o
WHERE o.WorkOrderRaised >= @todayFrom
SELECT count(*) AS Lines, isnull(sum(OrderQty * UnitPrice * (1 - ItemDiscount / 100)), 0) AS [Value]
FROM (SELECT OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM oe_lns
      UNION ALL SELECT OrderQty, UnitPrice, ItemDiscount, WorkOrderRaised FROM ar_oe_lns) o
WHERE o.WorkOrderRaised BETWEEN @yesterdayFrom AND @yesterdayTill
SELECT count(*) AS Lines, isnull(sum(OrderQty * UnitPrice * (1 - ItemDiscount / 100)), 0) AS [Value]
FROM ar_oe_lns WHERE DateShipped >= @todayFrom
SELECT count(*) AS Lines, isnull(sum(OrderQty * UnitPrice * (1 - ItemDiscount / 100)), 0) AS [Value]
FROM ar_oe_lns WHERE DateShipped BETWEEN @yesterdayFrom AND @yesterdayTill
SELECT o.WorkOrderID, o.SalesOrderRef, o.AccountID, isnull(sl.AccountName, '') AS AccountName,
       o.ItemNumber, o.OrderQty, o.DateReq
FROM oe_lns o
LEFT JOIN sl_acc sl ON o.AccountID = sl.AccountID
WHERE o.DateReq < dateadd(day, @ShippingWindow + 1, @todayFrom)
ORDER BY o.DateReq, o.WorkOrderID
GO

-- ---------------------------------------------------------------------------------- users

-- Login: the user row FirstPage checks the password against (U2 ends in its 8-character salt),
-- with the previous login time; the login is then recorded.
CREATE PROCEDURE user_verifyuser
    @DomainName varchar(50),
    @DomainUserName varchar(50),
    @MachineName varchar(50),
    @Application varchar(50),
    @UserName varchar(50)
AS
SET NOCOUNT ON
DECLARE @UserID int
SELECT @UserID = UserID FROM us_users WHERE UserName = @UserName
SELECT UserID, UserName, ltrim(rtrim(FirstName + ' ' + LastName)) AS FirstNameLastName, UserType,
       LastLogin, U2
FROM us_users WHERE UserID = @UserID
IF @UserID IS NOT NULL
BEGIN
    INSERT us_login_log(UserID, UserName, DomainName, DomainUserName, MachineName, Application)
    VALUES (@UserID, @UserName, isnull(@DomainName, ''), isnull(@DomainUserName, ''),
            isnull(@MachineName, ''), isnull(@Application, ''))
    UPDATE us_users SET LastLogin = getdate() WHERE UserID = @UserID
END
GO

CREATE PROCEDURE users_indexload
AS
SET NOCOUNT ON
SELECT UserID, UserName, FirstName, LastName, DateCreated, LastUpdated, LastLogin, UserType,
       CONVERT(varchar(50), CASE UserType WHEN 2 THEN 'Administrator' WHEN 3 THEN 'Sales-Purchasing'
                                          WHEN 4 THEN 'Inventory' ELSE '' END) AS UserRole
FROM us_users
ORDER BY UserName
GO

-- Gives the user the role of its type (2 Administrator, 3 Sales-Purchasing, 4 Inventory) in place
-- of the roles it had; user_insert and user_update run it.
CREATE PROCEDURE user_role_set
    @UserID int,
    @UserType int
AS
SET NOCOUNT ON
DELETE us_user_roles WHERE UserID = @UserID
INSERT us_user_roles(UserID, RoleID) SELECT @UserID, RoleID FROM us_roles
WHERE Role = CASE @UserType WHEN 2 THEN 'Administrator' WHEN 3 THEN 'Sales-Purchasing' WHEN 4 THEN 'Inventory' END
GO

-- UserPassword is the salted hash the client makes (Auth.pwh). Returns the new UserID.
CREATE PROCEDURE user_insert
    @UserName varchar(50),
    @UserPassword varchar(50),
    @FirstName varchar(50),
    @LastName varchar(50),
    @UserType int
AS
SET NOCOUNT ON
INSERT us_users(UserName, U2, FirstName, LastName, UserType)
VALUES (@UserName, @UserPassword, isnull(@FirstName, ''), isnull(@LastName, ''), @UserType)
DECLARE @UserID int = SCOPE_IDENTITY()
EXEC user_role_set @UserID, @UserType
SELECT @UserID AS UserID
GO

CREATE PROCEDURE user_update
    @UserID int,
    @UserName varchar(50),
    @UserPassword varchar(50),
    @FirstName varchar(50),
    @LastName varchar(50),
    @UserType int
AS
SET NOCOUNT ON
UPDATE us_users SET UserName = @UserName, U2 = @UserPassword, FirstName = isnull(@FirstName, ''),
       LastName = isnull(@LastName, ''), UserType = @UserType, LastUpdated = getdate()
WHERE UserID = @UserID
EXEC user_role_set @UserID, @UserType
SELECT @UserID AS UserID
GO

CREATE PROCEDURE user_remove
    @UserID int
AS
SET NOCOUNT ON
DELETE us_user_roles WHERE UserID = @UserID
DELETE us_users WHERE UserID = @UserID
GO

-- Roles and permissions (UserFormDB, UserLoginDB).
CREATE PROCEDURE user_roles_load
    @UserID int
AS
SET NOCOUNT ON
SELECT r.RoleID, r.Role, ur.DateRaised
FROM us_user_roles ur JOIN us_roles r ON ur.RoleID = r.RoleID
WHERE ur.UserID = @UserID ORDER BY r.Role
SELECT r.RoleID, r.Role
FROM us_roles r
WHERE NOT EXISTS (SELECT 1 FROM us_user_roles ur WHERE ur.RoleID = r.RoleID AND ur.UserID = @UserID)
ORDER BY r.Role
GO

-- AssignDeAssign 1 gives the user the role, 0 takes it away.
CREATE PROCEDURE user_assign_deassign_role
    @UserID int,
    @RoleID int,
    @AssignDeAssign int
AS
SET NOCOUNT ON
IF @AssignDeAssign = 1
BEGIN
    IF NOT EXISTS (SELECT 1 FROM us_user_roles WHERE UserID = @UserID AND RoleID = @RoleID)
        INSERT us_user_roles(UserID, RoleID) VALUES (@UserID, @RoleID)
END
ELSE
    DELETE us_user_roles WHERE UserID = @UserID AND RoleID = @RoleID
GO

CREATE PROCEDURE user_removerole
    @UserID int,
    @RoleID int
AS
SET NOCOUNT ON
DELETE us_user_roles WHERE UserID = @UserID AND RoleID = @RoleID
GO

CREATE PROCEDURE user_roleindex_load
AS
SET NOCOUNT ON
SELECT RoleID, Role, DateRaised FROM us_roles ORDER BY Role
GO

CREATE PROCEDURE user_rolepermissions_load
    @RoleID int
AS
SET NOCOUNT ON
SELECT RoleID, FormID, Permission FROM us_role_permissions WHERE RoleID = @RoleID ORDER BY FormID
GO

CREATE PROCEDURE user_role_insert
    @Role varchar(50)
AS
SET NOCOUNT ON
INSERT us_roles(Role) VALUES (@Role)
SELECT CONVERT(int, SCOPE_IDENTITY()) AS RoleID
GO

CREATE PROCEDURE user_role_delete
    @RoleID int
AS
SET NOCOUNT ON
DELETE us_role_permissions WHERE RoleID = @RoleID
DELETE us_user_roles WHERE RoleID = @RoleID
DELETE us_roles WHERE RoleID = @RoleID
GO

-- What the user's roles allow on one form: the highest permission any of them gives, then the
-- permission IDs of the form that this level holds (Permissions.verifyPermission reads both).
CREATE PROCEDURE user_permissions
    @UserID int,
    @formID int
AS
SET NOCOUNT ON
DECLARE @Permission int
SELECT @Permission = max(p.Permission)
FROM us_user_roles ur JOIN us_role_permissions p ON ur.RoleID = p.RoleID
WHERE ur.UserID = @UserID AND p.FormID = @formID
SELECT @formID AS FormID, @Permission AS Permission WHERE @Permission IS NOT NULL
SELECT PermissionsID FROM us_permissions WHERE FormID = @formID AND Permission <= @Permission
GO

-- rem_gen.ServerException logs every server error here.
CREATE PROCEDURE error_message_log_insert
    @DatabaseName varchar(50),
    @Application varchar(100),
    @MachineName varchar(50),
    @ErrorMessage varchar(500),
    @ClientUserID int,
    @SystemErrorMessage varchar(500)
AS
SET NOCOUNT ON
INSERT error_log(DatabaseName, Application, MachineName, ErrorMessage, ClientUserID, SystemErrorMessage)
VALUES (@DatabaseName, @Application, @MachineName, @ErrorMessage, @ClientUserID, @SystemErrorMessage)
GO

-- ---------------------------------------------------------------------------------- attributes

-- The attributes page names the list by tablename: item_type, item_material, ship_method (Value
-- is its standard charge), cust_regions, cust_type, dc_type and scr_type (Code is their code).
CREATE PROCEDURE admin_attribute_insert
    @attributename varchar(50),
    @tablename varchar(50),
    @attributetypeID int = 0,
    @attributecode varchar(50) = '',
    @Value decimal(19,4) = 0,
    @Code varchar(50) = ''
AS
SET NOCOUNT ON
IF @tablename = 'item_type'
    INSERT inv_ty(ItemType) VALUES (@attributename)
ELSE IF @tablename = 'item_material'
    INSERT inv_mat(ItemMaterial) VALUES (@attributename)
ELSE IF @tablename = 'ship_method'
    INSERT sh_methods(ShipMethod, StdCharge) VALUES (@attributename, isnull(@Value, 0))
ELSE IF @tablename = 'cust_regions'
    INSERT cu_rg(Region) VALUES (@attributename)
ELSE IF @tablename = 'cust_type'
    INSERT cu_ty(CustomerType) VALUES (@attributename)
ELSE IF @tablename = 'dc_type'
    INSERT inv_dc_type(TypeDC, Code) VALUES (@attributename, isnull(@Code, ''))
ELSE IF @tablename = 'scr_type'
    INSERT inv_rj_ty(TypeRJ, Code) VALUES (@attributename, isnull(@Code, ''))
ELSE
    RAISERROR('admin_attribute_insert: unknown attribute list %s', 16, 1, @tablename)
GO

-- AttributeTypeID is the row's ID in the list Attribute names (as admin_attribute_insert).
CREATE PROCEDURE admin_attribute_update
    @AttributeTypeID int,
    @Attribute varchar(50),
    @Description varchar(50),
    @Value decimal(19,4) = 0,
    @Code varchar(50) = ''
AS
SET NOCOUNT ON
IF @Attribute = 'item_type'
    UPDATE inv_ty SET ItemType = @Description WHERE ItemTypeID = @AttributeTypeID
ELSE IF @Attribute = 'item_material'
    UPDATE inv_mat SET ItemMaterial = @Description WHERE ItemMaterialID = @AttributeTypeID
ELSE IF @Attribute = 'ship_method'
    UPDATE sh_methods SET ShipMethod = @Description, StdCharge = isnull(@Value, 0) WHERE ShipMethodID = @AttributeTypeID
ELSE IF @Attribute = 'cust_regions'
    UPDATE cu_rg SET Region = @Description WHERE RegionID = @AttributeTypeID
ELSE IF @Attribute = 'cust_type'
    UPDATE cu_ty SET CustomerType = @Description WHERE CustomerTypeID = @AttributeTypeID
ELSE IF @Attribute = 'dc_type'
    UPDATE inv_dc_type SET TypeDC = @Description, Code = isnull(@Code, '') WHERE TypeID = @AttributeTypeID
ELSE IF @Attribute = 'scr_type'
    UPDATE inv_rj_ty SET TypeRJ = @Description, Code = isnull(@Code, '') WHERE TypeID = @AttributeTypeID
ELSE
    RAISERROR('admin_attribute_update: unknown attribute list %s', 16, 1, @Attribute)
GO

CREATE PROCEDURE admin_attribute_delete
    @AttributeTypeID int,
    @Attribute varchar(50)
AS
SET NOCOUNT ON
IF @Attribute = 'item_type'
    DELETE inv_ty WHERE ItemTypeID = @AttributeTypeID
ELSE IF @Attribute = 'item_material'
    DELETE inv_mat WHERE ItemMaterialID = @AttributeTypeID
ELSE IF @Attribute = 'ship_method'
    DELETE sh_methods WHERE ShipMethodID = @AttributeTypeID
ELSE IF @Attribute = 'cust_regions'
    DELETE cu_rg WHERE RegionID = @AttributeTypeID
ELSE IF @Attribute = 'cust_type'
    DELETE cu_ty WHERE CustomerTypeID = @AttributeTypeID
ELSE IF @Attribute = 'dc_type'
    DELETE inv_dc_type WHERE TypeID = @AttributeTypeID
ELSE IF @Attribute = 'scr_type'
    DELETE inv_rj_ty WHERE TypeID = @AttributeTypeID
ELSE
    RAISERROR('admin_attribute_delete: unknown attribute list %s', 16, 1, @Attribute)
GO

-- Plant attributes: the plant types (tablename / Attribute 'plant_type').
CREATE PROCEDURE admin_attribute_plant_insert
    @attributename varchar(50),
    @tablename varchar(50)
AS
SET NOCOUNT ON
IF @tablename = 'plant_type'
    INSERT plant_type(PlantTypeID, PlantType)
    SELECT isnull(max(PlantTypeID), 0) + 1, @attributename FROM plant_type
ELSE
    RAISERROR('admin_attribute_plant_insert: unknown attribute list %s', 16, 1, @tablename)
GO

CREATE PROCEDURE admin_attribute_plant_delete
    @AttributeTypeID int,
    @Attribute varchar(50)
AS
SET NOCOUNT ON
IF @Attribute = 'plant_type'
    DELETE plant_type WHERE PlantTypeID = @AttributeTypeID
ELSE
    RAISERROR('admin_attribute_plant_delete: unknown attribute list %s', 16, 1, @Attribute)
GO

-- ---------------------------------------------------------------------------------- addresses

-- SourceID 1 the company, 2 a supplier, 3 a customer. The pages and AddressDB.update read the
-- columns by position: 0 the type name, 1-3 the lines, 4 the post code, 5 the country, 6 tel,
-- 7 e-mail, 8 fax, 9 contact; then AddressTypeID and AddressID, which the grids hide. The supplier
-- page reads PostCode, Country and Contact by name.
CREATE PROCEDURE add_load
    @SourceID int,
    @AccountID int
AS
SET NOCOUNT ON
SELECT isnull(t.AddressType, '') AS AddressType, a.AddLine1, a.AddLine2, a.AddLine3, a.AddPostCode AS PostCode,
       a.AddLine4 AS Country, a.TelNo, a.eMail, a.FaxNo, a.Contact, a.AddressTypeID, a.AddressID
FROM add_adr a
LEFT JOIN add_ty t ON a.AddressTypeID = t.AddressTypeID
WHERE a.SourceID = @SourceID AND a.AccountID = @AccountID
ORDER BY t.AddressType
GO

-- One address in add_load's columns, and FullAdd, its lines on one line for a text box.
CREATE PROCEDURE add_load_byAddressID
    @AddressID int
AS
SET NOCOUNT ON
SELECT isnull(t.AddressType, '') AS AddressType, a.AddLine1, a.AddLine2, a.AddLine3, a.AddPostCode AS PostCode,
       a.AddLine4 AS Country, a.TelNo, a.eMail, a.FaxNo, a.Contact, a.AddressTypeID, a.AddressID,
       isnull(stuff(isnull(', ' + nullif(a.AddLine1, ''), '') + isnull(', ' + nullif(a.AddLine2, ''), '')
                    + isnull(', ' + nullif(a.AddLine3, ''), '') + isnull(', ' + nullif(a.AddPostCode, ''), '')
                    + isnull(', ' + nullif(a.AddLine4, ''), ''), 1, 2, ''), '') AS FullAdd
FROM add_adr a
LEFT JOIN add_ty t ON a.AddressTypeID = t.AddressTypeID
WHERE a.AddressID = @AddressID
GO

-- Returns the new AddressID.
CREATE PROCEDURE add_insert
    @SourceID int,
    @AccountID int,
    @AddressTypeID int,
    @AddLine1 varchar(50) = '',
    @AddLine2 varchar(50) = '',
    @AddLine3 varchar(50) = '',
    @AddPostCode varchar(50) = '',
    @AddLine4 varchar(50) = '',
    @TelNo varchar(50) = '',
    @eMail varchar(50) = '',
    @FaxNo varchar(50) = '',
    @Contact varchar(50) = ''
AS
SET NOCOUNT ON
INSERT add_adr(SourceID, AccountID, AddressTypeID, AddLine1, AddLine2, AddLine3, AddPostCode, AddLine4,
               TelNo, eMail, FaxNo, Contact)
VALUES (@SourceID, @AccountID, @AddressTypeID, isnull(@AddLine1, ''), isnull(@AddLine2, ''),
        isnull(@AddLine3, ''), isnull(@AddPostCode, ''), isnull(@AddLine4, ''), isnull(@TelNo, ''),
        isnull(@eMail, ''), isnull(@FaxNo, ''), isnull(@Contact, ''))
SELECT CONVERT(int, SCOPE_IDENTITY()) AS AddressID
GO

CREATE PROCEDURE add_update
    @AddressID int,
    @AddLine1 varchar(50),
    @AddLine2 varchar(50),
    @AddLine3 varchar(50),
    @AddPostCode varchar(50),
    @AddLine4 varchar(50),
    @TelNo varchar(50),
    @eMail varchar(50),
    @FaxNo varchar(50),
    @Contact varchar(50)
AS
SET NOCOUNT ON
UPDATE add_adr SET AddLine1 = isnull(@AddLine1, ''), AddLine2 = isnull(@AddLine2, ''),
       AddLine3 = isnull(@AddLine3, ''), AddPostCode = isnull(@AddPostCode, ''),
       AddLine4 = isnull(@AddLine4, ''), TelNo = isnull(@TelNo, ''), eMail = isnull(@eMail, ''),
       FaxNo = isnull(@FaxNo, ''), Contact = isnull(@Contact, ''), LastUpdated = getdate()
WHERE AddressID = @AddressID
GO

CREATE PROCEDURE add_delete
    @AddressID int
AS
SET NOCOUNT ON
DELETE add_adr WHERE AddressID = @AddressID
GO

-- ---------------------------------------------------------------------------------- customers

-- The customer lookups, one table each: types, statuses, regions, currencies, tax codes.
CREATE PROCEDURE cu_attributes_load
AS
SET NOCOUNT ON
SELECT CustomerType, CustomerTypeID FROM cu_ty ORDER BY CustomerType
SELECT CustomerStatus, CustomerStatusID FROM cu_st ORDER BY CustomerStatusID
SELECT Region, RegionID FROM cu_rg ORDER BY Region
SELECT Currency, CurrencyID, CurrencySymbol, ConversionRate, BaseCurrency FROM cp_cur ORDER BY Currency
SELECT TaxCode, TaxCodeID, TaxRate, Description, isnull(TaxShipping, 0) AS TaxShipping,
       isnull(Accum, 0) AS Accum, TaxType, TaxCode + '  ' + str(TaxRate, 8, 2) + '%     ' + Description AS Both
FROM gl_tx ORDER BY TaxCode
GO

-- A new customer account, numbered on from cp_dt.slStart (and past any account already there).
-- Returns the new AccountID.
CREATE PROCEDURE cu_record_insert
    @AccountName varchar(50),
    @CustomerTypeID int,
    @CurrencyID int,
    @CustomerStatusID int,
    @RegionID int,
    @ShipMethodID int,
    @TaxCodeID int,
    @CreditLimit decimal(19,4)
AS
SET NOCOUNT ON
DECLARE @ID int
SELECT @ID = isnull(max(slStart), 0) FROM cp_dt WITH (UPDLOCK)
SELECT @ID = CASE WHEN max(AccountID) >= @ID THEN max(AccountID) ELSE @ID END FROM sl_acc WITH (UPDLOCK)
SET @ID = @ID + 1
UPDATE cp_dt SET slStart = @ID
INSERT sl_acc(AccountID, AccountName, CustomerTypeID, CurrencyID, CustomerStatusID, RegionID,
              ShipMethodID, TaxCodeID, CreditLimit)
VALUES (@ID, @AccountName, isnull(@CustomerTypeID, 0), @CurrencyID, isnull(@CustomerStatusID, 1),
        isnull(@RegionID, 0), isnull(@ShipMethodID, 0), isnull(@TaxCodeID, 0), isnull(@CreditLimit, 0))
SELECT @ID AS AccountID
GO

-- CreditLimit and Discount come as text.
CREATE PROCEDURE cu_details_update
    @AccountID int,
    @AccountName varchar(50),
    @CustomerTypeID int,
    @CustomerStatusID int,
    @RegionID int,
    @CreditLimit varchar(50),
    @ShipMethodID int,
    @CustVatNo varchar(50),
    @TaxCodeID int,
    @Discount varchar(50)
AS
SET NOCOUNT ON
UPDATE sl_acc SET AccountName = @AccountName, CustomerTypeID = @CustomerTypeID,
       CustomerStatusID = @CustomerStatusID, RegionID = @RegionID,
       CreditLimit = CONVERT(decimal(19,4), isnull(nullif(@CreditLimit, ''), '0')),
       ShipMethodID = @ShipMethodID, CustVatNo = isnull(@CustVatNo, ''), TaxCodeID = @TaxCodeID,
       Discount = CONVERT(decimal(19,4), isnull(nullif(@Discount, ''), '0')), LastUpdated = getdate()
WHERE AccountID = @AccountID
GO

-- The customer, its ledger postings, addresses and contracts.
CREATE PROCEDURE cu_record_delete
    @AccountID int
AS
SET NOCOUNT ON
DELETE sl_trn WHERE AccountID = @AccountID
DELETE add_adr WHERE AccountID = @AccountID AND SourceID = 3
DELETE cu_con WHERE AccountID = @AccountID
DELETE sl_acc WHERE AccountID = @AccountID
GO

-- Rows mean the contract number is taken.
CREATE PROCEDURE cu_newcontr_test
    @ContractNo varchar(50)
AS
SET NOCOUNT ON
SELECT TransactionID, AccountID, ContractNo, ItemNumber FROM cu_con WHERE ContractNo = @ContractNo
GO

-- Accounts whose balance is on side Prefix and above Balance. The page sends 2 for the usual
-- (debit) balances and 1 for credit ones, the other way round from sl_acc.Prefix (1 Dr, 2 Cr).
CREATE PROCEDURE cu_rpt_all_bal
    @Prefix int,
    @Balance decimal(19,4)
AS
SET NOCOUNT ON
SELECT g.AccountID, g.AccountName, CASE g.Prefix WHEN 1 THEN 'Dr' ELSE 'Cr' END AS BalancePrefix,
       g.Bal AS Balance, isnull(c.CurrencySymbol, '') AS CurrencySymbol,
       isnull(c.ConversionRate, 1.0) AS ConversionRate, g.CreditLimit
FROM sl_acc g
LEFT JOIN cp_cur c ON g.CurrencyID = c.CurrencyID
WHERE g.Prefix = 3 - @Prefix AND g.Bal > @Balance
ORDER BY g.Bal DESC, g.AccountID
GO

-- ---------------------------------------------------------------------------------- contracts

-- Ledger 'SL' works on the customer contracts (cu_con), 'PL' on the supplier contracts (su_con).
CREATE PROCEDURE sl_pl_contr_load
    @AccountID int,
    @Ledger varchar(50)
AS
SET NOCOUNT ON
IF @Ledger = 'PL'
    SELECT c.TransactionID, c.ContractNo, c.ItemNumber, isnull(i.ItemDesc, '') AS Description,
           isnull(i.Unit, 1) AS Unit, c.MinQty, c.EffectiveFrom, c.EffectiveTill, c.UnitPrice, c.Notes,
           c.StatusID, isnull(s.Status, '') AS Status, c.LeadTime, c.DefaultContract, c.ShipMethodID
    FROM su_con c
    LEFT JOIN inv_in i ON c.ItemNumber = i.ItemNumber
    LEFT JOIN pro_st s ON c.StatusID = s.StatusID
    WHERE c.AccountID = @AccountID
    ORDER BY c.ItemNumber, c.ContractNo
ELSE
    SELECT c.TransactionID, c.ContractNo, c.ItemNumber, isnull(i.ItemDesc, '') AS Description,
           isnull(i.Unit, 1) AS Unit, c.MinQty, c.EffectiveFrom, c.EffectiveTill, c.UnitPrice, c.Notes,
           c.StatusID, isnull(s.Status, '') AS Status, c.LeadTime, c.DefaultContract
    FROM cu_con c
    LEFT JOIN inv_in i ON c.ItemNumber = i.ItemNumber
    LEFT JOIN pro_st s ON c.StatusID = s.StatusID
    WHERE c.AccountID = @AccountID
    ORDER BY c.ItemNumber, c.ContractNo
GO

-- Returns the new contract's TransactionID. UnitPrice comes as text.
CREATE PROCEDURE sl_pl_contr_insert
    @AccountID int,
    @ContractNo varchar(50),
    @ItemNumber varchar(50),
    @MinQty int,
    @EffectiveFrom datetime,
    @EffectiveTill varchar(50),
    @UnitPrice varchar(50),
    @Notes varchar(250),
    @StatusID int,
    @LeadTime int,
    @DefaultContract int,
    @Ledger varchar(50)
AS
SET NOCOUNT ON
IF @Ledger = 'PL'
    INSERT su_con(AccountID, ContractNo, ItemNumber, MinQty, EffectiveFrom, EffectiveTill, UnitPrice,
                  Notes, StatusID, LeadTime, DefaultContract)
    VALUES (@AccountID, @ContractNo, @ItemNumber, isnull(@MinQty, 1), isnull(@EffectiveFrom, getdate()),
            isnull(@EffectiveTill, ''), CONVERT(decimal(19,4), isnull(nullif(@UnitPrice, ''), '0')),
            isnull(@Notes, ''), isnull(@StatusID, 22), isnull(@LeadTime, 0), isnull(@DefaultContract, 0))
ELSE
    INSERT cu_con(AccountID, ContractNo, ItemNumber, MinQty, EffectiveFrom, EffectiveTill, UnitPrice,
                  Notes, StatusID, LeadTime, DefaultContract)
    VALUES (@AccountID, @ContractNo, @ItemNumber, isnull(@MinQty, 1), isnull(@EffectiveFrom, getdate()),
            isnull(@EffectiveTill, ''), CONVERT(decimal(19,4), isnull(nullif(@UnitPrice, ''), '0')),
            isnull(@Notes, ''), isnull(@StatusID, 22), isnull(@LeadTime, 0), isnull(@DefaultContract, 0))
SELECT CONVERT(int, SCOPE_IDENTITY()) AS TransactionID
GO

CREATE PROCEDURE sl_pl_contr_update
    @TransactionID int,
    @ContractNo varchar(50),
    @MinQty int,
    @EffectiveFrom datetime,
    @UnitPrice varchar(50),
    @EffectiveTill varchar(50),
    @Notes varchar(250),
    @StatusID int,
    @LeadTime int,
    @DefaultContract int,
    @Ledger varchar(50)
AS
SET NOCOUNT ON
IF @Ledger = 'PL'
    UPDATE su_con SET ContractNo = @ContractNo, MinQty = @MinQty, EffectiveFrom = @EffectiveFrom,
           UnitPrice = CONVERT(decimal(19,4), isnull(nullif(@UnitPrice, ''), '0')),
           EffectiveTill = isnull(@EffectiveTill, ''), Notes = isnull(@Notes, ''), StatusID = @StatusID,
           LeadTime = @LeadTime, DefaultContract = @DefaultContract, LastUpdated = getdate()
    WHERE TransactionID = @TransactionID
ELSE
    UPDATE cu_con SET ContractNo = @ContractNo, MinQty = @MinQty, EffectiveFrom = @EffectiveFrom,
           UnitPrice = CONVERT(decimal(19,4), isnull(nullif(@UnitPrice, ''), '0')),
           EffectiveTill = isnull(@EffectiveTill, ''), Notes = isnull(@Notes, ''), StatusID = @StatusID,
           LeadTime = @LeadTime, DefaultContract = @DefaultContract, LastUpdated = getdate()
    WHERE TransactionID = @TransactionID
GO

-- ---------------------------------------------------------------------------------- customer reports

-- Sales (sales journal) per region of the customer; AccountID 0 means every customer.
CREATE PROCEDURE rpt_sales_reg
    @DateShippedFrom datetime,
    @DateShippedTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT r.Region, isnull(sum(a.Net), 0) AS NetSales, isnull(sum(a.Shipping), 0) AS Shipping,
       isnull(sum(a.TotalTax), 0) AS Tax
FROM sj_jr_trn a
JOIN sl_acc cu ON a.AccountID = cu.AccountID
JOIN cu_rg r ON cu.RegionID = r.RegionID
WHERE a.DateRaised BETWEEN @DateShippedFrom AND @DateShippedTill
  AND (@AccountID = 0 OR a.AccountID = @AccountID)
GROUP BY r.Region
ORDER BY r.Region
GO

-- Net sales of the lines shipped, per item category.
CREATE PROCEDURE rpt_sales_itemty
    @DateShippedFrom datetime,
    @DateShippedTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT isnull(ty.ItemType, 'n.a.') AS Category,
       isnull(sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100)), 0) AS NetSales
FROM ar_oe_lns o
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
WHERE o.DateShipped BETWEEN @DateShippedFrom AND @DateShippedTill
  AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY ty.ItemType
ORDER BY ty.ItemType
GO

-- Net sales of the lines shipped, per user who took the order (rows come grouped by UserName).
CREATE PROCEDURE rpt_sales_us
    @DateShippedFrom datetime,
    @DateShippedTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT isnull(u.UserName, 'n.a.') AS UserName,
       isnull(sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100)), 0) AS NetSales
FROM ar_oe_lns o
LEFT JOIN us_users u ON o.UserID = u.UserID
WHERE o.DateShipped BETWEEN @DateShippedFrom AND @DateShippedTill
  AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY u.UserName
ORDER BY u.UserName
GO

-- Quantity and net value shipped per item.
CREATE PROCEDURE rpt_sales_item
    @fromDate datetime,
    @tillDate datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT o.ItemNumber, isnull(i.ItemDesc, '') AS Description, sum(o.OrderQty) AS Sold,
       isnull(sum(o.OrderQty * o.UnitPrice * (1 - o.ItemDiscount / 100)), 0) AS NetSales
FROM ar_oe_lns o
LEFT JOIN inv_in i ON o.ItemNumber = i.ItemNumber
WHERE o.DateShipped BETWEEN @fromDate AND @tillDate
  AND (@AccountID = 0 OR o.AccountID = @AccountID)
GROUP BY o.ItemNumber, i.ItemDesc
ORDER BY o.ItemNumber
GO

-- ---------------------------------------------------------------------------------- suppliers

-- The supplier lookups: types, statuses, currencies, tax codes, regions.
CREATE PROCEDURE pl_attributes
AS
SET NOCOUNT ON
SELECT SupplierType, SupplierTypeID FROM su_ty ORDER BY SupplierType
SELECT SupplierStatus, SupplierStatusID FROM su_st ORDER BY SupplierStatusID
SELECT Currency, CurrencyID, CurrencySymbol, ConversionRate, BaseCurrency FROM cp_cur ORDER BY Currency
SELECT TaxCode, TaxCodeID, TaxRate, Description, isnull(TaxShipping, 0) AS TaxShipping,
       isnull(Accum, 0) AS Accum, TaxType, TaxCode + '  ' + str(TaxRate, 8, 2) + '%     ' + Description AS Both
FROM gl_tx ORDER BY TaxCode
SELECT Region, RegionID FROM cu_rg ORDER BY Region
GO

-- A new supplier account, numbered on from cp_dt.plStart. Returns the new AccountID.
CREATE PROCEDURE pl_record_insert
    @AccountName varchar(50),
    @SupplierTypeID int,
    @CurrencyID int,
    @ShipMethodID int,
    @SupplierStatusID int,
    @TaxCodeID int,
    @RegionID int,
    @CreditLimit decimal(19,4)
AS
SET NOCOUNT ON
DECLARE @ID int
SELECT @ID = isnull(max(plStart), 0) FROM cp_dt WITH (UPDLOCK)
SELECT @ID = CASE WHEN max(AccountID) >= @ID THEN max(AccountID) ELSE @ID END FROM pl_acc WITH (UPDLOCK)
SET @ID = @ID + 1
UPDATE cp_dt SET plStart = @ID
INSERT pl_acc(AccountID, AccountName, SupplierTypeID, CurrencyID, ShipMethodID, SupplierStatusID,
              TaxCodeID, RegionID, CreditLimit)
VALUES (@ID, @AccountName, isnull(@SupplierTypeID, 0), @CurrencyID, isnull(@ShipMethodID, 0),
        isnull(@SupplierStatusID, 1), isnull(@TaxCodeID, 0), isnull(@RegionID, 0), isnull(@CreditLimit, 0))
SELECT @ID AS AccountID
GO

CREATE PROCEDURE pl_details_update
    @AccountID int,
    @AccountName varchar(50),
    @SupplierStatusID int,
    @SupplierTypeID int,
    @CreditLimit varchar(50),
    @ShipMethodID int,
    @SupplierVatNo varchar(50),
    @TaxCodeID int,
    @RegionID int
AS
SET NOCOUNT ON
UPDATE pl_acc SET AccountName = @AccountName, SupplierStatusID = @SupplierStatusID,
       SupplierTypeID = @SupplierTypeID,
       CreditLimit = CONVERT(decimal(19,4), isnull(nullif(@CreditLimit, ''), '0')),
       ShipMethodID = @ShipMethodID, SupplierVatNo = isnull(@SupplierVatNo, ''), TaxCodeID = @TaxCodeID,
       RegionID = @RegionID, LastUpdated = getdate()
WHERE AccountID = @AccountID
GO

-- The suppliers holding a contract for the item; DefaultContract 1 marks the primary one.
CREATE PROCEDURE pl_check_primary
    @ItemNumber varchar(50)
AS
SET NOCOUNT ON
SELECT c.AccountID, isnull(p.AccountName, '') AS AccountName, c.ContractNo, c.DefaultContract
FROM su_con c
LEFT JOIN pl_acc p ON c.AccountID = p.AccountID
WHERE c.ItemNumber = @ItemNumber
ORDER BY c.DefaultContract DESC, p.AccountName
GO

-- The full supplier list; StatusID above 0 keeps only that status. (SuRptDB sends the parameter
-- without its @, which SqlClient adds.)
CREATE PROCEDURE pl_index_full
    @StatusID int = 0
AS
SET NOCOUNT ON
SELECT g.AccountID, g.AccountName, isnull(ty.SupplierType, 'n.a.') AS [Type],
       isnull(st.SupplierStatus, '') AS Status, isnull(r.Region, '') AS Region,
       isnull(sh.ShipMethod, 'n.a.') AS ShipMethod, g.CreditLimit,
       CASE g.Prefix WHEN 1 THEN 'Dr' ELSE 'Cr' END + ' ' + CONVERT(varchar(50), g.Bal) AS Balance,
       isnull(c.CurrencySymbol, 'n.a.') AS Currency, g.SupplierVatNo AS TaxNo,
       isnull(tx.TaxCode, 'n.a.') AS TaxCode, g.DateRaised
FROM pl_acc g
LEFT JOIN su_ty ty ON g.SupplierTypeID = ty.SupplierTypeID
LEFT JOIN su_st st ON g.SupplierStatusID = st.SupplierStatusID
LEFT JOIN cu_rg r ON g.RegionID = r.RegionID
LEFT JOIN sh_methods sh ON g.ShipMethodID = sh.ShipMethodID
LEFT JOIN cp_cur c ON g.CurrencyID = c.CurrencyID
LEFT JOIN gl_tx tx ON g.TaxCodeID = tx.TaxCodeID
WHERE (isnull(@StatusID, 0) <= 0 OR g.SupplierStatusID = @StatusID)
ORDER BY g.AccountID
GO

CREATE PROCEDURE su_rpt_all_bal
    @Prefix int,
    @Balance decimal(19,4)
AS
SET NOCOUNT ON
SELECT g.AccountID, g.AccountName, CASE g.Prefix WHEN 1 THEN 'Dr' ELSE 'Cr' END AS BalancePrefix,
       g.Bal AS Balance, isnull(c.CurrencySymbol, '') AS CurrencySymbol,
       isnull(c.ConversionRate, 1.0) AS ConversionRate, g.CreditLimit
FROM pl_acc g
LEFT JOIN cp_cur c ON g.CurrencyID = c.CurrencyID
WHERE g.Prefix = @Prefix AND g.Bal > @Balance
ORDER BY g.Bal DESC, g.AccountID
GO

-- Purchases (purchase journal) per region of the supplier; AccountID 0 means every supplier.
CREATE PROCEDURE rpt_purchases_reg
    @DateFrom datetime,
    @DateTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT r.Region, isnull(sum(a.Net), 0) AS NetPurchases, isnull(sum(a.Shipping), 0) AS Shipping,
       isnull(sum(a.InputTax), 0) AS Tax
FROM pj_jr_trn a
JOIN pl_acc su ON a.AccountID = su.AccountID
JOIN cu_rg r ON su.RegionID = r.RegionID
WHERE a.DateRaised BETWEEN @DateFrom AND @DateTill
  AND (@AccountID = 0 OR a.AccountID = @AccountID)
GROUP BY r.Region
ORDER BY r.Region
GO

-- Value of the purchase order lines received, per item category.
CREATE PROCEDURE rpt_purchases_itemty
    @DateFrom datetime,
    @DateTill datetime,
    @AccountID int
AS
SET NOCOUNT ON
SELECT isnull(ty.ItemType, 'n.a.') AS Category,
       isnull(sum(a.OrderQtyReceived * a.UnitPrice), 0) AS NetPurchases
FROM ar_lns a
LEFT JOIN inv_in i ON a.ItemNumber = i.ItemNumber
LEFT JOIN inv_ty ty ON i.ItemTypeID = ty.ItemTypeID
WHERE a.BuildBuyStock = 1 AND a.DateCompleted BETWEEN @DateFrom AND @DateTill
  AND (@AccountID = 0 OR a.Source = CONVERT(varchar(50), @AccountID))
GROUP BY ty.ItemType
ORDER BY ty.ItemType
GO

-- ---------------------------------------------------------------------------------- plant

CREATE PROCEDURE plant_attributes_load
AS
SET NOCOUNT ON
SELECT PlantType, PlantTypeID FROM plant_type ORDER BY PlantTypeID
SELECT PlantName, PlantID, PlantTypeID FROM plant_description ORDER BY PlantName
GO

-- Returns the new PlantID.
CREATE PROCEDURE plant_index_insert
    @PlantName varchar(50),
    @PlantTypeID int
AS
SET NOCOUNT ON
INSERT plant_description(PlantName, PlantTypeID) VALUES (@PlantName, @PlantTypeID)
SELECT CONVERT(int, SCOPE_IDENTITY()) AS PlantID
GO

CREATE PROCEDURE plant_index_delete
    @PlantID int
AS
SET NOCOUNT ON
DELETE plant_description WHERE PlantID = @PlantID
GO

CREATE PROCEDURE plant_details
    @PlantID int
AS
SET NOCOUNT ON
SELECT p.PlantID, p.PlantName, p.PlantTypeID, isnull(t.PlantType, 'Not Known') AS PlantType,
       p.ParentPlantID, p.ParentPlantName, p.PlantNotes, p.PlantLabourRate, p.PlantLabourRateLastUpdated,
       p.PlantExpensesRate, p.PlantExpensesRateLastUpdated, p.ConsignmentStore, p.ConsignmentCustomer,
       p.DateRaised
FROM plant_description p
LEFT JOIN plant_type t ON p.PlantTypeID = t.PlantTypeID
WHERE p.PlantID = @PlantID
GO

-- The work centres of the plant.
CREATE PROCEDURE plant_details_oblelio_load
    @PlantID int
AS
SET NOCOUNT ON
SELECT OpID, OpNo, OpName, PlantID, OperationTypeID FROM oblelio_op WHERE PlantID = @PlantID ORDER BY OpNo
GO

-- Rates come as text. PlantID comes as text too (PlantSetUpDB binds it as VarChar).
CREATE PROCEDURE plant_details_update
    @PlantID varchar(50),
    @PlantName varchar(50),
    @ParentPlantID int,
    @ParentPlantName varchar(50),
    @PlantTypeID int,
    @PlantNotes varchar(1000),
    @PlantLabourRate varchar(50),
    @PlantLabourRateLastUpdated datetime,
    @PlantExpensesRate varchar(50),
    @PlantExpensesRateLastUpdated datetime,
    @ConsignmentStore int
AS
SET NOCOUNT ON
UPDATE plant_description SET PlantName = @PlantName, ParentPlantID = @ParentPlantID,
       ParentPlantName = isnull(@ParentPlantName, ''), PlantTypeID = @PlantTypeID,
       PlantNotes = isnull(@PlantNotes, ''),
       PlantLabourRate = CONVERT(decimal(19,4), isnull(nullif(@PlantLabourRate, ''), '0')),
       PlantLabourRateLastUpdated = @PlantLabourRateLastUpdated,
       PlantExpensesRate = CONVERT(decimal(19,4), isnull(nullif(@PlantExpensesRate, ''), '0')),
       PlantExpensesRateLastUpdated = @PlantExpensesRateLastUpdated, ConsignmentStore = @ConsignmentStore
WHERE PlantID = CONVERT(int, @PlantID)
GO

-- AttributeID 1 lists every column of the equipment, 0 the index columns.
CREATE PROCEDURE plant_equip_index
    @AttributeID int
AS
SET NOCOUNT ON
IF @AttributeID = 1
    SELECT EquipID, TagNo, TagName, EquipTypeID, InputRange, OutputRange, Manufacturer, Supplier,
           SupplierID, DateInstalled, ElapsedHrs, AddDetails, InstallCost, ImageID, LastUpdated
    FROM plant_equip_ref ORDER BY TagNo
ELSE
    SELECT EquipID, TagNo, TagName, EquipTypeID, InputRange, OutputRange
    FROM plant_equip_ref ORDER BY TagNo
GO

-- Returns the new EquipID.
CREATE PROCEDURE plant_equip_ref_insert
    @EquipRef varchar(50),
    @EquipName varchar(50),
    @EquipTypeID int
AS
SET NOCOUNT ON
INSERT plant_equip_ref(TagNo, TagName, EquipTypeID) VALUES (@EquipRef, isnull(@EquipName, ''), @EquipTypeID)
SELECT CONVERT(int, SCOPE_IDENTITY()) AS EquipID
GO

CREATE PROCEDURE plant_equip_ref_update
    @EquipID int,
    @TagNo varchar(50),
    @TagName varchar(50),
    @Manufacturer varchar(50),
    @ContractSupplier varchar(50),
    @ContractSupplierID int,
    @DateInstalled datetime,
    @ElapsedHrs int,
    @InputRange varchar(50),
    @OutputRange varchar(50),
    @AdditionalDetails varchar(1000),
    @InstallCost decimal(19,4),
    @EquipTypeID int
AS
SET NOCOUNT ON
UPDATE plant_equip_ref SET TagNo = @TagNo, TagName = isnull(@TagName, ''),
       Manufacturer = isnull(@Manufacturer, ''), Supplier = isnull(@ContractSupplier, ''),
       SupplierID = isnull(@ContractSupplierID, 0), DateInstalled = @DateInstalled,
       ElapsedHrs = isnull(@ElapsedHrs, 0), InputRange = isnull(@InputRange, ''),
       OutputRange = isnull(@OutputRange, ''), AddDetails = isnull(@AdditionalDetails, ''),
       InstallCost = isnull(@InstallCost, 0), EquipTypeID = @EquipTypeID, LastUpdated = getdate()
WHERE EquipID = @EquipID
GO

CREATE PROCEDURE plant_equip_image_insert
    @EquipID int,
    @EquipImage varbinary(max),
    @ImageID varchar(50)
AS
SET NOCOUNT ON
UPDATE plant_equip_ref SET EquipImage = @EquipImage, ImageID = @ImageID, LastUpdated = getdate()
WHERE EquipID = @EquipID
GO

-- AttributeName 'equip_image' gives the equipment's (AttributeID) image and its ID.
CREATE PROCEDURE plant_equip_attributes_load
    @AttributeID int,
    @AttributeName varchar(50)
AS
SET NOCOUNT ON
IF @AttributeName = 'equip_image'
    SELECT EquipID, EquipImage, ImageID FROM plant_equip_ref WHERE EquipID = @AttributeID
ELSE
    SELECT EquipID, TagNo, TagName, EquipTypeID, InputRange, OutputRange, Manufacturer, Supplier,
           SupplierID, DateInstalled, ElapsedHrs, AddDetails, InstallCost, ImageID
    FROM plant_equip_ref WHERE EquipID = @AttributeID
GO
