IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = N'IX_tblIndexValues_oIDProject')
    CREATE INDEX IX_tblIndexValues_oIDProject ON dbo.tblIndexValues (oIDProject);
IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = N'IX_tblProjectIndex_oIDProject')
    CREATE INDEX IX_tblProjectIndex_oIDProject ON dbo.tblProjectIndex (oIDProject);
