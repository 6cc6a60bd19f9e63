SET NOCOUNT ON
SELECT name AS 'Database', crdate AS 'Created', DATEDIFF(dd, crdate, GETDATE()) AS 'Age (Days)'
FROM master.dbo.sysdatabases
ORDER BY crdate
