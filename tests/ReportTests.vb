Imports System.Data.SqlClient
Imports Lagoon

''' <summary>
''' xUnit makes a new instance for each test, so every test gets its own main window from
''' StandIn.MainWindow. That call makes the test database once, writes the registration files and
''' returns the first server node under the tree's root. Every test ends with main.Close(), so
''' windows do not pile up between tests.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' Assigned only through the ByRef argument of StandIn.MainWindow in the constructor, which a
    ''' ReadOnly field allows there.
    ''' </summary>
    Private ReadOnly main As frmMain
    Private ReadOnly server As TreeNode

    Public Sub New()
        server = StandIn.MainWindow(main)
    End Sub

    ''' <summary>Opens a report from its node, as a click on it does.</summary>
    Private Function Open(ByVal name As String) As frmGridChild
        ' First throws when no report node has this exact text, and DoEvents then lets the
        ' selection handler open the grid child.
        main.XTree.SelectedNode = server.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = name)
        Application.DoEvents()
        ' The child is found by its Tag, which must be the server and report name joined by a
        ' backslash. Single throws if a child with the same Tag is still open, which is why the
        ' first test closes g before opening that report again.
        Return main.MdiChildren.OfType(Of frmGridChild).Single(Function(g) CStr(g.Tag) = StandIn.Server & "\" & name)
    End Function

    Private Function Rows(ByVal g As frmGridChild) As DataRow()
        ' DataGrid1 is read through UI.Member, and its DataSource must be a DataSet holding the
        ' table named by DataMember, or the casts fail.
        Dim dg As DataGrid = CType(UI.Member(g, "DataGrid1"), DataGrid)
        Return CType(dg.DataSource, DataSet).Tables(dg.DataMember).Rows.Cast(Of DataRow).ToArray()
    End Function

    Private Function Column(ByVal g As frmGridChild, ByVal name As String) As String()
        ' Cells come back in row order as strings, and a DBNull cell becomes an empty string.
        Return Rows(g).Select(Function(r) r(name).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub ListsObjectsAddedInTheLastNHours()
        ' report_old's creation time is set three hours back, so with the dialog answering 2 hours
        ' it falls outside the window while report_new stays inside it.
        StandIn.Psql("SET search_path TO " & StandIn.Db & "; DROP TABLE IF EXISTS report_new, report_old; CREATE TABLE report_new (id int); " & _
                     "CREATE TABLE report_old (id int); UPDATE dbo.object_created SET crdate = localtimestamp - interval '3 hours' " & _
                     "WHERE objid = 'report_old'::regclass;")
        Dim g As frmGridChild
        Using d As New Dialogs("2")
            g = Open("Objects Added in the Last N'Hours")
            Assert.Equal({"Objects added in the last how many hours?"}, d.Texts.ToArray())
        End Using
        ' The other tests count the test database's tables.
        StandIn.Psql("DROP TABLE " & StandIn.Db & ".report_new, " & StandIn.Db & ".report_old;")
        ' Each row is keyed as Database:Object, for example standin_test:report_new, so the new
        ' table must be listed under the test schema.
        Assert.Contains(StandIn.Db & ":report_new", Rows(g).Select(Function(r) r("Database").ToString() & ":" & r("Object").ToString()))
        Assert.DoesNotContain("report_old", Column(g, "Object"))
        g.Close()
        ' An answer of 0 must not list anything; the report instead returns one row whose first
        ' cell is "Input param is null".
        Using d As New Dialogs("0")
            g = Open("Objects Added in the Last N'Hours")
        End Using
        Assert.Equal("Input param is null", Rows(g).Single()(0))
        main.Close()
    End Sub

    <Fact>
    Public Sub ListsFailedAndScheduledJobsAndFinishedBackups()
        ' Truncating the four msdb tables leaves only these rows. The job has one failed run
        ' (run_status 0, "disk full") and one successful run (run_status 1). The backups are one
        ' finished type D backup and one type L backup with no finish time, so each report below
        ' must yield exactly one value.
        StandIn.Psql("TRUNCATE msdb.sysjobhistory, msdb.sysjobschedules, msdb.backupset, msdb.sysjobs;" & _
                     "INSERT INTO msdb.sysjobs (job_id, name) VALUES (1, 'nightly load');" & _
                     "INSERT INTO msdb.sysjobschedules (job_id, name, next_run_date, next_run_time) VALUES (1, 'every night', 20261216, 10000);" & _
                     "INSERT INTO msdb.sysjobhistory (job_id, step_id, step_name, run_status, run_date, run_time, message) VALUES " & _
                     "(1, 1, 'load', 0, 20261214, 10000, 'disk full'), (1, 1, 'load', 1, 20261215, 10000, 'done');" & _
                     "INSERT INTO msdb.backupset (database_name, type, backup_start_date, backup_finish_date, backup_size) VALUES " & _
                     "('" & StandIn.Db & "', 'D', '2026-12-14 01:00', '2026-12-14 01:05', 1024), ('" & StandIn.Db & "', 'L', '2026-12-15 01:00', NULL, NULL);")
        Assert.Equal({"disk full"}, Column(Open("Failed Jobs"), "Message"))
        Assert.Equal({"every night"}, Column(Open("Scheduled Jobs"), "Schedule"))
        ' Only the finished backup may appear, and its type D must be shown as "Full".
        Assert.Equal({"Full"}, Column(Open("Last 500 Backups"), "Type"))
        main.Close()
    End Sub

    <Fact>
    Public Sub ShowsTheServersRealSettingsVersionAndAttributes()
        ' run_value is compared with what SHOW max_connections returns over a direct
        ' SqlConnection, so the report must show the live setting rather than a fixed value.
        Dim settings As DataRow = Rows(Open("SQL Server Properties")).Single(Function(r) r("name").ToString() = "max_connections")
        Dim maxConnections As String
        Using c As New SqlConnection("Data Source=127.0.0.1;User ID=sa;Password=" & StandIn.SaPassword)
            c.Open()
            maxConnections = CStr(New SqlCommand("SHOW max_connections", c).ExecuteScalar())
        End Using
        Assert.Equal(maxConnections, settings("run_value"))
        Assert.Contains("PostgreSQL", Column(Open("SQL Server Version Info"), "Character_Value"))
        ' The row whose first cell is 500 must have a third cell starting with "8.00.".
        Assert.StartsWith("8.00.", Rows(Open("SQL Server Attribute Settings")).Single(Function(r) CInt(r(0)) = 500)(2).ToString())
        Assert.Contains("max_connections", Column(Open("Analysis Report"), "Setting"))
        main.Close()
    End Sub

    <Fact>
    Public Sub ShowsTheDatabasesSizesLogsAgesStatusIoAndCache()
        Assert.Contains(StandIn.Db, Column(Open("Database Sizes"), "Database"))
        Assert.Contains(StandIn.Db, Column(Open("Transaction Log Sizes"), "Database Name"))
        Assert.Contains(StandIn.Db, Column(Open("Database Ages"), "Database"))
        Assert.Equal("ONLINE", Rows(Open("Database Status")).Single(Function(r) r("Database").ToString() = StandIn.Db)("Status"))
        Assert.Contains(StandIn.Db, Column(Open("Database IO Statistics"), "Database"))
        Assert.Contains("Table", Column(Open("Cache Statistics"), "Object Type"))
        Assert.Contains("sysjobs", Column(Open("Objects in Cache"), "Object"))
        main.Close()
    End Sub

    <Fact>
    Public Sub FollowsAnotherConnectionsStatementsLivePausesAndTurnsBlack()
        Dim g As frmGridChild = Open("InputBuffer Snapshot")
        ' A fresh GUID means only this run's statement can match in the buffer.
        Dim marker As String = "marker-" & Guid.NewGuid().ToString("N")
        ' Pooling=false makes this a separate session whose physical connection ends when it is
        ' disposed.
        Using other As New SqlConnection("Data Source=127.0.0.1;User ID=sa;Password=" & StandIn.SaPassword & ";Pooling=false")
            other.Open()
            Call New SqlCommand("SELECT '" & marker & "' AS probe", other).ExecuteScalar()
            ' Timer1_Tick is raised directly, so the test does not wait on the timer's interval.
            UI.Raise(g, "Timer1_Tick", g.Timer1, EventArgs.Empty)
            Application.DoEvents()
            Assert.Contains(Column(g, "InputBuffer"), Function(s) s.Contains(marker))
            Assert.True(g.Timer1.Enabled)
            ' btn_Click toggles: the first click stops the timer and marks the caption as paused,
            ' and the second click starts the timer again.
            UI.Raise(g, "btn_Click", UI.Member(g, "btn"), EventArgs.Empty)
            Assert.False(g.Timer1.Enabled)
            Assert.Equal("Incoming SQL Statements (Paused!)", CType(UI.Member(g, "DataGrid1"), DataGrid).CaptionText)
            UI.Raise(g, "btn_Click", UI.Member(g, "btn"), EventArgs.Empty)
            Assert.True(g.Timer1.Enabled)
            ' Checking the box must turn both the grid's background colour and its back colour
            ' black.
            CType(UI.Member(g, "chkBlackMode"), CheckBox).Checked = True
            Assert.Equal(Color.Black, CType(UI.Member(g, "DataGrid1"), DataGrid).BackgroundColor)
            Assert.Equal(Color.Black, CType(UI.Member(g, "DataGrid1"), DataGrid).BackColor)
        End Using
        main.Close()
    End Sub

    <Fact>
    Public Sub LetsTheFocusLeaveTheGridBeforeTheFirstRefresh()
        Dim g As frmGridChild = Open("InputBuffer Snapshot")
        ' Both Select calls happen before any timer tick has refreshed the grid, and the focus
        ' must still reach btn.
        CType(UI.Member(g, "DataGrid1"), DataGrid).Select()
        CType(UI.Member(g, "btn"), Button).Select()
        Assert.Same(UI.Member(g, "btn"), g.ActiveControl)
        main.Close()
    End Sub

    <Fact>
    Public Sub WritesConnectionStatisticsToTheDataFileAndAReport()
        Dim marker As String = "marker-" & Guid.NewGuid().ToString("N")
        Using other As New SqlConnection("Data Source=127.0.0.1;User ID=sa;Password=" & StandIn.SaPassword & ";Pooling=false")
            other.Open()
            ' The line feed between the marker and "AS probe" must survive into the report; the
            ' pattern allows any characters between them except '<', so an HTML tag there would
            ' fail the match.
            Call New SqlCommand("SELECT '" & marker & "'" & vbLf & "AS probe", other).ExecuteScalar()
            ' The report is then opened with Process.Start, which Mono answers with a message.
            Using d As New Dialogs()
                main.XTree.SelectedNode = server.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Connection Statistics")
                Application.DoEvents()
            End Using
        End Using
        ' The data file and the report are both read from paths under sAppPAth.
        Assert.Contains(marker, File.ReadAllText(Common.sAppPAth & Common.ds3FilePath))
        Dim report As String = File.ReadAllText(Common.sAppPAth & Common.cnnstatspath)
        Assert.Contains("User Connection Statistics", report)
        Assert.Matches(marker & "[^<]*AS probe", report)
        Assert.Contains("<img src='ReportGeneratorLogo.jpg'", report)
        main.Close()
    End Sub
End Class
