SET NOCOUNT ON
SELECT name AS 'Database', DATABASEPROPERTYEX(name, 'Status') AS 'Status',
       DATABASEPROPERTYEX(name, 'Updateability') AS 'Updateability', DATABASEPROPERTYEX(name, 'UserAccess') AS 'User Access',
       DATABASEPROPERTYEX(name, 'Recovery') AS 'Recovery Model'
FROM master.dbo.sysdatabases
ORDER BY name
