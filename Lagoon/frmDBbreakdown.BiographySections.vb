Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

Partial Public Class frmDBbreakdown
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the HTML for one report section of the current object. type picks the object kind
    ''' and is compared case-insensitively: "t" is a table, "v" a view, "p" a stored procedure and
    ''' "f" a function. sFunction picks the section. A type and section pair that no branch handles
    ''' returns an empty string. When an exception is thrown, it goes to Common.ErrHandler and the
    ''' function returns Nothing instead of a string.
    ''' </summary>
    Private Function BuildHtmlTable(ByVal sFunction As String, ByVal type As String) As String
        Try
            Dim sRet As String
            Dim DS As DataSet
            ' Starting sRet at String.Empty keeps the two results a caller can get apart. An empty
            ' string means that no type branch or Case matched. Nothing comes only from the Catch,
            ' because every assignment inside the branches builds a string.
            sRet = String.Empty
            ' DS stays this empty DataSet unless a blnBigReport branch below replaces it with a
            ' query result.
            DS = New DataSet()
            ' The en-US Locale applies only to this placeholder DataSet. When a query branch
            ' assigns DS, the object returned by Common.QueryString takes its place, with whatever
            ' Locale that object carries. The comparison just below calls type.ToString(). A
            ' Nothing type therefore throws there, the Catch runs and the function returns
            ' Nothing. The later view test, which compares type without ToString, is never reached
            ' in that case.
            DS.Locale = New System.Globalization.CultureInfo("en-US", True)
            ' Table
            If String.Compare(type.ToString(), "t", True, New System.Globalization.CultureInfo("en-US", True)) = 0 Then
                ' These are the table sections. sRet is reset by the first assignment in each
                ' Case, so nothing carries over from one section to another.
                Select Case sFunction
                    ' The type letters go through String.Compare with ignoreCase, but the Case
                    ' labels match sFunction through Select Case. That follows the project's
                    ' Option Compare setting. A caller must therefore send each section name
                    ' exactly as it is spelled in these labels.
                    Case "TableCreateDate"
                        ' The creation-date section opens its table with a white bordercolor and
                        ' has no title cell or header row. Most other sections use #CCCCCC, a
                        ' title cell and a header row of column names.
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#FFFFFF>"
                        ' When blnBigReport is False no query runs, and DS keeps the table-less
                        ' DataSet created at the top of the method.
                        If blnBigReport Then
                            ' ix is set by InStr on the next lines anyway. A local Integer in VB
                            ' already starts at 0, so the branches below that declare ix without
                            ' an initializer behave the same way.
                            Dim ix As Integer = 0
                            Dim tbl As String
                            ' InStr is 1-based and finds only the first dot. "dbo.Orders" gives ix
                            ' = 4 and tbl = "Orders", while "a.b.c" gives ix = 2 and tbl = "b.c".
                            ' With no dot, ix is 0 and Mid from position 1 keeps the whole name.
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' dbname chooses the database the query runs against. The query text
                            ' comes from Common.TableCreateDate and is built from the stripped
                            ' name tbl, not from the full mObject.
                            DS = Common.QueryString("xxx", Common.TableCreateDate(tbl), dbname, 30)
                        End If

                        ' With blnBigReport False, this guard fails on the table-less placeholder
                        ' DataSet. The whole section is then just the opening table tag assigned
                        ' at the start of this Case.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            ' Each field name read through dr(...) must match the column name the
                            ' Common query returns. DataRow throws ArgumentException for an
                            ' unknown name, which lands in the Catch, so the whole section comes
                            ' back as Nothing.
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' This section has no header row and no closing rule. Each result
                                ' row adds one more labelled line.
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif><strong>Table Creation Date:</strong> " & Common.ManageBioNullStr(dr("Creation date")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' DS is not read again in this call once its rows have been rendered.
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The size section is the only one whose opening tag sets cellpadding=0. Its
                    ' header has five columns at 20% each, so the widths add up to exactly 100% of
                    ' the table.
                    Case "TableSize"
                        sRet = "<table width=100% border=0 cellpadding=0 cellspacing=0 bordercolor=#CCCCCC>"
                        ' The title cell is appended before the first row tag, so the title and
                        ' the column header row are separate pieces of markup. The later sections
                        ' with a title follow the same pattern: title cell, then a header row,
                        ' then data rows.
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Table Size</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Number of Rows</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Reserved</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Data</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Size</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Unused</font></strong></td>"
                        sRet = sRet & "</tr>"
                        ' When blnBigReport is False the table-count guard below fails. The
                        ' section then ends after the header row, with no trailing empty row and
                        ' no rule. The <br> and <HR> separator therefore appears only when a query
                        ' has returned a result table.
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' TableSize reads five fields. "Number of Rows" is written with spaces
                            ' while "Index_Size" uses an underscore, and each name must match the
                            ' returned column exactly.
                            DS = Common.QueryString("xxx", Common.TableSize(tbl), dbname, 30)
                        End If

                        ' The guard counts result tables, not rows. A query that returns a result
                        ' set with zero rows still passes, and the section then holds the title,
                        ' the header, one empty row and the rule, with no data rows.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then ' this is necesary for empty array results
                            ' Cells are appended in the header's order: Number of Rows, Reserved,
                            ' Data, Index Size, Unused. Reordering only one of the two lists would
                            ' put values under the wrong heading.
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Number of Rows")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Reserved")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Data")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Index_Size")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Unused")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' this is necesary for empty array results
                            sRet = sRet & "<tr>"
                            ' The trailing empty row has one cell per header column, five here.
                            ' When a column is added to the header and the data row, add a cell
                            ' here as well.
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            ' The <br> and <HR> separate this section from the next one in the
                            ' report.
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The schema header widths are 20, 20, 10, 10, 15 and 25 percent, which add up
                    ' to 100%. The view schema section repeats the same widths.
                    Case "TableSchema"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Schema</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Data Type</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Length</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Precision</font></strong></td>"
                        sRet = sRet & "<td width=15% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Order</font></strong></td>"
                        sRet = sRet & "<td width=25% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Allow Nulls</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim tbl As String
                            ' The schema section uses the same split: only the part after the
                            ' first dot goes to Common.TableSchema1.
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' Six fields are read below, so the query must return Column_Name,
                            ' DataType, length, Precision, Column_Order and Allow_Nulls.
                            DS = Common.QueryString("xxx", Common.TableSchema1(tbl), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            ' Rows render in the order DS.Tables(0).Rows holds them. Nothing here
                            ' sorts them, so the column sequence in the report is whatever order
                            ' the schema query returns.
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("DataType")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("length")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Precision")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Order")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Allow_Nulls")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' The trailing empty row has six cells to match the six header
                            ' columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The four trigger header widths are 30, 20, 20 and 20 percent, which add up
                    ' to 90%. The columns therefore do not claim the full width the opening table
                    ' tag sets.
                    Case "Triggers"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Triggers</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Trigger Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>For Delete</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>For Insert</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>For Update</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' The trigger fields "For Delete", "For Insert" and "For Update"
                            ' contain spaces, unlike "Trigger_name".
                            DS = Common.QueryString("xxx", Common.Triggers(tbl), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' The name comes from "Trigger_name" with a lower-case n. The
                                ' three flag fields that follow are appended in Delete, Insert,
                                ' Update order, matching the header columns.
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Trigger_name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("For Delete")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("For Insert")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("For Update")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' Four empty cells match the four trigger header columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' This section has one header column at 80% width. Each result row adds one
                    ' cell with the name of a table that holds a foreign key.
                    Case "FindForeignKeyTable"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Tables that hold Foreign Keys</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=80% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Foreign Key Table</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            ' FindForeignKeyTable gets the full mObject with its prefix. The table
                            ' sections above pass only the part after the first dot.
                            DS = Common.QueryString("xxx", Common.FindForeignKeyTable(mObject), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' The field name "Foreign Key Table" is the same text as the
                                ' header label, spaces included.
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Foreign Key Table")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' There is one empty cell because this section has a single column.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The dependency header has "Object(s)" at 30% and "Object Type" at 70%, which
                    ' add up to 100%. The first column is filled from a field named "Object Name",
                    ' not from a field named after its header text.
                    Case "TableDepends"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Objects that depend on this Table</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object(s)</font></strong></td>"
                        sRet = sRet & "<td width=70% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Type</font></strong></td>"
                        sRet = sRet & "</tr>"
                        ' The dependency query also gets mObject unsplit, prefix included. The
                        ' same holds in the view, procedure and function branches.
                        If blnBigReport Then
                            '*** some objects can have defintion dependencies on others:
                            DS = Common.QueryString("xxx", Common.ObjectDependsOn(mObject), dbname, 30)
                        End If

                        ' All four dependency sections (table, view, procedure and function) share
                        ' this guard and the same two fields, "Object Name" and "Object Type".
                        ' Only the title text and the first header label differ.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Type")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' There are two empty cells, one for each of the two dependency
                            ' columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            ' This section adds no <br> before the rule, unlike the other
                            ' sections.
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The defaults header has three columns at 20% each, so the three take 60% of
                    ' the table width.
                    Case "TableDefaults"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Defaults</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Default Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Default Value</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' The defaults query gets the name after the first dot, and its rows
                            ' must carry Default_Name, Column_Name and Default_Value.
                            DS = Common.QueryString("xxx", Common.TableDefaults(tbl), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' Column_Name here names the column that carries the default. The
                                ' schema section reads a field with the same name from a different
                                ' query.
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Default_Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Default_Value")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' There are three empty cells, matching the three default columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The rules header also uses three 20% columns, which add up to 60%. Its "Rule
                    ' Text" column is filled from a field named "text".
                    Case "TableRules"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Rules bound to this Table</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Rule Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Rule Text</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' The rules query gets the name after the first dot. Its fields are
                            ' read as "Rule Name" and "Column Name" with spaces, and "text" in
                            ' lower case.
                            DS = Common.QueryString("xxx", Common.TableRules(tbl), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Rule Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("text")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' There are three empty cells, one for each of the rule columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The index header has three 20% columns. The "Index Columns" heading is
                    ' filled from a field named index_keys, not from a field with a matching name.
                    Case "TableIndexes"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Indexes</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Description</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Columns</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            ' The index query gets the full mObject, the same as the foreign key
                            ' and dependency queries.
                            DS = Common.QueryString("xxx", Common.TableIndexes(mObject), dbname, 30)
                        End If

                        ' The table count is checked before Tables(0) is read. This covers both a
                        ' query that returns no result set and the table-less DataSet that DS
                        ' holds when blnBigReport is False.
                        If DS.Tables.Count > 0 Then
                            If Not DS Is Nothing Then
                                For Each dr In DS.Tables(0).Rows
                                    sRet = sRet & "<tr>"
                                    ' All three index fields are lower case with underscores,
                                    ' unlike the mixed-case schema fields such as Column_Name and
                                    ' DataType.
                                    sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("index_name")) & "</font></td>"
                                    sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("index_description")) & "</font></td>"
                                    sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("index_keys")) & "</font></td>"
                                    sRet = sRet & "</tr>"
                                Next
                                ' There are three empty cells, matching the three index columns.
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td></td>"
                                sRet = sRet & "<td></td>"
                                sRet = sRet & "<td></td>"
                                sRet = sRet & "</tr>"
                                sRet = sRet & "<br>"
                                sRet = sRet & "<HR>"
                                If (Not DS Is Nothing) Then
                                    DS.Dispose()
                                End If
                            End If
                        End If
                End Select
            End If
            ' View
            If String.Compare(type, "v", True, New System.Globalization.CultureInfo("en-US", True)) = 0 Then
                ' These are the view sections: creation date, indexes, dependents and column
                ' schema. Size, triggers, foreign keys, defaults and rules are only built for
                ' tables.
                Select Case sFunction
                    ' The view creation date follows the table version step by step. The row label
                    ' reads "View Creation Date:", and the creation date is read from the same
                    ' field.
                    Case "TableCreateDate"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#FFFFFF>"
                        If blnBigReport Then
                            Dim ix As Integer = 0
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' Views reuse Common.TableCreateDate on the name after the first dot.
                            ' Only the label text in the row differs.
                            DS = Common.QueryString("xxx", Common.TableCreateDate(tbl), dbname, 30)
                        End If

                        ' Without blnBigReport, this guard fails and the view creation-date
                        ' section is only its opening table tag.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif><strong>View Creation Date:</strong> " & Common.ManageBioNullStr(dr("Creation date")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    Case "TableIndexes"
                        ' From the opening tag down to the trailing rule, this markup is the same
                        ' as the table index section. A change to one should be mirrored in the
                        ' other to keep the two reports alike.
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Indexes</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Description</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Index Columns</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            ' Views use the same index query and the same three fields as tables.
                            DS = Common.QueryString("xxx", Common.TableIndexes(mObject), dbname, 30)
                        End If

                        ' As in the table branch, this guards against a DataSet with no result
                        ' table.
                        If DS.Tables.Count > 0 Then
                            If Not DS Is Nothing Then
                                For Each dr In DS.Tables(0).Rows
                                    sRet = sRet & "<tr>"
                                    sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("index_name")) & "</font></td>"
                                    sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("index_description")) & "</font></td>"
                                    sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("index_keys")) & "</font></td>"
                                    sRet = sRet & "</tr>"
                                Next
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td></td>"
                                sRet = sRet & "<td></td>"
                                sRet = sRet & "<td></td>"
                                sRet = sRet & "</tr>"
                                sRet = sRet & "<br>"
                                sRet = sRet & "<HR>"
                                If (Not DS Is Nothing) Then
                                    DS.Dispose()
                                End If
                            End If
                        End If
                    ' The view dependency header labels its first column "Object Dependencies"
                    ' instead of "Object(s)", with the same 30% and 70% widths. Unlike the table
                    ' version, it adds a <br> before the rule.
                    Case "TableDepends"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Objects that depend on this View</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Dependencies</font></strong></td>"
                        sRet = sRet & "<td width=70% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Type</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            ' The full mObject goes to Common.ObjectDependsOn, prefix included, as
                            ' in the other dependency sections.
                            DS = Common.QueryString("xxx", Common.ObjectDependsOn(mObject), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Type")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If

                    ' ViewRPT renders the same six columns as the table schema section.
                    ' Common.ViewRPT must therefore return the same field names, and the trailing
                    ' row keeps six empty cells.
                    Case "ViewRPT"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Schema</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Name</font></strong></td>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Data Type</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Length</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Precision</font></strong></td>"
                        sRet = sRet & "<td width=15% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Order</font></strong></td>"
                        sRet = sRet & "<td width=25% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Allow Nulls</font></strong></td>"
                        sRet = sRet & "</tr>"
                        ' viewName takes the part after the first dot. A value such as
                        ' "dbo.CustomerView" becomes "CustomerView" before it reaches
                        ' Common.ViewRPT.
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim viewName As String
                            ix = InStr(mObject.ToString, ".")
                            viewName = Mid(mObject, ix + 1)
                            DS = Common.QueryString("xxx", Common.ViewRPT(viewName), dbname, 30)
                        End If

                        ' When the view query returns a result table with no rows, the section
                        ' still gets its title, its header, six empty cells and the rule.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("DataType")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("length")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Precision")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Order")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Allow_Nulls")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                End Select
            End If
            ' Stored Procedures
            If String.Compare(type.ToString(), "p", True, New System.Globalization.CultureInfo("en-US", True)) = 0 Then
                ' These are the stored procedure sections: creation date, dependents, parameters
                ' and source text.
                Select Case sFunction
                    ' The procedure creation-date section has the same structure as the table and
                    ' view ones. Its label reads "Stored Procedure Creation Date:".
                    Case "TableCreateDate"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#FFFFFF>"
                        If blnBigReport Then
                            Dim ix As Integer = 0
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' Procedures reuse Common.TableCreateDate as well. Only the label text
                            ' differs.
                            DS = Common.QueryString("xxx", Common.TableCreateDate(tbl), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif><strong>Stored Procedure Creation Date:</strong> " & Common.ManageBioNullStr(dr("Creation date")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The procedure dependency section matches the view one in layout and fields.
                    ' Only the title text names a stored procedure.
                    Case "TableDepends"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Objects that depend on this Stored Procedure</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Dependencies</font></strong></td>"
                        sRet = sRet & "<td width=70% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Type</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            ' As in the other dependency sections, the query receives mObject with
                            ' its prefix, not a split name.
                            DS = Common.QueryString("xxx", Common.ObjectDependsOn(mObject), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Type")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The header says "Parameter Name", but the value is read from a field named
                    ' Column_Name. The query from Common.ProcParamsRPT has to name its column that
                    ' way.
                    Case "ProcParamsRPT"
                        ' The parameter header widths are 20, 10, 10, 10, 10 and 30 percent, which
                        ' add up to 90%. The last column, Allow Nulls, is the widest.
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Stored Procedure Input Parameter(s)</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Parameter Name</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Data Type</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Length</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Precision</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Order</font></strong></td>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Allow Nulls</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim prcName As String
                            ix = InStr(mObject.ToString, ".")
                            ' prcName takes the part after the first dot. "dbo.GetOrders" becomes
                            ' "GetOrders", and with no dot the whole name is kept.
                            prcName = Mid(mObject, ix + 1)
                            ' Only the part after the first dot is passed as the procedure name.
                            DS = Common.QueryString("xxx", Common.ProcParamsRPT(prcName), dbname, 30)
                        End If

                        ' A procedure whose query returns an empty result table still shows the
                        ' title, the header, one empty row and the rule. Any result table is
                        ' enough to pass this guard.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' The cells run in header order. Column_Name fills Parameter Name,
                                ' followed by DataType, length, Precision, Column_Order and
                                ' Allow_Nulls.
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("DataType")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("length")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Precision")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Order")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Allow_Nulls")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' Six empty cells match the six parameter header columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The source section has no title cell before its header row, unlike the other
                    ' sections.
                    Case "ProcTextRPT"
                        ' The source section's only header column is "Object Code" at 30% width.
                        ' Each source row below is a single cell in that column.
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Code</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim ProcTxt As String
                            ix = InStr(mObject.ToString, ".")
                            ' ProcTxt holds the procedure name after the first dot, not the
                            ' procedure text. The text itself comes back from the query built by
                            ' Common.ProcTextRPT.
                            ProcTxt = Mid(mObject, ix + 1)
                            DS = Common.QueryString("xxx", Common.ProcTextRPT(ProcTxt), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            ' Each returned row becomes its own table row and its own <pre> block.
                            ' Text spread over several rows therefore prints as consecutive
                            ' blocks, in the order the rows arrive.
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' HtmlEncode turns characters such as <, > and & into entities. A
                                ' line like "IF @a < @b" then shows as written instead of being
                                ' read as the start of a tag. The <pre> element keeps the line
                                ' breaks and indentation of the source, and font size=3 is one
                                ' step larger than the size=2 used in the other sections.
                                sRet = sRet & "<td vAlign=top align=left><font size=3 face=Arial, Helvetica, sans-serif><pre>" & System.Net.WebUtility.HtmlEncode(Common.ManageBioNullStr(dr("text"))) & "</pre></font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' There is one empty cell because the source section has a single
                            ' column.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                End Select
            End If
            ' User Functions
            If String.Compare(type.ToString(), "f", True, New System.Globalization.CultureInfo("en-US", True)) = 0 Then
                ' These are the function sections. Source text reuses the stored procedure query
                ' Common.ProcTextRPT on the name after the first dot.
                Select Case sFunction
                    ' The function creation date follows the same steps as the other object kinds.
                    ' Its label reads "Function Creation Date:".
                    Case "TableCreateDate"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#FFFFFF>"
                        If blnBigReport Then
                            Dim ix As Integer = 0
                            Dim tbl As String
                            ix = InStr(mObject.ToString, ".")
                            tbl = Mid(mObject, ix + 1)
                            ' Functions reuse Common.TableCreateDate too. Only the label text
                            ' differs.
                            DS = Common.QueryString("xxx", Common.TableCreateDate(tbl), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif><strong>Function Creation Date:</strong> " & Common.ManageBioNullStr(dr("Creation date")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The function dependency section matches the procedure one except for its
                    ' title text.
                    Case "TableDepends"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Objects that depend on this Function</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Dependencies</font></strong></td>"
                        sRet = sRet & "<td width=70% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Type</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            ' The full mObject, prefix included, is passed to
                            ' Common.ObjectDependsOn here too.
                            DS = Common.QueryString("xxx", Common.ObjectDependsOn(mObject), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Object Type")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The function parameter section adds Parameter_Type and Scale, for eight
                    ' columns in all. It reads the name from Parameter_name, not from Column_Name
                    ' as the procedure section does.
                    Case "FunctionParamsRPT"
                        ' The eight parameter header widths are 20, 10, 10, 10, 10, 10, 10 and 15
                        ' percent, which add up to 95%.
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        ' VB string literals do not treat backslash as an escape. "Input\Output"
                        ' and "Input Parameter\Return Value Name" therefore print with a literal
                        ' backslash.
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#FFFFFF><strong><font size=2 face=Arial, Helvetica, sans-serif>Function Input\Output Parameter(s)</font></strong></td>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=20% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Input Parameter\Return Value Name</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Parameter Type</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Data Type</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Length</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Precision</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Scale</font></strong></td>"
                        sRet = sRet & "<td width=10% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Column Order</font></strong></td>"
                        sRet = sRet & "<td width=15% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Allow Nulls</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim functionName As String
                            ix = InStr(mObject.ToString, ".")
                            ' functionName takes the part after the first dot, the same split the
                            ' procedure parameter section uses.
                            functionName = Mid(mObject, ix + 1)
                            ' Only the part after the first dot is passed as the function name.
                            DS = Common.QueryString("xxx", Common.FunctionParamsRPT(functionName), dbname, 30)
                        End If

                        ' A function whose parameter query returns an empty result table still
                        ' gets its title, header, eight empty cells and the rule.
                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' The name is read from "Parameter_name", with a lower-case n. The
                                ' seven fields after it follow the header order: Parameter_Type,
                                ' DataType, length, Precision, Scale, Column_Order, Allow_Nulls.
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Parameter_name")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Parameter_Type")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("DataType")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("length")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Precision")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Scale")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Column_Order")) & "</font></td>"
                                sRet = sRet & "<td vAlign=top align=left><font size=2 face=Arial, Helvetica, sans-serif>" & Common.ManageBioNullStr(dr("Allow_Nulls")) & "</font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' Eight empty cells match the eight function parameter header columns.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                    ' The function source section uses the same "Object Code" header and the same
                    ' markup as the procedure source section.
                    Case "ProcTextRPT"
                        sRet = "<table width=100% border=0 cellspacing=0 bordercolor=#CCCCCC>"
                        sRet = sRet & "<tr>"
                        sRet = sRet & "<td width=30% vAlign=top align=left bgcolor=#CCCC99><strong><font size=2 face=Arial, Helvetica, sans-serif>Object Code</font></strong></td>"
                        sRet = sRet & "</tr>"
                        If blnBigReport Then
                            Dim ix As Integer
                            Dim ProcTxt As String
                            ix = InStr(mObject.ToString, ".")
                            ProcTxt = Mid(mObject, ix + 1)
                            ' The function name after the first dot goes to Common.ProcTextRPT,
                            ' the same query builder used for procedure source.
                            DS = Common.QueryString("xxx", Common.ProcTextRPT(ProcTxt), dbname, 30)
                        End If

                        If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                            ' This behaves like the procedure source section: one <pre> block per
                            ' returned row of the "text" field.
                            For Each dr In DS.Tables(0).Rows
                                sRet = sRet & "<tr>"
                                ' The source text is HTML-encoded and wrapped in <pre> here too,
                                ' so the function body keeps its layout and shows characters such
                                ' as < as written.
                                sRet = sRet & "<td vAlign=top align=left><font size=3 face=Arial, Helvetica, sans-serif><pre>" & System.Net.WebUtility.HtmlEncode(Common.ManageBioNullStr(dr("text"))) & "</pre></font></td>"
                                sRet = sRet & "</tr>"
                            Next
                            ' There is one empty cell for the single source column.
                            sRet = sRet & "<tr>"
                            sRet = sRet & "<td></td>"
                            sRet = sRet & "</tr>"
                            sRet = sRet & "<br>"
                            sRet = sRet & "<HR>"
                            If (Not DS Is Nothing) Then
                                DS.Dispose()
                            End If
                        End If
                End Select
            End If
            ' The four type letters differ, so at most one branch runs. Each Case also reassigns
            ' sRet from scratch, so the result holds one section at most.
            Return sRet

        Catch ex As Exception
            ' In a Catch block VB fills Err from the caught exception. Only a non-zero Err.Number
            ' is reported. In both cases the function ends without a Return and yields Nothing.
            If (Err.Number <> 0) Then
                ' ErrHandler gets the error number, its description and the current method's name
                ' from reflection, which is "BuildHtmlTable" here. After the handler returns, the
                ' function still ends without a value and gives the caller Nothing.
                Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod.Name.ToString())
            End If
        End Try
    End Function
End Class
