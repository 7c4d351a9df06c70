' Stand-in for Office's command bars (Microsoft.Office.Core), which no registry serves: only the
' members that the add-in and the stand-in PowerPoint program call.

Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoTriState
        msoTrue = -1
    End Enum

    Public Class CommandBars
        Private ReadOnly Bars As New List(Of CommandBar)

        Public Sub New(ByVal ParamArray Names() As String)
            For Each name In Names
                Bars.Add(New CommandBar(name))
            Next
        End Sub

        ''' <summary>By number from 1, or by name; one past the bars raises an error.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then Return Bars.Find(Function(b) b.Name = Index)
                Return Bars(Index - 1)
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls

        Friend Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class CommandBarControls
        Friend ReadOnly List As New List(Of CommandBarControl)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By number from 1, or by caption; a control that is not there raises an error.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                If Not TypeOf Index Is String Then Return List(Index - 1)
                Dim found = List.Find(Function(c) c.Caption = Index)
                If found Is Nothing Then Throw New ArgumentException("No control """ & Index & """ on this bar.")
                Return found
            End Get
        End Property

        ''' <summary>Adds a button; Before puts it at that place, from 1.</summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing) As CommandBarControl
            Dim button As New CommandBarButton(Me)
            If Before Is Nothing Then
                List.Add(button)
            Else
                List.Insert(Math.Min(CInt(Before) - 1, List.Count), button)
            End If
            Return button
        End Function
    End Class

    Public Class CommandBarControl
        Private ReadOnly Owner As CommandBarControls

        Public Property Caption As String = ""
        Public Property Visible As Boolean
        Public Property Parameter As String
        Public Property Tag As String

        Friend Sub New(ByVal Owner As CommandBarControls)
            Me.Owner = Owner
        End Sub

        Public Sub Delete()
            Owner.List.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Property FaceId As Integer

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal Owner As CommandBarControls)
            MyBase.New(Owner)
        End Sub

        ''' <summary>Clicks the button.</summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

End Namespace
