Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Media.Imaging
Imports Autodesk.AutoCAD.Windows.Data
Imports System.IO
Imports Autodesk.AutoCAD
Imports UKIESIGNER

''' <summary>
''' Form that builds sign entries from every base drawing, filters them into ListViewBlocks and
''' inserts the chosen sign into the active drawing.
''' </summary>
Public Class FrontEndSignGUI
    'Properties
    Public ListOfSchedules As New List(Of String)
    Public FullPartsListing As New List(Of SignInfo)
    Public DirectionalListing As New List(Of SignInfo)
    Public TxtDB As New List(Of SignInfo)
    Public BaseDirectory As String = HostApplicationServices.Current.AllUsersRootFolder + "Data\RoadSign\UK\DWG\2D"
    Public ImageLocation As String = HostApplicationServices.Current.AllUsersRootFolder + "Data\RoadSign\UK\Images\2D"
    ''' <summary>
    ''' Field initialisers run in declaration order, so ImageLocation is already set when
    ''' GenerateImageList runs.
    ''' </summary>
    Public ImageList As List(Of KeyValuePair(Of String, String)) = GenerateImageList(ImageLocation)
    Public DirectionalStyles As List(Of DirectionalStyle) = GenerateDirectionalStyles()


    ''''Events
    Private Sub FrontEndSignGUI_Load(sender As Object, e As EventArgs) Handles Me.Load
        ListOfSchedules.Clear()
        TxtDB.Clear()
        FullPartsListing.Clear()

        'Schedule
        ComboBoxSCHEDULES.Items.Add("All")
        ComboBoxSCHEDULES.Text = ComboBoxSCHEDULES.Items(0).ToString

        'Shape
        ComboBoxShape.Items.Add("All")
        ComboBoxShape.Items.Add("Variable Plate")
        ComboBoxShape.Text = ComboBoxShape.Items(0).ToString


        Dim ThisBaseDirectory As New DirectoryInfo(BaseDirectory)

        'Generate  fullpartslist covering all schedules
        For Each RootFile As System.IO.FileInfo In ThisBaseDirectory.GetFiles("BASE*.dwg")

            ' This holds the file name with prefix and extension, not the schedule name shown in
            ' the combo.
            ListOfSchedules.Add(RootFile.Name)
            ' Strips the five-character "BASE-" prefix and the four-character ".dwg" suffix:
            ' "BASE-ABC.dwg" has 12 characters, so Mid from 6 for 3 gives "ABC". The filter
            ' rebuilds the path from this name, so base files need exactly that prefix form.
            Dim ScheduleName As String = Mid(RootFile.Name, 6, (Len((RootFile.Name)) - 9))
            ' The sign data comes from a text file beside each drawing with the same name; only
            ' the last three characters are swapped, so the extension must be three letters.
            Dim TXTFilePath As String = (Strings.Left(RootFile.FullName, (Len(RootFile.FullName) - 3)) + "txt")
            Dim STXlist As List(Of SignInfo) = GenerateDBTxt(TXTFilePath)
            'Fill shape drop down list
            For Each tx In STXlist
                ' FindStringExact matches a whole item, ignoring case.
                If ComboBoxShape.FindStringExact(tx.Shape) = -1 Then
                    ComboBoxShape.Items.Add(tx.Shape)
                End If
            Next

            'Schedule
            ComboBoxSCHEDULES.Items.Add(ScheduleName)

            'Open Each base dwg (shapes and styles), create symbol table and fill
            Using acDB As New Database(False, False)

                ' Read a drawing into a Database object    
                acDB.ReadDwgFile(RootFile.FullName, System.IO.FileShare.Read, True, "")

                ' Start a new transaction and specify that the block Table
                ' is to be opened for read
                Using acTrans As Transaction = acDB.TransactionManager.StartTransaction()

                    ' Open the Block table for read
                    Using acBlkTbl As BlockTable = acTrans.GetObject(acDB.BlockTableId, OpenMode.ForRead)

                        ' Open each Block record for read
                        For Each acObjId As ObjectId In acBlkTbl
                            Using acBlkTblRec As BlockTableRecord = acTrans.GetObject _
                              (acObjId, OpenMode.ForRead)
                                Dim Name As String = acBlkTblRec.Name
                                ' Names starting with "*" are model space, paper space and
                                ' anonymous blocks, which are not signs.
                                If Not Strings.Left(Name, 1) = "*" Then
                                    Dim correlatedSign As SignInfo = CompileData(STXlist, acBlkTblRec)
                                    If IsNothing(correlatedSign) Then
                                        ' Blocks with no matching text entry are only logged and
                                        ' never reach the list.
                                        Debug.WriteLine("entry " & Name & " NOT FOUND")
                                    Else
                                        FullPartsListing.Add(correlatedSign)
                                    End If
                                End If
                            End Using
                        Next
                    End Using
                End Using
            End Using
        Next


        ' Each directional style becomes a pseudo-schedule "UK-Sch12-" plus its name, which
        ' UpdateListViewBox parses back out.
        For Each DS In DirectionalStyles
            ComboBoxSCHEDULES.Items.Add("UK-Sch12-" & DS.Name)
        Next

        'Take one base source file and generate Directional list from it
        Dim DirectionalBaseFilePath As System.IO.FileInfo = ThisBaseDirectory.GetFiles("DIRECTIONALBASE*.dwg")(0)

        Using acDB As New Database(False, False)

            ' Read a drawing into a Database object    
            acDB.ReadDwgFile(DirectionalBaseFilePath.FullName, System.IO.FileShare.Read, True, "")

            ' Start a new transaction and specify that the block Table
            ' is to be opened for read
            Using acTrans As Transaction = acDB.TransactionManager.StartTransaction()

                ' Open the Block table for read
                Using acBlkTbl As BlockTable = acTrans.GetObject(acDB.BlockTableId, OpenMode.ForRead)

                    ' Open each Block record for read
                    For Each acObjId As ObjectId In acBlkTbl
                        Using acBlkTblRec As BlockTableRecord = acTrans.GetObject _
                              (acObjId, OpenMode.ForRead)
                            Dim Name As String = acBlkTblRec.Name
                            If Not Strings.Left(Name, 1) = "*" Then
                                For Each DS In DirectionalStyles
                                    ' Block names need at least four hyphen-separated parts; parts
                                    ' 2 and 3 (zero-based) form the id. Example: block "A-B-M-10"
                                    ' with style index 2 gives "DS2-M-10".
                                    Dim NameSegs() As String = Name.Split("-")
                                    Dim DirectionalPartId = "DS" & DS.Index & "-" & NameSegs(2) & "-" & NameSegs(3)

                                    'This exclusion of M sizes for certain styles is to fix a kink in the original list - fix source
                                    If NameSegs(2) = "M" And (DS.Name = "Parking" Or DS.Name = "Tourist" Or DS.Name = "GoodsVehicle" Or DS.Name = "Pedestrian") Then
                                        Debug.Print("skip")
                                    Else
                                        ' The order is fixed: step, minimum, maximum. The slider
                                        ' setup and the insert range check read Sizes(0), Sizes(1)
                                        ' and Sizes(2) with exactly those meanings.
                                        Dim Heights As New List(Of String)
                                        Heights.Add(DS.StepXHeight)
                                        Heights.Add(DS.MinXHeight)
                                        Heights.Add(DS.MaxXHeight)
                                        ' One entry is added per block for every style not skipped
                                        ' above, so each directional block appears once per style.
                                        Dim DS_SignInfo As SignInfo = New SignInfo(DirectionalPartId, Name, acBlkTblRec.Comments & " (" & DS.Name & ")", Heights, "sw", "Directional", DirectionalBaseFilePath.FullName, 1, Nothing, acBlkTblRec.BlockScaling = BlockScaling.Uniform, DS.Name)
                                        FullPartsListing.Add(DS_SignInfo)
                                    End If
                                Next
                            End If
                        End Using
                    Next
                End Using
            End Using
        End Using

        'Fill listview
        UpdateListViewBox("All", "All", "")

    End Sub
    Private Sub ListViewBlocks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewBlocks.SelectedIndexChanged
        If ListViewBlocks.SelectedItems.Count = 1 Then
            PictureBoxBlockThumbNail.Image = GrabImageFromFolderBasedOnBlockName(ListViewBlocks.SelectedItems(0).Text, ImageList)
            'load field index number
            'use index number to locate my SignInfo
            Dim index As String = ListViewBlocks.SelectedItems(0).SubItems(2).Text
            ' The hidden third column (width 0) holds the entry's position in FullPartsListing,
            ' converted here from text to an index. FullPartsListing must not be reordered or
            ' changed while the list is shown, or the position points at another sign.
            Dim selectedInfo As SignInfo = FullPartsListing(index)

            Dim sizes As List(Of String) = selectedInfo.Sizes
            Dim blockunits As String = selectedInfo.Type

            ComboBoxSize.Tag = selectedInfo.InitialScale

            LabelDeclaredShape.Text = selectedInfo.Shape
            'Update hidden combobox tag value  - with info of selected block
            ButtonInsert.Tag = selectedInfo

            ' Only directional entries use the slider; every other shape picks from the size
            ' combo, and the manual box is editable only with the slider or after double-clicking
            ' the Size label.
            TrackBarSliderSize.Visible = If(selectedInfo.Shape = "Directional", True, False)
            ComboBoxSize.Visible = Not TrackBarSliderSize.Visible
            TextBoxManual.Enabled = TrackBarSliderSize.Visible

            'Update GUI items to reflect selected Block
            If ComboBoxSize.Visible Then
                ComboBoxSize.Items.Clear()
                ComboBoxSize.Items.AddRange(sizes.ToArray)
                ' InitialScale is used when it is one of the listed sizes, otherwise the first
                ' size, so Sizes must not be empty.
                If ComboBoxSize.Items.Contains(CStr(selectedInfo.InitialScale)) Then
                    ComboBoxSize.Text = selectedInfo.InitialScale
                Else
                    ComboBoxSize.Text = sizes(0)
                End If
                TextBoxManual.Text = ComboBoxSize.Text
            Else
                ' TrackBar values are integers, so every bound is doubled to allow half-millimetre
                ' positions and halved again for display. Example: step 2.5, minimum 50, maximum
                ' 100 give Minimum 100, Maximum 200, SmallChange 5, TickFrequency 20, and the box
                ' shows 50.
                TrackBarSliderSize.Minimum = 2 * selectedInfo.Sizes(1)
                TrackBarSliderSize.Maximum = 2 * selectedInfo.Sizes(2)
                TrackBarSliderSize.SmallChange = 2 * selectedInfo.Sizes(0)
                TrackBarSliderSize.TickFrequency = 8 * selectedInfo.Sizes(0)
                TrackBarSliderSize.Value = TrackBarSliderSize.Minimum
                TextBoxManual.Text = TrackBarSliderSize.Value / 2
            End If

            'Check if initial as drawn is set, that entry can be used on its own
            If selectedInfo.InitialScale = 1 And sizes.Count = 1 And sizes(0) = 1 Then
                LabelOrginalUnits.Text = "As Drawn"
                LabelSizedAs.Text = "One Fixed Size"
            Else

                ' Type is compared ignoring case; "mm", "xht" and "sw" are the recognised units
                ' and anything else shows as Unknown.
                If blockunits.ToLower = "mm" Or blockunits.ToLower = "xht" Then
                    LabelOrginalUnits.Text = "Metre\Millimetre" 'Metre "\" Millimetres
                    If blockunits.ToLower = "mm" Then
                        LabelSizedAs.Text = "External Dimension" 'overall height x overall width (mm)
                    Else
                        LabelSizedAs.Text = "x-height (xht) in mm" ' Text Height (xht) in mm
                    End If
                ElseIf blockunits.ToLower = "sw" Then
                    LabelOrginalUnits.Text = "Stoke Width (xht/4)"
                    LabelSizedAs.Text = "x-height (xht) in mm"
                Else
                    LabelOrginalUnits.Text = "Unknown"
                    LabelSizedAs.Text = "x-height of text (xht)"
                End If
            End If

        End If

    End Sub


    Private Function ImageSourcetoGDI(ByVal src As BitmapSource) As System.Drawing.Image
        Dim imageStream As MemoryStream = New MemoryStream

        ' The WPF bitmap is encoded to BMP in memory and decoded again as a System.Drawing image,
        ' since a PictureBox and Image.Save need the GDI+ type.
        Dim encoder As New BmpBitmapEncoder()

        encoder.Frames.Add(BitmapFrame.Create(src))

        encoder.Save(imageStream)

        imageStream.Flush()

        Dim image As System.Drawing.Image

        ' Image.FromStream needs its stream to stay open for the lifetime of the image, so
        ' imageStream must not be disposed while the returned image is in use.
        image = System.Drawing.Image.FromStream(imageStream)

        Return image

    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs)


        Dim ThisBaseDirectory As New DirectoryInfo(BaseDirectory)

        'Generate  fullpartslist covering all schedules
        For Each RootFile As System.IO.FileInfo In ThisBaseDirectory.GetFiles("BASE*.dwg")

            Dim ScheduleName As String = Mid(RootFile.Name, 6, (Len((RootFile.Name)) - 9))

            Dim TXTFilePath As String = (Strings.Left(RootFile.FullName, (Len(RootFile.FullName) - 3)) + "txt")
            Dim STXlist As List(Of SignInfo) = GenerateDBTxt(TXTFilePath)


            'Open Each base dwg (shapes and styles), create symbol table and fill
            Using acDB As New Database(False, False)

                ' Read a drawing into a Database object    
                acDB.ReadDwgFile(RootFile.FullName, System.IO.FileShare.Read, True, "")


                ' Start a new transaction and specify that the block Table
                ' is to be opened for read
                Using acTrans As Transaction = acDB.TransactionManager.StartTransaction()

                    ' Open the Block table for read
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acDB.BlockTableId, OpenMode.ForRead)

                    ' Open each Block record for read
                    For Each acObjId As ObjectId In acBlkTbl
                        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject _
                          (acObjId, OpenMode.ForRead)
                        Dim Name As String = acBlkTblRec.Name
                        If Not Strings.Left(Name, 1) = "*" Then
                            Dim correlatedSign As SignInfo = CompileData(STXlist, acBlkTblRec)
                            If IsNothing(correlatedSign) Then
                                Debug.WriteLine("entry " & Name & " NOT FOUND")
                            Else
                                Dim thumbnail As BitmapSource = CMLContentSearchPreviews.
                GetBlockTRThumbnail(acBlkTblRec)
                                Dim TBimage As System.Drawing.Image = ImageSourcetoGDI(thumbnail)
                                Dim pathstring As String = ImageLocation & "\" & Name & ".bmp"
                                If File.Exists(pathstring) Then
                                    File.Delete(pathstring)
                                End If
                                TBimage.Save(pathstring)
                            End If
                        End If
                    Next
                End Using
            End Using
        Next
    End Sub

    Private Sub ButtonInsert_Click(sender As Object, e As EventArgs) Handles ButtonInsert.Click

        If IsNothing(ButtonInsert.Tag) Then
            MsgBox("Select a part number from the listview box")
        Else
            'Get selected inteldataentry and size data
            Dim selectedEntry As SignInfo = CType(ButtonInsert.Tag, SignInfo)
            ' TextBoxManual is the single source of the size for both paths; the slider and size
            ' combo only write into it, and text that is not a number inserts nothing.
            Dim selectedSize As Double
            If Not Double.TryParse(TextBoxManual.Text, selectedSize) Then
                MsgBox("Enter the size as a number")
                Exit Sub
            End If

            If selectedEntry.Shape = "Directional" Then
                'Check size isn't outside defined scale, but must check not on defined list (from compile) but against variable bar
                If selectedSize < selectedEntry.Sizes(1) Or selectedSize > selectedEntry.Sizes(2) Then
                    If MsgBox(("The size chosen is outside specification. Are you sure you wish to use it?"), MsgBoxStyle.YesNo, "UKIE Warning") = vbNo Then
                        Exit Sub
                        'Only exit of all options is no (Yes doesn't count it as an error, no also occurs when user hits no)
                    End If
                End If
            Else
                'Check size chosen is available in initial selection
                Dim ListOfAllSizesForBlockName As List(Of String) = CType(selectedEntry.Sizes, List(Of String))
                ' selectedSize is a Double and the list holds strings, so the number is turned
                ' back into text for the lookup: a listed "100" matches 100, a listed "100.0"
                ' would not.
                If Not ListOfAllSizesForBlockName.Contains(selectedSize) Then
                    If MsgBox(("The size chosen is outside specification. Are you sure you wish to use it?"), MsgBoxStyle.YesNo, "UKIE Warning") = vbNo Then
                        Exit Sub
                        'Only exit of all options is no (Yes doesn't count it as an error, no also occurs when user hits no)
                    End If
                End If
            End If
            'Set this up based on first the shape

            Dim currentDrawing As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = currentDrawing.Editor


            'Select Transport Font and sign versions of STYLES (after defining exact criteria)

            CheckTransportStyles(currentDrawing)


            ' Hidden so the point can be picked in the drawing; the form is shown again whatever
            ' the prompt returns.
            Me.Hide()

            Dim pointOpts As New PromptPointOptions("Choose an insertion point:")
            Dim pointRes As PromptPointResult = ed.GetPoint(pointOpts)
            If pointRes.Status = PromptStatus.OK Then
                ' Only an OK result inserts; cancelling just brings the form back.
                InsertRemoteBlockIntoDrawing(currentDrawing, selectedEntry, ed, pointRes.Value, selectedSize, DirectionalStyles)
            End If

            MyBase.Show()

        End If
    End Sub

    Private Sub CheckTransportStyles(currentDrawing As Autodesk.AutoCAD.ApplicationServices.Document)
        Try
            Dim acDB As Database = currentDrawing.Database
                Using acTrans As Transaction = currentDrawing.Database.TransactionManager.StartTransaction()

                    Using acTable As TextStyleTable = acTrans.GetObject(acDB.TextStyleTableId, OpenMode.ForRead)

                        ' When all three styles exist nothing is opened for write and the
                        ' transaction ends without Commit, leaving the drawing unchanged.
                        If Not (acTable.Has("TRANSPORTHEAVY") And acTable.Has("TRANSPORTMEDIUM") And acTable.Has("TRANSPORTMOTORWAY")) Then
                            acTable.UpgradeOpen()
                            If Not acTable.Has("TRANSPORTHEAVY") Then
                                Dim newRecord As TextStyleTableRecord = New TextStyleTableRecord()
                                newRecord.Name = "TRANSPORTHEAVY"
                                newRecord.Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor("UKIE-TRANSPORT HEAVY", False, False, 0, 0)
                                acTable.Add(newRecord)
                                acTrans.AddNewlyCreatedDBObject(newRecord, True)
                            End If

                            If Not acTable.Has("TRANSPORTMEDIUM") Then
                                Dim newRecord As TextStyleTableRecord = New TextStyleTableRecord()
                                newRecord.Name = "TRANSPORTMEDIUM"
                                newRecord.Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor("UKIE-TRANSPORT MEDIUM", False, False, 0, 0)
                                acTable.Add(newRecord)
                                acTrans.AddNewlyCreatedDBObject(newRecord, True)
                            End If


                            If Not acTable.Has("TRANSPORTMOTORWAY") Then
                                Dim newRecord As TextStyleTableRecord = New TextStyleTableRecord()
                                newRecord.Name = "TRANSPORTMOTORWAY"
                                newRecord.Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor("UKIE-TRANSPORT MOTORWAY", False, False, 0, 0)
                                acTable.Add(newRecord)
                                acTrans.AddNewlyCreatedDBObject(newRecord, True)
                            End If

                            acTrans.Commit()
                        End If

                    End Using

                End Using
        Catch
            ' Every failure in this method, not only a missing font, ends up at this message.
            MsgBox("Font Error!: UKIE specific windows fonts and\or AutoCAD text styles maybe missing?", MsgBoxStyle.Exclamation, "Font Error")
        End Try
    End Sub

    Private Sub ButtonFind_Click(sender As Object, e As EventArgs) Handles ButtonFind.Click
        UpdateListViewBox(ComboBoxSCHEDULES.Text, ComboBoxShape.Text, TextBoxFreeSearch.Text)
    End Sub

    Private Sub UpdateListViewBox(Schedule As String, Shape As String, FreeSearch As String, Optional UpdateSelection As Boolean = True)

        Dim PreviousIndex As Integer = 0
        If ListViewBlocks.Items.Count > 0 And ListViewBlocks.SelectedItems.Count > 0 Then
            'Get index of previously selected block
            PreviousIndex = CInt(ListViewBlocks.SelectedItems(0).SubItems(2).Text)
        End If

        ListViewBlocks.Items.Clear()
        ComboBoxSCHEDULES.Enabled = True
        ComboBoxShape.Enabled = True

        Dim BlockSelectedbeforeFind As Boolean = False
        'Now lookin at the two lists and add stuff that applies
        ' Add entries that match my filter criteria to my place holder list (smaller)

        For Each SignInfo In FullPartsListing
            Dim include As Boolean = True
            Dim ScheduleSearchCriteria As String = Nothing

            If Not Schedule = "All" Then
                ' Directional entries under a UK-Sch12 schedule are matched by style index; every
                ' other entry is compared with a container path built from the whole schedule
                ' text.
                If Strings.Left(Schedule, 8).ToUpper = "UK-SCH12" And SignInfo.Shape = "Directional" Then
                    ' "UK-Sch12-" is nine characters, so the style name starts at position 10;
                    ' this must stay in step with the prefix added when the schedule combo is
                    ' filled.
                    Dim selectedDirectionalStyle As String = Mid(Schedule, 10)
                    ' Only the third character of the part id is compared, which is the style
                    ' index placed after "DS" when the directional entries are built, so this
                    ' holds only while every style index is a single digit. The text after
                    ' "UK-Sch12-" must equal a style name exactly, or FindIndex returns -1 and the
                    ' lookup fails.
                    include = Mid(SignInfo.PartId, 3, 1) = DirectionalStyles(DirectionalStyles.FindIndex(Function(item As DirectionalStyle) item.Name = selectedDirectionalStyle)).Index
                Else
                    'convert the schedule to a container name depending on shape selected
                    ScheduleSearchCriteria = (BaseDirectory.ToUpper & ("\BASE-" & Schedule & ".DWG").ToUpper).Replace("\", IO.Path.DirectorySeparatorChar)
                    include = If(SignInfo.Container.toUpper = ScheduleSearchCriteria, True, False)
                End If
            End If

            Dim Shapeinclude As Boolean = True
            If Not Shape = "All" Then
                'If UK-Sch12 and directional variable plates (partnumber contains G)
                ' combo box item directional is selected, ignore the shape selection option and simply use the type and the part number as guide
                If SignInfo.Shape = "Directional" And Shape = "Variable Plate" Then
                    ' For directional entries Variable Plate means a part id containing "-G-";
                    ' other entries need their shape text to equal "Variable Plate".
                    Shapeinclude = SignInfo.PartId.ToString.Contains("-G-")
                Else
                    Shapeinclude = If(SignInfo.Shape.toupper = Shape.ToUpper, True, False)
                End If
            End If

            Dim FreeSearchinclude As Boolean = True
            If Not FreeSearch = "" Then
                ' Case-insensitive substring match on description or part id; an empty box matches
                ' everything.
                FreeSearchinclude = If(SignInfo.Description.ToUpper.Contains(FreeSearch.ToUpper) Or SignInfo.PartId.toupper.contains(FreeSearch.ToUpper), True, False)
            End If

            If include And Shapeinclude And FreeSearchinclude Then
                Dim LV_item As New ListViewItem
                ' This position is what the selection handler and the reselect loop read back from
                ' the hidden column.
                Dim position = FullPartsListing.IndexOf(SignInfo)
                LV_item.Text = SignInfo.PartId
                LV_item.SubItems.Add(SignInfo.Description)
                LV_item.SubItems.Add(position)  'Has the index of the displayed item
                ListViewBlocks.Items.Add(LV_item)
                ' PreviousIndex starts at 0, so with no prior selection the first entry of
                ' FullPartsListing is reselected whenever it passes the filter.
                If position = PreviousIndex Then
                    BlockSelectedbeforeFind = True
                End If
            End If

        Next
        'Select first item both in list and dropdown box
        If UpdateSelection Then
            If ListViewBlocks.Items.Count > 0 Then
                ButtonInsert.Enabled = True

                If BlockSelectedbeforeFind Then
                    For Each Lvitem As ListViewItem In ListViewBlocks.Items

                        ' The stored index is read back as text and compared numerically.
                        Dim ListViewRetrievedIndex As Double = Lvitem.SubItems(2).Text
                        If ListViewRetrievedIndex = PreviousIndex Then
                            Lvitem.Selected = True
                            Exit For
                        End If
                    Next

                Else
                    ' Selecting an item raises SelectedIndexChanged, which refreshes the preview,
                    ' sizes and Insert tag.
                    ListViewBlocks.Items(0).Selected = True
                End If
                ListViewBlocks.Select()
            Else
                ButtonInsert.Enabled = False
            End If
        End If

    End Sub

    Private Sub ComboBoxSCHEDULES_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSCHEDULES.SelectedIndexChanged
        UpdateListViewBox(ComboBoxSCHEDULES.Text, ComboBoxShape.Text, TextBoxFreeSearch.Text)

    End Sub

    Private Sub ComboBoxShape_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxShape.SelectedIndexChanged
        UpdateListViewBox(ComboBoxSCHEDULES.Text, ComboBoxShape.Text, TextBoxFreeSearch.Text)

    End Sub

    Private Sub TextBoxFreeSearch_TextChanged(sender As Object, e As EventArgs) Handles TextBoxFreeSearch.TextChanged
        ' With UpdateSelection False typing only refills the list: nothing is selected, focus
        ' stays in the text box, and the Insert button keeps its previous state and tag.
        UpdateListViewBox(ComboBoxSCHEDULES.Text, ComboBoxShape.Text, TextBoxFreeSearch.Text, False)

    End Sub


    Private Sub ComboBoxDirectional_SelectedIndexChanged(sender As Object, e As EventArgs)
        UpdateListViewBox(ComboBoxSCHEDULES.Text, ComboBoxShape.Text, TextBoxFreeSearch.Text)
    End Sub

    Private Sub TrackBarSliderSize_Scroll(sender As Object, e As EventArgs) Handles TrackBarSliderSize.Scroll
        ' The slider holds twice the size; a value of 125 shows 62.5.
        TextBoxManual.Text = TrackBarSliderSize.Value / 2 'mm size to scale
    End Sub

    Private Sub ComboBoxSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSize.SelectedIndexChanged
        TextBoxManual.Text = ComboBoxSize.Text
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '       Generate images of all blocks last category down into
        'load 1 big drawing, open each a file and import
        'create image and save
        MsgBox("This may take a while")
        Me.Hide()
        Dim currentDrawing As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = currentDrawing.Editor
        Dim x As Double = 0

        'Place every block in the drawing
        For Each SignInfo As SignInfo In FullPartsListing
            ' Every entry goes in at scale 1, spaced 0.1 apart along X from the origin.
            InsertRemoteBlockIntoDrawing(currentDrawing, SignInfo, ed, New Point3d(x, 0, 0), 1, DirectionalStyles)
            x += 0.1
            Core.Application.UpdateScreen()
            ' Lets the screen and message loop update during the long insertion loop.
            System.Windows.Forms.Application.DoEvents()

        Next

        'Save image of balck from database
        MsgBox("Inserted all blocks. will now created images")
        Using tr As Transaction = _
                currentDrawing.TransactionManager.StartTransaction()
            Dim acDB As Database = currentDrawing.Database
                'Reference the BlockTable for the current database
                Using acBlkTbl As BlockTable = tr.GetObject(acDB.BlockTableId, OpenMode.ForRead)


                    ' Open each block in the block table for read.

                    For Each acObjId As ObjectId In acBlkTbl

                        Using acBlkTblRec As BlockTableRecord = tr.GetObject _
                          (acObjId, OpenMode.ForRead)
                            Dim name As String = acBlkTblRec.Name

                            If Not Strings.Left(name, 1) = "*" Then
                                'if block is in my list of blocks

                                'Find match to element in FullpartsList
                                For Each SignInfo As SignInfo In FullPartsListing
                                    ' Only blocks whose name equals an entry's PartId get an
                                    ' image, written once per matching entry.
                                    If name = SignInfo.PartId Then
                                        Dim imageFilePath As String = ImageLocation + "\" + name + ".bmp"
                                        Dim thumbnail As BitmapSource =
                                      CMLContentSearchPreviews.GetBlockTRThumbnail(acBlkTblRec)

                                        Dim TBimage As System.Drawing.Image = ImageSourcetoGDI(thumbnail)

                                        'Delete file if it already exists
                                        If File.Exists(imageFilePath) Then
                                            File.Delete(imageFilePath)
                                        End If
                                        TBimage.Save(IO.Path.GetFullPath(imageFilePath))
                                        TBimage.Dispose()
                                    End If

                                Next

                            End If

                        End Using

                    Next

                End Using

        End Using
    End Sub

    Private Sub TextBoxManual_TextChanged(sender As Object, e As EventArgs) Handles TextBoxManual.TextChanged

    End Sub

    Private Sub LabelSize_DoubleClick(sender As Object, e As EventArgs) Handles LabelSize.DoubleClick
        ' Unlocks manual entry for fixed-size shapes too; the insert check still warns when the
        ' value isn't listed.
        TextBoxManual.Enabled = True
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        ' Runs the transport style check alone on the active drawing.
        CheckTransportStyles(Core.Application.DocumentManager.MdiActiveDocument)
    End Sub
End Class
