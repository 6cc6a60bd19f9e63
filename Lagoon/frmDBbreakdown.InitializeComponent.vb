Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Resources

Partial Public Class frmDBbreakdown
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDBbreakdown))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tab_DataObjectCount = New System.Windows.Forms.TabPage
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.Tab_AllObjects = New System.Windows.Forms.TabPage
        Me.DataGrid6 = New System.Windows.Forms.DataGrid
        Me.Tab_tblSizes = New System.Windows.Forms.TabPage
        Me.DataGrid5 = New System.Windows.Forms.DataGrid
        Me.Tab_Con = New System.Windows.Forms.TabPage
        Me.DataGrid3 = New System.Windows.Forms.DataGrid
        Me.Tab_idxstats = New System.Windows.Forms.TabPage
        Me.dgIdxStats = New System.Windows.Forms.DataGrid
        Me.Tab_Perm = New System.Windows.Forms.TabPage
        Me.dgPermissions = New System.Windows.Forms.DataGrid
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.cboObjects = New System.Windows.Forms.ComboBox
        Me.cboLogins = New System.Windows.Forms.ComboBox
        Me.btnRunRpt = New System.Windows.Forms.Button
        Me.Tab_PK = New System.Windows.Forms.TabPage
        Me.DataGrid4 = New System.Windows.Forms.DataGrid
        Me.Tab_Logins = New System.Windows.Forms.TabPage
        Me.DataGrid2 = New System.Windows.Forms.DataGrid
        Me.Tab_Bio = New System.Windows.Forms.TabPage
        Me.lblSelect = New System.Windows.Forms.Label
        Me.chkBoxRpt = New System.Windows.Forms.CheckedListBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbAll = New System.Windows.Forms.RadioButton
        Me.rbFunctions = New System.Windows.Forms.RadioButton
        Me.btnGenerateRpt = New System.Windows.Forms.Button
        Me.rbProcs = New System.Windows.Forms.RadioButton
        Me.rbViews = New System.Windows.Forms.RadioButton
        Me.rbTables = New System.Windows.Forms.RadioButton
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.TabControl1.SuspendLayout()
        Me.tab_DataObjectCount.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_AllObjects.SuspendLayout()
        CType(Me.DataGrid6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_tblSizes.SuspendLayout()
        CType(Me.DataGrid5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Con.SuspendLayout()
        CType(Me.DataGrid3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_idxstats.SuspendLayout()
        CType(Me.dgIdxStats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Perm.SuspendLayout()
        CType(Me.dgPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.Tab_PK.SuspendLayout()
        CType(Me.DataGrid4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Logins.SuspendLayout()
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Bio.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tab_DataObjectCount)
        Me.TabControl1.Controls.Add(Me.Tab_AllObjects)
        Me.TabControl1.Controls.Add(Me.Tab_tblSizes)
        Me.TabControl1.Controls.Add(Me.Tab_Con)
        Me.TabControl1.Controls.Add(Me.Tab_idxstats)
        Me.TabControl1.Controls.Add(Me.Tab_Perm)
        Me.TabControl1.Controls.Add(Me.Tab_PK)
        Me.TabControl1.Controls.Add(Me.Tab_Logins)
        Me.TabControl1.Controls.Add(Me.Tab_Bio)
        Me.TabControl1.ImageList = Me.ImageList1
        Me.TabControl1.Location = New System.Drawing.Point(10, 10)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(560, 328)
        Me.TabControl1.TabIndex = 0
        Me.TabControl1.Tag = ""
        '
        'tab_DataObjectCount
        '
        Me.tab_DataObjectCount.BackColor = System.Drawing.SystemColors.Control
        Me.tab_DataObjectCount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tab_DataObjectCount.Controls.Add(Me.DataGrid1)
        Me.tab_DataObjectCount.ImageIndex = 6
        Me.tab_DataObjectCount.Location = New System.Drawing.Point(4, 23)
        Me.tab_DataObjectCount.Name = "tab_DataObjectCount"
        Me.tab_DataObjectCount.Size = New System.Drawing.Size(552, 301)
        Me.tab_DataObjectCount.TabIndex = 0
        Me.tab_DataObjectCount.Tag = "counts"
        Me.tab_DataObjectCount.Text = "Data Object Counts"
        '
        'DataGrid1
        '
        Me.DataGrid1.AccessibleName = "DataGrid"
        Me.DataGrid1.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.DataGrid1.AlternatingBackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid1.BackgroundColor = System.Drawing.Color.White
        Me.DataGrid1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGrid1.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.CaptionForeColor = System.Drawing.Color.Black
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.FlatMode = True
        Me.DataGrid1.HeaderBackColor = System.Drawing.Color.Gainsboro
        Me.DataGrid1.HeaderFont = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(8, 8)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.PreferredColumnWidth = 125
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.Size = New System.Drawing.Size(534, 281)
        Me.DataGrid1.TabIndex = 0
        '
        'Tab_AllObjects
        '
        Me.Tab_AllObjects.BackColor = System.Drawing.SystemColors.Control
        Me.Tab_AllObjects.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_AllObjects.Controls.Add(Me.DataGrid6)
        Me.Tab_AllObjects.ImageIndex = 6
        Me.Tab_AllObjects.Location = New System.Drawing.Point(4, 23)
        Me.Tab_AllObjects.Name = "Tab_AllObjects"
        Me.Tab_AllObjects.Size = New System.Drawing.Size(552, 301)
        Me.Tab_AllObjects.TabIndex = 5
        Me.Tab_AllObjects.Tag = "all"
        Me.Tab_AllObjects.Text = "All Data Objects"
        '
        'DataGrid6
        '
        Me.DataGrid6.AccessibleName = "DataGrid"
        Me.DataGrid6.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.DataGrid6.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.DataGrid6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid6.BackgroundColor = System.Drawing.Color.White
        Me.DataGrid6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGrid6.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid6.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid6.CaptionForeColor = System.Drawing.Color.Black
        Me.DataGrid6.DataMember = ""
        ' Each tab's grid shows an empty DataSet until the tab binds its own: Mono's DataGrid
        ' throws when the focus leaves it with no data source.
        Me.DataGrid6.DataSource = New DataSet
        Me.DataGrid6.FlatMode = True
        Me.DataGrid6.HeaderBackColor = System.Drawing.SystemColors.ControlDark
        Me.DataGrid6.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid6.HeaderForeColor = System.Drawing.Color.White
        Me.DataGrid6.Location = New System.Drawing.Point(8, 8)
        Me.DataGrid6.Name = "DataGrid6"
        Me.DataGrid6.ReadOnly = True
        Me.DataGrid6.Size = New System.Drawing.Size(534, 285)
        Me.DataGrid6.TabIndex = 0
        '
        'Tab_tblSizes
        '
        Me.Tab_tblSizes.BackColor = System.Drawing.SystemColors.Control
        Me.Tab_tblSizes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_tblSizes.Controls.Add(Me.DataGrid5)
        Me.Tab_tblSizes.ImageIndex = 0
        Me.Tab_tblSizes.Location = New System.Drawing.Point(4, 23)
        Me.Tab_tblSizes.Name = "Tab_tblSizes"
        Me.Tab_tblSizes.Size = New System.Drawing.Size(552, 301)
        Me.Tab_tblSizes.TabIndex = 4
        Me.Tab_tblSizes.Tag = "sizes"
        Me.Tab_tblSizes.Text = "Table Sizes"
        '
        'DataGrid5
        '
        Me.DataGrid5.AccessibleName = "DataGrid"
        Me.DataGrid5.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.DataGrid5.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.DataGrid5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid5.BackgroundColor = System.Drawing.Color.White
        Me.DataGrid5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGrid5.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid5.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid5.CaptionForeColor = System.Drawing.Color.Black
        Me.DataGrid5.DataMember = ""
        Me.DataGrid5.DataSource = New DataSet
        Me.DataGrid5.FlatMode = True
        Me.DataGrid5.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid5.Location = New System.Drawing.Point(8, 8)
        Me.DataGrid5.Name = "DataGrid5"
        Me.DataGrid5.ReadOnly = True
        Me.DataGrid5.Size = New System.Drawing.Size(534, 285)
        Me.DataGrid5.TabIndex = 0
        '
        'Tab_Con
        '
        Me.Tab_Con.BackColor = System.Drawing.SystemColors.Control
        Me.Tab_Con.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_Con.Controls.Add(Me.DataGrid3)
        Me.Tab_Con.ImageIndex = 0
        Me.Tab_Con.Location = New System.Drawing.Point(4, 23)
        Me.Tab_Con.Name = "Tab_Con"
        Me.Tab_Con.Size = New System.Drawing.Size(552, 301)
        Me.Tab_Con.TabIndex = 2
        Me.Tab_Con.Tag = "con"
        Me.Tab_Con.Text = "Constraints"
        '
        'DataGrid3
        '
        Me.DataGrid3.AccessibleName = "DataGrid"
        Me.DataGrid3.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.DataGrid3.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.DataGrid3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid3.BackgroundColor = System.Drawing.Color.White
        Me.DataGrid3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGrid3.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid3.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid3.CaptionForeColor = System.Drawing.Color.Black
        Me.DataGrid3.DataMember = ""
        Me.DataGrid3.DataSource = New DataSet
        Me.DataGrid3.FlatMode = True
        Me.DataGrid3.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid3.Location = New System.Drawing.Point(8, 8)
        Me.DataGrid3.Name = "DataGrid3"
        Me.DataGrid3.ReadOnly = True
        Me.DataGrid3.Size = New System.Drawing.Size(534, 285)
        Me.DataGrid3.TabIndex = 0
        '
        'Tab_idxstats
        '
        Me.Tab_idxstats.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_idxstats.Controls.Add(Me.dgIdxStats)
        Me.Tab_idxstats.ImageIndex = 0
        Me.Tab_idxstats.Location = New System.Drawing.Point(4, 23)
        Me.Tab_idxstats.Name = "Tab_idxstats"
        Me.Tab_idxstats.Size = New System.Drawing.Size(552, 301)
        Me.Tab_idxstats.TabIndex = 9
        Me.Tab_idxstats.Tag = "idxstats"
        Me.Tab_idxstats.Text = "Index & Statistics"
        '
        'dgIdxStats
        '
        Me.dgIdxStats.AccessibleName = "DataGrid"
        Me.dgIdxStats.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.dgIdxStats.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgIdxStats.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgIdxStats.BackgroundColor = System.Drawing.Color.White
        Me.dgIdxStats.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dgIdxStats.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.dgIdxStats.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgIdxStats.CaptionForeColor = System.Drawing.Color.Black
        Me.dgIdxStats.DataMember = ""
        Me.dgIdxStats.DataSource = New DataSet
        Me.dgIdxStats.FlatMode = True
        Me.dgIdxStats.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgIdxStats.Location = New System.Drawing.Point(8, 7)
        Me.dgIdxStats.Name = "dgIdxStats"
        Me.dgIdxStats.ReadOnly = True
        Me.dgIdxStats.Size = New System.Drawing.Size(534, 285)
        Me.dgIdxStats.TabIndex = 1
        '
        'Tab_Perm
        '
        Me.Tab_Perm.BackColor = System.Drawing.SystemColors.Control
        Me.Tab_Perm.Controls.Add(Me.dgPermissions)
        Me.Tab_Perm.Controls.Add(Me.Label2)
        Me.Tab_Perm.Controls.Add(Me.Label1)
        Me.Tab_Perm.Controls.Add(Me.GroupBox3)
        Me.Tab_Perm.ImageIndex = 2
        Me.Tab_Perm.Location = New System.Drawing.Point(4, 23)
        Me.Tab_Perm.Name = "Tab_Perm"
        Me.Tab_Perm.Size = New System.Drawing.Size(552, 301)
        Me.Tab_Perm.TabIndex = 8
        Me.Tab_Perm.Tag = "perm"
        Me.Tab_Perm.Text = "Permissions"
        Me.ToolTip1.SetToolTip(Me.Tab_Perm, "List all permissions for all logins")
        Me.Tab_Perm.ToolTipText = "List all permissions for all logins"
        '
        'dgPermissions
        '
        Me.dgPermissions.AccessibleName = "DataGrid"
        Me.dgPermissions.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.dgPermissions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPermissions.BackgroundColor = System.Drawing.Color.White
        Me.dgPermissions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dgPermissions.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.dgPermissions.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgPermissions.CaptionForeColor = System.Drawing.Color.Black
        Me.dgPermissions.DataMember = ""
        Me.dgPermissions.DataSource = New DataSet
        Me.dgPermissions.FlatMode = True
        Me.dgPermissions.HeaderBackColor = System.Drawing.Color.Gainsboro
        Me.dgPermissions.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPermissions.Location = New System.Drawing.Point(8, 84)
        Me.dgPermissions.Name = "dgPermissions"
        Me.dgPermissions.ReadOnly = True
        Me.dgPermissions.Size = New System.Drawing.Size(532, 207)
        Me.dgPermissions.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Location = New System.Drawing.Point(114, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Objects"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Location = New System.Drawing.Point(14, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Login"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.cboObjects)
        Me.GroupBox3.Controls.Add(Me.cboLogins)
        Me.GroupBox3.Controls.Add(Me.btnRunRpt)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(528, 71)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        '
        'cboObjects
        '
        Me.cboObjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboObjects.Items.AddRange(New Object() {"Inline Table Functions", "Scalar Functions", "Stored Procedures", "System Tables", "Table Functions", "User Tables", "Views"})
        Me.cboObjects.Location = New System.Drawing.Point(112, 33)
        Me.cboObjects.Name = "cboObjects"
        Me.cboObjects.Size = New System.Drawing.Size(144, 21)
        Me.cboObjects.TabIndex = 1
        '
        'cboLogins
        '
        Me.cboLogins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLogins.Location = New System.Drawing.Point(12, 33)
        Me.cboLogins.Name = "cboLogins"
        Me.cboLogins.Size = New System.Drawing.Size(92, 21)
        Me.cboLogins.Sorted = True
        Me.cboLogins.TabIndex = 0
        '
        'btnRunRpt
        '
        Me.btnRunRpt.BackColor = System.Drawing.SystemColors.Control
        Me.btnRunRpt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRunRpt.Location = New System.Drawing.Point(268, 31)
        Me.btnRunRpt.Name = "btnRunRpt"
        Me.btnRunRpt.Size = New System.Drawing.Size(76, 24)
        Me.btnRunRpt.TabIndex = 2
        Me.btnRunRpt.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.btnRunRpt, "Generate Report")
        '
        'Tab_PK
        '
        Me.Tab_PK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_PK.Controls.Add(Me.DataGrid4)
        Me.Tab_PK.ImageIndex = 7
        Me.Tab_PK.Location = New System.Drawing.Point(4, 23)
        Me.Tab_PK.Name = "Tab_PK"
        Me.Tab_PK.Size = New System.Drawing.Size(552, 301)
        Me.Tab_PK.TabIndex = 3
        Me.Tab_PK.Tag = "pk"
        Me.Tab_PK.Text = "Relationships"
        '
        'DataGrid4
        '
        Me.DataGrid4.AccessibleName = "DataGrid"
        Me.DataGrid4.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.DataGrid4.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.DataGrid4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid4.BackgroundColor = System.Drawing.Color.White
        Me.DataGrid4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGrid4.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid4.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid4.CaptionForeColor = System.Drawing.Color.Black
        Me.DataGrid4.DataMember = ""
        Me.DataGrid4.DataSource = New DataSet
        Me.DataGrid4.FlatMode = True
        Me.DataGrid4.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid4.Location = New System.Drawing.Point(8, 8)
        Me.DataGrid4.Name = "DataGrid4"
        Me.DataGrid4.ReadOnly = True
        Me.DataGrid4.Size = New System.Drawing.Size(534, 279)
        Me.DataGrid4.TabIndex = 0
        '
        'Tab_Logins
        '
        Me.Tab_Logins.BackColor = System.Drawing.SystemColors.Control
        Me.Tab_Logins.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_Logins.Controls.Add(Me.DataGrid2)
        Me.Tab_Logins.ImageIndex = 4
        Me.Tab_Logins.Location = New System.Drawing.Point(4, 23)
        Me.Tab_Logins.Name = "Tab_Logins"
        Me.Tab_Logins.Size = New System.Drawing.Size(552, 301)
        Me.Tab_Logins.TabIndex = 1
        Me.Tab_Logins.Tag = "logins"
        Me.Tab_Logins.Text = "Logins"
        '
        'DataGrid2
        '
        Me.DataGrid2.AccessibleName = "DataGrid"
        Me.DataGrid2.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.DataGrid2.AlternatingBackColor = System.Drawing.Color.White
        Me.DataGrid2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid2.BackgroundColor = System.Drawing.Color.White
        Me.DataGrid2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGrid2.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid2.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid2.CaptionForeColor = System.Drawing.Color.Black
        Me.DataGrid2.DataMember = ""
        Me.DataGrid2.DataSource = New DataSet
        Me.DataGrid2.FlatMode = True
        Me.DataGrid2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid2.Location = New System.Drawing.Point(8, 8)
        Me.DataGrid2.Name = "DataGrid2"
        Me.DataGrid2.ReadOnly = True
        Me.DataGrid2.Size = New System.Drawing.Size(534, 285)
        Me.DataGrid2.TabIndex = 0
        '
        'Tab_Bio
        '
        Me.Tab_Bio.BackColor = System.Drawing.SystemColors.Control
        Me.Tab_Bio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tab_Bio.Controls.Add(Me.lblSelect)
        Me.Tab_Bio.Controls.Add(Me.chkBoxRpt)
        Me.Tab_Bio.Controls.Add(Me.GroupBox1)
        Me.Tab_Bio.ImageIndex = 1
        Me.Tab_Bio.Location = New System.Drawing.Point(4, 23)
        Me.Tab_Bio.Name = "Tab_Bio"
        Me.Tab_Bio.Size = New System.Drawing.Size(552, 301)
        Me.Tab_Bio.TabIndex = 7
        Me.Tab_Bio.Tag = "allbio"
        Me.Tab_Bio.Text = "Biographies"
        '
        'lblSelect
        '
        Me.lblSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelect.BackColor = System.Drawing.Color.White
        Me.lblSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblSelect.Image = CType(resources.GetObject("lblSelect.Image"), System.Drawing.Image)
        Me.lblSelect.Location = New System.Drawing.Point(402, 255)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(102, 30)
        Me.lblSelect.TabIndex = 3
        Me.lblSelect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBoxRpt
        '
        Me.chkBoxRpt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBoxRpt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chkBoxRpt.CheckOnClick = True
        Me.chkBoxRpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBoxRpt.Location = New System.Drawing.Point(12, 92)
        Me.chkBoxRpt.Name = "chkBoxRpt"
        Me.chkBoxRpt.Size = New System.Drawing.Size(524, 167)
        Me.chkBoxRpt.Sorted = True
        Me.chkBoxRpt.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.chkBoxRpt, "Right Click here to Select/UnSelect All")
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.rbAll)
        Me.GroupBox1.Controls.Add(Me.rbFunctions)
        Me.GroupBox1.Controls.Add(Me.btnGenerateRpt)
        Me.GroupBox1.Controls.Add(Me.rbProcs)
        Me.GroupBox1.Controls.Add(Me.rbViews)
        Me.GroupBox1.Controls.Add(Me.rbTables)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(524, 74)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select a Data Object Type to Report on:"
        '
        'rbAll
        '
        Me.rbAll.Location = New System.Drawing.Point(332, 32)
        Me.rbAll.Name = "rbAll"
        Me.rbAll.Size = New System.Drawing.Size(58, 18)
        Me.rbAll.TabIndex = 11
        Me.rbAll.Text = "All"
        '
        'rbFunctions
        '
        Me.rbFunctions.BackColor = System.Drawing.Color.Transparent
        Me.rbFunctions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbFunctions.Location = New System.Drawing.Point(254, 32)
        Me.rbFunctions.Name = "rbFunctions"
        Me.rbFunctions.Size = New System.Drawing.Size(72, 18)
        Me.rbFunctions.TabIndex = 10
        Me.rbFunctions.Text = "Functions"
        '
        'btnGenerateRpt
        '
        Me.btnGenerateRpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGenerateRpt.BackColor = System.Drawing.SystemColors.Control
        Me.btnGenerateRpt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGenerateRpt.Location = New System.Drawing.Point(424, 29)
        Me.btnGenerateRpt.Name = "btnGenerateRpt"
        Me.btnGenerateRpt.Size = New System.Drawing.Size(90, 24)
        Me.btnGenerateRpt.TabIndex = 9
        Me.btnGenerateRpt.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.btnGenerateRpt, "Generate Report")
        '
        'rbProcs
        '
        Me.rbProcs.BackColor = System.Drawing.Color.Transparent
        Me.rbProcs.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbProcs.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbProcs.Location = New System.Drawing.Point(136, 32)
        Me.rbProcs.Name = "rbProcs"
        Me.rbProcs.Size = New System.Drawing.Size(112, 18)
        Me.rbProcs.TabIndex = 2
        Me.rbProcs.Text = "Stored Procedures"
        '
        'rbViews
        '
        Me.rbViews.BackColor = System.Drawing.Color.Transparent
        Me.rbViews.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbViews.Location = New System.Drawing.Point(78, 32)
        Me.rbViews.Name = "rbViews"
        Me.rbViews.Size = New System.Drawing.Size(52, 18)
        Me.rbViews.TabIndex = 1
        Me.rbViews.Text = "Views"
        '
        'rbTables
        '
        Me.rbTables.BackColor = System.Drawing.Color.Transparent
        Me.rbTables.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbTables.Location = New System.Drawing.Point(14, 32)
        Me.rbTables.Name = "rbTables"
        Me.rbTables.Size = New System.Drawing.Size(58, 18)
        Me.rbTables.TabIndex = 0
        Me.rbTables.Text = "Tables"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmDBbreakdown
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(580, 349)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDBbreakdown"
        Me.Tag = "dbbreak"
        Me.TabControl1.ResumeLayout(False)
        Me.tab_DataObjectCount.ResumeLayout(False)
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_AllObjects.ResumeLayout(False)
        CType(Me.DataGrid6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_tblSizes.ResumeLayout(False)
        CType(Me.DataGrid5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Con.ResumeLayout(False)
        CType(Me.DataGrid3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_idxstats.ResumeLayout(False)
        CType(Me.dgIdxStats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Perm.ResumeLayout(False)
        CType(Me.dgPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.Tab_PK.ResumeLayout(False)
        CType(Me.DataGrid4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Logins.ResumeLayout(False)
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Bio.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
