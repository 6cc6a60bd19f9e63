SET NOCOUNT ON
SELECT j.name AS 'Job', j.enabled AS 'Job Enabled', s.name AS 'Schedule', s.enabled AS 'Schedule Enabled',
       s.next_run_date AS 'Next Run Date', s.next_run_time AS 'Next Run Time'
FROM msdb.dbo.sysjobs j INNER JOIN msdb.dbo.sysjobschedules s ON s.job_id = j.job_id
ORDER BY j.name, s.name
