''' <summary>
''' The countdown and what follows it, run from a slide show through the add-in's timers. A
''' PPTandtime\time in milliseconds replaces the running count, so no test waits long.
''' </summary>
Public Class CountdownTests
    Inherits AddInTest

    ''' <summary>Shows A.pptx (5 slides), then B.pptx (3) where named, with these [MDBsettings] in TimeData.db, until the count runs.</summary>
    Private Sub StartTimedShow(ByVal ParamArray Settings() As String)
        ' Settings come as name/value pairs, so i stops at Length - 2 and an odd count leaves one
        ' item over. For example, "checkvalue","1","EndEvent","2","B.pptx" has five items, so i
        ' takes 0 and 2. The fifth item only turns on the second show below, and its text is never
        ' read.
        For i = 0 To Settings.Length - 2 Step 2
            SetIni("MDBsettings", Settings(i), Settings(i + 1))
        Next
        ' The values are written before Start, so they are already in TimeData.db when the new
        ' host loads the add-in and the show begins.
        Start()
        Run("open A.pptx 5", "show A.pptx")
        If Settings.Length Mod 2 = 1 Then Run("open B.pptx 3", "show B.pptx")
        ' These tests take a non-empty Label2 to mean the count has begun; after WaitFor's 8
        ' seconds the assertion fails.
        Assert.True(WaitFor(Function() Form().Label2.Text <> ""))
    End Sub

    ''' <summary>
    ''' This is the slide, counted from 1, of the named presentation's running show; the
    ''' presentation needs a show, or SlideShowWindow is Nothing.
    ''' </summary>
    Private Function Position(ByVal Name As String) As Integer
        Return Host.App.Presentations(Name).SlideShowWindow.View.CurrentShowPosition
    End Function

    <Fact>
    Public Sub Unregistered_the_count_is_cut_to_two_minutes_and_runs()
        StartTimedShow("checkvalue", "1", "Time_all", "1:30:45")
        Assert.Equal("165", Form().Label2.Text)
        ' A condition that never holds makes WaitFor only pump the UI thread for 1.5 seconds, so
        ' Timer1 can be checked with the label still at 165.
        WaitFor(Function() False, 1.5)
        Assert.True(Form().Timer1.Enabled)
        Assert.Equal("165", Form().Label2.Text)
    End Sub

    <Fact>
    Public Sub A_time_from_the_registry_or_the_file_replaces_the_count_once()
        StartTimedShow("checkvalue", "1", "EndEvent", "0")
        ' A 1500 ms time is expected to bring the label to empty within 4 seconds and to be
        ' removed from the registry, so it is used once.
        SetReg("PPTandtime", "time", 1500)
        Assert.True(WaitFor(Function() Form().Label2.Text = "", 4))
        Assert.Null(Reg("PPTandtime", "time"))
        ' EndEvent 0: at zero only the page watchers restart.
        Assert.True(Form().Timer5.Enabled And Form().Timer6.Enabled)
        ' With EndEvent 0 the show keeps running after zero.
        Assert.Equal(1, Host.App.SlideShowWindows.Count)
        Run("end A.pptx")
        ' The second round feeds the time through the [time] section of TimeData.db instead of the
        ' registry; a new show of A.pptx starts a fresh count.
        SetIni("time", "time", "1500")
        Run("show A.pptx")
        Assert.True(WaitFor(Function() Form().Label2.Text <> ""))
        Assert.True(WaitFor(Function() Form().Label2.Text = "", 4))
        Assert.Null(Ini("time", "time"))
    End Sub

    <Fact>
    Public Sub At_Time_three_seconds_the_show_jumps_to_its_last_slide()
        StartTimedShow("checkvalue", "10011", "EndEvent", "0", "Time_three", "5")
        ' A.pptx has 5 slides, and the 3-second limit is under the 5.5 seconds set, so the jump
        ' must come before the count reaches zero.
        SetReg("PPTandtime", "time", 5500)
        Assert.True(WaitFor(Function() Position("A.pptx") = 5, 3))
    End Sub

    <Fact>
    Public Sub At_zero_EndEvent_1_shows_the_end_box_and_ends_the_shows_but_the_meeting_one()
        ' A meeting value that the settings program has not written counts as 0.
        For Each meeting In {0, 1}
            ' Only round 1 writes meeting; Dispose deletes the whole PPTandtime key at the end.
            If meeting = 1 Then SetReg("PPTandtime", "meeting", meeting)
            StartTimedShow("checkvalue", "10000000000000000001", "EndEvent", "1", "tellShowtittle", "会议", "tellShowtext", "时间到了", "B.pptx")
            ' Boxes shown while starting are dropped, so Single checks for exactly one end box.
            Boxes.Clear()
            SetReg("PPTandtime", "time", 1500)
            ' The count left must equal meeting: 0 means both shows ended, and 1 means A.pptx, the
            ' show begun first, was kept.
            Assert.True(WaitFor(Function() Host.App.SlideShowWindows.Count < 2, 4))
            Assert.Equal("会议: 时间到了", Boxes.Single())
            Assert.Equal(meeting, Host.App.SlideShowWindows.Count)
            If meeting = 1 Then Assert.Equal("A.pptx", Host.App.SlideShowWindows(1).Presentation.Name)
            ' Quit raises Closed, which unloads the add-in, so the next round starts a new host.
            Host.App.Quit()
        Next
    End Sub

    <Fact>
    Public Sub At_zero_EndEvent_3_or_2_shows_the_end_box_then_goes_to_lastpage_or_presses_Esc()
        SetReg("PPTandtime", "second_Record", 1)
        StartTimedShow("checkvalue", "10000000000000000001", "EndEvent", "3", "lastpage", "12", "tellShowtittle", "计时", "tellShowtext", "到")
        Boxes.Clear()
        SetReg("PPTandtime", "time", 1500)
        ' Slide 5 is expected although lastpage is 12, because A.pptx has only 5 slides.
        Assert.True(WaitFor(Function() Position("A.pptx") = 5, 4))
        Assert.Equal("计时: 到", Boxes.Single())
        Assert.True(Form().Timer5.Enabled And Form().Timer6.Enabled)
        ' EndEvent 2 presses Esc through user32, which is not to be had: the box is as far as it goes.
        Host.App.Quit()
        SetReg("PPTandtime", "meeting", 0)
        ' Only EndEvent is written this time; checkvalue and the box's caption and text remain
        ' from the first round, because Dispose restores TimeData.db only at the end.
        StartTimedShow("EndEvent", "2")
        Boxes.Clear()
        SetReg("PPTandtime", "time", 1500)
        Assert.True(WaitFor(Function() Boxes.Count > 0, 4))
        Assert.Equal("计时: 到", Boxes.Single())
    End Sub

    <Fact>
    Public Sub A_page_alert_shows_its_box_and_moves_the_show_one_slide_on()
        For Each setting In {"pagetitle=翻页", "pageword=下一页", "pagecheck=001", "pageendevent=2"}
            ' Each setting is split at "=" into its key and its value under [MDBsettings].
            SetIni("MDBsettings", setting.Split("="c)(0), setting.Split("="c)(1))
        Next
        Start()
        Run("open A.pptx 5", "show A.pptx")
        Boxes.Clear()
        SetReg("PPTandtime", "pagetime", "True")
        Assert.True(WaitFor(Function() Position("A.pptx") = 2))
        ' The expected text is the page word as Showtext_new returns it.
        Assert.Equal("翻页: " & Showtext_new("下一页"), Boxes.Single())
        Assert.Null(Reg("PPTandtime", "pagetime"))
        Run("goto A.pptx 5")
        SetIni("pagetime", "pagetime", "True")
        ' From slide 5, the last, the alert is expected to bring the show back to slide 1; this
        ' round is triggered from the [pagetime] section of the file.
        Assert.True(WaitFor(Function() Position("A.pptx") = 1))
        Assert.Null(Ini("pagetime", "pagetime"))
    End Sub

    <Fact>
    Public Sub Moving_the_show_records_its_page()
        Start()
        Run("open A.pptx 5", "show A.pptx", "goto A.pptx 4")
        Assert.True(WaitFor(Function() Ini("MDBsettings", "currentpage") = "4"))
        ' The page is stored as text in the file and as a number in Software\MDBsettings; the
        ' slide count is stored the same way.
        Assert.Equal(4, Reg("Software\MDBsettings", "currentpage"))
        Assert.Equal({"A.pptx", "5"}, {Ini("MDBsettings", "currentppt"), Ini("MDBsettings", "currentcount")})
        Assert.Equal({"A.pptx", 5}, {Reg("Software\MDBsettings", "currentppt"), Reg("Software\MDBsettings", "currentcount")})
    End Sub

    <Fact>
    Public Sub In_meeting_mode_the_first_show_is_recorded_and_a_second_show_is_timed()
        SetReg("PPTandtime", "meeting", 1)
        SetIni("MDBsettings", "checkvalue", "1")
        Start()
        Run("open A.pptx 5", "open B.pptx 3", "show A.pptx", "goto A.pptx 3")
        Assert.Equal("A.pptx", Reg("PPTandtime", "meetname"))
        Assert.True(WaitFor(Function() Ini("MDBsettings", "currentpage") = "3"))
        ' In meeting mode the first show's name goes to meetname and its pages are recorded, but
        ' no count starts for it; the second show, B.pptx, starts one.
        Assert.Equal("", Form().Label2.Text)
        Run("show B.pptx")
        Assert.True(WaitFor(Function() Form().Label2.Text <> ""))
        Run("end B.pptx", "goto A.pptx 4")
        Assert.True(WaitFor(Function() Ini("MDBsettings", "currentpage") = "4"))
        ' Once B.pptx has ended, moves in A.pptx are recorded under A.pptx again.
        Assert.Equal("A.pptx", Ini("MDBsettings", "currentppt"))
        Assert.Equal(4, Reg("Software\MDBsettings", "currentpage"))
    End Sub

    <Fact>
    Public Sub Ending_a_show_with_EndEvent_2_closes_PowerPoint()
        SetReg("PPTandtime", "meeting", 0)
        SetReg("PPTandtime", "clockopen", 1)
        StartTimedShow("checkvalue", "1", "EndEvent", "2")
        Run("open B.pptx 3", "end A.pptx")
        Assert.Null(Reg("PPTandtime", "clockopen"))
        Assert.Equal(0, Host.App.Presentations.Count)
        ' Ending A.pptx while B.pptx is open quits PowerPoint: clockopen is removed, every
        ' presentation closes, Closed unloads the add-in, and the Slide Show bar is left with no
        ' controls.
        Assert.Null(Host.AddIn)
        Assert.Equal(0, Host.App.CommandBars("Slide Show").Controls.Count)
    End Sub
End Class
