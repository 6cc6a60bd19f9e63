SET NOCOUNT ON
SELECT TOP 500 database_name AS 'Database',
       CASE type WHEN 'D' THEN 'Full' WHEN 'I' THEN 'Differential' WHEN 'L' THEN 'Log' ELSE type END AS 'Type',
       backup_start_date AS 'Started', backup_finish_date AS 'Finished', backup_size AS 'Size (Bytes)', user_name AS 'User'
FROM msdb.dbo.backupset
WHERE backup_finish_date IS NOT NULL
ORDER BY backup_finish_date DESC
