''' <summary>
''' Drives presentation sessions through scripted Run commands (open with a slide count, show, end,
''' click) and checks the message boxes, the PPTandtime and Software\MDBsettings registry values,
''' the ini entries and the clock form. Cases that need a missing install file move it aside inside
''' Try and restore it in Finally, so later tests see the complete folder.
''' </summary>
Public Class ShowTests
    Inherits AddInTest

    <Fact>
    Public Sub Starting_a_show_asks_for_registration_records_the_show_and_starts_the_countdown()
        ' Both values are set before Start so they are in place when the add-in loads.
        SetIni("MDBsettings", "checkvalue", "10000000000000000001")
        SetReg("PPTandtime", "Serial", "MC-4711")
        Start()
        Run("open A.pptx 5", "show A.pptx")
        ' The box caption is the text before the first colon.
        Assert.Equal("注册提醒", Boxes.Single().Split(":"c)(0))
        Assert.Contains("单机机器码：MC-4711", Boxes.Single())
        Assert.Equal("A.pptx", Reg("Software\MDBsettings", "currentppt"))
        Assert.Equal(1, Reg("Software\MDBsettings", "currentpage"))
        ' Page 1 of the 5 slides given in "open A.pptx 5".
        Assert.Equal(5, Reg("Software\MDBsettings", "currentcount"))
        Assert.Equal(1, Reg("PPTandtime", "exitpptpd"))
        Assert.Equal("A.pptx", Reg("PPTandtime", "pptname"))
        ' The countdown label is filled asynchronously, so the test waits for text.
        Assert.True(WaitFor(Function() Form().Label2.Text <> ""))
        ' Ends the first show so the next "show" starts a fresh one.
        Run("end A.pptx")
        ' With an install file missing, the show is not timed.
        File.Move(Path.Combine(Folder, "scrrun.dll"), Path.Combine(Folder, "scrrun.moved"))
        Try
            Boxes.Clear()
            Run("show A.pptx")
            ' Comparing from the colon onward ignores the caption.
            Assert.Equal(": 请保持程序的完整", Boxes.Single().Substring(Boxes.Single().IndexOf(":")))
            Assert.False(Form().Timer1.Enabled)
        Finally
            File.Move(Path.Combine(Folder, "scrrun.moved"), Path.Combine(Folder, "scrrun.dll"))
        End Try
    End Sub

    <Fact>
    Public Sub Ending_a_show_clears_its_values_and_the_last_show_the_meeting_values()
        SetReg("PPTandtime", "meeting", 1)
        Start()
        Run("open A.pptx 5", "open B.pptx 3", "show A.pptx", "show B.pptx")
        For Each name In {"timershow", "timerpause", "time"}
            SetReg("PPTandtime", name, "1")
        Next
        ' B is ended while A is still showing, so only the show values are cleared and A becomes
        ' the meeting name.
        Run("end B.pptx")
        For Each name In {"exitpptpd", "pptname", "timershow", "timerpause", "time"}
            Assert.Null(Reg("PPTandtime", name))
        Next
        Assert.Equal("A.pptx", Reg("PPTandtime", "meetname"))
        Assert.Equal(1, Reg("PPTandtime", "exitpagepd"))
        Assert.Equal("1", Reg("PPTandtime", "handname"))
        ' Ending the last remaining show also clears the meeting values.
        Run("end A.pptx")
        Assert.Null(Reg("PPTandtime", "meetname"))
        Assert.Null(Reg("PPTandtime", "exitpagepd"))
    End Sub

    <Fact>
    Public Sub Clicking_the_button_in_a_show_asks_for_the_clock()
        Start()
        Run("open A.pptx 5", "show A.pptx", "click 显示计时时钟")
        ' One click records the clock request in both the ini file and the registry.
        Assert.Equal("True", Ini("timer", "timershow"))
        Assert.Equal("True", Reg("PPTandtime", "timershow"))
        File.Move(Path.Combine(Folder, "pptclock.exe"), Path.Combine(Folder, "pptclock.moved"))
        Try
            Boxes.Clear()
            Run("click 显示计时时钟")
            Assert.StartsWith("提示: ", Boxes.Single())
            Assert.Contains("pptclock.exe未运行", Boxes.Single())
            ' With pptclock.exe gone, the failed click also leaves exitpptpd, which starting the
            ' show sets, absent.
            Assert.Null(Reg("PPTandtime", "exitpptpd"))
        Finally
            File.Move(Path.Combine(Folder, "pptclock.moved"), Path.Combine(Folder, "pptclock.exe"))
        End Try
    End Sub
End Class
