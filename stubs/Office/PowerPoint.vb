' Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint), which no registry
' serves: only the members that the add-in and the stand-in PowerPoint program call. It keeps
' presentations and slide shows in memory and prints a line for what PowerPoint would show.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Application
        ' PowerPoint runs as a single instance: New Application attaches to the one running.
        Private Shared Running As Application
        Private ReadOnly Host As Application
        Private Closing As Boolean
        Friend Active As Presentation

        Public Property Version As String = "16.0"
        Public ReadOnly Property Presentations As Presentations
        Public ReadOnly Property SlideShowWindows As SlideShowWindows
        Public ReadOnly Property CommandBars As CommandBars

        Public Event SlideShowBegin(ByVal Wn As SlideShowWindow)
        Public Event SlideShowEnd(ByVal Pres As Presentation)
        ''' <summary>Raised by Quit, for the program that loads the add-ins.</summary>
        Public Event Closed()

        Public Sub New()
            If Running Is Nothing Then
                Running = Me
                Host = Me
                Presentations = New Presentations(Me)
                SlideShowWindows = New SlideShowWindows()
                CommandBars = New CommandBars("Standard", "Formatting", "Slide Show")
            Else
                Host = Running
                Presentations = Host.Presentations
                SlideShowWindows = Host.SlideShowWindows
                CommandBars = Host.CommandBars
                Version = Host.Version
            End If
        End Sub

        ''' <summary>The presentation last opened or whose show last began or came to the front.</summary>
        Public ReadOnly Property ActivePresentation As Presentation
            Get
                Return Host.Active
            End Get
        End Property

        Friend Sub OnShowBegin(ByVal Wn As SlideShowWindow)
            SlideShowWindows.List.Add(Wn)
            Active = Wn.Presentation
            Console.WriteLine(Wn.Presentation.Name & ": slide show begins")
            RaiseEvent SlideShowBegin(Wn)
        End Sub

        ' The ending window is still counted while SlideShowEnd runs; then the show still running
        ' that began last comes to the front.
        Friend Sub OnShowEnd(ByVal Wn As SlideShowWindow)
            If Wn.Ended Then Return
            Wn.Ended = True
            Console.WriteLine(Wn.Presentation.Name & ": slide show ends")
            RaiseEvent SlideShowEnd(Wn.Presentation)
            SlideShowWindows.List.Remove(Wn)
            Wn.Presentation.Show = Nothing
            If SlideShowWindows.Count > 0 Then Active = SlideShowWindows(SlideShowWindows.Count).Presentation
        End Sub

        Public Sub Quit()
            If Host IsNot Me Then
                Host.Quit()
            ElseIf Not Closing Then
                Closing = True
                Do While Presentations.Count > 0
                    Presentations(Presentations.Count).Close()
                Loop
                Running = Nothing
                Console.WriteLine("PowerPoint closed")
                RaiseEvent Closed()
            End If
        End Sub
    End Class

    Public Class Presentations
        Private ReadOnly App As Application
        Friend ReadOnly List As New List(Of Presentation)

        Friend Sub New(ByVal App As Application)
            Me.App = App
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By number from 1, or by name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Presentation
            Get
                If TypeOf Index Is String Then Return List.Find(Function(p) p.Name = Index)
                Return List(Index - 1)
            End Get
        End Property

        ''' <summary>Opens a presentation of that many slides; the stand-in reads no file.</summary>
        Public Function Open(ByVal FileName As String, ByVal SlideCount As Integer) As Presentation
            Dim pres As New Presentation(App, FileName, SlideCount)
            List.Add(pres)
            App.Active = pres
            Return pres
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly App As Application
        Friend Show As SlideShowWindow

        Public ReadOnly Property Name As String
        Public ReadOnly Property Slides As Slides

        Friend Sub New(ByVal App As Application, ByVal Name As String, ByVal SlideCount As Integer)
            Me.App = App
            Me.Name = Name
            Slides = New Slides(SlideCount)
        End Sub

        Public ReadOnly Property SlideShowWindow As SlideShowWindow
            Get
                Return Show
            End Get
        End Property

        ''' <summary>Starts the slide show at slide 1, as SlideShowSettings.Run does.</summary>
        Public Function RunSlideShow() As SlideShowWindow
            If Show Is Nothing Then
                Show = New SlideShowWindow(App, Me)
                App.OnShowBegin(Show)
            End If
            Return Show
        End Function

        ''' <summary>Ends the show, if any, and closes without asking to save.</summary>
        Public Sub Close()
            If Not App.Presentations.List.Remove(Me) Then Return
            If Show IsNot Nothing Then Show.View.Exit()
            If App.Active Is Me Then App.Active = App.Presentations.List.LastOrDefault()
            Console.WriteLine(Name & " closed")
        End Sub
    End Class

    Public Class Slides
        Public ReadOnly Property Count As Integer

        Friend Sub New(ByVal Count As Integer)
            Me.Count = Count
        End Sub
    End Class

    Public Class SlideShowWindows
        Friend ReadOnly List As New List(Of SlideShowWindow)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As SlideShowWindow
            Get
                Return List(Index - 1)
            End Get
        End Property
    End Class

    Public Class SlideShowWindow
        Public ReadOnly Property Presentation As Presentation
        Public ReadOnly Property View As SlideShowView
        Friend Ended As Boolean

        Friend Sub New(ByVal App As Application, ByVal Presentation As Presentation)
            Me.Presentation = Presentation
            View = New SlideShowView(App, Me)
        End Sub
    End Class

    Public Class SlideShowView
        Private ReadOnly App As Application
        Private ReadOnly Window As SlideShowWindow

        Public ReadOnly Property CurrentShowPosition As Integer = 1

        Friend Sub New(ByVal App As Application, ByVal Window As SlideShowWindow)
            Me.App = App
            Me.Window = Window
        End Sub

        Public Sub GotoSlide(ByVal Index As Integer, Optional ByVal ResetSlide As MsoTriState = MsoTriState.msoTrue)
            If Index < 1 Or Index > Window.Presentation.Slides.Count Then Throw New ArgumentOutOfRangeException(NameOf(Index))
            If Index = _CurrentShowPosition Then Return
            _CurrentShowPosition = Index
            Console.WriteLine(Window.Presentation.Name & ": slide " & Index)
        End Sub

        Public Sub Last()
            GotoSlide(Window.Presentation.Slides.Count)
        End Sub

        ''' <summary>Ends the show, as Esc does.</summary>
        Public Sub [Exit]()
            App.OnShowEnd(Window)
        End Sub
    End Class

End Namespace
