Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports Microsoft.Office.Tools

Public Class LoadTests
    Inherits AddInTest

    ''' <summary>
    ''' Collects the "Slide Show" controls whose caption matches the add-in's button. The COM
    ''' collection is indexed from 1 to Count, hence Range(1, Count).
    ''' </summary>
    Private Function Buttons() As List(Of CommandBarControl)
        Dim controls = Host.App.CommandBars("Slide Show").Controls
        Return Enumerable.Range(1, controls.Count).Select(Function(i) controls(i)).Where(Function(c) c.Caption = "显示计时时钟").ToList()
    End Function

    <Fact>
    Public Sub Loading_adds_one_button_to_the_slide_show_menu_and_shows_the_form()
        Start()
        ' A second load finds the first load's button still there.
        Dim again = AddInRuntime.Load(Path.Combine(Folder, "PPT.dll"), Host.App)
        ' Assert.Single proves the second load reused the button rather than adding a duplicate.
        Dim button As CommandBarButton = Assert.Single(Buttons())
        Assert.Equal(33, button.FaceId)
        Assert.Equal("PPT计时时钟", button.Tag)
        AddInRuntime.Unload(again)
        ' Loading also records the dllname value under PPTandtime.
        Assert.Equal("64", Reg("PPTandtime", "dllname"))
        Assert.True(Form().Visible)
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Public Sub Loading_in_an_unsupported_version_adds_no_button()
        Start("11.0")
        ' The refusal box may appear after Start returns, so the test polls for it before reading
        ' it.
        Assert.True(WaitFor(Function() Boxes.Count > 0))
        Assert.Equal("计时时钟: 不支持该版本，请与作者联系", Boxes.Single())
        Assert.Empty(Buttons())
    End Sub

    <Fact>
    Public Sub Unloading_removes_the_button_and_the_show_values_unless_handmode_is_1()
        ' Nothing covers a handmode value that was never written.
        For Each mode In {"1", "0", Nothing}
            Start()
            If mode IsNot Nothing Then SetReg("PPTandtime", "handmode", mode)
            For Each name In {"clockopen", "exitpptpd", "pptname", "time"}
                SetReg("PPTandtime", name, 1)
            Next
            Run("quit")
            Assert.Empty(Buttons())
            For Each name In {"clockopen", "exitpptpd", "pptname", "time"}
                ' The show values survive the quit only when handmode is "1"; with "0" or no value
                ' they are removed.
                Assert.Equal(mode = "1", Reg("PPTandtime", name) IsNot Nothing)
            Next
            ' Drops the key so the next mode starts from an empty registry state.
            Registry.CurrentUser.DeleteSubKeyTree("PPTandtime")
        Next
    End Sub
End Class
