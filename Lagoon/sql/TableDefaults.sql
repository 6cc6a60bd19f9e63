SET NOCOUNT ON
SELECT d.name AS 'Default_Name', c.name AS 'Column_Name', m.text AS 'Default_Value'
FROM sysobjects d INNER JOIN syscolumns c ON c.id = d.parent_obj AND c.cdefault = d.id
INNER JOIN syscomments m ON m.id = d.id
WHERE d.xtype = 'D' AND d.parent_obj = OBJECT_ID('?')
ORDER BY c.colid
