IF OBJECT_ID(N'dbo.RecordsManagerGetIndexValues', N'P') IS NULL
    EXEC (N'CREATE PROCEDURE dbo.RecordsManagerGetIndexValues @oIDProject int
AS
SELECT * FROM dbo.tblIndexValues WHERE oIDProject = @oIDProject');
