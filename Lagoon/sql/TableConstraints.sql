SET NOCOUNT ON
SELECT t.name AS 'Table', c.name AS 'Constraint',
       CASE c.xtype WHEN 'PK' THEN 'Primary Key' WHEN 'F' THEN 'Foreign Key' WHEN 'UQ' THEN 'Unique'
            WHEN 'C' THEN 'Check' WHEN 'D' THEN 'Default' END AS 'Type'
FROM sysobjects c INNER JOIN sysobjects t ON t.id = c.parent_obj
WHERE c.xtype IN ('PK', 'F', 'UQ', 'C', 'D')
ORDER BY t.name, c.name
