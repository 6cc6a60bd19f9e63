''' <summary>
''' Description texts shown on each report panel. Friend keeps them inside this assembly. The
''' backslash in "I\O" is a literal character, because Visual Basic strings have no escape
''' sequences.
''' </summary>
Module QueryDef

#Region "Summary Panel"
    'Summary.aspx - (Displayed on 'Summary' tab) Analysis Report
    Friend Const sAnalysisReport As String = "Checks configuration settings against Microsoft's suggested settings."

    'DBInfo.aspx - (Displayed on 'SQL Server Information' | 'DB Information' tab) Database Information
    Friend Const ssp_configure As String = "Results of the master.dbo.sp_configure system stored procedure"

    'DBInfo.aspx - (Displayed on 'SQL Server Information' | 'DB Information' tab) Database Information
    Friend Const sSQLVersionInfo As String = "Results of the master.dbo.xp_msver of the extended stored procedure"

    'DBInfo.aspx - (Displayed on 'SQL Server Information' | 'DB Information' tab) Database Information
    Friend Const sAttributeSettings As String = "Results of the master.dbo.sp_server_info of the stored procedure"

    'DBInfo.aspx - (Displayed on 'SQL Server Information' | 'DB Information' tab) Database Information
    Friend Const sScheduledJobs As String = "Jobs that are scheduled on this SQL Server"

#End Region

    'Cache.aspx | 'Summary.aspx - (Displayed on the 'Objects| Cache' tab) Loaded Objects |
    Friend Const sCacheStats As String = "Displays statistical information about the objects currently in the buffer cache"


    'Cache.aspx | 'Summary.aspx - (Displayed on the 'Objects| Cache' tab) Loaded Objects |
    Friend Const sObjectsInCache As String = "Objects found in the buffer cache"

    'DB_IO.aspx - (Displayed on the 'Objects| DB IO' tab)   I\O 
    Friend Const sDBIO As String = "I\O information for each database. The 'Percent of Total I\O' represents the percent of I\O compared to all databases."

    'Summary.aspx - (Displayed on the 'Objects| DB-IO' tab)
    Friend Const sObjectsAdded As String = "Displays any data objects added to this SQL Server in the last N' hours."

End Module
