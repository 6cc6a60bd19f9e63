SET NOCOUNT ON
SELECT name AS 'Object', user_name(uid) AS 'Owner', xtype AS 'Type', crdate AS 'Created'
FROM sysobjects
WHERE crdate >= DATEADD(hh, ~, GETDATE())
ORDER BY crdate DESC
