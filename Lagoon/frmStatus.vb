' A progress dialog that can be cancelled. The constructor sets the calling thread to background,
' lowest priority and a US-based culture, then stores the maximum. Load copies that maximum to the
' progress bar. Cancel sets blnCancel before closing.
Option Explicit On 


Public Class frmStatus

    Public Sub New(ByVal maxVal As Integer)
        MyBase.New()
        'Multi-Threading Support
        System.Threading.Thread.CurrentThread.IsBackground = True

        'Multi-Threading Support
        Dim newCulture As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US", True)
        ' These settings change the creating thread's culture and priority for all of its later
        ' work, not just this form.
        System.Threading.Thread.CurrentThread.CurrentCulture = newCulture
        System.Threading.Thread.CurrentThread.Priority = _
            System.Threading.ThreadPriority.Lowest
        System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
        System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
        ' With ShortDatePattern "MM/dd/yyyy", each slash is replaced by this separator, so short
        ' dates show backslashes between month, day and year.
        System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture

        Try
            'This call is required by the Windows Form Designer.
            If maxVal < 0 Then MsgBox("Input Param is Null " & System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString, _
            MsgBoxStyle.Exclamation, "Null Value")

            InitializeComponent()

            ' A negative maxVal only raises the warning box and is still stored here.
            maxV = maxVal
      
        Catch ex As Exception
            If Err.Number Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try
    End Sub

#Region "Locals"

    Private maxV As Integer
#End Region

    Private Sub frmStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True '<--- Always On Top
        Me.ProgressBar1.Maximum = maxV
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub MeClose()
        Me.Close()         '<---Unload Me here
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The flag is set before closing, so it is already true when the form goes away.
        blnCancel = True
        MeClose()
    End Sub
End Class
