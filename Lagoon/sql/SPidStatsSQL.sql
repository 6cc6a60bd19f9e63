SET NOCOUNT ON
SELECT p.spid AS 'SPID', p.status AS 'Status', DB_NAME(p.dbid) AS 'Database', p.hostname AS 'Host',
       p.program_name AS 'Program', p.loginame AS 'Login', p.physical_io AS 'I/O', p.cpu AS 'CPU',
       p.memusage * 8 / 1024.0 AS 'Memory(mb)',
       (SELECT COUNT(*) FROM master.dbo.syslockinfo l WHERE l.req_spid = p.spid) AS '# of Locks',
       DATEDIFF(mi, p.login_time, GETDATE()) AS 'Minutes',
       (SELECT text FROM ::fn_get_sql(p.sql_handle)) AS 'InputBuffer'
FROM master.dbo.sysprocesses p
WHERE p.spid > 50
ORDER BY p.status, p.spid
