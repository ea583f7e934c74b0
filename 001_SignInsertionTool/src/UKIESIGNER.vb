' Places road-sign blocks into the open AutoCAD drawing, using a comma-separated catalogue that is
' read into SignInfo records and matched against block names. InsertRemoteBlockIntoDrawing drives
' the main path. It imports the base block from its container drawing with -INSERTCONTENT and
' erases the temporary reference that command leaves. It then renames the definition and, for
' directional signs, moves its entities onto the layers of the chosen DirectionalStyle. Last, it
' inserts a scaled reference with attributes. The module-level SignageLayers list is shared state:
' GenerateSignageLayers must fill it before CheckOrmakeLayer can create any layer. Each database
' change runs in its own transaction, so later steps see what earlier steps committed.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Windows.Media.Imaging
Imports System.Resources
Imports System.Reflection
Imports System.Drawing.Image
Imports System.IO
''' <summary>
''' Every member is module level, so callers use these helpers and the nested types without creating
''' an instance.
''' </summary>
Public Module UKIESIGNER

    ''' <summary>
    ''' Read-only catalogue record for one sign; values are set only through the constructor and
    ''' read back through accessor functions.
    ''' </summary>
    Public Class SignInfo
        Private _PartId As String
        Private _BaseBlockName As String
        Private _Description As String
        ''' <summary>
        ''' Holds the list passed to the constructor itself, not a copy, so later changes to that
        ''' list are seen here.
        ''' </summary>
        Private _Sizes As List(Of String)
        Private _Type As String
        Private _Shape As String
        ''' <summary>
        ''' Path of the drawing that holds the sign's block definitions; GenerateDBTxt derives it
        ''' from the catalogue file path.
        ''' </summary>
        Private _Container As String
        ''' <summary>
        ''' Reference size that DetermineScaleFactor divides or multiplies by, and that
        ''' ScaleBlockRecord compares with the requested size.
        ''' </summary>
        Private _InitailScale As Double
        Private _ImageThumbNail As BitmapSource
        ''' <summary>
        ''' Chooses which -INSERTCONTENT argument sequence InsertRemoteBlockIntoDrawing sends, and
        ''' is filled from the block's BlockScaling in ExtractData.
        ''' </summary>
        Private _UniformScale As Boolean
        ''' <summary>
        ''' Matched by Name against DirectionalStyle entries to pick the style index and target
        ''' layers for directional signs.
        ''' </summary>
        Private _DirectionalStyle As String

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Stores every argument unchanged; GenerateDBTxt and ExtractData pass Nothing for the
        ''' values they do not know.
        ''' </summary>
        Public Sub New(PartId As String, BaseBlockName As String, Description As String, Sizes As List(Of String),
                       Type As String, Shape As String, Container As String, InitialScale As Double, ImageThumbNail As BitmapSource,
                       UniformScale As Boolean, DirectionalStyle As String)

            Me._PartId = PartId
            Me._BaseBlockName = BaseBlockName
            Me._Description = Description
            Me._Sizes = Sizes
            Me._Type = Type
            Me._Shape = Shape
            Me._Container = Container
            Me._InitailScale = InitialScale
            Me._ImageThumbNail = ImageThumbNail
            Me._UniformScale = UniformScale
            Me._DirectionalStyle = DirectionalStyle

        End Sub
        ''' <summary>
        ''' Accessors with no As clause return Object, so callers comparing them with strings rely
        ''' on late-bound comparison.
        ''' </summary>
        Public Function PartId()
            Return Me._PartId
        End Function
        Public Function BaseBlockName()
            Return Me._BaseBlockName
        End Function
        Public Function UniformScale() As Boolean
            Return Me._UniformScale
        End Function
        Public Function Description()
            Return Me._Description
        End Function
        Public Function Sizes()
            Return Me._Sizes
        End Function
        Public Function Type() As String
            Return Me._Type
        End Function
        Public Function Shape()
            Return Me._Shape
        End Function
        Public Function Container()
            Return Me._Container
        End Function
        Public Function InitialScale() As Double
            Return Me._InitailScale
        End Function
        Public Function ImageThumbNail()
            Return Me._ImageThumbNail
        End Function
        Public Function DirectionalStyle()
            Return Me._DirectionalStyle
        End Function
    End Class

    ''' <summary>
    ''' Describes one directional-sign colour scheme: the layers used for background, legend and
    ''' border, an x-height range with a step, and the Index that goes into generated block names.
    ''' </summary>
    Public Class DirectionalStyle
        ''' <summary>
        ''' Used by DirectionalBlockName as the number after "DS" in the block name, independent of
        ''' the style's position in the list.
        ''' </summary>
        Private _Index As Integer
        Private _Name As String
        Private _BackLayer As String
        Private _LegendLayer As String
        Private _BorderLayer As String
        ''' <summary>
        ''' The min, max and step x-height values are only stored and exposed here; nothing in this
        ''' module reads them.
        ''' </summary>
        Private _MinXht As Integer
        Private _MaxXht As Integer
        Private _StepXht As Integer
        Public Sub New()

        End Sub
        Public Sub New(Index As Integer, BackLayer As String, LegendLayer As String, BorderLayer As String, MinXHeight As Integer, MaxXHeight As Integer, StepXHeight As Integer, Name As String)
            Me._Index = Index
            Me._Name = Name
            Me._BackLayer = BackLayer
            Me._LegendLayer = LegendLayer
            Me._BorderLayer = BorderLayer
            Me._MinXht = MinXHeight
            Me._MaxXht = MaxXHeight
            Me._StepXht = StepXHeight
        End Sub
        Public Property Index As Integer
            Get
                Return Me._Index
            End Get
            Set(value As Integer)
                Me._Index = value
            End Set
        End Property
        Public Property Name As String
            Get
                Return Me._Name
            End Get
            Set(value As String)
                Me._Name = value
            End Set
        End Property
        Public Property BackLayer As String
            Get
                Return Me._BackLayer
            End Get
            Set(value As String)
                Me._BackLayer = value
            End Set
        End Property
        Public Property LegendLayer As String
            Get
                Return Me._LegendLayer
            End Get
            Set(value As String)
                Me._LegendLayer = value
            End Set
        End Property
        Public Property BorderLayer As String
            Get
                Return Me._BorderLayer
            End Get
            Set(value As String)
                Me._BorderLayer = value
            End Set
        End Property
        Public Property MinXHeight As Integer
            Get
                Return Me._MinXht
            End Get
            Set(value As Integer)
                Me._MinXht = value
            End Set
        End Property
        Public Property MaxXHeight As Integer
            Get
                Return Me._MaxXht
            End Get
            Set(value As Integer)
                Me._MaxXht = value
            End Set
        End Property
        Public Property StepXHeight As Integer
            Get
                Return Me._StepXht
            End Get
            Set(value As Integer)
                Me._StepXht = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs of layer name and colour; CheckOrmakeLayer can only create layers whose names appear
    ''' in this list.
    ''' </summary>
    Public SignageLayers As New List(Of KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color))
    ''' <summary>
    ''' Rebuilds the layer catalogue from scratch; the layer colours are given as RGB true colours,
    ''' except the outline layer, which uses an ACI index.
    ''' </summary>
    Public Sub GenerateSignageLayers()
        ' Clearing first lets the method run before every directional update without adding the
        ' same entries twice.
        SignageLayers.Clear()

        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSigns", Autodesk.AutoCAD.Colors.Color.FromRgb(0, 0, 1))) '' 210/7 RGB 0 0 1 is also Hex #000001 but this colour will display as Black on screen even though it is not Black
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGround", Autodesk.AutoCAD.Colors.Color.FromRgb(255, 255, 254))) '#FFFFFE
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGroundBlue", Autodesk.AutoCAD.Colors.Color.FromRgb(0, 121, 193))) '#0079C1
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGroundBrown", Autodesk.AutoCAD.Colors.Color.FromRgb(121, 68, 0))) '#794400
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGroundDarkGreen", Autodesk.AutoCAD.Colors.Color.FromRgb(0, 112, 60))) '#00703C
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGroundOrange", Autodesk.AutoCAD.Colors.Color.FromRgb(250, 166, 52))) 'FAA634
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGroundRed", Autodesk.AutoCAD.Colors.Color.FromRgb(227, 24, 55))) '#E31837
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBackGroundYellow", Autodesk.AutoCAD.Colors.Color.FromRgb(255, 210, 0))) '#FFD200
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBorder", Autodesk.AutoCAD.Colors.Color.FromRgb(227, 24, 55))) '#E31837
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBorderBlack", Autodesk.AutoCAD.Colors.Color.FromRgb(0, 0, 1))) '#000001  
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBorderGrey", Autodesk.AutoCAD.Colors.Color.FromRgb(145, 145, 145))) '#919191
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsBorderWhite", Autodesk.AutoCAD.Colors.Color.FromRgb(255, 255, 254))) '#FFFFFE
        ' The only entry set by colour index rather than by RGB.
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-M_RoadSignsOutline", Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)))
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-T_RoadSignsLegend", Autodesk.AutoCAD.Colors.Color.FromRgb(0, 0, 1))) '' 210/7 RGB 0 0 1 is also Hex #000001 but this colour will display as Black on screen even though it is not Black
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-T_RoadSignsLegendBlack", Autodesk.AutoCAD.Colors.Color.FromRgb(0, 0, 1))) '' 210/7 RGB 0 0 1 is also Hex #000001 but this colour will display as Black on screen even though it is not Black
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-T_RoadSignsLegendRed", Autodesk.AutoCAD.Colors.Color.FromRgb(227, 24, 55))) '#E31837
        SignageLayers.Add(New KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color)("C-Ss_40_10_90_72-T_RoadSignsLegendWhite", Autodesk.AutoCAD.Colors.Color.FromRgb(255, 255, 254))) '#FFFFFE
    End Sub
    ''' <summary>
    ''' Creates LayerName with its catalogue colour when the drawing lacks it; an existing layer is
    ''' left as it is, colour included, and a name not in SignageLayers is not created.
    ''' </summary>
    Public Sub CheckOrmakeLayer(LayerName As String, Db As Database)
        Using AcadTrans As Transaction = Db.TransactionManager.StartTransaction()
            Dim AcadLayTbl As LayerTable = AcadTrans.GetObject(Db.LayerTableId, OpenMode.ForRead)
            ' The table is opened for read and upgraded only when a layer has to be added.
            If Not AcadLayTbl.Has(LayerName) Then
                For Each KVPL As KeyValuePair(Of String, Autodesk.AutoCAD.Colors.Color) In SignageLayers
                    If KVPL.Key = LayerName Then
                        Dim AcadLayer As New LayerTableRecord With {.Name = KVPL.Key, .Color = KVPL.Value}
                        ' UpgradeOpen switches the open table to write mode, which Add requires.
                        AcadLayTbl.UpgradeOpen()
                        AcadLayTbl.Add(AcadLayer)
                        ' The commit happens only on this branch; otherwise the transaction ends
                        ' at End Using without a commit, and nothing was changed anyway.
                        AcadTrans.Commit()
                        AcadLayer.Dispose()
                        Exit For
                    End If
                Next
            End If
            AcadLayTbl.Dispose()
        End Using
    End Sub
    ''' <summary>
    ''' Builds the fixed list of nine directional styles; each call returns a new list.
    ''' </summary>
    Public Function GenerateDirectionalStyles() As List(Of DirectionalStyle)
        GenerateDirectionalStyles = New List(Of DirectionalStyle)
        ' Motorway is the only style with a step of 10 and a minimum of 100; Cyclist and
        ' Pedestrian share the narrowest range, 25 to 60.
        GenerateDirectionalStyles.Add(New DirectionalStyle(1, "C-Ss_40_10_90_72-M_RoadSignsBackGroundBlue", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite", "C-Ss_40_10_90_72-M_RoadSignsBorderWhite", 100, 400, 10, "Motorway"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(2, "C-Ss_40_10_90_72-M_RoadSignsBackGroundDarkGreen", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite", "C-Ss_40_10_90_72-M_RoadSignsBorderWhite", 50, 300, 2, "Primary"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(3, "C-Ss_40_10_90_72-M_RoadSignsBackGround", "C-Ss_40_10_90_72-T_RoadSignsLegendBlack", "C-Ss_40_10_90_72-M_RoadSignsBorderBlack", 50, 300, 2, "NonPrimary"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(4, "C-Ss_40_10_90_72-M_RoadSignsBackGround", "C-Ss_40_10_90_72-T_RoadSignsLegendBlack", "C-Ss_40_10_90_72-M_RoadSignsBorderBlack", 50, 400, 2, "Parking"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(5, "C-Ss_40_10_90_72-M_RoadSignsBackGroundBrown", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite", "C-Ss_40_10_90_72-M_RoadSignsBorderWhite", 50, 400, 2, "Tourist"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(6, "C-Ss_40_10_90_72-M_RoadSignsBackGround", "C-Ss_40_10_90_72-T_RoadSignsLegendRed", "C-Ss_40_10_90_72-M_RoadSignsBorder", 50, 300, 2, "MOD"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(7, "C-Ss_40_10_90_72-M_RoadSigns", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite", "C-Ss_40_10_90_72-M_RoadSignsBorderWhite", 50, 400, 2, "GoodsVehicle"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(8, "C-Ss_40_10_90_72-M_RoadSignsBackGroundBlue", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite", "C-Ss_40_10_90_72-M_RoadSignsBorderWhite", 25, 60, 2, "Cyclist"))
        GenerateDirectionalStyles.Add(New DirectionalStyle(9, "C-Ss_40_10_90_72-M_RoadSignsBackGroundBlue", "C-Ss_40_10_90_72-T_RoadSignsLegendWhite", "C-Ss_40_10_90_72-M_RoadSignsBorderWhite", 25, 60, 2, "Pedestrian"))
    End Function

    ''' <summary>
    ''' Reads the catalogue text file line by line into SignInfo records, one per line, in file
    ''' order.
    ''' </summary>
    Public Function GenerateDBTxt(SchTEXTName As String) As List(Of SignInfo)
        GenerateDBTxt = New List(Of SignInfo)
        Dim DbLine As String
        Dim InputArray As String()
        Using MyReader As StreamReader = My.Computer.FileSystem.OpenTextFileReader(SchTEXTName)
            Do While Not MyReader.EndOfStream
                DbLine = MyReader.ReadLine()
                ' Field 0 is the part id, 1 the shape, 2 the size type, 3 the initial scale, and
                ' field 4 onward the available sizes.
                InputArray = DbLine.Split(","c)
                Dim RawSet As New List(Of String)
                ' When a line has only four fields the loop runs zero times and the sizes list is
                ' empty; fewer than four fields raise an index exception, which this method does
                ' not catch.
                For r = 4 To UBound(InputArray)
                    RawSet.Add(InputArray(r))
                Next
                ' The container path swaps the last three characters of the catalogue path for
                ' "dwg", so "Signs.txt" becomes "Signs.dwg". Field 3 is converted implicitly to
                ' Double for InitialScale.
                Dim NewSign = New SignInfo(InputArray(0), Nothing, Nothing, RawSet, InputArray(2), InputArray(1), Left(SchTEXTName, Len(SchTEXTName) - 3) & "dwg", InputArray(3), Nothing, False, Nothing)
                GenerateDBTxt.Add(NewSign)
            Loop
        End Using


    End Function
    ''' <summary>
    ''' Looks up the first catalogue record whose PartId equals TryFindMe and returns a fresh record
    ''' built from it; the result is Nothing when no record matches.
    ''' </summary>
    Public Function ExtractData(SchDB As List(Of SignInfo), TryFindMe As String, BlockRecord As BlockTableRecord) As SignInfo
        ExtractData = Nothing
        For Each NewSign As SignInfo In SchDB
            If NewSign.PartId = TryFindMe Then
                ' Identity comes from the drawing block (name used as both PartId and
                ' BaseBlockName, comments as description), and sizing data comes from the
                ' catalogue. Uniform scaling is read from the block's BlockScaling setting.
                ExtractData = New SignInfo(BlockRecord.Name, BlockRecord.Name, BlockRecord.Comments, NewSign.Sizes, NewSign.Type, NewSign.Shape, NewSign.Container, NewSign.InitialScale, Nothing, If(BlockRecord.BlockScaling = BlockScaling.Uniform, True, False), Nothing)
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Maps each file name in the folder to its full path; GetFiles without a pattern lists only
    ''' the top folder, not subfolders.
    ''' </summary>
    Public Function GenerateImageList(ImageLocation As String) As List(Of KeyValuePair(Of String, String))
        GenerateImageList = New List(Of KeyValuePair(Of String, String))
        Dim Dir As New DirectoryInfo(ImageLocation)
        ' A missing folder makes GetFiles throw, and this method does not catch it.
        Dim fi() As FileInfo = Dir.GetFiles()
        For Each PhotoFile As FileInfo In fi
            GenerateImageList.Add(New KeyValuePair(Of String, String)(PhotoFile.Name, PhotoFile.FullName))
        Next

    End Function
    ''' <summary>
    ''' Returns a copy of the first image whose file name, minus its last four characters, equals
    ''' BlockName.
    ''' </summary>
    Public Function GrabImageFromFolderBasedOnBlockName(BlockName As String, ImageListings As List(Of KeyValuePair(Of String, String))) As Drawing.Bitmap
        For Each ImageListing As KeyValuePair(Of String, String) In ImageListings
            ' Stripping four characters fits a three-letter extension: "R101.png" gives "R101",
            ' but "R101.jpeg" gives "R101." and never matches.
            If BlockName = Left(ImageListing.Key, Len(ImageListing.Key) - 4) Then
                Using fs As New FileStream(ImageListing.Value, FileMode.Open), decoded As Drawing.Image = FromStream(fs)
                    ' A new Bitmap is built from the decoded image, so the result does not depend
                    ' on the stream and image released at End Using.
                    Return New Drawing.Bitmap(decoded)
                End Using
            End If
        Next
        ' Nothing tells the caller that no image in the listing matched.
        Return Nothing
    End Function
    ''' <summary>
    ''' Directional signs get a style-based name and all others keep their PartId; a size, when one
    ''' is given, is added after a hyphen, so "R101" with "600" becomes "R101-600".
    ''' </summary>
    Public Function GenerateBlockNames(SignInformation As SignInfo, DirectionalStyles As List(Of DirectionalStyle), Optional SelectedSize As String = Nothing) As String
        GenerateBlockNames = Nothing
        If SignInformation.Shape = "Directional" Then
            GenerateBlockNames = DirectionalBlockName(SignInformation, DirectionalStyles)
        Else
            GenerateBlockNames = SignInformation.PartId
        End If
        If Not IsNothing(SelectedSize) Then GenerateBlockNames = GenerateBlockNames & "-" & SelectedSize 'blockName are always the same regardless of Size since a block library is created for a specific size hence do not need to be considered here.
    End Function
    ''' <summary>
    ''' Gives directional signs a name that encodes their style. A base block from a container gets
    ''' a "DS" name, and any other directional block keeps its PartId.
    ''' </summary>
    Public Function DirectionalBlockName(SignInformation As SignInfo, DirectionalStyles As List(Of DirectionalStyle)) As String
        DirectionalBlockName = Nothing
        If SignInformation.PartId = SignInformation.BaseBlockName Then
            ' Directoinal Sign is part of original "containers" therefore the name change should apply accorindly to stand a chance next run to recognise announced block as previously inserted 
            Dim NameParts As String() = Split(SignInformation.PartId, "-")
            ' FindIndex returns -1 when no style has this name, and indexing the list with -1
            ' throws, which the caller's handling then receives.
            Dim StyleIndex As Integer = DirectionalStyles.FindIndex(Function(item) item.Name = SignInformation.DirectionalStyle)
            ' For PartId "X-Y-12-A" with style "Primary" (Index 2), the name becomes "DS2-12-A".
            DirectionalBlockName = "DS" & DirectionalStyles(StyleIndex).Index & "-" & NameParts(2) & "-" & NameParts(3)
        Else
            ' custom made Directional signs have typically an B-FRM or As shown in the Base Block Name
            DirectionalBlockName = SignInformation.PartId
        End If
    End Function
    ''' <summary>
    ''' Reports whether a block definition with exactly this name exists in the document, returning
    ''' False both when none exists and after any exception.
    ''' </summary>
    Public Function DoesBlockExist(CurrentlyOpenDrawing As Document, BlockName As String) As Boolean
        DoesBlockExist = False
        Try
            Dim db As Database = CurrentlyOpenDrawing.Database
                Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                    Dim blkTbl As BlockTable
                    blkTbl = AcadTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ' Names are compared case-sensitively one record at a time, rather than
                    ' through the table's own name lookup.
                    For Each blkId As ObjectId In blkTbl
                        Dim block As BlockTableRecord = DirectCast(AcadTrans.GetObject(blkId, OpenMode.ForRead), BlockTableRecord)
                        If block.Name = BlockName Then
                            DoesBlockExist = True
                            block.Dispose()
                            Exit For
                        End If
                        block.Dispose()
                    Next
                    blkTbl.Dispose()
                End Using
        Catch
            ' The message box is the only sign that the check failed; the function still returns
            ' False.
            MsgBox("Error: Unable TypeOf find status Of block", vbExclamation, "DoesBlockExist")
        End Try
    End Function
    ''' <summary>
    ''' Renames every block definition called BlockName to NewBlockName and returns True if at least
    ''' one was renamed. Exceptions are swallowed and leave the result False unless a rename had
    ''' already been counted.
    ''' </summary>
    Public Function RenameBlockRecord(CurrentlyOpenDrawing As Document, BlockName As String, NewBlockName As String) As Boolean
        ' Equal names count as success with no database access, so callers do not treat an
        ' unchanged name as a failure.
        If BlockName = NewBlockName Then Return True
        RenameBlockRecord = False
        Try
            Dim db As Database = CurrentlyOpenDrawing.Database
                Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                    Dim blkTbl As BlockTable
                    blkTbl = AcadTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ' The loop does not stop at the first match, so every record with the old name
                    ' is renamed.
                    For Each blkId As ObjectId In blkTbl
                        Dim block As BlockTableRecord = DirectCast(AcadTrans.GetObject(blkId, OpenMode.ForRead), BlockTableRecord)
                        If block.Name = BlockName Then
                            block.UpgradeOpen()
                            block.Name = NewBlockName
                            block.Dispose()
                            RenameBlockRecord = True
                        End If
                        block.Dispose()
                    Next
                    ' Committing makes the new name visible to the later transactions that look
                    ' the block up by that name.
                    AcadTrans.Commit()
                    blkTbl.Dispose()
                End Using
        Catch

        End Try
    End Function
    ''' <summary>
    ''' Erases the most recently added entity in the drawing and returns 1, or returns 0 when the
    ''' editor finds nothing to select.
    ''' </summary>
    Public Function DeleteLastEntity(CurrentlyOpenDrawing As Document) As Integer
        DeleteLastEntity = 0
        Dim AcadEd As Editor
        AcadEd = CurrentlyOpenDrawing.Editor

        Dim db As Database = CurrentlyOpenDrawing.Database
            Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                ' SelectLast picks the last entity added; InsertRemoteBlockIntoDrawing relies on
                ' that being the reference -INSERTCONTENT just placed.
                Dim PSR As PromptSelectionResult = AcadEd.SelectLast
                Dim TmpSS As SelectionSet = PSR.Value
                If TmpSS IsNot Nothing AndAlso TmpSS.Count > 0 Then
                    DeleteLastEntity = DeleteLastEntity + 1
                    ' Only the first selected object is erased, so the count is never more than 1.
                    Dim DBO As DBObject = AcadTrans.GetObject(TmpSS(0).ObjectId, OpenMode.ForWrite)
                    DBO.Erase()
                    DBO.Dispose()
                End If
                ' The commit also runs when nothing was selected, which leaves the drawing
                ' unchanged.
                AcadTrans.Commit()
            End Using

    End Function

    ''' <summary>
    ''' Erases every reference to BlockName in model or paper space and returns how many were
    ''' erased. On an exception the transaction ends without a commit, so none of the erasures are
    ''' kept.
    ''' </summary>
    Public Function DeleteBlockRefs(CurrentlyOpenDrawing As Document, BlockName As String, ModelSpace As Boolean) As Integer
        DeleteBlockRefs = 0
        Try
            Dim db As Database = CurrentlyOpenDrawing.Database
                Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                    Dim TargetSpace As BlockTableRecord = Nothing
                    ' Paper space here is the block record returned by GetBlockPaperSpaceId for
                    ' this database.
                    If ModelSpace Then
                        TargetSpace = AcadTrans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead)
                    Else
                        TargetSpace = AcadTrans.GetObject(SymbolUtilityServices.GetBlockPaperSpaceId(db), OpenMode.ForRead)
                    End If
                    ' Comparing each ObjectId's runtime class lets non-reference entities be
                    ' skipped without opening them.
                    Dim blkRefType As RXClass = RXObject.GetClass(GetType(BlockReference))
                    For Each ID As ObjectId In TargetSpace
                        ' Only block references are opened; other entity types are skipped.
                        If ID.ObjectClass Is blkRefType Then
                            Dim TargetEnt As BlockReference = DirectCast(AcadTrans.GetObject(ID, OpenMode.ForRead), BlockReference)
                            Debug.Print("Matches: " & TargetEnt.Name)
                            If TargetEnt.Name = BlockName Then
                                TargetEnt.UpgradeOpen()
                                TargetEnt.Erase()
                                DeleteBlockRefs = DeleteBlockRefs + 1
                                TargetEnt.Dispose()
                            End If
                        End If
                    Next
                    ' The erasures take effect only through this commit.
                    AcadTrans.Commit()
                    TargetSpace.Dispose()
                End Using
        Catch

        End Try
        'Not used in this tool as no deletion occurs
    End Function

    ''' <summary>
    ''' Looks up a text style by name inside the caller's transaction and returns its id, or
    ''' ObjectId.Null when none matches.
    ''' </summary>
    Public Function GetTextStyleId(TextStyleName As String, Currentdb As Database, CurrentTrans As Transaction) As ObjectId
        GetTextStyleId = New ObjectId
        ' The final True argument opens erased records too, so an erased style with the same name
        ' can also match.
        Using acLyrTbl As SymbolTable = DirectCast(CurrentTrans.GetObject(Currentdb.TextStyleTableId, OpenMode.ForRead, True), SymbolTable)
            For Each acObjId As ObjectId In acLyrTbl
                Using AcadTxtstyTbl As TextStyleTableRecord = CurrentTrans.GetObject(acObjId, OpenMode.ForRead, True)
                    ' The loop keeps going after a match, so the last matching record wins.
                    If AcadTxtstyTbl.Name = TextStyleName Then
                        GetTextStyleId = AcadTxtstyTbl.ObjectId
                    End If
                End Using
            Next
        End Using
    End Function
    ''' <summary>
    ''' Moves a directional sign's entities from the generic legend, background and border layers
    ''' onto the layers of its style, and adjusts attribute definitions. It returns False if any
    ''' step throws.
    ''' </summary>
    Public Function UpdateDirectionalSign(CurrentlyOpenDrawing As Document, NewBlockName As String, SignInformation As SignInfo, DirectionalStyles As List(Of DirectionalStyle)) As Boolean
        UpdateDirectionalSign = True
        Try
            ' CheckOrmakeLayer only creates names listed in SignageLayers, so that list must be
            ' filled before the layer checks below.
            GenerateSignageLayers()
            Dim OldTextLayer As String = "C-Ss_40_10_90_72-T_RoadSignsLegend"
            Dim NewTextLayer As String = Nothing
            Dim OldBgLayer As String = "C-Ss_40_10_90_72-M_RoadSignsBackGround"
            Dim NewBgLayer As String = Nothing
            Dim OldBorLayer As String = "C-Ss_40_10_90_72-M_RoadSignsBorder"
            Dim NewBorLayer As String = Nothing


            ' When more than one style has the same name, the last one wins; when none matches,
            ' the three new layer names stay Nothing.
            For Each DStyle As DirectionalStyle In DirectionalStyles
                If DStyle.Name = SignInformation.DirectionalStyle Then
                    NewTextLayer = DStyle.LegendLayer
                    NewBgLayer = DStyle.BackLayer
                    NewBorLayer = DStyle.BorderLayer
                End If
            Next
            ' None of the styles from GenerateDirectionalStyles uses the plain legend layer, so
            ' for them this early exit is never taken.
            If OldTextLayer = NewTextLayer And OldBgLayer = NewBgLayer And OldBorLayer = NewBorLayer Then Exit Function 'no need to change layer in each entity

            Dim db As Database = CurrentlyOpenDrawing.Database
                ' Each new layer is created in its own committed transaction, so it already exists
                ' when entities are assigned to it in the transaction below.
                CheckOrmakeLayer(NewTextLayer, db)
                CheckOrmakeLayer(NewBgLayer, db)
                CheckOrmakeLayer(NewBorLayer, db)

                Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                    Using blkTbl As BlockTable = DirectCast(AcadTrans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                        For Each blkId As ObjectId In blkTbl
                            Using Block As BlockTableRecord = DirectCast(AcadTrans.GetObject(blkId, OpenMode.ForRead), BlockTableRecord)
                                If Block.Name = NewBlockName Then
                                    For Each EntId As ObjectId In Block
                                        ' The fourth argument forces entities on locked layers to
                                        ' open for write, so locked layers do not block the
                                        ' change.
                                        Using dbo As DBObject = AcadTrans.GetObject(EntId, OpenMode.ForWrite, False, True)
                                            Using ent As Entity = DirectCast(dbo, Entity)
                                                ' The three checks run in sequence, so a layer
                                                ' assigned by one line is tested again by the next.
                                                ' For MOD the border layer is the same before and
                                                ' after, which leaves those entities where they are.
                                                If ent.Layer = OldTextLayer Then ent.Layer = NewTextLayer
                                                If ent.Layer = OldBgLayer Then ent.Layer = NewBgLayer
                                                If ent.Layer = OldBorLayer Then ent.Layer = NewBorLayer

                                                ' Only attribute definitions get text-style and tag
                                                ' changes; the layer moves above apply to every
                                                ' entity.
                                                If TypeOf dbo Is Autodesk.AutoCAD.DatabaseServices.AttributeDefinition Then
                                                    Dim attDefBlock As AttributeDefinition = DirectCast(ent, AttributeDefinition)
                                                    Console.WriteLine("Automatic Attribute Text Colour Change")
                                                    ' These six styles give attribute text the
                                                    ' TRANSPORTMEDIUM style; when the drawing has no
                                                    ' such style, Null is assigned.
                                                    If SignInformation.DirectionalStyle = "Motorway" Or SignInformation.DirectionalStyle = "Primary" Or SignInformation.DirectionalStyle = "Tourist" Or SignInformation.DirectionalStyle = "GoodsVehicle" Or SignInformation.DirectionalStyle = "Cyclist" Or SignInformation.DirectionalStyle = "Pedestrian" Then
                                                        attDefBlock.TextStyleId = GetTextStyleId("TRANSPORTMEDIUM", db, AcadTrans) 'If there is a need to change the colour of any particular sign label then carefully check that perticular sign today for a case for what to change
                                                    End If
                                                    ' Only definitions whose tag starts with "B" are
                                                    ' replaced, and only for Motorway and Primary, with
                                                    ' a fixed tag and default text.
                                                    If Left(attDefBlock.Tag, 1) = "B" Then
                                                        If SignInformation.DirectionalStyle = "Motorway" Then
                                                            attDefBlock.Tag = "M!62"
                                                            attDefBlock.TextString = "M!62"
                                                            attDefBlock.TextStyleId = GetTextStyleId("TRANSPORTMOTORWAY", db, AcadTrans) 'If there is a need to change the colour of any particular sign label then carefully check that perticular sign today for a case for what to change
                                                        End If
                                                        If SignInformation.DirectionalStyle = "Primary" Then
                                                            attDefBlock.Tag = "A!650"
                                                            attDefBlock.TextString = "A!650"
                                                            ' This RGB value is the same as the colour of the
                                                            ' orange background layer in SignageLayers.
                                                            attDefBlock.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(250, 166, 52)
                                                        End If
                                                    End If

                                                End If

                                            End Using
                                        End Using
                                    Next
                                End If
                            End Using
                        Next
                    End Using
                    ' All layer and attribute edits are kept by this single commit; an exception
                    ' before it discards them all.
                    AcadTrans.Commit()
                End Using


        Catch
            ' Any failure, including a missing style or a short name, is reported only through
            ' this False result.
            UpdateDirectionalSign = False
        End Try
    End Function
    ''' <summary>
    ''' Writes new text into the attributes of one block reference whose tags are keys in the
    ''' dictionary; other attributes keep their values.
    ''' </summary>
    Public Sub UpdateAttributeValues(BlockID As ObjectId, AttributeTagsValues As Dictionary(Of String, String))

        Using trans As Transaction = BlockID.Database.TransactionManager.StartTransaction()
            ' ObjectId.GetObject works through the transaction started just above, so the objects
            ' it opens belong to that transaction.
            Dim br As BlockReference = DirectCast(BlockID.GetObject(OpenMode.ForRead), BlockReference)
            Dim attCol As AttributeCollection = br.AttributeCollection
            For Each objID As ObjectId In attCol
                Dim attRef As AttributeReference = DirectCast(objID.GetObject(OpenMode.ForWrite), AttributeReference)
                ' Tag lookup uses the dictionary's own comparer, which is case-sensitive unless
                ' the caller supplied another.
                If AttributeTagsValues.ContainsKey(attRef.Tag) Then
                    attRef.TextString = AttributeTagsValues(attRef.Tag)
                    ' Realignment recalculates the text position for the new string, so aligned or
                    ' centred attributes stay in place.
                    attRef.AdjustAlignment(BlockID.Database)
                End If
            Next
            trans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Turns a requested size into a scale factor based on the sign's size type, returning 0 for an
    ''' unknown type. DeclaredSize is converted from string implicitly.
    ''' </summary>
    Public Function DetermineScaleFactor(SignInformation As SignInfo, DeclaredSize As String) As Double
        DetermineScaleFactor = 0
        If SignInformation.Type.ToLower = "mm" Or SignInformation.Type.ToLower = "xht" Then
            ' For "mm" or "xht", size 600 with InitialScale 300 gives 600 / 300 = 2.
            Return DeclaredSize / SignInformation.InitialScale
        ElseIf SignInformation.Type.ToLower = "sw" Then 'SW - Specific Width in mm (of the array of signs)
            ' For "sw", size 1200 with InitialScale 0.5 gives (1200 / 4) * 0.5 = 150.
            Return (DeclaredSize / 4) * SignInformation.InitialScale
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Flags the most recently added block reference so its graphics are redrawn; it returns 2 when
    ''' it found one and 0 otherwise.
    ''' </summary>
    Public Function UpdateGraphicsInLastObect(CurrentlyOpenDrawing As Document) As Integer
        UpdateGraphicsInLastObect = 0
        Dim AcadEd As Editor
        AcadEd = CurrentlyOpenDrawing.Editor

        Dim db As Database = CurrentlyOpenDrawing.Database
            Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                Dim PSR As PromptSelectionResult = AcadEd.SelectLast
                Dim TmpSS As SelectionSet = PSR.Value
                If TmpSS IsNot Nothing AndAlso TmpSS.Count > 0 Then
                    ' The counter is raised here and again after the flag, which is why success
                    ' returns 2.
                    UpdateGraphicsInLastObect = UpdateGraphicsInLastObect + 1
                    Dim BR As BlockReference = DirectCast(AcadTrans.GetObject(TmpSS(0).ObjectId, OpenMode.ForWrite), BlockReference)
                    ' RecordGraphicsModified marks the reference as visually changed, so its
                    ' display is refreshed after the transaction commits.
                    BR.RecordGraphicsModified(True)
                    UpdateGraphicsInLastObect = UpdateGraphicsInLastObect + 1
                    BR.Dispose()
                End If
                AcadTrans.Commit()
            End Using

    End Function

    ''' <summary>
    ''' Flags every reference to BlockName in model or paper space for redraw and returns how many
    ''' were flagged.
    ''' </summary>
    Public Function UpdateBlockReference(CurrentlyOpenDrawing As Document, BlockName As String, ModelSpace As Boolean) As Integer
        UpdateBlockReference = 0
        Dim db As Database = CurrentlyOpenDrawing.Database
            Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                Dim TargetSpace As BlockTableRecord = Nothing
                If ModelSpace Then
                    TargetSpace = AcadTrans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead)
                Else
                    TargetSpace = AcadTrans.GetObject(SymbolUtilityServices.GetBlockPaperSpaceId(db), OpenMode.ForRead)
                End If
                Dim blkRefType As RXClass = RXObject.GetClass(GetType(BlockReference))
                For Each ID As ObjectId In TargetSpace
                    If ID.ObjectClass Is blkRefType Then
                        ' Opening with forceOpenOnLockedLayer means references on locked layers
                        ' can still be upgraded and flagged.
                        Dim TargetEnt As BlockReference = DirectCast(AcadTrans.GetObject(ID, OpenMode.ForRead, False, True), BlockReference)
                        If TargetEnt.Name = BlockName Then
                            TargetEnt.UpgradeOpen()
                            TargetEnt.RecordGraphicsModified(True)
                            UpdateBlockReference = UpdateBlockReference + 1
                            TargetEnt.Dispose()
                        End If
                    End If
                Next
                TargetSpace.Dispose()
                AcadTrans.Commit()
            End Using
    End Function
    ''' <summary>
    ''' Scales the geometry of the block definition in place by the factor for DeclaredSize and
    ''' returns that factor. It returns -1 when the size equals InitialScale, and then nothing
    ''' changes.
    ''' </summary>
    Public Function ScaleBlockRecord(CurrentlyOpenDrawing As Document, NewBlockName As String, SignInformation As SignInfo, DeclaredSize As String) As Double
        ' The string size is compared with the Double InitialScale numerically, so "300" equals
        ' 300.
        If SignInformation.InitialScale = DeclaredSize Then
            Return -1
        Else
            ScaleBlockRecord = DetermineScaleFactor(SignInformation, DeclaredSize)
        End If

        Dim db As Database = CurrentlyOpenDrawing.Database
            Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                Using blkTbl As BlockTable = DirectCast(AcadTrans.GetObject(db.BlockTableId, OpenMode.ForRead, True), BlockTable)
                    For Each blkId As ObjectId In blkTbl
                        ' Every block record is opened for write, including those whose name does
                        ' not match.
                        Using Block As BlockTableRecord = DirectCast(AcadTrans.GetObject(blkId, OpenMode.ForWrite, True), BlockTableRecord)
                            If Block.Name = NewBlockName Then
                                For Each EntId As ObjectId In Block
                                    Using dbo As DBObject = AcadTrans.GetObject(EntId, OpenMode.ForWrite, True, True)
                                        Using ent As Entity = DirectCast(dbo, Entity)
                                            Debug.WriteLine("ENTITIY: " & ent.GetType.FullName)
                                            ' Scaling about the origin keeps the block's base
                                            ' point fixed: with factor 2, an entity at (100,0)
                                            ' moves to (200,0).
                                            ent.TransformBy(Matrix3d.Scaling(ScaleBlockRecord, New Point3d(0, 0, 0)))
                                        End Using
                                    End Using
                                Next
                                ' For dynamic blocks the evaluation graph stored under the
                                ' ACAD_ENHANCEDBLOCK entry is walked and each node opened, but
                                ' nothing is changed and only debug text is written.
                                If Block.IsDynamicBlock Then
                                    Dim blkDict As DBDictionary = DirectCast(AcadTrans.GetObject(Block.ExtensionDictionary, OpenMode.ForRead, True), DBDictionary)
                                    For Each DE As DBDictionaryEntry In blkDict
                                        Debug.WriteLine("DICTIONARY:  " & DE.Key & "--> " & DE.Value.ToString)
                                    Next
                                    Dim BaseDBO As DBObject = AcadTrans.GetObject(blkDict.GetAt("ACAD_ENHANCEDBLOCK"), OpenMode.ForRead, True)
                                    Dim BaseID As ObjectId = BaseDBO.ObjectId
                                    ' EvalGraph comes from AutoCAD's Internal namespace.
                                    Dim tempEvalGraph As Autodesk.AutoCAD.Internal.DatabaseServices.EvalGraph = DirectCast(AcadTrans.GetObject(BaseID, OpenMode.ForRead), Autodesk.AutoCAD.Internal.DatabaseServices.EvalGraph)
                                    Dim NodeIndices As Integer() = tempEvalGraph.GetAllNodes()
                                    For Each Index As Integer In NodeIndices
                                        Dim uIndex As UInteger = CUInt(Index)
                                        Dim gNode As DBObject = tempEvalGraph.GetNode(uIndex, OpenMode.ForRead, AcadTrans)
                                        Debug.WriteLine("333")
                                    Next
                                End If
                            End If
                        End Using
                    Next
                End Using
                ' The scaled entities are kept only through this commit.
                AcadTrans.Commit()
            End Using
        Return ScaleBlockRecord
    End Function
    ''' <summary>
    ''' Main insertion path: makes sure the named definition exists (importing, renaming and
    ''' restyling it if needed), then inserts a reference at the point with the scale factor for the
    ''' selected size.
    ''' </summary>
    Public Sub InsertRemoteBlockIntoDrawing(CurrentlyOpenDrawing As Document, SignInformation As SignInfo, AcadEd As Editor, insertionPoint As Point3d, SelectedSize As String, DirectionalStyles As List(Of DirectionalStyle))
        ' No size is passed, so the definition name has no size suffix, and every size of a sign
        ' shares one definition and differs only by reference scale.
        Dim NewBlockName As String = GenerateBlockNames(SignInformation, DirectionalStyles)
        Dim BlockIntoDrawingScaleFactor As Double = 1
        ' Without a selected size the factor stays 1; with one, an unknown size type gives 0, and
        ' InsertBlockIntoDrawing then leaves the scale unset.
        If Not IsNothing(SelectedSize) Then BlockIntoDrawingScaleFactor = DetermineScaleFactor(SignInformation, SelectedSize)

        ' An existing definition is reused as it is, so changes in the container drawing are not
        ' imported again.
        If DoesBlockExist(CurrentlyOpenDrawing, NewBlockName) = False Then

            Debug.Print("Block [" & NewBlockName & "] will be imported!")
            ' Both system variables are saved so the Finally block can restore the user's settings
            ' even if the command fails.
            Dim CurrentCmdecho As Short = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("cmdecho"), Short)
            Dim CurrentAttreq As Short = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("attreq"), Short)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("cmdecho", 0)
            ' Setting attreq to 0 stops the command from prompting for attribute values, and
            ' cmdecho 0 keeps its prompts off the command line.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("attreq", 0)

            Try
            ' The arguments answer the command's prompts: the container file, the base block name,
            ' the insertion point, scale 1 and rotation 0.
            If SignInformation.UniformScale Then
                AcadEd.Command("-INSERTCONTENT",
               SignInformation.Container,
               SignInformation.BaseBlockName,
               insertionPoint,
               1,
               0)
            Else
                ' The non-uniform branch answers one extra scale prompt with 1.
                AcadEd.Command("-INSERTCONTENT",
               SignInformation.Container,
               SignInformation.BaseBlockName,
               insertionPoint,
               1,
               1,
               0)
            End If

            '--------------------------Comment on FullName vs basename section of documentation---------------------
            Finally
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("attreq", CurrentAttreq)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("cmdecho", CurrentCmdecho)
            End Try

            ' The command places a reference as well as the definition; only the definition is
            ' wanted, so the last entity is erased, and exactly one must go.
            Dim EntitiesDeleted As Integer = DeleteLastEntity(CurrentlyOpenDrawing)
            If EntitiesDeleted <> 1 Then
                MsgBox("Error: The insertion workflow encountered an issue deleting the temp block. Aborting!", vbExclamation, "Error")
                Exit Sub
            End If
            ' The rename must come before the directional update and the insertion, because both
            ' look the definition up by its new name.
            If Not RenameBlockRecord(CurrentlyOpenDrawing, SignInformation.BaseBlockName, NewBlockName) Then
                MsgBox("Error: The insertion workflow encountered an issue renaming the temp block. Aborting!", vbExclamation, "Error")
                Exit Sub
            End If
            ' Only directional signs need their layers remapped; a failure here is reported, but
            ' the insertion still goes ahead.
            If SignInformation.Shape = "Directional" Then
                If Not UpdateDirectionalSign(CurrentlyOpenDrawing, NewBlockName, SignInformation, DirectionalStyles) Then
                    MsgBox("Unknown Error: Directoinal sign may not appear as required!", vbExclamation, "Error")
                End If
            End If
        Else
            ' Both branches reach the insertion below, so a reference is inserted whether or not
            ' the definition was imported.
            Debug.Print("Block [" & NewBlockName & "] is already in the drawing")
        End If

        ' This is the reference the user keeps, carrying the size-based scale factor.
        InsertBlockIntoDrawing(CurrentlyOpenDrawing, NewBlockName, insertionPoint, BlockIntoDrawingScaleFactor)

        ' Redraws the reference just inserted so that earlier edits to the definition show on
        ' screen.
        UpdateGraphicsInLastObect(CurrentlyOpenDrawing)

    End Sub
    ''' <summary>
    ''' Inserts one reference to the named definition in the current space and gives it an attribute
    ''' reference for each attribute definition. Nothing is inserted when no definition has that
    ''' name.
    ''' </summary>
    Public Sub InsertBlockIntoDrawing(CurrentlyOpenDrawing As Document, BlockName As String, InsertionPoint As Point3d, Optional ScaleFactor As Double = Nothing)

        ' Locking the document allows edits when the call does not come from a command context,
        ' such as a modeless window.
        Using CurrentlyOpenDrawing.LockDocument()
            Dim db As Database = CurrentlyOpenDrawing.Database()
                Using AcadTrans As Transaction = CurrentlyOpenDrawing.TransactionManager.StartTransaction()
                    Using blkTbl As BlockTable = AcadTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                        For Each blkId As ObjectId In blkTbl
                            Using Block As BlockTableRecord = AcadTrans.GetObject(blkId, OpenMode.ForRead)
                                If Block.Name = BlockName Then
                                    ' A Double parameter defaulting to Nothing is 0, so leaving
                                    ' out ScaleFactor keeps the reference's default scale of 1.
                                    Using blkRef As New BlockReference(InsertionPoint, blkId)

                                        ' A zero factor, from an omitted argument or an unknown
                                        ' size type, skips the scaling instead of applying 0.
                                        If ScaleFactor <> 0 Then blkRef.ScaleFactors = New Scale3d(ScaleFactor)
                                        ' CurrentSpaceId is model space or the active paper-space
                                        ' layout, whichever the user is working in.
                                        Using acBtrTbl As BlockTableRecord =
                            DirectCast(AcadTrans.GetObject(db.CurrentSpaceId,
                            OpenMode.ForWrite), BlockTableRecord)

                                            acBtrTbl.AppendEntity(blkRef)
                                            AcadTrans.AddNewlyCreatedDBObject(blkRef, True)
                                            ' Attribute references are not created automatically
                                            ' for a new reference, so each definition is copied in
                                            ' through the block transform to match position, scale
                                            ' and rotation.
                                            For Each attId As ObjectId In Block
                                                Using dbo As DBObject = attId.GetObject(OpenMode.ForNotify)
                                                    If TypeOf dbo Is Autodesk.AutoCAD.DatabaseServices.AttributeDefinition Then
                                                        Dim attDef As AttributeDefinition = DirectCast(dbo, AttributeDefinition)

                                                        Using attRef As New AttributeReference()
                                                            ' Attribute references start with the definitions'
                                                            ' default text; UpdateAttributeValues can change it
                                                            ' later.
                                                            attRef.SetAttributeFromBlock(attDef, blkRef.BlockTransform)
                                                            blkRef.AttributeCollection.AppendAttribute(attRef)
                                                            AcadTrans.AddNewlyCreatedDBObject(attRef, True)
                                                        End Using
                                                    End If
                                                End Using
                                            Next
                                        End Using
                                    End Using
                                End If
                            End Using
                        Next


                    End Using

                    AcadTrans.Commit()
                End Using
        End Using
        ' Refreshing the screen and pumping pending window messages makes the new reference appear
        ' before any next step runs.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Copies the definition named PartId from the container drawing into the current drawing,
    ''' unless a definition with that name is already present.
    ''' </summary>
    Public Sub InsertBlockRecordIntoDrawing(SignInformation As SignInfo, CurrentlyOpenDrawing As Document)
        Dim db As Database = CurrentlyOpenDrawing.Database()
            Using AcadTrans As Transaction = db.TransactionManager.StartTransaction()
                Dim blkTbl As BlockTable = AcadTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                For Each blkId As ObjectId In blkTbl
                    Dim blk As BlockTableRecord = AcadTrans.GetObject(blkId, OpenMode.ForRead)
                    ' The local check runs first, so the clone below never replaces a definition
                    ' the drawing already has.
                    If blk.Name = SignInformation.PartId Then
                        Console.WriteLine(SignInformation.PartId.ToString & " is already in local drawing" & vbCrLf)
                        Exit Sub
                    End If
                Next
            End Using
            ' A Database built with no default objects is filled entirely by ReadDwgFile and is
            ' never opened in the editor.
            Using rmtDb As New Database(False, True)
                ' The file is opened for reading with shared read access; the final empty string
                ' is the password.
                rmtDb.ReadDwgFile(SignInformation.Container, FileShare.Read, True, "")
                Using AcadTrans As Transaction = rmtDb.TransactionManager.StartTransaction()
                    Dim blkTbl As BlockTable = AcadTrans.GetObject(rmtDb.BlockTableId, OpenMode.ForRead)
                    For Each blkId As ObjectId In blkTbl
                        Dim blk As BlockTableRecord = AcadTrans.GetObject(blkId, OpenMode.ForRead)
                        If blk.Name = SignInformation.PartId Then
                            Dim idCol As New ObjectIdCollection
                            idCol.Add(blk.ObjectId)
                            blk.Dispose()
                            Dim idMap As New IdMapping
                            ' WblockCloneObjects brings in the definition with everything it
                            ' depends on, such as layers and styles; records with the same name
                            ' are replaced.
                            rmtDb.WblockCloneObjects(idCol, db.BlockTableId, idMap, DuplicateRecordCloning.Replace, False)
                        End If
                    Next
                End Using
            End Using
    End Sub
    ''' <summary>
    ''' Copies every model-space entity on LayerName from another drawing into the active drawing's
    ''' model space.
    ''' </summary>
    Public Sub WblockLayerIN(SourceDrawing As String, LayerName As String)
        Using sourceDb As Database = New Database(False, True) 'rmtDb
        Dim sourceDbTrMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager = sourceDb.TransactionManager
        Dim currentDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim targetDb As Database = currentDoc.Database 'localDB
        Dim targetDbTrMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager = currentDoc.TransactionManager
        ' The source drawing is read into memory without being opened in the editor.
        sourceDb.ReadDwgFile(SourceDrawing, FileShare.Read, True, "")
        Using AcadTrans As Transaction = sourceDbTrMgr.StartTransaction()
        Using targetTrans As Transaction = targetDbTrMgr.StartTransaction()
        Dim sourceBlkTbl As BlockTable = sourceDb.BlockTableId.GetObject(OpenMode.ForRead)
        ' Only model space of the source is searched, so entities inside block definitions or
        ' layouts are not copied.
        Dim sourceModelSpace As BlockTableRecord = AcadTrans.GetObject(sourceBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
        Dim acBlkTbl As BlockTable = DirectCast(targetDb.BlockTableId.GetObject(OpenMode.ForWrite), BlockTable)
        Dim acBlkTblRec As BlockTableRecord = DirectCast(acBlkTbl(BlockTableRecord.ModelSpace).GetObject(OpenMode.ForWrite), BlockTableRecord)


        Dim idCol As New ObjectIdCollection
        Dim entSrc As Entity = Nothing

        For Each id As ObjectId In sourceModelSpace
            entSrc = DirectCast(AcadTrans.GetObject(id, OpenMode.ForRead), Entity)
            If entSrc.Layer = LayerName Then

                ' Hatch boundary objects are added as well, so the copies keep their link to the
                ' hatch; the type test matches the class name exactly.
                If entSrc.GetType.Name = "Hatch" Then
                    Dim sourceHatch As Hatch = entSrc
                    Dim col As ObjectIdCollection = sourceHatch.GetAssociatedObjectIds
                    For i As Integer = 0 To col.Count - 1
                        idCol.Add(col.Item(i))
                    Next
                End If
                idCol.Add(entSrc.ObjectId)

            End If
        Next


        Dim idMap As New IdMapping

        ' Cloning by id lets the source database create the copies directly in the target model
        ' space, replacing records whose names clash.
        sourceDb.WblockCloneObjects(idCol, acBlkTblRec.ObjectId, idMap, DuplicateRecordCloning.Replace, False)
        ' Only the target transaction is committed; the source was only read.
        targetTrans.Commit()

        End Using
        End Using
        sourceDbTrMgr.Dispose()
        End Using

    End Sub
    ''' <summary>
    ''' Finds the catalogue record for a drawing block by trying progressively looser forms of its
    ''' name until one matches.
    ''' </summary>
    Public Function CompileData(SchDB As List(Of SignInfo), BlockRecord As BlockTableRecord) As SignInfo
        Dim TryFindMe As String = BlockRecord.Name

        ' The full block name is tried first.
        CompileData = ExtractData(SchDB, TryFindMe, BlockRecord)
        If IsNothing(CompileData) Then
            If BlockRecord.Name.Contains(".") Then
                ' The second try keeps the text before the first dot plus one character after it,
                ' so "R101.3a" becomes "R101.3".
                TryFindMe = BlockRecord.Name.Split(".")(0) & "." & Left(BlockRecord.Name.Split(".")(1), 1)
                CompileData = ExtractData(SchDB, TryFindMe, BlockRecord)
            End If
            If IsNothing(CompileData) AndAlso BlockRecord.Name.Contains("_") Then
                ' The third try uses only the text before the first underscore, so "R101_L"
                ' becomes "R101".
                TryFindMe = BlockRecord.Name.Split("_")(0)
                CompileData = ExtractData(SchDB, TryFindMe, BlockRecord)
            End If
            If IsNothing(CompileData) Then
                ' The last try uses the first four characters, so "R1010X" becomes "R101"; when
                ' nothing matches the result stays Nothing.
                TryFindMe = Left(BlockRecord.Name, 4)
                CompileData = ExtractData(SchDB, TryFindMe, BlockRecord)
            End If
        End If

    End Function

End Module
