SET NOCOUNT ON
SELECT r.name AS 'Rule Name', c.name AS 'Column Name', m.text
FROM syscolumns c INNER JOIN sysobjects r ON r.id = c.domain
INNER JOIN syscomments m ON m.id = r.id
WHERE c.id = OBJECT_ID('?') AND r.xtype = 'R'
