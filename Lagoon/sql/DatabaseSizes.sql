SET NOCOUNT ON
SELECT d.name AS 'Database',
       SUM(CASE WHEN a.fileid = 1 THEN a.size ELSE 0 END) * 8 / 1024.0 AS 'Data (MB)',
       SUM(CASE WHEN a.fileid = 2 THEN a.size ELSE 0 END) * 8 / 1024.0 AS 'Log (MB)'
FROM master.dbo.sysdatabases d INNER JOIN master.dbo.sysaltfiles a ON a.dbid = d.dbid
GROUP BY d.name
ORDER BY d.name
