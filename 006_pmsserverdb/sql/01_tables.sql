-- Tables of the company database (SQL Server). Run this script first on an empty database, then
-- the procedure scripts 10_company.sql, 20_inventory.sql, 30_orders.sql and 40_accounts.sql.
-- Each area keeps its tables in its own section below; lookup rows that the code names by number
-- follow the table they belong to.

-- ===========================================================================================
-- company, users, customers, suppliers, plant, addresses
-- ===========================================================================================

-- The company row, seeded after cp_cur with its base currency. oeIDS and shIDS are the next sales
-- order and shipping numbers (oe_jobno and shipping_ref_raise take them and move them on),
-- oeStart/shStart the numbers they were last set to; slStart and plStart are the last customer and
-- supplier account numbers given (branches share slStart, cpDB.insertBrName).
CREATE TABLE cp_dt (
    AccountID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cp_dt PRIMARY KEY,
    AccountName varchar(50) NOT NULL,
    RegistrationNo varchar(50) NOT NULL CONSTRAINT DF_cp_dt_RegistrationNo DEFAULT '',
    VatNo varchar(50) NOT NULL CONSTRAINT DF_cp_dt_VatNo DEFAULT '',
    AccountYearStart datetime NOT NULL CONSTRAINT DF_cp_dt_AccountYearStart DEFAULT getdate(),
    ValMethod varchar(50) NOT NULL CONSTRAINT DF_cp_dt_ValMethod DEFAULT 'AVG',
    CurrencyID int NOT NULL CONSTRAINT DF_cp_dt_CurrencyID DEFAULT 0,
    UseLogo int NOT NULL CONSTRAINT DF_cp_dt_UseLogo DEFAULT 0,
    Logo varbinary(max) NULL,
    CatalogImagePath varchar(100) NOT NULL CONSTRAINT DF_cp_dt_CatalogImagePath DEFAULT '',
    MailServer varchar(50) NOT NULL CONSTRAINT DF_cp_dt_MailServer DEFAULT '',
    QuotationText1 varchar(500) NOT NULL CONSTRAINT DF_cp_dt_QuotationText1 DEFAULT '',
    SalesInvoiceText varchar(250) NOT NULL CONSTRAINT DF_cp_dt_SalesInvoiceText DEFAULT '',
    SalesInvoiceText2 varchar(250) NOT NULL CONSTRAINT DF_cp_dt_SalesInvoiceText2 DEFAULT '',
    PurchaseOrderText varchar(250) NOT NULL CONSTRAINT DF_cp_dt_PurchaseOrderText DEFAULT '',
    PurchaseOrderText2 varchar(250) NOT NULL CONSTRAINT DF_cp_dt_PurchaseOrderText2 DEFAULT '',
    oeStart int NOT NULL CONSTRAINT DF_cp_dt_oeStart DEFAULT 1,
    oeIDS int NOT NULL CONSTRAINT DF_cp_dt_oeIDS DEFAULT 1,
    oePrefix varchar(50) NOT NULL CONSTRAINT DF_cp_dt_oePrefix DEFAULT '',
    shStart int NOT NULL CONSTRAINT DF_cp_dt_shStart DEFAULT 1,
    shIDS int NOT NULL CONSTRAINT DF_cp_dt_shIDS DEFAULT 1,
    shPrefix varchar(50) NOT NULL CONSTRAINT DF_cp_dt_shPrefix DEFAULT '',
    slStart int NOT NULL CONSTRAINT DF_cp_dt_slStart DEFAULT 1000,
    plStart int NOT NULL CONSTRAINT DF_cp_dt_plStart DEFAULT 5000,
    DateRaised datetime NOT NULL CONSTRAINT DF_cp_dt_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_cp_dt_LastUpdated DEFAULT getdate()
)
GO

-- Branches (cpDB.insertBrName numbers them from cp_dt.slStart).
CREATE TABLE br_dt (
    AccountID int NOT NULL CONSTRAINT PK_br_dt PRIMARY KEY,
    AccountName varchar(50) NOT NULL,
    LastUpdated datetime NOT NULL CONSTRAINT DF_br_dt_LastUpdated DEFAULT getdate()
)
GO

-- Currencies. BaseCurrency is 'Yes' on the company's own currency and 'No' on the others.
CREATE TABLE cp_cur (
    CurrencyID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cp_cur PRIMARY KEY,
    Currency varchar(50) NOT NULL,
    CurrencySymbol varchar(50) NOT NULL,
    BaseCurrency varchar(50) NOT NULL CONSTRAINT DF_cp_cur_BaseCurrency DEFAULT 'No',
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_cp_cur_ConversionRate DEFAULT 1,
    DateRaised datetime NOT NULL CONSTRAINT DF_cp_cur_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_cp_cur_LastUpdated DEFAULT getdate()
)
GO

-- The company the database starts with, in its base currency, so the numbering procedures
-- (oe_jobno, shipping_ref_raise) find their prefixes and next numbers: sales orders and shipping
-- references both number from 1, without a prefix.
INSERT cp_cur(Currency, CurrencySymbol, BaseCurrency, ConversionRate)
VALUES ('Sterling', 'GBP', 'Yes', 1)
INSERT cp_dt(AccountName, CurrencyID, oeStart, oeIDS, oePrefix, shStart, shIDS, shPrefix)
SELECT 'Company', CurrencyID, 1, 1, '', 1, 1, '' FROM cp_cur WHERE BaseCurrency = 'Yes'
GO

-- Tax codes. cpDB numbers new codes max(TaxCodeID)+1.
CREATE TABLE gl_tx (
    TaxCodeID int NOT NULL CONSTRAINT PK_gl_tx PRIMARY KEY,
    TaxCode varchar(50) NOT NULL,
    TaxRate decimal(19,4) NOT NULL CONSTRAINT DF_gl_tx_TaxRate DEFAULT 0,
    Description varchar(100) NOT NULL CONSTRAINT DF_gl_tx_Description DEFAULT '',
    TaxType int NOT NULL CONSTRAINT DF_gl_tx_TaxType DEFAULT 0,
    TaxShipping int NULL,
    Accum int NULL,
    LastUpdated datetime NOT NULL CONSTRAINT DF_gl_tx_LastUpdated DEFAULT getdate()
)
GO

-- Documents sent or printed. SourceID: 2 stock_dc, 3 shipping, 4 quote, 6 purchase order,
-- 7 sales invoice (cpDB.documentLogInsert).
CREATE TABLE doc_log (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_doc_log PRIMARY KEY,
    DateRaised datetime NOT NULL CONSTRAINT DF_doc_log_DateRaised DEFAULT getdate(),
    DocumentName varchar(50) NOT NULL,
    FilePath varchar(255) NOT NULL CONSTRAINT DF_doc_log_FilePath DEFAULT '',
    SourceID int NOT NULL,
    UserID int NOT NULL,
    MachineName varchar(50) NOT NULL CONSTRAINT DF_doc_log_MachineName DEFAULT '',
    DocType varchar(50) NOT NULL CONSTRAINT DF_doc_log_DocType DEFAULT ''
)
GO

-- Users. U2 holds the salted password hash as Auth.pwh makes it: the SHA1 hex of password and
-- salt, then the 8-character salt. UserType: 2 Administrator, 3 Sales-Purchasing, 4 Inventory.
CREATE TABLE us_users (
    UserID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_us_users PRIMARY KEY,
    UserName varchar(50) NOT NULL CONSTRAINT UQ_us_users_UserName UNIQUE,
    U2 varchar(100) NOT NULL,
    FirstName varchar(50) NOT NULL CONSTRAINT DF_us_users_FirstName DEFAULT '',
    LastName varchar(50) NOT NULL CONSTRAINT DF_us_users_LastName DEFAULT '',
    UserType int NOT NULL,
    DateCreated datetime NOT NULL CONSTRAINT DF_us_users_DateCreated DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_us_users_LastUpdated DEFAULT getdate(),
    LastLogin datetime NOT NULL CONSTRAINT DF_us_users_LastLogin DEFAULT getdate()
)
GO

-- The default user the client logs in as before a company is set up: its DefaultUserName and
-- DefaultPassword settings, both "Administrator". U2 = SHA1("Administrator" + salt) + salt.
INSERT us_users(UserName, U2, FirstName, LastName, UserType)
VALUES ('Administrator', 'E3384F2BE46907A98925A6B9924D994BF2ADF038c2VlZDAx', 'Administrator', '', 2)
GO

-- Every login user_verifyuser records.
CREATE TABLE us_login_log (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_us_login_log PRIMARY KEY,
    UserID int NOT NULL,
    UserName varchar(50) NOT NULL,
    DomainName varchar(50) NOT NULL CONSTRAINT DF_us_login_log_DomainName DEFAULT '',
    DomainUserName varchar(50) NOT NULL CONSTRAINT DF_us_login_log_DomainUserName DEFAULT '',
    MachineName varchar(50) NOT NULL CONSTRAINT DF_us_login_log_MachineName DEFAULT '',
    Application varchar(50) NOT NULL CONSTRAINT DF_us_login_log_Application DEFAULT '',
    DateLogged datetime NOT NULL CONSTRAINT DF_us_login_log_DateLogged DEFAULT getdate()
)
GO

-- Roles and what each role may open (UserFormDB, UserLoginDB).
CREATE TABLE us_roles (
    RoleID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_us_roles PRIMARY KEY,
    Role varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_us_roles_DateRaised DEFAULT getdate()
)
GO

CREATE TABLE us_user_roles (
    UserID int NOT NULL,
    RoleID int NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_us_user_roles_DateRaised DEFAULT getdate(),
    CONSTRAINT PK_us_user_roles PRIMARY KEY (UserID, RoleID)
)
GO

CREATE TABLE us_role_permissions (
    RoleID int NOT NULL,
    FormID int NOT NULL,
    Permission int NOT NULL CONSTRAINT DF_us_role_permissions_Permission DEFAULT 1,
    CONSTRAINT PK_us_role_permissions PRIMARY KEY (RoleID, FormID)
)
GO

-- The permissions a form checks (Permissions.verifyPermission) and the level a role needs on that
-- form to hold each: prices 153, similar and linked items 118, stock adjustments 126.
CREATE TABLE us_permissions (
    PermissionsID varchar(20) NOT NULL CONSTRAINT PK_us_permissions PRIMARY KEY,
    FormID int NOT NULL,
    Permission int NOT NULL
)
GO

INSERT us_permissions(PermissionsID, FormID, Permission) VALUES ('INVISP2', 153, 2)
INSERT us_permissions(PermissionsID, FormID, Permission) VALUES ('ASLI2', 118, 2)
INSERT us_permissions(PermissionsID, FormID, Permission) VALUES ('ISAW2', 126, 2)
GO

-- One role for each user type, named as users_indexload names the type; user_insert and
-- user_update give a user the role of its type. Each holds every permission, as the first client
-- let every user have them. The default user holds the Administrator role.
SET IDENTITY_INSERT us_roles ON
INSERT us_roles(RoleID, Role) VALUES (1, 'Administrator')
INSERT us_roles(RoleID, Role) VALUES (2, 'Sales-Purchasing')
INSERT us_roles(RoleID, Role) VALUES (3, 'Inventory')
SET IDENTITY_INSERT us_roles OFF
INSERT us_role_permissions(RoleID, FormID, Permission) SELECT DISTINCT r.RoleID, p.FormID, 2 FROM us_roles r CROSS JOIN us_permissions p
INSERT us_user_roles(UserID, RoleID) SELECT UserID, 1 FROM us_users WHERE UserName = 'Administrator'
GO

-- Server errors logged by rem_gen.ServerException (error_message_log_insert).
CREATE TABLE error_log (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_error_log PRIMARY KEY,
    DateLogged datetime NOT NULL CONSTRAINT DF_error_log_DateLogged DEFAULT getdate(),
    DatabaseName varchar(50) NULL,
    Application varchar(100) NULL,
    MachineName varchar(50) NULL,
    ErrorMessage varchar(500) NULL,
    ClientUserID int NULL,
    SystemErrorMessage varchar(500) NULL
)
GO

-- Shipment methods; StdCharge is the standard charge in company currency.
CREATE TABLE sh_methods (
    ShipMethodID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_sh_methods PRIMARY KEY,
    ShipMethod varchar(50) NOT NULL,
    StdCharge decimal(19,4) NOT NULL CONSTRAINT DF_sh_methods_StdCharge DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_sh_methods_DateRaised DEFAULT getdate()
)
GO

-- Customer and supplier lookups. Regions serve both ledgers.
CREATE TABLE cu_ty (
    CustomerTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cu_ty PRIMARY KEY,
    CustomerType varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_cu_ty_DateRaised DEFAULT getdate()
)
GO

CREATE TABLE cu_st (
    CustomerStatusID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cu_st PRIMARY KEY,
    CustomerStatus varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_cu_st_DateRaised DEFAULT getdate()
)
GO

-- No admin page fills the status tables, so the two statuses every account page offers are here,
-- and New, which a customer made from a new-customer quotation is given.
INSERT cu_st(CustomerStatus) VALUES ('Active')
INSERT cu_st(CustomerStatus) VALUES ('Inactive')
INSERT cu_st(CustomerStatus) VALUES ('New')
GO

CREATE TABLE cu_rg (
    RegionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cu_rg PRIMARY KEY,
    Region varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_cu_rg_DateRaised DEFAULT getdate()
)
GO

CREATE TABLE su_ty (
    SupplierTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_su_ty PRIMARY KEY,
    SupplierType varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_su_ty_DateRaised DEFAULT getdate()
)
GO

CREATE TABLE su_st (
    SupplierStatusID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_su_st PRIMARY KEY,
    SupplierStatus varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_su_st_DateRaised DEFAULT getdate()
)
GO

INSERT su_st(SupplierStatus) VALUES ('Active')
INSERT su_st(SupplierStatus) VALUES ('Inactive')
GO

-- Customer accounts (sales ledger). AccountID comes from cp_dt.slStart. Bal is the running
-- balance and Prefix its side: 1 Dr, 2 Cr; the ledger postings keep both up to date.
CREATE TABLE sl_acc (
    AccountID int NOT NULL CONSTRAINT PK_sl_acc PRIMARY KEY,
    AccountName varchar(50) NOT NULL,
    CustomerTypeID int NOT NULL CONSTRAINT DF_sl_acc_CustomerTypeID DEFAULT 0,
    CustomerStatusID int NOT NULL CONSTRAINT DF_sl_acc_CustomerStatusID DEFAULT 1,
    RegionID int NOT NULL CONSTRAINT DF_sl_acc_RegionID DEFAULT 0,
    CurrencyID int NOT NULL,
    CreditLimit decimal(19,4) NOT NULL CONSTRAINT DF_sl_acc_CreditLimit DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_sl_acc_ShipMethodID DEFAULT 0,
    CustVatNo varchar(50) NOT NULL CONSTRAINT DF_sl_acc_CustVatNo DEFAULT '',
    TaxCodeID int NOT NULL CONSTRAINT DF_sl_acc_TaxCodeID DEFAULT 0,
    Discount decimal(19,4) NOT NULL CONSTRAINT DF_sl_acc_Discount DEFAULT 0,
    Prefix int NOT NULL CONSTRAINT DF_sl_acc_Prefix DEFAULT 1,
    Bal decimal(19,4) NOT NULL CONSTRAINT DF_sl_acc_Bal DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_sl_acc_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_sl_acc_LastUpdated DEFAULT getdate()
)
GO

-- Supplier accounts (purchase ledger). AccountID comes from cp_dt.plStart; Bal and Prefix as in
-- sl_acc.
CREATE TABLE pl_acc (
    AccountID int NOT NULL CONSTRAINT PK_pl_acc PRIMARY KEY,
    AccountName varchar(50) NOT NULL,
    SupplierTypeID int NOT NULL CONSTRAINT DF_pl_acc_SupplierTypeID DEFAULT 0,
    SupplierStatusID int NOT NULL CONSTRAINT DF_pl_acc_SupplierStatusID DEFAULT 1,
    RegionID int NOT NULL CONSTRAINT DF_pl_acc_RegionID DEFAULT 0,
    CurrencyID int NOT NULL,
    CreditLimit decimal(19,4) NOT NULL CONSTRAINT DF_pl_acc_CreditLimit DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_pl_acc_ShipMethodID DEFAULT 0,
    SupplierVatNo varchar(50) NOT NULL CONSTRAINT DF_pl_acc_SupplierVatNo DEFAULT '',
    TaxCodeID int NOT NULL CONSTRAINT DF_pl_acc_TaxCodeID DEFAULT 0,
    Prefix int NOT NULL CONSTRAINT DF_pl_acc_Prefix DEFAULT 2,
    Bal decimal(19,4) NOT NULL CONSTRAINT DF_pl_acc_Bal DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_pl_acc_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_pl_acc_LastUpdated DEFAULT getdate()
)
GO

-- Contract status (StatusID of cu_con and su_con) is 22 Active or 23 InActive (pro_st).
-- Customer contracts (sales prices agreed per item).
CREATE TABLE cu_con (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cu_con PRIMARY KEY,
    AccountID int NOT NULL,
    ContractNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    MinQty int NOT NULL CONSTRAINT DF_cu_con_MinQty DEFAULT 1,
    EffectiveFrom datetime NOT NULL CONSTRAINT DF_cu_con_EffectiveFrom DEFAULT getdate(),
    EffectiveTill varchar(50) NOT NULL CONSTRAINT DF_cu_con_EffectiveTill DEFAULT '',
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_cu_con_UnitPrice DEFAULT 0,
    Notes varchar(250) NOT NULL CONSTRAINT DF_cu_con_Notes DEFAULT '',
    StatusID int NOT NULL CONSTRAINT DF_cu_con_StatusID DEFAULT 22,
    LeadTime int NOT NULL CONSTRAINT DF_cu_con_LeadTime DEFAULT 0,
    DefaultContract int NOT NULL CONSTRAINT DF_cu_con_DefaultContract DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_cu_con_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_cu_con_LastUpdated DEFAULT getdate()
)
GO

-- Supplier contracts (purchase terms per item). DefaultContract 1 marks the primary supplier.
CREATE TABLE su_con (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_su_con PRIMARY KEY,
    AccountID int NOT NULL,
    ContractNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    MinQty int NOT NULL CONSTRAINT DF_su_con_MinQty DEFAULT 1,
    EffectiveFrom datetime NOT NULL CONSTRAINT DF_su_con_EffectiveFrom DEFAULT getdate(),
    EffectiveTill varchar(50) NOT NULL CONSTRAINT DF_su_con_EffectiveTill DEFAULT '',
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_su_con_UnitPrice DEFAULT 0,
    Notes varchar(250) NOT NULL CONSTRAINT DF_su_con_Notes DEFAULT '',
    StatusID int NOT NULL CONSTRAINT DF_su_con_StatusID DEFAULT 22,
    LeadTime int NOT NULL CONSTRAINT DF_su_con_LeadTime DEFAULT 0,
    DefaultContract int NOT NULL CONSTRAINT DF_su_con_DefaultContract DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_su_con_ShipMethodID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_su_con_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_su_con_LastUpdated DEFAULT getdate()
)
GO

-- Addresses of customers (SourceID 3) and suppliers (SourceID 2). AddLine3 is the state and
-- AddLine4 the country.
CREATE TABLE add_ty (
    AddressTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_add_ty PRIMARY KEY,
    AddressType varchar(50) NOT NULL
)
GO

-- The pages look these address types up by name (DataView.Find on AddressType).
INSERT add_ty(AddressType) VALUES ('Accounts')
INSERT add_ty(AddressType) VALUES ('Purchasing')
INSERT add_ty(AddressType) VALUES ('Receiving')
INSERT add_ty(AddressType) VALUES ('Sales')
INSERT add_ty(AddressType) VALUES ('Shipping')
GO

CREATE TABLE add_adr (
    AddressID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_add_adr PRIMARY KEY,
    SourceID int NOT NULL,
    AccountID int NOT NULL,
    AddressTypeID int NOT NULL,
    AddLine1 varchar(50) NOT NULL CONSTRAINT DF_add_adr_AddLine1 DEFAULT '',
    AddLine2 varchar(50) NOT NULL CONSTRAINT DF_add_adr_AddLine2 DEFAULT '',
    AddLine3 varchar(50) NOT NULL CONSTRAINT DF_add_adr_AddLine3 DEFAULT '',
    AddLine4 varchar(50) NOT NULL CONSTRAINT DF_add_adr_AddLine4 DEFAULT '',
    AddPostCode varchar(50) NOT NULL CONSTRAINT DF_add_adr_AddPostCode DEFAULT '',
    TelNo varchar(50) NOT NULL CONSTRAINT DF_add_adr_TelNo DEFAULT '',
    eMail varchar(50) NOT NULL CONSTRAINT DF_add_adr_eMail DEFAULT '',
    FaxNo varchar(50) NOT NULL CONSTRAINT DF_add_adr_FaxNo DEFAULT '',
    Contact varchar(50) NOT NULL CONSTRAINT DF_add_adr_Contact DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_add_adr_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_add_adr_LastUpdated DEFAULT getdate()
)
GO

CREATE INDEX IX_add_adr_Account ON add_adr(SourceID, AccountID)
GO

-- Plants: warehouses, consignment stores and process areas (plant_type). Stock locations
-- (inv_sf.StoreID) belong to a plant.
CREATE TABLE plant_type (
    PlantTypeID int NOT NULL CONSTRAINT PK_plant_type PRIMARY KEY,
    PlantType varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_plant_type_DateRaised DEFAULT getdate()
)
GO

INSERT plant_type(PlantTypeID, PlantType) VALUES (1, 'Warehouse')
INSERT plant_type(PlantTypeID, PlantType) VALUES (2, 'Consignment')
INSERT plant_type(PlantTypeID, PlantType) VALUES (3, 'Process')
GO

CREATE TABLE plant_description (
    PlantID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_plant_description PRIMARY KEY,
    PlantName varchar(50) NOT NULL,
    PlantTypeID int NOT NULL,
    ParentPlantID int NOT NULL CONSTRAINT DF_plant_description_ParentPlantID DEFAULT 0,
    ParentPlantName varchar(50) NOT NULL CONSTRAINT DF_plant_description_ParentPlantName DEFAULT '',
    PlantNotes varchar(1000) NOT NULL CONSTRAINT DF_plant_description_PlantNotes DEFAULT '',
    PlantLabourRate decimal(19,4) NOT NULL CONSTRAINT DF_plant_description_PlantLabourRate DEFAULT 0,
    PlantLabourRateLastUpdated datetime NOT NULL CONSTRAINT DF_plant_description_PlantLabourRateLastUpdated DEFAULT getdate(),
    PlantExpensesRate decimal(19,4) NOT NULL CONSTRAINT DF_plant_description_PlantExpensesRate DEFAULT 0,
    PlantExpensesRateLastUpdated datetime NOT NULL CONSTRAINT DF_plant_description_PlantExpensesRateLastUpdated DEFAULT getdate(),
    ConsignmentStore int NOT NULL CONSTRAINT DF_plant_description_ConsignmentStore DEFAULT 0,
    ConsignmentCustomer int NOT NULL CONSTRAINT DF_plant_description_ConsignmentCustomer DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_plant_description_DateRaised DEFAULT getdate()
)
GO

-- Plant equipment. EquipTypeID is a work station type (oblelio_ws_type); the page reads the row
-- whole (Select *), so Supplier, SupplierID and AddDetails keep these names.
CREATE TABLE plant_equip_ref (
    EquipID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_plant_equip_ref PRIMARY KEY,
    TagNo varchar(50) NOT NULL,
    TagName varchar(50) NOT NULL CONSTRAINT DF_plant_equip_ref_TagName DEFAULT '',
    EquipTypeID int NOT NULL CONSTRAINT DF_plant_equip_ref_EquipTypeID DEFAULT 0,
    InputRange varchar(50) NOT NULL CONSTRAINT DF_plant_equip_ref_InputRange DEFAULT '',
    OutputRange varchar(50) NOT NULL CONSTRAINT DF_plant_equip_ref_OutputRange DEFAULT '',
    Manufacturer varchar(50) NOT NULL CONSTRAINT DF_plant_equip_ref_Manufacturer DEFAULT '',
    Supplier varchar(50) NOT NULL CONSTRAINT DF_plant_equip_ref_Supplier DEFAULT '',
    SupplierID int NOT NULL CONSTRAINT DF_plant_equip_ref_SupplierID DEFAULT 0,
    DateInstalled datetime NOT NULL CONSTRAINT DF_plant_equip_ref_DateInstalled DEFAULT getdate(),
    ElapsedHrs int NOT NULL CONSTRAINT DF_plant_equip_ref_ElapsedHrs DEFAULT 0,
    AddDetails varchar(1000) NOT NULL CONSTRAINT DF_plant_equip_ref_AddDetails DEFAULT '',
    InstallCost decimal(19,4) NOT NULL CONSTRAINT DF_plant_equip_ref_InstallCost DEFAULT 0,
    EquipImage varbinary(max) NULL,
    ImageID varchar(50) NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_plant_equip_ref_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_plant_equip_ref_LastUpdated DEFAULT getdate()
)
GO

-- ===========================================================================================
-- inventory
-- ===========================================================================================

-- Item lookups. Types, materials, job cost types (inv_dc_type) and reject types (inv_rj_ty) are
-- kept from the attributes page (admin_attribute_*); the others have no page, so their rows are
-- here.
CREATE TABLE inv_ty (
    ItemTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_ty PRIMARY KEY,
    ItemType varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_ty_DateRaised DEFAULT getdate()
)
GO

CREATE TABLE inv_class (
    ItemClassID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_class PRIMARY KEY,
    ItemClass varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_class_DateRaised DEFAULT getdate()
)
GO

INSERT inv_class(ItemClass) VALUES ('Standard')
GO

CREATE TABLE inv_mat (
    ItemMaterialID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_mat PRIMARY KEY,
    ItemMaterial varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_mat_DateRaised DEFAULT getdate()
)
GO

-- Build or buy: items made in house (0) or bought in (1).
CREATE TABLE inv_bb (
    BuildBuyID int NOT NULL CONSTRAINT PK_inv_bb PRIMARY KEY,
    BuildBuy varchar(50) NOT NULL
)
GO

INSERT inv_bb(BuildBuyID, BuildBuy) VALUES (0, 'Build')
INSERT inv_bb(BuildBuyID, BuildBuy) VALUES (1, 'Buy')
GO

-- Bill of materials levels: 0 an assembly, 1 an item.
CREATE TABLE bm_ty (
    LevelsID int NOT NULL CONSTRAINT PK_bm_ty PRIMARY KEY,
    Levels varchar(50) NOT NULL
)
GO

INSERT bm_ty(LevelsID, Levels) VALUES (0, 'Assembly')
INSERT bm_ty(LevelsID, Levels) VALUES (1, 'Item')
GO

-- Location types: 1 inventory, 2 quality assurance (buffer), 3 vendor managed (InvBaseDB.Count).
CREATE TABLE inv_loc_ty (
    LocationTypeID int NOT NULL CONSTRAINT PK_inv_loc_ty PRIMARY KEY,
    LocationType varchar(50) NOT NULL,
    LocationCode varchar(10) NOT NULL,
    DateCreated datetime NOT NULL CONSTRAINT DF_inv_loc_ty_DateCreated DEFAULT getdate()
)
GO

INSERT inv_loc_ty(LocationTypeID, LocationType, LocationCode) VALUES (1, 'Inventory', 'INV')
INSERT inv_loc_ty(LocationTypeID, LocationType, LocationCode) VALUES (2, 'Quality Assurance', 'QA')
INSERT inv_loc_ty(LocationTypeID, LocationType, LocationCode) VALUES (3, 'Vendor Managed', 'VMI')
GO

-- Sales price types (inv_sp.PriceTypeID).
CREATE TABLE inv_sp_ty (
    PriceTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sp_ty PRIMARY KEY,
    PriceType varchar(50) NOT NULL
)
GO

INSERT inv_sp_ty(PriceType) VALUES ('Standard')
GO

-- Stock transaction types of the movement log. The pages pick these by name; 1 is also the
-- opening credit of a new location (StorDB.insertLocation), and 4, 5, 7 and 8 are the IDs that
-- receiving, branch transfers, credit / debit notes and consignment issues post.
CREATE TABLE inv_trn_ty (
    TransactionTypeID int NOT NULL CONSTRAINT PK_inv_trn_ty PRIMARY KEY,
    TransactionType varchar(50) NOT NULL
)
GO

INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (1, 'Stock Adjustment')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (2, 'Transfer')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (3, 'Consignment Transfer')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (4, 'Goods Received')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (5, 'Branch Transfer')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (6, 'Ship')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (7, 'Credit / Debit Note')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (8, 'Consignment Issue')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (9, 'Production Issue')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (10, 'Production Complete')
GO

-- Job cost types (fixed build costs, inv_bf.CodeID) and discrepancy / reject types.
CREATE TABLE inv_dc_type (
    TypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_dc_type PRIMARY KEY,
    TypeDC varchar(50) NOT NULL,
    Code varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_dc_type_DateRaised DEFAULT getdate()
)
GO

CREATE TABLE inv_rj_ty (
    TypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_rj_ty PRIMARY KEY,
    TypeRJ varchar(50) NOT NULL,
    Code varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_rj_ty_DateRaised DEFAULT getdate()
)
GO

-- Items. Unit is the base unit quantity, AvgVal the average unit value the valuation reports use,
-- DefaultLeadTime the build lead time in days.
CREATE TABLE inv_in (
    ItemNumber varchar(50) NOT NULL CONSTRAINT PK_inv_in PRIMARY KEY,
    ItemDesc varchar(50) NOT NULL CONSTRAINT DF_inv_in_ItemDesc DEFAULT '',
    SupplierDesc varchar(50) NOT NULL CONSTRAINT DF_inv_in_SupplierDesc DEFAULT '',
    ItemTypeID int NOT NULL CONSTRAINT DF_inv_in_ItemTypeID DEFAULT 0,
    ItemClassID int NOT NULL CONSTRAINT DF_inv_in_ItemClassID DEFAULT 0,
    ItemMaterialID int NOT NULL CONSTRAINT DF_inv_in_ItemMaterialID DEFAULT 0,
    LevelsID int NOT NULL CONSTRAINT DF_inv_in_LevelsID DEFAULT 1,
    BuildBuy int NOT NULL CONSTRAINT DF_inv_in_BuildBuy DEFAULT 1,
    ProcessID varchar(50) NOT NULL CONSTRAINT DF_inv_in_ProcessID DEFAULT '',
    NonStock int NOT NULL CONSTRAINT DF_inv_in_NonStock DEFAULT 0,
    Unit int NOT NULL CONSTRAINT DF_inv_in_Unit DEFAULT 1,
    UnitDesc varchar(50) NOT NULL CONSTRAINT DF_inv_in_UnitDesc DEFAULT 'each',
    Weight decimal(19,4) NOT NULL CONSTRAINT DF_inv_in_Weight DEFAULT 0,
    AvgVal decimal(19,4) NOT NULL CONSTRAINT DF_inv_in_AvgVal DEFAULT 0,
    ReOrderLevel int NOT NULL CONSTRAINT DF_inv_in_ReOrderLevel DEFAULT 0,
    ReOrderQty int NOT NULL CONSTRAINT DF_inv_in_ReOrderQty DEFAULT 0,
    LotSizeLower int NOT NULL CONSTRAINT DF_inv_in_LotSizeLower DEFAULT 1,
    Discontinued bit NOT NULL CONSTRAINT DF_inv_in_Discontinued DEFAULT 0,
    ItemTaxCodeID int NOT NULL CONSTRAINT DF_inv_in_ItemTaxCodeID DEFAULT 0,
    DefaultLeadTime int NOT NULL CONSTRAINT DF_inv_in_DefaultLeadTime DEFAULT 0,
    BuildDetails varchar(1500) NOT NULL CONSTRAINT DF_inv_in_BuildDetails DEFAULT '',
    BuildDetailsLastUpdated datetime NOT NULL CONSTRAINT DF_inv_in_BuildDetailsLastUpdated DEFAULT getdate(),
    ReSetCostsOnOrderComp int NOT NULL CONSTRAINT DF_inv_in_ReSetCostsOnOrderComp DEFAULT 0,
    DateCreated datetime NOT NULL CONSTRAINT DF_inv_in_DateCreated DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_inv_in_LastUpdated DEFAULT getdate()
)
GO

-- Stock held per item and location. StoreID is the plant (plant_description.PlantID) the location
-- is in; Location names are unique across plants; LocStock is the quantity there.
CREATE TABLE inv_sf (
    StockID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sf PRIMARY KEY,
    ItemNumber varchar(50) NOT NULL,
    StoreID int NOT NULL CONSTRAINT DF_inv_sf_StoreID DEFAULT 0,
    Location varchar(50) NOT NULL,
    LocationTypeID int NOT NULL CONSTRAINT DF_inv_sf_LocationTypeID DEFAULT 1,
    invBuffer int NOT NULL CONSTRAINT DF_inv_sf_invBuffer DEFAULT 0,
    LocStock int NOT NULL CONSTRAINT DF_inv_sf_LocStock DEFAULT 0,
    LotReference varchar(100) NOT NULL CONSTRAINT DF_inv_sf_LotReference DEFAULT '',
    ReOrderLevel int NOT NULL CONSTRAINT DF_inv_sf_ReOrderLevel DEFAULT 0,
    ReOrderQty int NOT NULL CONSTRAINT DF_inv_sf_ReOrderQty DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_sf_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_inv_sf_LastUpdated DEFAULT getdate(),
    CONSTRAINT UQ_inv_sf_ItemLocation UNIQUE (ItemNumber, Location)
)
GO

-- Stock allocated (reserved) to a job or order from a location, until it is issued or released.
CREATE TABLE inv_sa (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sa PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    ParentItem varchar(50) NOT NULL CONSTRAINT DF_inv_sa_ParentItem DEFAULT '',
    StoreID int NOT NULL CONSTRAINT DF_inv_sa_StoreID DEFAULT 0,
    StoreLocation varchar(50) NOT NULL,
    LocationTypeID int NOT NULL CONSTRAINT DF_inv_sa_LocationTypeID DEFAULT 1,
    Qtya int NOT NULL,
    UserID int NOT NULL CONSTRAINT DF_inv_sa_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_sa_DateRaised DEFAULT getdate()
)
GO

-- The stock transaction log: one row per credit or debit of a location (LogType 'Credit' or
-- 'Debit'). The movement, valuation, stock-take and debit/credit reports read it.
CREATE TABLE inv_sa_sf_mov (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sa_sf_mov PRIMARY KEY,
    ItemNumber varchar(50) NOT NULL,
    LogType varchar(10) NOT NULL,
    Qty int NOT NULL,
    StoreID int NOT NULL CONSTRAINT DF_inv_sa_sf_mov_StoreID DEFAULT 0,
    StoreLocation varchar(50) NOT NULL CONSTRAINT DF_inv_sa_sf_mov_StoreLocation DEFAULT '',
    LocationTypeID int NOT NULL CONSTRAINT DF_inv_sa_sf_mov_LocationTypeID DEFAULT 1,
    TransactionTypeID int NOT NULL CONSTRAINT DF_inv_sa_sf_mov_TransactionTypeID DEFAULT 0,
    Reference varchar(100) NOT NULL CONSTRAINT DF_inv_sa_sf_mov_Reference DEFAULT '',
    JobNo varchar(50) NOT NULL CONSTRAINT DF_inv_sa_sf_mov_JobNo DEFAULT '',
    UnitValue decimal(19,4) NULL,
    UserID int NOT NULL CONSTRAINT DF_inv_sa_sf_mov_UserID DEFAULT 0,
    DateLogged datetime NOT NULL CONSTRAINT DF_inv_sa_sf_mov_DateLogged DEFAULT getdate()
)
GO

CREATE INDEX IX_inv_sa_sf_mov_Item ON inv_sa_sf_mov(ItemNumber, DateLogged)
GO

-- Stock moved to or from a branch (br_dt): the branch transfer log.
CREATE TABLE inv_sf_br_mov (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sf_br_mov PRIMARY KEY,
    BranchID int NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    PlantID int NOT NULL CONSTRAINT DF_inv_sf_br_mov_PlantID DEFAULT 0,
    Location varchar(50) NOT NULL CONSTRAINT DF_inv_sf_br_mov_Location DEFAULT '',
    Qty int NOT NULL,
    UnitValue decimal(19,4) NOT NULL CONSTRAINT DF_inv_sf_br_mov_UnitValue DEFAULT 0,
    Reference varchar(100) NOT NULL CONSTRAINT DF_inv_sf_br_mov_Reference DEFAULT '',
    Posted int NOT NULL CONSTRAINT DF_inv_sf_br_mov_Posted DEFAULT 0,
    UserID int NOT NULL CONSTRAINT DF_inv_sf_br_mov_UserID DEFAULT 0,
    DateLogged datetime NOT NULL CONSTRAINT DF_inv_sf_br_mov_DateLogged DEFAULT getdate()
)
GO

-- Bills of materials: one row per parent item (ItemNumber) and child item with the quantity.
CREATE TABLE bm_prs (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_bm_prs PRIMARY KEY,
    ItemNumber varchar(50) NOT NULL,
    ChildItem varchar(50) NOT NULL,
    Qty int NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_bm_prs_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_bm_prs_LastUpdated DEFAULT getdate()
)
GO

CREATE INDEX IX_bm_prs_Parent ON bm_prs(ItemNumber, ChildItem)
GO
CREATE INDEX IX_bm_prs_Child ON bm_prs(ChildItem)
GO

-- Similar items (SL 'SIM') and linked items (SL 'LINK') of an item.
CREATE TABLE inv_sim (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sim PRIMARY KEY,
    ItemNumber varchar(50) NOT NULL,
    Similar varchar(50) NOT NULL,
    SL varchar(10) NOT NULL CONSTRAINT DF_inv_sim_SL DEFAULT 'SIM',
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_sim_DateRaised DEFAULT getdate()
)
GO

-- Sales price breaks: the unit price of a price type from QtyBreak units on.
CREATE TABLE inv_sp (
    PriceBreakID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_sp PRIMARY KEY,
    ItemNumber varchar(50) NOT NULL,
    PriceTypeID int NOT NULL,
    QtyBreak int NOT NULL CONSTRAINT DF_inv_sp_QtyBreak DEFAULT 1,
    UnitPrice decimal(19,4) NOT NULL,
    LeadTime int NOT NULL CONSTRAINT DF_inv_sp_LeadTime DEFAULT 0,
    LastUpdated datetime NOT NULL CONSTRAINT DF_inv_sp_LastUpdated DEFAULT getdate()
)
GO

-- Catalog image and texts of an item.
CREATE TABLE inv_image (
    ItemNumber varchar(50) NOT NULL CONSTRAINT PK_inv_image PRIMARY KEY,
    ImageID varchar(50) NOT NULL CONSTRAINT DF_inv_image_ImageID DEFAULT '',
    DisplayTitle varchar(75) NOT NULL CONSTRAINT DF_inv_image_DisplayTitle DEFAULT '',
    DescriptionText1 varchar(500) NOT NULL CONSTRAINT DF_inv_image_DescriptionText1 DEFAULT '',
    DescriptionText2 varchar(500) NOT NULL CONSTRAINT DF_inv_image_DescriptionText2 DEFAULT '',
    DisplayInCatalog int NOT NULL CONSTRAINT DF_inv_image_DisplayInCatalog DEFAULT 0,
    LastUpdated datetime NOT NULL CONSTRAINT DF_inv_image_LastUpdated DEFAULT getdate()
)
GO

-- Fixed build costs of an item: Units of job cost type CodeID (inv_dc_type) at UnitValue.
CREATE TABLE inv_bf (
    CostID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_bf PRIMARY KEY,
    ItemNumber varchar(50) NOT NULL,
    CodeID int NOT NULL,
    UnitValue decimal(19,4) NOT NULL CONSTRAINT DF_inv_bf_UnitValue DEFAULT 0,
    Units decimal(19,4) NOT NULL CONSTRAINT DF_inv_bf_Units DEFAULT 0,
    LastUpdated datetime NOT NULL CONSTRAINT DF_inv_bf_LastUpdated DEFAULT getdate()
)
GO

-- ===========================================================================================
-- orders, shipping, purchasing, production
-- ===========================================================================================

-- Statuses of order lines, quotations and contracts (pro_cur.StatusID, oe_lns.WorkOrderStatusID,
-- oe_quo.StatusID, cu_con/su_con.StatusID). The planning and purchasing pages pick 1 New,
-- 2 Released, 3 Waiting, 6 Ack, 18 OnHold and 29 Subcon (getStatusID); quotations are 1 New,
-- 3 Waiting, 16 Template, 25 Converted, 18 OnHold; stock orders are saved as 12 Loaded; a line
-- reserved against a stock order is 27; consignment issues are written shipped (5); prepaid
-- payments are 20; the contract dialogs store 22 Active and 23 InActive.
CREATE TABLE pro_st (
    StatusID int NOT NULL CONSTRAINT PK_pro_st PRIMARY KEY,
    Status varchar(50) NOT NULL
)
GO

INSERT pro_st(StatusID, Status) VALUES (1, 'New')
INSERT pro_st(StatusID, Status) VALUES (2, 'Released')
INSERT pro_st(StatusID, Status) VALUES (3, 'Waiting')
INSERT pro_st(StatusID, Status) VALUES (4, 'Process Started')
INSERT pro_st(StatusID, Status) VALUES (5, 'Shipped')
INSERT pro_st(StatusID, Status) VALUES (6, 'Ack')
INSERT pro_st(StatusID, Status) VALUES (12, 'Loaded')
INSERT pro_st(StatusID, Status) VALUES (16, 'Template')
INSERT pro_st(StatusID, Status) VALUES (18, 'OnHold')
INSERT pro_st(StatusID, Status) VALUES (20, 'Paid')
INSERT pro_st(StatusID, Status) VALUES (22, 'Active')
INSERT pro_st(StatusID, Status) VALUES (23, 'InActive')
INSERT pro_st(StatusID, Status) VALUES (25, 'Converted')
INSERT pro_st(StatusID, Status) VALUES (27, 'Reserved')
INSERT pro_st(StatusID, Status) VALUES (29, 'Subcon')
GO

-- Sales order line types (oe_lns.ItemOrderTypeID); the order entry page offers them by name.
CREATE TABLE oe_ty (
    OrderTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oe_ty PRIMARY KEY,
    OrderType varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_oe_ty_DateRaised DEFAULT getdate()
)
GO

INSERT oe_ty(OrderType) VALUES ('Standard')
INSERT oe_ty(OrderType) VALUES ('SalesOrder')
INSERT oe_ty(OrderType) VALUES ('Contract')
INSERT oe_ty(OrderType) VALUES ('Service')
GO

-- Current works and purchase order lines (the back order book). ItemOrderSourceID 1 is a stock
-- order, 2 a sales order; BuildBuy as inv_in; Source the supplier AccountID of a purchase ('0'
-- while none is chosen); QtyReceived what has been received or completed so far; StockOrderX 1
-- once the line is reserved against a stock order. SaleItem 1 marks a sales order line's own job
-- (JobNo is then its oe_lns.WorkOrderID); WorkOrderID and ParentItem tie a sub-assembly job to
-- the order and assembly it was raised for. AckDate is text: a date, 'Wait Supplier' or
-- 'Reserved: <stock order>'.
CREATE TABLE pro_cur (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_pro_cur PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    OrderQty int NOT NULL,
    QtyReceived int NOT NULL CONSTRAINT DF_pro_cur_QtyReceived DEFAULT 0,
    ItemOrderSourceID int NOT NULL CONSTRAINT DF_pro_cur_ItemOrderSourceID DEFAULT 1,
    BuildBuy int NOT NULL CONSTRAINT DF_pro_cur_BuildBuy DEFAULT 1,
    Source varchar(50) NOT NULL CONSTRAINT DF_pro_cur_Source DEFAULT '0',
    StatusID int NOT NULL CONSTRAINT DF_pro_cur_StatusID DEFAULT 0,
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_pro_cur_UnitPrice DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_pro_cur_ShipMethodID DEFAULT 0,
    PurchaseContractNo varchar(50) NOT NULL CONSTRAINT DF_pro_cur_PurchaseContractNo DEFAULT '',
    PurchaseReference varchar(50) NOT NULL CONSTRAINT DF_pro_cur_PurchaseReference DEFAULT '',
    SaleItem int NOT NULL CONSTRAINT DF_pro_cur_SaleItem DEFAULT 0,
    StockOrderX int NOT NULL CONSTRAINT DF_pro_cur_StockOrderX DEFAULT 0,
    OrderLoaded int NOT NULL CONSTRAINT DF_pro_cur_OrderLoaded DEFAULT 0,
    WorkOrderID varchar(50) NOT NULL CONSTRAINT DF_pro_cur_WorkOrderID DEFAULT '',
    ParentItem varchar(50) NOT NULL CONSTRAINT DF_pro_cur_ParentItem DEFAULT '',
    UserID int NOT NULL CONSTRAINT DF_pro_cur_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_pro_cur_DateRaised DEFAULT getdate(),
    DateReq datetime NULL,
    AckDate varchar(50) NULL
)
GO

CREATE INDEX IX_pro_cur_JobNo ON pro_cur(JobNo)
GO

-- Completed works and purchase order lines: one row per completion or goods receipt (so a
-- line received in parts has several). BuildBuyStock as inv_in.BuildBuy; OrderQty the quantity
-- ordered, OrderQtyReceived the quantity made or received this time; UnitPrice the purchase price
-- in the supplier's currency (received lines) or the unit cost (made lines). Received lines keep
-- the supplier's advice note and, once the purchase invoice is entered, its number
-- (PurchaseInvoiceNo, '' until then).
CREATE TABLE ar_lns (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_ar_lns PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    OrderQty int NOT NULL CONSTRAINT DF_ar_lns_OrderQty DEFAULT 0,
    OrderQtyReceived int NOT NULL CONSTRAINT DF_ar_lns_OrderQtyReceived DEFAULT 0,
    BuildBuyStock int NOT NULL CONSTRAINT DF_ar_lns_BuildBuyStock DEFAULT 0,
    StockOrderX int NOT NULL CONSTRAINT DF_ar_lns_StockOrderX DEFAULT 0,
    ItemOrderSourceID int NOT NULL CONSTRAINT DF_ar_lns_ItemOrderSourceID DEFAULT 1,
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_ar_lns_UnitPrice DEFAULT 0,
    Source varchar(50) NOT NULL CONSTRAINT DF_ar_lns_Source DEFAULT '0',
    WorkOrderID varchar(50) NOT NULL CONSTRAINT DF_ar_lns_WorkOrderID DEFAULT '',
    PurchaseReference varchar(50) NOT NULL CONSTRAINT DF_ar_lns_PurchaseReference DEFAULT '',
    PurchaseContractNo varchar(50) NOT NULL CONSTRAINT DF_ar_lns_PurchaseContractNo DEFAULT '',
    ShipMethodID int NOT NULL CONSTRAINT DF_ar_lns_ShipMethodID DEFAULT 0,
    AdviceNoteNo varchar(50) NOT NULL CONSTRAINT DF_ar_lns_AdviceNoteNo DEFAULT '',
    DropShipRef varchar(50) NOT NULL CONSTRAINT DF_ar_lns_DropShipRef DEFAULT '',
    PurchaseInvoiceNo varchar(50) NOT NULL CONSTRAINT DF_ar_lns_PurchaseInvoiceNo DEFAULT '',
    StoreID int NOT NULL CONSTRAINT DF_ar_lns_StoreID DEFAULT 0,
    StoreLocation varchar(50) NOT NULL CONSTRAINT DF_ar_lns_StoreLocation DEFAULT '',
    LotReference varchar(50) NOT NULL CONSTRAINT DF_ar_lns_LotReference DEFAULT '',
    UserID int NOT NULL CONSTRAINT DF_ar_lns_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_ar_lns_DateRaised DEFAULT getdate(),
    DateReq datetime NULL,
    DateCompleted datetime NULL
)
GO

CREATE INDEX IX_ar_lns_Source ON ar_lns(Source, AdviceNoteNo)
GO

-- Rejects logged when a works order is completed (inv_rj_log_insert); TypeID is an inv_rj_ty.
CREATE TABLE inv_rj_log (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_inv_rj_log PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    TypeID int NOT NULL,
    Qty int NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_inv_rj_log_DateRaised DEFAULT getdate()
)
GO

-- Job costs booked to a completed works order: Qty made times Units of job cost type CodeID
-- (inv_dc_type) at UnitCost, taken from the item's fixed build costs (inv_bf).
CREATE TABLE ar_lns_dc (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_ar_lns_dc PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    CodeID int NOT NULL,
    Qty int NOT NULL,
    Unit decimal(19,4) NOT NULL CONSTRAINT DF_ar_lns_dc_Unit DEFAULT 0,
    UnitCost decimal(19,4) NOT NULL CONSTRAINT DF_ar_lns_dc_UnitCost DEFAULT 0,
    PlantID int NOT NULL CONSTRAINT DF_ar_lns_dc_PlantID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_ar_lns_dc_DateRaised DEFAULT getdate()
)
GO

-- Sales order lines: open (oe_lns) and shipped or closed (ar_oe_lns, same columns). UnitPrice is
-- in the company's currency (the customer's price divided by ConversionRate); CostBuild or
-- CostBuy the item's average value when the line was taken. Shipped lines carry InvoiceNo
-- 'Not_Invoiced' until the sales invoice is saved; ShipmentCharges (in the customer's currency)
-- sit on the first line of each shipment. WorkOrderAckDate is text like pro_cur.AckDate.
CREATE TABLE oe_lns (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oe_lns PRIMARY KEY,
    WorkOrderID varchar(50) NOT NULL,
    SalesOrderRef varchar(50) NOT NULL CONSTRAINT DF_oe_lns_SalesOrderRef DEFAULT '',
    AccountID int NOT NULL,
    AddressID int NOT NULL CONSTRAINT DF_oe_lns_AddressID DEFAULT 0,
    CustOrderRef varchar(50) NOT NULL CONSTRAINT DF_oe_lns_CustOrderRef DEFAULT '',
    ContractNo varchar(50) NOT NULL CONSTRAINT DF_oe_lns_ContractNo DEFAULT '',
    ItemNumber varchar(50) NOT NULL,
    ItemTypeID int NOT NULL CONSTRAINT DF_oe_lns_ItemTypeID DEFAULT 0,
    ItemOrderTypeID int NOT NULL CONSTRAINT DF_oe_lns_ItemOrderTypeID DEFAULT 0,
    OrderQty int NOT NULL,
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_oe_lns_UnitPrice DEFAULT 0,
    ItemDiscount decimal(19,4) NOT NULL CONSTRAINT DF_oe_lns_ItemDiscount DEFAULT 0,
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_oe_lns_ConversionRate DEFAULT 1,
    CostBuild decimal(19,4) NOT NULL CONSTRAINT DF_oe_lns_CostBuild DEFAULT 0,
    CostBuy decimal(19,4) NOT NULL CONSTRAINT DF_oe_lns_CostBuy DEFAULT 0,
    PP int NOT NULL CONSTRAINT DF_oe_lns_PP DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_oe_lns_ShipMethodID DEFAULT 0,
    ShipmentCharges decimal(19,4) NOT NULL CONSTRAINT DF_oe_lns_ShipmentCharges DEFAULT 0,
    ShippingRefNo varchar(50) NOT NULL CONSTRAINT DF_oe_lns_ShippingRefNo DEFAULT '',
    StockLocationReference varchar(50) NOT NULL CONSTRAINT DF_oe_lns_StockLocationReference DEFAULT '',
    InvoiceNo varchar(50) NOT NULL CONSTRAINT DF_oe_lns_InvoiceNo DEFAULT '',
    Notes varchar(250) NOT NULL CONSTRAINT DF_oe_lns_Notes DEFAULT '',
    WorkOrderStatusID int NOT NULL CONSTRAINT DF_oe_lns_WorkOrderStatusID DEFAULT 0,
    UserID int NOT NULL CONSTRAINT DF_oe_lns_UserID DEFAULT 0,
    WorkOrderRaised datetime NOT NULL CONSTRAINT DF_oe_lns_WorkOrderRaised DEFAULT getdate(),
    WorkOrderAckDate varchar(50) NULL,
    DateReq datetime NULL,
    DateShipped datetime NULL
)
GO

CREATE INDEX IX_oe_lns_WorkOrderID ON oe_lns(WorkOrderID)
GO

CREATE TABLE ar_oe_lns (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_ar_oe_lns PRIMARY KEY,
    WorkOrderID varchar(50) NOT NULL,
    SalesOrderRef varchar(50) NOT NULL CONSTRAINT DF_ar_oe_lns_SalesOrderRef DEFAULT '',
    AccountID int NOT NULL,
    AddressID int NOT NULL CONSTRAINT DF_ar_oe_lns_AddressID DEFAULT 0,
    CustOrderRef varchar(50) NOT NULL CONSTRAINT DF_ar_oe_lns_CustOrderRef DEFAULT '',
    ContractNo varchar(50) NOT NULL CONSTRAINT DF_ar_oe_lns_ContractNo DEFAULT '',
    ItemNumber varchar(50) NOT NULL,
    ItemTypeID int NOT NULL CONSTRAINT DF_ar_oe_lns_ItemTypeID DEFAULT 0,
    ItemOrderTypeID int NOT NULL CONSTRAINT DF_ar_oe_lns_ItemOrderTypeID DEFAULT 0,
    OrderQty int NOT NULL,
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_ar_oe_lns_UnitPrice DEFAULT 0,
    ItemDiscount decimal(19,4) NOT NULL CONSTRAINT DF_ar_oe_lns_ItemDiscount DEFAULT 0,
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_ar_oe_lns_ConversionRate DEFAULT 1,
    CostBuild decimal(19,4) NOT NULL CONSTRAINT DF_ar_oe_lns_CostBuild DEFAULT 0,
    CostBuy decimal(19,4) NOT NULL CONSTRAINT DF_ar_oe_lns_CostBuy DEFAULT 0,
    PP int NOT NULL CONSTRAINT DF_ar_oe_lns_PP DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_ar_oe_lns_ShipMethodID DEFAULT 0,
    ShipmentCharges decimal(19,4) NOT NULL CONSTRAINT DF_ar_oe_lns_ShipmentCharges DEFAULT 0,
    ShippingRefNo varchar(50) NOT NULL CONSTRAINT DF_ar_oe_lns_ShippingRefNo DEFAULT '',
    StockLocationReference varchar(50) NOT NULL CONSTRAINT DF_ar_oe_lns_StockLocationReference DEFAULT '',
    InvoiceNo varchar(50) NOT NULL CONSTRAINT DF_ar_oe_lns_InvoiceNo DEFAULT '',
    Notes varchar(250) NOT NULL CONSTRAINT DF_ar_oe_lns_Notes DEFAULT '',
    WorkOrderStatusID int NOT NULL CONSTRAINT DF_ar_oe_lns_WorkOrderStatusID DEFAULT 0,
    UserID int NOT NULL CONSTRAINT DF_ar_oe_lns_UserID DEFAULT 0,
    WorkOrderRaised datetime NOT NULL CONSTRAINT DF_ar_oe_lns_WorkOrderRaised DEFAULT getdate(),
    WorkOrderAckDate varchar(50) NULL,
    DateReq datetime NULL,
    DateShipped datetime NULL
)
GO

CREATE INDEX IX_ar_oe_lns_ShippingRefNo ON ar_oe_lns(ShippingRefNo)
GO

-- Quotation numbers: oe_get_quo_ids takes the next one for either kind of quotation.
CREATE TABLE oe_quo_ids (
    QuotationID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oe_quo_ids PRIMARY KEY,
    DateRaised datetime NOT NULL CONSTRAINT DF_oe_quo_ids_DateRaised DEFAULT getdate()
)
GO

-- Quotations to customers (items SourceID 1). TotalValue is in the customer's currency.
CREATE TABLE oe_quo (
    QuotationID int NOT NULL CONSTRAINT PK_oe_quo PRIMARY KEY,
    AccountID int NOT NULL,
    QuotationName varchar(50) NOT NULL CONSTRAINT DF_oe_quo_QuotationName DEFAULT '',
    StatusID int NOT NULL CONSTRAINT DF_oe_quo_StatusID DEFAULT 1,
    TotalValue decimal(19,4) NOT NULL CONSTRAINT DF_oe_quo_TotalValue DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_oe_quo_ShipMethodID DEFAULT 0,
    AddressID int NOT NULL CONSTRAINT DF_oe_quo_AddressID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_oe_quo_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_oe_quo_LastUpdated DEFAULT getdate()
)
GO

-- Quotations to people who are not customers yet (items SourceID 2), in the company's currency.
CREATE TABLE oe_quo_nc (
    QuotationID int NOT NULL CONSTRAINT PK_oe_quo_nc PRIMARY KEY,
    CustomerName varchar(50) NOT NULL,
    Discount decimal(19,4) NOT NULL CONSTRAINT DF_oe_quo_nc_Discount DEFAULT 0,
    TotalValue decimal(19,4) NOT NULL CONSTRAINT DF_oe_quo_nc_TotalValue DEFAULT 0,
    ShipMethodID int NOT NULL CONSTRAINT DF_oe_quo_nc_ShipMethodID DEFAULT 0,
    eMail varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_eMail DEFAULT '',
    TelNo varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_TelNo DEFAULT '',
    Contact varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_Contact DEFAULT '',
    AddLine1 varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_AddLine1 DEFAULT '',
    AddLine2 varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_AddLine2 DEFAULT '',
    AddLine3 varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_AddLine3 DEFAULT '',
    AddPostCode varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_AddPostCode DEFAULT '',
    AddCountry varchar(50) NOT NULL CONSTRAINT DF_oe_quo_nc_AddCountry DEFAULT '',
    StatusID int NOT NULL CONSTRAINT DF_oe_quo_nc_StatusID DEFAULT 1,
    LastContacted datetime NOT NULL CONSTRAINT DF_oe_quo_nc_LastContacted DEFAULT getdate(),
    DateRaised datetime NOT NULL CONSTRAINT DF_oe_quo_nc_DateRaised DEFAULT getdate()
)
GO

-- The items of both kinds of quotation: SourceID 1 a customer's, 2 a non-customer's.
CREATE TABLE oe_quo_lns (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oe_quo_lns PRIMARY KEY,
    QuotationID int NOT NULL,
    SourceID int NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    OrderQty int NOT NULL,
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_oe_quo_lns_UnitPrice DEFAULT 0,
    ItemDiscount decimal(19,4) NOT NULL CONSTRAINT DF_oe_quo_lns_ItemDiscount DEFAULT 0,
    OrderTypeID int NOT NULL CONSTRAINT DF_oe_quo_lns_OrderTypeID DEFAULT 0
)
GO

CREATE INDEX IX_oe_quo_lns_Quotation ON oe_quo_lns(QuotationID, SourceID)
GO

-- Payments taken with a prepaid (point of sale) order, in the customer's currency.
CREATE TABLE oe_pos_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oe_pos_trn PRIMARY KEY,
    SalesRef varchar(50) NOT NULL,
    AccountID int NOT NULL,
    PayMethod varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_PayMethod DEFAULT '',
    CCType varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_CCType DEFAULT '',
    CCNO varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_CCNO DEFAULT '',
    CName varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_CName DEFAULT '',
    ValidFrom varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_ValidFrom DEFAULT '',
    ValidTo varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_ValidTo DEFAULT '',
    AuthNo varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_AuthNo DEFAULT '',
    CHQNo varchar(50) NOT NULL CONSTRAINT DF_oe_pos_trn_CHQNo DEFAULT '',
    TotalValue decimal(19,4) NOT NULL CONSTRAINT DF_oe_pos_trn_TotalValue DEFAULT 0,
    Paid decimal(19,4) NOT NULL CONSTRAINT DF_oe_pos_trn_Paid DEFAULT 0,
    CurrencyID int NOT NULL CONSTRAINT DF_oe_pos_trn_CurrencyID DEFAULT 0,
    StatusID int NOT NULL CONSTRAINT DF_oe_pos_trn_StatusID DEFAULT 20,
    UserID int NOT NULL CONSTRAINT DF_oe_pos_trn_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_oe_pos_trn_DateRaised DEFAULT getdate()
)
GO

-- Work station (equipment) types; plant_equip_ref.EquipTypeID is one of these. Kept from the
-- attributes page (admin_attribute_oblelio_*, list 'oblelio_ws_type').
CREATE TABLE oblelio_ws_type (
    WorkStationTypeID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oblelio_ws_type PRIMARY KEY,
    WorkStationType varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_oblelio_ws_type_DateRaised DEFAULT getdate()
)
GO

-- Work centres (operations) of a plant with their standard costs and scheduling settings;
-- WorkCentresDB's oblelio_* procedures keep them.
CREATE TABLE oblelio_op (
    OpID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oblelio_op PRIMARY KEY,
    OpNo varchar(50) NOT NULL,
    OpName varchar(50) NOT NULL CONSTRAINT DF_oblelio_op_OpName DEFAULT '',
    PlantID int NOT NULL CONSTRAINT DF_oblelio_op_PlantID DEFAULT 0,
    OperationTypeID int NOT NULL CONSTRAINT DF_oblelio_op_OperationTypeID DEFAULT 0,
    OperationDesc varchar(1000) NOT NULL CONSTRAINT DF_oblelio_op_OperationDesc DEFAULT '',
    CycleTimeStd int NOT NULL CONSTRAINT DF_oblelio_op_CycleTimeStd DEFAULT 0,
    OpLabourRate decimal(19,4) NOT NULL CONSTRAINT DF_oblelio_op_OpLabourRate DEFAULT 0,
    OpLabourRateLastUpdated datetime NOT NULL CONSTRAINT DF_oblelio_op_OpLabourRateLastUpdated DEFAULT getdate(),
    OpExpensesRate decimal(19,4) NOT NULL CONSTRAINT DF_oblelio_op_OpExpensesRate DEFAULT 0,
    OpExpensesRateLastUpdated datetime NOT NULL CONSTRAINT DF_oblelio_op_OpExpensesRateLastUpdated DEFAULT getdate(),
    UnitSetUpCostStd decimal(19,4) NOT NULL CONSTRAINT DF_oblelio_op_UnitSetUpCostStd DEFAULT 0,
    ForwardReleasePeriod int NOT NULL CONSTRAINT DF_oblelio_op_ForwardReleasePeriod DEFAULT 0,
    InfiniteCapacity bit NOT NULL CONSTRAINT DF_oblelio_op_InfiniteCapacity DEFAULT 0,
    ContFeedBatchSched int NOT NULL CONSTRAINT DF_oblelio_op_ContFeedBatchSched DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_oblelio_op_DateRaised DEFAULT getdate()
)
GO

-- The work stations (plant_equip_ref.EquipID) assigned to a work centre.
CREATE TABLE oblelio_op_ws (
    OpID int NOT NULL,
    WorkStationID int NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_oblelio_op_ws_DateRaised DEFAULT getdate(),
    CONSTRAINT PK_oblelio_op_ws PRIMARY KEY (OpID, WorkStationID)
)
GO

-- Images and their captions of a work centre, by category.
CREATE TABLE oblelio_op_image (
    OpID int NOT NULL,
    CategoryID int NOT NULL,
    ImageID varchar(50) NOT NULL,
    OpImage varbinary(max) NULL,
    CaptionText varchar(2500) NOT NULL CONSTRAINT DF_oblelio_op_image_CaptionText DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_oblelio_op_image_DateRaised DEFAULT getdate(),
    CONSTRAINT PK_oblelio_op_image PRIMARY KEY (OpID, CategoryID, ImageID)
)
GO

-- Overtime planned on a work centre's shift: minutes on day DayID of year YearID.
CREATE TABLE oblelio_overtime (
    OpID int NOT NULL,
    PlantID int NOT NULL,
    ShiftName varchar(50) NOT NULL,
    YearID int NOT NULL,
    DayID int NOT NULL,
    OverTime int NOT NULL CONSTRAINT DF_oblelio_overtime_OverTime DEFAULT 0,
    OverTimeRatio decimal(19,4) NOT NULL CONSTRAINT DF_oblelio_overtime_OverTimeRatio DEFAULT 1,
    UserID int NOT NULL CONSTRAINT DF_oblelio_overtime_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_oblelio_overtime_DateRaised DEFAULT getdate(),
    CONSTRAINT PK_oblelio_overtime PRIMARY KEY (OpID, PlantID, ShiftName, YearID, DayID)
)
GO

-- Works order operations run on a work centre and work station: when the job arrived, started
-- and finished there, for the utilisation and waiting time reports.
CREATE TABLE oblelio_wip (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oblelio_wip PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    OpID int NOT NULL,
    WorkStationID int NOT NULL CONSTRAINT DF_oblelio_wip_WorkStationID DEFAULT 0,
    Qty int NOT NULL CONSTRAINT DF_oblelio_wip_Qty DEFAULT 0,
    DateArrived datetime NOT NULL CONSTRAINT DF_oblelio_wip_DateArrived DEFAULT getdate(),
    DateStarted datetime NULL,
    DateCompleted datetime NULL
)
GO

-- Contacts with a customer logged from the order entry page (oeDB numbers them max+1).
CREATE TABLE cu_crm (
    TransactionID int NOT NULL CONSTRAINT PK_cu_crm PRIMARY KEY,
    AccountID int NOT NULL,
    Description varchar(250) NOT NULL CONSTRAINT DF_cu_crm_Description DEFAULT '',
    Contact varchar(50) NOT NULL CONSTRAINT DF_cu_crm_Contact DEFAULT '',
    UserID int NOT NULL CONSTRAINT DF_cu_crm_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_cu_crm_DateRaised DEFAULT getdate()
)
GO

-- The production plan (masDB): stock orders planned for items, each to be ready by DateReq.
CREATE TABLE mas_forecast (
    ForeCastID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_mas_forecast PRIMARY KEY,
    StockOrder varchar(50) NOT NULL CONSTRAINT DF_mas_forecast_StockOrder DEFAULT '',
    ItemNumber varchar(50) NOT NULL,
    OrderQty int NOT NULL,
    DateReq datetime NOT NULL,
    UserID int NOT NULL CONSTRAINT DF_mas_forecast_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_mas_forecast_DateRaised DEFAULT getdate(),
    LastUpdated datetime NOT NULL CONSTRAINT DF_mas_forecast_LastUpdated DEFAULT getdate()
)
GO

-- ===========================================================================================
-- accounts and ledgers
-- ===========================================================================================

-- Customer (sl_trn) and supplier (pl_trn) ledger postings, in the account's currency. Balance and
-- BalancePrefix ('Dr' or 'Cr') carry the account's running balance after the posting, as
-- sl_acc/pl_acc Bal and Prefix do.
CREATE TABLE sl_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_sl_trn PRIMARY KEY,
    AccountID int NOT NULL,
    Reference varchar(100) NOT NULL CONSTRAINT DF_sl_trn_Reference DEFAULT '',
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_sl_trn_JournalNo DEFAULT '',
    Amount decimal(19,4) NOT NULL,
    DebitCredit varchar(50) NOT NULL,
    Balance decimal(19,4) NOT NULL CONSTRAINT DF_sl_trn_Balance DEFAULT 0,
    BalancePrefix varchar(50) NOT NULL CONSTRAINT DF_sl_trn_BalancePrefix DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_sl_trn_DateRaised DEFAULT getdate()
)
GO

CREATE INDEX IX_sl_trn_Account ON sl_trn(AccountID, TransactionID)
GO

CREATE TABLE pl_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_pl_trn PRIMARY KEY,
    AccountID int NOT NULL,
    Reference varchar(100) NOT NULL CONSTRAINT DF_pl_trn_Reference DEFAULT '',
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_pl_trn_JournalNo DEFAULT '',
    Amount decimal(19,4) NOT NULL,
    DebitCredit varchar(50) NOT NULL,
    Balance decimal(19,4) NOT NULL CONSTRAINT DF_pl_trn_Balance DEFAULT 0,
    BalancePrefix varchar(50) NOT NULL CONSTRAINT DF_pl_trn_BalancePrefix DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_pl_trn_DateRaised DEFAULT getdate()
)
GO

CREATE INDEX IX_pl_trn_Account ON pl_trn(AccountID, TransactionID)
GO

-- The sales journal: one row per sales invoice. Amounts are in the company's currency (the
-- customer's amounts divided by ConversionRate, the rate the invoice was raised at); Remaining is
-- what is still to be paid; Posted 1 once the invoice is posted to the general ledger.
CREATE TABLE sj_jr_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_sj_jr_trn PRIMARY KEY,
    AccountID int NOT NULL,
    InvoiceNo varchar(50) NOT NULL,
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_sj_jr_trn_JournalNo DEFAULT '',
    Net decimal(19,4) NOT NULL CONSTRAINT DF_sj_jr_trn_Net DEFAULT 0,
    Shipping decimal(19,4) NOT NULL CONSTRAINT DF_sj_jr_trn_Shipping DEFAULT 0,
    TotalTax decimal(19,4) NOT NULL CONSTRAINT DF_sj_jr_trn_TotalTax DEFAULT 0,
    Remaining decimal(19,4) NOT NULL CONSTRAINT DF_sj_jr_trn_Remaining DEFAULT 0,
    CurrencyID int NOT NULL CONSTRAINT DF_sj_jr_trn_CurrencyID DEFAULT 0,
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_sj_jr_trn_ConversionRate DEFAULT 1,
    TaxCodeID int NOT NULL CONSTRAINT DF_sj_jr_trn_TaxCodeID DEFAULT 0,
    Posted bit NOT NULL CONSTRAINT DF_sj_jr_trn_Posted DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_sj_jr_trn_DateRaised DEFAULT getdate()
)
GO

-- The purchase journal: one row per supplier invoice, kept as sj_jr_trn is.
CREATE TABLE pj_jr_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_pj_jr_trn PRIMARY KEY,
    AccountID int NOT NULL,
    InvoiceNo varchar(50) NOT NULL,
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_pj_jr_trn_JournalNo DEFAULT '',
    Net decimal(19,4) NOT NULL CONSTRAINT DF_pj_jr_trn_Net DEFAULT 0,
    Shipping decimal(19,4) NOT NULL CONSTRAINT DF_pj_jr_trn_Shipping DEFAULT 0,
    InputTax decimal(19,4) NOT NULL CONSTRAINT DF_pj_jr_trn_InputTax DEFAULT 0,
    Remaining decimal(19,4) NOT NULL CONSTRAINT DF_pj_jr_trn_Remaining DEFAULT 0,
    CurrencyID int NOT NULL CONSTRAINT DF_pj_jr_trn_CurrencyID DEFAULT 0,
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_pj_jr_trn_ConversionRate DEFAULT 1,
    TaxCodeID int NOT NULL CONSTRAINT DF_pj_jr_trn_TaxCodeID DEFAULT 0,
    Posted bit NOT NULL CONSTRAINT DF_pj_jr_trn_Posted DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_pj_jr_trn_DateRaised DEFAULT getdate()
)
GO

-- The returns journal of both ledgers: DebitCredit 1 a customer return (credit note), 0 a return
-- to a supplier (debit note). Amounts in the company's currency, as in sj_jr_trn.
CREATE TABLE sl_pl_jr_rt (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_sl_pl_jr_rt PRIMARY KEY,
    AccountID int NOT NULL,
    DebitCredit int NOT NULL,
    Reference varchar(100) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Reference DEFAULT '',
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_JournalNo DEFAULT '',
    Net decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Net DEFAULT 0,
    Shipping decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Shipping DEFAULT 0,
    Tax decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Tax DEFAULT 0,
    Notes varchar(250) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Notes DEFAULT '',
    CurrencyID int NOT NULL CONSTRAINT DF_sl_pl_jr_rt_CurrencyID DEFAULT 0,
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_ConversionRate DEFAULT 1,
    TaxCodeID int NOT NULL CONSTRAINT DF_sl_pl_jr_rt_TaxCodeID DEFAULT 0,
    TaxRate decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_TaxRate DEFAULT 0,
    Posted bit NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Posted DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_sl_pl_jr_rt_DateRaised DEFAULT getdate()
)
GO

-- The items of a return (credit or debit note, or goods sent back at receiving):
-- SupplierCustomer is the kind of return the page records (1 booked with a note, 2 sent back
-- from receiving).
CREATE TABLE rj_jr_items (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_rj_jr_items PRIMARY KEY,
    Reference varchar(50) NOT NULL CONSTRAINT DF_rj_jr_items_Reference DEFAULT '',
    AccountID int NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    Qty int NOT NULL,
    Notes varchar(250) NOT NULL CONSTRAINT DF_rj_jr_items_Notes DEFAULT '',
    SupplierCustomer int NOT NULL CONSTRAINT DF_rj_jr_items_SupplierCustomer DEFAULT 0,
    StoreName varchar(50) NOT NULL CONSTRAINT DF_rj_jr_items_StoreName DEFAULT '',
    StoreLocation varchar(50) NOT NULL CONSTRAINT DF_rj_jr_items_StoreLocation DEFAULT '',
    TransactionTypeID int NOT NULL CONSTRAINT DF_rj_jr_items_TransactionTypeID DEFAULT 0,
    UserID int NOT NULL CONSTRAINT DF_rj_jr_items_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_rj_jr_items_DateRaised DEFAULT getdate()
)
GO

-- Extra tax codes charged to a customer (SourceID 3) or supplier (SourceID 2) account.
CREATE TABLE sl_pl_tx (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_sl_pl_tx PRIMARY KEY,
    SourceID int NOT NULL,
    AccountID int NOT NULL,
    CodeID int NOT NULL
)
GO

-- General ledger account types: each covers a range of account numbers. The reports place
-- them: 1 fixed assets, 2 and 9 (bank accounts, as the bank pages look for) current assets,
-- 3 current liabilities, 4 long term liabilities and 5 capital on the balance sheet; 6 sales,
-- 7 direct costs and 8 overheads on the profit and loss account. Further types can be added from
-- the attributes page (TypeID max+1).
CREATE TABLE gl_acc_type (
    TypeID int NOT NULL CONSTRAINT PK_gl_acc_type PRIMARY KEY,
    TypeDesc varchar(50) NOT NULL,
    LowerLimit int NOT NULL CONSTRAINT DF_gl_acc_type_LowerLimit DEFAULT 0,
    UpperLimit int NOT NULL CONSTRAINT DF_gl_acc_type_UpperLimit DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_acc_type_DateRaised DEFAULT getdate()
)
GO

INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (1, 'Fixed Assets', 1000, 1999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (2, 'Current Assets', 2000, 2999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (3, 'Current Liabilities', 3000, 3999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (4, 'Long Term Liabilities', 4000, 4499)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (5, 'Capital and Reserves', 4500, 4999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (6, 'Sales', 5000, 5999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (7, 'Direct Costs', 6000, 6999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (8, 'Overheads', 7000, 8999)
INSERT gl_acc_type(TypeID, TypeDesc, LowerLimit, UpperLimit) VALUES (9, 'Bank', 9000, 9999)
GO

-- The default accounts the pages post to, found by Description (glDefault): each names the
-- account that carries it (gl_acc.DefaultID); 1 'No defaults' is the one for every other account.
CREATE TABLE gl_acc_defaults (
    DefaultID int NOT NULL CONSTRAINT PK_gl_acc_defaults PRIMARY KEY,
    Description varchar(50) NOT NULL,
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_acc_defaults_DateRaised DEFAULT getdate()
)
GO

INSERT gl_acc_defaults(DefaultID, Description) VALUES (1, 'No defaults')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (2, 'Sales-Returns')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (3, 'Sales-Shipping')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (4, 'Counter-Sales')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (5, 'Purchasing-Direct')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (6, 'Purchasing-Returns')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (7, 'Purchasing-Shipping')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (8, 'OutputTax')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (9, 'InputTax')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (10, 'Discount-Allowed')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (11, 'Discount-Received')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (12, 'Debtors')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (13, 'Creditors')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (14, 'BadDebts')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (15, 'Stock')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (16, 'Trading')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (17, 'ProfitLoss')
INSERT gl_acc_defaults(DefaultID, Description) VALUES (18, 'Sales')
GO

-- General ledger accounts; the account number is the user's. DefaultID is the default the
-- account carries (1 none).
CREATE TABLE gl_acc (
    AccountID int NOT NULL CONSTRAINT PK_gl_acc PRIMARY KEY,
    AccountName varchar(50) NOT NULL,
    AccountTypeID int NOT NULL,
    DefaultID int NOT NULL CONSTRAINT DF_gl_acc_DefaultID DEFAULT 1,
    DateCreated datetime NOT NULL CONSTRAINT DF_gl_acc_DateCreated DEFAULT getdate()
)
GO

-- General ledger postings in the company's currency, with the account's running balance after
-- each (Balance and BalancePrefix 'Dr' or 'Cr'). plClose 'pl' marks the postings that closed the
-- year's accounts to profit and loss.
CREATE TABLE gl_acc_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_gl_acc_trn PRIMARY KEY,
    AccountID int NOT NULL,
    Amount decimal(19,4) NOT NULL,
    DebitCredit varchar(50) NOT NULL,
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_gl_acc_trn_JournalNo DEFAULT '',
    Reference varchar(100) NOT NULL CONSTRAINT DF_gl_acc_trn_Reference DEFAULT '',
    Balance decimal(19,4) NOT NULL CONSTRAINT DF_gl_acc_trn_Balance DEFAULT 0,
    BalancePrefix varchar(50) NOT NULL CONSTRAINT DF_gl_acc_trn_BalancePrefix DEFAULT '',
    plClose varchar(50) NOT NULL CONSTRAINT DF_gl_acc_trn_plClose DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_acc_trn_DateRaised DEFAULT getdate()
)
GO

CREATE INDEX IX_gl_acc_trn_Account ON gl_acc_trn(AccountID, TransactionID)
GO

-- Journal numbers (GLAccDB.getJournalReference takes max+1).
CREATE TABLE gl_jr (
    JournalNo int NOT NULL CONSTRAINT PK_gl_jr PRIMARY KEY,
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_jr_DateRaised DEFAULT getdate()
)
GO

-- General journal transaction numbers (cjDB.gjrTransactionNo takes max+1): Template 0 a posted
-- journal, 1 a journal template, 2 a batch (bank payments) template.
CREATE TABLE gl_gj_trn_ids (
    TransactionNo int NOT NULL CONSTRAINT PK_gl_gj_trn_ids PRIMARY KEY,
    Template int NOT NULL CONSTRAINT DF_gl_gj_trn_ids_Template DEFAULT 0,
    TemplateName varchar(50) NOT NULL CONSTRAINT DF_gl_gj_trn_ids_TemplateName DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_gj_trn_ids_DateRaised DEFAULT getdate()
)
GO

-- The lines of posted general journals (TransactionID is the gl_gj_trn_ids number).
CREATE TABLE gl_gj_trn (
    LineID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_gl_gj_trn PRIMARY KEY,
    TransactionID int NOT NULL,
    AccountID int NOT NULL,
    Ledger varchar(50) NOT NULL CONSTRAINT DF_gl_gj_trn_Ledger DEFAULT '',
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_gl_gj_trn_JournalNo DEFAULT '',
    DebitCredit varchar(50) NOT NULL,
    Dr decimal(19,4) NOT NULL CONSTRAINT DF_gl_gj_trn_Dr DEFAULT 0,
    Cr decimal(19,4) NOT NULL CONSTRAINT DF_gl_gj_trn_Cr DEFAULT 0,
    Reference varchar(250) NOT NULL CONSTRAINT DF_gl_gj_trn_Reference DEFAULT '',
    Description varchar(250) NOT NULL CONSTRAINT DF_gl_gj_trn_Description DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_gj_trn_DateRaised DEFAULT getdate()
)
GO

-- The lines of saved templates of both kinds (TransactionID is the gl_gj_trn_ids number): a
-- journal template's lines use Ledger, DebitCredit, Dr, Cr and ConversionRate, a batch template's
-- Value, TaxCodeID and Method.
CREATE TABLE gl_gj_template (
    LineID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_gl_gj_template PRIMARY KEY,
    TransactionID int NOT NULL,
    AccountID int NOT NULL,
    Ledger varchar(50) NOT NULL CONSTRAINT DF_gl_gj_template_Ledger DEFAULT '',
    DebitCredit varchar(50) NOT NULL CONSTRAINT DF_gl_gj_template_DebitCredit DEFAULT '',
    Dr decimal(19,4) NOT NULL CONSTRAINT DF_gl_gj_template_Dr DEFAULT 0,
    Cr decimal(19,4) NOT NULL CONSTRAINT DF_gl_gj_template_Cr DEFAULT 0,
    ConversionRate decimal(19,6) NOT NULL CONSTRAINT DF_gl_gj_template_ConversionRate DEFAULT 1,
    Value decimal(19,4) NOT NULL CONSTRAINT DF_gl_gj_template_Value DEFAULT 0,
    TaxCodeID int NOT NULL CONSTRAINT DF_gl_gj_template_TaxCodeID DEFAULT 0,
    Method varchar(50) NOT NULL CONSTRAINT DF_gl_gj_template_Method DEFAULT '',
    Reference varchar(250) NOT NULL CONSTRAINT DF_gl_gj_template_Reference DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_gj_template_DateRaised DEFAULT getdate()
)
GO

-- The cash book: money received into (Debit) or paid out of (Credit) a bank account (BankID, a
-- general ledger account), in the company's currency, with the discount given or taken. Ledger is
-- the ledger of AccountID: 'SL' a customer, 'PL' a supplier, 'GL' a general ledger account.
-- Posted 1 once posted to the general ledger.
CREATE TABLE gl_cj (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_gl_cj PRIMARY KEY,
    BankID int NOT NULL,
    AccountID int NOT NULL,
    Ledger varchar(50) NOT NULL,
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_gl_cj_JournalNo DEFAULT '',
    Amount decimal(19,4) NOT NULL,
    Discount decimal(19,4) NOT NULL CONSTRAINT DF_gl_cj_Discount DEFAULT 0,
    DebitCredit varchar(50) NOT NULL,
    CurrencyID int NOT NULL CONSTRAINT DF_gl_cj_CurrencyID DEFAULT 0,
    Reference varchar(50) NOT NULL CONSTRAINT DF_gl_cj_Reference DEFAULT '',
    Posted bit NOT NULL CONSTRAINT DF_gl_cj_Posted DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_cj_DateRaised DEFAULT getdate()
)
GO

-- Tax charged (InputOutPut 1, output tax on sales) or paid (0, input tax on purchases) per tax
-- code, in the company's currency; Reference is the invoice.
CREATE TABLE gl_tx_trn (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_gl_tx_trn PRIMARY KEY,
    TaxCodeID int NOT NULL,
    Tax decimal(19,4) NOT NULL,
    Reference varchar(50) NOT NULL CONSTRAINT DF_gl_tx_trn_Reference DEFAULT '',
    JournalNo varchar(50) NOT NULL CONSTRAINT DF_gl_tx_trn_JournalNo DEFAULT '',
    InputOutPut int NOT NULL,
    DebitCredit varchar(50) NOT NULL CONSTRAINT DF_gl_tx_trn_DebitCredit DEFAULT '',
    CurrencyID int NOT NULL CONSTRAINT DF_gl_tx_trn_CurrencyID DEFAULT 0,
    AccountID int NOT NULL CONSTRAINT DF_gl_tx_trn_AccountID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_tx_trn_DateRaised DEFAULT getdate()
)
GO

-- Invoices written off (Ledger 1 sales, 0 purchases), in the account's currency; TransactionsDB
-- numbers them max+1.
CREATE TABLE gl_bd_lg (
    TransactionID int NOT NULL CONSTRAINT PK_gl_bd_lg PRIMARY KEY,
    AccountID int NOT NULL,
    Ledger int NOT NULL,
    InvoiceNo varchar(50) NOT NULL CONSTRAINT DF_gl_bd_lg_InvoiceNo DEFAULT '',
    BadDebtValue decimal(19,4) NOT NULL,
    CurrencyID int NULL,
    Notes varchar(250) NOT NULL CONSTRAINT DF_gl_bd_lg_Notes DEFAULT '',
    DateRaised datetime NOT NULL CONSTRAINT DF_gl_bd_lg_DateRaised DEFAULT getdate()
)
GO
