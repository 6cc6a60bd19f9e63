EXEC sp_helpindex '?'
