SET NOCOUNT ON
SELECT j.name AS 'Job', h.step_id AS 'Step', h.step_name AS 'Step Name', h.run_date AS 'Run Date', h.run_time AS 'Run Time',
       h.message AS 'Message'
FROM msdb.dbo.sysjobhistory h INNER JOIN msdb.dbo.sysjobs j ON j.job_id = h.job_id
WHERE h.run_status = 0
ORDER BY h.run_date DESC, h.run_time DESC
