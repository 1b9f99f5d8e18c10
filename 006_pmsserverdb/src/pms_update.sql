SET NOCOUNT ON
DECLARE @t sysname, @cols nvarchar(max), @sql nvarchar(max)
EXEC [dbName].sys.sp_executesql N'EXEC sp_MSforeachtable ''ALTER TABLE ? NOCHECK CONSTRAINT ALL'''
DECLARE tcur CURSOR LOCAL FAST_FORWARD FOR
  SELECT o.name FROM sys.tables o JOIN [dbName].sys.tables n ON n.name = o.name AND n.schema_id = 1
  WHERE o.is_ms_shipped = 0 AND o.schema_id = 1
OPEN tcur
FETCH NEXT FROM tcur INTO @t
WHILE @@FETCH_STATUS = 0
BEGIN
  SET @cols = NULL
  SELECT @cols = ISNULL(@cols + ',', '') + QUOTENAME(o.name)
    FROM sys.columns o JOIN [dbName].sys.columns n ON n.name = o.name
    WHERE o.object_id = OBJECT_ID(N'dbo.' + QUOTENAME(@t)) AND n.object_id = OBJECT_ID(N'[dbName].dbo.' + QUOTENAME(@t))
      AND o.is_computed = 0 AND n.is_computed = 0 AND n.system_type_id <> 189
  SET @sql = N'DELETE FROM [dbName].dbo.' + QUOTENAME(@t)
  IF EXISTS (SELECT 1 FROM [dbName].sys.identity_columns WHERE object_id = OBJECT_ID(N'[dbName].dbo.' + QUOTENAME(@t)))
    SET @sql = @sql + N' SET IDENTITY_INSERT [dbName].dbo.' + QUOTENAME(@t) + N' ON INSERT INTO [dbName].dbo.' + QUOTENAME(@t) + N' (' + @cols + N') SELECT ' + @cols + N' FROM dbo.' + QUOTENAME(@t) + N' SET IDENTITY_INSERT [dbName].dbo.' + QUOTENAME(@t) + N' OFF'
  ELSE
    SET @sql = @sql + N' INSERT INTO [dbName].dbo.' + QUOTENAME(@t) + N' (' + @cols + N') SELECT ' + @cols + N' FROM dbo.' + QUOTENAME(@t)
  EXEC (@sql)
  FETCH NEXT FROM tcur INTO @t
END
CLOSE tcur
DEALLOCATE tcur
EXEC [dbName].sys.sp_executesql N'EXEC sp_MSforeachtable ''ALTER TABLE ? CHECK CONSTRAINT ALL'''
