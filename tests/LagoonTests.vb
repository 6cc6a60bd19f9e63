Imports System.Threading
Imports Microsoft.Win32
Imports Lagoon

Public Class MainWindowTests

    <Fact>
    Public Sub StartsWithTheRegisteredServersTheirReportsAndTheMenus()
        ' The registered servers file holds server names split by a tilde; it is written before
        ' frmMain is made and deleted at the end.
        File.WriteAllText(Common.sAppPAth & "/c7f/odregsvr.odx", "alpha~beta")
        Dim f As New frmMain
        f.Show()
        Application.DoEvents()
        ' Showing frmMain fills the shared state in Common: the main form, the child list and the
        ' loaded scripts.
        Assert.Same(f, Common.mainForm)
        Assert.NotNull(Common.arrChildren)
        Assert.Contains("TableSchema", Common.sScripts)
        Dim root As TreeNode = f.XTree.Nodes(0)
        Assert.Equal({"alpha", "beta"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        ' Each server node gets 18 children, the first being Databases and the others including
        ' the report checked below.
        Dim children = root.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
        Assert.Equal("Databases", children(0))
        Assert.Equal(18, children.Length)
        Assert.Contains("Objects Added in the Last N'Hours", children)
        ' The captions of the items under every top menu, flattened into one list, with access-key
        ' ampersands removed.
        Dim menus = f.Menu.MenuItems.Cast(Of MenuItem).SelectMany(Function(m) m.MenuItems.Cast(Of MenuItem)).Select(Function(m) m.Text.Replace("&", "")).ToArray()
        Assert.Equal({"Register SQL Servers", "Options", "Exit", "Chart", "About"}, menus)

        ' An error log that cannot be written is reported once, not again for each report of it.
        Dim logPath As String = Common.errlogpath
        Common.errlogpath = "/missing/ErrorLog.txt"
        Using d As New Dialogs(), unblock As New Windows.Forms.Timer With {.Interval = 50}
            ' Once a second message is seen, the timer puts the log path back, so a report that
            ' repeats while the log cannot be written can write again, and Assert.Single then
            ' fails instead of the test waiting.
            AddHandler unblock.Tick, Sub() If d.Texts.Count > 1 Then Common.errlogpath = logPath
            unblock.Start()
            Common.ErrHandler(91, "probe", "StartsWith")
            Assert.Single(d.Texts)
        End Using
        ' The path is restored here too for the case where the timer never did.
        Common.errlogpath = logPath
        f.Close()
        File.Delete(Common.sAppPAth & "/c7f/odregsvr.odx")
    End Sub

    <Fact>
    Public Sub RefusesASecondInstance()
        Dim held As New ManualResetEvent(False)
        Dim release As New ManualResetEvent(False)
        ' A thread may take a Mutex it already owns again, so the mutex is held on another thread;
        ' held by the test thread it would not stop StartUp.Main on that thread.
        Dim owner As New Thread(Sub()
                                    Dim m As New Mutex(False, "ODESSA")
                                    m.WaitOne()
                                    held.Set()
                                    release.WaitOne()
                                    m.ReleaseMutex()
                                End Sub)
        owner.Start()
        ' Waits until the other thread owns the named mutex before Main runs.
        held.WaitOne()
        Using d As New Dialogs()
            StartUp.Main()
            Assert.Equal({"An Instance of Odessa is already running"}, d.Texts.ToArray())
        End Using
        ' Only the owning thread may release the mutex, so it is told to and then joined.
        release.Set()
        owner.Join()
    End Sub
End Class

Public Class OptionsTests
    Private Const Key As String = "SOFTWARE\FensaRel\Odessa\options"

    <Fact>
    Public Sub SavesAndRestoresDefaultsAndRefusesAnInvalidFolder()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "bio" & Guid.NewGuid().ToString("N"))).FullName
        Dim f As New frmOptions
        f.Show()
        Application.DoEvents()
        Using d As New Dialogs()
            ' A folder that does not exist is refused with a message and is not written to the
            ' registry.
            f.txtBioPath.Text = folder & "/missing"
            f.btnSave.PerformClick()
            Assert.Equal({"Path not valid"}, d.Texts.ToArray())
            Assert.NotEqual(folder & "/missing", Common.ReadRegValue(RegistryHive.LocalMachine, Key, "biosavepath"))

            f.chkUseSavePath.Checked = True
            f.txtBioPath.Text = folder
            f.rbIE.Checked = True
            f.btnSave.PerformClick()
            Assert.Equal("Options Saved", d.Texts.Last())
        End Using
        ' ReadOptions loads the saved registry values into Common, where the folder and the
        ' browser name for the IE choice are checked.
        Common.ReadOptions()
        Assert.Equal(folder, Common.BioSavePath)
        Assert.Equal("IExplore.exe", Common.BioBrowserName)
        Assert.Equal("True", Common.ReadRegValue(RegistryHive.LocalMachine, Key, "biosave"))

        ' Defaults only resets the form's fields: a new options form still shows the saved folder,
        ' checkbox and browser.
        f.btnDefaults.PerformClick()
        Assert.Equal(Common.sAppPAth & "/rpt_temp", f.txtBioPath.Text)
        Assert.True(f.rbDefault.Checked)
        f.Close()
        Dim again As New frmOptions
        again.Show()
        Assert.Equal(folder, again.txtBioPath.Text)
        Assert.True(again.chkUseSavePath.Checked)
        Assert.True(again.rbIE.Checked)
        again.Close()
    End Sub
End Class

Public Class AboutAndChartTests

    <Fact>
    Public Sub AboutShowsTheVersion()
        Dim f As New frmAbout
        f.Show()
        Assert.StartsWith("Version ", f.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub ChartDrawsThePieOnRun()
        Dim f As New frmChart
        f.Show()
        f.btnRun.PerformClick()
        Application.DoEvents()
        f.btnRun.PerformClick()
        ' CopyFromScreen takes what is on the screen, so the chart form must be shown and
        ' uncovered when this runs.
        Dim shot As New Bitmap(f.picPie.Width, f.picPie.Height)
        Using g As Graphics = Graphics.FromImage(shot)
            g.CopyFromScreen(f.picPie.PointToScreen(Point.Empty), Point.Empty, shot.Size)
        End Using
        ' The first slice is red and runs clockwise from three o'clock.
        Dim red As Color = shot.GetPixel(250 + 100, 160 + 40)
        Assert.Equal(Color.Red.ToArgb(), red.ToArgb())
        f.Close()
    End Sub
End Class
