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
            Dim styles = listing.Cast(Of FrontEndGUI.StyleInfo).ToList()
            Assert.Equal({"Standard", "Survey"}, styles.Select(Function(s) s.name))
            Assert.Equal("PointStyles", styles(0).Parent)
            Assert.Equal("0.5", styles(0).paramValues("MarkerSize"))
            Assert.True(form.PointLabelStyleExists(CivilDocument.GetCivilDocument(doc.Database), "Elevation"))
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
        Assert.Equal(-1.0, ScaleBlockRecord(doc, "R101", sign, "600"))
        Assert.Equal(1.5, ScaleBlockRecord(doc, "R101", sign, "900"))
        Assert.Equal(2, DeleteBlockRefs(doc, "R101", True))
        Assert.Equal(0, DeleteBlockRefs(doc, "R101", True))
    End Sub
End Class
