SET NOCOUNT ON
SELECT OBJECT_NAME(f.constid) AS 'Foreign Key', OBJECT_NAME(f.fkeyid) AS 'Table', fc.name AS 'Column',
       OBJECT_NAME(f.rkeyid) AS 'Primary Key Table', rc.name AS 'Primary Key Column'
FROM sysforeignkeys f
INNER JOIN syscolumns fc ON fc.id = f.fkeyid AND fc.colid = f.fkey
INNER JOIN syscolumns rc ON rc.id = f.rkeyid AND rc.colid = f.rkey
ORDER BY 2, 1, f.keyno
