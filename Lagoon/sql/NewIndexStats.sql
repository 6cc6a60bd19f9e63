SET NOCOUNT ON
SELECT o.name AS 'Table', i.name AS 'Index', i.indid AS 'Index ID', i.rows AS 'Rows', i.used * 8 AS 'Size (KB)',
       STATS_DATE(i.id, i.indid) AS 'Statistics Updated'
FROM sysobjects o INNER JOIN sysindexes i ON i.id = o.id
WHERE o.xtype = 'U' AND i.indid > 0
ORDER BY o.name, i.indid
