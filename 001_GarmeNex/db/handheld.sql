-- The handheld's database (SQL Server Compact, My.Settings.CE_DB_Location): the two tables that
-- frmSynchHandHeld empties and refills from the desktop database before it copies the file to the
-- handheld. The program does not create this file; it must exist with these tables.
-- The tag association goes in as quoted text; the tools' values as typed parameters.
-- On this machine the file is SQLite (the SqlServerCe stand-in): sqlite3 <file> < handheld.sql

CREATE TABLE TagAssoc (
    TagID                nvarchar(50),
    AssetType            nvarchar(50),
    AssetID              nvarchar(50)
);

CREATE TABLE Tools (
    ToolID               nvarchar(50),
    Description          nvarchar(50),
    SerialNumber         nvarchar(50),
    CatID                nvarchar(50),
    MFRName              nvarchar(50),
    MFRPart              nvarchar(50),
    LastCalDate          datetime,
    CalDueDate           datetime,
    InServiceDate        datetime,
    OutServiceDate       datetime,
    MaxComRating         nvarchar(50),
    MaxComCategory       nvarchar(50),
    SAMM_ID              nvarchar(50),
    SAMM_Status          nvarchar(50),
    ShelfLife            nvarchar(50),
    RecordLastUpdated    datetime,
    ToolRemoved          bit
);
