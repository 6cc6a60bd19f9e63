SET NOCOUNT ON
SELECT CASE xtype WHEN 'U' THEN 'Tables' WHEN 'V' THEN 'Views' WHEN 'P' THEN 'Stored Procedures'
       WHEN 'FN' THEN 'Scalar Functions' WHEN 'IF' THEN 'Inline Table Functions' WHEN 'TF' THEN 'Table Functions'
       WHEN 'TR' THEN 'Triggers' WHEN 'PK' THEN 'Primary Keys' WHEN 'F' THEN 'Foreign Keys' WHEN 'UQ' THEN 'Unique Constraints'
       WHEN 'C' THEN 'Check Constraints' WHEN 'D' THEN 'Defaults' ELSE xtype END AS 'Object Type',
       COUNT(*) AS 'Count'
FROM sysobjects
GROUP BY xtype
ORDER BY 1
