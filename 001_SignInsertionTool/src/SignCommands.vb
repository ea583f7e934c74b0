Imports Autodesk.AutoCAD.Runtime

''' <summary>The command that AutoCAD calls once it has loaded this plug-in.</summary>
Public Class SignCommands

    ''' <summary>
    ''' Shown modeless, as a palette form: the form hides itself while a point is picked and shows
    ''' itself again.
    ''' </summary>
    <CommandMethod("UKIESIGNS")>
    Public Sub ShowSignInsertionTool()
        Dim SignForm As New FrontEndSignGUI
        SignForm.Show()
    End Sub
End Class
