' Reads and writes an XML configuration file laid out as /configuration/section/key, where each
' key element's text is its value. The constructor loads the file once into a shared XmlDocument,
' and GetConfigInfo reads from that in-memory copy. Writes go a different way: WriteConfigFile
' copies the connection and folder properties into the section named by ConfigFileName, and each
' key is written by a fresh instance that reloads the file from disk, edits it and saves it.
' Errors are logged to the Windows event log and not raised to callers.
Imports System
Imports System.Xml
Imports System.Data.SqlClient
Imports System.ComponentModel

Public Class CfgReader

    ''' <summary>
    ''' Exceptions are swallowed so that logging never throws back into callers. Creating an event
    ''' source needs administrative rights, so on first use without them nothing is written.
    ''' </summary>
    Private Sub WriteToEventLog(ByVal Entry As String, _
                            Optional ByVal AppName As String = "Ivy Encryption Engine", _
                            Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, _
                            Optional ByVal LogName As String = "Application")

        ' Declared outside the Try so the Finally block can always dispose it, even when creating
        ' the source fails.
        Dim objEventLog As New EventLog()

        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists(AppName) Then
                ' Registering the source under LogName only happens once. Later calls find the
                ' source and go straight to writing.
                EventLog.CreateEventSource(AppName, LogName)
            End If

            objEventLog.Source = AppName

            'WriteEntry is overloaded; this is one
            'of the simpler versions
            objEventLog.WriteEntry(Entry, EventType)
        Catch Ex As Exception

        Finally
            objEventLog.Dispose()
            objEventLog = Nothing
        End Try

    End Sub

#Region "member vars"
    ''' <summary>
    ''' The single loaded document shared by the read path and the three-argument WriteConfigInfo.
    ''' It holds whatever was on disk when this instance was constructed.
    ''' </summary>
    Private Doc As New XmlDocument
    ''' <summary>
    ''' Set only after a successful load. GetConfigInfo checks it so a failed constructor yields
    ''' empty strings rather than errors.
    ''' </summary>
    Dim doesExist As Boolean = False
#End Region

#Region "properties"
    ''' <summary>
    ''' Written by WriteConfigFile under the key "temp".
    ''' </summary>
    Private mPathToTempbin As String = String.Empty
    <System.ComponentModel.Description("Path To Temp Folder")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("Application")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
    <DesignOnlyAttribute(False)> _
    <BindableAttribute(False)> _
    Public Property PathToTempFolder() As String
        Get
            Return mPathToTempbin
        End Get
        Set(ByVal Value As String)
            mPathToTempbin = Value
        End Set
    End Property

    ''' <summary>
    ''' Used as the section element name under /configuration when WriteConfigFile saves the
    ''' settings. When it is empty, the four-argument WriteConfigInfo exits and nothing is written.
    ''' </summary>
    Private mConfigName As String = String.Empty
    <System.ComponentModel.Description("Name of the ConfigFile")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("Application")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property ConfigFileName() As String
        Get
            Return mConfigName
        End Get
        Set(ByVal Value As String)
            mConfigName = Value
        End Set
    End Property

    ''' <summary>
    ''' Save target for every write. It is set by the constructor on a successful load but can be
    ''' replaced through the property, which redirects later saves.
    ''' </summary>
    Private mPathConfigFile As String = String.Empty
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("Application")> _
    <System.ComponentModel.Description("Path To Temp Folder")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property PathConfigFile() As String
        Get
            Return mPathConfigFile
        End Get
        Set(ByVal Value As String)
            mPathConfigFile = Value
        End Set
    End Property

    ''' <summary>
    ''' The database, server, login and password fields map to the keys "db", "svr", "uid" and "pwd"
    ''' in WriteConfigFile.
    ''' </summary>
    Dim mDB As String = String.Empty
    <System.ComponentModel.Description("Database")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("SQL Connection")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property Database() As String
        Get
            Return mDB
        End Get
        Set(ByVal Value As String)
            mDB = Value
        End Set
    End Property

    Dim mServer As String = String.Empty
    <System.ComponentModel.Description("Name of the SQL Server")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("SQL Connection")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property SQLServer() As String
        Get
            Return mServer
        End Get
        Set(ByVal Value As String)
            mServer = Value
        End Set
    End Property

    Dim mLogin As String = String.Empty
    <System.ComponentModel.Description("SQL login")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("SQL Connection")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property Login() As String
        Get
            Return mLogin
        End Get
        Set(ByVal Value As String)
            mLogin = Value
        End Set
    End Property
    Dim mPwd As String = String.Empty
    <System.ComponentModel.Description("SQL Password")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("SQL Connection")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property Password() As String
        Get
            Return mPwd
        End Get
        Set(ByVal Value As String)
            mPwd = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True and is stored as the text "True" or "False" under the key "nt".
    ''' </summary>
    Dim mWinAuth As Boolean = True
    <System.ComponentModel.Description("Use Windows Auth")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("SQL Connection")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
        <DesignOnlyAttribute(False)> _
        <BindableAttribute(False)> _
        Public Property UseWinAuth() As Boolean
        Get
            Return mWinAuth
        End Get
        Set(ByVal Value As Boolean)
            mWinAuth = Value
        End Set
    End Property


#End Region

#Region "Constructors"
    Public Sub New(ByVal aFileName As String)
        Try

            ' Both argument checks throw into the outer Catch. There they are only logged, so the
            ' instance is still created, with doesExist False and an empty config path.
            If aFileName Is Nothing Then Throw New ArgumentNullException("File name is Nothing")

            If aFileName.Length = 0 Then Throw New ArgumentNullException("File name len is 0")


            Try
                ' Clearing the resolver stops Load from fetching external DTDs or entities
                ' referenced by the file.
                Doc.XmlResolver = Nothing
                Doc.Load(aFileName)
                ' Recorded only after Load succeeds, so a failed load leaves the save path empty.
                mPathConfigFile = aFileName.ToString
                doesExist = True
            Catch e As Exception
                ' Rewraps the failure as a plain Exception carrying the full original text. The
                ' outer handler then logs it prefixed with the constructor's reflected name
                ' ".ctor".
                Throw New Exception(e.ToString)
            Finally

            End Try

        Catch ex As Exception
            WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")

        Finally
        End Try
    End Sub
#End Region


#Region "Methods"

    'This writes a key
    Private Sub WriteConfigInfo(ByVal aSection As String, ByVal aKey As String, _
                                ByVal aValue As String, ByVal aFileName As String)

        Try
            ' An empty section or file name is a silent no-op rather than an error.
            If aSection.Length = 0 Then Exit Sub

            If aFileName.Length = 0 Then Exit Sub

            ' A new instance reloads the file from disk, so each key written is saved separately.
            ' Writes never update the caller's own in-memory Doc.
            Dim cfgFile As New CfgReader(aFileName)
            cfgFile.WriteConfigInfo(aSection, aKey, aValue)
            cfgFile = Nothing
        Catch ex As Exception
            WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        Finally
        End Try
    End Sub

    Private Function WriteConfigInfo(ByVal aSection As String, _
                                            ByVal aKey As String, _
                                            ByVal aValue As String) As Boolean

        Dim tempNode As Xml.XmlNode = Nothing
        Dim parentNode As Xml.XmlNode = Nothing

        Try
            ' The empty-string arguments double as commands: an empty key removes the whole
            ' section, and an empty value removes one key.
            If aKey.Length = 0 Then
                'Delete a Section
                tempNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection)
                ' Deleting a missing section counts as success and skips the save.
                If tempNode Is Nothing Then Return True  'doesnt exist to delete
                'delete all the key nodes first
                tempNode.RemoveAll()
                parentNode = Doc.DocumentElement.SelectSingleNode("configuration")
                parentNode.RemoveChild(tempNode)
            ElseIf aValue.Length = 0 Then
                'Delete a key
                tempNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection)
                If tempNode Is Nothing Then Return True 'doesnt exist
                ' parentNode is reused here to hold the key element itself, while tempNode holds
                ' its section.
                parentNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection & "/" & aKey)
                If parentNode Is Nothing Then Return True 'doesnt exist
                'see if key was removed
                If tempNode.RemoveChild(parentNode) Is Nothing Then
                    ' Reports failure when RemoveChild returns Nothing. The document is then not
                    ' saved.
                    Return False
                End If
            Else
                'write/read new value
                'look for key
                tempNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection & "/" & aKey)
                ' When the key is missing, it is created, along with its section if that is
                ' missing too.
                If tempNode Is Nothing Then
                    'key doesnt exist
                    parentNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection)
                    'see if parent exists
                    Dim newChild As Xml.XmlElement
                    If parentNode Is Nothing Then
                        'write a new parent node and a new child node
                        newChild = Doc.CreateElement(aSection)
                        ' The new section is appended directly under the document's root element,
                        ' whatever that element is named.
                        parentNode = Doc.DocumentElement.AppendChild(newChild)
                        If parentNode Is Nothing Then Return False 'could not add parent
                        newChild = Doc.CreateElement(aKey)
                        newChild.InnerText = aValue
                        If parentNode.AppendChild(newChild) Is Nothing Then Return False 'could not add key
                    Else 'parent node does exist so add child
                        newChild = Doc.CreateElement(aKey)
                        newChild.InnerText = aValue
                        parentNode.AppendChild(newChild)
                    End If
                Else 'tempnode is the row with the key value /configuration/aSection/aKey
                    ' An existing key has its text replaced, which also discards any child
                    ' elements it had.
                    tempNode.InnerText = aValue
                End If
            End If
            ' Reached only after a change was made. The early Return paths above leave the file
            ' untouched.
            Doc.Save(mPathConfigFile)
        Catch ex As Exception
            WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        End Try

    End Function
    ''' <summary>
    ''' Writes all six settings into the section named by ConfigFileName, saving the file once per
    ''' key. For example, with Password empty, the "pwd" call takes the delete-key path, so any
    ''' stored password is removed rather than set to blank.
    ''' </summary>
    Public Sub WriteConfigFile()
        Try
            WriteConfigInfo(mConfigName, "svr", mServer, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "db", mDB, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "uid", mLogin, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "pwd", mPwd, mPathConfigFile.ToString)
            ' CStr turns the Boolean into "True" or "False". Since that text is never empty, the
            ' "nt" key is always written, never deleted.
            WriteConfigInfo(mConfigName, "nt", CStr(mWinAuth), mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "temp", mPathToTempbin, mPathConfigFile.ToString)
        Catch ex As Exception
            WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text of /configuration/aSection/aKey from the document loaded at construction.
    ''' It gives aDefaultValue only when that node is missing. An unloaded file or an empty section
    ''' or key name returns String.Empty instead of the default.
    ''' </summary>
    Public Function GetConfigInfo(ByVal aSection As String, ByVal aKey As String, ByVal aDefaultValue As String) As String
        Dim strTemp As String

        Try
            ' Values saved since construction are not visible here, because writes go through a
            ' reloaded copy.
            If Not doesExist Then Return String.Empty

            'See if the section is present
            If aSection.Length = 0 Then Return String.Empty

            'See that key is present
            If aKey.Length = 0 Then Return String.Empty


            ' If getKeyValue fails and returns Nothing, ToString throws. The Catch below then logs
            ' it.
            strTemp = getKeyValue(aSection, aKey, aDefaultValue).ToString

        Catch ex As Exception
            WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        Finally

        End Try

        ' After a logged exception, strTemp was never assigned, so the caller receives Nothing.
        Return strTemp
    End Function

    ''' <summary>
    ''' Looks up one key by absolute XPath and falls back to the supplied default when no node
    ''' matches.
    ''' </summary>
    Private Function getKeyValue(ByVal aSection As String, _
                                 ByVal aKey As String, _
                                 ByVal aDefaultValue As String) As String

        'Get value
        Dim strTemp As String
        Dim rowNode As Xml.XmlNode

        Try
            ' The names are concatenated into the XPath unescaped, so they must be valid element
            ' names. A name such as "db 1" makes SelectSingleNode throw, and the error is logged.
            rowNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection & "/" & aKey)
            If rowNode Is Nothing Then
                Return aDefaultValue
            End If

            ' InnerText joins the text of all descendants, so a key element with nested children
            ' returns their combined text.
            strTemp = rowNode.InnerText
        Catch ex As Exception
            WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        Finally
        End Try


        ' Returns Nothing when the lookup threw, since strTemp was never set.
        Return strTemp
    End Function

#End Region


End Class
