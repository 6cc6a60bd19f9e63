''' <summary>
''' Shown by registersql while it tests the connection to a server, and closed by it afterwards.
''' </summary>
Public Class frmMessageReg
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Dim lbl As New Label
        lbl.Text = "Testing the connection to the SQL Server..."
        lbl.Dock = DockStyle.Fill
        lbl.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lbl)
        Me.Text = "Register SQL Server"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(300, 60)
    End Sub
End Class
