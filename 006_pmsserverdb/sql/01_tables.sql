-- Tables of the company database (SQL Server). Run this script first on an empty database, then
-- the procedure scripts 10_company.sql, 20_inventory.sql, 30_orders.sql and 40_accounts.sql.
-- Each area keeps its tables in its own section below; lookup rows that the code names by number
-- follow the table they belong to.

-- ===========================================================================================
-- company, users, customers, suppliers, plant, addresses
-- ===========================================================================================

-- The company row. cp_ins makes it; oeIDS and shIDS are the next sales order and shipping numbers
-- (oe_jobno and shipping_ref_raise take them and move them on), oeStart/shStart the numbers they
-- were last set to; slStart and plStart are the last customer and supplier account numbers given
-- (branches share slStart, cpDB.insertBrName).
CREATE TABLE cp_dt (
    AccountID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_cp_dt PRIMARY KEY,
    AccountName varchar(50) NOT NULL,
    RegistrationNo varchar(50) NOT NULL CONSTRAINT DF_cp_dt_RegistrationNo DEFAULT '',
    VatNo varchar(50) NOT NULL CONSTRAINT DF_cp_dt_VatNo DEFAULT '',
    AccountYearStart datetime NOT NULL CONSTRAINT DF_cp_dt_AccountYearStart DEFAULT getdate(),
    ValMethod varchar(50) NOT NULL CONSTRAINT DF_cp_dt_ValMethod DEFAULT 'avg',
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

-- No admin page fills the status tables, so the two statuses every account page offers are here.
INSERT cu_st(CustomerStatus) VALUES ('Active')
INSERT cu_st(CustomerStatus) VALUES ('Inactive')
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
-- opening credit of a new location (StorDB.insertLocation).
CREATE TABLE inv_trn_ty (
    TransactionTypeID int NOT NULL CONSTRAINT PK_inv_trn_ty PRIMARY KEY,
    TransactionType varchar(50) NOT NULL
)
GO

INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (1, 'Stock Adjustment')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (2, 'Transfer')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (3, 'Consignment Transfer')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (4, 'Production Issue')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (5, 'Production Complete')
INSERT inv_trn_ty(TransactionTypeID, TransactionType) VALUES (6, 'Ship')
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

-- Statuses of order lines and contracts (pro_cur.StatusID, cu_con/su_con.StatusID). The contract
-- dialogs store 22 for Active and 23 for InActive.
CREATE TABLE pro_st (
    StatusID int NOT NULL CONSTRAINT PK_pro_st PRIMARY KEY,
    Status varchar(50) NOT NULL
)
GO

INSERT pro_st(StatusID, Status) VALUES (22, 'Active')
INSERT pro_st(StatusID, Status) VALUES (23, 'InActive')
GO

-- Current works and purchase order lines (the back order book). ItemOrderSourceID 1 is a stock
-- order, 2 a sales order; BuildBuy as inv_in; Source the supplier AccountID of a purchase;
-- StockOrderX 1 once the line is taken out of the open book.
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
    UserID int NOT NULL CONSTRAINT DF_pro_cur_UserID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_pro_cur_DateRaised DEFAULT getdate(),
    DateReq datetime NULL,
    AckDate datetime NULL
)
GO

-- Completed works and purchase order lines. BuildBuyStock as inv_in.BuildBuy.
CREATE TABLE ar_lns (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_ar_lns PRIMARY KEY,
    JobNo varchar(50) NOT NULL,
    ItemNumber varchar(50) NOT NULL,
    OrderQty int NOT NULL CONSTRAINT DF_ar_lns_OrderQty DEFAULT 0,
    OrderQtyReceived int NOT NULL CONSTRAINT DF_ar_lns_OrderQtyReceived DEFAULT 0,
    BuildBuyStock int NOT NULL CONSTRAINT DF_ar_lns_BuildBuyStock DEFAULT 0,
    StockOrderX int NOT NULL CONSTRAINT DF_ar_lns_StockOrderX DEFAULT 0,
    UnitPrice decimal(19,4) NOT NULL CONSTRAINT DF_ar_lns_UnitPrice DEFAULT 0,
    Source varchar(50) NOT NULL CONSTRAINT DF_ar_lns_Source DEFAULT '0',
    DateRaised datetime NOT NULL CONSTRAINT DF_ar_lns_DateRaised DEFAULT getdate(),
    DateReq datetime NULL,
    DateCompleted datetime NULL
)
GO

-- Work centres (operations) of a plant; WorkCentresDB's oblelio_* procedures keep them.
CREATE TABLE oblelio_op (
    OpID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_oblelio_op PRIMARY KEY,
    OpNo varchar(50) NOT NULL,
    OpName varchar(50) NOT NULL CONSTRAINT DF_oblelio_op_OpName DEFAULT '',
    PlantID int NOT NULL CONSTRAINT DF_oblelio_op_PlantID DEFAULT 0,
    OperationTypeID int NOT NULL CONSTRAINT DF_oblelio_op_OperationTypeID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_oblelio_op_DateRaised DEFAULT getdate()
)
GO

-- Sales order lines: open (oe_lns) and shipped or closed (ar_oe_lns, same columns).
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
    WorkOrderAckDate datetime NULL,
    DateReq datetime NULL,
    DateShipped datetime NULL
)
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
    WorkOrderAckDate datetime NULL,
    DateReq datetime NULL,
    DateShipped datetime NULL
)
GO

-- ===========================================================================================
-- accounts and ledgers
-- ===========================================================================================

-- Customer (sl_trn) and supplier (pl_trn) ledger postings. Balance and BalancePrefix carry the
-- account's running balance after the posting, as in sl_acc/pl_acc.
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

-- The sales journal: one row per sales invoice.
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
    TaxCodeID int NOT NULL CONSTRAINT DF_sj_jr_trn_TaxCodeID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_sj_jr_trn_DateRaised DEFAULT getdate()
)
GO

-- The purchase journal: one row per supplier invoice.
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
    TaxCodeID int NOT NULL CONSTRAINT DF_pj_jr_trn_TaxCodeID DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_pj_jr_trn_DateRaised DEFAULT getdate()
)
GO

-- The returns journal of both ledgers: DebitCredit 1 a customer return (credit note), 0 a return
-- to a supplier (debit note).
CREATE TABLE sl_pl_jr_rt (
    TransactionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_sl_pl_jr_rt PRIMARY KEY,
    AccountID int NOT NULL,
    DebitCredit int NOT NULL,
    Reference varchar(100) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Reference DEFAULT '',
    Net decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Net DEFAULT 0,
    Shipping decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Shipping DEFAULT 0,
    Tax decimal(19,4) NOT NULL CONSTRAINT DF_sl_pl_jr_rt_Tax DEFAULT 0,
    DateRaised datetime NOT NULL CONSTRAINT DF_sl_pl_jr_rt_DateRaised DEFAULT getdate()
)
GO
