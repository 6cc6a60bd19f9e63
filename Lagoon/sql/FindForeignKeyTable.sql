SET NOCOUNT ON
SELECT DISTINCT OBJECT_NAME(fkeyid) AS 'Foreign Key Table' FROM sysforeignkeys WHERE rkeyid = OBJECT_ID('?')
