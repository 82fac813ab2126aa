Imports System.IO
Imports DalroLor

' The program's main window as the program starts it: the My.Forms instance, with the nag first.
Public Class MainWindowTests

    Private Shared Function MainWindow() As Form1
        ' The My.Forms default instance, so every call returns the same window until it is closed.
        Return DalroLor.My.MyProject.Forms.Form1
    End Function

    ' Shows the main window and acts on the nag that it opens first.
    Private Shared Sub Start(ByVal firstStart As Date, ByVal onNag As Action(Of nagScreen))
        ' Set before Show, because Form1_Load reads it. Nothing makes Load treat this as the first
        ' start and store Today.
        DalroLor.My.Settings.FirstStartDate = firstStart
        ' Form1_Load shows the nag with ShowDialog, so Show does not return until the nag closes.
        ' The timer's Tick still runs inside that modal loop and acts on the nag.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim nag = Application.OpenForms.OfType(Of nagScreen).FirstOrDefault()
                                   If nag IsNot Nothing AndAlso nag.Visible Then
                                       ' Stopped before onNag, so the action runs only once even
                                       ' if the nag stays open.
                                       timer.Stop()
                                       onNag(nag)
                                   End If
                               End Sub
        timer.Start()
        MainWindow().Show()
        timer.Dispose()
    End Sub

    <Fact>
    Public Sub FirstStartShowsThirtyDaysAndProceedOpensTheMainWindow()
        Dim text = "", proceed = False
        Start(Nothing, Sub(nag)
                           text = nag.txtNagText.Text
                           proceed = nag.BtnProceed.Enabled
                           nag.BtnProceed.PerformClick()
                       End Sub)
        Dim form = MainWindow()
        Assert.Contains("You currently have 30 days left", text)
        Assert.True(proceed)
        Assert.True(form.Visible)
        ' Reload rereads the stored settings, proving that Load saved the date and did not just
        ' set it in memory.
        DalroLor.My.Settings.Reload()
        Assert.Equal(Today, DalroLor.My.Settings.FirstStartDate)
        form.Close()
    End Sub

    <Fact>
    Public Sub EndedEvaluationLeavesOnlyRegisterWhichStartsTheWizardAndCloses()
        ' The wizard's log appears in the program's startup folder, so the wizard runs with that
        ' folder as its current directory.
        Dim log = Path.Combine(Application.StartupPath, "regwiz.log")
        File.Delete(log)
        Dim wcme = Application.StartupPath & "\wcme.exe"
        ' Each unlock mode is tried once, so the log should end with two lines.
        For Each use64 In {True, False}
            Dim text = "", proceed = True, unlock64 = False, nagForm As nagScreen = Nothing
            ' Thirty-one days ago gives 30 - 31 = -1 days left, which the nag treats as ended.
            Start(Today.AddDays(-31), Sub(nag)
                                          nagForm = nag
                                          text = nag.txtNagText.Text
                                          proceed = nag.BtnProceed.Enabled
                                          unlock64 = nag.use64bitUnlock
                                          nag.use64bitUnlock = use64
                                          nag.btnRegister.PerformClick()
                                      End Sub)
            Assert.StartsWith("Your Evaluation Period has ended.", text)
            Assert.False(proceed)
            ' Before it is overridden, the flag Form1 set matches the operating system's bitness.
            Assert.Equal(Environment.Is64BitOperatingSystem, unlock64)
            Assert.True(nagForm.IsDisposed)
            Assert.False(MainWindow().Visible)
        Next
        ' The wizard runs as its own process, so the test polls up to 20 seconds for both log
        ' lines.
        Dim wait = Now.AddSeconds(20)
        While Now < wait AndAlso (Not File.Exists(log) OrElse File.ReadAllLines(log).Length < 2)
            Threading.Thread.Sleep(100)
        End While
        ' The wizard's own arguments lose their quotes on the way in.
        Assert.Equal({"RUN=" & wcme, wcme}, File.ReadAllLines(log).Select(Function(l) l.Replace("""", "")).OrderByDescending(Function(l) l.Length))
    End Sub

    <Fact>
    Public Sub StartParsesTheInputFileIntoTheOutputFile()
        ' A fresh temp folder, so no hold file from an earlier run can join or hold legs.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim time = ".000 EST Mon Jan 5 2026"
        Dim leg = "%VOIPAAA-5-VOIP_CALL_HISTORY: CallLegType 1, ConnectionId {0}, SetupTime 10:00:0{1}" & time & ", PeerAddress {2},,,, ConnectTime 10:00:0{1}" & time & ", DisconnectTime 10:0{3}:00" & time & ", CallOrigin 1,,,,,,"
        File.WriteAllLines("calls.txt", {String.Format(leg, "AAA1", 0, 1001, 5),
            "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:TWC,ft:10:00:05" & time & ",cgn:1001,cdn:2002,,fid:77,fcid:AAA1,,bguid:BBB2,AccountCode:4411",
            String.Format(leg, "BBB2", 5, 2002, 7)})
        ' Today as the first start leaves 30 days, so Proceed is enabled and opens the window.
        Start(Today, Sub(nag) nag.BtnProceed.PerformClick())
        Dim form = MainWindow()
        form.txtInputFile.Text = Path.GetFullPath("calls.txt")
        form.txtProfile.Text = Path.GetFullPath("site")
        form.txtOutputFile.Text = Path.GetFullPath("records.txt")
        form.btnStart.PerformClick()

        Assert.Equal({"01/05/2026 10:00:00.000|01/05/2026 10:07:00.000,1001,2002*4411*2002#01/05/2026 10:00:05.000"}, File.ReadAllLines("records.txt"))
        ' Maximum is the line count of calls.txt, read before parsing starts.
        Assert.Equal(3, form.ProgressBar1.Maximum)
        ' The parser reports three steps for three syslog lines, which fills the bar exactly.
        Assert.Equal(3, form.ProgressBar1.Value)
        Assert.Equal("Parse complete.", form.lblStatus.Text)
        form.Close()
    End Sub

End Class
