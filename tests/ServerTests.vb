Imports Lagoon
Imports spidmonitor
Imports SQLDS

Public Class SpidmonTests

    <Fact>
    Public Sub FetchesRowsAsSpidsWithASqlLoginAndAWindowsLogin()
        StandIn.MakeTestDatabase()
        ' A SQL login passes False and the credentials, while the Windows login below passes True
        ' and no credentials.
        Using m As New spidmon(StandIn.Server, StandIn.Db, False, "sa", StandIn.SaPassword)
            Dim ds As DataSet = m.GetDataSet("SELECT name, id FROM customers ORDER BY id")
            ' Whatever the query, results land in a table named SPIDS, with rows in the query's
            ' order.
            Assert.Equal({"Ann", "Bob", "Cy"}, ds.Tables("SPIDS").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))).ToArray())
            Assert.Equal(1, ds.Tables("SPIDS").Rows(0)("id"))
        End Using
        Using m As New spidmon(StandIn.Server, StandIn.Db, True)
            Dim ds As DataSet = m.GetDataSet("SELECT current_user AS who, count(*) AS n FROM orders")
            ' With Windows login, current_user must be the role named by STANDIN_WINDOWS_ROLE, and
            ' a successful query leaves ErrorCode empty.
            Assert.Equal(Environment.GetEnvironmentVariable("STANDIN_WINDOWS_ROLE"), ds.Tables("SPIDS").Rows(0)("who"))
            Assert.Equal(2L, ds.Tables("SPIDS").Rows(0)("n"))
            Assert.Equal("", m.ErrorCode)
        End Using
        Dim after As String = Nothing
        ' The Using block is empty, so only the constructor and Dispose run on this thread.
        Dim caller As New Threading.Thread(Sub()
                                                Using m As New spidmon(StandIn.Server, StandIn.Db, False, "sa", StandIn.SaPassword)
                                                End Using
                                                With Threading.Thread.CurrentThread
                                                    after = .CurrentCulture.Name & " " & .Priority.ToString() & " " & .IsBackground.ToString()
                                                End With
                                            End Sub)
        caller.CurrentCulture = New Globalization.CultureInfo("de-DE")
        caller.Start()
        caller.Join()
        ' The thread starts as de-DE, Normal priority and foreground, so any change that spidmon
        ' leaves on the calling thread shows in this string.
        Assert.Equal("de-DE Normal False", after)
    End Sub

    <Fact>
    Public Sub LeavesTheFailureInErrorCode()
        ' A failed login does not throw: the message is left in ErrorCode and GetDataSet returns
        ' Nothing.
        Using m As New spidmon(StandIn.Server, "master", False, "sa", "wrong")
            Assert.StartsWith("Login failed for user 'sa'.", m.ErrorCode)
            Assert.Null(m.GetDataSet("SELECT 1"))
        End Using
        Using m As New spidmon(StandIn.Server, "master", False, "sa", StandIn.SaPassword)
            ' A failing query likewise returns Nothing and leaves a message naming the missing
            ' table.
            Assert.Null(m.GetDataSet("SELECT * FROM no_such_table"))
            Assert.Contains("no_such_table", m.ErrorCode)
        End Using
    End Sub
End Class

Public Class SqldsTests
    ''' <summary>
    ''' Every SQLDSx gets its own error log file in the temp folder, so a log read later holds only
    ''' that instance's entries.
    ''' </summary>
    Private Function Connect(ByVal windows As Boolean) As SQLDSx
        Dim q As New SQLDSx
        q.SQLServer = StandIn.Server
        q.SQLDatabase = StandIn.Db
        q.UseWinAuth = windows
        q.Login = "sa"
        q.Password = StandIn.SaPassword
        q.ErrorLogPath = Path.Combine(Path.GetTempPath(), "sqlds" & Guid.NewGuid().ToString("N") & ".txt")
        Return q
    End Function

    <Fact>
    Public Sub ReturnsADataSetWithASqlLoginAndAWindowsLogin()
        StandIn.MakeTestDatabase()
        ' The first argument names the result table, and ordering by id puts order 10 (total
        ' 250.50) first.
        Dim ds As DataSet = Connect(False).SendQueryReturnDataSet("orders", "SELECT id, total FROM orders ORDER BY id")
        Assert.Equal(2, ds.Tables("orders").Rows.Count)
        Assert.Equal(250.5, ds.Tables("orders").Rows(0)("total"))
        ' Of the two orders only order 11, with total 20, is under 100.
        ds = Connect(True).SendQueryReturnDataSet("orders", "SELECT id FROM orders WHERE total < 100", "5")
        Assert.Equal(11, ds.Tables("orders").Rows(0)("id"))
    End Sub

    <Fact>
    Public Sub ReturnsTheFirstColumnJoinedOrXWhenEmpty()
        StandIn.MakeTestDatabase()
        Dim q As SQLDSx = Connect(False)
        ' First-column values are joined with no separator: Ann, Bob and Cy give "AnnBobCy".
        Assert.Equal("AnnBobCy", q.SendQueryReturnString("names", "SELECT name FROM customers ORDER BY id"))
        ' Customer ids only go up to 3, so no row matches and the result is "x".
        Assert.Equal("x", q.SendQueryReturnString("names", "SELECT name FROM customers WHERE id > 99", "5"))
    End Sub

    <Fact>
    Public Sub WritesAFailedQueryToTheErrorLog()
        Dim q As SQLDSx = Connect(False)
        Using d As New Dialogs()
            ' A failing query returns Nothing and shows exactly one dialog, while the log must
            ' name the error number, the table and SQLDSx:SendQueryReturnDataSet.
            Assert.Null(q.SendQueryReturnDataSet("bad", "SELECT * FROM no_such_table"))
            Assert.Single(d.Texts)
        End Using
        Assert.Equal("198", q.ErrorCode)
        Dim log As String = File.ReadAllText(q.ErrorLogPath)
        Assert.Contains("ErrNum:208", log)
        Assert.Contains("no_such_table", log)
        Assert.Contains("SQLDSx:SendQueryReturnDataSet", log)
    End Sub
End Class

Public Class RegisterServerTests

    ''' <summary>
    ''' Fills the form, clicks Save with the given dialog answers queued, and returns every dialog
    ''' text shown.
    ''' </summary>
    Private Function Register(ByVal f As registersql, ByVal login As String, ByVal password As String, ByVal windows As Boolean, ByVal ParamArray answers() As Object) As List(Of String)
        Using d As New Dialogs(answers)
            f.chkWinAuth.Checked = windows
            f.txtServer.Text = StandIn.Server
            f.txtUID.Text = login
            f.txtPassword.Text = password
            f.btnSave.PerformClick()
            Return d.Texts
        End Using
    End Function

    <Fact>
    Public Sub TestsSavesRecallsAndRemovesAServer()
        ' Emptying the c7f folder, including the files RegisterStandIn writes, comes before
        ' ReadInConfig so the form starts with no registered server.
        For Each f As String In Directory.GetFiles(Common.sAppPAth & "/c7f")
            File.Delete(f)
        Next
        Common.ReadInConfig()
        Dim reg As New registersql
        reg.Show()
        Application.DoEvents()

        ' A wrong password is refused with a single message and nothing is listed.
        Assert.Equal({"Login failed for sa"}, Register(reg, "sa", "wrong", False).ToArray())
        Assert.Empty(reg.ListBox1.Items)
        Assert.Empty(Register(reg, "sa", StandIn.SaPassword, False))
        Assert.Equal({StandIn.Server}, reg.ListBox1.Items.Cast(Of String).ToArray())
        ' The connection record joins server, login and Windows flag with "~". The password file
        ' must not hold the password in plain text, although ReadPasswordInfo gives it back.
        Assert.Equal(StandIn.Server & "~sa~False", Common.ReadConnectionInfo(StandIn.Server))
        Assert.Equal(StandIn.SaPassword, Common.ReadPasswordInfo(StandIn.Server))
        Assert.NotEqual(StandIn.SaPassword, File.ReadAllText(Common.sAppPAth & "/c7f/pconfig_" & StandIn.Server & ".c7f").Trim())

        reg.ListBox1.SelectedIndex = 0
        ' Clicking the listed entry loads its saved login and password back into the text boxes.
        UI.Raise(reg, "ListBox1_Click", reg.ListBox1, EventArgs.Empty)
        Assert.Equal("sa", reg.txtUID.Text)
        Assert.Equal(StandIn.SaPassword, reg.txtPassword.Text)

        Using d As New Dialogs(DialogResult.Yes)
            reg.btnClose.PerformClick()
        End Using
        ' Closing with Yes writes the server list, which here is only this server's name.
        Assert.Equal(StandIn.Server, File.ReadAllText(Common.sAppPAth & Common.odregfilepath))

        reg = New registersql
        reg.Show()
        Application.DoEvents()
        Assert.Equal({"SQL Server already exists. Do you wish to overwrite this entry?"}, Register(reg, "", "", True, DialogResult.Yes).ToArray())
        Assert.Equal(StandIn.Server & "~~True", Common.ReadConnectionInfo(StandIn.Server))
        reg.ListBox1.SelectedIndex = 0
        UI.Raise(reg, "ListBox1_Click", reg.ListBox1, EventArgs.Empty)
        Assert.True(reg.chkWinAuth.Checked)
        Using d As New Dialogs(DialogResult.Yes)
            reg.btnRemove.PerformClick()
        End Using
        Assert.Empty(reg.ListBox1.Items)
        Using d As New Dialogs(DialogResult.Yes)
            reg.btnClose.PerformClick()
        End Using
        Dim main As New frmMain
        main.Show()
        ' After removal and close, a new main window must show no server under its root node.
        Assert.Empty(main.XTree.Nodes(0).Nodes)
        main.Close()
    End Sub

    <Fact>
    Public Sub RefusesAMissingServerOrLogin()
        Dim reg As New registersql
        reg.Show()
        Application.DoEvents()
        ' An empty server is refused first. Then, with SQL auth and no login, the second message
        ' appears, and both are checked in that order.
        Using d As New Dialogs()
            reg.txtServer.Text = ""
            reg.btnSave.PerformClick()
            reg.txtServer.Text = StandIn.Server
            reg.chkWinAuth.Checked = False
            reg.txtUID.Text = ""
            reg.btnSave.PerformClick()
            Assert.Equal({"Please provide a SQL Server!", "Please provide a login or use Windows Authorization"}, d.Texts.ToArray())
        End Using
        reg.Close()
    End Sub
End Class

