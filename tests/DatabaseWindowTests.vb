Imports Microsoft.Win32
Imports Lagoon

Public Class DatabaseWindowTests
    ''' <summary>
    ''' The main window, the database window under test and the node that holds the server's
    ''' databases; xUnit builds a new instance for each test, so each test gets its own windows.
    ''' </summary>
    Private ReadOnly main As frmMain
    Private ReadOnly w As frmDBbreakdown
    Private ReadOnly dbs As TreeNode

    Public Sub New()
        ' The first child of the server node is taken as the databases node; selecting it and then
        ' the node named StandIn.Db, each followed by DoEvents so the tree's selection handlers
        ' run, must leave exactly one frmDBbreakdown among the MDI children, or Single throws.
        Dim server As TreeNode = StandIn.MainWindow(main)
        dbs = server.Nodes(0)
        main.XTree.SelectedNode = dbs
        Application.DoEvents()
        main.XTree.SelectedNode = dbs.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = StandIn.Db)
        Application.DoEvents()
        w = main.MdiChildren.OfType(Of frmDBbreakdown).Single()
    End Sub

    ''' <summary>
    ''' Gives the list's items as their display strings in list order, so whole lists can be
    ''' compared with Assert.Equal.
    ''' </summary>
    Private Shared Function Items(ByVal list As CheckedListBox) As String()
        Return list.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
    End Function

    ''' <summary>
    ''' The grid must be bound to a DataSet whose DataMember names one of its tables; a name that is
    ''' not there gives Nothing from Tables and so a NullReferenceException here.
    ''' </summary>
    Private Shared Function Rows(ByVal dg As DataGrid) As DataRow()
        Return CType(dg.DataSource, DataSet).Tables(dg.DataMember).Rows.Cast(Of DataRow).ToArray()
    End Function

    ''' <summary>Opens master's database window too, whose queries run in master.</summary>
    Private Sub OpenMaster()
        ' Selecting master opens a second database window beside w, so two must now be open, while
        ' w still refers to the first.
        main.XTree.SelectedNode = dbs.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "master")
        Application.DoEvents()
        Assert.Equal(2, main.MdiChildren.OfType(Of frmDBbreakdown).Count())
    End Sub

    Private Sub ShowTab(ByVal tab As TabPage)
        ' Setting SelectedTab does not raise the form's Click handler, so the handler is invoked
        ' by reflection to do whatever a tab click does before a grid is read.
        w.TabControl1.SelectedTab = tab
        UI.Raise(w, "TabControl1_Click", w.TabControl1, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub OpensFromTheTreeAndListsTheObjectsOfEachKind()
        ' The Tag joins server and database with a backslash; the list starts on tables, and each
        ' radio button swaps it to that kind of object, each name given with its schema.
        Assert.Equal(StandIn.Server & "\" & StandIn.Db, w.Tag)
        Assert.Equal({"dbo.customers", "dbo.orders"}, Items(w.chkBoxRpt))
        w.rbViews.Checked = True
        Assert.Equal({"dbo.big_orders"}, Items(w.chkBoxRpt))
        w.rbProcs.Checked = True
        Assert.Equal({"dbo.add_customer"}, Items(w.chkBoxRpt))
        w.rbFunctions.Checked = True
        Assert.Equal({"dbo.order_count"}, Items(w.chkBoxRpt))
        ' Closing the window must take it out of the shared child list, which is then empty
        ' because it was the only child open.
        w.Close()
        Assert.Empty(Common.arrChildren)
        main.Close()
    End Sub

    <Fact>
    Public Sub ShowsCountsSizesRelationshipsAndObjects()
        ' The summary grid has one row per object kind, the kind's name in the first column and
        ' its count in the second; a repeated name would make ToDictionary throw.
        Dim counts = Rows(w.DataGrid1).ToDictionary(Function(r) CStr(r(0)), Function(r) CLng(r(1)))
        Assert.Equal(2L, counts("Tables"))
        Assert.Equal(1L, counts("Views"))
        Assert.Equal(1L, counts("Triggers"))
        Assert.Equal(1L, counts("Foreign Keys"))

        ShowTab(w.Tab_tblSizes)
        ' Each table is read as name and row count, such as customers:3, in the grid's order.
        Assert.Equal({"customers:3", "orders:2"}, Rows(w.DataGrid5).Select(Function(r) r("Table").ToString() & ":" & r("Rows").ToString()).ToArray())

        ShowTab(w.Tab_PK)
        Dim fk As DataRow = Rows(w.DataGrid4).Single()
        ' The one foreign key is orders.customer_id referring to customers.id; Single fails if the
        ' grid has none or several.
        Assert.Equal({"orders", "customer_id", "customers", "id"}, {fk("Table"), fk("Column"), fk("Primary Key Table"), fk("Primary Key Column")}.Select(Function(o) o.ToString()).ToArray())

        ShowTab(w.Tab_AllObjects)
        Assert.Contains("orders_audit", Rows(w.DataGrid6).Select(Function(r) r("Name").ToString()))
        ShowTab(w.Tab_Con)
        Assert.Contains("DF_customers_name", Rows(w.DataGrid3).Select(Function(r) r("Constraint").ToString()))
        ShowTab(w.Tab_idxstats)
        Assert.Contains("orders_customer", Rows(w.dgIdxStats).Select(Function(r) r("Index").ToString()))
        ShowTab(w.Tab_Logins)
        Assert.Contains(StandIn.Reader, Rows(w.DataGrid2).Select(Function(r) r("UserName").ToString()))
        main.Close()
    End Sub

    <Fact>
    Public Sub ReportsTheGrantsOfAPickedLoginAndRefusesAMissingPick()
        ShowTab(w.Tab_Perm)
        Using d As New Dialogs()
            ' With no login or object picked, the button only shows a message, which Dialogs
            ' answers with OK, and the permissions DataSet gets no table.
            w.btnRunRpt.PerformClick()
            Assert.Equal({"Please select a Login and Object!"}, d.Texts.ToArray())
        End Using
        Assert.Empty(CType(w.dgPermissions.DataSource, DataSet).Tables)
        Assert.Contains(StandIn.Reader, w.cboLogins.Items.Cast(Of String))
        w.cboLogins.SelectedItem = StandIn.Reader
        w.cboObjects.SelectedItem = "User Tables"
        w.btnRunRpt.PerformClick()
        Dim grants = Rows(w.dgPermissions).Select(Function(r) r("Object").ToString() & ":" & r("Permission").ToString()).ToArray()
        ' Every user table gets a row; orders, on which the login has no grant, appears with an
        ' empty permission.
        Assert.Equal({"customers:SELECT", "orders:"}, grants)
        main.Close()
    End Sub

    <Fact>
    Public Sub LetsTheFocusLeaveThePermissionsGridBeforeGenerate()
        ShowTab(w.Tab_Perm)
        ' Focus goes into the permissions grid and then to the login box; the grid must let it go
        ' so the box becomes the active control.
        w.dgPermissions.Select()
        w.cboLogins.Select()
        Assert.Same(w.cboLogins, w.ActiveControl)
        main.Close()
    End Sub

    Private Function GenerateBiographies() As String
        ' A Guid written as 32 hex digits in the folder name keeps each run's pages apart.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "bios" & Guid.NewGuid().ToString("N"))).FullName
        ShowTab(w.Tab_Bio)
        ' These registry options tell the form to save biographies and where, so the pages land in
        ' the new folder.
        Common.WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosave", "True")
        Common.WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosavepath", folder)
        ' Every item of the current list is checked, so a page is written for each.
        For i As Integer = 0 To w.chkBoxRpt.Items.Count - 1
            w.chkBoxRpt.SetItemChecked(i, True)
        Next
        ' The contents page is then opened with Process.Start, which Mono answers with a message.
        Using d As New Dialogs()
            w.btnGenerateRpt.PerformClick()
        End Using
        Return folder
    End Function

    <Fact>
    Public Sub WritesATableBiographyWithItsSections()
        Dim folder As String = GenerateBiographies()
        Dim toc As String = File.ReadAllText(folder & "/_Table_Of_Contents.htm")
        Assert.Contains("<a href='customers.htm'>", toc)
        Assert.Contains(StandIn.Db, toc)
        Assert.True(File.Exists(folder & "/DOGeneratorLogo.jpg"))
        Assert.True(File.Exists(folder & "/BioHelp.htm"))
        Dim customers As String = File.ReadAllText(folder & "/customers.htm")
        Assert.Contains("character varying", customers)
        Assert.Contains("customers_pkey", customers)
        Assert.Contains("DF_customers_name", customers)
        ' The customers page must show its column type as PostgreSQL names it, its key and default
        ' constraint, the text 'none' and the orders table that refers to it.
        Assert.Contains("'none'", customers)
        Assert.Contains(">orders<", customers)
        Dim orders As String = File.ReadAllText(folder & "/orders.htm")
        Assert.Contains("orders_audit", orders)
        Assert.Contains("customer_id", orders)
        Assert.Contains("big_orders", orders)
        main.Close()
    End Sub

    <Fact>
    Public Sub WritesBiographiesOfAllKindsAndRefusesNothingChecked()
        ShowTab(w.Tab_Bio)
        ' With All picked and nothing checked, generating only shows a message.
        w.rbAll.Checked = True
        Using d As New Dialogs()
            w.btnGenerateRpt.PerformClick()
            Assert.Equal({"No Items Checked!"}, d.Texts.ToArray())
        End Using
        ' The pages are then generated from w while master's window is open too, and must still
        ' cover this database's tables, view, procedure and function, each page with text from its
        ' definition.
        OpenMaster()
        Dim folder As String = GenerateBiographies()
        Dim toc As String = File.ReadAllText(folder & "/_Table_Of_Contents.htm")
        For Each page As String In {"customers", "orders", "big_orders", "add_customer", "order_count"}
            Assert.Contains("<a href='" & page & ".htm'>", toc)
        Next
        Assert.Contains("total", File.ReadAllText(folder & "/big_orders.htm"))
        Assert.Contains("INSERT INTO customers", File.ReadAllText(folder & "/add_customer.htm"))
        Assert.Contains("@c", File.ReadAllText(folder & "/order_count.htm"))
        main.Close()
    End Sub

    <Fact>
    Public Sub SavesAGridToHtmlWithItsLogo()
        ShowTab(w.Tab_AllObjects)
        ' The new window's tab grids are sized before the window holds them; that logs no error.
        Dim log As String = Common.sAppPAth & Common.errlogpath
        ' The log is deleted first, so an ExtendLastColumn error found later comes from maximizing
        ' and opening master's window.
        File.Delete(log)
        w.WindowState = FormWindowState.Maximized
        OpenMaster()
        Assert.DoesNotContain("ExtendLastColumn", If(File.Exists(log), File.ReadAllText(log), ""))
        ' The two message boxes are answered Yes, to save, then No, to not view the file.
        Using d As New Dialogs(DialogResult.Yes, DialogResult.No)
            UI.Raise(w, "DataGrid6_MouseDown", w.DataGrid6, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.Equal({"Save Contents to HTML?", "Do you want to view the file now?"}, d.Texts.ToArray())
        End Using
        Dim page As String = File.ReadAllText(Common.sAppPAth & Common.tempfolderpath & "/" & StandIn.Db & ".htm")
        Assert.Contains("<img src='DOGeneratorLogo.jpg'", page)
        Assert.Contains("<title>" & StandIn.Server & " - " & StandIn.Db & "- All Database Objects</title>", page)
        Assert.Contains(">orders_audit<", page)
        ' Two digits starting 0 or 1, a backslash, two digits starting 0 to 3, a backslash, a
        ' four-digit year starting 20 and a space must be on the page.
        Assert.Matches("[01]\d\\[0-3]\d\\20\d\d ", page)
        Assert.True(File.Exists(Common.sAppPAth & Common.tempfolderpath & "/DOGeneratorLogo.jpg"))
        main.Close()
    End Sub
End Class
