Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Starts the stand-in PowerPoint with the add-in from the test's folder, its install folder;
''' closes and records the add-in's message boxes; leaves no registry values or data behind.
''' </summary>
Public MustInherit Class AddInTest
    Implements IDisposable

    Protected Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Protected Shared ReadOnly DataPath As String = Path.Combine(Folder, "TimeData.db")
    Private ReadOnly SavedData As String = File.ReadAllText(DataPath)
    Protected Host As PowerPointHost
    ''' <summary>Each box the add-in showed, as "caption: text".</summary>
    Protected ReadOnly Boxes As New List(Of String)
    Private WithEvents Closer As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}

    ''' <summary>
    ''' ppt_exit calls Application.Exit, which sends a quit message to the thread of WinForms' first
    ''' window: that window is made on a thread of its own, so that no test's thread gets it.
    ''' </summary>
    Shared Sub New()
        Dim first As New Thread(Sub() Call New Control().CreateControl())
        first.Start()
        first.Join()
    End Sub

    Protected Sub Start(Optional ByVal Version As String = "16.0")
        ' Each start is a new PowerPoint process, so the add-in's module state starts empty.
        checkvalue = Nothing
        EndEvent = 0
        Host = New PowerPointHost(Path.Combine(Folder, "PPT.dll"), Version)
    End Sub

    Protected Sub Run(ByVal ParamArray Lines() As String)
        For Each line In Lines
            Host.Execute(line)
        Next
    End Sub

    ''' <summary>Pumps the UI thread until the condition holds; False after the time-out.</summary>
    Protected Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Double = 8) As Boolean
        Dim deadline = DateTime.Now.AddSeconds(Seconds)
        Do Until Condition()
            If DateTime.Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    Protected Shared Function Form() As Frm_tixing
        Return Application.OpenForms.OfType(Of Frm_tixing)().FirstOrDefault()
    End Function

    Protected Shared Function Reg(ByVal Key As String, ByVal Name As String) As Object
        Return Registry.GetValue("HKEY_CURRENT_USER\" & Key, Name, Nothing)
    End Function

    Protected Shared Sub SetReg(ByVal Key As String, ByVal Name As String, ByVal Value As Object)
        Registry.SetValue("HKEY_CURRENT_USER\" & Key, Name, Value)
    End Sub

    Protected Shared Function Ini(ByVal Section As String, ByVal Key As String) As String
        Return iniset.inifile("readpart", DataPath, Section, Key, Nothing)
    End Function

    Protected Shared Sub SetIni(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        iniset.inifile("write", DataPath, Section, Key, Value)
    End Sub

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Boxes.Add(box.Text & ": " & box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host?.App.Quit()
        Closer.Dispose()
        File.WriteAllText(DataPath, SavedData)
        Registry.CurrentUser.DeleteSubKeyTree("PPTandtime", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\MDBsettings", False)
    End Sub
End Class
