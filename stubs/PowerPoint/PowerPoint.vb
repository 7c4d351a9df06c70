' Stand-in PowerPoint program, the host of the add-in (PowerPoint itself is not rebuilt):
'   mono PowerPoint.exe <path of PPT.dll>
' records the add-in's folder as its installer does, loads the add-in through the runtime
' stand-in and carries out typed commands, one a line, from standard input on the UI thread.
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Hosts the add-in in place of PowerPoint: New records its folder under PPTandtime\pathget and
''' loads it, App.Closed unloads it once, and Main posts each line of standard input to the UI
''' thread, where Run prints a failing command's error instead of stopping.
''' </summary>
Public Class PowerPointHost
    Public ReadOnly App As New PowerPoint.Application
    Public AddIn As AddInBase

    Public Sub New(ByVal AddInPath As String, Optional ByVal Version As String = "16.0")
        Using key = Registry.CurrentUser.CreateSubKey("PPTandtime")
            key.SetValue("pathget", Path.GetDirectoryName(Path.GetFullPath(AddInPath)))
        End Using
        App.Version = Version
        AddHandler App.Closed, AddressOf Unload
        AddIn = AddInRuntime.Load(AddInPath, App)
    End Sub

    ''' <summary>Runs the add-in's Shutdown, once.</summary>
    Public Sub Unload()
        If AddIn Is Nothing Then Return
        AddInRuntime.Unload(AddIn)
        AddIn = Nothing
    End Sub

    Public Sub Execute(ByVal Line As String)
        Dim words = Line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return
        Select Case words(0)
            Case "open"
                App.Presentations.Open(words(1), CInt(words(2)))
            Case "show"
                App.Presentations(words(1)).RunSlideShow()
            Case "goto"
                App.Presentations(words(1)).SlideShowWindow.View.GotoSlide(CInt(words(2)))
            Case "menu"
                Dim controls = App.CommandBars("Slide Show").Controls
                For i = 1 To controls.Count
                    Console.WriteLine("Slide Show menu: " & controls(i).Caption)
                Next
            Case "click"
                CType(App.CommandBars("Slide Show").Controls(words(1)), CommandBarButton).Execute()
            Case "end"
                App.Presentations(words(1)).SlideShowWindow.View.Exit()
            Case "quit"
                App.Quit()
            Case Else
                Console.WriteLine("unknown command: " & Line)
        End Select
    End Sub

    <STAThread>
    Public Shared Sub Main(ByVal Args() As String)
        Dim host As New PowerPointHost(Args(0))
        AddHandler host.App.Closed, Sub() Environment.Exit(0)
        Dim ui As New Control()
        ui.CreateControl()
        Dim reader As New Thread(
            Sub()
                Dim line = Console.ReadLine()
                Do While line IsNot Nothing
                    ui.BeginInvoke(New Action(Of String)(AddressOf host.Run), line)
                    line = Console.ReadLine()
                Loop
                ui.BeginInvoke(New Action(Of String)(AddressOf host.Run), "quit")
            End Sub) With {.IsBackground = True}
        reader.Start()
        Application.Run()
    End Sub

    Private Sub Run(ByVal Line As String)
        Try
            Execute(Line)
        Catch ex As Exception
            Console.WriteLine(Line & ": " & ex.Message)
        End Try
    End Sub
End Class
