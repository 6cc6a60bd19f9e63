''' <summary>
''' Draws a fixed seven-slice pie chart on picPie when Run is clicked and each time the form
''' resizes. The angles array holds cumulative slice boundaries in degrees, so slice i sweeps from
''' angles(i-1) to angles(i); for example, the second slice starts at 43 and sweeps 36 degrees. Each
''' slice takes the color at the same index.
''' </summary>
Public Class frmChart

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub DrawPie()
        Dim i As Integer
        Dim angles() As Single = {0, 43, 79, 124, 169, 252, 331, 360}
        Dim colors() As Color = {Color.Red, _
        Color.LightBlue, Color.Firebrick, _
        Color.OliveDrab, Color.LawnGreen, _
        Color.SandyBrown, Color.MidnightBlue}
        Dim g As Graphics = Me.picPie.CreateGraphics
        Dim brush As New SolidBrush(Color.Green)
        Dim rect As New Rectangle(100, 10, 300, 300)
        g.Clear(Color.White)
        With rect
            For i = 1 To angles.GetUpperBound(0)
                brush.Color = colors(i - 1)
                g.FillPie(brush, rect, angles(i - 1), angles(i) - angles(i - 1))
            Next
            g.DrawEllipse(System.Drawing.Pens.Black, rect)
        End With
        brush.Dispose()
        g.Dispose()
    End Sub

    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        DrawPie()
    End Sub

    Private Sub frmChart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Call DrawPie()
    End Sub
End Class
