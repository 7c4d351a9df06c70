Imports Microsoft.Office.Core
''' <summary>
''' Holds the "显示计时时钟" button; its Click runs showtime, the macro that the button's Parameter names.
''' </summary>
Public Class cbEvents
    Public WithEvents Button As CommandBarButton

    Private Sub Button_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles Button.Click
        showtime()
    End Sub
End Class
