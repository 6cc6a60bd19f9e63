' Wraps SQL Server queries behind a small object: callers set the server, database, credentials
' and the UseWinAuth flag through properties, then call SendQueryReturnDataSet or
' SendQueryReturnString. Each query builds a fresh connection string from those fields through
' SQLConnWinAuth or SQLConnSQLAuth, fills a DataSet with a SqlDataAdapter and hands back a copy.
' Exceptions raised by a query are caught inside the public methods, recorded as a code readable
' through ErrorCode, and routed through ErrHandler. ErrHandler formats a message, may show a
' message box, and appends to the file at ErrorLogPath and optionally to the Application event
' log. After Dispose, every property getter throws ObjectDisposedException, while the setters
' still accept values.
Imports System.Data.SqlClient
Imports System.data.sql
Imports Microsoft.Win32
Imports System.Reflection
Public Class SQLDSx
    Implements System.IDisposable

    ''' <summary>
    ''' Last DataSet produced by SendQueryReturnString; it is cleared before each new query replaces
    ''' it and cleared again once its text has been read.
    ''' </summary>
    Dim ds As DataSet
    ''' <summary>
    ''' Set after the first collation error (446) is logged, so later 446 errors from either
    ''' SendQueryReturnDataSet overload on this instance are not reported again.
    ''' </summary>
    Dim err446 As Boolean = False
    'INTERNAL BELOW
    Dim sConnect As String = String.Empty

    ''' <summary>
    ''' Evaluated once per instance, at construction, from the location of the assembly that
    ''' contains this class.
    ''' </summary>
    Friend sAppPAth As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    ''' <summary>
    ''' The default log file sits beside that assembly; ErrorLogPath can redirect it, and
    ''' WriteToErrorLog skips writing when the folder does not exist.
    ''' </summary>
    Friend mLogPath As String = sAppPAth.ToString & "/ErrorLog.txt"
    ''' <summary>
    ''' Used both as the event source name and as the object name in ObjectDisposedException.
    ''' </summary>
    Friend appname As String = "SQLDS"

    Private mServer As String = String.Empty
    Private mDatabase As String = String.Empty
    Private mPWD As String = String.Empty
    Private mUID As String = String.Empty
    ''' <summary>
    ''' When True, connection strings use Windows authentication and mUID/mPWD are not read.
    ''' </summary>
    Private mNT As Boolean = False
    Private mWriteErrorsToApplicationEventLog As Boolean = False
    ''' <summary>
    ''' Holds the code last set by a failing query ("198", "197", "754" or "0"); nothing in the
    ''' query methods resets it after a successful query.
    ''' </summary>
    Private mError As String = String.Empty

#Region "ErrHandler/LogRoutine"
    ''' <summary>
    ''' Builds a message from the error number and routes it. Every branch writes the error file,
    ''' and the event log when ErrorsToEventLog is on. Codes 446, 91, 9 and 4060 show no message
    ''' box; all other codes do.
    ''' </summary>
    Friend Sub ErrHandler(ByVal errornum As Integer, ByVal errString As String, ByVal fromWhere As String, ByVal pathToErrFile As String)
        ' In Visual Basic a string compared with "= Nothing" is also True when it is empty, so
        ' both "" and Nothing become "none"; the same holds for fromWhere below.
        If errString = Nothing Then
            errString = "none"
        End If
        If fromWhere = Nothing Then
            fromWhere = "NoWhere"
        End If
        Dim sErr As String = String.Empty
        Select Case errornum
            Case 446
                ' Only this case adds the "Collation conflict" line; SendQueryReturnDataSet
                ' already limits this code to one report per instance.
                sErr = "Error Number:" & errornum & vbCrLf _
                    & "Error Description:" & errString & vbCrLf _
                    & "Collation conflict" & vbCrLf _
                    & "Routine:" & fromWhere & vbCrLf
                ' The event log text is fromWhere prefixed to a message that already ends with the
                ' routine, so the routine name appears twice there but once in the file.
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case Is = 7743
                sErr = "Error Number:" & errornum & vbCrLf _
                    & "Error Description:" & errString & vbCrLf _
                    & "Routine:" & fromWhere & vbCrLf
                MsgBox(sErr, MsgBoxStyle.Exclamation, "Error in:" & fromWhere)
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            ' This branch shows its own fixed text rather than sErr, and shows it before the
            ' logged message is built.
            Case Is = -2147200239
                MsgBox("Unable to scan your network for SQL Servers. You will need to manually add any SQL Servers you wish to use.", MsgBoxStyle.Critical, "Network Scan Error")
                sErr = "ErrNum:" & errornum & vbCrLf _
               & "Description:" & errString & vbCrLf _
               & "Routine:" & fromWhere & vbCrLf
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case Is = 91
                sErr = "ErrNum:" & errornum & vbCrLf _
                    & "Description:" & errString & vbCrLf _
                    & "Routine:" & fromWhere & vbCrLf
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case Is = 5 'Invalid procedure call or argument
                sErr = "Error Number:" & errornum & vbCrLf _
                   & "Error Description:" & errString & vbCrLf _
                   & "Routine:" & fromWhere & vbCrLf
                MsgBox(sErr, MsgBoxStyle.Critical, "Error in:" & fromWhere)
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            ' Codes 3743 and 11 share the same text, including the added "Lost Connection" line,
            ' and both use a Critical box titled "Connection Error!".
            Case Is = 3743 'trusted not set on server
                sErr = "Error Number:" & errornum & vbCrLf _
                   & "Error Description:" & errString & vbCrLf _
                   & "Lost Connection to SQL Server" & vbCrLf _
                   & "Routine:" & fromWhere & vbCrLf
                MsgBox(sErr, MsgBoxStyle.Critical, "Connection Error!")

                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case Is = 11
                'An error occurred while establishing a connection to the server.
                'When connecting to SQL Server 2005, this failure may be caused
                'by the fact that under the default settings SQL Server does
                'not allow remote connections.
                'SERIOUS ERROR
                sErr = "Error Number:" & errornum & vbCrLf _
                   & "Error Description:" & errString & vbCrLf _
                   & "Lost Connection to SQL Server" & vbCrLf _
                   & "Routine:" & fromWhere & vbCrLf
                MsgBox(sErr, MsgBoxStyle.Critical, "Connection Error!")

                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case Is = 9
                sErr = "ErrNum:" & errornum & vbCrLf _
                                              & "Description:" & errString & vbCrLf _
                                              & "Routine:" & fromWhere & vbCrLf
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            ' Codes 1961, 515, 2812 and 4060 replace the passed description with fixed text, so
            ' errString is not recorded for them.
            Case 1961
                sErr = "Error Number:" & errornum & vbCrLf _
                       & "Error Description:Unable to Connect to SQL Server" & vbCrLf _
                       & "Routine:" & fromWhere & vbCrLf
                MsgBox(sErr, MsgBoxStyle.Exclamation, "Error in:" & fromWhere)
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case 515
                sErr = "Error Number:" & errornum & vbCrLf _
                                       & "Error Description:Database has a null value for the dbowner." & vbCrLf _
                                       & "Routine:" & fromWhere & vbCrLf
                ' The box appends a note about restored databases; the logged text omits it.
                MsgBox(sErr & vbCrLf & "This may be caused by a restored Database. Window will now close.", MsgBoxStyle.Exclamation, "Message: Null Value Error")

                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case 2812
                sErr = "Error Number:" & errornum & vbCrLf _
                       & "Error Description:Database Object not Found" & vbCrLf _
                       & "Routine:" & fromWhere & vbCrLf
                MsgBox(sErr, MsgBoxStyle.Critical, "Error in:" & fromWhere)

                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            ' Like 446, 91 and 9, this code is logged without a message box.
            Case 4060 'cannot open db specified in connection string
                sErr = "Error Number:" & errornum & vbCrLf _
                    & "Error Description: Data Object not Found" & vbCrLf _
                    & "Routine:" & fromWhere & vbCrLf

                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
            Case Else
                ' Unlike the other cases, this text does not end with a line break;
                ' WriteToErrorLog still separates entries with its own blank line.
                sErr = "ErrNum:" & errornum & vbCrLf _
                    & "Description:" & errString & vbCrLf _
                    & "Routine:" & fromWhere
                MsgBox(sErr, MsgBoxStyle.Exclamation, "Error in:" & fromWhere)
                WriteToEventLog(fromWhere & sErr, appname, EventLogEntryType.Error)
                WriteToErrorLog(sErr, pathToErrFile.ToString)
        End Select
    End Sub
    ''' <summary>
    ''' Writes nothing unless ErrorsToEventLog is on. Any failure, including lacking the rights to
    ''' check or register the source, is swallowed. Logging therefore never raises into the caller.
    ''' </summary>
    Private Sub WriteToEventLog(ByVal Entry As String, _
                                Optional ByVal AppName As String = "SQLDS", _
                                Optional ByVal EventType As  _
                                EventLogEntryType = EventLogEntryType.Information, _
                                Optional ByVal LogName As String = "Application")
        ' Checked before the EventLog object is created, so with the flag off nothing is
        ' allocated.
        If Not mWriteErrorsToApplicationEventLog Then Exit Sub
        Dim objEventLog As New EventLog

        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists(AppName) Then
                EventLog.CreateEventSource(AppName, LogName)
            End If

            objEventLog.Source = AppName

            'WriteEntry is overloaded; this is one
            'of the kinder versions
            objEventLog.WriteEntry(Entry, EventType)
        Catch Ex As Exception
        Finally
            ' Disposal runs in Finally so the log handle is released whether or not the write
            ' succeeded.
            objEventLog.Dispose()
            objEventLog = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Appends one entry per call to the file at path: the current date and time on its own line,
    ''' the message, then a blank line.
    ''' </summary>
    Private Sub WriteToErrorLog(ByVal str As String, ByVal path As String)
        Dim fs As IO.FileStream = Nothing
        Try
            ' Len returns 0 for Nothing as well, so this test alone rejects both null and empty
            ' messages.
            If Len(str) = 0 OrElse str = Nothing Then
                Exit Sub
            End If
            If Len(path) = 0 OrElse path = Nothing Then
                Exit Sub
            End If
            ' For a bare file name GetDirectoryName returns an empty string, for which
            ' Directory.Exists is False; the message is then dropped and only a fixed notice
            ' reaches the event log, when that is enabled.
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(path)) Then
                WriteToEventLog("Path not vaild for SQLDS.WriteToErrorLog.Path", "SQLDS", EventLogEntryType.Error)
                Exit Sub
            End If
            ' Concatenating Now formats the timestamp with the current culture's date and time
            ' pattern.
            Dim localstr As String = Now & vbCrLf
            ' Append mode creates the file when it is missing and otherwise writes after its
            ' existing content.
            fs = New IO.FileStream(path.ToString, IO.FileMode.Append)
            ' ASCII encoding turns any non-ASCII character in the message into '?'.
            Dim sw As New IO.StreamWriter(fs, System.Text.Encoding.ASCII)
            sw.Write(localstr & str & vbCrLf & vbCrLf)
            ' Closing the writer flushes its buffer and also closes fs underneath it.
            sw.Close()
            fs.Flush()
            fs.Close()
            fs = Nothing
            sw = Nothing
        Catch Ex As Exception
            ' A failed write still closes the file; a failure there is swallowed too.
            Try
                If Not fs Is Nothing Then fs.Close()
            Catch
            End Try
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The getter fails after Dispose, but the setter does not check; the value is used as given by
    ''' every later ErrHandler call.
    ''' </summary>
    Public Property ErrorLogPath() As String
        Get
            If Not IsDisposed Then

                Return mLogPath

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As String)
            mLogPath = Value

        End Set
    End Property

    ''' <summary>
    ''' Read by WriteToEventLog on every call, so a change takes effect for the next logged error.
    ''' </summary>
    Public Property ErrorsToEventLog() As Boolean
        Get
            If Not IsDisposed Then

                Return mWriteErrorsToApplicationEventLog

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As Boolean)
            mWriteErrorsToApplicationEventLog = Value

        End Set
    End Property

    ''' <summary>
    ''' Reports mError; the setter lets a caller clear the code between queries, since the query
    ''' methods leave it unchanged on success.
    ''' </summary>
    Public Property ErrorCode() As String
        Get
            If Not IsDisposed Then

                Return mError

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As String)
            mError = Value

        End Set
    End Property
    ''' <summary>
    ''' Server and database feed Data Source and Initial Catalog in both connection string builders
    ''' on every query.
    ''' </summary>
    Public Property SQLServer() As String
        Get
            If Not IsDisposed Then

                Return mServer

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As String)
            mServer = Value

        End Set
    End Property
    Public Property SQLDatabase() As String
        Get
            If Not IsDisposed Then

                Return mDatabase

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As String)
            mDatabase = Value

        End Set
    End Property
    ''' <summary>
    ''' Login and Password are read only by SQLConnSQLAuth, that is, when UseWinAuth is False.
    ''' </summary>
    Public Property Login() As String
        Get
            If Not IsDisposed Then

                Return mUID

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As String)
            mUID = Value

        End Set
    End Property
    Public Property Password() As String
        Get
            If Not IsDisposed Then

                Return mPWD

            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As String)
            mPWD = Value

        End Set
    End Property
    ''' <summary>
    ''' Chooses which builder each query uses; it is read at the start of every query, not cached.
    ''' </summary>
    Public Property UseWinAuth() As Boolean
        Get
            If Not IsDisposed Then
                Return mNT
            End If
            Throw New ObjectDisposedException(appname)
        End Get
        Set(ByVal Value As Boolean)
            mNT = Value

        End Set
    End Property
    ''' <summary>
    ''' Construction does no work; all settings come from the properties afterwards.
    ''' </summary>
    Public Sub New()

        Try

        Catch ex As Exception

        End Try
    End Sub

#Region " IDisposable Support "


    ''' <summary>
    ''' Checked only by the property getters.
    ''' </summary>
    Dim IsDisposed As Boolean = False

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Calling Dispose more than once just repeats the field clearing.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Both values of disposing lead to the same field clearing. Afterwards the builders call
    ''' ToString on Nothing fields, and that fails inside their own Try.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If disposing = True Then

        End If
        ' Clearing drops this object's references to the server, database, password, login and
        ' error strings.
        mServer = Nothing
        mDatabase = Nothing
        mPWD = Nothing
        mUID = Nothing
        mError = Nothing
        IsDisposed = True
    End Sub


#End Region

    ''' <summary>
    ''' Returns a detached copy of the filled DataSet, with the result table named sQueryName.
    ''' Returns Nothing when validation fails or any exception is caught.
    ''' </summary>
    Public Function SendQueryReturnDataSet(ByVal sQueryName As String, _
                                       ByVal Qstr As String, _
                                       ByVal timeout As String) As DataSet
        Try
            ' Len is 0 for Nothing, so the first test already covers both cases; the Err values
            ' passed are whatever Err holds at this point, because no exception has occurred yet.
            If Len(sQueryName) <= 0 OrElse sQueryName Is Nothing Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
                Exit Function
            End If
            If Len(Qstr) <= 0 OrElse Qstr Is Nothing Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
                Exit Function
            End If
            Dim iConn As New SqlConnection
            Dim dsLocal As New DataSet
            ' An empty culture name gives the invariant culture, so number and date handling in
            ' the DataSet does not follow the machine's regional settings.
            dsLocal.Locale = New System.Globalization.CultureInfo("", False) 'this properly formats the .net decimal based on the cultureinfo sent

            If mNT Then

                ' The same timeout string becomes both Connect Timeout in the connection string
                ' and, below, the command timeout; for example, "30" gives 30 seconds for each.
                iConn.ConnectionString = SQLConnWinAuth(timeout)

            Else

                iConn.ConnectionString = SQLConnSQLAuth(timeout)

            End If

            Dim adp As New SqlDataAdapter

            ' The command is created without a connection and is attached to iConn only after its
            ' timeout is set.
            Dim iCmd As New SqlCommand(Qstr)   'do not use the iConn connection to force user of timeout property!

            ' A non-numeric timeout makes this conversion throw InvalidCastException, which lands
            ' in the general Exception handler below and sets mError to "754".
            iCmd.CommandTimeout = CType(timeout, Integer) 'this is what sets the time
            adp.SelectCommand = iCmd

            adp.SelectCommand.Connection = iConn
            dsLocal.Clear()
            ' Fill opens the closed connection itself and closes it again when done, so no
            ' explicit Open is needed; the rows land in a table named sQueryName.
            adp.Fill(dsLocal, sQueryName)
            adp.Dispose()
            If Not adp Is Nothing Then
                adp = Nothing
            End If
            iConn.Close()
            iConn.Dispose()
            If Not iConn Is Nothing Then
                iConn = Nothing
            End If
            iCmd.Dispose()
            If Not iCmd Is Nothing Then
                iCmd = Nothing
            End If
            ' Copy duplicates structure and data into a new DataSet, so the returned result does
            ' not depend on dsLocal, which is disposed next.
            Dim dsLocal2 As DataSet = dsLocal.Copy
            dsLocal.Dispose()
            If Not dsLocal Is Nothing Then
                dsLocal = Nothing
            End If
            Return dsLocal2
        Catch SqlEx As SqlException
            mError = "198"
            Select Case SqlEx.Number
                ' This code only shows a message box; it is written neither to the log file nor to
                ' the event log.
                Case 4060
                    MsgBox("Data Object such as database or stored procedure can not be found. Check the VSafeConfig.xml file for your connection params", MsgBoxStyle.Critical, "Object Error 3")

                Case 446 'Collation.
                    ' After the first report, a later 446 sets mError and returns Nothing without
                    ' any message.
                    If err446 = False Then
                        ErrHandler(SqlEx.Number, "This is a known Bug with Microsoft." & vbCrLf _
                                   & "Object dependencies will not be shown due to this bug." & vbCrLf & vbCrLf _
                                   & SqlEx.Message, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
                        err446 = True
                    End If

                Case 15009 'object not owned by dbo
                    ErrHandler(SqlEx.Number, "Object is not owned by dbo. Unable to process request.", MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
                ' Other SQL errors pass their server error number, so ErrHandler's numbered cases,
                ' such as 2812 or 515, choose the text and whether a box appears.
                Case Else
                    ErrHandler(SqlEx.Number, SqlEx.Message, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
            End Select

        Catch dataEx As DataException

            ' Handle generic ADO.NET exceptions here.
            mError = "197"
            ' Err.Number is filled from the caught exception, so this guard skips logging only
            ' when it reads 0.
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)

            End If
        Catch E As Exception
            If Err.Number <> 0 Then
                mError = "754"
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
            End If
            ' Both tests read the same Err.Number, so mError ends as exactly one of "754" or "0".
            If Err.Number = 0 Then
                mError = "0"

            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the overload above, with a fixed 15 seconds for both the connect and command
    ''' timeouts; the overloads differ only in that.
    ''' </summary>
    Public Function SendQueryReturnDataSet(ByVal sQueryName As String, _
                                         ByVal Qstr As String) As DataSet
        Try
            If Len(sQueryName) <= 0 OrElse sQueryName Is Nothing Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
                Exit Function
            End If
            If Len(Qstr) <= 0 OrElse Qstr Is Nothing Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
                Exit Function
            End If
            Dim iConn As New SqlConnection
            Dim dsLocal As New DataSet
            dsLocal.Locale = New System.Globalization.CultureInfo("", False) 'this properly formats the .net decimal based on the cultureinfo sent

            If mNT Then

                iConn.ConnectionString = SQLConnWinAuth("15")

            Else

                iConn.ConnectionString = SQLConnSQLAuth("15")

            End If

            Dim adp As New SqlDataAdapter

            Dim iCmd As New SqlCommand(Qstr)   'do not use the iConn connection to force user of timeout property!

            ' This matches the "15" passed to the connection string builder above; changing one
            ' without the other gives different connect and command limits.
            iCmd.CommandTimeout = 15 'this is what sets the time
            adp.SelectCommand = iCmd

            adp.SelectCommand.Connection = iConn
            dsLocal.Clear()
            adp.Fill(dsLocal, sQueryName)
            adp.Dispose()
            If Not adp Is Nothing Then
                adp = Nothing
            End If
            iConn.Close()
            iConn.Dispose()
            If Not iConn Is Nothing Then
                iConn = Nothing
            End If
            iCmd.Dispose()
            If Not iCmd Is Nothing Then
                iCmd = Nothing
            End If
            Dim dsLocal2 As DataSet = dsLocal.Copy
            dsLocal.Dispose()
            If Not dsLocal Is Nothing Then
                dsLocal = Nothing
            End If
            Return dsLocal2
        Catch SqlEx As SqlException
            mError = "198"
            Select Case SqlEx.Number
                Case 4060
                    MsgBox("Data Object such as database or stored procedure can not be found. Check the VSafeConfig.xml file for your connection params", MsgBoxStyle.Critical, "Object Error 3")

                Case 446 'Collation.
                    If err446 = False Then
                        ErrHandler(SqlEx.Number, "This is a known Bug with Microsoft." & vbCrLf _
                                   & "Object dependencies will not be shown due to this bug." & vbCrLf & vbCrLf _
                                   & SqlEx.Message, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
                        err446 = True
                    End If

                Case 15009 'object not owned by dbo
                    ErrHandler(SqlEx.Number, "Object is not owned by dbo. Unable to process request.", MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
                Case Else
                    ErrHandler(SqlEx.Number, SqlEx.Message, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
            End Select

        Catch dataEx As DataException

            ' Handle generic ADO.NET exceptions here.
            mError = "197"
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)

            End If
        Catch E As Exception
            If Err.Number <> 0 Then
                mError = "754"
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name & ":SendQueryReturnDataSet", mLogPath.ToString)
            End If
            If Err.Number = 0 Then
                mError = "0"

            End If
        End Try
    End Function

    ''' <summary>
    ''' Concatenates the first column of every row of the first table into one string; for example,
    ''' rows "ab" and "cd" give "abcd". Returns "x" when there are no rows or all values are empty,
    ''' and Nothing after an error.
    ''' </summary>
    Public Function SendQueryReturnString(ByVal sQueryName As String, _
                                      ByVal Qstr As String, _
                                      ByVal timeout As String) As String
        Try
            ' Clears the DataSet left by the previous call before the field is replaced.
            If Not ds Is Nothing Then
                ds.Clear()
            End If
            ' When the dataset call fails it returns Nothing, and reading ds.Tables below then
            ' raises NullReferenceException. Visual Basic maps that to error 91, which ErrHandler
            ' logs without a box. A failed query is thus reported once inside
            ' SendQueryReturnDataSet and again here.
            ds = SendQueryReturnDataSet(sQueryName.ToString, Qstr.ToString, timeout)

            Dim dr As DataRow = Nothing
            Dim Line As String = String.Empty
            ' Only the first table and its first column are read; any further tables or columns in
            ' the result are ignored.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

                For Each dr In ds.Tables(0).Rows
                    Line += dr(0).ToString
                Next
            End If
            ' Empties the shared ds once its text has been taken, so the field does not keep rows
            ' between calls.
            ds.Clear()
            dr = Nothing
            If Line.Length > 0 Then
                Return Line
            Else
                ' "x" marks an empty result, so a caller cannot tell it apart from a query that
                ' really returns the single value "x".
                Return "x"
            End If
        Catch SqlEx As SqlException
            If Err.Number <> 0 Then
                ' Handle SQL Server errors here.  Show generic error message. 
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)

            End If
        Catch ex As Exception
            ' A Nothing name or query makes the ToString calls above throw, and the exception is
            ' routed here as well.
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Uses the fixed 15-second form of SendQueryReturnDataSet; otherwise it behaves like the
    ''' overload above.
    ''' </summary>
    Public Function SendQueryReturnString(ByVal sQueryName As String, _
                                        ByVal Qstr As String) As String
        Try
            If Not ds Is Nothing Then
                ds.Clear()
            End If
            ds = SendQueryReturnDataSet(sQueryName.ToString, Qstr.ToString)

            Dim dr As DataRow = Nothing
            Dim Line As String = String.Empty
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

                For Each dr In ds.Tables(0).Rows
                    Line += dr(0).ToString
                Next
            End If
            ds.Clear()
            dr = Nothing
            If Line.Length > 0 Then
                Return Line
            Else
                Return "x"
            End If
        Catch SqlEx As SqlException
            If Err.Number <> 0 Then
                ' Handle SQL Server errors here.  Show generic error message. 
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)

            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Builds an SQL-authentication string with the keys in this order: Password, Persist Security
    ''' Info, User ID, Initial Catalog, Data Source, Connect Timeout. For example, server "S1",
    ''' database "D1" and t "15" give a string ending "Initial Catalog=D1;Data Source=S1;Connect
    ''' Timeout=15".
    ''' </summary>
    Friend Function SQLConnSQLAuth(ByVal t As String) As String
        Try 'this build our global connection string for us 
            sConnect = "Password=" & mPWD.ToString & ";"
            ' With Persist Security Info False, SqlConnection does not return the password through
            ' ConnectionString once the connection has been opened.
            sConnect &= "Persist Security Info=False;"
            sConnect &= "User ID=" & mUID.ToString & ";"
            sConnect &= "Initial Catalog=" & mDatabase.ToString & ";"
            sConnect &= "Data Source=" & mServer.ToString & ";"
            ' t is appended as given; SqlConnection parses it when the string is assigned, inside
            ' the caller's Try, so a bad value surfaces there.
            sConnect &= "Connect Timeout=" & t
            Return sConnect
        Catch ex As Exception
            ' After Dispose the fields are Nothing and ToString raises here; the function then
            ' returns Nothing, which the caller assigns as the connection string.
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
            End If
        End Try
    End Function
    ''' <summary>
    ''' The Windows-authentication form writes Data Source, Initial Catalog and Trusted_Connection,
    ''' then the timeout last, so the process's Windows identity is used and Login and Password are
    ''' not read.
    ''' </summary>
    Friend Function SQLConnWinAuth(ByVal t As String) As String
        Try 'this build our global connection string for us 
            sConnect = "Data Source=" & mServer.ToString & ";"
            sConnect &= "Initial Catalog=" & mDatabase.ToString & ";"
            sConnect &= "Trusted_Connection=yes;"

            'timeout last
            sConnect &= "Connect Timeout=" & t
            Return sConnect
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.DeclaringType.Name, mLogPath.ToString)
            End If
        End Try
    End Function
End Class
