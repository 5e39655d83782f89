-- TORTEVAN database: every table and column that frmMain, frmLogin, Form1 and Module1 use.
-- Flags are bit (read back as Boolean); text columns the code compares with '' default to ''.
CREATE TABLE dbo.Location (
    [Loc_ID] int IDENTITY(1,1) PRIMARY KEY,
    [Barcode] nvarchar(50) NOT NULL DEFAULT '',
    [New_Location] nvarchar(50) NOT NULL DEFAULT '',
    [Old_Location] nvarchar(50) NOT NULL DEFAULT '',
    [Aisle] nvarchar(10) NOT NULL DEFAULT '',
    [Bay] nvarchar(10) NOT NULL DEFAULT '',
    [Centre] nvarchar(50) NOT NULL DEFAULT '',
    [Date] datetime NULL,
    [Input_User] nvarchar(50) NOT NULL DEFAULT '',
    [Input_Check] bit NOT NULL DEFAULT 0,
    [ZENMEZO_Check] bit NOT NULL DEFAULT 0,
    [Job_Number] nvarchar(20) NOT NULL DEFAULT '',
    [Timestamp] datetime NULL);

CREATE TABLE dbo.Inventory (
    [Barcode] nvarchar(50) NOT NULL,
    [Lot_No] nvarchar(50) NOT NULL DEFAULT '',
    [Lot_Ext] int NOT NULL DEFAULT 0,
    [Item_Code] nvarchar(50) NOT NULL DEFAULT '',
    [Item_Name] nvarchar(100) NOT NULL DEFAULT '',
    [Qty] int NOT NULL DEFAULT 0,
    [Current_Qty] int NOT NULL DEFAULT 0,
    [Reserve_Qty] int NOT NULL DEFAULT 0,
    [Location] nvarchar(50) NOT NULL DEFAULT '',
    [Aisle] nvarchar(10) NULL DEFAULT '',
    [Bay] nvarchar(10) NULL DEFAULT '',
    [Diff_Ext] nvarchar(10) NOT NULL DEFAULT '');

CREATE TABLE dbo.TSSync ([ID] int PRIMARY KEY, [Ltime] datetime NULL, [Flag] bit NOT NULL DEFAULT 0);

CREATE TABLE dbo.Shipping ([PRONUMBER] int PRIMARY KEY, [OWNER] nvarchar(50) NULL, [PONUMBER] nvarchar(50) NULL,
    [Owner_No] nvarchar(50) NULL, [Ship_Date] datetime NULL);

CREATE TABLE dbo.Ship_Item ([PRONUMBER] int NOT NULL, [Lot_No] nvarchar(50) NULL);

CREATE TABLE dbo.Ship_Status ([PRONUMBER] int PRIMARY KEY, [OWNER] nvarchar(50) NULL, [PONumber] nvarchar(50) NULL,
    [Location] nvarchar(50) NULL, [Ship_Date] datetime NULL, [TS_Count] int NULL, [Ship_Count] int NOT NULL DEFAULT 0);

CREATE TABLE dbo.Location_Log ([Log_ID] int IDENTITY(1,1) PRIMARY KEY, [Loc_ID] int NULL, [Lot_No] nvarchar(50) NULL,
    [Action] nvarchar(50) NULL, [Location] nvarchar(50) NULL, [Date] smalldatetime NULL);

CREATE TABLE dbo.User_Log ([Log_ID] int IDENTITY(1,1) PRIMARY KEY, [User_ID] int NULL, [User_Name] nvarchar(50) NULL,
    [Station] nvarchar(50) NULL, [Action] nvarchar(50) NULL, [Date] smalldatetime NULL);

CREATE TABLE dbo.Login ([ID] int IDENTITY(1,1) PRIMARY KEY, [UserName] nvarchar(50) NOT NULL, [Password] nvarchar(50) NOT NULL,
    [Grade] int NOT NULL DEFAULT 0);

CREATE TABLE dbo.TSUpdate_Flag ([Date] smalldatetime NOT NULL, [Flag] bit NOT NULL DEFAULT 0, [Last_Trans] nvarchar(50) NULL,
    [Last_Trans_Date] smalldatetime NULL);

-- TS tables: copies of the dBase system; their dates are dd/mm/yyyy text.
CREATE TABLE dbo.TSInbound ([PRONUMBER] int PRIMARY KEY, [OWNER] nvarchar(50) NULL, [CARRIER] nvarchar(50) NULL,
    [PONUMBER] nvarchar(50) NULL, [PALLETS] int NOT NULL DEFAULT 0, [CARRIER_NO] nvarchar(50) NULL, [RECV_DATE] nvarchar(10) NULL,
    [ISContainer] bit NOT NULL DEFAULT 0);

CREATE TABLE dbo.TSShipping ([PRONUMBER] int PRIMARY KEY, [OWNER] nvarchar(50) NULL, [PONUMBER] nvarchar(50) NULL,
    [Owner_No] nvarchar(50) NULL, [Ship_Date] nvarchar(10) NULL);

CREATE TABLE dbo.TSLineitem ([PRONUMBER] int NOT NULL, [LOT_NUM] nvarchar(50) NULL);

CREATE TABLE dbo.IN_Container ([PRONUMBER] int PRIMARY KEY, [OWNER] nvarchar(50) NULL, [CARRIER] nvarchar(50) NULL,
    [PONUMBER] nvarchar(50) NULL, [PALLETS] int NOT NULL DEFAULT 0, [CARRIER_NO] nvarchar(50) NULL, [RECV_DATE] datetime NULL,
    [Location] nvarchar(50) NOT NULL DEFAULT '', [Loc_Check] bit NOT NULL DEFAULT 0);

-- Columns in the order of Form1.SyncInventory's SELECT: SqlBulkCopy maps them by position.
CREATE TABLE dbo.TSInventory (
    [OWNER] nvarchar(50) NULL, [ITEM_NUM] nvarchar(50) NULL, [LOT_NUM] nvarchar(50) NULL, [LOT_EXT] nvarchar(50) NULL, [VENDORCODE] nvarchar(50) NULL, [VENDORITEM] nvarchar(50) NULL,
    [STATUS] nvarchar(50) NULL, [RECV_DATE] nvarchar(50) NULL, [UOFM] nvarchar(50) NULL, [PALLETS] nvarchar(50) NULL, [CUBE] nvarchar(50) NULL, [CONTPERPLT] nvarchar(50) NULL,
    [QTY_ONHAND] nvarchar(50) NULL, [QTY_SHIP] nvarchar(50) NULL, [QTY_RECV] nvarchar(50) NULL, [QTY_RESERV] nvarchar(50) NULL, [QTY_ADJUST] nvarchar(50) NULL, [QTY_AVAIL] nvarchar(50) NULL,
    [TMP_ALLOC] nvarchar(50) NULL, [GROSS_WT] nvarchar(50) NULL, [TARE_WT] nvarchar(50) NULL, [NET_WT] nvarchar(50) NULL, [GROSS_EACH] nvarchar(50) NULL, [TARE_EACH] nvarchar(50) NULL,
    [NET_EACH] nvarchar(50) NULL, [GROSS_EAIN] nvarchar(50) NULL, [TARE_EAIN] nvarchar(50) NULL, [NET_EAIN] nvarchar(50) NULL, [COST_AVG] nvarchar(50) NULL, [COST_EACH] nvarchar(50) NULL,
    [CATCH_WT] nvarchar(50) NULL, [PRODUCTION_CODE] nvarchar(50) NULL, [PROD_DATE] nvarchar(50) NULL, [PROD_SHIFT] nvarchar(50) NULL, [EXPIRATION] nvarchar(50) NULL, [EXP_ADJUST] nvarchar(50) NULL,
    [CROSS_DOCK] nvarchar(50) NULL, [Location] nvarchar(50) NULL, [BUILDING] nvarchar(50) NULL, [AISLE] nvarchar(50) NULL, [BAY] nvarchar(50) NULL, [RACK] nvarchar(50) NULL,
    [BATCHCODE] nvarchar(50) NULL, [JOB_NUM] nvarchar(50) NULL, [LAST_INVOICE] nvarchar(50) NULL, [INBOUND_NO] nvarchar(50) NULL, [Dispose] nvarchar(50) NULL, [HOLD] nvarchar(50) NULL,
    [HOLD_DATE] nvarchar(50) NULL, [HOLD_NOTE] nvarchar(50) NULL, [RELEASE_DATE] nvarchar(50) NULL, [ENTER_BY] nvarchar(50) NULL, [ARCHIVE] nvarchar(50) NULL, [TOT_COUNT] nvarchar(50) NULL,
    [CATEGORY] nvarchar(50) NULL, [UNIQUECODE] nvarchar(50) NULL, [PKEY] nvarchar(50) NULL, [TIMESTAMP] nvarchar(50) NULL, [LAST_MODBY] nvarchar(50) NULL, [LAST_MOD] nvarchar(50) NULL);

INSERT INTO dbo.TSSync (ID, Ltime, Flag) VALUES (1, GETDATE(), 0);
