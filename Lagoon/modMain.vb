' Exports the first table of a DataGrid's DataSet to an HTML report in the application's temp
' folder, optionally opens it in a browser, and supplies a single-instance startup entry point.
' SaveDataGridContentsToHTML copies a logo beside the output file and then calls SavedHtmlReport.
' SavedHtmlReport clears the shared module-level StringBuilder, appends the page header, and lets
' SavedHtmlTable append the table rows into that same builder. The finished string is then written
' to disk. Because both functions write into one builder, it must be cleared before each report is
' built. Main holds a named mutex so that a second process exits before opening the main form.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ControlChars
Imports System.IO

Friend Module SaveDataGridToHTML

    ''' <summary>
    ''' Header cell background, converted to an HTML color string once for every report.
    ''' </summary>
    Dim reportHeaderColor As String = System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.LightGray)
    ''' <summary>
    ''' A single builder shared by SavedHtmlReport and SavedHtmlTable, which accumulates the whole
    ''' page between clears.
    ''' </summary>
    Dim sBuilder As New System.Text.StringBuilder()

    ''' <summary>
    ''' Empties the shared builder so that text from an earlier report does not carry into the next
    ''' one.
    ''' </summary>
    Private Sub ClearStringBuilder()
        Try
            If sBuilder.Length > 0 Then
                sBuilder.Remove(0, sBuilder.Length)
            End If
        Catch ex As Exception
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        End Try
    End Sub

    Friend Sub SaveDataGridContentsToHTML(ByVal dg As DataGrid, ByVal fn As String, ByVal reportname As String, Optional ByVal LogoType As String = "t")
        ' Each of these checks only shows a message box; execution still continues into the Try
        ' block. In VB, comparing with vbNullString is also true for an empty string.
        If dg Is Nothing Then MsgBox("Input Param is Null " & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, MsgBoxStyle.Exclamation, "Null Value")
        If fn = vbNullString Then MsgBox("Input Param is Null " & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, MsgBoxStyle.Exclamation, "Null Value")
        If reportname = vbNullString Then MsgBox("Input Param is Null " & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, MsgBoxStyle.Exclamation, "Null Value")

        Dim logo, browser As String
        Dim ofile As System.IO.FileStream
        Dim osw As System.IO.StreamWriter
        Dim troot As String
        Try


            logo = "ReportGeneratorLogo.jpg"
            ' Only "dataobject" selects a different image. "uc", "t" and any other value all use
            ' the report generator logo. The image is copied from the includes folder only when it
            ' is not already in the temp folder.
            Select Case LCase(LogoType)
                Case LCase("dataobject")
                    logo = "DOGeneratorLogo.jpg"
                    If Not File.Exists(Common.sAppPAth & Common.tempfolderpath & "/" & "DOGeneratorLogo.jpg") Then
                        File.Copy(Common.sAppPAth & "/includes/DOGeneratorLogo.jpg", Common.sAppPAth & Common.tempfolderpath & "/DOGeneratorLogo.jpg", True)
                    End If
                Case LCase("uc")
                    logo = "ReportGeneratorLogo.jpg"
                    If Not File.Exists(Common.sAppPAth & Common.tempfolderpath & "/" & "ReportGeneratorLogo.jpg") Then
                        File.Copy(Common.sAppPAth & "/includes/ReportGeneratorLogo.jpg", Common.sAppPAth & Common.tempfolderpath & "/ReportGeneratorLogo.jpg", True)
                    End If
                Case LCase("t")
                    logo = "ReportGeneratorLogo.jpg"
                    If Not File.Exists(Common.sAppPAth & Common.tempfolderpath & "/" & "ReportGeneratorLogo.jpg") Then
                        File.Copy(Common.sAppPAth & "/includes/ReportGeneratorLogo.jpg", Common.sAppPAth & Common.tempfolderpath & "/ReportGeneratorLogo.jpg", True)
                    End If
                Case Else
                    logo = "ReportGeneratorLogo.jpg"

                    If Not File.Exists(Common.sAppPAth & Common.tempfolderpath & "/" & "ReportGeneratorLogo.jpg") Then
                        File.Copy(Common.sAppPAth & "/includes/ReportGeneratorLogo.jpg", Common.sAppPAth & Common.tempfolderpath & "/ReportGeneratorLogo.jpg", True)
                    End If

            End Select


            ' The HTML references the logo by bare file name, so the report must be written to the
            ' same temp folder the logo was copied into. FileMode.Create overwrites any existing
            ' file with this name.
            ofile = New System.IO.FileStream(Common.sAppPAth & Common.tempfolderpath & "/" & fn, FileMode.Create)
            osw = New System.IO.StreamWriter(ofile)
            osw.AutoFlush = True
            osw.Write(SavedHtmlReport(reportname, dg, logo))
            ' The writer is closed before its underlying stream.
            If osw Is Nothing = False Then
                osw.Close()
            End If
            If ofile Is Nothing = False Then
                ofile.Close()
            End If

            Dim Save As DialogResult = MessageBox.Show("Do you want to view the file now?", "Action", MessageBoxButtons.YesNo)

            If Save = DialogResult.Yes Then
                troot = "file:///" & Common.sAppPAth & Common.tempfolderpath & "/" & fn
                browser = Common.BioBrowserName
                ' An empty or unrecognized browser name opens the file URL through the shell's
                ' default handler. Only IExplore.exe and firefox.exe are started explicitly, with
                ' the URL wrapped in double quotes as their argument.
                Select Case browser
                    Case String.Empty
                        System.Diagnostics.Process.Start(troot)
                    Case "IExplore.exe"
                        System.Diagnostics.Process.Start(Common.BioBrowserName, Quote & troot & Quote)
                    Case "firefox.exe"
                        System.Diagnostics.Process.Start(Common.BioBrowserName, Quote & troot & Quote)
                    Case Else
                        System.Diagnostics.Process.Start(troot)
                End Select
            End If

        Catch ex As System.IO.IOException
            ' Inside a VB Catch, Err is populated from the exception, so the handler receives its
            ' number, its description and this method's name.
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        Catch ex As Exception
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        End Try
    End Sub

    Private Function SavedHtmlReport(ByVal rptname As String, ByVal dg As DataGrid, ByVal LogoName As String) As String
        Try
            ' Must run before any Append; otherwise the previous report's markup would precede
            ' this one.
            ClearStringBuilder()

            ' These assignments change the current thread's culture, so they remain in effect for
            ' later date formatting on this thread after the function returns.
            System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
            System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"

            sBuilder.Append("<!DOCTYPE HTML PUBLIC -//W3C//DTD HTML 4.01 Transitional//EN > ")
            sBuilder.Append("<html>")
            sBuilder.Append("<head>")
            ' The report name is HTML-encoded in both the title and the heading. The logo name
            ' inserted below is not encoded.
            sBuilder.Append("<title>" & System.Net.WebUtility.HtmlEncode(rptname) & "</title>")
            sBuilder.Append("<meta http-equiv=Content-Type content=text/html> ")
            sBuilder.Append("</head>")
            sBuilder.Append("<body>")


            sBuilder.Append("<p><img src='" & LogoName & "' width='506' height='70'></p>")
            sBuilder.Append("<p><font face=Arial, Helvetica, sans-serif><strong><font size=3>" & System.Net.WebUtility.HtmlEncode(rptname) & "</font></strong><br>")
            sBuilder.Append("<font size=2>Report generated on: " & Now().ToLongDateString & Space(1) & Now().ToLongTimeString & "<br>")
            sBuilder.Append("</font></font></p>")

            ' The table markup lands in the shared builder; the function's own return value is not
            ' used here.
            SavedHtmlTable(dg)
            sBuilder.Append("</body>")
            sBuilder.Append("</html>")
            ' If an exception is caught instead, the function returns Nothing, and the caller's
            ' Write then puts no content in the file.
            SavedHtmlReport = sBuilder.ToString
        Catch ex As System.IO.IOException
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        Catch ex As Exception
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        End Try

    End Function

    Private Function SavedHtmlTable(ByVal dg As DataGrid) As String
        Dim objData As New System.Data.DataSet()
        objData.Locale = New System.Globalization.CultureInfo("en-US", False)
        ' The grid's DataSource must be a DataSet. Any other type makes CType throw before this
        ' function's Try, so the exception reaches SavedHtmlReport's handler.
        objData = CType(dg.DataSource, DataSet)
        Dim myrow As DataRow = Nothing
        Dim myColumn As DataColumn = Nothing
        Try
            sBuilder.Append("<table width=100% border=1 cellspacing=0 bordercolor=#CCCCCC>")
            ' This loop gives the header of the data grid
            For Each myrow In objData.Tables(0).Rows
                sBuilder.Append("<tr>")
                For Each myColumn In objData.Tables(0).Columns
                    sBuilder.Append("<td vAlign=top align=left bgcolor=" & reportHeaderColor & "><strong><font size=2 face=Arial, Helvetica, sans-serif>" & System.Net.WebUtility.HtmlEncode(myColumn.ToString) & "</font></strong></td>")
                Next
                sBuilder.Append("</tr>")
                Exit For
            Next
            ' This loop gives the data
            Dim tmpString As String = String.Empty
            For Each myrow In objData.Tables(0).Rows
                sBuilder.Append("<tr>")
                For Each myColumn In objData.Tables(0).Columns
                    tmpString = String.Empty
                    ' DBNull and empty strings both convert to "". They are replaced by "_" so the
                    ' cell is not blank; for example, a null value in a column renders as "_".
                    tmpString = myrow(myColumn).ToString
                    If Len(tmpString) = 0 Then
                        tmpString = "_"
                    End If
                    sBuilder.Append("<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & System.Net.WebUtility.HtmlEncode(tmpString) & "</font></td>")
                Next
                sBuilder.Append("</tr>")
            Next
            ' Closes the table body with a trailing empty row.
            sBuilder.Append("<tr>")
            sBuilder.Append("<td></td>")
            sBuilder.Append("</tr>")
            If (Not objData Is Nothing) Then objData.Dispose()
            If (Not myrow Is Nothing) Then myrow = Nothing
            If (Not myColumn Is Nothing) Then myColumn.Dispose()
            ' Returns the whole builder contents, including the page header appended earlier, not
            ' just the table.
            SavedHtmlTable = sBuilder.ToString
        Catch ex As System.IO.IOException
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        Catch ex As Exception
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        End Try
    End Function

End Module


Public Module StartUp

    Friend Sub Main()
        Try
            ' The mutex name is machine-visible, so any process that already owns it blocks this
            ' one.
            Dim m As New System.Threading.Mutex(False, "ODESSA")
            ' Check for existing process
            If Not m.WaitOne(0, False) Then
                m.Close()
                m = Nothing
                MsgBox("An Instance of Odessa is already running", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Multi Instance Error")
                Application.Exit()
                Exit Sub
            End If
            Application.Run(New frmMain)
            ' Keeps the mutex referenced until Application.Run returns, so it cannot be collected,
            ' and the single-instance hold lost, while the main form is open.
            GC.KeepAlive(m)

        Catch ex As Exception
            If (Err.Number <> 0) Then Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())
        End Try
    End Sub
End Module
