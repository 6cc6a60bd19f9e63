SET NOCOUNT ON
SELECT DB_NAME(f.DbId) AS 'Database', f.NumberReads AS 'Reads', f.NumberWrites AS 'Writes', f.BytesRead AS 'Bytes Read',
       CASE WHEN t.total = 0 THEN 0 ELSE 100.0 * (f.NumberReads + f.NumberWrites) / t.total END AS 'Percent of Total I\O'
FROM ::fn_virtualfilestats(-1, -1) f
CROSS JOIN (SELECT SUM(NumberReads + NumberWrites) AS total FROM ::fn_virtualfilestats(-1, -1)) t
ORDER BY 5 DESC
