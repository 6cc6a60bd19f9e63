' A Windows Form that registers SQL Server connections: the user enters a server, login and
' password or Windows authentication, and a test query runs before the entry is kept. Server names
' live in one "~"-separated list file loaded into ListBox1 at start-up and rewritten by MakeODX
' when Close is pressed. Each server also gets its own config file holding "server~login~flag",
' plus a password file written only for SQL logins. The shared globals sSRX, sUIDx, sPWDX, nt and
' ErrCode are filled before QueryString is called, read after it, and cleared again. Clicking a
' list entry reads its stored details back into the text boxes.
Imports System.Data.SqlClient
Imports System.IO

Public Class registersql
    ''' <summary>
    ''' Builds the "~"-joined list text in MakeODX; it is a field, so its value persists between
    ''' calls.
    ''' </summary>
    Private savestring As String = String.Empty
    ''' <summary>
    ''' Name of the list entry last clicked or chosen for removal; it selects which config files
    ''' RetrieveConnInfo reads.
    ''' </summary>
    Private sServerItem As String = String.Empty

    Public Sub New()
        MyBase.New()

        ' These settings change the thread creating the form: an en-US culture with "." decimals
        ' and a MM/dd/yyyy short date, applied to both formatting and UI culture.
        Threading.Thread.CurrentThread.IsBackground = True
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US", True)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Lowest
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
        Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"
        Threading.Thread.CurrentThread.CurrentUICulture = Threading.Thread.CurrentThread.CurrentCulture
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Saves one server's details to its per-server files; srv is the raw server name, and nt is
    ''' the check state text from chkWinAuth ("Checked", "Unchecked" or "Indeterminate").
    ''' </summary>
    Private Sub WriteConnectionInfo(ByVal srv As String, ByVal login As String, ByVal pwd As String, ByVal nt As String)
        srv = Replace(srv, "\", "@")
        Dim infoResults As Boolean
        Dim infostr As String
        Dim lpath As String = sAppPAth & "/c7f/lconfig_" & srv & ".c7f"
        Dim ppath As String = sAppPAth & "/c7f/pconfig_" & srv & ".c7f"

        Dim swExisting As StreamWriter
        Dim sw As StreamWriter
        Dim sw1Existing As StreamWriter
        Dim sw1 As StreamWriter
        ' The password is encrypted up front, even when the Windows-auth path returns before it is
        ' written.
        Dim sTmp As String = EncryptPwd(pwd)
        ' Maps the check state text to "True" or "False"; "Indeterminate" is left unchanged and is
        ' stored as such.
        Select Case LCase(nt)
            Case LCase("Checked")
                nt = "True"
            Case LCase("Unchecked")
                nt = "False"
            Case Else
        End Select
        ' The stored line is the converted server name, login and auth flag, in the order
        ' RetrieveConnInfo splits them back out.
        infostr = srv & "~" & login & "~" & nt
        infoResults = File.Exists(lpath.ToString)
        If infoResults = False Then
            sw = File.CreateText(lpath)
            sw.WriteLine(infostr)
            sw.Close()
        Else
            ' A StreamWriter opened on a path overwrites the existing file, so both branches leave
            ' exactly one line in it.
            swExisting = New StreamWriter(lpath)
            swExisting.WriteLine(infostr)
            swExisting.Close()
            swExisting = Nothing
        End If
        ' Only a SQL login (flag "False") goes on to write a password file; with Windows auth or
        ' "Indeterminate" the method ends here, and any older password file is left as it was.
        If String.Compare(nt, "false", True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then Exit Sub

        infoResults = File.Exists(ppath.ToString)
        If infoResults = False Then
            sw1 = File.CreateText(ppath)
            sw1.WriteLine(sTmp)
            sw1.Close()
        Else
            sw1Existing = New StreamWriter(ppath)
            sw1Existing.WriteLine(sTmp)
            sw1Existing.Close()
            sw1Existing = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Adds txtServer to the list and writes its config files, replacing a case-insensitive
    ''' duplicate only if the user confirms.
    ''' </summary>
    Private Sub SaveLoginInfoToReg()
        Try
            Dim answer As DialogResult
            If ListBox1.Items.Count > 0 Then
                ' The loop uses the class field i, not a local variable.
                For i = 0 To ListBox1.Items.Count - 1
                    If String.Compare(ListBox1.Items(i).ToString, txtServer.Text.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                        answer = MessageBox.Show("SQL Server already exists. Do you wish to overwrite this entry?", "SQL Server Duplicate Found", MessageBoxButtons.YesNo)
                        If answer = DialogResult.No Then
                            Exit Sub
                        ElseIf answer = DialogResult.Yes Then
                            ListBox1.Items.RemoveAt(i)
                            ' Leaving the loop after RemoveAt matters, because the upper bound was
                            ' fixed before the removal and later indices would now run past the
                            ' end.
                            Exit For
                        End If
                    End If
                Next
            End If
            ' The replaced entry is added again at the end of the list, not in its old position.
            If Len(txtServer.Text.ToString) > 0 Then
                ListBox1.Items.Add(txtServer.Text.ToString)
                ListBox1.Refresh()
                ' The check state is passed as its enum text, which WriteConnectionInfo turns into
                ' "True"/"False".
                WriteConnectionInfo(txtServer.Text, txtUID.Text, txtPassword.Text, chkWinAuth.CheckState.ToString)
                txtServer.Text = String.Empty
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                chkWinAuth.CheckState = CheckState.Unchecked

            Else
                MsgBox("Please Provide a SQL Server!", MsgBoxStyle.Exclamation, "Process Error 359D")
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills ListBox1 from the list file; "A~B~" yields "A" and "B", with empty pieces skipped.
    ''' </summary>
    Private Sub ReadODXfile()
        Try
            Dim listText As String
            ' OpenOrCreate creates an empty file if none exists, which then adds nothing to the
            ' list.
            Dim fsList As FileStream = New FileStream(sAppPAth & odregfilepath, FileMode.OpenOrCreate)
            Dim srList As StreamReader = New StreamReader(fsList)
            Dim strArray() As String

            listText = srList.ReadToEnd()

            If InStr(listText, "~") <> 0 Then
                strArray = Split(listText, "~")
                For i = 0 To strArray.GetUpperBound(0)
                    If Len(strArray(i).ToString) > 0 Then
                        ListBox1.BeginUpdate()
                        ListBox1.Items.Add(strArray(i).ToString)
                        ListBox1.EndUpdate()
                    End If
                Next
            Else
                ' With no "~" the whole file content is one server name; an empty file holds none.
                If Len(listText) > 0 Then ListBox1.Items.Add(listText)
            End If
            If Not srList Is Nothing Then
                srList.Close()
            End If
            If Not fsList Is Nothing Then
                fsList.Close()
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets up help text and loads any saved list; btnRemove stays disabled until RetrieveConnInfo
    ''' enables it on a click.
    ''' </summary>
    Private Sub registersql_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Application.DoEvents()
            btnRemove.Enabled = False
            HelpProvider1.SetHelpString(Me, "1.Register SQL Servers to use with Odessa" & vbNewLine & "2.To delete a SQL Server, right click on the name in the listbox, then select delete from the popup window.")
            HelpProvider1.SetShowHelp(Me, True)
            Me.StartPosition = FormStartPosition.CenterScreen
            If File.Exists(sAppPAth & odregfilepath) = True Then
                ReadODXfile()
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the list file from ListBox1.
    ''' </summary>
    Private Sub MakeODX()
        Try
            Dim fsList As FileStream
            Dim swList As StreamWriter
            ' With an empty list the old list file goes and no new one is written.
            If File.Exists(sAppPAth & odregfilepath) = True Then
                FileSystem.Kill(sAppPAth & odregfilepath)
            End If
            If ListBox1.Items.Count > 0 Then
                fsList = New FileStream(sAppPAth & odregfilepath, FileMode.Create)
                swList = New StreamWriter(fsList)
                For i = 0 To ListBox1.Items.Count - 1
                    ' Items consisting of a lone "~" are skipped, since they would add an empty
                    ' entry when the file is split again.
                    If ListBox1.Items(i).ToString <> "~" Then
                        savestring = savestring & ListBox1.Items(i).ToString & "~"
                    End If
                Next
                ' Drops the trailing "~": items "A" and "B" give "A~B~", which becomes "A~B".
                savestring = Mid(savestring, 1, Len(savestring) - 1)
                swList.Write(savestring)
                If Not swList Is Nothing Then
                    swList.Close()
                End If
                If Not fsList Is Nothing Then
                    fsList.Close()
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub
#Region "Listbox events"
    Dim skipNextCheckedChanged As Boolean
    ''' <summary>
    ''' Clicking an entry loads its saved details into the input boxes.
    ''' </summary>
    Private Sub ListBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        RetrieveConnInfo()
    End Sub
#End Region

    Dim i As Integer

#Region "Checkbox events"

    ''' <summary>
    ''' Clears the login and password boxes on each check change; Windows auth disables them, and an
    ''' unchecked box enables them for a SQL login.
    ''' </summary>
    Private Sub chkWinAuth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWinAuth.CheckedChanged
        Try
            ' When skipNextCheckedChanged is set, one change event is ignored and the flag is
            ' reset.
            If skipNextCheckedChanged = True Then
                skipNextCheckedChanged = False
                Exit Sub
            End If
            If chkWinAuth.CheckState = CheckState.Checked Then
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                txtUID.Enabled = False
                txtPassword.Enabled = False
            End If
            If chkWinAuth.CheckState = CheckState.Unchecked Then
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                txtUID.Enabled = True
                txtPassword.Enabled = True
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The list file is saved here before the form closes.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            MakeODX()
            ErrCode = 0
            Me.Close()
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks the input, runs a test query against master with the entered credentials, and only if
    ''' the query succeeds stores the entry through SaveLoginInfoToReg.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Dim dsSqlEm As DataSet

            If Len(txtServer.Text) = 0 Then
                MsgBox("Please provide a SQL Server!", MsgBoxStyle.Critical, "No SQL Server Provided")
                Exit Sub
            End If
            ' A login name is required only when Windows auth is off; a blank password is
            ' accepted.
            If chkWinAuth.CheckState = CheckState.Unchecked AndAlso Len(txtUID.Text) = 0 Then
                MsgBox("Please provide a login or use Windows Authorization", MsgBoxStyle.Critical, "Login type not provided")
                Exit Sub
            End If
            Application.DoEvents()
            Dim f As New frmMessageReg
            f.Show()
            Application.DoEvents()
            ' The globals are cleared, then loaded from the text boxes before QueryString runs,
            ' and cleared again on every exit path below.
            sSRX = String.Empty
            sUIDx = String.Empty
            sPWDX = String.Empty
            ErrCode = 0
            ' Queries master.dbo.spt_server_info for attribute 500; the first column of the first
            ' row is read below as a dotted version string.
            Dim sql As String = "set nocount on " & "Select attribute_value from master.dbo.spt_server_info " & "where attribute_id = 500"
            Cursor.Current = Cursors.WaitCursor
            sSRX = txtServer.Text
            sUIDx = txtUID.Text
            sPWDX = txtPassword.Text
            ' CBool of the check state gives False for Unchecked (0) and True for Checked and
            ' Indeterminate.
            nt = CBool(chkWinAuth.CheckState)
            Application.DoEvents()
            dsSqlEm = New DataSet
            dsSqlEm.Locale = New System.Globalization.CultureInfo("", False)
            dsSqlEm = QueryString("test", sql, "master", 30)

            ' ErrCode 17, 18456 and 18452 each get their own message; each branch clears the
            ' globals and the input boxes and closes the message form.
            If ErrCode = 17 Then
                MsgBox("SQL Server does not exisit or login incorrect.", MsgBoxStyle.Exclamation, "Connection Error 17")
                sSRX = String.Empty
                sUIDx = String.Empty
                sPWDX = String.Empty
                txtServer.Text = String.Empty
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                chkWinAuth.CheckState = CheckState.Unchecked
                ErrCode = 0
                f.Close()
                Exit Sub
            End If
            If ErrCode = 18456 Then
                MsgBox("Login failed for " & txtUID.Text, MsgBoxStyle.Exclamation, "Connection Error 18456")
                sSRX = String.Empty
                sUIDx = String.Empty
                sPWDX = String.Empty
                txtServer.Text = String.Empty
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                chkWinAuth.CheckState = CheckState.Unchecked
                ErrCode = 0
                f.Close()
                Exit Sub
            End If
            If ErrCode = 18452 Then
                MsgBox("Not a trusted connection", MsgBoxStyle.Exclamation, "Connection Error 18452")
                sSRX = String.Empty
                sUIDx = String.Empty
                sPWDX = String.Empty
                txtServer.Text = String.Empty
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                chkWinAuth.CheckState = CheckState.Unchecked
                ErrCode = 0
                f.Close()
                Exit Sub
            End If

            Dim server As DataRow
            server = Nothing
            Dim sVer As String
            ' Any other nonzero ErrCode ends the save without a message.
            If ErrCode <> 0 Then
                sSRX = String.Empty
                sUIDx = String.Empty
                sPWDX = String.Empty
                txtServer.Text = String.Empty
                txtUID.Text = String.Empty
                txtPassword.Text = String.Empty
                chkWinAuth.CheckState = CheckState.Unchecked
                ErrCode = 0
                f.Close()
                Cursor.Current = Cursors.Default
                Exit Sub
            Else
                ' Reached only when ErrCode is 0.
                server = dsSqlEm.Tables(0).Rows(0)
                sVer = server.Item(0).ToString
            End If
            ' Dots are removed and the digits are read as one integer, so "1.2.3" becomes 123
            ' before the comparison with 800000.
            sVer = Replace(sVer, ".", String.Empty)
            ' The version warning does not stop the save: it sets ErrCode to 0, so the Else branch
            ' below still calls SaveLoginInfoToReg.
            If CInt(sVer) < 800000 Then
                Cursor.Current = Cursors.Default
                MsgBox("Odessa is designed for SQL Server 2000, yet most features will work with SQL Server 7 SP3 and above. Be Warned!: This application can and will error with SQL 7.", MsgBoxStyle.Exclamation, "Version Response")
                sSRX = String.Empty
                sUIDx = String.Empty
                sPWDX = String.Empty
                ErrCode = 0
                If dsSqlEm IsNot Nothing Then
                    dsSqlEm.Dispose()
                End If
            End If
            If Not ErrCode = 0 Then
                f.Close()
                Cursor.Current = Cursors.Default
            Else
                f.Close()
                Cursor.Current = Cursors.Default
                Application.DoEvents()
                Call SaveLoginInfoToReg()
            End If
            sSRX = String.Empty
            sUIDx = String.Empty
            sPWDX = String.Empty
            ErrCode = 0
            If dsSqlEm IsNot Nothing Then
                dsSqlEm.Dispose()
            End If
        Catch ex As SqlException
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Loads the clicked entry's stored server, login, auth flag and, for SQL logins, its password
    ''' into the input boxes.
    ''' </summary>
    Private Sub RetrieveConnInfo()
        Try
            Dim strArray() As String
            Dim strSrv As String
            Dim strTmpItem As String
            Application.DoEvents()
            ' With no item selected, SelectedItem is Nothing and the call raises an error that
            ' goes to the Catch handler.
            sServerItem = ListBox1.SelectedItem.ToString
            btnRemove.Enabled = True
            strTmpItem = String.Empty
            strArray = Split(ReadConnectionInfo(sServerItem), "~")
            ' Setting the check state first matters: it raises CheckedChanged, which clears txtUID
            ' and txtPassword, so the boxes are filled only afterwards.
            Select Case LCase(strArray.GetValue(2).ToString)
                Case LCase("true")
                    Me.chkWinAuth.CheckState = CheckState.Checked
                Case LCase("false")
                    chkWinAuth.CheckState = CheckState.Unchecked
                Case Else
            End Select
            ' Turns the "@" written by WriteConnectionInfo back into "\" for display.
            strSrv = Replace(strArray.GetValue(0).ToString, "@", "\")
            txtServer.Text = strSrv
            txtUID.Text = strArray.GetValue(1).ToString
            ' The password is only read for SQL logins, matching WriteConnectionInfo, which writes
            ' a password file only for them.
            If chkWinAuth.CheckState = CheckState.Unchecked Then
                txtPassword.Text = ReadPasswordInfo(sServerItem)
            End If
            Application.DoEvents()
            System.Array.Clear(strArray, 0, 0)
            strArray = Nothing
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected entry from the list only; its config files stay, and the list file
    ''' changes only when MakeODX runs on Close.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Try
            Dim msg As MsgBoxResult
            If ListBox1.SelectedIndices.Count > 0 Then
                ' Only the first selected index is used, stored in the shared field i.
                i = ListBox1.SelectedIndices(0)
                sServerItem = ListBox1.Items(i).ToString
                msg = MsgBox("Remove " & sServerItem & " from list?", MsgBoxStyle.YesNo, "Warning")
                If msg = MsgBoxResult.Yes Then
                    ListBox1.Items.RemoveAt(i)
                    txtServer.Text = String.Empty
                    txtUID.Text = String.Empty
                    txtPassword.Text = String.Empty
                    chkWinAuth.CheckState = CheckState.Unchecked
                Else
                    MsgBox("Nothing selected.", MsgBoxStyle.Information, "Process Message")
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
            Exit Sub
        End Try
    End Sub

End Class
