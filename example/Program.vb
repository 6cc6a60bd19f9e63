' The four libraries at work: encrypt and decrypt a password, keep the connection settings in an
' XML file, and query the server through SQLDSx and spidmon.
' Run: bash stubs/standin.sh, then: dotnet build example && mono example/bin/Debug/net48/Example.exe
Module Program
    Sub Main()
        Dim password As String = Environment.GetEnvironmentVariable("STANDIN_SA_PASSWORD")
        ' Without STANDIN_SA_PASSWORD in the environment, the fixed fallback password is the one
        ' encrypted and stored.
        If password Is Nothing Then password = "StandIn-sa-1"

        Dim ivy As New IvyEN.IvyEncrypt.IvyEn
        ivy.PasswordKey = "example key"
        Dim secret As String = ivy.Text2Encrypt(password)
        Console.WriteLine("Encrypted password: " & secret)

        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "example-settings.xml")
        ' The settings file is created holding only an empty configuration element before
        ' CfgReader opens it, and each run overwrites it.
        IO.File.WriteAllText(file, "<configuration />")
        Dim cfg As New XMLCfgFile.CfgReader(file)
        cfg.ConfigFileName = "connection"
        cfg.SQLServer = "127.0.0.1"
        cfg.Database = "master"
        cfg.Login = "sa"
        cfg.Password = secret
        cfg.UseWinAuth = False
        cfg.WriteConfigFile()

        ' A second reader on the same file reads back the saved settings; the pwd entry holds the
        ' encrypted text, so it is decrypted with the same key before SQLDSx gets it.
        Dim saved As New XMLCfgFile.CfgReader(file)
        ivy.PasswordKey = "example key"
        Dim sql As New SQLDS.SQLDSx
        sql.SQLServer = saved.GetConfigInfo("connection", "svr", "")
        sql.SQLDatabase = saved.GetConfigInfo("connection", "db", "")
        sql.Login = saved.GetConfigInfo("connection", "uid", "")
        sql.Password = ivy.Text2Decrypt(saved.GetConfigInfo("connection", "pwd", ""))
        Console.WriteLine("Databases (SQLDSx): " & sql.SendQueryReturnString("dbs", "SELECT name + ' ' FROM master..sysdatabases ORDER BY name"))

        Using mon As New spidmonitor.spidmon(sql.SQLServer, "master", False, sql.Login, sql.Password)
            Dim ds As DataSet = mon.GetDataSet("SELECT attribute_value FROM master.dbo.spt_server_info WHERE attribute_id = 500")
            ' The table is looked up by the name SPIDS, and only the first column of its first row
            ' is printed.
            Console.WriteLine("Server version (spidmon): " & ds.Tables("SPIDS").Rows(0)(0).ToString())
        End Using
    End Sub
End Module
