' Runs a slide-show countdown and page tracker from a set of form timers. They share state through
' the form's fields and labels, values under HKEY_CURRENT_USER, and a TimeData.db ini file in the
' pathget folder. Timer1 loads a countdown from getfiletime's Time_all when the first checkvalue
' flag is "1", then calls Label_change on each later tick to take 500 ms off cur_time, and
' Label_change also accepts override times that other code posts. Timer2 watches the remaining
' whole seconds and runs the EndEvent action at zero. Timer5 handles pagetime signals, Timer6
' reloads settings and publishes the current presentation and page, and Timer7 publishes only
' while Timer6 is off.
Imports Microsoft.Office.Core
Public Class Frm_tixing
  ''' <summary>
  ''' Scratch parts used only while Timer1 clamps Time_all.
  ''' </summary>
  Private Hours As Integer
  Private Minutes As Integer
  Private Seconds As Integer
  ''' <summary>
  ''' Set once the end-of-time message has been shown, so Timer6 does not show it again until Timer1
  ''' loads a new countdown.
  ''' </summary>
  Private EndEventfour As Boolean
  ''' <summary>
  ''' Remaining countdown in milliseconds, while Time_all_int is the loaded total in seconds.
  ''' </summary>
  Private cur_time As Integer
  Private Time_all_int As Integer

  Private Sub Frm_tixing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    On Error Resume Next
    ' Defaults of 150 s and 150000 ms, the same pair the reset branches below restore.
    Me.Time_all_int = 150
    Me.cur_time = 150000
    Me.EndEventfour = False
  End Sub

  Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    On Error Resume Next
    ' The 500 ms interval matches the 500 subtracted from cur_time in Label_change.
    Timer1.Interval = 500
    ' An empty Label2 means no countdown is loaded, so this tick loads one, and later ticks count
    ' down.
    If Len(Me.Label2.Text) = 0 Then
      getfiletime()
      Dim filepath As String = pathget()
      Dim datapath As String = filepath & "TimeData.db"
      If Mid(checkvalue, 1, 1) = "1" Then
        ' When aaa is False the time is capped at 2:59. For example, 0:05:30 becomes 0:02:30,
        ' which is 150 s and a cur_time of 150000.
        Hours = Hour(Time_all)
        If aaa = False And Hours > 0 Then Hours = 0
        Minutes = Minute(Time_all)
        If aaa = False And Minutes > 2 Then Minutes = 2
        Seconds = Second(Time_all)
        Time_all = TimeSerial(Hours, Minutes, Seconds)
        Me.Time_all_int = datatoint(Time_all)
        Me.cur_time = CInt(Me.Time_all_int * 1000.0)
        Me.Label2.Text = Time_all_int
        Dim wshshell = CreateObject("WSCRIPT.SHELL")
        ' Clearing EndEventclose and EndEventfour re-arms the end-of-time message for this new
        ' countdown.
        wshshell.RegDelete("HKEY_CURRENT_USER\PPTandtime\EndEventclose")
        wshshell = Nothing
        Me.EndEventfour = False
        Me.Timer2.Enabled = True
        Me.Timer6.Enabled = True
        Me.Label4.Text = "0"
      Else
        ' Countdown is off, so the timer is recorded as not shown in both the ini file and the
        ' registry. Only the page timers 5 and 6 are left running.
        Call iniset.inifile("write", datapath, "timer", "timershow", False)
        Err.Clear()
        Dim wshshell = CreateObject("WSCRIPT.SHELL")
        wshshell.RegWrite("HKEY_CURRENT_USER\PPTandtime\timershow", False, "REG_SZ")
        If EndEvent <> 3 Then wshshell.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
        wshshell = Nothing
        Me.Timer1.Enabled = False
        Me.Timer2.Enabled = False
        Me.Timer3.Enabled = False
        Me.Timer5.Enabled = True
        Me.Timer6.Enabled = True
        Me.Label2.Text = ""
      End If
    Else
      Label_change()
    End If
  End Sub

  Private Sub Label_change()
    On Error Resume Next
    ' Once less than 900 ms remain, Label_change stops subtracting and turns Timer1 off, which
    ' leaves Timer2 to handle zero.
    If Me.cur_time < 900 Then
      Me.Timer1.Enabled = False
      Exit Sub
    End If
    Me.cur_time = Me.cur_time - 500
    Me.Timer2.Enabled = True
    Dim filepath As String = pathget()
    Dim datapath As String = filepath & "TimeData.db"
    Err.Clear()
    Dim wshshell = CreateObject("WSCRIPT.SHELL")
    ' The time value is a one-shot override: it is read and then deleted. If the read fails, On
    ' Error Resume Next leaves new_time at 0, and the ini copy is tried instead.
    Dim new_time As Long = wshshell.RegRead("HKEY_CURRENT_USER\PPTandtime\time")
    wshshell.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
    Time_three = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\Time_three")
    wshshell = Nothing
    If new_time < 500 Then
      Err.Clear()
      new_time = Val(Trim(iniset.inifile("readpart", datapath, "time", "time", "0")))
      Call iniset.inifile("delall", datapath, "time", "", "")
    End If
    ' Only overrides above 1000 ms replace the running count, so the small ini default of 0 has no
    ' effect.
    If new_time > 1000 Then Me.cur_time = new_time
    Call getnewtime()
  End Sub

  Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
    On Error Resume Next
    Err.Clear() '清除Err对象属性值
    Dim Exitoknum As Integer
    Dim wshshell = CreateObject("WSCRIPT.SHELL")
    ' A missing exitpptpd value reads as 0 under On Error Resume Next, so it also stops the
    ' countdown.
    Exitoknum = wshshell.RegRead("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
    wshshell = Nothing
    If Exitoknum = 0 Then
      Me.Timer1.Enabled = False
      Me.Timer2.Enabled = False
      Me.Time_all_int = 150
      Me.cur_time = 0
      Me.EndEventfour = True
    End If
    Dim filepath As String = pathget()
    ' If pptclock.exe is absent or not running, every timer is stopped and the defaults are
    ' restored.
    If Dir(filepath & "pptclock.exe") <> "" And IsFileRun(filepath & "pptclock.exe") = True Then
    Else
      Me.Label2.Text = ""
      Me.Timer1.Enabled = False
      Me.Timer2.Enabled = False
      Me.Timer5.Enabled = False
      Me.Timer6.Enabled = False
      Me.Time_all_int = 150
      Me.cur_time = 150000
      Exit Sub
    End If
    ' The Select works in whole seconds with a floor, so a cur_time of 149500 gives 149. Cases are
    ' tested in order, so a tick whose second equals Time_three takes that branch and not the zero
    ' branch.
    Select Case Int(Me.cur_time / 1000)
      Case Time_three
        If Mid(checkvalue, 1, 1) = "1" And Mid(checkvalue, 4, 1) = "1" And Mid(checkvalue, 5, 1) = "1" Then Call Time_three_process()
      Case Is <= 0
        Me.Timer1.Enabled = False
        Me.Timer2.Enabled = False
        Me.Timer5.Enabled = False
        Me.Timer6.Enabled = False
        Me.Time_all_int = 150
        Me.cur_time = 150000
        Me.Label2.Text = ""
        ' EndEvent picks the action at zero. Cases 0, 1, 2 and any unmatched second_Record value
        ' fall through to the cleanup after the Select, while the other branches exit early.
        Select Case EndEvent
          Case 0
            Me.Timer5.Enabled = True  '定时提示
            Me.Timer6.Enabled = True  '用PPT信息来判断工作
          Case 1
            ' Each end message shows only when checkvalue character 20 is "1", and only for cases
            ' 1 and 2 here.
            If Mid(checkvalue, 1, 1) And Mid(checkvalue, 20, 1) = "1" Then MsgBox(tellShowtext, MsgBoxStyle.OkOnly, tellShowtittle)
            Call timer2_endEvent_one()
          Case 2
            If Mid(checkvalue, 1, 1) And Mid(checkvalue, 20, 1) = "1" Then MsgBox(tellShowtext, MsgBoxStyle.OkOnly, tellShowtittle)
            Call timer2_endEvent_two()
          Case 3
            wshshell = CreateObject("WSCRIPT.SHELL")
            Dim isbox As Integer
            isbox = wshshell.RegRead("HKEY_CURRENT_USER\PPTandtime\second_Record")
            wshshell = Nothing
            ' For EndEvent 3, second_Record picks the action. Value 0 just resumes page tracking.
            ' Value 1 runs timer2_endEvent_three and stops the countdown. Value 2 re-enables
            ' Timer1 with Label2 already cleared, so its next tick loads a new countdown.
            Select Case isbox
              Case 0
                Me.Timer5.Enabled = True  '定时提示
                Me.Timer6.Enabled = True   '用PPT信息来判断工作
                Exit Sub
              Case 1
                If Mid(checkvalue, 1, 1) And Mid(checkvalue, 20, 1) = "1" Then
                  MsgBox(tellShowtext, MsgBoxStyle.OkOnly, tellShowtittle)
                  Me.EndEventfour = True
                  wshshell = CreateObject("WSCRIPT.SHELL")
                  wshshell.RegWrite("HKEY_CURRENT_USER\PPTandtime\EndEventclose", CStr(True), "REG_SZ")
                  wshshell = Nothing
                End If
                Call timer2_endEvent_three()
                Me.Label2.Text = ""
                Me.Timer1.Enabled = False
                Me.Timer2.Enabled = False
                System.Threading.Thread.Sleep(100)
                Me.Timer5.Enabled = True  '定时提示
                Me.Timer6.Enabled = True   '用PPT信息来判断工作
                Exit Sub
              Case 2
                If Mid(checkvalue, 1, 1) And Mid(checkvalue, 20, 1) = "1" Then
                  MsgBox(tellShowtext, MsgBoxStyle.OkOnly, tellShowtittle)
                  Me.EndEventfour = True
                  wshshell = CreateObject("WSCRIPT.SHELL")
                  wshshell.RegWrite("HKEY_CURRENT_USER\PPTandtime\EndEventclose", CStr(True), "REG_SZ")
                  wshshell = Nothing
                End If
                Me.Timer1.Enabled = True
                Me.Timer5.Enabled = True
                Me.Timer6.Enabled = True
                Exit Sub
              Case Else
            End Select
          Case Else
            ' Any other EndEvent value sets a 1500 s count and skips the cleanup.
            Me.Time_all_int = 1500
            Me.cur_time = 1500000
            Exit Sub
        End Select
        ' Cleanup clears the pending time overrides in both stores, so Label_change does not pick
        ' up an old value.
        Call iniset.inifile("delall", filepath & "TimeData.db", "time", "", "")
        wshshell = CreateObject("WSCRIPT.SHELL")
        wshshell.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
        wshshell = Nothing
        Me.Label2.Text = ""
        Me.Timer1.Enabled = False
        Me.Timer2.Enabled = False
      Case Else
    End Select
  End Sub

  Private Sub Timer5_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer5.Tick
    On Error Resume Next
    Dim filepath As String = pathget()
    Dim datapath As String = filepath & "TimeData.db"
    Err.Clear() '清除Err对象属性值
    Dim timerunning As Boolean = False
    Dim wshshell = CreateObject("WSCRIPT.SHELL")
    ' The pagetime flag comes from the registry first, with the ini file as fallback. Both copies
    ' are then deleted, so each signal is acted on once.
    timerunning = wshshell.RegRead("HKEY_CURRENT_USER\PPTandtime\pagetime")
    wshshell = Nothing
    If Err.Number <> 0 Then
      Err.Clear() '清除Err对象属性值
      timerunning = Trim(iniset.inifile("readpart", datapath, "pagetime", "pagetime", CStr(False)))
    End If
    Call iniset.inifile("delall", datapath, "pagetime", "", "")
    wshshell = CreateObject("WSCRIPT.SHELL")
    wshshell.RegDelete("HKEY_CURRENT_USER\PPTandtime\pagetime")
    wshshell = Nothing
    Err.Clear() '清除Err对象属性值
    If timerunning = True Then
      timerunning = False
      wshshell = CreateObject("WSCRIPT.SHELL")
      Dim pagetitleshow As String = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pagetitle")
      Dim pageword As String = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pageword")
      Dim pagecheckshow As String = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pagecheck")
      Dim pageendevent As Integer = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pageendevent")
      wshshell = Nothing
      ' If any registry setting fails to read, all four settings are reread from the ini file with
      ' its defaults.
      If Err.Number <> 0 Then
        Err.Clear() '清除Err对象属性值
        pagetitleshow = Trim(iniset.inifile("readpart", datapath, "MDBsettings", "pagetitle", "计时时钟"))
        pageword = Trim(iniset.inifile("readpart", datapath, "MDBsettings", "pageword", "时间到"))
        pagecheckshow = Trim(iniset.inifile("readpart", datapath, "MDBsettings", "pagecheck", "000"))
        pageendevent = Val(iniset.inifile("readpart", datapath, "MDBsettings", "pageendevent", 0))
      End If
      If Mid(pagecheckshow, 3, 1) = "1" Then
        ' Timer5 is turned off while the modal box is open, so it does not tick again under the
        ' message.
        Me.Timer5.Enabled = False
        MsgBox(Showtext_new(pageword), MsgBoxStyle.OkOnly, pagetitleshow)
        Me.Timer5.Enabled = True        '一般状态
      End If
      If pageendevent = 2 Then
        Dim pagenumber As Integer = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition
        Dim pageCount As Integer = pptAppl.ActivePresentation.Slides.Count
        ' Goes to the next slide, wrapping after the last one. With 10 slides, slide 10 moves to
        ' slide 1.
        If pagenumber < pageCount Then
          pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(pagenumber + 1, MsoTriState.msoTrue)
        Else
          pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(1, MsoTriState.msoTrue)
        End If
      End If
    End If
  End Sub


  Private Sub Timer6_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer6.Tick
    ' This check runs before error handling is set, and restarts Timer5 when it is off and Label3
    ' still reads 0.
    If Me.Timer5.Enabled = False And Val(Me.Label3.Text) = 0 Then Me.Timer5.Enabled = True
    On Error Resume Next
    Dim filepath As String = pathget()
    Dim datapath As String = filepath & "TimeData.db"
    Dim pageCount As Integer = pptAppl.ActivePresentation.Slides.Count
    Dim pagenumber As Integer = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition
    Dim pptname As String = pptAppl.ActivePresentation.Name
    Dim wshshell = CreateObject("WSCRIPT.SHELL")
    ' These reads refresh the shared checkvalue, EndEvent and lastpage that the countdown code
    ' depends on.
    checkvalue = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\checkvalue")
    EndEvent = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\EndEvent")
    lastpage = wshshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\lastpage")
    wshshell = Nothing
    If EndEvent = 3 And Mid(checkvalue, 1, 1) = "0" Then
      ' With EndEvent 3 and countdown off, reaching lastpage clears Label2 and starts Timer1, so
      ' Timer1 loads a countdown on its next tick.
      If lastpage = pagenumber Then
        Me.Label2.Text = ""
        Me.Time_all_int = 150
        Me.cur_time = 150000
        Me.Timer1.Enabled = True
        Me.Timer2.Enabled = False
      End If
    End If
    If EndEvent <> 3 And Mid(checkvalue, 1, 1) = "0" Then
      Me.Timer1.Enabled = False
      Me.Timer2.Enabled = False
    End If
    If EndEvent = 3 And pageCount > 1 And Mid(checkvalue, 1, 1) = "1" Then
      ' A lastpage beyond the deck also counts as reached on the final slide. For example, a
      ' lastpage of 20 in a 12-slide show triggers on slide 12.
      If lastpage = pagenumber Or (lastpage > pageCount And pagenumber = pageCount) Then
        Me.Label2.Text = ""
        Me.Timer1.Enabled = False
        Me.Timer2.Enabled = False
        Me.Timer5.Enabled = False
        Me.Timer6.Enabled = False
        Me.Time_all_int = 150
        Me.cur_time = 15000
        Me.Label4.Text = "0"
        wshshell = CreateObject("WSCRIPT.SHELL")
        ' secondclockstart is written to both the registry and the ini file.
        wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\secondclockstart", "True", "REG_SZ")
        wshshell = Nothing
        Call iniset.inifile("write", datapath, "MDBsettings", "secondclockstart", "True")
        ' EndEventfour limits this message to once per countdown.
        If Mid(checkvalue, 1, 1) = "1" And Mid(checkvalue, 20, 1) = "1" And Me.EndEventfour = False Then
          MsgBox(tellShowtext, MsgBoxStyle.OkOnly, tellShowtittle)
          Me.EndEventfour = True
          wshshell = CreateObject("WSCRIPT.SHELL")
          wshshell.RegWrite("HKEY_CURRENT_USER\PPTandtime\EndEventclose", CStr(True), "REG_SZ")
          Call iniset.inifile("write", datapath, "MDBsettings", "EndEventclose", "True")
        End If
        Me.Timer1.Enabled = True
        Me.Timer5.Enabled = True
        Me.Timer6.Enabled = True
      End If
    End If
    ' Label3 and Label6 hold the last page and presentation that were published. Publishing is
    ' skipped while Timer5 is off, so the change is published on a later tick.
    If Val(Me.Label3.Text) <> pagenumber Or Me.Label6.Text <> pptname Then
      If Me.Timer5.Enabled = False Then Exit Sub
      Me.Label3.Text = pagenumber
      Me.Label6.Text = pptname
      wshshell = CreateObject("WSCRIPT.SHELL")
      wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentppt", pptname, "REG_SZ")
      wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentpage", pagenumber, "REG_DWORD")
      wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentcount", pageCount, "REG_DWORD")
      wshshell = Nothing
      Call iniset.inifile("write", datapath, "MDBsettings", "currentppt", pptname)
      Call iniset.inifile("write", datapath, "MDBsettings", "currentpage", pagenumber)
      Call iniset.inifile("write", datapath, "MDBsettings", "currentcount", pageCount)
      Me.Timer5.Enabled = True
    End If
  End Sub

  Private Sub Timer7_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer7.Tick
    On Error Resume Next
    ' Timer7 is only a fallback publisher. It turns itself off as soon as Timer6 is running.
    If Me.Timer6.Enabled = True Then
      Me.Timer7.Enabled = False
      Exit Sub
    End If
    Dim filepath As String = pathget()
    Dim datapath As String = filepath & "TimeData.db"
    Dim pageCount As Integer = pptAppl.ActivePresentation.Slides.Count
    Dim pagenumber As Integer = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition
    Dim pptname As String = pptAppl.ActivePresentation.Name
    ' Label5 holds the page last published by Timer7, so a write happens only when the page
    ' changes.
    If Val(Me.Label5.Text) = pagenumber Then Exit Sub
    Me.Label5.Text = pagenumber
    Dim wshshell = CreateObject("WSCRIPT.SHELL")
    wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentppt", pptname, "REG_SZ")
    wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentpage", pagenumber, "REG_DWORD")
    wshshell.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentcount", pageCount, "REG_DWORD")
    wshshell = Nothing
    Call iniset.inifile("write", datapath, "MDBsettings", "currentppt", pptname)
    Call iniset.inifile("write", datapath, "MDBsettings", "currentpage", pagenumber)
    Call iniset.inifile("write", datapath, "MDBsettings", "currentcount", pageCount)
  End Sub

  ''' <summary>
  ''' Converts the clock part of a Date to seconds since midnight. For example, 0:02:30 gives 0·3600
  ''' + 2·60 + 30 = 150.
  ''' </summary>
  Function datatoint(ByVal nowtime As Date) As Integer
    '时间换算
    '返回换算值
    Return Hour(nowtime) * 3600 + Minute(nowtime) * 60 + Second(nowtime)
  End Function

End Class
