CREATE PROCEDURE SP_BulkInsertToTables
    @TableName NVARCHAR(128),
    @FilePath NVARCHAR(500)
AS
BEGIN
    -- Loads a comma-separated file, with a header line, into a book's table.
    DECLARE @sql NVARCHAR(MAX) = N'BULK INSERT ' + QUOTENAME(@TableName) + N' FROM ''' + REPLACE(@FilePath, '''', '''''') +
        N''' WITH (FIELDTERMINATOR = '','', ROWTERMINATOR = ''\n'', FIRSTROW = 2)'
    EXEC sp_executesql @sql
END
