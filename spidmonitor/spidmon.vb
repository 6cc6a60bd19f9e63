Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Data

Imports System.Threading
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Summary description for spidmon.
''' </summary>
Public Class spidmon
    Implements IDisposable

    ''' <summary>
    ''' The component's unmanaged resource.
    ''' </summary>
    Private handle As IntPtr
    ''' <summary>
    ''' An owned component.
    ''' </summary>
    Private component As Component
    ''' <summary>
    ''' Indicates whether the Dispose method has been called.
    ''' </summary>
    Private disposed As Boolean
    ' Define what happens when the component is disposed.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
        ' Take this object off of the finalization queue
        ' so that finalization code is not run twice.
    End Sub


    Private Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposed Then
            If disposing Then
                If Not (component Is Nothing) Then component.Dispose()
            End If
            handle = IntPtr.Zero
            ' Disposed on both paths; once disposed is set, repeated calls do nothing.
            If Not (cnnx Is Nothing) Then cnnx.Dispose()
        End If

        Me.disposed = True
    End Sub

#Region " Members "


    Private cnnx As New SqlConnection
    Private SPIDdataSet As DataSet
    Private da As SqlDataAdapter


    Private mServer As String = String.Empty
    Private mLogin As String = String.Empty
    Private mPass As String = String.Empty
    Private mDB As String = String.Empty
    Private mWinNt As Boolean = True
    Private mError As String = String.Empty

#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds the last error message text, not a numeric code.
    ''' </summary>
    Public Property ErrorCode() As String
        Get
            Return mError
        End Get
        Set(ByVal Value As String)
            mError = Value
        End Set
    End Property

#End Region

    Private Sub WriteToEventLog(ByVal Entry As String, Optional ByVal AppName As String = "spidmon.dll", Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal LogName As String = "Application")

        Dim objEventLog As New EventLog()

        ' Any failure, including lacking rights to create the event source, is swallowed so
        ' logging never throws.
        Try
            'Register the App as an Event Source
            If Not _
       EventLog.SourceExists(AppName) Then
                EventLog.CreateEventSource( _
           AppName, LogName)
            End If

            objEventLog.Source = AppName

            'WriteEntry is overloaded; this is one
            'of 10 ways to call it
            objEventLog.WriteEntry(Entry, EventType)

        Catch Ex As Exception
        Finally
            If Not objEventLog Is Nothing Then
                objEventLog.Dispose()
                objEventLog = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Constructor 
    ''' </summary>
    ''' <param name="server">the server name</param>
    ''' <param name="db">the database name</param>
    ''' <param name="useWinAuth">whether to use Windows authentication</param>
    ''' <param name="login">a valid login</param>
    ''' <param name="password">the login's password</param>
    Public Sub New(ByVal server As String, ByVal db As String, ByVal useWinAuth As Boolean, Optional ByVal login As String = "", Optional ByVal password As String = "")
        MyBase.New()
        Dim caller As Thread = Threading.Thread.CurrentThread
        Dim callerCulture As CultureInfo = caller.CurrentCulture
        Dim callerUICulture As CultureInfo = caller.CurrentUICulture
        Dim callerPriority As ThreadPriority = caller.Priority
        Dim callerIsBackground As Boolean = caller.IsBackground

        Try

            ' These settings change the calling thread itself while the connection opens; Finally
            ' gives that thread its own settings back.
            Threading.Thread.CurrentThread.IsBackground = True
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", False)
            Threading.Thread.CurrentThread.Priority = ThreadPriority.Lowest
            Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
            Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
            Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
            Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"
            Threading.Thread.CurrentThread.CurrentUICulture = Threading.Thread.CurrentThread.CurrentCulture


            SPIDdataSet = New DataSet

            ' A null server falls back to (local) and a null database to master; empty strings are
            ' kept as given.
            If server IsNot Nothing Then
                mServer = server
            Else
                mServer = "(local)"
            End If

            If db IsNot Nothing Then
                mDB = db
            Else
                mDB = "master"
            End If




            ' Login and password are only used when useWinAuth is False.
            mWinNt = useWinAuth
            mLogin = login
            mPass = password
            'let's try connection to db
            If mWinNt Then
                cnnx.ConnectionString = "integrated security=SSPI;data source=" + mServer + ";Workstation ID=fensarel;" + "persist security info=False;initial catalog=" + mDB
            Else
                cnnx.ConnectionString = "password=" + mPass + ";user id=" + mLogin + ";data source=" + mServer + ";" + "persist security info=False;Workstation ID=fensarel;initial catalog=" + mDB
            End If
            ' Only SqlException is caught, so other failures reach the caller; after a failed open
            ' the connection stays closed.
            cnnx.Open()
        Catch ex As SqlException

            mError = ex.Message
            'Write to Event Log
            WriteToEventLog("19~spidmonitor-1-new:" & ex.Message, "Odessa", EventLogEntryType.Error)

        Finally
            caller.IsBackground = callerIsBackground
            caller.Priority = callerPriority
            caller.CurrentCulture = callerCulture
            caller.CurrentUICulture = callerUICulture
        End Try

    End Sub


    Public Function GetDataSet(ByVal QueryString As String) As DataSet
        Try

            ' The same DataSet is returned on every call, so a caller still holding an earlier
            ' result sees it cleared and refilled.
            SPIDdataSet.Clear()
            Dim SQLcmd As SqlCommand = New SqlCommand(QueryString, cnnx)
            ' Seconds; a longer query raises SqlException and is logged like any other failure.
            SQLcmd.CommandTimeout = 10
            da = New SqlDataAdapter(SQLcmd)


            ' Invariant culture for the data set, independent of the thread culture set in the
            ' constructor.
            SPIDdataSet.Locale = New CultureInfo("", False)

            ' Fill opens a closed connection for the call and closes it again, so queries still
            ' run after a failed open in the constructor.
            da.Fill(SPIDdataSet, "SPIDS")

            If Not (da Is Nothing) Then
                SQLcmd.Dispose()
                SQLcmd = Nothing
            End If

            If Not (da Is Nothing) Then
                da.Dispose()
                da = Nothing
            End If

            Return SPIDdataSet

        Catch ex As SqlException

            ' On failure the function returns Nothing; mError keeps the last message and is never
            ' cleared by a later success.
            mError = ex.Message
            'Write to Event Log
            WriteToEventLog("20~spidmonitor-1-GetDataSet:" & ex.Message, "Odessa", EventLogEntryType.Error)

        End Try
    End Function

End Class
