' Lays out the data grids and panels on a tabbed database breakdown form, selects whole rows on
' click, offers an HTML export on right-click, runs a permissions query, and updates shared window
' state when the form closes. ResizeStuff sizes the grids and both panels from TabControl1's size,
' so the tab control has to be sized before anything inside it. Each grid's MouseDown handler
' passes its grid and a caption suffix to dg_mouseDown, which asks for confirmation and then
' writes the grid to an HTML file. Each MouseUp handler passes the mouse point to FullRowSelect.
' Errors in the handlers go to ErrHandler with the error number, the description and the current
' method name.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Data.SqlTypes

Partial Public Class frmDBbreakdown

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sizes every control from the form size in two stages: TabControl1 from the form, then
    ''' everything else from TabControl1. The order inside is fixed because later controls read
    ''' sizes and positions set just above them.
    ''' </summary>
    Private Sub ResizeStuff()

        Try

            ' Processes pending window messages first, so the form's Width and Height are current
            ' before they are read.
            Application.DoEvents()

            ' While minimized, the form's size does not reflect the working area, so the layout is
            ' skipped until the window is restored.
            If Me.WindowState <> FormWindowState.Minimized Then
                ' Leaves a margin around the tab control. For example, an 800 x 600 form gives a
                ' tab control at (5,10) that is 780 x 555.
                With TabControl1
                    .Left = 5
                    .Top = 10
                    .Width = Me.Width - 20
                    .Height = Me.Height - 45
                End With

                ' Each grid fills its tab page less a margin. With the 780 x 555 tab control
                ' above, each grid is 760 x 510.
                With DataGrid1
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With

                With DataGrid2
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With

                With DataGrid3
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With

                With DataGrid4
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With

                With DataGrid5
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With

                With DataGrid6
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With

                With dgIdxStats
                    .Left = 5
                    .Top = 10
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - 45
                End With


                ' Only GroupBox1's position and width change; its height stays at the designer
                ' value, and chkBoxRpt's height below depends on it.
                With GroupBox1
                    .Top = 10
                    .Left = 5
                    .Width = TabControl1.Width - 20
                End With


                ' chkBoxRpt's Top is not set here, so it keeps its designer position. Its height
                ' is whatever remains of the tab height after GroupBox1's height and 50 pixels.
                With chkBoxRpt
                    .Left = GroupBox1.Left
                    .Width = TabControl1.Width - 20
                    .Height = TabControl1.Height - GroupBox1.Height - 50
                End With

                ' Width is set to 100 before Location is computed, because the location formula
                ' reads lblSelect.Width. This pins the label 20 pixels inside chkBoxRpt's right
                ' edge and 3 pixels above its bottom edge. For example, a chkBoxRpt with Left 5
                ' and Width 760 puts the label at X = 5 + 760 - 120 = 645.
                With lblSelect
                    .Width = 100
                    .Location = New Point(chkBoxRpt.Left + chkBoxRpt.Width - (lblSelect.Width + 20), _
                                        chkBoxRpt.Top + chkBoxRpt.Height - (lblSelect.Height + 3))
                    ' The tooltip is assigned again on every resize. SetToolTip replaces the
                    ' existing text, so repeated calls leave a single tooltip.
                    ToolTip1.SetToolTip(lblSelect, "Click here to Select or UnSelect Items")
                End With

                ' GroupBox3 has a fixed height of 72, which dgPermissions uses below for its Top
                ' and Height.
                With GroupBox3
                    .Top = 10
                    .Left = 5
                    .Width = TabControl1.Width - 20
                    .Height = 72
                End With

                ' Places the permissions grid 5 pixels below GroupBox3. With the values above its
                ' Top is 10 + 72 + 5 = 87, and its height is the tab height minus 72 minus 50.
                With dgPermissions
                    .Left = GroupBox3.Left
                    .Width = GroupBox3.Width
                    .Top = GroupBox3.Top + GroupBox3.Height + 5
                    .Height = TabControl1.Height - GroupBox3.Height - 50
                End With

                ' The radio buttons are laid out left to right, each starting at the right edge of
                ' the one before. They must be set in this order because each reads the Left value
                ' just assigned to its neighbour.
                With rbTables
                    .Left = GroupBox1.Left + 10
                End With

                With rbViews
                    .Left = rbTables.Left + rbTables.Width
                End With

                With rbProcs
                    .Left = rbViews.Left + rbViews.Width
                End With

                ' rbFunctions and rbAll each start 3 pixels before the previous button's right
                ' edge, so those pairs overlap slightly.
                With rbFunctions
                    .Left = rbProcs.Left + rbProcs.Width - 3
                End With

                With rbAll
                    .Left = rbFunctions.Left + rbFunctions.Width - 3
                End With

                ' The generate button follows the last radio button, so its position moves
                ' whenever any radio button width changes.
                With btnGenerateRpt
                    .Left = rbAll.Left + rbAll.Width
                End With
            End If

        Catch ex As Exception
            ' Reports through ErrHandler only when the VB Err object holds an error number,
            ' passing the name of the method that failed.
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description,
                           System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shared right-click action for every grid. The prompt text shown comes from strMessage, while
    ''' the message parameter only becomes the end of the export title. Choosing No leaves
    ''' everything unchanged.
    ''' </summary>
    Private Sub dg_mouseDown(ByVal dg As DataGrid, ByVal message As String)
        Try

            Dim response As DialogResult = MessageBox.Show(Me, strMessage, "Action", _
                                    MessageBoxButtons.YesNo)

            If response = DialogResult.Yes Then
                With dg
                    ' The file name is sQName plus ".htm". The title joins sSRX, " - ", dbname and
                    ' the caller's suffix, so for DataGrid5 it ends with "- Table Sizes".
                    SaveDataGridToHTML.SaveDataGridContentsToHTML(dg, _
                              sQName & ".htm", _
                              sSRX & " - " & dbname & message, "dataobject")
                End With
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only the right button triggers the export prompt; other buttons fall through to the grid's
    ''' normal handling. Each grid handler below differs only in the grid and the caption suffix it
    ''' passes.
    ''' </summary>
    Private Sub DataGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                dg_mouseDown(Me.DataGrid1, "- Data Object Counts")
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Right-click on the logins grid, with the caption suffix "- Logins Assigned to Database".
    ''' </summary>
    Private Sub DataGrid2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid2.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.DataGrid2, "- Logins Assigned to Database")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid3.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.DataGrid3, "- Table Constraints")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub DataGrid4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid4.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.DataGrid4, "- Primary and Foreign Keys")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid5_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid5.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.DataGrid5, "- Table Sizes")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid6_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid6.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.DataGrid6, "- All Database Objects")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The permissions grid uses the same export path, so it can be saved only after
    ''' btnRunRpt_Click has filled it.
    ''' </summary>
    Private Sub dgPermissions_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgPermissions.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.dgPermissions, "- Object Permissions")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub dgIdxStats_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgIdxStats.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                If e.Button = MouseButtons.Right Then
                    dg_mouseDown(Me.dgIdxStats, "- Table Index & Statistics Sizes")
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs the permission report for the login and object chosen in the two combo boxes. If either
    ''' box's text is empty, a warning is shown and nothing is queried.
    ''' </summary>
    Private Sub btnRunRpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunRpt.Click

        Try
            If Len(cboLogins.Text) = 0 OrElse Len(cboObjects.Text) = 0 Then
                MsgBox("Please select a Login and Object!", MsgBoxStyle.Exclamation, "Process Error")
                Exit Sub
            Else
                dgPermissions.TableStyles.Clear()
                ' PermissionByObjname builds the query from the object first and then the login.
                ' QueryString runs it against dbname with the table name "permissions", and the
                ' data member passed to SetDataBinding must match that table name.
                dgPermissions.SetDataBinding(QueryString("permissions", _
                                                         PermissionByObjname(cboObjects.Text, cboLogins.Text), _
                                                         dbname, 30), "permissions")
                ' The styles are cleared again after binding so that dgs is the only table style
                ' on the grid. dg_sizeChange then runs with the "permissions" table name and True.
                dgPermissions.TableStyles.Clear()
                dgPermissions.TableStyles.Add(dgs)
                dgPermissions.CaptionText = "Set Permissions"
                dg_sizeChange(dgPermissions, "permissions", True)
            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Turns a click on a cell into a whole-row selection. It hit-tests the point in the grid's own
    ''' coordinates, moves the current cell there, and then selects that row.
    ''' </summary>
    Private Sub FullRowSelect(ByVal dg As DataGrid, _
                ByVal x As Integer, ByVal y As Integer)
        Try
            Dim myHitTest As DataGrid.HitTestInfo

            Dim myPoint As New Point(x, y)

            Dim dgCell As DataGridCell

            myHitTest = dg.HitTest(myPoint)

            ' Clicks on headers, captions or empty space are not cells, so they change neither the
            ' current cell nor the selection.
            If myHitTest.Type = DataGrid.HitTestType.Cell Then
                dgCell = New DataGridCell(myHitTest.Row, myHitTest.Column)
                dg.CurrentCell = dgCell
                dg.Select(myHitTest.Row)
            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' MouseUp fires for any button and after MouseDown. On a right-click, the export prompt
    ''' therefore appears before the clicked row is selected. Each grid handler below follows the
    ''' same pattern.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.DataGrid1, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = DataGrid1.HitTest(mypoint)

        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid2_MouseUp(ByVal sender As Object, _
                 ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid2.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.DataGrid2, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = DataGrid2.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid3_MouseUp(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid3.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.DataGrid3, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = DataGrid3.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid4_MouseUp(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid4.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.DataGrid4, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = DataGrid4.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid5_MouseUp(ByVal sender As Object, _
                 ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid5.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.DataGrid5, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = DataGrid5.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub DataGrid6_MouseUp(ByVal sender As Object, _
                 ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid6.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.DataGrid6, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = DataGrid6.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub dgIdxStats_MouseUp(ByVal sender As Object,
                                 ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgIdxStats.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.dgIdxStats, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = dgIdxStats.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description,
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub dgPermissions_MouseUp(ByVal sender As Object, _
                 ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgPermissions.MouseUp

        Dim myHitTest As DataGrid.HitTestInfo

        Dim mypoint As Point

        Try
            FullRowSelect(Me.dgPermissions, e.X, e.Y)

            mypoint = New Point(e.X, e.Y)

            myHitTest = dgPermissions.HitTest(mypoint)
        Catch ex As Exception
            If Err.Number <> 0 Then
                ErrHandler(Err.Number, Err.Description, _
                  System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Tag must hold a value before the form closes, because Me.Tag.ToString fails on Nothing and
    ''' this handler has no Try block. ManageChildTag receives the form's tag together with 1.
    ''' </summary>
    Private Sub frmDBbreakdown_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        SetActiveNodeToRoot(True)
        ManageChildTag(Me.Tag.ToString, 1)

        ' Once mainForm reports no child windows, the tree is reset to its root again, the shared
        ' arrChildren list is emptied, and winX and winY each increase by 1.
        If CountChildWindows(mainForm) <= 0 Then
            SetActiveNodeToRoot(True)
            arrChildren.Clear()
            winX += 1
            winY += 1
        End If
    End Sub

End Class
