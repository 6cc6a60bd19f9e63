SET NOCOUNT ON
SELECT comment AS 'Setting', value AS 'Current Value', suggested AS 'Suggested Value', unit AS 'Unit',
       CASE WHEN value = suggested THEN 'OK' ELSE 'Differs from the suggested value' END AS 'Analysis'
FROM master.dbo.sysconfigures
ORDER BY CASE WHEN value = suggested THEN 1 ELSE 0 END, comment
