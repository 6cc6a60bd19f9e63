SET NOCOUNT ON;
CREATE TABLE #objs ([Database] varchar(128), [Object] varchar(128), [Owner] varchar(128), [Type] char(2), [Created] datetime);
EXEC sp_MSforeachdb 'INSERT INTO #objs SELECT ''?'', name, user_name(uid), xtype, crdate FROM [?].dbo.sysobjects
    WHERE crdate >= DATEADD(hh, ~, GETDATE())';
SELECT [Database], [Object], [Owner], [Type], [Created] FROM #objs ORDER BY [Created] DESC;
DROP TABLE #objs;
