SET NOCOUNT ON
SELECT o.name AS 'Object', '?' AS 'Login',
       CASE p.action WHEN 193 THEN 'SELECT' WHEN 195 THEN 'INSERT' WHEN 196 THEN 'DELETE' WHEN 197 THEN 'UPDATE'
            WHEN 26 THEN 'REFERENCES' WHEN 224 THEN 'EXECUTE' END AS 'Permission',
       CASE p.protecttype WHEN 204 THEN 'GRANT_W_GRANT' WHEN 205 THEN 'GRANT' WHEN 206 THEN 'DENY' END AS 'State'
FROM sysobjects o LEFT OUTER JOIN sysprotects p ON p.id = o.id AND p.uid = USER_ID('?')
WHERE o.xtype = CASE '~' WHEN 'Inline Table Functions' THEN 'IF' WHEN 'Scalar Functions' THEN 'FN'
                WHEN 'Stored Procedures' THEN 'P' WHEN 'System Tables' THEN 'S' WHEN 'Table Functions' THEN 'TF'
                WHEN 'User Tables' THEN 'U' WHEN 'Views' THEN 'V' END
ORDER BY o.name, 3
