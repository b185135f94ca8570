Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class Form1Tests
    Inherits FormTest

    ''' <summary>
    ''' The FormTest constructor deleted the settings key, so this checks what a first start shows:
    ''' German captions, an empty user ID, a refresh of 30 and the send button disabled.
    ''' </summary>
    <Fact>
    Public Sub Start_GermanTabsAndDefaultsWithoutStoredSettings()
        Start()

        Assert.Equal("LocO", Form.Text)
        Assert.Equal({"Position", "Einstellungen", "Server", "Info"}, Form.TabControl1.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray())
        Assert.Equal("Version 0.4", Form.lblVer.Text)
        Assert.NotNull(Form.PictureBox1.Image)
        Assert.Equal("GPS getrennt", Form.lblGPSStatus.Text)
        Assert.Equal("GPS Starten", Form.Button2.Text)
        Assert.Equal("", Form.edtUserid.Text)
        Assert.Equal(30D, Form.edtPosAkt.Value)
        Assert.False(Form.chkDisplayOn.Checked)
        Assert.False(Form.Button1.Enabled)
        ' 90 % of the shortest power time-out of the phone (ScreenPowerOff 60)
        Assert.Equal(54, Form.resetTimer.Interval)
    End Sub

    <Fact>
    Public Sub Gps_StartShowsTheFixAndStopResets()
        ' The feed holds a single line, so the GPS replay repeats this one fix every second for as
        ' long as the device is open.
        Feed("48.137154;11.576124;7;2026-12-15T09:30:00")
        Start()

        Form.Button2.PerformClick()
        ' The fix is raised on the replay thread, so messages are pumped until the longitude label
        ' no longer shows its "-" placeholder.
        PumpUntil(Function() Form.lblLongitude.Text <> "-")

        Assert.Equal("GPS Beenden", Form.Button2.Text)
        Assert.Equal(Color.Green, Form.Button2.BackColor)
        Assert.Equal("GPS läuft", Form.lblGPSStatus.Text)
        Assert.Equal("GPS feed: feed.txt", Form.lblGPS.Text)
        Assert.Equal("11.576124", Form.lblLongitude.Text)
        Assert.Equal("48.137154", Form.lblLatitude.Text)
        Assert.Equal("7", Form.lblSat.Text)
        Assert.Equal(7, Form.barSat.Value)
        ' The expected time goes through DateTime.ToString in the current culture, so it matches
        ' whatever culture the test runs under.
        Assert.Equal(New DateTime(2026, 12, 15, 9, 30, 0).ToString(), Form.lblSatZeit.Text)
        Assert.True(Form.Button1.Enabled)

        ' Close only clears Opened, so the replay loop stops on its own; the form itself must be
        ' back in its stopped state at once, with the satellite bar at 0.
        Form.Button2.PerformClick()

        Assert.Equal("GPS Starten", Form.Button2.Text)
        Assert.Equal("GPS getrennt", Form.lblGPSStatus.Text)
        Assert.Equal(0, Form.barSat.Value)
        Assert.False(Form.Button1.Enabled)

        ' A language switch while the GPS runs and sends: the next click still stops both.
        Form.Button2.PerformClick()
        ' After a restart, the send button being enabled marks the first fix; clicking it starts
        ' sending and MenuItem8 then switches to English while both run.
        PumpUntil(Function() Form.Button1.Enabled)
        Form.Button1.PerformClick()
        Form.MenuItem8.PerformClick()
        Assert.Equal("Stop GPS", Form.Button2.Text)
        Assert.Equal("Position is beeing sent...", Form.Button1.Text)

        Form.Button2.PerformClick()
        Assert.Equal("Start GPS", Form.Button2.Text)
        Assert.Equal("GPS offline", Form.lblGPSStatus.Text)
        ' A disabled UpdTimer shows that stopping the GPS also stopped the sending.
        Assert.False(Form.UpdTimer.Enabled)
    End Sub

    <Fact>
    Public Sub Menus_LanguageAboutAndDisplay()
        ' Console.Out is redirected because Win32.CoreDLL writes one line for each call to
        ' standard output; Finally restores the writer even when an assertion fails.
        Dim output As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(output)
        Try
            Start()

            Form.MenuItem8.PerformClick()
            Assert.Equal("Start GPS", Form.Button2.Text)
            Assert.Equal("Position is not beeing sent.", Form.Button1.Text)
            Assert.Equal("Settings", Form.TabPage2.Text)
            Assert.Equal("GPS offline", Form.lblGPSStatus.Text)
            ' The language choice is written as Lang under the settings key, which FormTest clears
            ' before and restores after each test.
            Assert.Equal("en", Registry.GetValue("HKEY_CURRENT_USER\" & SettingsKey, "Lang", ""))

            Form.MenuItem7.PerformClick()
            Assert.Equal("GPS Starten", Form.Button2.Text)
            Assert.Equal("Position wird nicht gesendet.", Form.Button1.Text)
            Assert.Equal("Einstellungen", Form.TabPage2.Text)

            ' MessageBoxCaption closes the About box with OK so the click returns.
            Assert.Equal("Info", MessageBoxCaption(AddressOf Form.MenuItem5.PerformClick))

            Form.MenuItem2.PerformClick()
            Assert.Contains("SetSystemPowerState(ScreenOff, PmSimpleOn, 0)", output.ToString())

            Assert.DoesNotContain("SystemIdleTimerReset()", output.ToString())
            ' As a click does: under Mono only CheckState raises CheckStateChanged.
            Form.chkDisplayOn.CheckState = CheckState.Checked
            ' With the display kept on, ticks of resetTimer are expected to call
            ' SystemIdleTimerReset; pumping lets those ticks run.
            PumpUntil(Function() output.ToString().Contains("SystemIdleTimerReset()"))
            Assert.Contains("SystemIdleTimerReset()", output.ToString())
        Finally
            System.Console.SetOut(console)
        End Try
    End Sub

    <Fact>
    Public Sub Exit_StoresTheSettingsAndTheNextStartShowsThem()
        Start()
        Form.edtUserid.Text = "0815"
        Form.edtPosAkt.Value = 45
        Form.chkDisplayOn.Checked = True
        Form.MenuItem8.PerformClick()

        ' MenuItem6 exits the program; the values set above must outlive this form, and 45 in
        ' edtPosAkt must come back as an UpdTimer interval of 45000 ms, i.e. seconds times 1000.
        Form.MenuItem6.PerformClick()
        Finish()
        ' Beenden ends the program's message loop: a loop run now returns at once (and takes
        ' the quit message that would end the next message box's loop).
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The guard closes loopForm after 5 s, so the test ends even when the loop does not return
        ' by itself; an elapsed time under 5000 ms means it returned at once.
        Using loopForm As New Form()
            Dim guard As New Timer() With {.Interval = 5000}
            AddHandler guard.Tick, Sub() loopForm.Close()
            guard.Start()
            Application.Run(loopForm)
            guard.Stop()
        End Using
        Assert.True(watch.ElapsedMilliseconds < 5000)

        ' A fresh form reads the stored key; the English caption proves that Lang was kept as
        ' well.
        Start()
        Assert.Equal("0815", Form.edtUserid.Text)
        Assert.Equal(45D, Form.edtPosAkt.Value)
        Assert.Equal(45000, Form.UpdTimer.Interval)
        Assert.True(Form.chkDisplayOn.Checked)
        Assert.Equal("Start GPS", Form.Button2.Text)
    End Sub
End Class
