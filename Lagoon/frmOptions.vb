' A settings dialog that stores three biography options under one LocalMachine registry key: a
' save folder, whether that folder is used, and a browser choice. On load, the stored values are
' read into the controls. If no folder is stored, a path under the application folder is used
' instead. Save checks that the folder exists, then SaveOptions writes all three values.
' GetWhichBrowser turns the radio buttons into the stored code and also sets BioBrowserName as a
' side effect. The constructor changes the culture and priority of the thread that creates the
' form.
Imports System.Threading
Imports System.Globalization
Imports Microsoft.Win32

Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Built when the instance is created, so it uses whatever sAppPAth holds at that moment.
    ''' </summary>
    Private defaultBioPath As String = sAppPAth & "/rpt_temp"

    Public Sub New()
        MyBase.New()

        ' These settings apply to the whole calling thread, not just this form. Any formatting
        ' done later on that thread sees two decimal digits, "." as the decimal separator and the
        ' MM/dd/yyyy short date pattern.
        Thread.CurrentThread.IsBackground = True
        ' The second argument keeps user overrides, and the new culture is writable, which is why
        ' the number and date formats can be changed in the lines below.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", True)
        Thread.CurrentThread.Priority = ThreadPriority.Lowest
        Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits = 2
        Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern = "MM/dd/yyyy"
        Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator = "\"
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub SetBrowserBioButtons()
        Try
            Dim sBrowser As String

            ' A missing value comes back as "", which falls to Case Else, so the Default browser
            ' is selected.
            sBrowser = ReadRegValue(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biobrowser", "")
            Select Case sBrowser
                Case "0"
                    rbDefault.Checked = True
                Case "1"
                    rbIE.Checked = True
                Case "2"
                    rbFireFox.Checked = True
                Case Else
                    rbDefault.Checked = True
            End Select
        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The codes are 0 for Default, 1 for IE and 2 for Firefox, the same mapping that
    ''' SetBrowserBioButtons reads back. If no button is checked, or an exception is caught, the
    ''' function ends without a Return and so yields 0.
    ''' </summary>
    Private Function GetWhichBrowser() As Integer
        'Return value to be saved as a registry value
        Try
            'Set Value of Registry Key
            If rbDefault.Checked = True Then
                ' Setting BioBrowserName here means every save also updates this value, not only
                ' the registry.
                BioBrowserName = String.Empty
                Return 0
            ElseIf rbIE.Checked = True Then
                BioBrowserName = "IExplore.exe"
                Return 1
            ElseIf rbFireFox.Checked = True Then
                BioBrowserName = "firefox.exe"
                Return 2
            End If
        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when every value was written.
    ''' </summary>
    Private Function SaveOptions() As Boolean
        Dim i As Integer
        Try
            ' An empty text box stores defaultBioPath, so the registry never ends up with an empty
            ' path.
            If txtBioPath.Text.Length > 0 Then
                SaveOptions = WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosavepath", txtBioPath.Text)
            Else
                SaveOptions = WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosavepath", defaultBioPath)
            End If

            If chkUseSavePath.CheckState = CheckState.Checked Then
                ' The registry write sits on the left of AndAlso, so it always runs even if an
                ' earlier write failed. Only the combined result turns False.
                SaveOptions = WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosave", "True") AndAlso SaveOptions
            Else
                SaveOptions = WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosave", "False") AndAlso SaveOptions
            End If

            i = GetWhichBrowser()
            SaveOptions = WriteToRegistry(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biobrowser", i.ToString) AndAlso SaveOptions

        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Function

    ''' <summary>
    ''' If FireFoxBrowserPath is empty (compared case-insensitively), the Firefox option is
    ''' disabled.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If String.Compare(FireFoxBrowserPath, String.Empty, True) = 0 Then
                rbFireFox.Enabled = False
            End If

            txtBioPath.Text = ReadRegValue(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosavepath", "")
            If txtBioPath.Text.Length = 0 Then txtBioPath.Text = defaultBioPath

            ' This enable step runs before the stored checkbox state is read below. Setting
            ' CheckState to a different value raises CheckedChanged, which then updates these
            ' controls again.
            If chkUseSavePath.CheckState = CheckState.Checked Then
                txtBioPath.Enabled = True
                btnBioPath.Enabled = True
            Else
                txtBioPath.Enabled = False
                btnBioPath.Enabled = False
            End If

            ' The comparison ignores case, so "true" also counts. A missing value or any other
            ' text leaves the box unchecked.
            If String.Compare(ReadRegValue(RegistryHive.LocalMachine, "SOFTWARE\FensaRel\Odessa\options", "biosave", ""), "True", True) = 0 Then
                chkUseSavePath.CheckState = CheckState.Checked
            Else
                chkUseSavePath.CheckState = CheckState.Unchecked
            End If

            ' This sets the browser button last, once the path controls are filled.
            SetBrowserBioButtons()
        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This only resets the controls. Nothing is written until Save is pressed.
    ''' </summary>
    Private Sub btnDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaults.Click
        Try
            rbDefault.Checked = True
            txtBioPath.Text = defaultBioPath
        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        ' Directory.Exists returns False for an empty string, so an empty path stops the save here
        ' with "Path not valid".
        If System.IO.Directory.Exists(txtBioPath.Text) = False Then
            MsgBox("Path not valid", MsgBoxStyle.Exclamation, mInfoMessageTitle)
            Exit Sub
        End If

        If txtBioPath.Text.Length = 0 And chkUseSavePath.CheckState = CheckState.Checked Then
            MsgBox("You must either, Define a folder where to save Biographies OR " & _
                    "Uncheck the 'Save Path for Biographies' checkbox", _
                    MsgBoxStyle.Exclamation, mInfoMessageTitle)
            Exit Sub
        End If

        ' The result is True only if all three registry writes reported success.
        If SaveOptions() Then
            MsgBox("Options Saved", MsgBoxStyle.Information, mInfoMessageTitle)
        Else
            MsgBox("Options not saved", MsgBoxStyle.Exclamation, mInfoMessageTitle)
        End If
    End Sub


    Private Sub btnBioPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBioPath.Click
        Try
            Dim fbd As New FolderBrowserDialog

            fbd.ShowNewFolderButton = True
            fbd.Description = "Select a folder to save this report. Remember files are overwritten if they have the same name."
            If fbd.ShowDialog = DialogResult.OK Then
                ' Removes leading and trailing spaces from the chosen path.
                txtBioPath.Text = LTrim(RTrim(fbd.SelectedPath))
            End If
            fbd.Dispose()
        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The same enable rule is used on load, so typing a path and browsing for one are only
    ''' possible while the box is checked.
    ''' </summary>
    Private Sub chkUseSavePath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseSavePath.CheckedChanged
        Try
            If chkUseSavePath.CheckState = CheckState.Checked Then
                txtBioPath.Enabled = True
                btnBioPath.Enabled = True
            Else
                txtBioPath.Enabled = False
                btnBioPath.Enabled = False
            End If
        Catch ex As Exception
            If Err.Number Then
                ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
            End If
        End Try
    End Sub

End Class
