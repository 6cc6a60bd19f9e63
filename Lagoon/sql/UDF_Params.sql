SET NOCOUNT ON
SELECT c.name AS 'Parameter_name', CASE c.isoutparam WHEN 1 THEN 'Output' ELSE 'Input' END AS 'Parameter_Type',
       t.name AS 'DataType', c.length AS 'length', c.prec AS 'Precision', c.scale AS 'Scale',
       c.colid AS 'Column_Order', CASE c.isnullable WHEN 1 THEN 'Yes' ELSE 'No' END AS 'Allow_Nulls'
FROM syscolumns c INNER JOIN systypes t ON t.xusertype = c.xusertype
WHERE c.id = OBJECT_ID('?')
ORDER BY c.colid
