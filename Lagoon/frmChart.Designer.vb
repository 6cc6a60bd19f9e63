Partial Public Class frmChart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        GC.SuppressFinalize(Me)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents picPie As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnRun = New System.Windows.Forms.Button
        Me.picPie = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'btnRun
        '
        Me.btnRun.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnRun.Location = New System.Drawing.Point(455, 295)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(85, 25)
        Me.btnRun.TabIndex = 0
        Me.btnRun.Text = "Run"
        '
        'picPie
        '
        Me.picPie.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.picPie.Location = New System.Drawing.Point(5, 5)
        Me.picPie.Name = "picPie"
        Me.picPie.Size = New System.Drawing.Size(540, 320)
        Me.picPie.TabIndex = 1
        Me.picPie.TabStop = False
        '
        'frmChart
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(552, 333)
        Me.Controls.Add(Me.btnRun)
        Me.Controls.Add(Me.picPie)
        Me.Name = "frmChart"
        Me.Text = "frmChart"
        Me.ResumeLayout(False)

    End Sub

End Class
