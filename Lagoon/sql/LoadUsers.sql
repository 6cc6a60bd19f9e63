SET NOCOUNT ON
SELECT name FROM sysusers WHERE islogin = 1 ORDER BY name
