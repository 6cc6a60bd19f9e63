SET NOCOUNT ON
SELECT DISTINCT o.name AS 'Object Name', o.xtype AS 'Object Type'
FROM sysdepends d INNER JOIN sysobjects o ON o.id = d.depid OR o.id = d.id
WHERE (d.id = OBJECT_ID('?') OR d.depid = OBJECT_ID('?')) AND o.id <> OBJECT_ID('?')
