Imports System.IO
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The commands that AutoCAD calls once it has loaded this plug-in. The download and migration
''' commands are Async Subs: AutoCAD's message loop runs their awaited work after they return.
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
    Public Async Sub UpdateCachedUniclassTables()
        Directory.CreateDirectory(PrirorexUniclassConnect.LocalNBSTableLocation)
        Dim AllFetched As Boolean = Await PrirorexUniclassConnect.CreateAllTables(False, True)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & If(AllFetched, "Info: every NBS Uniclass table was downloaded to '" & PrirorexUniclassConnect.LocalNBSTableLocation & "'", "Error: one or more NBS Uniclass tables could not be downloaded") & vbLf)
    End Sub

    <CommandMethod("UKIEMIGRATETOGG184")>
    Public Async Sub MigrateToGG184()
        Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        PrirorexUniclassConnect.UniclassTables = Await PrirorexUniclassConnect.Createtables(db, False, True, True)
        PrirorexModule.MigrateAllLayersToGG184()
    End Sub
End Class
