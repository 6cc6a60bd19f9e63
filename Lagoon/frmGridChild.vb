' Shows the result of one named SQL Server query in a grid window, either loaded once or, for
' "InputBuffer Snapshot", refreshed by a timer through a spidmon connection. The constructor
' stores the query name and text, builds the title, picks a caption suffix and creates the monitor
' only for the snapshot case. Load then either builds the snapshot layout (pause button,
' black-mode checkbox, table style, timer) or calls LoadStatic. In snapshot mode the name is
' renamed to "SPIDS", and Resize, styling and binding all depend on that value. Window cascade
' positions are kept in the shared winX/winY, which Load moves forward and Closing moves back.
Imports System.Windows.Forms
Imports System.Globalization
Imports System.ComponentModel
Imports System.Threading
Imports spidmonitor

Public Class frmGridChild
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The culture and number-format changes apply to the constructing thread, not just this form,
    ''' so every later formatting call on that thread uses two decimals and a "." separator.
    ''' </summary>
    Public Sub New(ByVal sqn As String, ByVal sqCode As String, ByVal servername As String, Optional ByVal nt As Boolean = False, Optional ByVal uid As String = "sa", Optional ByVal pwd As String = "")
        MyBase.New()
        Try

            ' Marks the creating thread as background, so it does not keep the process alive on
            ' its own.
            System.Threading.Thread.CurrentThread.IsBackground = True
            ' A CultureInfo built with the constructor is writable, which is what lets the
            ' NumberFormat fields below be changed.
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("", True)
            'Here is where the setting takes place.
            System.Threading.Thread.CurrentThread.Priority = ThreadPriority.Normal
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."


            ' An empty name is reported but construction continues, so sQName stays empty and the
            ' title becomes just "server\".
            If sqn Is Nothing OrElse sqn.Length = 0 Then
                Call ErrHandler(&H15979, "Null Value Passed", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            Else
                sQName = sqn.ToString
            End If

            If sqCode Is Nothing OrElse sqCode.Length = 0 Then
                Call ErrHandler(&H15979, "Null Value Passed", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            Else
                sQStr = sqCode.ToString
            End If

            InitializeComponent()
            'Add any initialization after the InitializeComponent() call

            Me.Visible = False

            'Set the form name to the server name so we can use this in title bars, etc.
            Me.Text = servername & "\" & sQName
            ' Tag keeps the original title (for example "SRV1\Scheduled Jobs"), which Closing
            ' passes to ManageChildTag to identify this window.
            Me.Tag = Me.Text


            ' Sets mQueryDef, which LoadStatic appends to the caption; the returned value is not
            ' used.
            Call SetQueryDef(sQName)

            ' The monitor is opened against "master" only for the snapshot query; static queries
            ' never touch mSpidMon.
            If String.Compare(sQName, "InputBuffer Snapshot", True) = 0 Then
                mSpidMon = New spidmon(servername, "master", nt, uid, pwd)
            End If

        Catch ex As Exception
            ' Every handler in this class follows the same pattern: a caught exception is passed
            ' to ErrHandler with its number, text and the current method name.
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The button and checkbox exist for every window but are only added to Controls in snapshot
    ''' mode.
    ''' </summary>
    Private btn As Button = New Button
    Private chkBlackMode As CheckBox = New CheckBox

    'Variables for the child windows
    Dim sQName As String = String.Empty
    Dim sQStr As String = String.Empty
    Dim IBdataSet As DataSet
    Dim mSpidMon As spidmon
    ''' <summary>
    ''' Created once and reused, so each timer refresh can queue DataBindToDataGrid through
    ''' BeginInvoke without allocating a delegate.
    ''' </summary>
    Dim CallDataBindToDataGrid As MethodInvoker = New MethodInvoker(AddressOf DataBindToDataGrid)
    Dim mQueryDef As String = String.Empty

    Private Function SetQueryDef(ByVal QueryName As String) As String
        ' Matches on the field sQName rather than the parameter; each text starts with "\" so the
        ' caption reads like "Cache Statistics\Displays statistical ...", and any unlisted name
        ' leaves the caption as the bare name.
        Select Case sQName
            Case "Analysis Report"
                mQueryDef = "\Checks configuration settings against Microsoft's suggested settings."
            Case "SQL Server Properties"
                mQueryDef = "\Results of the master.dbo.sp_configure system stored procedure"
            Case "SQL Server Version Info"
                mQueryDef = "\Results of the master.dbo.xp_msver of the extended stored procedure"
            Case "SQL Server Attribute Settings"
                mQueryDef = "\Results of the master.dbo.sp_server_info of the stored procedure"
            Case "Scheduled Jobs"
                mQueryDef = "\Jobs that are scheduled on this SQL Server"
            Case "Cache Statistics"
                mQueryDef = "\Displays statistical information about the objects currently in the buffer cache"
            Case "Objects Added in the Last N'Hours"
                mQueryDef = "\Displays any data objects added to this SQL Server in the last N' hours."
            Case "Database IO Statistics"
                mQueryDef = "\I\O information for each database. The 'Percent of Total I\O' represents the percent of I\O compared to all databases."
            Case "Objects in Cache"
                mQueryDef = "\Objects found in the buffer cache"
            Case Else
                mQueryDef = String.Empty
        End Select

    End Function

    Private Sub frmGridChild_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.DataGrid1.Text = "Loading..."

            ' Handlers are attached in every mode, but the controls are only reachable in snapshot
            ' mode.
            AddHandler btn.Click, AddressOf btn_Click
            AddHandler chkBlackMode.CheckedChanged, AddressOf chkBlackMode_CheckedChanged

            If String.Compare(sQName, "InputBuffer Snapshot", True) = 0 Then
                ' From here on the name is "SPIDS", which must equal the table style's MappingName
                ' and the dataset table used as DataMember for the three styled columns to apply.
                sQName = "SPIDS"
                Call DataGridStyle(sQName)
                With btn
                    .Text = "Pause"
                    .Width = 76
                    .Height = 24
                    .FlatStyle = Windows.Forms.FlatStyle.Standard
                    ' Places the button 59 pixels above the form's bottom edge; with a 400-pixel
                    ' form it sits at y 341, and the checkbox goes to x 4+76+6 = 86, y 342.
                    .Location = New Point(4, Me.Height - 59)
                    .Visible = True
                    .Font = fb
                End With
                Me.Controls.Add(btn)
                With chkBlackMode
                    .Text = "Enable Black Mode"
                    .FlatStyle = Windows.Forms.FlatStyle.System
                    .BackColor = Me.BackColor
                    .ForeColor = Color.Black
                    .Font = fb
                    .Width = 200
                    .Location = New Point(btn.Left + btn.Width + 6, btn.Top + 1)
                End With
                Me.Controls.Add(chkBlackMode)
                Call ResizeMe(1)
                Me.Visible = True
                ' The dataset must exist before the timer starts, because RunIB calls Clear on it.
                ' The grid shows it, still empty, until the first refresh: Mono's DataGrid throws
                ' when the focus leaves it with no data source.
                IBdataSet = New DataSet
                IBdataSet.Locale = New CultureInfo("", True)
                DataGrid1.DataSource = IBdataSet
                DataGrid1.CaptionText = "Incoming SQL Statements"
                ' The first tick, not Load, fetches the first rows.
                Timer1.Enabled = True
            Else
                LoadStatic()
            End If

            'Set the next windows up and down a tad.
            If winX > 0 Then
                ' Positions at 0 never advance; after Closing resets them to 1 the next window
                ' opens at (6, 6), then (11, 11).
                winX = winX + 5
            End If

            If winY > 0 Then
                winY = winY + 5
            End If

            Me.Location = New Point(winX, winY)
            Me.Visible = True
        Catch ex As Exception
            If Err.Number <> 0 Then
                ' When the shared ErrCode is 170 the exception is swallowed without reporting.
                If ErrCode = 170 Then
                    Exit Sub
                Else
                    Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
                End If
            End If
        End Try
    End Sub

    Private Sub chkBlackMode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Clearing first is required because the grid's style collection rejects a second
            ' style with the same mapping name; DataGridStyle then rebuilds it with the new
            ' colours.
            DataGrid1.TableStyles.Clear()
            Call DataGridStyle("SPIDS")
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try

    End Sub

    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Application.DoEvents()
        Try
            ' Pausing only disables the timer, so the grid keeps the last fetched rows until
            ' Resume lets the next tick refresh them.
            If Timer1.Enabled = True Then
                Timer1.Enabled = False
                btn.Text = "Resume"
                btn.Font = fb

                btn.BackColor = Color.LightSalmon
                btn.ForeColor = Color.Black
                DataGrid1.CaptionText = "Incoming SQL Statements (Paused!)"

            ElseIf Timer1.Enabled = False Then
                Timer1.Enabled = True
                Timer1.Start()
                btn.Text = "Pause"
                btn.Font = fb

                btn.BackColor = SystemColors.ControlLight
                btn.ForeColor = Color.Black
                DataGrid1.CaptionText = "Incoming SQL Statements (Running!)"
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ' Should be called when the form is resized.
    Private Sub ResizeMe(ByVal posFlag As Integer)
        Dim pt As Point
        Try
            ' Skipped while minimized, so the grid keeps its last layout instead of being sized
            ' from the minimized bounds.
            If Me.WindowState <> FormWindowState.Minimized Then
                Application.DoEvents()
                ' Flag 0 is the static layout, and flag 1 leaves room for the button row below the
                ' grid; any other value changes nothing.
                If posFlag = 0 Then
                    With Me.DataGrid1
                        .Left = 5
                        .Top = 10
                        .Width = Me.Width - 20
                        ' With a 400-pixel form the grid is 352 high here, against 400-24-50 = 326
                        ' in snapshot mode.
                        .Height = Me.Height - 48

                    End With
                End If
                Application.DoEvents()
                If posFlag = 1 Then
                    With DataGrid1
                        .Left = 5
                        .Top = 10
                        .Width = Me.Width - 20
                        .Height = Me.Height - btn.Height - 50
                    End With
                    pt = New Point(4, Me.Height - 59)
                    btn.Location = pt

                    pt = New Point(btn.Left + btn.Width + 6, btn.Top + 1)
                    chkBlackMode.Location = pt

                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub frmGridChild_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Depends on Load having renamed the snapshot query to "SPIDS"; every other query gets the
        ' plain layout.
        If String.Compare(sQName, "SPIDS", True) = 0 Then
            Call ResizeMe(1)
        Else
            Call ResizeMe(0)
        End If
        Me.Invalidate()
    End Sub

    Private Sub DataGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseDown
        Dim sModalmsg As String
        Dim answer As DialogResult

        Try
            sModalmsg = "Save Contents to HTML?"
            ' Only a right click prompts; the file is named after the query (for example
            ' "SPIDS.htm") and titled with sSRX and the query name.
            If e.Button = MouseButtons.Right Then

                answer = MessageBox.Show(Me, sModalmsg, "Action", MessageBoxButtons.YesNo)

                If answer = DialogResult.Yes Then
                    Call SaveDataGridToHTML.SaveDataGridContentsToHTML(DataGrid1, sQName & ".htm", sSRX & " - " & sQName, "t")

                End If


            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub DataGrid1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SizeChanged
        Try
            If Len(sQName) > 0 Then
                ' The empty branch means the column sizing runs only once a data source is bound
                ' and the name is known.
                If DataGrid1.DataSource Is Nothing Then
                Else
                    Call dg_sizeChange(DataGrid1, sQName, True)
                End If
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        Dim pt As System.Drawing.Point
        Dim ht As System.Windows.Forms.DataGrid.HitTestInfo
        Dim myCell As DataGridCell

        Try

            pt = New Point(e.X, e.Y)
            ht = DataGrid1.HitTest(pt)
            ' Clicking any cell selects that cell and highlights its whole row; clicks on headers
            ' or blank space are ignored.
            If ht.Type = DataGrid.HitTestType.Cell Then

                myCell = New DataGridCell(ht.Row, ht.Column)
                DataGrid1.CurrentCell = myCell
                DataGrid1.Select(ht.Row)

            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Runs from the message queue through BeginInvoke after RunIB has replaced IBdataSet, pointing
    ''' the grid at the new dataset and its "SPIDS" table before resizing columns.
    ''' </summary>
    Private Sub DataBindToDataGrid()
        Try
            DataGrid1.DataSource = IBdataSet
            DataGrid1.DataMember = sQName
            Call dg_sizeChange(DataGrid1, sQName, False)
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub
    Private Sub RunIB()
        Try

            ' Resetting to "0" before the call means any other code afterwards was produced by
            ' this GetDataSet call.
            mSpidMon.ErrorCode = "0"
            ' Empties the dataset the grid still shows before the field is replaced by the new
            ' result.
            IBdataSet.Clear()
            IBdataSet = mSpidMon.GetDataSet(sQStr)

            If mSpidMon.ErrorCode.Length > 0 OrElse mSpidMon.ErrorCode IsNot Nothing Then
                If mSpidMon.ErrorCode <> "0" Then
                    ' The timer is stopped before the modal message box, so no further ticks call
                    ' RunIB while the box is open; the form then closes and drops the monitor.
                    Timer1.Enabled = False
                    MsgBox(mSpidMon.ErrorCode.ToString, MsgBoxStyle.Critical, "spidmonitor.dll")
                    Call ErrHandler(469, mSpidMon.ErrorCode.ToString, "RunIB:spidmonitor.dll")
                    Me.Close()
                    mSpidMon = Nothing
                    Exit Sub
                End If
            End If
            ' Rebinding is queued only when the grid's source is not the object GetDataSet just
            ' returned.
            If Object.Equals(CType(DataGrid1.DataSource, DataSet), IBdataSet) Then
            Else
                Me.BeginInvoke(CallDataBindToDataGrid)
            End If



        Catch ex As Exception
            If Err.Number <> 0 Then
                Timer1.Enabled = False
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub DataGridStyle(ByVal sName As String)
        Try
            ' Three fixed columns are mapped by name, so the returned table must have columns
            ' named exactly "SPID", "# of Locks" and "InputBuffer" for them to show.
            Dim dgts As New DataGridTableStyle

            dgts.MappingName = sName
            Dim colStyle As DataGridTextBoxColumn

            colStyle = New DataGridTextBoxColumn
            colStyle.MappingName = "SPID"
            colStyle.HeaderText = "SPID"
            colStyle.Width = 100
            dgts.GridColumnStyles.Add(colStyle)

            colStyle = New DataGridTextBoxColumn
            colStyle.MappingName = "# of Locks"
            colStyle.HeaderText = "# of Locks"
            colStyle.Width = 125
            dgts.GridColumnStyles.Add(colStyle)

            colStyle = New DataGridTextBoxColumn
            colStyle.MappingName = "InputBuffer"
            colStyle.HeaderText = "InputBuffer"
            colStyle.Width = 400
            dgts.GridColumnStyles.Add(colStyle)

            If Me.chkBlackMode.CheckState = CheckState.Checked Then

                dgts.HeaderBackColor = Color.Black
                dgts.AlternatingBackColor = Color.Black
                dgts.HeaderFont = fb
                dgts.HeaderForeColor = Color.SkyBlue
                dgts.GridLineColor = Color.Black
                dgts.ForeColor = Color.LimeGreen
                dgts.BackColor = Color.Black
                Me.DataGrid1.BackgroundColor = Color.Black

                dgts.RowHeadersVisible = False

            Else
                ' The light scheme leaves the style's text, background and header text colours at
                ' their defaults, and those defaults are what get copied to the grid below.
                dgts.HeaderBackColor = System.Drawing.Color.Gainsboro
                dgts.AlternatingBackColor = Color.WhiteSmoke
                dgts.HeaderFont = fb
                dgts.GridLineColor = Color.LightSteelBlue
                Me.DataGrid1.BackgroundColor = Color.White
                dgts.RowHeadersVisible = False

            End If
            ' Mono's DataGrid draws the rows with the grid's own colours, so the grid takes the
            ' style's colours as well.
            Me.DataGrid1.HeaderBackColor = dgts.HeaderBackColor
            Me.DataGrid1.AlternatingBackColor = dgts.AlternatingBackColor
            Me.DataGrid1.HeaderForeColor = dgts.HeaderForeColor
            Me.DataGrid1.GridLineColor = dgts.GridLineColor
            Me.DataGrid1.ForeColor = dgts.ForeColor
            Me.DataGrid1.BackColor = dgts.BackColor

            DataGrid1.TableStyles.Add(dgts)



        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each tick fetches fresh rows, queues the rebinding when needed and resizes columns of
    ''' whatever is currently bound, which may still be the previous dataset until the queued bind
    ''' runs.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try

            DataGrid1.CaptionText = "Incoming SQL Statements (Running!)"
            ' Lets the caption repaint before the query call, which may take a while.
            Application.DoEvents()
            Call RunIB()
            If DataGrid1.DataSource Is Nothing Then
            Else
                Call dg_sizeChange(DataGrid1, sQName, True)
            End If

        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub LoadStatic()
        Try

            btn.Visible = False
            ' Static windows never refresh; the query runs once here with its results bound under
            ' the table named after the query.
            Timer1.Enabled = False
            Application.DoEvents()
            DataGrid1.SetDataBinding(Common.QueryString(sQName, sQStr, "x", 30), sQName)
            ' When the shared ErrCode is 170 the form is closed, though the remaining steps still
            ' run on this call.
            If ErrCode = 170 Then
                Me.Close()
            End If
            DataGrid1.DataMember = sQName
            DataGrid1.TableStyles.Clear()
            ' The shared dgs style replaces any existing style and has its row headers turned off
            ' after being added.
            DataGrid1.TableStyles.Add(dgs)

            dgs.RowHeadersVisible = False
            ' Caption is the query name followed by the description, for example "Objects in
            ' Cache\Objects found in the buffer cache".
            DataGrid1.CaptionText = sQName & mQueryDef

            Call dg_sizeChange(DataGrid1, sQName, True)
            Call ResizeMe(0)

        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub frmGridChild_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            Call ManageChildTag(Me.Tag.ToString, 1)
            ' When no child windows remain, the cascade restarts at (1, 1) and the shared child
            ' list is emptied.
            If CountChildWindows(mainForm) <= 0 Then

                Call SetActiveNodeToRoot(True)
                arrChildren.Clear()
                winX = 1
                winY = 1

            Else

                ' Otherwise the next position steps back 5 pixels, but only from values above 4,
                ' so 7 becomes 2 while 3 stays 3 and never goes negative.
                If winX > 4 Then
                    winX = winX - 5
                End If

                If winY > 4 Then
                    winY = winY - 5
                End If

            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

End Class
