''' <summary>
''' The add-in's globals, which VSTO's generated code holds: ThisAddIn sets both as it loads.
''' </summary>
Friend NotInheritable Class Globals
    Friend Shared Factory As Microsoft.Office.Tools.Factory
    Friend Shared ThisAddIn As ThisAddIn
End Class
