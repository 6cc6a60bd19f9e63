SET NOCOUNT ON
SELECT o.name AS 'Table', i.rows AS 'Rows', i.reserved * 8 AS 'Reserved (KB)', i.dpages * 8 AS 'Data (KB)',
       (i.used - i.dpages) * 8 AS 'Index (KB)', (i.reserved - i.used) * 8 AS 'Unused (KB)'
FROM sysobjects o INNER JOIN sysindexes i ON i.id = o.id
WHERE o.xtype = 'U' AND i.indid < 2
ORDER BY o.name
