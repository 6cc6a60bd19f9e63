SET NOCOUNT ON
SELECT cacheobjtype AS 'Cache Type', objtype AS 'Object Type', COUNT(*) AS 'Objects', SUM(pagesused) AS 'Pages Used',
       SUM(usecounts) AS 'Use Counts'
FROM master.dbo.syscacheobjects
GROUP BY cacheobjtype, objtype
ORDER BY 1, 2
