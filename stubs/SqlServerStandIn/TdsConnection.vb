' SQL Server stand-in (stub): one client connection. Reads TDS messages, answers PRELOGIN and
' LOGIN7, runs SQL batches on PostgreSQL and sends their results back as TDS tokens.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Friend Class TdsConnection
    Private Const TdsReply As Byte = &H4
    Private Const DoneMore As Short = &H1
    Private Const DoneError As Short = &H2
    Private Const DoneCount As Short = &H10
    Private Const DoneAttention As Short = &H20
    ' LCID 1033, case-insensitive sort; sent with the collation change and every NVARCHAR column.
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private pg As NpgsqlConnection
    Private database As String
    Private packetSize As Integer = 4096

    Friend Sub New(ByVal client As TcpClient)
        Me.client = client
        net = client.GetStream()
    End Sub

    Friend Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg() As Byte = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12
                        Send(PreloginReply())
                    Case &H10
                        If Not Login(msg) Then Exit Do
                    Case &H1
                        Send(RunBatch(Encoding.Unicode.GetString(msg, BitConverter.ToInt32(msg, 0), msg.Length - BitConverter.ToInt32(msg, 0))))
                    Case &H6
                        Dim w As New TokenWriter
                        w.Done(DoneAttention, 0, 0)
                        Send(w.ToArray())
                    ' Any other message type, RPC requests included, gets error 50000 in this
                    ' stub, whereas SQL Server runs remote procedure calls sent as RPC messages.
                    Case Else
                        Dim w As New TokenWriter
                        w.ErrorToken(50000, 16, "The stand-in does not take TDS message type " & type & ".")
                        w.Done(DoneError, 0, 0)
                        Send(w.ToArray())
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            client.Close()
        End Try
    End Sub

    ''' <summary>Reads packets up to the one marked end of message; Nothing when the client is gone.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header, 8) Then Return Nothing
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3)
            Dim part(length - 9) As Byte
            If Not ReadExactly(part, length - 8) Then Return Nothing
            body.Write(part, 0, part.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal buffer() As Byte, ByVal count As Integer) As Boolean
        Dim got As Integer = 0
        Do While got < count
            Dim n As Integer = net.Read(buffer, got, count - got)
            If n = 0 Then Return False
            got += n
        Loop
        Return True
    End Function

    Private Sub Send(ByVal payload() As Byte)
        Dim room As Integer = packetSize - 8
        Dim offset As Integer = 0
        Dim id As Byte = 1
        Do
            Dim size As Integer = Math.Min(room, payload.Length - offset)
            Dim last As Boolean = offset + size >= payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = TdsReply
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            ' Bytes 4 and 5 of every packet header, the SPID, stay zero in this stub, whereas SQL
            ' Server puts the session's process id there.
            packet(6) = id
            Buffer.BlockCopy(payload, offset, packet, 8, size)
            net.Write(packet, 0, packet.Length)
            offset += size
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS, then their data.</summary>
    Private Shared Function PreloginReply() As Byte()
        Dim data()() As Byte = {New Byte() {8, 0, 0, 194, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim ms As New MemoryStream
        Dim offset As Integer = data.Length * 5 + 1
        For i As Integer = 0 To data.Length - 1
            ms.WriteByte(CByte(i))
            ms.WriteByte(CByte(offset >> 8))
            ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0)
            ms.WriteByte(CByte(data(i).Length))
            offset += data(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each d As Byte() In data
            ms.Write(d, 0, d.Length)
        Next
        Return ms.ToArray()
    End Function

    Private Shared Function LoginString(ByVal msg() As Byte, ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, at), BitConverter.ToUInt16(msg, at + 2) * 2)
    End Function

    ''' <summary>
    ''' A SQL login opens PostgreSQL as that login, so PostgreSQL checks the password; a Windows
    ''' login (an SSPI token) is served as the role that STANDIN_WINDOWS_ROLE names.
    ''' </summary>
    Private Function Login(ByVal msg() As Byte) As Boolean
        packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(msg, 8)))
        Dim host As String = LoginString(msg, 36)
        Dim user As String = LoginString(msg, 40)
        Dim program As String = LoginString(msg, 48)
        database = LoginString(msg, 68)
        ' Any non-empty SSPI token is taken as a Windows login here, without checking it or
        ' answering with an SSPI token, unlike SQL Server, which authenticates the token through
        ' SSPI.
        Dim windows As Boolean = BitConverter.ToUInt16(msg, 80) > 0
        Dim w As New TokenWriter
        Dim csb As New NpgsqlConnectionStringBuilder(PgConnection)
        If windows Then
            csb.Username = "sa"
            csb.Password = SaPassword
        Else
            Dim pwd(BitConverter.ToUInt16(msg, 46) * 2 - 1) As Byte
            Array.Copy(msg, BitConverter.ToUInt16(msg, 44), pwd, 0, pwd.Length)
            For i As Integer = 0 To pwd.Length - 1
                Dim b As Integer = pwd(i) Xor &HA5
                pwd(i) = CByte(((b And &HF) << 4) Or (b >> 4))
            Next
            csb.Username = user
            csb.Password = Encoding.Unicode.GetString(pwd)
        End If
        Try
            pg = New NpgsqlConnection(csb.ConnectionString)
            pg.Open()
            Using cmd As New NpgsqlCommand("INSERT INTO master.client_info VALUES (pg_backend_pid(), @db, @host, @program) " &
                                           "ON CONFLICT (pid) DO UPDATE SET dbname = @db, hostname = @host, program_name = @program", pg)
                cmd.Parameters.AddWithValue("db", If(database.Length = 0, "master", database))
                cmd.Parameters.AddWithValue("host", host)
                cmd.Parameters.AddWithValue("program", program)
                cmd.ExecuteNonQuery()
            End Using
            If windows Then
                Using cmd As New NpgsqlCommand("SELECT set_config('role', @role, false)", pg)
                    cmd.Parameters.AddWithValue("role", WindowsRole)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Catch ex As Exception
            w.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
            w.Done(DoneError, 0, 0)
            Send(w.ToArray())
            Return False
        End Try
        If database.Length = 0 Then database = "master"
        Using cmd As New NpgsqlCommand("SELECT nspname::text FROM pg_namespace WHERE lower(nspname) = lower(@db) " &
                                       "AND nspname IN (SELECT name::text FROM master.sysdatabases)", pg)
            cmd.Parameters.AddWithValue("db", database)
            Dim found As Object = cmd.ExecuteScalar()
            If found Is Nothing Then
                w.ErrorToken(4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
                w.Done(DoneError, 0, 0)
                Send(w.ToArray())
                Return False
            End If
            database = CStr(found)
        End Using
        UseDatabase(database)
        ' This stub sends no language change and no informational messages with the login, whereas
        ' SQL Server also sends a language ENVCHANGE and informational messages about the database
        ' and language context.
        w.EnvChange(1, database, "master")
        w.EnvChangeCollation(Collation)
        w.EnvChange(4, CStr(packetSize), "4096")
        w.LoginAck()
        w.Done(0, 0, 0)
        Send(w.ToArray())
        Return True
    End Function

    ''' <summary>Makes a database (a schema) the current one: first on the search path, before dbo.</summary>
    Private Sub UseDatabase(ByVal name As String)
        Using cmd As New NpgsqlCommand("SELECT set_config('search_path', quote_ident(@db) || ', dbo', false)", pg)
            cmd.Parameters.AddWithValue("db", name)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs a batch statement by statement and returns every result set, or the error that
    ''' stops it, as TDS tokens.</summary>
    Private Function RunBatch(ByVal sql As String) As Byte()
        Dim w As New TokenWriter
        Try
            For Each statement As String In Translator.Statements(sql)
                Dim m As Match = Regex.Match(statement.Trim(), "^EXEC(?:UTE)?\s+sp_MSforeachdb\s+'((?:[^']|'')*)'$", RegexOptions.IgnoreCase)
                If m.Success Then
                    ForEachDatabase(w, m.Groups(1).Value.Replace("''", "'"))
                Else
                    Execute(w, Translator.ToPostgres(statement))
                End If
            Next
            w.Done(0, 0, 0)
        Catch ex As PostgresException
            w.ErrorToken(ErrorNumber(ex.SqlState), 16, ex.MessageText)
            w.Done(DoneError, 0, 0)
        Catch ex As Exception
            w.ErrorToken(50000, 16, ex.Message)
            w.Done(DoneError, 0, 0)
        End Try
        Return w.ToArray()
    End Function

    ''' <summary>Runs one statement on PostgreSQL and writes its result sets.</summary>
    Private Sub Execute(ByVal w As TokenWriter, ByVal text As String)
        If text.Trim().Length = 0 Then Exit Sub
        Using cmd As New NpgsqlCommand(text, pg)
            Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then
                        Dim kinds As Byte() = w.ColumnMetadata(reader, Collation)
                        Dim rows As Long = 0
                        Do While reader.Read()
                            w.Row(reader, kinds)
                            rows += 1
                        Loop
                        w.Done(DoneMore Or DoneCount, &HC1, rows)
                    Else
                        w.Done(DoneMore Or DoneCount, 0, Math.Max(0, reader.RecordsAffected))
                    End If
                Loop While reader.NextResult()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' sp_MSforeachdb: runs the command once for each database of master.sysdatabases with ? replaced
    ''' by its name. Each run has that database current, so the name it qualifies, [?].dbo.sysobjects,
    ''' is read as dbo.sysobjects, whose views show the current database.
    ''' </summary>
    Private Sub ForEachDatabase(ByVal w As TokenWriter, ByVal command As String)
        Dim names As New List(Of String)
        Using cmd As New NpgsqlCommand("SELECT name::text FROM master.sysdatabases ORDER BY name", pg)
            Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                Do While reader.Read()
                    names.Add(reader.GetString(0))
                Loop
            End Using
        End Using
        Try
            For Each name As String In names
                UseDatabase(name)
                Execute(w, Translator.ToPostgres(command.Replace("[?].", "").Replace("?", name)))
            Next
        Finally
            UseDatabase(database)
        End Try
    End Sub

    ''' <summary>The SQL Server error numbers that the program's handlers know, else 50000.</summary>
    Private Shared Function ErrorNumber(ByVal sqlState As String) As Integer
        Select Case sqlState
            Case "42601" : Return 170
            Case "42P01" : Return 208
            Case "42883" : Return 2812
            Case "3F000", "3D000" : Return 911
            Case Else : Return 50000
        End Select
    End Function
End Class
