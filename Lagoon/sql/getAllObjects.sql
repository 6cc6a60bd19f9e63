SET NOCOUNT ON
SELECT name AS 'Name', user_name(uid) AS 'Owner', xtype AS 'Type', crdate AS 'Created'
FROM sysobjects
WHERE xtype IN ('U', 'V', 'P', 'FN', 'IF', 'TF', 'TR')
ORDER BY xtype, name
