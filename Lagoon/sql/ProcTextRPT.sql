SET NOCOUNT ON
SELECT text FROM syscomments WHERE id = OBJECT_ID('?') ORDER BY colid
