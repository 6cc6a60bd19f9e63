' SQL Server stand-in (stub): writes the TDS tokens of a reply (little-endian, as MS-TDS sets out).
Imports System.IO
Imports System.Text
Imports Npgsql

Friend Class TokenWriter
    Private Const KindInt2 As Byte = 0, KindInt4 As Byte = 1, KindInt8 As Byte = 2
    Private Const KindFloat As Byte = 3, KindBit As Byte = 4, KindDate As Byte = 5, KindText As Byte = 6
    Private Shared ReadOnly Epoch As New DateTime(1900, 1, 1)

    Private ReadOnly ms As New MemoryStream
    Private ReadOnly bw As New BinaryWriter(ms)

    Friend Function ToArray() As Byte()
        bw.Flush()
        Return ms.ToArray()
    End Function

    Private Sub BVarchar(ByVal s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        bw.Write(CByte(s.Length))
        bw.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Writes a token whose body starts with a two-byte length.</summary>
    Private Sub Sized(ByVal token As Byte, ByVal body As TokenWriter)
        Dim bytes() As Byte = body.ToArray()
        bw.Write(token)
        bw.Write(CUShort(bytes.Length))
        bw.Write(bytes)
    End Sub

    Friend Sub Done(ByVal status As Short, ByVal command As Short, ByVal rows As Long)
        bw.Write(CByte(&HFD))
        bw.Write(status)
        bw.Write(command)
        bw.Write(rows)
    End Sub

    Friend Sub ErrorToken(ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        Dim b As New TokenWriter
        b.bw.Write(number)
        ' In this stub the state is always 1, the server name STANDIN, the procedure name empty
        ' and the line number 1, whereas SQL Server sends the values of the actual error.
        b.bw.Write(CByte(1))
        b.bw.Write(severity)
        b.bw.Write(CUShort(message.Length))
        b.bw.Write(Encoding.Unicode.GetBytes(message))
        b.BVarchar("STANDIN")
        b.BVarchar("")
        b.bw.Write(1)
        Sized(&HAA, b)
    End Sub

    Friend Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Dim b As New TokenWriter
        b.bw.Write(type)
        b.BVarchar(newValue)
        b.BVarchar(oldValue)
        Sized(&HE3, b)
    End Sub

    Friend Sub EnvChangeCollation(ByVal collation() As Byte)
        Dim b As New TokenWriter
        b.bw.Write(CByte(7))
        b.bw.Write(CByte(collation.Length))
        b.bw.Write(collation)
        b.bw.Write(CByte(0))
        Sized(&HE3, b)
    End Sub

    Friend Sub LoginAck()
        Dim b As New TokenWriter
        b.bw.Write(CByte(1))
        ' The TDS version, program name and program version are fixed here, whereas SQL Server
        ' reports its own name and build.
        b.bw.Write(New Byte() {&H74, 0, 0, 4})
        b.BVarchar("SQL Server stand-in")
        b.bw.Write(New Byte() {8, 0, 0, 194})
        Sized(&HAD, b)
    End Sub

    ''' <summary>Writes COLMETADATA and returns each column's kind for Row.</summary>
    Friend Function ColumnMetadata(ByVal reader As NpgsqlDataReader, ByVal collation() As Byte) As Byte()
        Dim kinds(reader.FieldCount - 1) As Byte
        bw.Write(CByte(&H81))
        bw.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim t As Type = reader.GetFieldType(i)
            bw.Write(0)
            ' Each column is flagged nullable whatever its definition, unlike SQL Server, which
            ' sets the flags from the column.
            bw.Write(CUShort(1))
            If t Is GetType(Short) OrElse t Is GetType(Byte) Then
                kinds(i) = KindInt2 : bw.Write(New Byte() {&H26, 2})
            ElseIf t Is GetType(Integer) Then
                kinds(i) = KindInt4 : bw.Write(New Byte() {&H26, 4})
            ElseIf t Is GetType(Long) OrElse t Is GetType(UInteger) Then
                kinds(i) = KindInt8 : bw.Write(New Byte() {&H26, 8})
            ElseIf t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(Decimal) Then
                ' Decimal values go out as 8-byte floats and can lose digits, unlike SQL Server,
                ' which sends decimal columns as DECIMALN with their precision and scale.
                kinds(i) = KindFloat : bw.Write(New Byte() {&H6D, 8})
            ElseIf t Is GetType(Boolean) Then
                kinds(i) = KindBit : bw.Write(New Byte() {&H68, 1})
            ElseIf t Is GetType(DateTime) OrElse t Is GetType(DateTimeOffset) Then
                kinds(i) = KindDate : bw.Write(New Byte() {&H6F, 8})
            Else
                kinds(i) = KindText : bw.Write(New Byte() {&HE7, &HFF, &HFF}) : bw.Write(collation)
            End If
            BVarchar(reader.GetName(i))
        Next
        Return kinds
    End Function

    Friend Sub Row(ByVal reader As NpgsqlDataReader, ByVal kinds() As Byte)
        bw.Write(CByte(&HD1))
        For i As Integer = 0 To kinds.Length - 1
            Dim isNull As Boolean = reader.IsDBNull(i)
            Select Case kinds(i)
                Case KindText
                    If isNull Then
                        bw.Write(ULong.MaxValue)
                    Else
                        Dim bytes() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                        bw.Write(CULng(bytes.Length))
                        If bytes.Length > 0 Then
                            bw.Write(bytes.Length)
                            bw.Write(bytes)
                        End If
                        bw.Write(0)
                    End If
                Case Else
                    If isNull Then
                        bw.Write(CByte(0))
                        Continue For
                    End If
                    Dim v As Object = reader.GetValue(i)
                    Select Case kinds(i)
                        Case KindInt2 : bw.Write(CByte(2)) : bw.Write(Convert.ToInt16(v))
                        Case KindInt4 : bw.Write(CByte(4)) : bw.Write(Convert.ToInt32(v))
                        Case KindInt8 : bw.Write(CByte(8)) : bw.Write(Convert.ToInt64(v))
                        Case KindFloat : bw.Write(CByte(8)) : bw.Write(Convert.ToDouble(v))
                        Case KindBit : bw.Write(CByte(1)) : bw.Write(CByte(If(CBool(v), 1, 0)))
                        Case KindDate
                            Dim d As DateTime = If(TypeOf v Is DateTimeOffset, CType(v, DateTimeOffset).LocalDateTime, CDate(v))
                            If d.Kind = DateTimeKind.Utc Then d = d.ToLocalTime()
                            Dim span As TimeSpan = d - Epoch
                            bw.Write(CByte(8))
                            bw.Write(CInt(Math.Floor(span.TotalDays)))
                            bw.Write(CUInt(Math.Round((span - TimeSpan.FromDays(Math.Floor(span.TotalDays))).TotalMilliseconds * 0.3)))
                    End Select
            End Select
        Next
    End Sub
End Class
