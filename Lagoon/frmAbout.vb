' An About window that, in its constructor, reconfigures the culture and priority of the thread
' that creates it. It then shows the executing assembly's file version in its title bar when it
' loads. Clicking the picture box closes the window.
Imports System.Globalization
Imports System.Threading

Public Class frmAbout

    Public Sub New()
        MyBase.New()

        ' These settings apply to the whole creating thread, not only to this form, so they
        ' persist after the window closes.
        Threading.Thread.CurrentThread.IsBackground = True
        ' A newly constructed culture is writable, which the following lines rely on. Mutating the
        ' shared read-only invariant culture instead would throw.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("", True)
        Threading.Thread.CurrentThread.Priority = ThreadPriority.Lowest
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
        Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"
        ' The UI culture is set to the same modified object, so resource lookup and formatting
        ' share one culture.
        Threading.Thread.CurrentThread.CurrentUICulture = Threading.Thread.CurrentThread.CurrentCulture

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Version " & _
            FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart

        Catch exc As Exception
            ' Any nonzero error number counts as True. The handler receives the number, the
            ' description and this method's name.
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Me.Close()

    End Sub
End Class
