Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        GC.SuppressFinalize(Me)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnDefaults As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBioPath As System.Windows.Forms.Button
    Friend WithEvents txtBioPath As System.Windows.Forms.TextBox
    Friend WithEvents chkUseSavePath As System.Windows.Forms.CheckBox
    Friend WithEvents rbIE As System.Windows.Forms.RadioButton
    Friend WithEvents rbFireFox As System.Windows.Forms.RadioButton
    Friend WithEvents rbDefault As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbDefault = New System.Windows.Forms.RadioButton()
        Me.rbFireFox = New System.Windows.Forms.RadioButton()
        Me.rbIE = New System.Windows.Forms.RadioButton()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnDefaults = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkUseSavePath = New System.Windows.Forms.CheckBox()
        Me.txtBioPath = New System.Windows.Forms.TextBox()
        Me.btnBioPath = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbDefault)
        Me.GroupBox1.Controls.Add(Me.rbFireFox)
        Me.GroupBox1.Controls.Add(Me.rbIE)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(404, 76)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select a Browser for Viewing Reports"
        '
        'rbDefault
        '
        Me.rbDefault.Checked = True
        Me.rbDefault.Location = New System.Drawing.Point(268, 36)
        Me.rbDefault.Name = "rbDefault"
        Me.rbDefault.Size = New System.Drawing.Size(108, 16)
        Me.rbDefault.TabIndex = 2
        Me.rbDefault.TabStop = True
        Me.rbDefault.Text = "Default"
        '
        'rbFireFox
        '
        Me.rbFireFox.Location = New System.Drawing.Point(144, 36)
        Me.rbFireFox.Name = "rbFireFox"
        Me.rbFireFox.Size = New System.Drawing.Size(108, 16)
        Me.rbFireFox.TabIndex = 1
        Me.rbFireFox.Text = "Mozilla Firefox"
        '
        'rbIE
        '
        Me.rbIE.Location = New System.Drawing.Point(20, 36)
        Me.rbIE.Name = "rbIE"
        Me.rbIE.Size = New System.Drawing.Size(108, 16)
        Me.rbIE.TabIndex = 0
        Me.rbIE.Text = "Internet Explorer"
        '
        'btnDefaults
        '
        Me.btnDefaults.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDefaults.Location = New System.Drawing.Point(9, 180)
        Me.btnDefaults.Name = "btnDefaults"
        Me.btnDefaults.Size = New System.Drawing.Size(100, 28)
        Me.btnDefaults.TabIndex = 1
        Me.btnDefaults.Text = "Restore Defaults"
        Me.ToolTip1.SetToolTip(Me.btnDefaults, "Restore Factory Defaults")
        '
        'btnSave
        '
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSave.Location = New System.Drawing.Point(203, 180)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 28)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.btnSave, "Save Changes")
        '
        'btnClose
        '
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.Location = New System.Drawing.Point(312, 180)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 28)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Close"
        Me.ToolTip1.SetToolTip(Me.btnClose, "Close, any changes made without saving will be lost")
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkUseSavePath)
        Me.GroupBox2.Controls.Add(Me.txtBioPath)
        Me.GroupBox2.Controls.Add(Me.btnBioPath)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 92)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(404, 76)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Default Save Path for Biographies"
        '
        'chkUseSavePath
        '
        Me.chkUseSavePath.Location = New System.Drawing.Point(16, 32)
        Me.chkUseSavePath.Name = "chkUseSavePath"
        Me.chkUseSavePath.Size = New System.Drawing.Size(20, 16)
        Me.chkUseSavePath.TabIndex = 2
        '
        'txtBioPath
        '
        Me.txtBioPath.Location = New System.Drawing.Point(36, 30)
        Me.txtBioPath.Name = "txtBioPath"
        Me.txtBioPath.Size = New System.Drawing.Size(324, 20)
        Me.txtBioPath.TabIndex = 1
        Me.txtBioPath.Text = ""
        '
        'btnBioPath
        '
        Me.btnBioPath.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBioPath.Location = New System.Drawing.Point(368, 30)
        Me.btnBioPath.Name = "btnBioPath"
        Me.btnBioPath.Size = New System.Drawing.Size(24, 20)
        Me.btnBioPath.TabIndex = 0
        Me.btnBioPath.Text = "..."
        Me.ToolTip1.SetToolTip(Me.btnBioPath, "Define a Folder")
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 221)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnDefaults)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
