' Module-level helpers for a PowerPoint add-in that drives a separate pptclock.exe timer during
' slide shows. Settings are kept in the registry and in the TimeData.db file, and both stores are
' located through pathget. The "显示计时时钟" button is added to the Slide Show command bar, and
' showtime runs when it is pressed. The getfiletime family loads the shared public fields. The
' timer routines then read those fields to move between slides or end the show, and ppt_exit
' closes PowerPoint and ends the host application.
Imports System.Threading

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Reflection
Module Menu_ppt
    '**************************************
    '设置windows的常数
    '**************************************
    Public Const SW_SHOWNORMAL = 1
    '-2147483648的含义为只读，1073741824的含义为可读可写
    Private Const GENERIC_READ = &H80000000
    Private Const GENERIC_WRITE = &H40000000
    '设置打开的方式为打开已存在，或者说只有在文件存在的时候才能打开
    Private Const OPEN_EXISTING = 3
    '设置文件的属性为常规
    Private Const FILE_ATTRIBUTE_NORMAL = &H80
    ''' <summary>
    ''' CreateFile returns -1 when the open fails, and IsFileRun treats that result as "in use".
    ''' </summary>
    Private Const INVALID_HANDLE_VALUE = -1
    Private Const KEYEVENTF_KEYUP = &H2   '键盘动作松开键位
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal Scan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    ''' <summary>
    ''' PowerPoint instance used by the menu, slide-navigation and show-ending routines, so it must
    ''' be assigned before any of them is called.
    ''' </summary>
    Public pptAppl As PowerPoint.Application
    ''' <summary>
    ''' Receives the last button added in addright_menu through its Button property.
    ''' </summary>
    Public ButtonEvent As cbEvents
    Public NewButton As CommandBarButton
    ''' <summary>
    ''' Loaded by getfiletime from the registry, or from TimeData.db if the registry read fails.
    ''' </summary>
    Public Time_all As Date
    Public Time_three As Integer '定义计算分钟时间
    Public checkvalue As String
    ''' <summary>
    ''' Selects the end-of-time behaviour: Time_three_process jumps to the last slide only when this
    ''' is below 3.
    ''' </summary>
    Public EndEvent As Integer
    Public tellShowtittle As String
    Public tellShowtext As String
    ''' <summary>
    ''' Target slide for timer2_endEvent_three, where 0 or less means no jump.
    ''' </summary>
    Public lastpage As Integer
    Public aaa As Boolean
    '打开文件所调用的API函数
    '参数中的路径和文件名用ByVal定义也可以
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Declare Function MsgBoxEx Lib "user32" Alias "MessageBoxTimeoutA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, _
           ByVal wType As MsgBoxStyle, ByVal wlange As Integer, ByVal dwTimeout As Integer) As Integer
    Public Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, _
    ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As String, ByVal dwCreationDisposition As Integer, _
    ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    ' Lib "kernel32"/Lib "user32"/Lib "shell32.dll" 动态链接库
    Public Function IsFileRun(ByVal pFile As String) As Boolean
        '''获取文件Handle
        '''判断文件是否被使用
        Dim desiredAccess As Integer
        Dim lngReturnValue As Long

        desiredAccess = GENERIC_READ Or GENERIC_WRITE
        '设置文件为可读写
        lngReturnValue = CreateFile(pFile, _
         desiredAccess, _
         0, _
         vbNullString, _
         OPEN_EXISTING, _
         FILE_ATTRIBUTE_NORMAL, _
         0)

        ' True means CreateFile returned INVALID_HANDLE_VALUE, so the file could not be opened
        ' exclusively.
        IsFileRun = (lngReturnValue = INVALID_HANDLE_VALUE)
        CloseHandle(lngReturnValue)
    End Function

    ''' <summary>
    ''' Handler named in the button's Parameter. If the clock is running, it sets the timershow flag
    ''' in both TimeData.db and the registry. Otherwise it warns the user and tries to start the
    ''' clock.
    ''' </summary>
    Public Sub showtime()
        Dim pptrunpath As String
        Dim datapath As String
        Dim bRun As Boolean

        On Error Resume Next
        pptrunpath = pathget()
        datapath = pptrunpath & "TimeData.db"
        bRun = False

        ' bRun becomes True only when the executable exists and is locked by another process. A
        ' missing executable instead clears the exitpptpd registry value.
        If Dir((pptrunpath & "pptclock.exe"), vbNormal) <> "" Then
            If IsFileRun(pptrunpath & "pptclock.exe") Then bRun = True
        Else
            Dim shellobject

            shellobject = CreateObject("WSCRIPT.SHELL")
            shellobject.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
            shellobject = Nothing

        End If
        If bRun Then
            ' The flag is written to both stores because the readers in this module try the
            ' registry first and the file second.
            bRun = inifile("write", datapath, "timer", "timershow", True)
            Dim shellobject

            shellobject = CreateObject("WSCRIPT.SHELL")
            shellobject.RegWrite("HKEY_CURRENT_USER\PPTandtime\timershow", True, "REG_SZ")
            shellobject = Nothing


        Else
            Dim errmsgtime As String
            Dim filepath As String
            Dim clocklen As Integer
            errmsgtime = "工具属性，需计时程序随PPT程序一并运行" & vbCr & vbCr & _
                "pptclock.exe未运行或被杀毒软件禁用" & vbCr & vbCr & _
                "请退出放映打开时钟设置程序运行程序修复命令，再进行幻灯片演示" & vbCr & vbCr & _
                "还不显示时钟，请卸载后重新安装程序时不要安装在系统文件夹中" & vbCr & vbCr & _
                "可手动先选中应急模式，再进行幻灯片演示" & vbCr & vbCr & _
                "并在杀毒软件对pptclock.exe程序设置为白名单或添加信任"
            MsgBox(errmsgtime, vbOKOnly, "提示")
            filepath = pptrunpath & "pptclock.exe"
            ' The length of pptclock.exe must equal the value from getfilesize("left"), otherwise
            ' the clock is not launched.
            clocklen = FileLen(filepath)
            If clocklen = getfilesize("left") Then
                Dim retValue As Integer
                retValue = ShellExecute(0, "Open", pptrunpath & "pptclock.exe", "", "", SW_SHOWNORMAL)

                ' ShellExecute returns a value of 32 or less on failure, and in that case the
                ' executable is started directly with Shell as a fallback.
                If retValue <= 32 Then
                    Shell(pptrunpath & "pptclock.exe", AppWinStyle.NormalNoFocus)
                End If
            End If
        End If
        ' bRun is a local variable, so resetting it here has no effect after the procedure
        ' returns.
        bRun = False


    End Sub
    ''' <summary>
    ''' Removes the "显示计时时钟" control from each of the first 95 command bars. On Error Resume Next
    ''' skips bars that do not exist or have no such control. Looking a control up by caption
    ''' returns only the first match, so a single call removes at most one copy per bar.
    ''' </summary>
    Public Sub delright_menu()
        Dim j
        On Error Resume Next

        For j = 1 To 95
            pptAppl.CommandBars(j).Controls("显示计时时钟").Delete()
        Next j

    End Sub

    ''' <summary>
    ''' Rebuilds the slide-show context button and then starts the clock. delright_menu is called
    ''' twice so that a bar holding two copies of the button from earlier loads ends up with none
    ''' before the new one is added.
    ''' </summary>
    Public Sub addright_menu()
        Dim j As Integer, clocklen As Integer
        On Error Resume Next
        delright_menu()
        delright_menu()
        ButtonEvent = New cbEvents
        Dim retValue As Integer
        Dim Ret As String
        For j = 1 To 95
            Dim barName As String
            barName = pptAppl.CommandBars(j).Name
            ' Only the bar named "Slide Show" gets the button, placed at position 1 so that it is
            ' the first item.
            Select Case barName
              Case "Slide Show"
                NewButton = pptAppl.CommandBars(j).Controls.Add(MsoControlType.msoControlButton, , , 1)

                With NewButton
                    .Caption = "显示计时时钟"
                    .FaceId = 33
                    .Visible = True
                    .Parameter = "showtime" '设置要调用的宏
                    .Tag = "PPT计时时钟"
                End With
                ButtonEvent.Button = NewButton
            End Select
        Next j
        Dim pptrunpath As String
        pptrunpath = pathget()
        Ret = pptrunpath & "pptclock.exe"
        clocklen = FileLen(Ret)
        ' Clears any error left by FileLen, for example a missing executable, so that it does not
        ' linger in Err.
        Err.Clear()


        If clocklen = getfilesize("left") Then
            retValue = ShellExecute(0, "Open", pptrunpath & "pptclock.exe", "", "", SW_SHOWNORMAL)

            If retValue <= 32 Then
                Shell(pptrunpath & "pptclock.exe", AppWinStyle.NormalNoFocus)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads all eight shared settings from the registry. If any RegRead throws, every field is
    ''' reloaded from TimeData.db using the defaults shown here, which overwrites values that were
    ''' already read.
    ''' </summary>
    Public Sub getfiletime()
        Dim pptrunpathg As String
        Dim pptrunpaths As String

        pptrunpathg = pathget()
        pptrunpaths = pptrunpathg & "TimeData.db"

        Dim shellobject

        shellobject = CreateObject("WSCRIPT.SHELL")

        Try

            Time_all = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\Time_all")
            Time_three = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\Time_three")
            checkvalue = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\checkvalue")
            EndEvent = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\EndEvent")
            tellShowtittle = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\tellShowtittle")
            tellShowtext = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\tellShowtext")
            lastpage = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\lastpage")
            aaa = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register")
        Catch ex As Exception

            ' The time default is converted to a string for inifile, and the Trim result is
            ' converted back to Date when assigned.
            Time_all = Trim(inifile("readpart", pptrunpaths, "MDBsettings", "Time_all", CStr(#12:02:35 AM#)))
            Time_three = Val(inifile("readpart", pptrunpaths, "MDBsettings", "Time_three", "5"))
            checkvalue = Trim(inifile("readpart", pptrunpaths, "MDBsettings", "checkvalue", "01110000011011101111111110"))
            EndEvent = Val(inifile("readpart", pptrunpaths, "MDBsettings", "EndEvent", "1"))
            tellShowtittle = Trim(inifile("readpart", pptrunpaths, "MDBsettings", "tellShowtittle", "计时时钟"))
            tellShowtext = Trim(inifile("readpart", pptrunpaths, "MDBsettings", "tellShowtext", "时间到!"))
            lastpage = Val(inifile("readpart", pptrunpaths, "MDBsettings", "lastpage", "0"))
            aaa = Trim(inifile("readpart", pptrunpaths, "Serial", "register", "false"))

        End Try

        shellobject = Nothing
    End Sub

    ''' <summary>
    ''' Sets fixed default settings without reading the stored ones; unlike getfiletime's fallback,
    ''' EndEvent defaults to 0 here. Only the register flag is read, from the registry first and
    ''' from TimeData.db when Err shows that the registry read failed.
    ''' </summary>
    Public Sub getfiletimenostart()
        Dim pptrunpathg As String
        Dim pptrunpaths As String

        On Error Resume Next

        pptrunpathg = pathget()
        pptrunpaths = pptrunpathg & "TimeData.db"

        Time_all = #12:02:35 AM#
        Time_three = 5
        checkvalue = "01110000011011101111111110"
        EndEvent = 0
        tellShowtittle = "计时时钟"
        tellShowtext = "时间到!"
        lastpage = 0
        Err.Clear()
        Dim shellobject
        shellobject = CreateObject("WSCRIPT.SHELL")
        aaa = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register")
        shellobject = Nothing
        If Err.Number <> 0 Then
            aaa = Trim(inifile("readpart", pptrunpaths, "Serial", "register", "false"))
        End If

    End Sub

    ''' <summary>
    ''' Refreshes only Time_three and EndEvent from the registry. If a read fails, On Error Resume
    ''' Next leaves that field at its previous value.
    ''' </summary>
    Public Sub getnewtime()
        On Error Resume Next

        Dim shellobject

        shellobject = CreateObject("WSCRIPT.SHELL")

        Time_three = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\Time_three")
        EndEvent = shellobject.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\EndEvent")

        shellobject = Nothing

    End Sub

    ''' <summary>
    ''' Shows the registration notice with the machine code. The code comes from the registry, or
    ''' from TimeData.db when the registry value is shorter than 2 characters, which includes the
    ''' empty result of a failed read.
    ''' </summary>
    Public Sub gameProcess()
        Dim ssno As String
        Dim ssdata As String
        Dim strs As String
        Dim dataFile As String

        On Error Resume Next
        dataFile = pathget()
        strs = dataFile & "TimeData.db"

        Dim shellobject
        shellobject = CreateObject("WSCRIPT.SHELL")

        ssno = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\Serial")
        shellobject = Nothing

        If Len(ssno) < 2 Then
            ssno = Trim(inifile("readpart", strs, "Serial", "Serial", ""))
        End If

        ssdata = "有注册U盘请插入，单机版请注册" & vbCr & vbCr & _
       "单机机器码：" & ssno & vbCr & vbCr & _
       "作    者：张三 " & vbCr & vbCr & _
         "电话：000-0000-0000" & vbCr & vbCr & _
         "邮箱：sales@mail.example" & vbCr & vbCr & _
              "单机版40元/个，仅一台电脑使用" & vbCr & vbCr & _
              "U盘版120元/个，插入U盘可在任意电脑上使用" & vbCr & vbCr & _
              "企业版400元/个，可在授权电脑上同时使用" & vbCr & vbCr & _
              "未注册前3页可单页计时，演示超3分钟自动退出"
        MsgBox(ssdata, vbOKOnly, "注册提醒")
    End Sub

    ''' <summary>
    ''' Returns the install folder with a trailing backslash, which callers rely on when they append
    ''' file names. It prefers the pathget registry value. If that read throws, it uses the add-in's
    ''' Manifest value with the first 8 and last 16 characters removed. For example, a 50-character
    ''' value yields characters 9 to 34.
    ''' </summary>
    Public Function pathget() As String
        Dim shellobject
        Dim pathget1 As String
        shellobject = CreateObject("WSCRIPT.SHELL")
        Try
            pathget1 = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\pathget")
        Catch ex As Exception
            Dim manifestKey As String = "HKEY_CURRENT_USER\Software\Microsoft\Office\PowerPoint\Addins\PPTTimer64\Manifest"

            pathget1 = shellobject.RegRead(manifestKey)
            pathget1 = Mid(pathget1, 9, Len(pathget1) - 8 - 16)
        End Try

        If Right(pathget1, 1) <> "\" Then
            pathget1 = pathget1 & "\"
        End If
        shellobject = Nothing

        Return pathget1
    End Function
    ''' <summary>
    ''' Reads the named numeric entry from the Serial section of TimeData.db, and falls back to the
    ''' same-named registry value when the result is below 100. The value is then divided by 3 and
    ''' offset. For example, a stored 300 gives CInt(100 + 511237) = 511337, and a value left at 0
    ''' gives 511237.
    ''' </summary>
    Public Function getfilesize(ByVal filename As String) As Integer
        On Error Resume Next

        Dim file_size As Integer
        Dim dataFile, dataFiles As String
        dataFile = pathget()
        dataFiles = dataFile & "TimeData.db"
        file_size = inifile("readpart", dataFiles, "Serial", filename, "0")
        If file_size < 100 Then
            Dim shellobject
            shellobject = CreateObject("WSCRIPT.SHELL")
            file_size = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\" & filename)
            shellobject = Nothing
        End If
        file_size = CInt(file_size / 3 + 511237)
        Return file_size
    End Function
    ''' <summary>
    ''' Returns True only if all five listed files exist in the install folder, and shows a single
    ''' message if any of them is missing.
    ''' </summary>
    Public Function dllexist() As Boolean
        Dim ss As Boolean
        Dim path As String
        ss = True
        path = pathget()
        If Dir(path + "scrrun.dll", vbNormal) = "" Then
            ss = False
        End If
        If Dir(path + "testData.db", vbNormal) = "" Then
            ss = False
        End If
        If Dir(path + "pptclock.exe", vbNormal) = "" Then
            ss = False
        End If
        If Dir(path + "TimeData.db", vbNormal) = "" Then
            ss = False
        End If
        If Dir(path + "PPT时钟设置.exe", vbNormal) = "" Then
            ss = False
        End If
        If ss = False Then
            MsgBox("请保持程序的完整")

        End If
        Return ss
    End Function
    ''' <summary>
    ''' Maintains a comma-separated list of file names under the "file" key of the "flieall" section
    ''' in TimeData.db. "write" appends newfile without checking for duplicates. "del" rebuilds the
    ''' list without any entry equal to newfile, so deleting "a" from "a,b,a" leaves "b". Only
    ''' "read" can return True, when an exact match exists.
    ''' </summary>
    Public Function getTimeData(ByVal write_read_del As String, ByVal newfile As String) As Boolean
        Dim dElem As Object, fgetsavedata As Boolean = False
        On Error Resume Next
        Dim filestrin, stmp As String, icounter As Integer
        Dim filelist As String = ""
        Dim dataFile As String
        dataFile = pathget()
        stmp = dataFile & "TimeData.db"
        Select Case write_read_del

            Case "write"
                filestrin = Trim(inifile("readpart", stmp, "flieall", "file", ""))

                If filestrin = "" Then
                    filestrin = newfile
                Else
                    filestrin = filestrin & "," & newfile
                End If

                filestrin = inifile("write", stmp, "flieall", "file", filestrin)

            Case "del"
                filestrin = Trim(inifile("readpart", stmp, "flieall", "file", ""))
                If filestrin = "" Then
                    filelist = ""
                Else
                    dElem = Split(filestrin, ",")
                    For icounter = 0 To UBound(dElem)
                        If dElem(icounter) = newfile Then
                            filelist = filelist
                        Else
                            ' The IIf avoids a leading comma when the first entry kept is added to
                            ' the list.
                            filelist = IIf(Len(filelist) <> 0, filelist & "," & dElem(icounter), dElem(icounter))
                        End If
                    Next icounter
                End If

                filestrin = inifile("write", stmp, "flieall", "file", filelist)

            Case "read"
                filelist = Trim(inifile("readpart", stmp, "flieall", "file", ""))

                dElem = Split(filelist, ",")

                For icounter = 0 To UBound(dElem)
                    If newfile = dElem(icounter) Then
                        fgetsavedata = True
                        Exit For
                    End If
                Next icounter
        End Select


        Return fgetsavedata
    End Function

    ''' <summary>
    ''' Returns the registry handmode value, or 0 when the value is missing, because the error is
    ''' resumed and the initial 0 is kept.
    ''' </summary>
    Public Function handmode() As Integer
        On Error Resume Next
        Err.Clear()

        handmode = 0

        Dim shellobject

        shellobject = CreateObject("WSCRIPT.SHELL")
        handmode = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\handmode")
        shellobject = Nothing

    End Function

    ''' <summary>
    ''' Pads the text for display. Text shorter than 6 characters gets two spaces on each side. All
    ''' text is then prefixed with spaces and a carriage return and followed by four spaces, so "Hi"
    ''' becomes "  " &amp; vbCr &amp; "    Hi      ".
    ''' </summary>
    Public Function Showtext_new(ByVal Showtext As String) As String
        If Len(Showtext) < 6 Then
            Showtext_new = "  " & Showtext & "  "
        Else
            Showtext_new = Showtext
        End If
        Showtext_new = "  " & vbCr & "  " & Showtext_new & "    "
    End Function

    Public Sub Time_three_process()
        If EndEvent < 3 Then
            pptAppl.ActivePresentation.SlideShowWindow.View.Last()
        End If
    End Sub

    ''' <summary>
    ''' Ends the slide shows. With meeting 0 or unreadable, every show window is exited. Otherwise
    ''' only shows whose presentation name differs from the meetname registry value are exited. The
    ''' loop counts down because each exit removes a window from the collection.
    ''' </summary>
    Public Sub timer2_endEvent_one()
        Dim x As Integer
        Dim meeting As Integer

        On Error Resume Next
        Err.Clear()
        Dim shellobject
        shellobject = CreateObject("WSCRIPT.SHELL")
        ' A missing value leaves meeting at 0.
        meeting = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        shellobject = Nothing

        If meeting = 0 Then

            For x = pptAppl.SlideShowWindows.Count To 1 Step -1

                pptAppl.SlideShowWindows(x).View.Exit()

            Next x

        Else
            Dim meetname As String
            Err.Clear()
            shellobject = CreateObject("WSCRIPT.SHELL")
            meetname = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\meetname")
            shellobject = Nothing

            For x = pptAppl.SlideShowWindows.Count To 1 Step -1

                If pptAppl.SlideShowWindows(x).Presentation.Name <> meetname Then
                    pptAppl.SlideShowWindows(x).View.Exit()

                End If

            Next x

        End If

    End Sub
    ''' <summary>
    ''' Works like timer2_endEvent_one, except that with meeting 0 it sends one Esc key press and
    ''' release per open show window instead of calling View.Exit. The keys go to whichever window
    ''' has the keyboard focus.
    ''' </summary>
    Public Sub timer2_endEvent_two()

        Dim x As Integer
        Dim meeting As Integer

        On Error Resume Next
        Err.Clear()
        Dim shellobject
        shellobject = CreateObject("WSCRIPT.SHELL")
        meeting = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        shellobject = Nothing


        If meeting = 0 Then

            For x = pptAppl.SlideShowWindows.Count To 1 Step -1

                ' esc = 关闭幻灯片放映窗口
                keybd_event(27, 0, 0, 0)
                keybd_event(27, 0, KEYEVENTF_KEYUP, 0)
            Next x
        Else
            Dim meetname As String
            Err.Clear()

            shellobject = CreateObject("WSCRIPT.SHELL")
            meetname = shellobject.RegRead("HKEY_CURRENT_USER\PPTandtime\meetname")
            shellobject = Nothing

            For x = pptAppl.SlideShowWindows.Count To 1 Step -1

                If pptAppl.SlideShowWindows(x).Presentation.Name <> meetname Then
                    pptAppl.SlideShowWindows(x).View.Exit()

                End If
            Next x

        End If
    End Sub
    ''' <summary>
    ''' Jumps to slide lastpage when it is positive, clamped to the slide count. For example,
    ''' lastpage 12 in a 10-slide deck goes to slide 10.
    ''' </summary>
    Public Sub timer2_endEvent_three()
        Dim pagecount As Integer
        Dim pagecur As Integer
        If lastpage > 0 Then
            pagecount = pptAppl.ActivePresentation.Slides.Count
            pagecur = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition

            If lastpage < pagecount Then
                pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(lastpage, MsoTriState.msoTrue)

            End If
            If lastpage >= pagecount Then
                pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(pagecount, MsoTriState.msoTrue)

            End If


        End If
    End Sub

    ''' <summary>
    ''' Advances the show by one slide and wraps from the last slide back to slide 1, so slide 8 of
    ''' 8 goes to slide 1.
    ''' </summary>
    Public Sub timer5_process()
        Dim pagecur As Integer
        Dim pagecount As Integer
        pagecur = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition
        pagecount = pptAppl.ActivePresentation.Slides.Count
        If pagecur < pagecount Then
            pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(pagecur + 1, MsoTriState.msoTrue)

        Else

            pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(1, MsoTriState.msoTrue)
        End If
    End Sub


    ''' <summary>
    ''' Deletes the clockopen registry value, then closes every presentation held by the Application
    ''' object, counting down as each close shrinks the collection. It then quits PowerPoint, waits
    ''' 300 ms and ends the Windows Forms message loop.
    ''' </summary>
    Public Sub ppt_exit()
        Dim objPPT As PowerPoint.Application
        Dim i As Integer

        On Error Resume Next
        Dim shellobject
        shellobject = CreateObject("WSCRIPT.SHELL")
        shellobject.RegDelete("HKEY_CURRENT_USER\PPTandtime\clockopen")
        shellobject = Nothing

        objPPT = New PowerPoint.Application
        For i = objPPT.Presentations.Count To 1 Step -1

            objPPT.Presentations(i).Close()

        Next i
        objPPT.Quit()
        objPPT = Nothing
        Thread.Sleep(300)

        System.Windows.Forms.Application.Exit()

    End Sub

End Module
