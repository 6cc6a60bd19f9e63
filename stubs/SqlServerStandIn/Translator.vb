' SQL Server stand-in (stub): turns the T-SQL that this project sends into PostgreSQL. It does
' only what the project's own SQL needs; string literals are left as they are.
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module Translator
    Private Const Opt As RegexOptions = RegexOptions.IgnoreCase

    ''' <summary>The statements of a batch: it is split at the semicolons outside string literals.</summary>
    Friend Function Statements(ByVal sql As String) As List(Of String)
        Dim list As New List(Of String) From {""}
        For Each part As String In Regex.Split(sql, "('(?:[^']|'')*')")
            Dim pieces() As String = If(part.StartsWith("'"), {part}, part.Split(";"c))
            list(list.Count - 1) &= pieces(0)
            list.AddRange(pieces.Skip(1))
        Next
        Return list
    End Function

    Friend Function ToPostgres(ByVal sql As String) As String
        sql = Regex.Replace(sql, "\bAS\s+'([^']*)'", "AS ""$1""", Opt)
        ' Only the text outside string literals is rewritten.
        Dim parts() As String = Regex.Split(sql, "('(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1 Step 2
            parts(i) = Code(parts(i))
        Next
        sql = String.Concat(parts).Trim()
        Dim m As Match = Regex.Match(sql, "^EXEC(?:UTE)?\s+([\w\.""]+)\s*(.*)$", Opt Or RegexOptions.Singleline)
        If m.Success Then sql = "SELECT * FROM " & m.Groups(1).Value & "(" & m.Groups(2).Value & ")"
        m = Regex.Match(sql, "^DBCC\s+(\w+)\s*\(\s*'?(\w*)'?\s*\)(\s+WITH\s+[\w\s,]+)?$", Opt)
        If m.Success Then sql = "SELECT * FROM dbcc_" & m.Groups(1).Value.ToLowerInvariant() & "('" & m.Groups(2).Value & "')"
        ' With DISTINCT, SQL Server lets ORDER BY name a qualified column that the list gives under
        ' its own name; PostgreSQL only takes the output name.
        m = Regex.Match(sql, "^SELECT\s+DISTINCT\s.*\sORDER\s+BY\s", Opt Or RegexOptions.Singleline)
        If m.Success Then sql = m.Value & Regex.Replace(sql.Substring(m.Length), "\b\w+\.(?:\w+\.)?(\w+)", "$1")
        m = Regex.Match(sql, "^SELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", Opt)
        If m.Success Then sql = "SELECT " & m.Groups(1).Value & sql.Substring(m.Length).TrimEnd(";"c) & " LIMIT " & m.Groups(2).Value
        Return sql
    End Function

    Private Function Code(ByVal s As String) As String
        s = Regex.Replace(s, "\bSET\s+NOCOUNT\s+(ON|OFF)\b", "", Opt)
        s = Regex.Replace(s, "\[([^\]]*)\]", """$1""")
        ' A # temporary table is a table of PostgreSQL's pg_temp schema, which is temporary too.
        s = Regex.Replace(s, "(?<!\w)#(\w+)", "pg_temp.$1")
        s = Regex.Replace(s, "\b(\w+)\.(?:dbo)?\.(\w+)", "$1.$2", Opt)
        s = Regex.Replace(s, "::(\w+)\s*\(", "$1(")
        s = Regex.Replace(s, "\b(DATEADD|DATEDIFF|DATEPART)\s*\(\s*(\w+)\s*,", "$1('$2',", Opt)
        Return s
    End Function
End Module
