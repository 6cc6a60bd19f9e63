''' <summary>
''' The SQL Server stand-in that stubs/standin.sh starts, with the settings of stubs/standin.env
''' that the test command exports, and a test database made on it through psql.
''' </summary>
Friend Module StandIn
    Friend ReadOnly Server As String = "127.0.0.1"
    Friend ReadOnly SaPassword As String = Environment.GetEnvironmentVariable("STANDIN_SA_PASSWORD")
    Friend Const Db As String = "standin_test"
    Friend Const Reader As String = "standin_reader"

    ''' <summary>Runs SQL on the stand-in's PostgreSQL database as sa.</summary>
    Friend Sub Psql(ByVal sql As String)
        Dim psi As New ProcessStartInfo("psql", "-X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p " & Environment.GetEnvironmentVariable("STANDIN_PG_PORT") & " -U sa -d sqlserver")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("PGPASSWORD") = SaPassword
        psi.EnvironmentVariables("PGOPTIONS") = "-c client_min_messages=warning"
        Using p As Process = Process.Start(psi)
            p.StandardInput.Write(sql)
            p.StandardInput.Close()
            Dim err As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(err)
        End Using
    End Sub

    ''' <summary>Registers the stand-in for the main window, as registersql saves a SQL login.</summary>
    Friend Sub RegisterStandIn()
        File.WriteAllText(Lagoon.Common.sAppPAth & "/c7f/odregsvr.odx", Server)
        File.WriteAllText(Lagoon.Common.sAppPAth & "/c7f/lconfig_" & Server & ".c7f", Server & "~sa~False")
        File.WriteAllText(Lagoon.Common.sAppPAth & "/c7f/pconfig_" & Server & ".c7f", Lagoon.Common.EncryptPwd(SaPassword))
    End Sub

    ''' <summary>Starts the main window with the stand-in registered and returns its server node.</summary>
    Friend Function MainWindow(ByRef f As Lagoon.frmMain) As TreeNode
        MakeTestDatabase()
        RegisterStandIn()
        f = New Lagoon.frmMain
        f.Show()
        Application.DoEvents()
        Return f.XTree.Nodes(0).Nodes(0)
    End Function

    Private made As Boolean

    ''' <summary>Makes the test database once: two tables joined by a key, an index, a default, a
    ''' trigger, a view, a procedure, a function and a grant to a second login.</summary>
    Friend Sub MakeTestDatabase()
        If made Then Exit Sub
        Psql("DROP SCHEMA IF EXISTS " & Db & " CASCADE; CREATE SCHEMA " & Db & "; SET search_path TO " & Db & ";" & _
             "CREATE TABLE customers (id int PRIMARY KEY, name varchar(40) NOT NULL DEFAULT 'none');" & _
             "CREATE TABLE orders (id int PRIMARY KEY, customer_id int REFERENCES customers(id), total numeric(10,2));" & _
             "CREATE INDEX orders_customer ON orders (customer_id);" & _
             "INSERT INTO customers VALUES (1, 'Ann'), (2, 'Bob'), (3, 'Cy');" & _
             "INSERT INTO orders VALUES (10, 1, 250.50), (11, 2, 20);" & _
             "CREATE VIEW big_orders AS SELECT id, total FROM orders WHERE total > 100;" & _
             "CREATE PROCEDURE add_customer(p_id int, p_name varchar) LANGUAGE sql AS $$INSERT INTO customers VALUES (p_id, p_name)$$;" & _
             "CREATE FUNCTION order_count(c int) RETURNS bigint LANGUAGE sql AS $$SELECT count(*) FROM orders WHERE customer_id = c$$;" & _
             "CREATE FUNCTION stamp() RETURNS trigger LANGUAGE plpgsql AS $$BEGIN RETURN NEW; END$$;" & _
             "CREATE TRIGGER orders_audit AFTER INSERT OR UPDATE ON orders FOR EACH ROW EXECUTE FUNCTION stamp();" & _
             "DO $$BEGIN CREATE ROLE " & Reader & " LOGIN PASSWORD 'reader-1'; EXCEPTION WHEN duplicate_object THEN NULL; END$$;" & _
             "GRANT USAGE ON SCHEMA " & Db & " TO " & Reader & "; GRANT SELECT ON customers TO " & Reader & ";")
        made = True
    End Sub
End Module
