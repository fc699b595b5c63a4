-- DalreLia database schema (SQL Server). One table per record class in Database/*.vb, with the
-- columns and types that their SELECT, INSERT and UPDATE statements read and write.
-- Run it once in an empty database. The SQL Server stand-in (stubs/SqlServer) applies it to
-- every database it creates, turning "int IDENTITY(1,1) PRIMARY KEY" into SQLite's own form.

CREATE TABLE [Devices] (
    [DeviceID] uniqueidentifier NOT NULL PRIMARY KEY,
    [DeviceType] tinyint NOT NULL,
    [DeviceName] nvarchar(100) NOT NULL,
    [SyncHost] binary(4) NOT NULL,
    [SyncPort] int NOT NULL
);

CREATE TABLE [Settings] (
    [Key] varchar(30) NOT NULL PRIMARY KEY,
    [Value] varchar(100) NOT NULL
);

CREATE TABLE [smProducts] (
    [ProductCode] varchar(6) NOT NULL PRIMARY KEY,
    [Description] nvarchar(30) NOT NULL,
    [Price] decimal(10,2) NOT NULL,
    [Condition] char(1) NULL,
    [PriceFlag] char(1) NULL,
    [CurrentPrice] decimal(10,2) NULL,
    [PromoEndDate] datetime NULL,
    [InfoFlags] nvarchar(20) NULL
);

CREATE TABLE [smBarcodes] (
    [Barcode] varchar(30) NOT NULL PRIMARY KEY,
    [ProductCode] varchar(6) NOT NULL
);

CREATE TABLE [stStocktakes] (
    [StocktakeID] uniqueidentifier NOT NULL PRIMARY KEY,
    [StoreCode] nvarchar(20) NOT NULL,
    [StocktakeCode] nvarchar(50) NOT NULL,
    [ImportTimestamp] datetime NOT NULL,
    [FreezeDate] datetime NOT NULL,
    [ExportTimestamp] datetime NULL,
    [Completed] bit NOT NULL,
    [Active] bit NOT NULL
);

CREATE TABLE [stStockItems] (
    [ItemID] int IDENTITY(1,1) PRIMARY KEY,
    [StocktakeID] uniqueidentifier NOT NULL,
    [Code] nvarchar(20) NOT NULL,
    [Description] nvarchar(30) NOT NULL,
    [Price] money NOT NULL,
    [IsPromotion] bit NOT NULL,
    [FreezeQuantity] int NOT NULL
);

CREATE TABLE [stStockCodes] (
    [CodeID] int IDENTITY(1,1) PRIMARY KEY,
    [ItemID] int NOT NULL,
    [Code] nvarchar(20) NOT NULL
);

CREATE TABLE [stStockLevels] (
    [LevelID] uniqueidentifier NOT NULL PRIMARY KEY,
    [User] nvarchar(20) NOT NULL,
    [ItemID] int NOT NULL,
    [Location] nvarchar(3) NOT NULL,
    [Timestamp] datetime NOT NULL,
    [Count] int NOT NULL,
    [IsAdjustment] bit NOT NULL
);
