' SQL Server stand-in (stub): a server on 127.0.0.1 that speaks SQL Server's wire protocol
' (TDS 7.4) and answers from PostgreSQL. It is not SQL Server; it does what this project's client
' code needs. Started and stopped by stubs/standin.sh; the settings come from the environment:
'   STANDIN_PORT         the port to listen on (1433)
'   STANDIN_PG           the PostgreSQL connection, without a login (Host=127.0.0.1;Port=54330;Database=sqlserver)
'   STANDIN_SA_PASSWORD  the password of the PostgreSQL login sa, used for Windows logins
'   STANDIN_WINDOWS_ROLE the PostgreSQL role that a Windows login is served as (sa)
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks

Module Program
    Friend PgConnection As String
    Friend SaPassword As String
    Friend WindowsRole As String

    Private Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        If String.IsNullOrEmpty(value) Then Return fallback
        Return value
    End Function

    Sub Main()
        Dim port As Integer = CInt(Setting("STANDIN_PORT", "1433"))
        PgConnection = Setting("STANDIN_PG", "Host=127.0.0.1;Port=54330;Database=sqlserver")
        SaPassword = Setting("STANDIN_SA_PASSWORD", "")
        WindowsRole = Setting("STANDIN_WINDOWS_ROLE", "sa")
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Task.Run(Sub() Call New TdsConnection(client).Run())
        Loop
    End Sub
End Module
