Imports System.IO
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The commands that AutoCAD calls once it has loaded this plug-in. The download and migration
''' commands return their task so that the caller can wait for the awaited work to end.
''' </summary>
Public Class Commands

    <CommandMethod("UKIELAYERUPDATE")>
    Public Sub LayerUpdate()
        Using LayerUpdateForm As New FrontEndGUI
            LayerUpdateForm.ShowDialog()
        End Using
    End Sub

    <CommandMethod("UKIELAYERCOMPLIANCE")>
    Public Sub LayerCompliance()
        Using ComplianceForm As New UniclassChecker
            ComplianceForm.ShowDialog()
        End Using
    End Sub

    <CommandMethod("UKIEUPDATECACHEDUNICLASSTABLES")>
    Public Async Function UpdateCachedUniclassTables() As Task
        Directory.CreateDirectory(PrirorexUniclassConnect.LocalNBSTableLocation)
        Dim AllFetched As Boolean = Await PrirorexUniclassConnect.CreateAllTables(False, True)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & If(AllFetched, "Info: every NBS Uniclass table was downloaded to '" & PrirorexUniclassConnect.LocalNBSTableLocation & "'", "Error: one or more NBS Uniclass tables could not be downloaded") & vbLf)
    End Function

    <CommandMethod("UKIEMIGRATETOGG184")>
    Public Async Function MigrateToGG184() As Task
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        PrirorexUniclassConnect.UniclassTables = Await PrirorexUniclassConnect.Createtables(db, False, True, True)
        PrirorexModule.MigrateAllLayersToGG184()
    End Function
End Class
