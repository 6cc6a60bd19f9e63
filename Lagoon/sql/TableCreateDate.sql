SET NOCOUNT ON
SELECT crdate AS 'Creation date' FROM sysobjects WHERE name = '?' AND xtype IN ('U', 'V', 'P', 'FN', 'IF', 'TF')
