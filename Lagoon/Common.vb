Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Drawing.Color
Imports System.ComponentModel
Imports XMLCfgFile.CfgReader
Imports System.reflection

''' <summary>
''' Holds the application's shared state and helpers: connection settings, file paths loaded by
''' ReadInConfig, registry access, and builders that read SQL text from embedded resources and fill
''' its '?' or '~' placeholders. QueryString turns the shared fields into a connection string, fills
''' a DataSet named after the query and leaves a matching grid style in dgs for the caller.
''' WriteDataSetToFile appends rows to a delimited text file, and ReadDs3file later reads it back
''' and renders it as an HTML report through CreateBaseFile, BuildHtmlTable and AppendData. Failures
''' go to ErrHandler, which shows messages, sets ErrCode and appends to the error log. ReadInConfig
''' has to run before any routine that builds a path from the configured fields.
''' </summary>
Module Common
    'Used for sizing grids
    Friend dgs As DataGridTableStyle
    Friend m As MethodInfo
    Friend onHold As Boolean
    ''' <summary>
    ''' Set by QueryString the first time it reports SQL error 446; while it stays True, later 446
    ''' errors are neither shown nor logged.
    ''' </summary>
    Friend err446 As Boolean
    Friend blnRecord As Boolean
    Friend blnStartStopMonitor As Boolean
    ''' <summary>
    ''' BuildHtmlTable checks this once per row. When it is True the report build stops, and the
    ''' flag is put back to False so the next build starts uncancelled.
    ''' </summary>
    Friend blnCancel As Boolean
    REM Tells whether to record to HDD or Grid
    Declare Auto Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibrary" (ByVal lpFileName As String) As IntPtr

    ''' <summary>
    ''' SetActiveNodeToRoot reads XTree through this field, so it must be assigned before that
    ''' routine runs; while it is Nothing the call fails into ErrHandler.
    ''' </summary>
    Friend mainForm As frmMain

    ''' <summary>
    ''' Tags of open child windows, re-sorted on every search. While it is Nothing, SearchChildArray
    ''' returns 0 and ManageChildTag does nothing, so other code has to create the list first.
    ''' </summary>
    Friend arrChildren As ArrayList

#Region "FrMain Window Handles & Misc"

    ''' <summary>
    ''' XPThemesEnabled uses this only to check that uxtheme.dll exports IsThemeActive before it
    ''' calls the DllImport declaration below, so a missing export never reaches that call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll"), System.Security.SuppressUnmanagedCodeSecurity()> Friend Function GetProcAddress(ByVal library As IntPtr, ByVal procName As String) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32.dll"), System.Security.SuppressUnmanagedCodeSecurity()> Friend Function FreeLibrary(ByVal library As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' IsThemeActive reports whether a visual style is active for the session, and IsAppThemed
    ''' reports whether it applies to this application; XPThemesEnabled needs both to be True.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("uxtheme.dll"), System.Security.SuppressUnmanagedCodeSecurity()> Friend Function IsThemeActive() As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("uxtheme.dll"), System.Security.SuppressUnmanagedCodeSecurity()> Friend Function IsAppThemed() As Boolean
    End Function

    Friend mInfoMessageTitle As String = "Annoying Infomation Message"
    ''' <summary>
    ''' Resolved once, when the module first loads, through GetApplicationPath. It holds the App
    ''' Paths default value registered for that executable, or an empty string when none is
    ''' registered.
    ''' </summary>
    Friend FireFoxBrowserPath As String = GetApplicationPath("firefox.exe")
    ''' <summary>
    ''' Set by ReadOptions to an executable name or to empty. BuildHtmlTable opens the report with
    ''' it, and empty means the shell's default handler for the file.
    ''' </summary>
    Friend BioBrowserName As String = String.Empty
    ''' <summary>
    ''' Filled from the registry by ReadOptions; it stays empty when the value is missing, because
    ''' ReadRegValue returns an empty string in that case.
    ''' </summary>
    Friend BioSavePath As String = String.Empty

    REM ConvertStringToXYPoint----------------------------------------------------------
    Friend winX As Integer = 0
    Friend winY As Integer = 0

    ''' <summary>
    ''' Directory of the running assembly. Every configured relative path is appended to it by plain
    ''' concatenation, which is why the configured values start with a slash, e.g. sAppPAth &amp;
    ''' "/ErrorLog.txt".
    ''' </summary>
    Friend sAppPAth As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

    REM Used for determight of bio
    Friend nParentSQL As String = String.Empty
    REM AddTabs()
    Friend sActiveNode As String = String.Empty

    REM Error Display
    Friend ErrCode As Integer = 0

    REM ConnectionStrings

    Private sConnect As String = String.Empty
    REM MS End Connection Strings
    Friend sSRX As String = String.Empty
    ''' <summary>
    ''' sSRX, sUIDx and sPWDX are read by SQLConnSQLAuth and SQLConnWinAuth each time a connection
    ''' string is built, so a change takes effect on the next QueryString call.
    ''' </summary>
    Friend sUIDx As String = String.Empty
    Friend sPWDX As String = String.Empty
    ''' <summary>
    ''' Database for the next connection string. QueryString overwrites it on every call, using
    ''' "master" when its db argument is the default "x", and the value stays in place for later
    ''' strings built directly.
    ''' </summary>
    Friend sDBx As String = "master"
    ''' <summary>
    ''' True makes QueryString connect with Windows authentication through SQLConnWinAuth; False
    ''' uses the stored user ID and password through SQLConnSQLAuth.
    ''' </summary>
    Friend nt As Boolean = True

    REM ---------------------------

    REM Paths
    Friend sScripts As String = String.Empty
    ''' <summary>
    ''' Like sScripts, each of these is a '~'-separated list read by ReadInConfig. Its entries match
    ''' names of report builders in this module, such as TableCreateDate and ProcTextRPT.
    ''' </summary>
    Friend sViewScripts As String = String.Empty
    Friend sProcScripts As String = String.Empty
    Friend sFunctionScripts As String = String.Empty

    REM Debug
    Friend InDebugMode As Boolean = True

    REM Config File
    Friend pbVal As Integer = 0
    ''' <summary>
    ''' Path fields filled by ReadInConfig, each relative to sAppPAth. ds3FilePath is the file
    ''' WriteDataSetToFile appends to, while ReadDs3file reads datafolder &amp; ds3File. The
    ''' defaults "/data" and "/ds3.txt" join to the same "/data/ds3.txt".
    ''' </summary>
    Friend ds3FilePath As String = String.Empty
    ''' <summary>
    ''' The first line of this file supplies the column delimiter, after its '=', for both
    ''' WriteDataSetToFile and ReadDs3file.
    ''' </summary>
    Friend xSchema As String = String.Empty
    Friend datafolder As String = String.Empty
    Friend ds3File As String = String.Empty
    ''' <summary>
    ''' Target of the HTML report: CreateBaseFile truncates it, AppendData adds to it and
    ''' BuildHtmlTable opens it in a browser.
    ''' </summary>
    Friend cnnstatspath As String = String.Empty ' "/tempbin/ConnectionStats.htm"
    ''' <summary>
    ''' Error log that WriteToErrorLog appends to.
    ''' </summary>
    Friend errlogpath As String = String.Empty '"/ErrorLog.txt"
    Friend tempfolderpath As String = String.Empty '"/tempbin"
    Friend odregfilepath As String = String.Empty '"/c7f/odregsvr.odx"
    Friend ra0Path As String = String.Empty '"/images/ra0.ico"
    Friend ra1Path As String = String.Empty '"/images/ra1.ico"
    Friend rucpath As String = String.Empty
    Friend AppIcon As String = String.Empty
#End Region

    ''' <summary>
    ''' Returns True only on NT-family Windows version 5.1 or later, when a theme is active and the
    ''' application is themed; every other path leaves the function's default of False.
    ''' </summary>
    Friend Function XPThemesEnabled() As Boolean
        Dim os As OperatingSystem
        Dim hLib As IntPtr
        Dim hProc As IntPtr
        Try
            os = Environment.OSVersion
            If os.Platform = PlatformID.Win32NT Then
                ' Example: version 5.0 fails both tests, 5.1 passes the first test and any 6.x
                ' passes the second.
                If (os.Version.Major = 5 AndAlso os.Version.Minor >= 1) OrElse os.Version.Major > 5 Then
                    hLib = LoadLibrary("uxtheme.dll")
                    If Not hLib.Equals(IntPtr.Zero) Then
                        hProc = GetProcAddress(hLib, "IsThemeActive")
                        If Not hProc.Equals(IntPtr.Zero) Then
                            If IsThemeActive() Then
                                ' IsAppThemed is consulted only when IsThemeActive is True;
                                ' otherwise the result stays False.
                                XPThemesEnabled = IsAppThemed()
                            End If
                        End If
                    End If
                    ' Runs for whatever handle LoadLibrary returned, including zero, before the
                    ' result is returned.
                    FreeLibrary(hLib)
                End If
            End If
            Return XPThemesEnabled
        Catch ex As Exception
            ' After any exception is reported, the function returns its default of False.
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Function

#Region "Child Form Handling"

    ''' <summary>
    ''' Returns the tag's index when it is found. Otherwise it returns a negative number, the
    ''' complement of the position where the tag would be inserted, e.g. -1 for a tag that sorts
    ''' before every entry.
    ''' </summary>
    Friend Function SearchChildArray(ByVal mTag As String) As Integer
        Dim i As Integer
        Try
            If Not (arrChildren Is Nothing) Then
                ' BinarySearch needs a sorted list, and ManageChildTag appends new tags at the
                ' end, so the list is sorted again before every search.
                arrChildren.Sort()
                Dim comp As New CaseInsensitiveComparer
                i = arrChildren.BinarySearch(mTag, comp)
                Return i
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Keeps arrChildren free of duplicates. Action 0 adds the tag only when SearchChildArray finds
    ''' no match, 1 removes the match if there is one, and 2 only runs the search, which also
    ''' re-sorts the list; any other value does nothing beyond that search.
    ''' </summary>
    Friend Sub ManageChildTag(ByVal mTag As String, ByVal mAction As Integer)

        Try
            ' 0 = ADD

            ' 1 = remove
            ' 2 = Search

            If Not (arrChildren Is Nothing) Then
                Dim i As Integer = SearchChildArray(mTag)
                Select Case mAction
                    Case 0
                        If i < 0 Then
                            arrChildren.Add(mTag.ToString)
                        End If
                        REM ADD
                    Case 1
                        ' The index from SearchChildArray is still valid here because nothing
                        ' changes the list between the search and the removal.
                        If i >= 0 Then arrChildren.RemoveAt(i)
                    Case 2
                        REM Exist?
                        REM Do Nothing - i Var Should Display Value
                End Select

            End If

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' A missing registry value leaves the matching field empty, because ReadRegValue returns an
    ''' empty string on failure; an unknown browser code is treated like code 0.
    ''' </summary>
    Friend Sub ReadOptions()
        '********************************************************************************
        'Procedure:       readoptions()
        'Date:            12/30/2010
        '
        'Description:   This routine reads in settings from the registry.
        'Parameters:    None
        '
        'Returns:       None
        '********************************************************************************
        Dim s As String = String.Empty

        BioSavePath = ReadRegValue(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosavepath")
        ' Both settings come from the same key, but each value is read on its own, so one missing
        ' value does not stop the other from being read.
        s = ReadRegValue(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biobrowser")

        REM 0 = Text Editor, 1 = Internet Explorer, 2 = FireFox
        If s = "0" Then
            BioBrowserName = String.Empty
        ElseIf s = "1" Then
            BioBrowserName = "IExplore.exe"
        ElseIf s = "2" Then
            BioBrowserName = "firefox.exe"
        Else
            BioBrowserName = String.Empty
        End If


    End Sub

    ''' <summary>
    ''' Bold header font given to every grid style that CreateDGS builds.
    ''' </summary>
    Friend fb As Font = New System.Drawing.Font("Verdana", 8.25, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))


    ''' <summary>
    ''' Grids without a data source are skipped. ExtendLastColumn runs after autosizing because it
    ''' measures the last visible column's position from the widths that autosizing has just set.
    ''' </summary>
    Friend Sub dg_sizeChange(ByVal dg As DataGrid, ByVal style As String, Optional ByVal extendlast As Boolean = True)
        '*********************************************************************************
        'This routine works in conjunction with the autosize routine within a datagrid.
        'Its only purpose is to make sure that the last column gets extended to the width
        'of the datagrid minus the verticalscrollbar(if one is visible).
        'In certain situations use of this is not recommended.
        '*********************************************************************************
        On Error Resume Next

        ' A grid that no form holds yet has no BindingContext to count its rows with.
        If Not dg.DataSource Is Nothing AndAlso Not dg.BindingContext Is Nothing Then
            ' The style name picks which table style in dg.TableStyles is sized, and the same name
            ' is looked up again for ExtendLastColumn.
            modGrid.AutoSizeDataGridColumns(dg, style, 2)

            If extendlast = True Then ExtendLastColumn(dg, dg.TableStyles(style))
        End If




    End Sub

    ''' <summary>
    ''' Returns the named value as text, or an empty string when the key or value is missing or any
    ''' step throws. Callers learn why a result is empty only through ErrInfo, and a value stored as
    ''' an empty string reads the same as a missing one.
    ''' </summary>
    Friend Function ReadRegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String
        Dim RK As RegistryKey
        Dim RSK As RegistryKey
        Dim retVal As String = String.Empty

        'Determine Hive to Use
        Select Case Hive
            ' Maps the enum to the matching predefined root key; no key is opened here, so RK
            ' needs no closing.
            Case Microsoft.Win32.RegistryHive.ClassesRoot : RK = Registry.ClassesRoot
            Case Microsoft.Win32.RegistryHive.CurrentConfig : RK = Registry.CurrentConfig
            Case Microsoft.Win32.RegistryHive.CurrentUser : RK = Registry.CurrentUser
            Case Microsoft.Win32.RegistryHive.DynData : RK = Registry.DynData
            Case Microsoft.Win32.RegistryHive.LocalMachine : RK = Registry.LocalMachine
            Case Microsoft.Win32.RegistryHive.PerformanceData : RK = Registry.PerformanceData
            Case Microsoft.Win32.RegistryHive.Users : RK = Registry.Users
        End Select

        Try
            RSK = RK.OpenSubKey(Key)
            If Not RSK Is Nothing Then
                ' GetValue yields Nothing for a missing value, so ToString throws, and the Catch
                ' records the message while retVal stays empty.
                retVal = RSK.GetValue(ValueName).ToString()
            End If

        Catch ex As Exception
            ErrInfo = ex.Message

        Finally
            If Not RSK Is Nothing Then RSK.Close()
            ' This runs after both success and failure. A caught exception keeps its own message,
            ' and only a silent empty result gets the generic one.
            If ErrInfo.Length = 0 AndAlso retVal.Length = 0 Then
                ErrInfo = "No value found for requested registry key"
            End If

        End Try
        Return retVal
    End Function

    'Write to registry
    Friend Function WriteToRegistry(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive,
                           ByVal SubKeyName As String,
                           ByVal ValueName As String,
                           ByVal Value As Object) As Boolean

        Dim RK As RegistryKey
        Dim RSK As RegistryKey
        Dim retVal As String = String.Empty
        Dim boolRetVal As Boolean = False

        ' Returns True once SetValue completes. Any exception from opening, creating or writing is
        ' swallowed and gives False, so the caller sees no message and nothing is logged.
        Try
            'Determine Hive to Write
            Select Case ParentKeyHive
                Case Microsoft.Win32.RegistryHive.ClassesRoot : RK = Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig : RK = Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser : RK = Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData : RK = Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine : RK = Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData : RK = Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users : RK = Registry.Users
            End Select

            ' The key is opened writable because SetValue on a read-only handle throws.
            ' CreateSubKey covers a key that does not exist yet, creating any missing parent keys
            ' as well.
            RSK = RK.OpenSubKey(SubKeyName, True)      'Open Read/Write
            If RSK Is Nothing Then
                'Create the specified sub key
                RSK = RK.CreateSubKey(SubKeyName)
            End If

            'Write key/value
            RSK.SetValue(ValueName, Value)
            boolRetVal = True

        Catch ex As Exception
            boolRetVal = False
        End Try
        Return boolRetVal
    End Function
    'Read the registry and return a value
    Public Function GetApplicationPath(ByVal exeName As String) As String
        Dim key As RegistryKey
        Dim AppPath As String = String.Empty
        Try
            ' Looks up the App Paths entry for the executable, whose unnamed default value holds
            ' its full path. A missing key leaves key as Nothing, so GetValue throws and the
            ' function returns an empty string.
            key = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\" & exeName)
            AppPath = CStr(key.GetValue(""))
        Catch ex As Exception
            Return ""
        Finally
            If Not key Is Nothing Then key.Close()
        End Try
        Return AppPath
    End Function
    'Read in Embedded SQL Resources
    Friend Function ReadEmbeddedSQL(ByVal strName As String) As String
        Try
            Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            ' Manifest resource names are the fixed prefix plus the file name, matched
            ' case-sensitively, so strName must be exact, e.g. "TableSchema.sql". A wrong name
            ' makes GetManifestResourceStream return Nothing, and the function then returns an
            ' empty string.
            Dim input As System.IO.Stream = executingAssembly.GetManifestResourceStream("Lagoon." & strName)
            Dim SQL As String = String.Empty
            If Not input Is Nothing Then
                Dim sr As New System.IO.StreamReader(input)
                sql = sr.ReadToEnd
                sr.Close()
                sr = Nothing
            End If

            ' Every query builder below returns this text, some after replacing placeholders. If
            ' an exception occurs, it is reported through ErrHandler and the function returns
            ' Nothing.
            Return sql

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Function

#Region "Database scripts"
    Friend Sub ReadInConfig()
        '********************************************************************************
        'Procedure:       ReadInConfig
        'Date:            12/08/2007
        '
        'Description:   This routine reads in settings from the XML settings file
        '
        'Parameters:    None
        '
        'Returns:       None
        '********************************************************************************
        Try
            ' The XML file sits beside the executable. Each GetConfigInfo call names a section and
            ' a key, and its third argument is the same value shown beside the corresponding field
            ' declaration; the results overwrite the path fields declared above.
            Dim cfgf As New XMLCfgFile.CfgReader(sAppPAth & "/OdessaConfig.xml")
            With cfgf
                ' The four script lists are '~'-separated names that match report builders in this
                ' module, such as TableCreateDate, ViewRPT and ProcTextRPT.
                sScripts = .GetConfigInfo("odessa", "tblscript", "TableCreateDate~TableSize~TableSchema~TableDepends~FindForeignKeyTable~TableDefaults~TableRules~Triggers~TableIndexes")
                sViewScripts = .GetConfigInfo("odessa", "vwscript", "TableCreateDate~ViewRPT~TableIndexes~TableDepends")
                sProcScripts = .GetConfigInfo("odessa", "procscript", "TableCreateDate~ProcParamsRPT~TableDepends~ProcTextRPT")
                sFunctionScripts = .GetConfigInfo("odessa", "functionscript", "TableCreateDate~FunctionParamsRPT~TableDepends~ProcTextRPT")
                ds3FilePath = .GetConfigInfo("odessa", "ds3FilePath", "/data/ds3.txt")
                xSchema = .GetConfigInfo("odessa", "xSchema", "/data/Xschema.ini")
                datafolder = .GetConfigInfo("odessa", "datafolder", "/data")
                ds3File = .GetConfigInfo("odessa", "ds3File", "/ds3.txt")
                cnnstatspath = .GetConfigInfo("odessa", "cnnstatspath", "/tempbin/ConnectionStats.htm")
                errlogpath = .GetConfigInfo("odessa", "errlogpath", "/ErrorLog.txt")
                tempfolderpath = .GetConfigInfo("odessa", "tempfolderpath", "/tempbin")
                odregfilepath = .GetConfigInfo("odessa", "odregfilepath", "/c7f/odregsvr.odx")
                ra0Path = .GetConfigInfo("odessa", "ra0Path", "/images/ra0.ico")
                ra1Path = .GetConfigInfo("odessa", "ra1Path", "/images/ra1.ico")
                rucpath = .GetConfigInfo("odessa", "rucpath", rucpath)
                AppIcon = .GetConfigInfo("odessa", "appicon", "/images/LagoonIcon16.ico")
            End With
            cfgf = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Appends every row of table dsname to the ds3 file, one line per row. Values are joined by a
    ''' quote, the delimiter and a quote, and the line ends with a quote: with delimiter "~2~" and
    ''' values A and B the line is A"~2~"B". ReadDs3file strips all quotes and splits on the
    ''' delimiter, so values must not contain either.
    ''' </summary>
    Friend Sub WriteDataSetToFile(ByVal ds As DataSet, ByVal dsname As String)

        '********************************************************************************
        'Modifications:
        'Slight mod to this routine to accomadate use of a column - delimiter
        'which is located in the XSchema.ini file. By default the delimiter
        'is set to "~2~".
        '********************************************************************************

        Dim ArrBioData As ArrayList
        Dim Delimiter As String
        Dim dsFileWriter As StreamWriter
        Dim StrLine As String
        Dim readstring As StreamReader
        Dim intpos As Integer
        Dim i As Integer
        Dim sb_cnt As StringBuilder
        Dim x As Integer
        Dim j As Integer

        ' Both guards show a message and return without writing; dsname = Nothing is also True for
        ' an empty name.
        If ds Is Nothing Then
            MsgBox("Common.WriteDataSetToFile - ds is Nothing", MsgBoxStyle.Exclamation, "Param is Nothing")
            Exit Sub
        End If

        If dsname = Nothing Then
            MsgBox("Common.WriteDataSetToFile - dsname is Nothing", MsgBoxStyle.Exclamation, "Param is Nothing")
            Exit Sub
        End If

        Try

            ' When the first table has no rows, nothing is done, not even the delimiter check.
            If ds.Tables.Item(0).Rows.Count > 0 Then
                Delimiter = String.Empty

                ' The delimiter is the text after the first '=' on the schema file's first line,
                ' at most four characters; a line such as "Delimiter=~2~" gives "~2~". A first
                ' line without '=', or a missing file, ends the routine with a message before
                ' anything is written.
                If File.Exists(sAppPAth & xSchema) Then
                    readstring = New StreamReader(sAppPAth & xSchema)
                    StrLine = readstring.ReadLine()
                    readstring.Close()
                    If StrLine.Length > 0 Then
                        intpos = InStr(StrLine.ToString, "=")
                        If intpos > 0 Then
                            Delimiter = Mid(StrLine.ToString, intpos + 1, 4)
                        Else
                            MsgBox("Common.WriteDataSetToFile - i=0", MsgBoxStyle.Exclamation, "Value is Nothing")
                            Exit Sub
                        End If
                    End If
                Else
                    MsgBox("Common.WriteDataSetToFile - " & sAppPAth & xSchema.ToString & " not found", _
                    MsgBoxStyle.Exclamation, "File Not Found")
                    Exit Sub
                End If

                ' All rows are formatted in memory before the file is opened, so a failure while
                ' formatting leaves the file untouched.
                ArrBioData = New ArrayList

                For i = 0 To ds.Tables(dsname).Rows.Count - 1
                    sb_cnt = New StringBuilder()
                    ArrBioData.Add(sb_cnt)
                    For x = 0 To ds.Tables(dsname).Columns.Count - 1
                        ' A line break inside a value is written as a space: one line is one row.
                        sb_cnt.Append(ds.Tables(dsname).Rows(i).Item(x).ToString.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " "))
                        If x <> ds.Tables(dsname).Columns.Count - 1 Then
                            sb_cnt.Append(String.Concat(Chr(34), Delimiter.ToString, Chr(34)))
                        Else
                            sb_cnt.Append(Chr(34))
                        End If
                    Next x
                Next i

                ' True opens the file in append mode, creating it if needed, so each call adds to
                ' what earlier calls wrote.
                dsFileWriter = New StreamWriter(sAppPAth & ds3FilePath.ToString, True)

                For j = 0 To ArrBioData.Count - 1
                    dsFileWriter.WriteLine(ArrBioData(j).ToString)
                Next j

                dsFileWriter.Flush()
                dsFileWriter.Close()
                ArrBioData.Clear()
                ArrBioData = Nothing

            End If

        Catch ex As System.IO.IOException
            ' IO failures and all other exceptions are reported the same way, and either one ends
            ' the routine.
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Like the other parameterless builders below, this returns the embedded script unchanged, or
    ''' an empty string when the resource is missing.
    ''' </summary>
    Friend Function SPidStatsSQL() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("SPidStatsSQL.sql")
        Return sqlstr
    End Function
    Friend Function LoadUsers() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("LoadUsers.sql")
        Return sqlstr
    End Function


    ''' <summary>
    ''' Both arguments must be non-empty, because = Nothing is also True for "". On failure the
    ''' caller gets a query that only selects the error text, so running it still succeeds.
    ''' </summary>
    Friend Function PermissionByObjname(ByVal sObjType As String, ByVal sUserName As String) As String

        If sObjType = Nothing Then
            MsgBox("sObjType=null", MsgBoxStyle.Critical, "Input param is null")
            Return "Select 'Input param is null'"
        End If

        If sUserName = Nothing Then
            MsgBox("sUserName=null", MsgBoxStyle.Critical, "Input param is null")
            Return "Select 'Input param is null'"
        End If

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("PermissionByObjname.sql")
        ' Every '~' is replaced by the object type first and every '?' by the user name second, so
        ' a '?' inside sObjType is also replaced by the user name.
        sqlstr = Replace(sqlstr, "~", sObjType)
        sqlstr = Replace(sqlstr, "?", sUserName)
        Return sqlstr

    End Function

    Friend Function FailedJobs() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("FailedJobs.sql")
        Return sqlstr


    End Function
    ''' <summary>
    ''' Built inline rather than from a resource. SET NOCOUNT ON suppresses the row-count message,
    ''' so the batch returns only the list of names, sorted by name.
    ''' </summary>
    Friend Function getDatabases() As String

        getDatabases = "SET NOCOUNT ON"
        getDatabases &= " SELECT [name] from master..sysdatabases where version >0"
        getDatabases &= " order by name"

    End Function

    ''' <summary>
    ''' Zero or negative hours return the error select. Otherwise every '~' in the script becomes
    ''' the negated hour count, e.g. 24 gives "-24".
    ''' </summary>
    Friend Function GetDateRange(ByVal intHours As Integer) As String

        Dim rangestr As String

        If intHours <= 0 Then Return "Select 'Input param is null'"

        rangestr = "-" & CStr(intHours)
        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("GetDateRange.sql")
        sqlstr = Replace(sqlstr, "~", rangestr)
        Return sqlstr
    End Function

    Friend Function getAllObjects() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("getAllObjects.sql")
        Return sqlstr

    End Function

    ''' <summary>
    ''' DBCC SQLPERF(LOGSPACE) reports the transaction log size and the percentage used for each
    ''' database; WITH NO_INFOMSGS drops the informational message.
    ''' </summary>
    Friend Function TransactionLogSizes() As String

        TransactionLogSizes = "DBCC SQLPERF(LOGSPACE) WITH NO_INFOMSGS "
    End Function
    Friend Function hx_CachedObjects() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("CachedObjects.sql")
        Return sqlstr

    End Function
    Friend Function DBAGE() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("DBAges.sql")
        Return sqlstr

    End Function
    Friend Function dbstatus() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("dbstatus.sql")
        Return sqlstr


    End Function
    Friend Function helpuser() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("helpuser.sql")
        Return sqlstr
    End Function

    Friend Function ObjectCounts() As String

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("ObjectCounts.sql")
        Return sqlstr

    End Function

    Friend Function DatabaseSizes() As String

        '********************************************************************************
        ' 02/18/2013 Changed Script
        '********************************************************************************

        Dim sqlstr As String = String.Empty
        sqlstr = ReadEmbeddedSQL("DatabaseSizes.sql")
        Return sqlstr

    End Function

    Friend Function TableSizes() As String
        Dim SQL_Str As String = String.Empty

        SQL_Str = ReadEmbeddedSQL("TableSizesSimple.sql")
        Return SQL_Str


    End Function


    Friend Function BKUPdetail() As String

        '********************************************************************************
        'Returns the last 500 successful backups
        '********************************************************************************

        Dim SQL_Str As String = String.Empty

        SQL_Str = ReadEmbeddedSQL("Top500Backups.sql")
        Return SQL_Str


    End Function


    Friend Function TableConstraints() As String

        '********************************************************************************
        'Schema Constraints
        '********************************************************************************

        Dim SQL_Str As String = String.Empty

        SQL_Str = ReadEmbeddedSQL("TableConstraints.sql")

        Return SQL_Str
    End Function
    ''' <summary>
    ''' Like the other single-name builders below, this rejects Nothing or an empty name with a
    ''' query that selects the error text. Otherwise it replaces every '?' in the script with the
    ''' name exactly as given.
    ''' </summary>
    Friend Function TableSchema1(ByVal pname As String) As String

        If pname = Nothing Then
            Return "Select 'Input param is null'"
        End If

        Dim SQL_Str As String = String.Empty
        SQL_Str = ReadEmbeddedSQL("TableSchema.sql")
        SQL_Str = Replace(SQL_Str, "?", pname)
        Return SQL_Str
    End Function

    Friend Function ViewRPT(ByVal pname As String) As String

        If pname = Nothing Then
            Return "Select 'Input param is null'"
        End If

        Dim SQL_Str As String = String.Empty
        SQL_Str = ReadEmbeddedSQL("ViewRPT.sql")
        SQL_Str = Replace(SQL_Str, "?", pname)
        Return SQL_Str

    End Function
    Friend Function FunctionParamsRPT(ByVal fname As String) As String

        Dim SQL_Str As String = String.Empty

        If fname = Nothing Then
            Return "Select 'Input param is null'"
        End If


        SQL_Str = ReadEmbeddedSQL("UDF_Params.sql")
        SQL_Str = Replace(SQL_Str, "?", fname)
        Return SQL_Str

    End Function

    Friend Function ProcParamsRPT(ByVal pname As String) As String

        Dim SQL_Str As String = String.Empty

        If pname = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("ProcParamsRPT.sql")
        SQL_Str = Replace(SQL_Str, "?", pname)
        Return SQL_Str

    End Function
    Friend Function ProcTextRPT(ByVal pname As String) As String

        Dim SQL_Str As String = String.Empty

        If pname = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("ProcTextRPT.sql")
        SQL_Str = Replace(SQL_Str, "?", pname)
        Return SQL_Str

    End Function

    Friend Function TableIndexes(ByVal tbl As String) As String

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("TableIndexes.sql")
        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function
    Friend Function TableCreateDate(ByVal tbl As String) As String

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("TableCreateDate.sql")
        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function


    Friend Function TableSize(ByVal tbl As String) As String

        '********************************************************************************
        ' 02/28/2013
        'Use Stored Procedure sp_spaceused
        'NOTE: The first execution refreshes the size information, and is useful for DBAs.
        '********************************************************************************


        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("TableSize.sql")

        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function


    Friend Function Triggers(ByVal tbl As String) As String

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("Triggers.sql")
        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function

    Friend Function FindForeignKeyTable(ByVal tbl As String) As String

        '********************************************************************************
        ' -01/16/2013 Updated & Tested
        '********************************************************************************

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If


        SQL_Str = ReadEmbeddedSQL("FindForeignKeyTable.sql")

        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function

    Friend Function ObjectDependsOn(ByVal tbl As String) As String

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("ObjectDependsOn.sql")

        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function

    Friend Function TableDefaults(ByVal tbl As String) As String

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("TableDefaults.sql")

        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str

    End Function

    Friend Function TableRules(ByVal tbl As String) As String

        Dim SQL_Str As String = String.Empty

        If tbl = Nothing Then
            Return "Select 'Input param is null'"
        End If

        SQL_Str = ReadEmbeddedSQL("TableRules.sql")

        SQL_Str = Replace(SQL_Str, "?", tbl)
        Return SQL_Str


    End Function
#End Region

#Region "Build dsFile and Html"

    ''' <summary>
    ''' Reads the ds3 file back into a 12-column table of strings and renders it as the HTML report.
    ''' Nothing happens when the file at ds3FilePath is absent, even though the lines are read from
    ''' datafolder &amp; ds3File, so both settings must point to the same file.
    ''' </summary>
    Friend Sub ReadDs3file()
        Dim readFileString As StreamReader

        Try

            Dim strDelimiter As String = String.Empty
            Dim readstring As StreamReader
            Dim strLine As String = String.Empty
            Dim datas As DataSet
            Dim StrReadLine As String
            Dim DataTbl As DataTable
            Dim dr As DataRow

            'Get the Delimiter From the XSchema.ini file.

            'We're going to use the required column delimiter field (called delimiter) to
            'splice our data into columns.

            If File.Exists(sAppPAth & xSchema) Then
                readstring = New StreamReader(sAppPAth & xSchema)
                strLine = readstring.ReadLine()
                readstring.Close()
                readstring = Nothing
                If strLine.Length > 0 Then
                    Dim intpos As Integer = InStr(strLine.ToString, "=")
                    If intpos > 0 Then
                        ' Same rule as in WriteDataSetToFile: up to four characters after the
                        ' first '='. Without an '=', only a message is shown and strDelimiter
                        ' stays empty, so Split returns each whole line as a single value in Col1.
                        strDelimiter = Mid(strLine.ToString, intpos + 1, 4)
                    Else
                        MsgBox("Length is 0")
                    End If
                End If
            Else
                MsgBox("Common.ReadDs3file - " & sAppPAth & xSchema.ToString & " not found", _
                MsgBoxStyle.Exclamation, "File Not Found")
                Exit Sub
            End If

            Dim strFolderPath As String = sAppPAth & datafolder
            datas = New DataSet
            ' An empty culture name gives the invariant culture, so the DataSet does not depend on
            ' the user's regional settings.
            datas.Locale = New System.Globalization.CultureInfo("", True)

            If File.Exists(sAppPAth & ds3FilePath.ToString) Then

                ' The twelve columns match the twelve fields BuildHtmlTable reads (items 0 to 11).
                ' A line with more fields than columns makes Rows.Add throw, and a line with fewer
                ' leaves the remaining columns DBNull.
                DataTbl = New DataTable("ds3")
                DataTbl.Columns.Add("Col1")
                DataTbl.Columns.Add("Col2")
                DataTbl.Columns.Add("Col3")
                DataTbl.Columns.Add("Col4")
                DataTbl.Columns.Add("Col5")
                DataTbl.Columns.Add("Col6")
                DataTbl.Columns.Add("Col7")
                DataTbl.Columns.Add("Col8")
                '****************************
                DataTbl.Columns.Add("Col9")
                DataTbl.Columns.Add("Col10")
                DataTbl.Columns.Add("Col11")
                DataTbl.Columns.Add("Col12")
                '****************************

                dr = DataTbl.NewRow()
                ' create new row
                DataTbl.Rows.Add(dr)

                ' The blank row added first has DBNull in every column, so BuildHtmlTable writes
                ' neither a header nor cells for it.
                readFileString = New StreamReader(strFolderPath.ToString & ds3File)

                StrReadLine = String.Empty
                Do
                    StrReadLine = readFileString.ReadLine()
                    If Not StrReadLine Is Nothing Then
                        ' All quote characters are removed before splitting, which undoes the
                        ' quotes WriteDataSetToFile placed around each delimiter and at the end of
                        ' each line.
                        DataTbl.Rows.Add(Split(Replace(StrReadLine, Chr(34), ""), strDelimiter))
                    End If
                Loop Until StrReadLine Is Nothing
                ' clean up
                If Not readFileString Is Nothing Then readFileString.Close() : readFileString = Nothing

                ' A new named DataSet replaces the earlier one, and only this one receives the
                ' table and is passed on.
                datas = New DataSet("ds3")
                datas.Locale = New System.Globalization.CultureInfo("", True)
                datas.Tables.Add(DataTbl)

                ' CreateBaseFile must come first: it truncates the report file and writes the
                ' header that BuildHtmlTable's appends follow.
                CreateBaseFile()
                'BuildHtmlTable then goes through the data and builds it into a html page for viewing
                BuildHtmlTable(datas)

                If Not datas Is Nothing Then datas.Dispose()
                If Not DataTbl Is Nothing Then DataTbl.Dispose()
            End If


        Catch ex As Exception
            ' readFileString may still be open when reading failed, so it is closed before the
            ' error is reported.
            If Not readFileString Is Nothing Then readFileString.Close()
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' FileMode.Create empties any earlier report, so each run starts a new page, whose header
    ''' carries the current date and time in long formats.
    ''' </summary>
    Private Sub CreateBaseFile()

        Try
            Dim str As String = String.Empty
            Dim fs As FileStream
            Dim sw As StreamWriter


            fs = New FileStream(sAppPath & cnnstatspath, FileMode.Create)
            sw = New StreamWriter(fs)

            str = "<!DOCTYPE HTML Friend -//W3C//DTD HTML 4.01 Transitional//EN > "
            str &= "<html>"
            str &= "<head>"
            str &= "<title>Connection Statistics</title>"
            str &= "<meta http-equiv=Content-Type content=text/html> "
            str &= "</head>"
            str &= "<body>"
            str &= "<p><img src='ReportGeneratorLogo.jpg' width='506' height='70'></p>"
            str &= "<p><font face=Arial, Helvetica, sans-serif><strong><font size=3>User Connection Statistics</font></strong><br>"
            str &= "<font size=2>Report generated on: " & Now.ToLongDateString & Space(1) & Now.ToLongTimeString & "<br>"
            str &= "</font></font></p>"

            sw.Write(str)

            If Not sw Is Nothing Then sw.Close()
            If Not fs Is Nothing Then fs.Close()

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Rows must arrive ordered by column 1 and then by column 0. A header row is written whenever
    ''' column 1 changes, and a sub-header whenever column 0 changes, compared case-insensitively,
    ''' so unordered input repeats headers.
    ''' </summary>
    Private Sub BuildHtmlTable(ByVal UCds As DataSet)

        Dim str As String = String.Empty
        Dim strFile As String = String.Empty
        Dim dr As DataRow
        Dim i As Integer

        Dim lastid As String
        Dim lastdb As String
        ' Row index at which the buffered HTML is next flushed to the file; it moves up by ten
        ' after each flush.
        Dim rowcnt As Integer = 10

        Dim total As Integer = UCds.Tables(0).Rows.Count
        Dim frmpb As New frmStatus(total)

        frmpb.Show()
        ' DoEvents lets the status form paint before the loop starts.
        Application.DoEvents()
        frmpb.ProgressBar1.Step = 1
        pbVal = 0

        Try
            str = "<table width=100% border=1 cellspacing=0 bordercolor=#CCCCCC>"
            str &= "<tr>"
            str &= "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Database</font></strong></td>"
            str &= "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Host</font></strong></td>"
            str &= "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Program</font></strong></td>"
            str &= "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Login</font></strong></td>"
            str &= "<td width=35% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>I/O</font></strong></td>"
            str &= "<td width=35% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>CPU</font></strong></td>"
            str &= "<td width=25% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Memory(mb)</font></strong></td>"
            str &= "<td width=35% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Locks</font></strong></td>"
            str &= "<td width=45% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Minutes</font></strong></td>"
            str &= "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>SQL Statement</font></strong></td>"
            str &= "</tr>"

            ' The header row goes to the file at once, and str is reset so the loop's buffer
            ' starts empty.
            AppendData(str)

            str = String.Empty
            lastid = String.Empty
            lastdb = String.Empty

            If Not UCds Is Nothing Then
                str &= "<tr>"

                For Each dr In UCds.Tables(0).Rows

                    ' This flag can only change during the loop through events that
                    ' Application.DoEvents dispatches. When it is set, the flag is cleared and the
                    ' build stops, leaving the file as written so far.
                    If Common.blnCancel = True Then
                        Common.blnCancel = False
                        MessageBox.Show("Process Cancelled!", "Status Message")
                        Exit Sub
                    End If

                    frmpb.ProgressBar1.Value = pbVal
                    pbVal = pbVal + 1
                    frmpb.ProgressBar1.PerformStep()
                    Application.DoEvents()
                    ' Shows a 1-based count, because pbVal was incremented just before, e.g.
                    ' "Processing Data Row: 1 of 40" for the first row.
                    frmpb.label2.text = "Processing Data Row: " & pbVal.ToString & " of " & total.ToString

                    ' The comparison ignores case under the invariant culture, so "Sales" and
                    ' "SALES" fall in the same group. lastdb starts empty, so a first row whose
                    ' column 1 is empty or DBNull gets no header.
                    If (String.Compare(lastdb, dr.Item(1).ToString, True, System.Globalization.CultureInfo.InvariantCulture) <> 0) Then
                        str &= "<tr>"
                        str &= "</tr>"
                        str &= "<tr>"
                        str &= "<td bgcolor='#FFFFFF' vAlign=top align=left colspan=10><b><font color='#000000' font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(1)) & "</font></b></td>"
                        lastdb = dr.Item(1).ToString
                        str &= "</tr>"
                    End If

                    If (String.Compare(lastid, dr.Item(0).ToString, True, System.Globalization.CultureInfo.InvariantCulture) <> 0) Then
                        str &= "<tr>"
                        str &= "</tr>"
                        str &= "<tr>"
                        str &= "<td bgcolor='#CCCC99' vAlign=top align=left colspan=10><b><font size=2 font color='#000000' face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(0)) & "</font></b></td>"
                        lastid = dr.Item(0).ToString
                        str &= "</tr>"
                    End If

                    ' Data cells are written only when column 2 has a value, so rows holding only
                    ' the group columns add headers alone. Columns 2 to 11 fill the ten cells
                    ' under the ten header titles.
                    If IsDBNull(dr.Item(2)) = False Then
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(2)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(3)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(4)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(5)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(6)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(7)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(8)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(9)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(10)) & "</font></td>"
                        str = str & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr.Item(11)) & "</font></td>"
                        str &= "</tr>"
                    End If

                    ' i counts rows from 0, so the first flush happens at the eleventh row (i =
                    ' 10) and then after every further ten rows (i = 20, 30, ...), which keeps the
                    ' in-memory string short.
                    If i = rowcnt Then
                        AppendData(str)
                        str = String.Empty
                        rowcnt = rowcnt + 10
                    End If

                    i = i + 1
                Next

                ' Flushes whatever the loop left unwritten, then adds an empty closing row and the
                ' closing tags.
                AppendData(str)

                str = String.Empty

                str &= "<tr>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "<td></td>"
                str &= "</tr>"

                AppendData(str)
                AppendData(AddClosingHTML)

                If Not UCds Is Nothing Then UCds.Dispose()

                str = String.Empty

                frmpb.label2.text = "Build Page..."

            End If

            ' A file URL built from the same path that AppendData wrote to.
            strFile = "file:///" & sAppPAth & cnnstatspath


            ' An empty or unrecognised BioBrowserName hands the URL to the shell's default
            ' handler, while either of the two known names starts that executable with the URL as
            ' its argument.
            Select Case BioBrowserName
                Case System.String.Empty
                    Process.Start(strFile)
                Case "IExplore.exe"
                    Process.Start(BioBrowserName, strFile)
                Case "firefox.exe"
                    Process.Start(BioBrowserName, strFile)
                Case Else
                    Process.Start(strFile)

            End Select

            frmpb.Close()
            If Not frmpb Is Nothing Then frmpb.Dispose()

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Opens, writes and closes the report file on every call, so each chunk is on disk before the
    ''' next one is built. FileMode.Append also creates a missing file, but a page written without
    ''' CreateBaseFile has no header.
    ''' </summary>
    Private Sub AppendData(ByVal str As String)

        Try
            Dim fs As New FileStream(sAppPAth & cnnstatspath, FileMode.Append)
            Dim sw As New StreamWriter(fs)

            sw.Write(str)

            If Not sw Is Nothing Then sw.Close()
            If Not fs Is Nothing Then fs.Close()

            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, "AppendData")
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the body and html elements that CreateBaseFile opened.
    ''' </summary>
    Private Function AddClosingHTML() As String

        Try
            Dim retval As String = String.Empty

            retval = "</body>"
            retval &= "</html>"

            Return retval

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Function

#End Region

    REM Common Error Handling Function
    Friend Sub ErrHandler(ByVal errornum As Integer, ByVal errString As String, ByVal fromWhere As String)

        '********************************************************************************
        'General Error Handling. In the event that we don't have a handle for
        'a particular error within this routine then we just pass a general error to the
        'user and the error log.
        '********************************************************************************

        If errornum = Nothing Then
            ' errornum = Nothing is True for 0, so an error number of 0 is logged as 9999999. The
            ' string checks below likewise catch empty strings, not only Nothing.
            errornum = 9999999
        End If

        If errString = Nothing Then
            errString = "Error String is Null"
        End If

        If fromWhere = Nothing Then
            fromWhere = "From UnKnown Location"
        End If

        Dim errstr As String = String.Empty

        ' Each case builds the log text in errstr, and some also show it. Cases 17, 18452 and
        ' 60210 only set ErrCode and leave errstr empty, so WriteToErrorLog writes nothing for
        ' them; 446, 91, 9, 170, 911 and 18456 are logged without a message box.
        Select Case errornum

            Case -2 ''''''''''Timeout...
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString & vbCrLf & "Query Timeout" & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr)

            Case 446
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString & vbCrLf & "Collation conflict" & vbCrLf & "Routine:" & fromWhere & vbCrLf

            Case 7743 ''''''''''TempDb
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr, MsgBoxStyle.Exclamation, "Error in:" & fromWhere)

            Case -2147200239

                MsgBox("Unable to scan your network for SQL Servers. You will need to manually add any SQL Servers you wish to use.", _
                MsgBoxStyle.Critical, "Network Scan Error")

                errstr = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & "Routine:" & fromWhere & vbCrLf
                ' ErrCode is the shared status that callers read after a call; this case sets it
                ' to 457 rather than to the incoming number.
                ErrCode = 457

            Case 91
                errstr = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & "Routine:" & fromWhere & vbCrLf

            Case 5 'Invalid procedure called..... On CreateDataReader
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr, MsgBoxStyle.Critical, "Error in:" & fromWhere)

            Case 3743
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString & vbCrLf & "Lost Connection to SQL Server" & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr, MsgBoxStyle.Critical, "Connection Error!")

            Case 11
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString & vbCrLf & "Lost Connection to SQL Server" & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr, MsgBoxStyle.Critical, "Connection Error!")
            Case 9
                errstr = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & "Routine:" & fromWhere & vbCrLf

            Case 1961

                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:Unable to Connect to SQL Server" & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr, MsgBoxStyle.Exclamation, "Error in:" & fromWhere)

            Case 17
                ErrCode = 17

            Case 18456 'Login Failed
                ErrCode = 18456
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString.ToString & vbCrLf & "Routine:" & fromWhere & vbCrLf


            Case 18452 'no server processes active
                ErrCode = 18452

            Case 60210 'No server processes available
                ErrCode = 60210

            Case 170 'Syntax error
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString.ToString & vbCrLf & "Routine:" & fromWhere & vbCrLf

            Case 911 'can't open database
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:" & errString.ToString & vbCrLf & "Routine:" & fromWhere & vbCrLf


            Case 515
                errstr = "Error Number:" & errornum & vbCrLf & "Error Description:Database has a null value for the dbowner." & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(errstr & vbCrLf & "This may be caused by a restored Database. Window will now close.", MsgBoxStyle.Exclamation, "Message: Null Value Error")

            Case Else
                'In the weeds for errors...something to catch the rest
                errstr = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & "Routine:" & fromWhere
                ' Any number without its own case is both shown and logged; e.g. ErrHandler(0, "",
                ' "") ends here as ErrNum 9999999, with the placeholder description and location.
                MsgBox(errstr, MsgBoxStyle.Exclamation, "Error in:" & fromWhere)

        End Select

        'Write to errorLog
        WriteToErrorLog(errstr)

    End Sub

    ''' <summary>
    ''' Appends a timestamp line, the entry and a blank line, and writes nothing for an empty entry.
    ''' The ASCII encoding turns any character outside ASCII into '?'.
    ''' </summary>
    Private Sub WriteToErrorLog(ByVal str As String)

        Try

            If (Len(str) > 0) Then
                ' The literal space plus Space(1) put two spaces between the date and the time.
                Dim errstr As String = Now.ToLongDateString & " " & Space(1) & Now.ToLongTimeString & vbCrLf

                Dim fs As New FileStream(sAppPAth & errlogpath, FileMode.Append)
                Dim sw As New StreamWriter(fs, System.Text.Encoding.ASCII)

                sw.Write(errstr & str & vbCrLf & vbCrLf)

                If Not sw Is Nothing Then sw.Close()
                If Not fs Is Nothing Then fs.Close()
            End If


        Catch ex As Exception
            ' A log that cannot be written is reported once; that report's own entry is not
            ' tried again.
            If Err.Number <> 0 AndAlso Not errorLogFailing Then
                errorLogFailing = True
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
                errorLogFailing = False
            End If

        End Try
    End Sub
    ''' <summary>
    ''' ErrHandler always ends by calling WriteToErrorLog, so without this flag a log that cannot be
    ''' written would make the two routines call each other until the stack overflowed.
    ''' </summary>
    Private errorLogFailing As Boolean

    REM Passwords
    Private mPasswordKey As String = "YOUR_PASSWORD_KEY"
    ''' <summary>
    ''' Returns the trimmed plain text for an encrypted string, or an empty string for empty input.
    ''' en must not be Nothing: reading its Length then throws a NullReferenceException, which the
    ''' ApplicationException handler does not catch. After a caught ApplicationException the
    ''' function returns Nothing.
    ''' </summary>
    Friend Function DecryptPwd(ByVal en As String) As String

        Dim oIvyEn As IvyEN.IvyEncrypt.IvyEn
        Try
            If en.Length <= 0 Then
                Return String.Empty
            End If

            oIvyEn = New IvyEN.IvyEncrypt.IvyEn
            oIvyEn.PasswordKey = mPasswordKey
            DecryptPwd = Trim(oIvyEn.Text2Decrypt(en.ToString()))
            oIvyEn.Dispose()
            oIvyEn = Nothing

        Catch ex As System.ApplicationException
            If Err.Number <> 0 Then ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)

        End Try
    End Function
    ''' <summary>
    ''' Uses the same module key as DecryptPwd and trims the result. Only ApplicationException is
    ''' reported; any other exception reaches the caller.
    ''' </summary>
    Friend Function EncryptPwd(ByVal plain As String) As String

        Try
            Dim oIvyEn As New IvyEN.IvyEncrypt.IvyEn
            oIvyEn.PasswordKey = mPasswordKey
            EncryptPwd = Trim(oIvyEn.Text2Encrypt(plain.ToString()))
            oIvyEn.Dispose()
            oIvyEn = Nothing

        Catch ex As System.ApplicationException
            If Err.Number <> 0 Then ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Function

    REM ConnectionInfo
    Friend Function ReadConnectionInfo(ByVal srv As String) As String

        'Returns the last serverconnection used by Odessa. Tuned on
        'Login.RefreshLastRecord

        Dim strpath As String

        Try
            strpath = sAppPAth & "/c7f/lconfig_" & Replace(srv.ToString, "\", "@").ToString & ".c7f"

            If File.Exists(strpath) Then
                Dim strReturnValue As String = String.Empty

                If File.Exists(strpath.ToString) Then
                    Dim ds As New StreamReader(strpath)
                    strReturnValue = ds.ReadLine
                    ds.Close()
                    ds = Nothing
                End If

                Return strReturnValue

            Else
                Return "File not found"

            End If

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Function

    Friend Function ReadPasswordInfo(ByVal srv As String) As String

        '********************************************************************************
        'Returns the last saved password for the server. Tuned on
        'Login.RefreshLastRecord
        '********************************************************************************

        Dim strpath As String

        Try

            ' Uses the same naming as ReadConnectionInfo with the pconfig_ prefix. The first line
            ' is passed through DecryptPwd before it is returned.
            strpath = sAppPAth & "/c7f/pconfig_" & Replace(srv.ToString, "\", "@").ToString & ".c7f"

            If File.Exists(strpath) Then
                Dim strReturnValue As String = String.Empty

                If File.Exists(strpath.ToString) Then
                    Dim ds As New StreamReader(strpath)
                    strReturnValue = Common.DecryptPwd(ds.ReadLine)
                    ds.Close()
                    ds = Nothing
                End If

                Return strReturnValue

            Else
                Return "File not found"

            End If

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Function

    REM ConnectionStrings
    Friend Function SQLConnSQLAuth(Optional ByVal Timeout As Integer = 30) As String

        ' Builds the string from the shared server, login, password and database fields and also
        ' keeps it in sConnect. Persist Security Info=False keeps the password out of the
        ' connection's ConnectionString once it is open. A timeout of 30 ends the string with
        ' "Connect Timeout=30".
        sConnect = "Password=" & sPWDX & ";"
        sConnect &= "Persist Security Info=False;"
        sConnect &= "User ID=" & sUIDx & ";"
        sConnect &= "Initial Catalog=" & sDBx & ";"
        sConnect &= "Data Source=" & sSRX & ";"
        sConnect &= "Workstation ID=fensarel;"
        sConnect &= "Connect Timeout=" & CStr(Timeout)

        Return sConnect

    End Function

    Friend Function SQLConnWinAuth(Optional ByVal Timeout As Integer = 30) As String

        ' Trusted_Connection=yes selects Windows authentication, so no login fields are included;
        ' the database is whatever QueryString last put in sDBx.
        sConnect = "Data Source=" & sSRX & ";"
        sConnect = sConnect & "Initial Catalog=" & sDBx & ";"
        sConnect &= "Trusted_Connection=yes;"
        sConnect &= "Workstation ID=fensarel;"
        sConnect &= "Connect Timeout=" & CStr(Timeout)

        Return sConnect

    End Function

    Friend Function QueryString(ByVal sQueryName As String, ByVal Qstr As String, Optional ByVal db As String = "x", Optional ByVal Timeout As Integer = 30) As DataSet

        Try

            ' Len of Nothing is 0, so each first test already covers Nothing. Each guard reports
            ' error 12256 and returns Nothing without touching ErrCode.
            If Len(sQueryName) <= 0 OrElse sQueryName Is Nothing Then
                ErrHandler(12256, "sQueryName=NULL", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString:1Null")
                Exit Function
            End If

            If Len(Qstr) <= 0 OrElse Qstr Is Nothing Then
                ErrHandler(12256, "Qstr=NULL", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString:2Null")
                Exit Function
            End If

            If Len(db) <= 0 OrElse db Is Nothing Then
                ErrHandler(12256, "db=NULL", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString:3Null")
                Exit Function
            End If

            ' Cleared before the query so that a code left by an earlier call is not read as this
            ' call's result.
            Common.ErrCode = 0

            ' The default "x", compared case-insensitively, means the master database. Any other
            ' name is stored in the shared sDBx, so it also applies to later connection strings.
            If String.Compare(LCase(db.ToString), LCase("x"), True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                sDBx = "master"
            Else
                sDBx = db
            End If

            REM for some reason the sConnect string does not work, but work when
            REM we specificly type out the sAthentification method.

            Dim sDA As SqlDataAdapter
            Dim sCnn As SqlConnection
            sCnn = New SqlConnection
            Dim sCmd As SqlCommand
            Dim ds As DataSet
            ds = New DataSet()
            ds.Locale = New System.Globalization.CultureInfo("", True)

            If nt = True Then
                sCnn.ConnectionString = SQLConnWinAuth(Timeout)
            Else
                sCnn.ConnectionString = SQLConnSQLAuth(Timeout)
            End If

            sDA = New SqlDataAdapter()
            ' The same Timeout, in seconds, sets both the connect timeout and the command timeout.
            sCmd = New SqlCommand(Qstr)
            sCmd.CommandTimeout = Timeout
            sCmd.CommandType = CommandType.Text

            sDA.SelectCommand = sCmd
            sDA.SelectCommand.Connection = sCnn

            ds.Clear()
            ' Fill opens and closes the connection itself. The result table is named sQueryName,
            ' which is also the MappingName CreateDGS gives the grid style, so a DataGrid bound to
            ' this table picks up that style.
            sDA.Fill(ds, sQueryName)
            CreateDGS(ds, sQueryName)

            If Not sDA Is Nothing Then sDA.Dispose()
            If Not sCmd Is Nothing Then sCmd.Dispose()
            If Not sCnn Is Nothing Then sCnn.Close() : sCnn.Dispose()

            QueryString = ds
            ' The only exit after a successful query.
            Exit Function


        Catch sqlEx As SqlClient.SqlException
            ' Every SqlException first sets ErrCode to 198. The syntax, login and default cases
            ' overwrite it with 170 and return Nothing at once, while 446 and 15009 fall through
            ' to the checks after the Try.
            ErrCode = 198

            Select Case sqlEx.Number
                Case 170, 911 'SYNTAX Error, can't open database
                    MsgBox(sqlEx.Message, MsgBoxStyle.Critical, "Script Error")
                    ErrCode = 170
                    ErrHandler(sqlEx.Number, sqlEx.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString")
                    Exit Function

                Case 446
                    REM we are logging this error once instead of over and over again in the faint hope
                    REM that they actually resolve this`

                    If err446 = False Then
                        ErrHandler(sqlEx.Number, "This is a known Bug that FensaRel is aware of. We are currently working on it." & vbCrLf & "Object dependencies will not be shown due to this bug." & vbCrLf & vbCrLf & sqlEx.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString")
                        err446 = True
                    End If

                Case 18456
                    ErrCode = 170
                    ErrHandler(sqlEx.Number, "Login Wrong. Could be incorrect password or login is not valid. The password may have been changed since the last time you used Odessa.", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString")

                    Exit Function

                Case 15009 'Object is not owned by dbo
                    ErrHandler(sqlEx.Number, "Object is not owned by dbo. Unable to process request.", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString")

                Case Else
                    ErrCode = 170
                    ErrHandler(sqlEx.Number, sqlEx.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":QueryString")
                    Exit Function

            End Select

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

        ' Reached only when a catch block did not exit: SQL errors 446 and 15009, or a non-SQL
        ' exception. In each of those cases the function returns Nothing.
        If Err.Number <> 0 Then
            ErrCode = 754
            ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End If

        If Err.Number = 0 Then
            ErrCode = 0
        End If

    End Function

    ''' <summary>
    ''' Replaces the shared dgs with a new style for the first table: one text column per data
    ''' column, headed by its name and 150 pixels wide. Each QueryString call overwrites dgs, so a
    ''' caller must take it before running the next query, and result sets after the first get no
    ''' column styles.
    ''' </summary>
    Friend Sub CreateDGS(ByVal ds As DataSet, ByVal name As String)
        Dim dc As DataColumn
        Dim dgc As DataGridTextBoxColumn

        Try
            ' A DataSet without tables leaves the previous dgs in place.
            If ds.Tables.Count <= 0 Then Exit Sub
            dgs = New DataGridTableStyle
            dgs.MappingName = name
            ' Black, Gainsboro and LightSteelBlue resolve through the imported
            ' System.Drawing.Color.
            dgs.HeaderForeColor = Black

            For Each dc In ds.Tables(0).Columns
                dgc = New DataGridTextBoxColumn
                dgc.MappingName = dc.ColumnName
                dgc.HeaderText = dc.ColumnName
                dgc.Width = 150
                dgs.GridColumnStyles.Add(dgc)
            Next

            dgs.HeaderBackColor = Gainsboro
            dgs.HeaderFont = fb
            dgs.GridLineColor = LightSteelBlue
            dgs.RowHeaderWidth = 5

            If Not dc Is Nothing Then dc.Dispose()
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Selects the first root node of the main form's tree. HideSelection False keeps the highlight
    ''' visible even when the tree lacks focus, and a tree with no nodes makes Nodes(0) throw into
    ''' ErrHandler.
    ''' </summary>
    Friend Sub SetActiveNodeToRoot(Optional ByVal t As Boolean = False)
        Try

            With mainForm.XTree
                .HideSelection = False
                .SelectedNode = .Nodes(0)
            End With
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Sub

#Region "MDI Child Form Handling Routines"

    ''' <summary>
    ''' Restores every MDI child of the given form to the normal window state, so none stays
    ''' maximized or minimized.
    ''' </summary>
    Friend Sub NormalizeForms(ByVal xParentForm As System.Windows.Forms.Form)
        Try
            '-------------------------------------------------------
            '        DATE:      1/31/2006
            '    MODIFIED: (03/29/2011) tuned on ".MdiChildren" object
            '-------------------------------------------------------
            'change all of the open windows to normalized
            For Each frmChild As Form In xParentForm.MdiChildren
                frmChild.WindowState = FormWindowState.Normal
            Next
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub

    Friend Function CountChildWindows(ByVal xParentForm As System.Windows.Forms.Form) As Int32
        Try

            ' GetUpperBound(0) is the highest index, one less than the number of children: three
            ' open children give 2, and none give -1.
            CountChildWindows = xParentForm.MdiChildren.GetUpperBound(0)
        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Function

#End Region

    REM Settings XPTable
    Friend Sub ExtendLastColumn(ByVal dg As DataGrid, ByVal ts As DataGridTableStyle)

        '*********************************************************************************
        'Extends the last visible column to the width of the datagrid. A small fudge factor
        'accounts for the internal padding of the cell text.
        '*********************************************************************************

        Try

            If ts Is Nothing Then Exit Sub
            If dg.DataSource Is Nothing Then Exit Sub
            ' The row count comes from the grid's binding manager. With no rows there is no row 0
            ' for GetCellBounds, so the routine stops.
            Dim rowcnt As Integer = dg.BindingContext(dg.DataSource, dg.DataMember).Count
            If Not rowcnt > 0 OrElse rowcnt = 0 Then Exit Sub
            Dim colcnt As Integer = dg.VisibleColumnCount
            If Not colcnt > 0 Then Exit Sub
            ' Left edge of the last visible column in row 0; the new width is the room from there
            ' to the grid's right side. Example: a grid 600 wide with the edge at 450 gives 600 -
            ' 450 - 4 = 146, a visible scroll bar 17 wide leaves 129, and with three visible
            ' columns the style gets 129 - 4 = 125.
            Dim lastrowstart As Integer = dg.GetCellBounds(0, (colcnt - 1)).X
            Dim colstyles As GridColumnStylesCollection = ts.GridColumnStyles
            Dim width As Integer = dg.Size.Width - lastrowstart - 4

            If IsScrollBarVisible(ts.DataGrid) = True Then
                width -= SystemInformation.VerticalScrollBarWidth
            End If

            Dim lastcolidx As Integer = colcnt - 1
            ' A grid showing only one column is left as it is.
            If lastcolidx <= 0 Then Exit Sub
            ' The visible-column count is used as an index into all column styles, so it reaches
            ' the last visible column only when the grid shows columns from the first one.
            colstyles(lastcolidx).Width = width - (colcnt + 1)

            Exit Sub

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Visible state of the first VScrollBar among the control's direct children, and
    ''' False when there is none.
    ''' </summary>
    Private Function IsScrollBarVisible(ByVal aControl As Control) As Boolean
        Try

            Dim ctrl As Control = Nothing

            For Each ctrl In aControl.Controls
                If ctrl.GetType Is GetType(VScrollBar) Then
                    If ctrl.Visible Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Next

            Return False

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Function

#Region "Formatting"

    ''' <summary>
    ''' Splits a count of seconds into days, hours, minutes and seconds and joins them with the
    ''' suffixes of the chosen format; a days part appears only when there is at least one day, and
    ''' the parts are not zero-padded. Example: 90061 seconds give "1d 1h 1m 1s" in format 0 and "1
    ''' day, 1:1:1" in format 1.
    ''' </summary>
    Friend Function Duration(ByVal TotalSeconds As Int64, ByVal UpFormat As Integer) As String
        '•  0 = #d #h #m #s; gives "1d 1h 1m 1s"
        '•  1 = # days, #:#:#; gives "1 Day, 1:1:1"
        '•  2 = # days, # hrs # mins # secs; gives "1 Day, 1 hr 1 min 1 sec"
        Const cSec As Long = 60
        ' Nothing converts to 0 for an Integer, so this leaves UpFormat as it was. Unknown formats
        ' fall to Case Else, which matches format 0.
        If UpFormat = Nothing Then UpFormat = 0

        Try

            ' A zero count becomes one second, so format 0 shows "0h 0m 1s" rather than all zeros.
            If TotalSeconds = 0 OrElse TotalSeconds = 0 Then
                TotalSeconds = 1
            End If

            Dim Secs#, Mins#, Hours#, Days#
            Dim tsecs$, tmins$, thours$, tdays$

            Secs = 0 : Mins = 0 : Hours = 0 : Days = 0
            tsecs = String.Empty : tmins = String.Empty : thours = String.Empty : tdays = String.Empty

            ' Integer division (\) and Mod take off one unit at a time: 90061 Mod 60 = 1 second;
            ' 90061 \ 60 = 1501 and 1501 Mod 60 = 1 minute; 1501 \ 60 = 25 and 25 Mod 24 = 1 hour;
            ' 25 \ 24 = 1 day.
            Secs = Int(TotalSeconds Mod cSec)
            Mins = Int(TotalSeconds \ cSec Mod cSec)
            Hours = Int(TotalSeconds \ cSec \ cSec Mod 24)
            Days = Int(TotalSeconds \ cSec \ cSec \ 24)

            Select Case UpFormat
                Case 0
                    tdays = "d " : thours = "h " : tmins = "m " : tsecs = "s"
                Case 1
                    If Days = 1 Then tdays = " day, " Else tdays = " days, "
                    thours = ":" : tmins = ":" : tsecs = String.Empty
                Case 2
                    If Days = 1 Then tdays = " day " Else tdays = " days, "
                    If Hours = 1 Then thours = "hr " Else thours = "hrs "
                    If Mins = 1 Then tmins = "min " Else tmins = "mins "
                    If Secs = 1 Then tsecs = "sec " Else tsecs = "secs"
                Case Else
                    tdays = "d " : thours = "h " : tmins = "m " : tsecs = "s"
            End Select

            Select Case Days
                Case 0
                    ' Hours, minutes and seconds are printed through FormatNumber with no
                    ' decimals, while the days part goes through CStr.
                    Duration = FormatNumber(Hours, 0, -1, 0, -1) & thours & _
                        FormatNumber(Mins, 0, -1, 0, -1) & tmins & _
                        FormatNumber(Secs, 0, -1, 0, -1) & tsecs
                Case Else
                    Duration = CStr(Days) & tdays & _
                        FormatNumber(Hours, 0, -1, 0, -1) & thours & _
                        FormatNumber(Mins, 0, -1, 0, -1) & tmins & _
                        FormatNumber(Secs, 0, -1, 0, -1) & tsecs
            End Select
            Return Duration

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":Duration")
        End Try
    End Function

    ''' <summary>
    ''' Maps a positive value to a band label: below 848 gives "(Low)", 848 to 1254.99 "(Moderate)",
    ''' 1255 to 2541 "(High)" and above 2541.01 "(Heavy)". Zero, negative values and Nothing give
    ''' "0", and 900, for example, gives "(Moderate)".
    ''' </summary>
    Friend Function RUC_Scale(ByVal dblVal As Double) As String

        Try

            ' Nothing is 0 for a Double, so the first test repeats the zero case of the second.
            If dblVal = Nothing OrElse dblVal <= 0 Then
                RUC_Scale = "0"
                Exit Function
            End If

            ' Round-trips the value through text so that a comma decimal separator from the
            ' current culture becomes a point before the invariant parse, e.g. "1254,5" becomes
            ' 1254.5.
            dblVal = Double.Parse(Replace(CStr(dblVal), ",", "."), System.Globalization.CultureInfo.InvariantCulture)

            Dim strRef As String = String.Empty

            Select Case dblVal
                Case 0
                    strRef = "(Low)"
                Case 0.01 To 847.99
                    strRef = "(Low)"
                Case 848 To 1254.99
                    strRef = "(Moderate)"
                Case 1255 To 2541
                    strRef = "(High)"
                Case Is > 2541.01
                    strRef = "(Heavy)"
            End Select

            Return strRef

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":Ruc_Scale")
        End Try


    End Function

#End Region

#Region "Error Handling/Formatting"
    ''' <summary>
    ''' Returns an empty string for DBNull and otherwise the value converted to a string. Nothing
    ''' only triggers a warning box and then comes back as Nothing.
    ''' </summary>
    Friend Function ManageBioNullStr(ByVal aValue As Object) As String

        If aValue Is Nothing Then
            MsgBox("Input Param is Null " & System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString, MsgBoxStyle.Exclamation, "Null Value")
        End If

        Try

            If IsDBNull(aValue) = True Then
                ManageBioNullStr = String.Empty
                Exit Function
            End If

            ManageBioNullStr = aValue

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":ManageBioNullStr")
        End Try

    End Function
    ''' <summary>
    ''' DBNull gives 0, and anything else goes through CInt, which rounds halves to even (2.5
    ''' becomes 2) and throws for non-numeric text or values outside the Integer range; such
    ''' failures go to ErrHandler, and the function then returns 0.
    ''' </summary>
    Friend Function ManageNullLng(ByVal aValue As Object) As Integer

        If aValue Is Nothing Then
            MsgBox("Input Param is Null " & System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString, MsgBoxStyle.Exclamation, "Null Value")
        End If

        Try
            If IsDBNull(aValue) Then
                Return 0
            Else
                Return CInt(aValue)
            End If

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString & ":ManageNullLng")
        End Try

    End Function
#End Region


End Module
