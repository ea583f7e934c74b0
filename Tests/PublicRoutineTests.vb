Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports RALVOTIA
Imports SignInsertionTool.UKIESIGNER

Public Class PublicRoutineTests
    <Fact>
    Public Sub StylesAreListedAndLabelStylesFoundByName()
        Dim doc = OpenExample("Drawing.dwg")
        Using form As New FrontEndGUI
            Dim listing As New ArrayList
            form.ListRoot(doc, CivilDocument.GetCivilDocument(doc.Database).Styles, listing)
            ' ListRoot fills the ArrayList with StyleInfo records, point styles before label
            ' styles. Within one collection the stub lists styles in handle order, which fixes the
            ' expected sequence.
            Dim styles = listing.Cast(Of FrontEndGUI.StyleInfo).ToList()
            ' Label styles are reached through the nested LabelStylesRoot and PointLabelStylesRoot.
            Assert.Equal({"Standard", "Survey", "Point Number Only", "Elevation"}, styles.Select(Function(s) s.name))
            ' Parent is expected to hold the name of the collection property that led to the
            ' style, so the first record comes from PointStyles and the fourth from LabelStyles.
            Assert.Equal("PointStyles", styles(0).Parent)
            Assert.Equal("LabelStyles", styles(3).Parent)
            Assert.Equal("0.5", styles(0).paramValues("MarkerSize"))
            Assert.True(form.PointLabelStyleExists(CivilDocument.GetCivilDocument(doc.Database), "Elevation"))
            ' The stub's label style indexer throws ArgumentException for an unknown name, so this
            ' False case also requires the routine to keep that exception from escaping.
            Assert.False(form.PointLabelStyleExists(CivilDocument.GetCivilDocument(doc.Database), "Nothing Like It"))
        End Using
    End Sub

    <Fact>
    Public Sub BlockReferencesAreFlaggedAndErasedByName()
        Dim doc = OpenExample("Drawing.dwg")
        Dim sign As New SignInfo("R101", "R101", "", New List(Of String) From {"600"}, "mm", "Circular", IO.Path.Combine(Examples, "Data", "RoadSign", "UK", "DWG", "2D", "BASE-Regulatory.dwg"), 600, Nothing, True, Nothing)
        InsertBlockRecordIntoDrawing(sign, doc)
        InsertBlockIntoDrawing(doc, "R101", New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), 1)
        InsertBlockIntoDrawing(doc, "R101", New Autodesk.AutoCAD.Geometry.Point3d(5, 0, 0), 2)
        Assert.Equal(2, UpdateBlockReference(doc, "R101", True))
        ' A size equal to the sign's 600 gives -1.0 rather than a factor of 1, while 900 gives the
        ' ratio 900 / 600 = 1.5.
        Assert.Equal(-1.0, ScaleBlockRecord(doc, "R101", sign, "600"))
        Assert.Equal(1.5, ScaleBlockRecord(doc, "R101", sign, "900"))
        Assert.Equal(2, DeleteBlockRefs(doc, "R101", True))
        ' Erased references are not counted again, so a second delete by the same name finds
        ' nothing.
        Assert.Equal(0, DeleteBlockRefs(doc, "R101", True))
    End Sub

    <Fact>
    Public Sub AttributeTextIsSetOnAReferenceAndTheDefinitionCopiedOnce()
        Dim doc = OpenExample("Drawing.dwg")
        Dim sign As New SignInfo("R102_600", "R102", "", New List(Of String) From {"600"}, "mm", "Octagonal", IO.Path.Combine(Examples, "Data", "RoadSign", "UK", "DWG", "2D", "BASE-Regulatory.dwg"), 600, Nothing, True, Nothing)
        InsertBlockRecordIntoDrawing(sign, doc)
        ' Lists the entity ids of the R102_600 definition inside a transaction that is disposed
        ' without Commit, which changes nothing because it only reads.
        Dim definition = Function()
                             Using t = doc.Database.TransactionManager.StartTransaction()
                                 Dim blocks = DirectCast(t.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                                 Return DirectCast(t.GetObject(blocks("R102_600"), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).ToList()
                             End Using
                         End Function
        Dim firstCopy = definition()
        InsertBlockRecordIntoDrawing(sign, doc)
        ' Equal ids show that the second call reused the definition. A copy under Replace would
        ' erase the old entities and append new ones with new handles.
        Assert.Equal(firstCopy, definition())
        InsertBlockIntoDrawing(doc, "R102_600", New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0))
        Dim reference = ModelSpace(doc.Database).OfType(Of BlockReference).Single()
        ' The reference is expected to carry a single attribute, so the OTHER entry must be passed
        ' over without an error.
        UpdateAttributeValues(reference.ObjectId, New Dictionary(Of String, String) From {{"LEGEND", "HALT"}, {"OTHER", "x"}})
        Assert.Equal({"HALT"}, reference.AttributeCollection.Cast(Of ObjectId).Select(Function(i) DirectCast(i.GetObject(OpenMode.ForRead), AttributeReference).TextString))
    End Sub

    <Fact>
    Public Sub ALayersEntitiesAreCopiedWithAHatchsBoundary()
        Dim doc = OpenExample("Drawing.dwg")
        Dim before = ModelSpace(doc.Database).Count
        WblockLayerIN(IO.Path.Combine(Examples, "Kerbs.dwg"), "C-Ss_30_10_30-M_Kerbs")
        ' Everything past the count taken before the copy is treated as new, which assumes the
        ' copies are appended at the end of model space.
        Dim copied = ModelSpace(doc.Database).Skip(before).ToList()
        Assert.Equal({"Circle", "Hatch", "Line"}, copied.Select(Function(e) e.GetType().Name).OrderBy(Function(n) n))
        Dim hatch = copied.OfType(Of Hatch).Single()
        ' The hatch must point at the copied circle, not the source one. WblockCloneObjects remaps
        ' hatch associations through the IdMapping once all objects are copied.
        Assert.Equal(copied.OfType(Of Circle).Single().ObjectId, hatch.GetAssociatedObjectIds()(0))
        Assert.Contains("C-Ss_30_10_30-M_KerbOutlines", LayerNames(doc.Database))
    End Sub

    <Fact>
    Public Sub LayerReportsListEachRowWithNaForAnImportedLayer()
        ' Each row pairs an old and a new layer name with an action and a flag. An imported layer
        ' has no old name.
        Dim rows As New List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))) From {
            New KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))(New KeyValuePair(Of String, String)("C-OldKerbs", "C-Ss_30_10_30-M_Kerbs"), New KeyValuePair(Of String, Boolean)("Renamed", True)),
            New KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))(New KeyValuePair(Of String, String)("", "C-Co_80_35-M_Roads"), New KeyValuePair(Of String, Boolean)("Imported", False))}
        Using form As New FrontEndGUI
            form.TextBoxReportName.Text = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
            AnswerMessageBoxes(DialogResult.OK, Sub() form.CreateReports(rows, New List(Of String), False, True))
            Dim report = IO.File.ReadAllText(form.TextBoxReportName.Text)
            Assert.Matches(">C-OldKerbs</td>\s*<td[^>]*>C-Ss_30_10_30-M_Kerbs</td>\s*<td[^>]*>Renamed</td>\s*<td[^>]*>True</td>", report)
            ' The empty old name of the imported row is expected to appear as n/a.
            Assert.Matches(">n/a</td>\s*<td[^>]*>C-Co_80_35-M_Roads</td>\s*<td[^>]*>Imported</td>\s*<td[^>]*>False</td>", report)
        End Using
        Dim appended = IO.Path.GetTempFileName()
        Dim writer As New ReportWriter(appended)
        Call New PrirorexReports().AppendReport(New List(Of String) From {"Junk Layer", "temp_layer"}, writer)
        writer.HtmlEnd()
        ' The appended table is expected to start with a layername header, followed by one row per
        ' name in list order.
        Assert.Matches(">layername</b></td>\s*</tr>\s*<tr>\s*<td[^>]*>Junk Layer</td>\s*</tr>\s*<tr>\s*<td[^>]*>temp_layer</td>", IO.File.ReadAllText(appended))
    End Sub
End Class
