SET NOCOUNT ON
SELECT DB_NAME(dbid) AS 'Database', sql AS 'Object', objtype AS 'Type', pagesused AS 'Pages Used', usecounts AS 'Use Counts'
FROM master.dbo.syscacheobjects
ORDER BY pagesused DESC, 2
