IF OBJECT_ID(N'dbo.tblIndexType', N'U') IS NULL
    CREATE TABLE dbo.tblIndexType (
        oID int NOT NULL PRIMARY KEY,
        BaseIndexTypeId int NOT NULL
    );
IF OBJECT_ID(N'dbo.tblProjectIndex', N'U') IS NULL
    CREATE TABLE dbo.tblProjectIndex (
        oIDProject int NOT NULL,
        dsIndex int NOT NULL,
        dsTypeId int NOT NULL REFERENCES dbo.tblIndexType (oID)
    );
IF OBJECT_ID(N'dbo.tblIndexValues', N'U') IS NULL
    CREATE TABLE dbo.tblIndexValues (
        oIDProject int NOT NULL,
        Index1 nvarchar(255) NULL,
        Index2 nvarchar(255) NULL,
        Index3 nvarchar(255) NULL,
        Index4 nvarchar(255) NULL,
        Index5 nvarchar(255) NULL,
        Index6 nvarchar(255) NULL,
        Index7 nvarchar(255) NULL,
        Index8 nvarchar(255) NULL,
        Index9 nvarchar(255) NULL,
        Index10 nvarchar(255) NULL
    );
