Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Settings
Imports RALVOTIA

Public Class LayerUpdateTests
    ''' <summary>
    ''' Opens a fresh drawing, points the table folder at an empty path, sets the report path, the
    ''' optional format and the update flag, then clicks the main button answering Yes to every box.
    ''' </summary>
    Private Function RunProcess(updateDrawing As Boolean, Optional format As Func(Of FrontEndGUI, RadioButton) = Nothing) As KeyValuePair(Of Autodesk.AutoCAD.ApplicationServices.Document, String)
        Dim doc = OpenExample("Drawing.dwg")
        PrirorexUniclassConnect.LocalNBSTableLocation = IO.Path.Combine(IO.Path.GetTempPath(), "no-tables")
        Dim report = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".html")
        Using form As New FrontEndGUI
            form.Show()
            form.TextBoxReportName.Text = report
            ' The function picks which format radio button to check; Nothing leaves the form's
            ' default format.
            If format IsNot Nothing Then format(form).Checked = True
            form.CheckBoxUpdateDrawing.Checked = updateDrawing
            AnswerMessageBoxes(DialogResult.Yes, Sub() form.ButtonLightsCameraAction.PerformClick())
            ' The report name is read back after the click because the form can change it, giving
            ' .txt for Text and .xls for Excel.
            report = form.TextBoxReportName.Text
        End Using
        Return New KeyValuePair(Of Autodesk.AutoCAD.ApplicationServices.Document, String)(doc, report)
    End Function

    <Fact>
    Public Sub TheTemplatesStandardIsDetectedWhenTheFormOpens()
        OpenExample("Drawing.dwg")
        Using form As New FrontEndGUI
            form.Show()
            Assert.Equal("Template.dwt", form.TextBoxTemplate.Text)
            Assert.Equal("Source Template (currently NBS Uniclass based)", form.GroupBoxTemplate.Text)
            Assert.True(form.RadioButtonUniclass.Checked)
            Assert.False(form.CheckBoxGG184.Enabled)
            ' Tag gets the full path and Text the file name; both are set, and the label still
            ' says Uniclass for this drawing.
            form.TextBoxTemplate.Tag = IO.Path.Combine(Examples, "Drawing.dwg")
            form.TextBoxTemplate.Text = "Drawing.dwg"
            Assert.Equal("Source Template (currently NBS Uniclass based)", form.GroupBoxTemplate.Text)
            ' Picking PDF renames the report so it ends "LayerReport.pdf".
            form.RadioButtonPDF.Checked = True
            Assert.EndsWith("LayerReport.pdf", form.TextBoxReportName.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ProcessUpdatesTheDrawingToTheTemplateAndReportsIt()
        Dim result = RunProcess(True)
        Dim db = result.Key.Database
        Dim names = LayerNames(db)
        ' Renamed by handle match, by object default, as a modified variant and as legacy.
        Assert.Contains("C-Ac_15_75_45-M_GeologicalConcrete", names)
        Assert.DoesNotContain("C-Ac1575-M-GeologicalConcrete", names)
        Assert.Contains("C-EF_30_10-M_Surfaces", names)
        Assert.DoesNotContain("OLD-Surfaces", names)
        Assert.Contains("C-Ss_50_30-M_Alignments-Existing", names)
        Assert.Contains("C-Ss_30_10_30-M_KerbsLegacy", names)
        ' Added from the template with its properties; unused non-compliant layers purged, used ones kept.
        Assert.Contains("C-Co_80_35-M_Roads", names)
        ' 70 is the LineWeight value for 0.70 mm, copied from the template layer.
        Assert.Equal(70, CInt(Layer(db, "C-Co_80_35-M_Roads").LineWeight))
        Assert.Equal("8", Layer(db, "C-Ac_15_75_45-M_GeologicalConcrete").Color.ToString())
        Assert.DoesNotContain("Junk Layer", names)
        Assert.DoesNotContain("C-Ss1234-M-Drains", names)
        Assert.Contains("Old Walls", names)
        ' Every model-space entity still sits on an existing layer, which shows purging removed
        ' only unused layers.
        Assert.All(ModelSpace(db), Sub(e) Assert.Contains(e.Layer, names))
        ' Object defaults, entities and filters follow the template.
        Dim settings = CivilDocument.GetCivilDocument(db).Settings.DrawingSettings.ObjectLayerSettings
        Assert.Equal("C-Ss_50_30-M_Alignments", settings.GetObjectLayerSetting(SettingsObjectLayerType.Alignment).LayerName)
        Assert.Equal("C-SL_80_35_44-M_JunctionWizardJunctions", settings.GetObjectLayerSetting(SettingsObjectLayerType.Intersection).LayerName)
        ' DXF group code 8 is the layer name; two entities must now be on the alignment layer.
        Dim onAlignments = result.Key.Editor.SelectAll(New Autodesk.AutoCAD.EditorInput.SelectionFilter({New TypedValue(8, "C-Ss_50_30-M_Alignments")}))
        Assert.Equal(2, onAlignments.Value.Count)
        Dim filters = db.LayerFilters.Root.NestedFilters.Cast(Of Autodesk.AutoCAD.LayerManager.LayerFilter).ToList()
        Assert.Equal({"UKIE", "Annotation"}, filters.Select(Function(f) f.Name))
        ' The first filter keeps its name expression and its two nested filters, in template
        ' order.
        Assert.Equal("NAME==""C-*""", filters(0).FilterExpression)
        Assert.Equal({"Signs", "Alignments"}, filters(0).NestedFilters.Cast(Of Autodesk.AutoCAD.LayerManager.LayerFilter).Select(Function(f) f.Name))
        Dim report = IO.File.ReadAllText(result.Value)
        Assert.Contains("Changes made to Layers in", report)
        ' The exact cell markup that ReportWriter.RenderTd writes with its default arguments:
        ' left, top, colspan and rowspan 1, and no width or colour.
        Assert.Contains("<td align='left' valign='top' colspan='1' rowspan='1'>C-Ac1575-M-GeologicalConcrete</td>", report)
        ' The purge count is written in square brackets.
        Assert.Contains("Purged layers [3]", report)
    End Sub

    <Fact>
    Public Sub ARenameOntoATakenNameIsReportedAsFailed()
        Dim doc = OpenExample("Drawing.dwg")
        ' The target is given in lower case while "C-Ss_50-M_Alignments" already exists; since
        ' names are compared without regard to case, the rename must fail.
        Dim rename As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("OLD-Surfaces", "c-ss_50-m_alignments")}
        ' Single takes the one result, and its inner pair's Value is the success flag, here False.
        Assert.False(PrirorexModule.ProcessLayers(doc, "Rename", rename, New List(Of TransposedLayer), False).Single().Value.Value)
        Dim names = LayerNames(doc.Database)
        Assert.Single(names, Function(n) n.Equals("C-Ss_50-M_Alignments", StringComparison.OrdinalIgnoreCase))
        Assert.Contains("OLD-Surfaces", names)
    End Sub

    <Fact>
    Public Sub TheHandleMatchFindsALayerWrittenAfterEntities()
        ' Enough entities before the layer to reach its handle if they were numbered first.
        Dim drawing = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dwg")
        IO.File.WriteAllLines(drawing, Enumerable.Repeat("ENTITY|type=Line|layer=C-Ac1575-M-GeologicalConcrete", 8).Concat({"LAYER|handle=20|name=C-Ac1575-M-GeologicalConcrete"}))
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(drawing)
        Dim template As New Database(False, True)
        template.ReadDwgFile(IO.Path.Combine(Examples, "Template.dwt"), IO.FileShare.Read, True, "")
        ' The mapping table comes from the embedded handle resource, and the template's layers
        ' give the new names; the result pairs each old name with its new one.
        Dim renames = PrirorexModule.ChangeLayersThatMatch(doc, PrirorexModule.CreateArrayFromLayerMappingTable(RALVOTIA.My.Resources.UKIE_Layer_Handles), PrirorexModule.DWGLayerClass(template, False), False)
        Assert.Equal(New KeyValuePair(Of String, String)("C-Ac1575-M-GeologicalConcrete", "C-Ac_15_75_45-M_GeologicalConcrete"), renames.Single())
    End Sub

    <Fact>
    Public Sub ProcessWithoutUpdatesLeavesTheDrawingAndProposesTheChanges()
        Dim result = RunProcess(False)
        Dim original As New Database(False, True)
        original.ReadDwgFile(IO.Path.Combine(Examples, "Drawing.dwg"), IO.FileShare.Read, True, "")
        ' Without updates, the layer names and the filter count match a fresh read of the
        ' unchanged example.
        Assert.Equal(LayerNames(original), LayerNames(result.Key.Database))
        Assert.Equal(original.LayerFilters.Root.NestedFilters.Count, result.Key.Database.LayerFilters.Root.NestedFilters.Count)
        Dim report = IO.File.ReadAllText(result.Value)
        Assert.Contains("Proposed updates to Layers in", report)
        Assert.Contains("C-Ss_30_10_30-M_KerbsLegacy", report)
    End Sub

    <Fact>
    Public Sub EachReportFormatWritesAFileOfThatKind()
        Dim pdf = PdfText(RunProcess(True, Function(f) f.RadioButtonPDF).Value)
        Assert.Contains("Changes made to Layers in", pdf)
        Assert.Contains("C-Ac_15_75_45-M_GeologicalConcrete", pdf)
        Assert.Contains("Object Default Name", pdf)
        ' The PDF's shown text must not include style text such as "font-family".
        Assert.DoesNotContain("font-family", pdf)
        Dim text = RunProcess(True, Function(f) f.RadioButtonTEXT).Value
        Assert.EndsWith(".txt", text)
        ' The old and new names are adjacent cells of one row, so the converter joins them with a
        ' tab on a single line.
        Assert.Contains("C-Ac1575-M-GeologicalConcrete" & vbTab & "C-Ac_15_75_45-M_GeologicalConcrete", IO.File.ReadAllLines(text))
        Dim excel = RunProcess(True, Function(f) f.RadioButtonExcel).Value
        Assert.EndsWith(".xls", excel)
        ' The Excel file is the HTML copied under .xls, so it still holds the table markup.
        Assert.Contains("<table", IO.File.ReadAllText(excel))
    End Sub
End Class
