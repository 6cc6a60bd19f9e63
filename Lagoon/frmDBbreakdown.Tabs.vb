' Event handlers for a form that breaks one SQL Server database, named by dbname, into tabbed
' reports. The radio buttons fill the checked list chkBoxRpt with "owner.name" strings read from
' sysobjects through Common.QueryString. A right-click on the list or a click on lblSelect checks
' or unchecks every item, and both share the blnCheckFlag field. On load the form binds the counts
' tab, fills the logins combo and checks rbTables, which fills the list. Later tab clicks pass the
' selected tab's Tag to TabIt, which binds that tab's grid, applies the shared dgs style and sets
' the tab's help text.
Option Strict Off
Option Explicit On 
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Globalization

Partial Public Class frmDBbreakdown
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Lists user tables (xtype 'u') whose status is above zero as "owner.name", built with
    ''' user_name(uid). Rows are ordered by object name, not by owner, so tables of the same name
    ''' under different owners appear next to each other.
    ''' </summary>
    Private Sub rbTables_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTables.CheckedChanged
        Try

            ' Selecting one radio button raises CheckedChanged on the button being cleared as well
            ' as on the one being set, so this guard lets only the newly checked button reload the
            ' list.
            If rbTables.Checked Then
                chkBoxRpt.Items.Clear()

                Dim tmpStr As String
                tmpStr = "set nocount on select user_name(uid) + '.' +  name from " & _
                         "sysobjects where status > 0 and xtype = 'u' order by name"
                Dim objDs As New DataSet()
                objDs.Locale = New CultureInfo("", False)

                ' The result's first table is read directly. A query error or a missing table
                ' raises an exception that goes to the Catch below, which leaves the list empty
                ' because it was cleared above.
                objDs = Common.QueryString("xxx", tmpStr, Me.dbname, 30)
                ' dr is enumerated as Object, so dr(0) is a late-bound call that Option Strict Off
                ' permits. The first column holds the "owner.name" string, which becomes the list
                ' item as it is.
                For Each dr In objDs.Tables(0).Rows
                    chkBoxRpt.Items.Add(dr(0))
                Next

                If Not objDs Is Nothing Then
                    objDs.Dispose()
                End If
            End If

        Catch ex As Exception
            ' Inside a Catch, Visual Basic fills the Err object from the exception. ErrHandler
            ' gets its number and description plus the name of the running method, found by
            ' reflection, here rbTables_CheckedChanged.
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists views (xtype 'v') in the same "owner.name" form as the tables list. Unlike the tables
    ''' query, there is no status filter, so every row with that xtype is listed.
    ''' </summary>
    Private Sub rbViews_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbViews.CheckedChanged
        Try

            If rbViews.Checked Then
                chkBoxRpt.Items.Clear()

                Dim tmpStr As String
                tmpStr = "set nocount on select user_name(uid) + '.' +  name from " & _
                         "sysobjects where xtype = 'v' order by name"
                Dim objDs As New DataSet()
                objDs.Locale = New CultureInfo("", False)

                objDs = Common.QueryString("xxx", tmpStr, Me.dbname, 30)
                For Each dr In objDs.Tables(0).Rows
                    chkBoxRpt.Items.Add(dr(0))
                Next

                If Not objDs Is Nothing Then
                    objDs.Dispose()
                End If
            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists stored procedures (xtype 'p'). The inner join to syscomments drops any procedure with
    ''' no text row.
    ''' </summary>
    Private Sub rbProcs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbProcs.CheckedChanged
        Try

            If rbProcs.Checked Then
                chkBoxRpt.Items.Clear()

                Dim tmpStr As String
                tmpStr = "set nocount on "
                ' syscomments can hold several rows for one object when its text is long, so
                ' DISTINCT keeps each procedure listed once, and with DISTINCT the order is by the
                ' listed column. Encrypted procedures are left out.
                tmpStr += "SELECT DISTINCT user_name(uid) + '.' + dbo.sysobjects.name AS name "
                tmpStr += "FROM dbo.sysobjects INNER JOIN "
                tmpStr += "dbo.syscomments ON dbo.sysobjects.id = dbo.syscomments.id "
                tmpStr += "WHERE (dbo.syscomments.encrypted = 0) AND (dbo.sysobjects.xtype = 'p') "
                tmpStr += "order by 1 "

                Dim objDs As New DataSet()
                objDs.Locale = New CultureInfo("", False)

                objDs = Common.QueryString("xxx", tmpStr, Me.dbname, 30)
                For Each dr In objDs.Tables(0).Rows
                    chkBoxRpt.Items.Add(dr(0))
                Next

                If Not objDs Is Nothing Then
                    objDs.Dispose()
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Lists scalar, inline table-valued and multi-statement table-valued functions, which are the
    ''' sysobjects xtypes 'fn', 'if' and 'tf'. The result is sorted by the composed "owner.name"
    ''' column.
    ''' </summary>
    Private Sub rbFunctions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFunctions.CheckedChanged
        Try

            If rbFunctions.Checked Then
                chkBoxRpt.Items.Clear()

                Dim tmpStr As String
                tmpStr = "set nocount on "
                ' Encrypted functions are left out by the encrypted = 0 filter; DISTINCT lists a
                ' function whose text spans several syscomments rows once.
                tmpStr += "SELECT DISTINCT user_name(uid) + '.' + dbo.sysobjects.name AS 'Name' "
                tmpStr += "FROM dbo.sysobjects INNER JOIN "
                tmpStr += "dbo.syscomments ON dbo.sysobjects.id = dbo.syscomments.id "
                tmpStr += "WHERE  (dbo.syscomments.encrypted = 0) AND (dbo.sysobjects.xtype in ('if','tf','fn')) "
                tmpStr += "order by 1 "

                Dim objDs As New DataSet()
                objDs.Locale = New CultureInfo("", False)

                objDs = Common.QueryString("xxx", tmpStr, Me.dbname, 30)
                For Each dr In objDs.Tables(0).Rows
                    chkBoxRpt.Items.Add(dr(0))
                Next

                If Not objDs Is Nothing Then
                    objDs.Dispose()
                End If
            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists tables, views, procedures and functions together from sysobjects alone. With no join
    ''' to syscomments, encrypted procedures and functions are included, and each object gives one
    ''' row without DISTINCT. Tables are not filtered on status here, unlike the tables-only list.
    ''' </summary>
    Private Sub rbAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAll.CheckedChanged
        Try

            If rbAll.Checked Then
                chkBoxRpt.Items.Clear()

                Dim tmpStr As String
                tmpStr = "set nocount on "
                tmpStr += "SELECT user_name(uid) + '.' + dbo.sysobjects.name AS 'Name' "
                tmpStr += "FROM dbo.sysobjects "
                tmpStr += "WHERE (dbo.sysobjects.xtype in ('u','v','p','if','tf','fn')) "
                tmpStr += "order by dbo.sysobjects.name "

                Dim objDs As New DataSet()
                objDs.Locale = New CultureInfo("", False)

                objDs = Common.QueryString("xxx", tmpStr, Me.dbname, 30)
                For Each dr In objDs.Tables(0).Rows
                    chkBoxRpt.Items.Add(dr(0))
                Next

                If Not objDs Is Nothing Then
                    objDs.Dispose()
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A right-click sets every item to the current blnCheckFlag and then flips the flag, so
    ''' repeated right-clicks alternate between checking all and unchecking all. For example, flag
    ''' True checks all and leaves the flag False, and the next click unchecks all.
    ''' </summary>
    Private Sub chkBoxRpt_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBoxRpt.MouseDown
        Try

            If e.Button = MouseButtons.Right Then
                ' An empty list exits before the flag is flipped, so the next click on a filled
                ' list still applies the same state.
                If chkBoxRpt.Items.Count = 0 Then Exit Sub
                Dim X As Integer = 0
                For X = 0 To chkBoxRpt.Items.Count - 1
                    chkBoxRpt.SetItemChecked(X, blnCheckFlag)
                Next
                blnCheckFlag = Not blnCheckFlag
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Does the same check-all or uncheck-all toggle as the right-click handler and uses the same
    ''' blnCheckFlag. Mixing the two gestures therefore continues a single alternation, not two
    ''' separate ones.
    ''' </summary>
    Private Sub lblSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSelect.Click
        Dim X As Integer
        Try

            If chkBoxRpt.Items.Count = 0 Then Exit Sub

            For X = 0 To chkBoxRpt.Items.Count - 1
                chkBoxRpt.SetItemChecked(X, blnCheckFlag)
            Next

            blnCheckFlag = Not blnCheckFlag

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The login list is queried again on every click of the combo. Items.Clear then resets any
    ''' login the user had selected before.
    ''' </summary>
    Private Sub cboLogins_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLogins.Click
        LoadLoginsToCombobox()
    End Sub

    Private Sub LoadLoginsToCombobox()
        Try
            ' Common.LoadUsers supplies the SQL text, and the results go into a table named
            ' "logins". Only the first column of each row is used.
            Dim dsLogins As DataSet = Common.QueryString("logins", Common.LoadUsers, Me.dbname, 30)
            Cursor.Current = Cursors.WaitCursor
            cboLogins.Items.Clear()

            For Each dr In dsLogins.Tables(0).Rows
                ' ToString makes every combo item a plain string; a DBNull value becomes an empty
                ' item.
                cboLogins.Items.Add(dr(0).ToString)
            Next
            If Not dsLogins Is Nothing Then
                dsLogins.Dispose()
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                           System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each SizeChanged handler passes the same table name that TabIt uses as the DataMember for
    ''' that grid, so a grid is resized against the data it is bound to. A new grid must keep these
    ''' two names the same.
    ''' </summary>
    Private Sub DataGrid1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SizeChanged
        Common.dg_sizeChange(DataGrid1, "counts", True)
    End Sub

    Private Sub DataGrid2_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid2.SizeChanged
        Common.dg_sizeChange(DataGrid2, "logininfo", True)
    End Sub

    Private Sub DataGrid3_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid3.SizeChanged
        Common.dg_sizeChange(DataGrid3, "constr", True)
    End Sub

    Private Sub DataGrid4_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid4.SizeChanged
        Common.dg_sizeChange(DataGrid4, "pk", True)
    End Sub

    Private Sub dgidxstats_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIdxStats.SizeChanged
        Common.dg_sizeChange(dgIdxStats, "idxstats", True)
    End Sub

    Private Sub DataGrid5_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid5.SizeChanged
        Common.dg_sizeChange(DataGrid5, "sizes", True)
    End Sub

    Private Sub DataGrid6_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid6.SizeChanged
        Common.dg_sizeChange(DataGrid6, "all", True)
    End Sub

    Private Sub dgPermissions_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPermissions.SizeChanged
        Common.dg_sizeChange(dgPermissions, "permissions", True)
    End Sub

    ''' <summary>
    ''' On load the counts tab is bound first because it is the one shown. The title then becomes
    ''' "server\database" from sSRX and dbname.
    ''' </summary>
    Private Sub frmDBbreakdown_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            TabIt("counts")
            Me.Text = sSRX & "\" & dbname

            ResizeStuff()
            ' The logins combo is filled once at load, and clicks refill it later.
            LoadLoginsToCombobox()

            ' Setting Checked raises CheckedChanged only when the value changes. If rbTables were
            ' already checked, its handler would not run and the object list would stay empty.
            rbTables.Checked = True
            ' winX and winY are shared across form instances, so each new form opens 5 pixels down
            ' and right of the previous one. For example, 100,100 becomes 105,105.
            winX += 5
            winY += 5
            Me.Location = New Point(winX, winY)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' The selected tab's Tag string picks the report in TabIt, so a tab with no Tag does nothing.
    ''' DoEvents lets the resized layout paint before the query starts.
    ''' </summary>
    Private Sub TabControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        Try
            ResizeStuff()
            Application.DoEvents()

            Cursor.Current = Cursors.WaitCursor

            If Not TabControl1.SelectedTab.Tag Is Nothing Then
                TabIt(TabControl1.SelectedTab.Tag.ToString)
            End If

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Each data case clears the grid's table styles and binds the grid to a new DataSet. The
    ''' DataMember is the same name given to QueryString, for example "counts". The case then clears
    ''' the styles again and adds the shared dgs style. A Tag matching no case falls past End Select
    ''' with only the resize done.
    ''' </summary>
    Private Sub TabIt(ByVal TabTag As String)
        Try
            ResizeStuff()
            Application.DoEvents()

            Select Case TabTag

                Case "counts"
                    Me.DataGrid1.TableStyles.Clear()
                    Me.DataGrid1.SetDataBinding(Common.QueryString("counts", Common.ObjectCounts, Me.dbname, 30), "counts")
                    Me.DataGrid1.TableStyles.Clear()
                    Me.DataGrid1.TableStyles.Add(dgs)
                    Me.DataGrid1.RowHeaderWidth = 0
                    Me.DataGrid1.CaptionText = "Object Counts"
                    Common.dg_sizeChange(DataGrid1, "counts", True)
                    ' The help string belongs to the whole tab control, so each case overwrites
                    ' it. Help for the tab control then always describes the tab that was selected
                    ' last.
                    Me.HelpProvider1.SetHelpString(TabControl1, "Counts for all data objects" & " for the active database")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "logins"
                    Me.DataGrid2.TableStyles.Clear()
                    Me.DataGrid2.SetDataBinding(Common.QueryString("logininfo", Common.helpuser, dbname, 30), "logininfo")
                    Me.DataGrid2.TableStyles.Clear()
                    Me.DataGrid2.TableStyles.Add(dgs)
                    Me.DataGrid2.CaptionText = "Login Assigned to This Database"
                    Common.dg_sizeChange(DataGrid2, "logininfo", True)
                    Me.HelpProvider1.SetHelpString(TabControl1, "Displays logins " & _
                                                   "assigned to the active database")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "con"
                    Me.DataGrid3.TableStyles.Clear()
                    Me.DataGrid3.SetDataBinding(Common.QueryString("constr", Common.TableConstraints, dbname, 30), "constr")
                    Me.DataGrid3.TableStyles.Clear()
                    Me.DataGrid3.TableStyles.Add(dgs)
                    Me.DataGrid3.CaptionText = "Table Constraints"
                    Common.dg_sizeChange(DataGrid3, "constr", True)
                    Me.HelpProvider1.SetHelpString(TabControl1, "Displays all the" & _
                                                   " Constraints for the active database")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "pk"
                    Me.DataGrid4.TableStyles.Clear()
                    ' The primary and foreign key report reads its SQL from the embedded resource
                    ' PK_FK.sql, not from a Common property.
                    Me.DataGrid4.SetDataBinding(Common.QueryString("pk", ReadEmbeddedSQL("PK_FK.sql"), dbname, 30), "pk")
                    Me.DataGrid4.TableStyles.Clear()
                    Me.DataGrid4.TableStyles.Add(dgs)
                    Me.DataGrid4.CaptionText = "Primary and Foreign Keys"
                    Common.dg_sizeChange(DataGrid4, "pk", True)
                    Me.HelpProvider1.SetHelpString(TabControl1, "Displays all the" & _
                                                  " Primary and Foreign keys for the active database")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "idxstats"
                    Me.dgIdxStats.TableStyles.Clear()
                    ' The index statistics SQL comes from the embedded resource NewIndexStats.sql
                    ' through Common.ReadEmbeddedSQL.
                    Me.dgIdxStats.SetDataBinding(Common.QueryString("idxstats", Common.ReadEmbeddedSQL("NewIndexStats.sql"), dbname, 30), "idxstats")
                    Me.dgIdxStats.TableStyles.Clear()
                    Me.dgIdxStats.TableStyles.Add(dgs)
                    Me.dgIdxStats.CaptionText = "Index Statistics"
                    Common.dg_sizeChange(dgIdxStats, "idxstats", True)
                    Me.HelpProvider1.SetHelpString(TabControl1, "Displays Index and Statistic sizes for Tables")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "sizes"
                    Me.DataGrid5.TableStyles.Clear()
                    Me.DataGrid5.SetDataBinding(Common.QueryString("sizes", Common.TableSizes, dbname, 30), "sizes")
                    Me.DataGrid5.TableStyles.Clear()
                    Me.DataGrid5.TableStyles.Add(dgs)
                    Me.DataGrid5.CaptionText = "Table Sizes"
                    Common.dg_sizeChange(DataGrid5, "sizes", True)
                    Me.HelpProvider1.SetHelpString(TabControl1, "Displays table sizes for the active database")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "all"
                    Me.DataGrid6.TableStyles.Clear()
                    Me.DataGrid6.SetDataBinding(Common.QueryString("all", Common.getAllObjects, dbname, 30), "all")
                    Me.DataGrid6.TableStyles.Clear()
                    Me.DataGrid6.TableStyles.Add(dgs)
                    Me.DataGrid6.CaptionText = "All Objects"
                    Common.dg_sizeChange(DataGrid6, "all", True)
                    Me.HelpProvider1.SetHelpString(TabControl1, "Displays all the data objects for the active database")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                ' The permissions and object report tabs bind nothing when selected. Their
                ' contents come from the logins combo and the radio buttons, so only the help text
                ' changes here.
                Case "perm"
                    Me.HelpProvider1.SetHelpString(TabControl1, "Select a login, then the type of object. Results displayed " & _
                                                   "will show object permissions assigned to that login. If NULL then permissions default to " & _
                                                   "the Public Role permissions.")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

                Case "allbio"
                    Me.HelpProvider1.SetHelpString(TabControl1, "Select object type, then select all the object(s) you want to report on.")
                    HelpProvider1.SetShowHelp(TabControl1, True)
                    Exit Sub

            End Select

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                          System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any exception from ResizeStuff is dropped here without reaching ErrHandler, so resizing the
    ''' form never shows an error message.
    ''' </summary>
    Private Sub frmDBbreakdown_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ResizeStuff()
        Catch ex As Exception

        End Try
    End Sub
End Class
