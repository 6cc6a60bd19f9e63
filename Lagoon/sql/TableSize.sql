SET NOCOUNT ON
SELECT rows AS 'Number of Rows', CAST(reserved * 8 AS varchar(20)) + ' KB' AS 'Reserved',
       CAST(dpages * 8 AS varchar(20)) + ' KB' AS 'Data', CAST((used - dpages) * 8 AS varchar(20)) + ' KB' AS 'Index_Size',
       CAST((reserved - used) * 8 AS varchar(20)) + ' KB' AS 'Unused'
FROM sysindexes WHERE id = OBJECT_ID('?') AND indid < 2
