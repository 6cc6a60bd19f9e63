' Builds an HTML report set for the database objects checked in chkBoxRpt: one page per object
' plus a table-of-contents page linking to them, which is then opened in a browser. The button
' handler picks the output folder, from stored options or a folder dialog, and passes a one-letter
' type code from the radio buttons to GenerateBigTableReport. That method writes the contents page
' and, for each object, calls BuildTableBio, which saves the page text produced by
' BuildHtmlReport. Form-level fields carry state between them: mObject holds the current object
' name, pbVal the progress count, and blnCancel is checked after each DoEvents so the user can
' stop a run.
Imports System.IO

Partial Public Class frmDBbreakdown
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Checks that at least one object is checked, finds the output folder, then starts a report
    ''' run for the selected radio button.
    ''' </summary>
    Private Sub btnGenerateRpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerateRpt.Click


        Try

            Dim SavePath As String
            Dim rc As Integer
            Dim dres As DialogResult
            Dim folderDlg As FolderBrowserDialog
            Dim TOC As String = "_Table_Of_Contents.htm"

            'is nothing checked in the listbox
            rc = chkBoxRpt.CheckedItems.Count

            ' Starts empty, so a dialog result other than OK or Cancel leaves SavePath empty, and
            ' it is passed on as is.
            SavePath = String.Empty

            If rc <= 0 Then
                MsgBox("No Items Checked!", MsgBoxStyle.Exclamation, mInfoMessageTitle)
                Exit Sub
            End If

            'if the user asked for bio saves then honor it
            If String.Compare(Lagoon.ReadRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosave", "").ToString, "True", True) = 0 Then
                ' When the stored biosave option equals True, ignoring case, the folder comes from
                ' the biosavepath value and the dialog is skipped. The last argument is the
                ' default passed to ReadRegValue.
                SavePath = Lagoon.ReadRegValue(Microsoft.Win32.RegistryHive.LocalMachine, _
                                "SOFTWARE\FensaRel\Odessa\options", "biosavepath", "").ToString
            Else
                ' The dialog allows creating a new folder, and its description warns that existing
                ' pages with the same name get overwritten.
                folderDlg = New System.Windows.Forms.FolderBrowserDialog
                'you can provide extra instructions to the user here
                folderDlg.Description = "Select a Folder to Save this Report. " & _
                      "If you do not wish to be prompted each time for a place to " & _
                      "save a Biography, go to, Edit\Options and uncheck and define " & _
                      "a folder. Remember files are overwritten if they have the same name."
                folderDlg.ShowNewFolderButton = True
                dres = folderDlg.ShowDialog()
                ' The dialog is disposed only in the OK and Cancel branches.
                If dres = DialogResult.OK Then
                    SavePath = folderDlg.SelectedPath
                    folderDlg.Dispose()
                End If
                ' Cancel ends the handler before any file is written.
                If dres = DialogResult.Cancel Then
                    folderDlg.Dispose()
                    Exit Sub
                End If
            End If

            ' Both flags are set before every run; neither is read in the methods shown here.
            err446 = False

            blnBigReport = True

            ' Each radio button maps to a type code: t tables, v views, p procedures, f functions,
            ' a all. The If blocks are independent, so every button that is checked starts its own
            ' run.
            If rbTables.Checked = True Then
                GenerateBigTableReport("t", SavePath, TOC)
            End If
            If rbViews.Checked = True Then
                GenerateBigTableReport("v", SavePath, TOC)
            End If
            If rbProcs.Checked = True Then
                GenerateBigTableReport("p", SavePath, TOC)
            End If
            If rbFunctions.Checked = True Then
                GenerateBigTableReport("f", SavePath, TOC)
            End If
            If rbAll.Checked = True Then
                GenerateBigTableReport("a", SavePath, TOC)
            End If


        Catch ex As Exception
            ' Errors go to ErrHandler with the VB error number, its description and this method's
            ' name.
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' objectType is one of the codes t, v, p, f or a. TOC is the file name of the contents page,
    ''' written into SavePath. In mode a, each checked object is sorted into a group by its SQL
    ''' Server type before its page is built. The other codes build every checked object under one
    ''' heading.
    ''' </summary>
    Private Sub GenerateBigTableReport(ByVal objectType As String, ByVal SavePath As String, ByVal TOC As String)


        Dim fs As System.IO.FileStream
        Dim m_streamWriter As StreamWriter
        Dim tName As String
        Dim objName As String
        Dim StatusForm As frmStatus
        Dim row As Integer
        Dim rc As Integer
        Dim shortName As String
        Dim indexPageLine As String
        Dim line As String
        Dim htmFileName As String
        Dim aViews As ArrayList
        Dim aTables As ArrayList
        Dim aStoredProcs As ArrayList
        Dim aFunctions As ArrayList
        Dim ds As DataSet
        Dim dsRow As DataRow
        Dim i As Integer
        Dim sSQL_text As String
        Dim objType As String
        Dim owner As String

        Try
            indexPageLine = String.Empty
            htmFileName = String.Empty
            line = String.Empty

            ' The logo and help page are copied next to the reports only when the folder exists
            ' and they are not already there, so the relative img and link targets resolve.
            ' Existing copies are kept.
            If System.IO.Directory.Exists(SavePath.ToString) Then
                If Not System.IO.File.Exists(SavePath & "/DOGeneratorLogo.jpg") Then _
                                                System.IO.File.Copy(sAppPAth & "/includes/DOGeneratorLogo.jpg", (SavePath & "/DOGeneratorLogo.jpg"), True)
                If Not System.IO.File.Exists(SavePath & "/BioHelp.htm") Then _
                System.IO.File.Copy(sAppPAth & "/includes/BioHelp.htm", (SavePath & "/BioHelp.htm"), True)
            End If
            ' The old contents file is deleted first because the stream below opens in Append
            ' mode, which would otherwise add to the previous report.
            If System.IO.File.Exists(SavePath & "/" & TOC) Then
                Kill(SavePath & "/" & TOC)
            End If
            fs = New System.IO.FileStream(SavePath & "/" & TOC, FileMode.Append)
            m_streamWriter = New StreamWriter(fs)
            ' Page header: the logo, a generation timestamp and the database name from dbname.
            line = "<!DOCTYPE HTML PUBLIC -//W3C//DTD HTML 4.01 Transitional//EN > "
            line = line & "<html>"
            line = line & "<head>"
            line = line & "<title>" & "Table of Contents" & "</title>"
            line = line & "<meta http-equiv=Content-Type content=text/html> "
            line = line & "</head>"
            line = line & "<body>"
            line = line & "<p><img src='DOGeneratorLogo.jpg' width='506' height='70'><br>"
            line = line & "<font size=2 face=Verdana, Arial, Helvetica, sans-serif> " & _
                           "Report generated on: " & Now.ToLongDateString & Space(1) & Now.ToLongTimeString & "</font></font></p>"
            line = line & "<hr>"
            line = line & "<blockquote><p><font color=#AE5700 size=4 face=Verdana, Arial, Helvetica, sans-serif>" & "Table of Contents for: " & dbname & "</font></p></blockquote>"

            m_streamWriter.Write(line)
            m_streamWriter.Write("<blockquote>")

            ' The status window gets the number of checked items, and the bar moves one unit per
            ' step.
            rc = chkBoxRpt.CheckedItems.Count
            StatusForm = New frmStatus(rc)
            StatusForm.Show()
            System.Windows.Forms.Application.DoEvents()
            StatusForm.ProgressBar1.Step = 1
            row = 0
            ' pbVal is shared by every group loop below, so it counts objects across the whole
            ' run.
            pbVal = 0

            ' The comparison ignores case, so "A" also selects the grouped mode.
            If String.Compare(objectType, "a", True, New System.Globalization.CultureInfo("en-US", True)) = 0 Then
                sSQL_text = String.Empty
                objType = String.Empty
                ds = New DataSet
                aTables = New ArrayList
                aViews = New ArrayList
                aStoredProcs = New ArrayList
                aFunctions = New ArrayList

                ' A fixed en-US locale for the DataSet makes formatting and comparisons in it
                ' independent of the machine's culture.
                ds.Locale = New System.Globalization.CultureInfo("en-US", False)

                For Each row In chkBoxRpt.CheckedIndices
                    mObject = chkBoxRpt.Items(row).ToString()

                    ' Checked items are expected in owner.name form, for example "sales.Orders",
                    ' which gives owner "sales" and objName "Orders". InStr is 1-based and returns 0
                    ' when there is no dot, so a name without a dot gives Mid a length of -1 and
                    ' throws.
                    i = InStr(mObject.ToString(), ".")
                    objName = Mid(mObject, i + 1)
                    owner = Mid(mObject, 1, i - 1)
                    ' Only the dbo owner is dropped from the name. For example, "dbo.Orders"
                    ' becomes "Orders", while "sales.Orders" keeps its prefix and later yields the
                    ' page sales.orders.htm.
                    If String.Compare(owner.ToString, "dbo", True, System.Globalization.CultureInfo.CurrentUICulture) = 0 Then
                        mObject = objName
                    End If

                    StatusForm.Label2.Text = mObject.ToString
                    System.Windows.Forms.Application.DoEvents()

                    ' The lookup matches on the name alone, not the owner. Single quotes are
                    ' doubled so a name such as O'Brien stays a valid literal: O''Brien.
                    sSQL_text = "set nocount on select xtype from dbo.sysobjects where name = '" & objName.ToString.Replace("'", "''") & "'"

                    ds = Lagoon.QueryString("xtype", sSQL_text, dbname, 30)

                    ' When several rows come back, the last row's xtype wins. When no row comes
                    ' back the item gets no group.
                    objType = String.Empty
                    For Each dsRow In ds.Tables(0).Rows
                        objType = LTrim(RTrim(dsRow.Item(0)))
                    Next

                    ' These are SQL Server sysobjects xtype codes: U user table, V view, P stored
                    ' procedure, and IF, TF and FN the inline, table-valued and scalar function
                    ' kinds. Any other type is left out of every group and gets no page.
                    Select Case LCase(objType)
                        Case "u"
                            aTables.Add(mObject)
                        Case "v"
                            aViews.Add(mObject)
                        Case "p"
                            aStoredProcs.Add(mObject)
                        Case "if"
                            aFunctions.Add(mObject)
                        Case "tf"
                            aFunctions.Add(mObject)
                        Case "fn"
                            aFunctions.Add(mObject)
                    End Select

                    ' The result rows are emptied before the next item's query.
                    ds.Clear()

                    System.Windows.Forms.Application.DoEvents()

                    ' On cancel the contents file is closed as it stands. The flag is reset so the
                    ' next run is not stopped at once, and the method returns without opening the
                    ' browser.
                    If blnCancel = True Then
                        m_streamWriter.Close()
                        fs.Close()
                        blnCancel = False
                        System.Windows.Forms.MessageBox.Show("Process Cancelled!", "Status Message", System.Windows.Forms.MessageBoxButtons.OK)
                        Exit Sub
                    End If
                Next

                ' Each group writes a heading, one page and link per object, and a closing list
                ' tag. Empty groups write nothing.
                If aTables.Count > 0 Then

                    m_streamWriter.WriteLine("<font size=4><ul><li>Tables</li></font>")

                    For Each tName In aTables
                        StatusForm.Label2.Text = mObject.ToString
                        System.Windows.Forms.Application.DoEvents()
                        ' The bar is set to the running count and then stepped, so it advances
                        ' once per object.
                        StatusForm.ProgressBar1.Value = pbVal
                        pbVal = pbVal + 1
                        StatusForm.ProgressBar1.PerformStep()
                        ' The name is trimmed and lowercased, and it becomes the page title, file
                        ' name and link text. The code u makes BuildHtmlReport build the table
                        ' section.
                        mObject = LCase(RTrim(LTrim(tName)))
                        BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "u")
                        System.Windows.Forms.Application.DoEvents()

                        If blnCancel = True Then
                            m_streamWriter.Close()
                            fs.Close()
                            blnCancel = False
                            System.Windows.Forms.MessageBox.Show("Process Cancelled!", "Status Message", System.Windows.Forms.MessageBoxButtons.OK)
                            Exit Sub
                        End If

                        ' The link is relative because the object page is saved in the same folder
                        ' as the contents page.
                        htmFileName = mObject & ".htm"
                        indexPageLine = "<p><a href='" & htmFileName & "'><ul><li>" & mObject & "</li></ul></a></p>"

                        m_streamWriter.WriteLine(indexPageLine)

                        System.Windows.Forms.Application.DoEvents()
                    Next
                    m_streamWriter.WriteLine("</ul>")
                End If

                ' Views go through the same steps as tables, with code v.
                If aViews.Count > 0 Then

                    m_streamWriter.WriteLine("<font size=4><ul><li>Views</li></font>")

                    For Each xv In aViews
                        StatusForm.Label2.Text = mObject.ToString
                        System.Windows.Forms.Application.DoEvents()
                        StatusForm.ProgressBar1.Value = pbVal
                        pbVal = pbVal + 1
                        StatusForm.ProgressBar1.PerformStep()
                        mObject = LCase(RTrim(LTrim(xv)))
                        ' The view's page is built before its contents link is written.
                        BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "v")
                        System.Windows.Forms.Application.DoEvents()

                        If blnCancel = True Then
                            m_streamWriter.Close()
                            fs.Close()
                            blnCancel = False
                            System.Windows.Forms.MessageBox.Show("Process Cancelled!", "Status Message", System.Windows.Forms.MessageBoxButtons.OK)
                            Exit Sub
                        End If

                        htmFileName = mObject & ".htm"
                        indexPageLine = "<p><a href='" & htmFileName & "'><ul><li>" & mObject & "</li></ul></a></p>"

                        m_streamWriter.WriteLine(indexPageLine)
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    m_streamWriter.WriteLine("</ul>")
                End If

                ' Stored procedures follow the same pattern, with code p.
                If aStoredProcs.Count > 0 Then

                    m_streamWriter.WriteLine("<font size=4><ul><li>Stored Procedures</li></font>")

                    For Each xp In aStoredProcs
                        StatusForm.Label2.Text = mObject.ToString
                        System.Windows.Forms.Application.DoEvents()
                        StatusForm.ProgressBar1.Value = pbVal
                        pbVal = pbVal + 1
                        StatusForm.ProgressBar1.PerformStep()
                        mObject = LCase(RTrim(LTrim(xp)))
                        BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "p")
                        System.Windows.Forms.Application.DoEvents()

                        If blnCancel = True Then
                            m_streamWriter.Close()
                            fs.Close()
                            blnCancel = False
                            System.Windows.Forms.MessageBox.Show("Process Cancelled!", "Status Message", System.Windows.Forms.MessageBoxButtons.OK)
                            Exit Sub
                        End If

                        htmFileName = mObject & ".htm"
                        indexPageLine = "<p><a href='" & htmFileName & "'><ul><li>" & mObject & "</li></ul></a></p>"

                        m_streamWriter.WriteLine(indexPageLine)
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    m_streamWriter.WriteLine("</ul>")
                End If

                ' All three function kinds share this group and the code f.
                If aFunctions.Count > 0 Then

                    m_streamWriter.WriteLine("<font size=4><ul><li>Functions</li></font>")

                    For Each xf In aFunctions
                        StatusForm.Label2.Text = mObject.ToString
                        System.Windows.Forms.Application.DoEvents()
                        StatusForm.ProgressBar1.Value = pbVal
                        pbVal = pbVal + 1
                        StatusForm.ProgressBar1.PerformStep()
                        mObject = LCase(RTrim(LTrim(xf)))
                        BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "f")
                        System.Windows.Forms.Application.DoEvents()

                        If blnCancel = True Then
                            m_streamWriter.Close()
                            fs.Close()
                            blnCancel = False
                            System.Windows.Forms.MessageBox.Show("Process Cancelled!", "Status Message", System.Windows.Forms.MessageBoxButtons.OK)
                            Exit Sub
                        End If

                        htmFileName = mObject & ".htm"
                        indexPageLine = "<p><a href='" & htmFileName & "'><ul><li>" & mObject & "</li></ul></a></p>"

                        m_streamWriter.WriteLine(indexPageLine)
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    m_streamWriter.WriteLine("</ul>")
                End If

                ' The group lists are emptied and released once the contents page has its links.
                aTables.Clear()
                aViews.Clear()
                aStoredProcs.Clear()
                aFunctions.Clear()
                If aTables IsNot Nothing Then
                    aTables = Nothing
                End If
                If aViews IsNot Nothing Then
                    aViews = Nothing
                End If
                If aStoredProcs IsNot Nothing Then
                    aStoredProcs = Nothing
                End If
                If aFunctions IsNot Nothing Then
                    aFunctions = Nothing
                End If
            End If

            ' In single-type mode the heading comes from the code alone. Objects are not checked
            ' against the database, so every checked item gets a page under that heading.
            If String.Compare(objectType, "a", True, New System.Globalization.CultureInfo("en-US", True)) <> 0 Then

                ' An unknown code writes no heading, but its items are still listed.
                Select Case objectType
                    Case "t"
                        m_streamWriter.WriteLine("<font size=4><ul><li>Tables</li></font>")
                    Case "v"
                        m_streamWriter.WriteLine("<font size=4><ul><li>Views</li></font>")
                    Case "p"
                        m_streamWriter.WriteLine("<font size=4><ul><li>Stored Procedures</li></font>")
                    Case "f"
                        m_streamWriter.WriteLine("<font size=4><ul><li>Functions</li></font>")
                End Select

                For Each row In chkBoxRpt.CheckedIndices
                    StatusForm.Label2.Text = mObject.ToString
                    System.Windows.Forms.Application.DoEvents()
                    StatusForm.ProgressBar1.Value = pbVal
                    pbVal = pbVal + 1
                    StatusForm.ProgressBar1.PerformStep()
                    ' Unlike grouped mode, the name is not lowercased here, so the file name and
                    ' link keep the list item's case.
                    mObject = chkBoxRpt.Items(row).ToString()
                    Dim j As Integer = InStr(mObject.ToString(), ".")
                    shortName = Mid(mObject, j + 1) 'a name without the owner
                    Dim objOwner As String = String.Empty
                    objOwner = Mid(mObject, 1, j - 1)

                    If String.Compare(objOwner.ToString, "dbo", True, System.Globalization.CultureInfo.CurrentUICulture) = 0 Then
                        mObject = shortName
                    End If

                    StatusForm.Label2.Text = mObject.ToString
                    System.Windows.Forms.Application.DoEvents()

                    ' Passing x means BuildHtmlReport chooses its section from the radio buttons
                    ' instead of a type code.
                    Select Case objectType
                        Case "t"
                            BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "x")
                        Case "v"
                            BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "x")
                        Case "p"
                            BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "x")
                        Case "f"
                            BuildTableBio(mObject, "Biography for: " & mObject, SavePath & "/" & mObject & ".htm", 0, "x")
                    End Select


                    System.Windows.Forms.Application.DoEvents()

                    ' Same cancel handling as in grouped mode; links written so far stay in the
                    ' file.
                    If blnCancel = True Then
                        m_streamWriter.Close()
                        fs.Close()
                        blnCancel = False
                        System.Windows.Forms.MessageBox.Show("Process Cancelled!", "Status Message", System.Windows.Forms.MessageBoxButtons.OK)
                        Exit Sub
                    End If

                    htmFileName = mObject & ".htm"
                    indexPageLine = "<p><a href='" & htmFileName & "'><ul><li>" & mObject & "</li></ul></a></p>"

                    m_streamWriter.WriteLine(indexPageLine)
                    System.Windows.Forms.Application.DoEvents()
                Next
                m_streamWriter.WriteLine("</ul>")
            End If

            line = String.Empty

            ' A help link and the closing tags finish the contents page before it is closed.
            m_streamWriter.Write("<p><a href=BioHelp.htm>Help?</a></p>")

            line = line & "</body>"
            line = line & "</html>"

            m_streamWriter.Write(line)
            m_streamWriter.Close()
            fs.Close()
            StatusForm.Close()

            ' The contents page is opened through a file URL built from the save folder.
            Dim pname As String = "file:///" & SavePath & "/" & TOC

            ' BioBrowserName chooses the browser. An empty or unrecognised value opens the URL
            ' through the shell's default handler instead of a named executable.
            Select Case BioBrowserName
                Case String.Empty
                    System.Diagnostics.Process.Start(pname)
                Case "IExplore.exe"
                    Process.Start(BioBrowserName, pname)
                Case "firefox.exe"
                    Process.Start(BioBrowserName, pname)
                Case Else
                    System.Diagnostics.Process.Start(pname)
            End Select

        Catch ex As Exception
            ' A failure part way still releases the contents file and the status window.
            If Not m_streamWriter Is Nothing Then m_streamWriter.Close()
            If Not fs Is Nothing Then fs.Close()
            If Not StatusForm Is Nothing Then StatusForm.Close()
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one object's report page to pagename. FileMode.Create replaces any file already
    ''' there, which matches the overwrite warning shown in the folder dialog.
    ''' </summary>
    Private Sub BuildTableBio(ByVal title As String, _
                    ByVal subtitle As String, _
                    ByVal pagename As String, _
                    ByVal iFlag As Integer, _
                    Optional ByVal xType As String = "x")

        Try


            Dim fs_1 As System.IO.FileStream
            Dim s_writer As StreamWriter

            fs_1 = New System.IO.FileStream(pagename, FileMode.Create)

            s_writer = New StreamWriter(fs_1)
            ' With AutoFlush on, the text reaches the file as soon as Write returns.
            s_writer.AutoFlush = True
            ' If BuildHtmlReport caught an error it returns Nothing, and writing Nothing produces
            ' an empty page.
            s_writer.Write(BuildHtmlReport(title, subtitle, iFlag, xType))

            If s_writer IsNot Nothing Then
                s_writer.Close()
            End If
            If fs_1 IsNot Nothing Then
                fs_1.Close()
            End If

        Catch ex As Exception
            ' Failures, such as an invalid path, are reported through ErrHandler and do not stop
            ' the caller's loop.
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a full HTML page: a header with the logo, title and timestamp, followed by sections
    ''' built from the form-level script strings. The section is chosen by the checked radio button
    ''' or, in grouped mode, by xType. If an exception is caught, the function returns Nothing.
    ''' </summary>
    Private Function BuildHtmlReport(ByVal strTitle As String, _
                    ByVal strSubTitle As String, _
                    ByVal iFlag As Integer, _
                    Optional ByVal xType As String = "x") As String


        Try
            Dim strLine As String
            Dim strData As String
            Dim aryRec As String()
            Dim aryRec2 As String()
            Dim aryRec3 As String()
            Dim aryRec4 As String()
            Dim iRecordCount As Integer

            strLine = String.Empty
            strData = String.Empty


            strLine = "<!DOCTYPE HTML PUBLIC -//W3C//DTD HTML 4.01 Transitional//EN > "
            strLine = strLine & "<html>"
            strLine = strLine & "<head>"
            strLine = strLine & "<title>" & strTitle & "</title>"
            strLine = strLine & "<meta http-equiv=Content-Type content=text/html> "
            strLine = strLine & "</head>"
            strLine = strLine & "<body>"
            strLine = strLine & "<p><img src='DOGeneratorLogo.jpg' width='506' height='70'><br>"
            strLine = strLine & "<font face=Arial, Helvetica, sans-serif><strong><font size=3>" & strSubTitle & "</font></strong><br>"
            strLine = strLine & "<font size=2>Report generated on: " & Now.ToLongDateString & Space(1) & Now.ToLongTimeString & "<br>"
            strLine = strLine & "</font></font></p>"

            ' Each script string is split on "~" into pieces, and every piece is passed to
            ' BuildHtmlTable with its type code.
            aryRec = Split(sScripts, "~")
            aryRec2 = Split(sViewScripts, "~")
            aryRec3 = Split(sProcScripts, "~")
            aryRec4 = Split(sFunctionScripts, "~")

            ' A flag of 1 gives a page with only the header. Both callers here pass 0.
            If iFlag <> 1 Then
                ' Starting from a count of zero, this loop appends pieces 0 through 8: the exit at
                ' 9 comes before the bound of 10 is reached. A script string with fewer pieces
                ' raises an index error, which the Catch below reports.
                If rbTables.Checked = True Or String.Compare(xType, "u", True) = 0 Then
                    While iRecordCount < 10
                        strData = strData & BuildHtmlTable(aryRec(iRecordCount).ToString, "t")
                        iRecordCount = iRecordCount + 1
                        If iRecordCount = 9 Then
                            Exit While
                        End If
                    End While
                End If

                ' Starting from zero, the view loop appends pieces 0 through 3. iRecordCount is
                ' shared with the table block, so it does not restart at zero here.
                If rbViews.Checked = True Or String.Compare(xType, "v", True) = 0 Then
                    While iRecordCount < 5
                        strData = strData & BuildHtmlTable(aryRec2(iRecordCount).ToString, "v")
                        iRecordCount = iRecordCount + 1
                        If iRecordCount = 4 Then
                            Exit While
                        End If
                    End While
                End If

                ' Same four-piece pattern for stored procedure scripts.
                If rbProcs.Checked = True Or String.Compare(xType, "p", True) = 0 Then
                    While iRecordCount < 5
                        strData = strData & BuildHtmlTable(aryRec3(iRecordCount).ToString, "p")
                        iRecordCount = iRecordCount + 1
                        If iRecordCount = 4 Then
                            Exit While
                        End If
                    End While
                End If

                ' Same four-piece pattern for function scripts.
                If rbFunctions.Checked = True Or String.Compare(xType, "f", True) = 0 Then
                    While iRecordCount < 5
                        strData = strData & BuildHtmlTable(aryRec4(iRecordCount).ToString, "f")
                        iRecordCount = iRecordCount + 1
                        If iRecordCount = 4 Then
                            Exit While
                        End If
                    End While
                End If
            End If

            ' iFlag is passed ByVal, so this reset only affects the local copy.
            iFlag = 0

            strLine = strLine & strData
            strLine = strLine & "</body>"
            strLine = strLine & "</html>"

            ' Assigning to the function name sets the return value that BuildTableBio writes out.
            BuildHtmlReport = strLine

        Catch ex As Exception
            If Err.Number <> 0 Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

    End Function
End Class
