SET NOCOUNT ON
SELECT name AS 'UserName', uid AS 'UserID', CASE WHEN isadmin = 1 THEN 'db_owner' ELSE 'public' END AS 'GroupName',
       CASE WHEN islogin = 1 THEN name END AS 'LoginName'
FROM sysusers
ORDER BY name
