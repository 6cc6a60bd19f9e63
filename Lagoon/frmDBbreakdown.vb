' A Windows form that shows database breakdown reports in a tab control of data grids, chosen with
' radio buttons, combo boxes and report buttons. The constructor sets the calling thread's culture
' and priority, warns about each null argument without stopping, builds the designer controls, and
' reorders the tab pages. It then keeps the server and database names in fields for later use.
' Dispose releases the designer component container before the base form cleans up.
Imports System
Imports system.Text
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Win32
Partial Public Class frmDBbreakdown
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents chkBoxRpt As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnGenerateRpt As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbProcs As System.Windows.Forms.RadioButton
    Friend WithEvents DataGrid6 As System.Windows.Forms.DataGrid
    Friend WithEvents DataGrid5 As System.Windows.Forms.DataGrid
    Friend WithEvents Tab_Con As System.Windows.Forms.TabPage
    Friend WithEvents Tab_idxstats As System.Windows.Forms.TabPage
    Friend WithEvents tab_DataObjectCount As System.Windows.Forms.TabPage
    Friend WithEvents rbViews As System.Windows.Forms.RadioButton
    Friend WithEvents DataGrid4 As System.Windows.Forms.DataGrid
    Friend WithEvents DataGrid3 As System.Windows.Forms.DataGrid
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cboObjects As System.Windows.Forms.ComboBox
    Friend WithEvents rbTables As System.Windows.Forms.RadioButton
    Friend WithEvents cboLogins As System.Windows.Forms.ComboBox
    Friend WithEvents rbFunctions As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dgIdxStats As System.Windows.Forms.DataGrid
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents DataGrid2 As System.Windows.Forms.DataGrid
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents dgPermissions As System.Windows.Forms.DataGrid
    Friend WithEvents btnRunRpt As System.Windows.Forms.Button
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Declarations"
    ''' <summary>
    ''' These stay empty unless the constructor finishes its Try block.
    ''' </summary>
    Private mObject As String = String.Empty
    Private sQName As String = String.Empty
    Private dbname As String = String.Empty
    Private blnBigReport As Boolean
    Private blnCheckFlag As Boolean = True
    Private cColorPal As System.Drawing.SystemColors
    ''' <summary>
    ''' One builder per form instance, shared by every method that uses it.
    ''' </summary>
    Private sBuilder As New System.Text.StringBuilder
    Private dr As DataRow
    Private Const strMessage As String = "Save Contents to HTML?"
#End Region

    Public Sub New(ByVal sqn As String, ByVal sqCode As String, ByVal db As String)
        MyBase.New()

        Try
            ' These settings change the calling thread, not the form, so they remain after the
            ' form closes.
            System.Threading.Thread.CurrentThread.IsBackground = True
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US", True)
            System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Lowest
            ' With two decimal digits, formatting 1234.5 with "N" gives "1,234.50".
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
            System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
            ' The "/" in the short date pattern is replaced by this separator, so March 5 prints
            ' as 03\05 followed by the year.
            System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"
            ' The UI culture is set to the same object, so resource lookups follow the same
            ' settings.
            System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture
            ' In VB, String = Nothing is also true for "", so an empty server name warns too,
            ' unlike the Is Nothing checks below.
            If sqn = Nothing Then
                MsgBox("Input Param is Null " + System.Reflection.MethodBase.GetCurrentMethod().Name.ToString(), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Null Value")
            End If
            If sqCode Is Nothing Then
                MsgBox("Input Param is Null " + System.Reflection.MethodBase.GetCurrentMethod().Name.ToString(), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Null Value")
            End If
            If db Is Nothing Then
                MsgBox("Input Param is Null " + System.Reflection.MethodBase.GetCurrentMethod().Name.ToString(), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Null Value")
            End If
            InitializeComponent()
            'This call is required by the Windows Form Designer.
            Me.TabControl1.Controls.SetChildIndex(Me.tab_DataObjectCount, 0)
            ' Each SetChildIndex call shifts the other pages, so these calls run in ascending
            ' index order to get the final tab order.
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_AllObjects, 1)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_Bio, 2)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_tblSizes, 3)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_idxstats, 4)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_Con, 5)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_PK, 6)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_Perm, 7)
            Me.TabControl1.Controls.SetChildIndex(Me.Tab_Logins, 8)

            'Add any initialization after the InitializeComponent() call.
            sQName = sqn
            ' sqCode is only null-checked here and is not stored.
            dbname = db
        Catch ex As Exception
            ' The VB runtime fills Err from the caught exception, so the handler gets its number
            ' and description along with this method's name.
            If Err.Number <> 0 Then
                Common.ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString())

            End If
        End Try
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A true value means Dispose was called directly, so the managed components, such as the
        ' ImageList and ToolTip, are released.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
                GC.SuppressFinalize(Me)
            End If
        End If
        ' This call runs in every case so the base form can release its controls and window
        ' handle.
        MyBase.Dispose(disposing)
    End Sub

End Class
