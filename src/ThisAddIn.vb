' Runs a PowerPoint add-in that ties the host Application's slide show events to the timers on a
' form. It passes state to other processes through values under HKEY_CURRENT_USER\PPTandtime and
' Software\MDBsettings. The constructor stores the factory, Initialize fetches the Application and
' builds the task pane collection, and OnShutdown disposes that collection. Startup stores the
' Application in pptAppl, calls addright_menu for versions 12.0 to 18.0 and shows myform1, and
' Shutdown undoes these steps. SlideShowBegin and SlideShowEnd use the count of open show windows
' and the meeting registry value to decide which of myform1's timers run. All four event handlers
' skip runtime errors through On Error Resume Next.
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Windows.Forms
Imports Microsoft.Office.Tools

''' <summary>
''' StartupObject marks this class as the add-in entry object, and the FullTrust demand requires
''' callers to hold full trust.
''' </summary>
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' This collection is created in InitializeControls, bracketed by BeginInitialization and
    ''' EndInitialization, and disposed in OnShutdown, so it is Nothing until Initialize has run.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' The field is WithEvents, so assigning it in Initialize is what attaches the SlideShowBegin
    ''' and SlideShowEnd handlers below.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Friend WithEvents Application As Global.Microsoft.Office.Interop.PowerPoint.Application

    ''' <summary>
    ''' The form is created when the add-in object is constructed, shown at Startup and closed at
    ''' Shutdown, and the show handlers switch its timers and reset its labels.
    ''' </summary>
    Dim myform1 As New Frm_tixing

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' This must be set here, because InitializeControls reads Globals.Factory to build the
        ' task pane collection.
        Globals.Factory = factory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Application and Globals.ThisAddIn are set before the Initialize* steps so that those
        ' steps and the later handlers can reach them.
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.PowerPoint.Application)(GetType(Global.Microsoft.Office.Interop.PowerPoint.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        ' The controls must exist before data binding, because BeginInitialization and
        ' EndInitialization call into CustomTaskPanes.
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which ThisAddIn_Startup below handles.
        Me.OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub InitializeDataBindings()
        ' BindToData runs between BeginInit and EndInit on the add-in and its pane collection, and
        ' EndInitialization closes them in reverse order.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeCachedData()
        ' Without a data host there is no cache to fill, and with one, cached members are filled
        ' only after the host reports its cache as initialized.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub BindToData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' These helpers call DataHost without a Nothing check, so they need a data host to be
        ' present.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeControls()
        ' The collection is built through the factory stored by the constructor, with Me as its
        ' owner.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub OnShutdown()
        ' The panes are disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub
 
    Private Sub ThisAddIn_Startup() Handles Me.Startup

        ' A failing statement is skipped and the next one runs, so a failed WScript.Shell creation
        ' or registry write does not stop the form from being shown.
        On Error Resume Next
        
            ' pptAppl is the reference that the other handlers read, and Shutdown clears it.
            pptAppl = Application
            '创建WscriptShell实例
            Dim pptWSH
            pptWSH = CreateObject("WSCRIPT.SHELL")

            '默认版本
            pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\dllname", 64, "REG_SZ")
            pptWSH = Nothing

            ' Version is compared as a string, so "12.0" through "18.0" call addright_menu, while
            ' any other value, such as "11.0", shows the unsupported message and the form is still
            ' shown afterwards.
            Select Case pptAppl.Version
                '没有07 2003=11.0 2002=10.0
                Case "18.0", "17.0", "16.0", "15.0", "14.0", "13.0", "12.0"
                    addright_menu()
                Case Else
                    MsgBox("不支持该版本，请与作者联系", , "计时时钟")
            End Select
            myform1.Show()


    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        On Error Resume Next

        ' This mirrors Startup, so only versions that called addright_menu call delright_menu.
        Select Case pptAppl.Version
            '没有07 2003=11.0 2002=10.0
            Case "18.0", "17.0", "16.0", "15.0", "14.0", "13.0", "12.0"
                '''''''''卸载菜单
                delright_menu()

            Case Else

        End Select
        myform1.Close()
        '创建WscriptShell实例
        Dim pptWSH
        pptWSH = CreateObject("WSCRIPT.SHELL")

        ' When Menu_ppt.handmode is 0, the four values are removed; deleting a value that is
        ' absent raises an error, which is skipped.
        If Menu_ppt.handmode = 0 Then

            '删除注册表
            pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\clockopen")
            pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
            pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
            pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
        End If

        pptWSH = Nothing

        '释放
        pptAppl = Nothing


    End Sub

    ''' <summary>
    ''' This handler records the presentation and position in the registry and starts pptclock.exe
    ''' when needed, then, if dllexist is true, uses meeting and the window count to decide whether
    ''' to start the timers.
    ''' </summary>
    Private Sub Application_SlideShowBegin(ByVal Wn As SlideShowWindow) Handles Application.SlideShowBegin
        On Error Resume Next

        Dim filename As String
        Dim k As String
        Dim pathname As String
        Dim filesize As Integer
        Dim returnvalue1 As Integer
        Dim meeting As Integer
        Dim handname As String
        Dim currentpage As Integer
        Dim showcount As Integer
        Dim currentcount As Integer

        ' The branches below depend on this count of open slide show windows. With meeting 0,
        ' only a count of 1 continues. Otherwise only a count of 2 reaches the registration check
        ' and the timer setup.
        showcount = pptAppl.SlideShowWindows.Count

        '获取page
        currentcount = pptAppl.ActivePresentation.Slides.Count
        ' If this read fails, currentpage keeps 0, and that 0 is what gets written to the registry
        ' later.
        currentpage = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition
        handname = pptAppl.ActivePresentation.Name


        '创建WscriptShell实例
        Dim pptWSH

        pptWSH = CreateObject("WSCRIPT.SHELL")

        pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\handname", handname, "REG_SZ")
        pptWSH = Nothing


        pathname = pathget()


        ' The launch branch runs when pptclock.exe is missing or not running; if it is missing,
        ' FileLen fails and filesize keeps 0.
        If Not Dir(pathname & "pptclock.exe") = ("") And IsFileRun(pathname & "pptclock.exe") Then

        Else

            filename = pathname & "pptclock.exe"
            filesize = FileLen(filename)

            ' The file is started only when its length equals getfilesize("left").
            If filesize = getfilesize("left") Then

                returnvalue1 = ShellExecute(0, "Open", pathname & "pptclock.exe", "", "", SW_SHOWNORMAL)

                ' ShellExecute returns 32 or less on failure, so Shell then tries to start the
                ' same file without taking focus.
                If returnvalue1 <= 32 Then

                    Shell(pathname & "pptclock.exe", AppWinStyle.NormalNoFocus)
                End If

            End If

        End If

        If dllexist() Then

            '创建WscriptShell实例
            pptWSH = CreateObject("WSCRIPT.SHELL")
            ' RegRead raises an error when the value is absent, so meeting then stays 0 and the
            ' single-show path is taken.
            meeting = pptWSH.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
            ' If this read fails, checkvalue keeps whatever value it held before.
            checkvalue = pptWSH.RegRead("HKEY_CURRENT_USER\PPTandtime\checkvalue")
            pptWSH = Nothing


            '创建WscriptShell实例
            pptWSH = CreateObject("WSCRIPT.SHELL")
            ' The page and count are stored as REG_DWORD values.
            pptWSH.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentppt", handname, "REG_SZ")
            pptWSH.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentpage", currentpage, "REG_DWORD")
            pptWSH.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentcount", currentcount, "REG_DWORD")

            pptWSH = Nothing

            '创建WscriptShell实例
            pptWSH = CreateObject("WSCRIPT.SHELL")

            pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\exitpptpd", 1, "REG_DWORD")
            pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\exitpagepd", 1, "REG_DWORD")
            pptWSH = Nothing
            ' For example, with meeting 1, a first show gives a count of 1, so meetname is
            ' written, Label5 is zeroed, Timer7 is enabled and the handler exits at the count-2
            ' test; a second show gives a count of 2, which turns Timer7 off and continues.
            If meeting = 0 Then

                If showcount > 1 Then
                    Exit Sub
                End If
            Else

                If showcount = 1 Then

                    pptWSH = CreateObject("WSCRIPT.SHELL")
                    pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\meetname", pptAppl.ActivePresentation.Name, "REG_SZ")

                    pptWSH = Nothing

                    myform1.Label5.Text = 0
                    myform1.Timer7.Enabled = True

                Else
                    myform1.Timer7.Enabled = False
                End If

                If Not showcount = 2 Then

                    Exit Sub

                End If

            End If

            ' Mid takes the first character, so an empty checkvalue gives "" and skips this block,
            ' and a block that is entered always leaves the handler before the registration check.
            If Mid(checkvalue, 1, 1) = "0" And getTimeData("read", pptAppl.ActivePresentation.Name) = False Then


                getfiletimenostart()

                pptWSH = CreateObject("WSCRIPT.SHELL")
                pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\pptname", pptAppl.ActivePresentation.Name, "REG_SZ")
                pptWSH = Nothing

                ' aaa is not set in this handler before this test, so it holds whatever an earlier
                ' call left, and only a True value switches from Timer5 to Timer6.
                If aaa = True Then

                    myform1.Label3.Text = 0
                    myform1.Timer5.Enabled = False
                    myform1.Timer6.Enabled = True
                    Exit Sub

                Else
                    Exit Sub
                End If


            End If
            '获取计时器数据文件
            k = pathname & "TimeData.db"
            '校验注册码
            aaa = Trim(iniset.inifile("readpart", k, "Serial", "register", "false"))

            ' The "register" entry in TimeData.db defaults to "false"; when it reads false, the
            ' MDBsettings register value is tried instead, and gameProcess runs only when both
            ' give False.
            If aaa = False Then
                pptWSH = CreateObject("WSCRIPT.SHELL")
                '判断注册码是否过期
                aaa = pptWSH.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register")
                pptWSH = Nothing
            End If
            If aaa = False Then

                gameProcess()

            End If

            pptWSH = CreateObject("WSCRIPT.SHELL")

            pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\pptname", pptAppl.ActivePresentation.Name, "REG_SZ")

            pptWSH = Nothing
            ' In the final state, Timer1 and Timer6 run, Timers 2 to 5 and Timer7 are stopped,
            ' Label2 is cleared and Label3 is zeroed.
            myform1.Label2.Text = ""
            myform1.Label3.Text = 0
            myform1.Timer1.Enabled = True
            myform1.Timer2.Enabled = False
            myform1.Timer3.Enabled = False
            myform1.Timer4.Enabled = False
            myform1.Timer5.Enabled = False
            myform1.Timer6.Enabled = True
            myform1.Timer7.Enabled = False

        End If



    End Sub

    ''' <summary>
    ''' This handler reverses SlideShowBegin's timer state when the count rules allow, clears the
    ''' per-show registry values, and may call ppt_exit.
    ''' </summary>
    Private Sub Application_SlideShowEnd(ByVal Pres As Presentation) Handles Application.SlideShowEnd
        On Error Resume Next
        Dim meeting As Integer
        Dim showcount As Integer
        ' The same count rules as at show start decide whether the timers are stopped. With
        ' meeting 0 and more than one window, or otherwise more than two, nothing below runs.
        showcount = pptAppl.SlideShowWindows.Count
        '创建WscriptShell实例
        Dim pptWSH

        pptWSH = CreateObject("WSCRIPT.SHELL")
        ' If this read fails, meeting stays 0 and the single-show rules apply.
        meeting = pptWSH.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        ' The presentation name written at show start is overwritten with 1.
        pptWSH.RegWrite("HKEY_CURRENT_USER\PPTandtime\handname", 1, "REG_SZ")
        pptWSH = Nothing
        If meeting = 0 Then

            If showcount > 1 Then

                Exit Sub

            End If

        Else

            ' For example, with meeting 1 and two windows, Timer6 is turned off, Timer7 is turned
            ' on and Label5 is zeroed; the stops below leave Timer7 untouched, so it keeps
            ' running.
            If showcount > 2 Then

                Exit Sub

            ElseIf showcount = 2 Then
                myform1.Label5.Text = 0
                myform1.Timer6.Enabled = False
                myform1.Timer7.Enabled = True

            Else
                myform1.Timer7.Enabled = False

            End If


        End If

        myform1.Timer1.Enabled = False
        myform1.Timer2.Enabled = False
        myform1.Timer5.Enabled = False
        myform1.Timer6.Enabled = False
        myform1.Label2.Text = ""
        myform1.Label3.Text = 0
        '创建WscriptShell实例
        pptWSH = CreateObject("WSCRIPT.SHELL")

        ' exitpagepd and meetname are removed only when showcount is 1, while the other values are
        ' removed whenever this point is reached.
        pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
        If showcount = 1 Then

            pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpagepd")
        End If

        pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
        pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\timershow")
        pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\timerpause")
        pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
        If showcount = 1 Then
            pptWSH.RegDelete("HKEY_CURRENT_USER\PPTandtime\meetname")

        End If
        pptWSH = Nothing

        ' ppt_exit runs only after the registry cleanup above, and only when EndEvent is 2,
        ' checkvalue starts with "1" and meeting is 0.
        If EndEvent = 2 And Mid(checkvalue, 1, 1) = "1" And meeting = 0 Then
            ppt_exit()
            Exit Sub
  
        End If

    End Sub
End Class
