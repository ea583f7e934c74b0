Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports SignInsertionTool
Imports SignInsertionTool.UKIESIGNER

''' <summary>
''' The tests open Drawing.dwg, show the sign tool and drive it only through its controls. Each
''' expectation is about what the form lists or what it inserts into the active document. The
''' catalogue comes from the sign library under the examples' Data folder.
''' </summary>
Public Class SignToolTests
    ''' <summary>
    ''' Showing the form raises its Load event, which the tests rely on to build the catalogue and
    ''' fill the combo boxes. The caller disposes the form.
    ''' </summary>
    Private Function OpenTool() As FrontEndSignGUI
        OpenExample("Drawing.dwg")
        Dim form As New FrontEndSignGUI
        form.Show()
        Return form
    End Function

    Private Function Listed(form As FrontEndSignGUI) As List(Of String)
        Return form.ListViewBlocks.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
    End Function

    <Fact>
    Public Sub OpeningBuildsTheCatalogueFromTheSignLibrary()
        Using form = OpenTool()
            Dim schedules = form.ComboBoxSCHEDULES.Items.Cast(Of String).ToList()
            Assert.Equal({"All", "Regulatory", "Warning"}, schedules.Take(3))
            Assert.Equal(9, schedules.Where(Function(s) s.StartsWith("UK-Sch12-")).Count())
            Assert.Equal({"All", "Variable Plate", "Circular", "Octagonal", "Triangular", "Rectangular"}, form.ComboBoxShape.Items.Cast(Of String))
            ' R102_600 and R103.1a are found by the later tries, W502ABC by its first four characters.
            Assert.Equal({"R101", "R102_600", "R103.1a", "W501", "W502ABC", "W503"}, Listed(form).Take(6))
            ' Directional blocks appear once per style, but M parts are left out of four styles.
            Assert.Equal(9 + 5, Listed(form).Where(Function(n) n.StartsWith("DS")).Count())
            ' The first listed block is expected to be selected as soon as the form opens.
            Assert.True(form.ListViewBlocks.Items(0).Selected)
        End Using
    End Sub

    <Fact>
    Public Sub TheListIsFilteredByScheduleShapeAndText()
        Using form = OpenTool()
            form.ComboBoxSCHEDULES.Text = "Regulatory"
            form.ComboBoxSCHEDULES.SelectedIndex = 1
            Assert.Equal({"R101", "R102_600", "R103.1a"}, Listed(form))
            ' Typed text that names no schedule, with characters that no path may hold, lists nothing.
            form.ComboBoxSCHEDULES.Text = "Regulatory""|"
            ' Typed schedule text is applied through the Find button, while choosing an index in a
            ' combo box filters at once.
            form.ButtonFind.PerformClick()
            Assert.Empty(Listed(form))
            form.ComboBoxSCHEDULES.SelectedIndex = form.ComboBoxSCHEDULES.Items.IndexOf("UK-Sch12-Primary")
            Assert.Equal({"DS2-M-10", "DS2-G-20"}, Listed(form))
            form.ComboBoxShape.SelectedIndex = form.ComboBoxShape.Items.IndexOf("Variable Plate")
            ' The shape filter narrows the Primary schedule to its one variable plate, DS2-G-20.
            Assert.Equal({"DS2-G-20"}, Listed(form))
            form.ComboBoxSCHEDULES.SelectedIndex = 0
            ' The shape filter stays on Variable Plate when the schedule goes back to All, so W503
            ' is the only non-directional variable plate left.
            Assert.Equal({"W503"}, Listed(form).Where(Function(n) Not n.StartsWith("DS")))
            form.ComboBoxShape.SelectedIndex = 0
            form.TextBoxFreeSearch.Text = "give"
            ' Free text is expected to match more than the block name: "give" finds R103.1a, whose
            ' name does not contain it.
            Assert.Equal({"R103.1a"}, Listed(form))
        End Using
    End Sub

    <Fact>
    Public Sub SelectingASignShowsItsImageLabelsAndSizes()
        Using form = OpenTool()
            form.ComboBoxSCHEDULES.SelectedIndex = form.ComboBoxSCHEDULES.Items.IndexOf("UK-Sch12-Primary")
            ' Item 1 of the Primary list is DS2-G-20, a directional plate. Its size is given as a
            ' stroke width, on a slider starting at 100, with a default of 50.
            form.ListViewBlocks.Items(1).Selected = True
            Assert.NotNull(form.PictureBoxBlockThumbNail.Image)
            Assert.Equal("Directional", form.LabelDeclaredShape.Text)
            Assert.Equal("Stoke Width (xht/4)", form.LabelOrginalUnits.Text)
            Assert.True(form.TrackBarSliderSize.Visible)
            Assert.Equal(100, form.TrackBarSliderSize.Minimum)
            Assert.Equal("50", form.TextBoxManual.Text)
            form.ComboBoxSCHEDULES.SelectedIndex = 0
            form.TextBoxFreeSearch.Text = "W501"
            ' W501 has one fixed size, so the manual size box is disabled.
            form.ListViewBlocks.Items(0).Selected = True
            Assert.Equal("As Drawn", form.LabelOrginalUnits.Text)
            Assert.Equal("One Fixed Size", form.LabelSizedAs.Text)
            Assert.False(form.TextBoxManual.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CatalogueLinesGiveSignsAndScaleFactors()
        Dim file = IO.Path.Combine(Examples, "Data", "RoadSign", "UK", "DWG", "2D", "BASE-Regulatory.txt")
        ' GenerateDBTxt reads the catalogue text file beside BASE-Regulatory.dwg and gives one
        ' SignInfo per sign, three here. Each one names that drawing as its Container.
        Dim signs = GenerateDBTxt(file)
        Assert.Equal(3, signs.Count)
        Assert.Equal("Circular", signs(0).Shape)
        Assert.Equal("mm", signs(0).Type)
        Assert.Equal({"600", "750", "900"}, signs(0).Sizes)
        Assert.EndsWith("BASE-Regulatory.dwg", signs(0).Container)
        ' In millimetres the factor is a ratio to 600: 900 / 600 = 1.5.
        Assert.Equal(1.5, DetermineScaleFactor(signs(0), "900"))
        Dim sw As New SignInfo("X", "X", "", New List(Of String), "SW", "Directional", "", 0.5, Nothing, True, Nothing)
        ' Stroke width units do not scale by a plain ratio: 0.5 and a size of 2000 are expected to
        ' give 250.
        Assert.Equal(250.0, DetermineScaleFactor(sw, "2000"))
        Dim unknown As New SignInfo("X", "X", "", New List(Of String), "ft", "Circular", "", 1, Nothing, True, Nothing)
        ' A unit the routine does not know gives a factor of 0 rather than an error.
        Assert.Equal(0.0, DetermineScaleFactor(unknown, "2"))
        Dim record As New BlockTableRecord With {.Name = "R103.1a", .Comments = "Give way"}
        ' CompileData is expected to return the sign whose part id equals the record's name, and
        ' Nothing when no sign matches. The records here belong to no database.
        Dim found = CompileData(signs, record)
        Assert.Equal("R103.1a", found.PartId)
        Assert.Equal("Triangular", found.Shape)
        Assert.Null(CompileData(signs, New BlockTableRecord With {.Name = "Z999"}))
    End Sub
    Private Function References(db As Database) As List(Of BlockReference)
        Return ModelSpace(db).OfType(Of BlockReference).ToList()
    End Function

    ''' <summary>
    ''' Types the search, picks the first match and sets the size. It then feeds the insertion point
    ''' as one line of standard input for the point prompt. It returns the text of every message box
    ''' shown, each answered with answer.
    ''' </summary>
    Private Function Insert(form As FrontEndSignGUI, search As String, size As String, point As String, answer As DialogResult) As List(Of String)
        form.TextBoxFreeSearch.Text = search
        form.ListViewBlocks.Items(0).Selected = True
        form.TextBoxManual.Text = size
        Console.SetIn(New IO.StringReader(point & vbLf))
        Return AnswerMessageBoxes(answer, Sub() form.ButtonInsert.PerformClick())
    End Function

    <Fact>
    Public Sub InsertImportsRenamesRecoloursAndReusesTheDefinition()
        Using form = OpenTool()
            Dim db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            form.ComboBoxSCHEDULES.SelectedIndex = form.ComboBoxSCHEDULES.Items.IndexOf("UK-Sch12-Primary")
            Assert.Empty(Insert(form, "DS2-G", "60", "10,20", DialogResult.Yes))
            Dim refs = References(db)
            Dim ref = refs.Single(Function(r) r.Name = "DS2-G-20")
            Assert.Equal(10.0, ref.Position.X)
            ' A size of 60 on this directional plate is expected to give a scale factor of 15.
            Assert.Equal(15.0, ref.ScaleFactors.X)
            Assert.Equal("A!650", ref.AttributeCollection.Cast(Of ObjectId).Select(Function(i) DirectCast(i.GetObject(OpenMode.ForRead), AttributeReference).Tag).Single())
            Using t = db.TransactionManager.StartTransaction()
                Dim blocks = DirectCast(t.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                ' The inserted definition must exist only under DS2-G-20, with no block named
                ' DIR-SCH12-G-20 left in the drawing.
                Assert.False(blocks.Has("DIR-SCH12-G-20"))
                Dim layersUsed = DirectCast(t.GetObject(blocks("DS2-G-20"), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(i) DirectCast(t.GetObject(i, OpenMode.ForRead), Entity).Layer).ToList()
                Assert.Equal({"C-Ss_40_10_90_72-M_RoadSignsBackGroundDarkGreen", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite"}, layersUsed)
                ' The text style used by the plate's legend comes along with the definition.
                Assert.True(DirectCast(t.GetObject(db.TextStyleTableId, OpenMode.ForRead), TextStyleTable).Has("TRANSPORTMOTORWAY"))
            End Using
            Assert.Equal("255,255,254", Layer(db, "C-Ss_40_10_90_72-T_RoadSignsLegendWhite").Color.ToString())
            ' A second insert reuses the definition; a size outside the specification asks first.
            Assert.Empty(Insert(form, "DS2-G", "100", "50,0", DialogResult.Yes))
            Assert.Equal(2, References(db).Where(Function(r) r.Name = "DS2-G-20").Count())
            Dim asked = Insert(form, "DS2-G", "400", "90,0", DialogResult.No)
            Assert.Contains("outside specification", String.Join("", asked))
            ' Answering No to the out-of-specification question inserts nothing, so only the two
            ' earlier references remain.
            Assert.Equal(2, References(db).Count)
            ' A size that is not a number only shows a message and inserts nothing.
            Assert.Contains("Enter the size as a number", String.Join("", Insert(form, "DS2-G", "big", "70,0", DialogResult.OK)))
            Assert.Equal(2, References(db).Count)
            form.ComboBoxSCHEDULES.SelectedIndex = 0
            Assert.Empty(Insert(form, "R101", "900", "0,0", DialogResult.Yes))
            ' The regulatory sign scales by the millimetre ratio, 900 / 600 = 1.5.
            Assert.Equal(1.5, References(db).Single(Function(r) r.Name = "R101").ScaleFactors.X)
        End Using
    End Sub
    <Fact>
    Public Sub PreviewImagesAreWrittenAsBitmapsForEveryBlock()
        OpenExample("Drawing.dwg")
        ' The sign library is copied to a fresh temporary folder, keeping its path below Examples,
        ' and the all-users root is pointed there, so the tool works on a copy rather than on the
        ' examples.
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        For Each f In IO.Directory.GetFiles(IO.Path.Combine(Examples, "Data"), "*", IO.SearchOption.AllDirectories)
            Dim target = root & f.Substring(Examples.Length)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
            IO.File.Copy(f, target)
        Next
        HostApplicationServices.Current.AllUsersRootFolder = root & "/"
        Using form As New FrontEndSignGUI
            form.Show()
            ' Button1 is expected to write one bitmap per block into ImageLocation. Any message it
            ' shows is answered OK.
            AnswerMessageBoxes(DialogResult.OK, Sub() form.Button1.PerformClick())
            Dim bitmaps = IO.Directory.GetFiles(form.ImageLocation, "*.bmp").Select(Function(f) IO.Path.GetFileName(f)).ToList()
            Assert.Contains("R101.bmp", bitmaps)
            Assert.Contains("DS2-G-20.bmp", bitmaps)
        End Using
        ' Opened again, the tool shows the written image of a block that had none.
        Using form As New FrontEndSignGUI
            form.Show()
            form.TextBoxFreeSearch.Text = "W503"
            form.ListViewBlocks.Items(0).Selected = True
            Assert.NotNull(form.PictureBoxBlockThumbNail.Image)
        End Using
    End Sub
End Class
