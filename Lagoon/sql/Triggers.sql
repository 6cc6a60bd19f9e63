SET NOCOUNT ON
SELECT name AS 'Trigger_name', OBJECTPROPERTY(id, 'ExecIsDeleteTrigger') AS 'For Delete',
       OBJECTPROPERTY(id, 'ExecIsInsertTrigger') AS 'For Insert', OBJECTPROPERTY(id, 'ExecIsUpdateTrigger') AS 'For Update'
FROM sysobjects WHERE xtype = 'TR' AND parent_obj = OBJECT_ID('?')
ORDER BY name
