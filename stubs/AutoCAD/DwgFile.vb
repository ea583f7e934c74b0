' Stand-in for AutoCAD's drawing file reader and writer: drawings and templates keep their .dwg and
' .dwt names but hold plain text, one record a line, "KIND|key=value|key=value...". Lines starting
' with # are comments. Kinds: MEASUREMENT, LINETYPE, TEXTSTYLE, LAYER (with its hex handle), BLOCK,
' ENTITY (in the block named by "block", model space when none), FILTER (path "Parent/Child"),
' OBJECTLAYER (Civil 3D object type and layer) and STYLE (Civil 3D point and label styles). Layers
' keep the handles written for them, and an entity may come before the layer or block that it names.
Imports System.Globalization
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.Civil.DatabaseServices.Styles

Namespace Autodesk.AutoCAD.DatabaseServices
    Friend Module DwgFile
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Private Function Fields(line As String) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each part In line.Split("|"c).Skip(1)
                Dim eq = part.IndexOf("="c)
                If eq > 0 Then d(part.Substring(0, eq).Trim()) = part.Substring(eq + 1)
            Next
            Return d
        End Function

        Private Function Value(f As Dictionary(Of String, String), key As String, Optional fallback As String = "") As String
            Return If(f.ContainsKey(key), f(key), fallback)
        End Function

        ''' <summary>
        ''' AutoCAD's Database.ReadDwgFile keeps the handle of every object it reads. Here only
        ''' LAYER records keep their written handles. Entities get fresh handles, so attribute
        ''' owners and hatch boundaries are matched through the "id" labels written for them.
        ''' </summary>
        Friend Sub Read(db As Database, fileName As String)
            If Not IO.File.Exists(fileName) Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Drawing file not found: " & fileName)
            Dim labels As New Dictionary(Of String, Entity)(StringComparer.OrdinalIgnoreCase)
            Dim links As New List(Of KeyValuePair(Of Hatch, String))
            Dim tree = db.LayerFilters
            Dim lines = IO.File.ReadAllLines(fileName).Select(Function(l) l.Trim()).Where(Function(l) l <> "" AndAlso Not l.StartsWith("#")).ToList()
            Dim kindOf = Function(l As String) l.Split("|"c)(0).Trim().ToUpperInvariant()
            ' Records keep the handles written for them, the rest are numbered above those, and
            ' entities come after the layers and blocks that they name.
            db.NextHandle = Math.Max(db.NextHandle, lines.Select(Function(l) Long.Parse(Value(Fields(l), "handle", "0"), NumberStyles.HexNumber) + 1).DefaultIfEmpty(0).Max())
            For Each line In lines.OrderBy(Function(l) kindOf(l) = "ENTITY")
                Dim kind = kindOf(line)
                Dim f = Fields(line)
                Select Case kind
                    Case "MEASUREMENT"
                        db.Measurement = DirectCast([Enum].Parse(GetType(MeasurementValue), Value(f, "value", "Metric")), MeasurementValue)
                    Case "LINETYPE"
                        If Not db.LinetypeTable.Has(f("name")) Then db.LinetypeTable.AddRecord(New LinetypeTableRecord With {.Name = f("name")})
                    Case "TEXTSTYLE"
                        Dim style = If(DirectCast(db.TextStyleTable.Find(f("name")), TextStyleTableRecord), New TextStyleTableRecord With {.Name = f("name")})
                        style.Font = New GraphicsInterface.FontDescriptor(Value(f, "font"), False, False, 0, 0)
                        If style.Db Is Nothing Then db.TextStyleTable.AddRecord(style)
                    Case "LAYER"
                        Dim layer = DirectCast(db.LayerTable.Find(f("name")), LayerTableRecord)
                        If layer Is Nothing Then
                            layer = New LayerTableRecord With {.Name = f("name"), .HandleValue = Long.Parse(Value(f, "handle", "0"), NumberStyles.HexNumber)}
                            db.LayerTable.AddRecord(layer)
                        End If
                        layer.Color = Color.Parse(Value(f, "color", "7"))
                        layer.LinetypeObjectId = db.LinetypeTable(Value(f, "linetype", "Continuous"))
                        layer.LineWeight = CType(CInt(Value(f, "lineweight", "-3")), LineWeight)
                        layer.Transparency = New Transparency(CByte(Value(f, "transparency", "255")))
                        layer.IsPlottable = CBool(Value(f, "plot", "True"))
                        layer.IsOff = CBool(Value(f, "off", "False"))
                        layer.IsFrozen = CBool(Value(f, "frozen", "False"))
                        layer.IsLocked = CBool(Value(f, "locked", "False"))
                        layer.ViewportVisibilityDefault = CBool(Value(f, "vpfreeze", "False"))
                        layer.Description = Value(f, "description")
                    Case "BLOCK"
                        Dim block = If(DirectCast(db.BlockTable.Find(f("name")), BlockTableRecord), New BlockTableRecord With {.Name = f("name")})
                        block.Comments = Value(f, "comments")
                        block.BlockScaling = DirectCast([Enum].Parse(GetType(BlockScaling), Value(f, "scaling", "Any")), BlockScaling)
                        If block.Db Is Nothing Then db.BlockTable.AddRecord(block)
                    Case "ENTITY"
                        Dim ent = MakeEntity(db, f)
                        If TypeOf ent Is AttributeReference Then
                            Dim owner = DirectCast(labels(f("owner")), BlockReference)
                            owner.AttributeCollection.AppendAttribute(DirectCast(ent, AttributeReference))
                        Else
                            DirectCast(db.Lookup(db.BlockTable(Value(f, "block", BlockTableRecord.ModelSpace)).HandleValue), BlockTableRecord).AppendEntity(ent)
                        End If
                        If f.ContainsKey("id") Then labels(f("id")) = ent
                        If TypeOf ent Is Hatch AndAlso f.ContainsKey("boundary") Then links.Add(New KeyValuePair(Of Hatch, String)(DirectCast(ent, Hatch), f("boundary")))
                    Case "FILTER"
                        Dim parts = f("path").Split("/"c)
                        Dim parent = tree.Root
                        For Each p In parts.Take(parts.Length - 1)
                            parent = parent.NestedFilters.Cast(Of LayerFilter).First(Function(x) x.Name = p)
                        Next
                        parent.NestedFilters.Add(New LayerFilter With {.Name = parts.Last(), .FilterExpression = Value(f, "expression"),
                            .IsIdFilter = CBool(Value(f, "idfilter", "False")), .AllowDelete = CBool(Value(f, "allowdelete", "True"))})
                    Case "OBJECTLAYER"
                        Dim record = DirectCast(db.Lookup(db.CivilSettingsId.HandleValue), Civil.Settings.ObjectLayerSettingsRecord)
                        record.Layers(DirectCast([Enum].Parse(GetType(Civil.Settings.SettingsObjectLayerType), f("type")), Civil.Settings.SettingsObjectLayerType)) = f("layer")
                    Case "STYLE"
                        Dim style As StyleBase
                        If Value(f, "kind") = "Label" Then
                            Dim pointStyle = New PointStyleCollection(db).Styles().FirstOrDefault(Function(s) s.Name = Value(f, "point"))
                            style = New LabelStyle With {.TextHeight = Double.Parse(Value(f, "height", "0"), Inv), .PointStyleId = If(pointStyle Is Nothing, New ObjectId, pointStyle.ObjectId)}
                        Else
                            style = New PointStyle With {.MarkerSize = Double.Parse(Value(f, "size", "0"), Inv)}
                        End If
                        style.Name = f("name")
                        style.Description = Value(f, "description")
                        db.Add(style)
                    Case Else
                        Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Unknown record " & kind & " in " & fileName)
                End Select
            Next
            For Each link In links
                link.Key.Associated.AddRange(link.Value.Split(";"c).Select(Function(l) labels(l).HandleValue))
            Next
            db.LayerFilters = tree
        End Sub

        Private Function MakeEntity(db As Database, f As Dictionary(Of String, String)) As Entity
            Dim points = Value(f, "points", "0,0,0").Split(";"c).Select(Function(p) Point3d.Parse(p)).ToList()
            Dim ent As Entity
            Select Case Value(f, "type")
                Case "Line" : ent = New Line
                Case "Circle" : ent = New Circle
                Case "Hatch" : ent = New Hatch
                Case "Text" : ent = New DBText
                Case "AttributeDefinition" : ent = New AttributeDefinition With {.Tag = Value(f, "tag")}
                Case "AttributeReference" : ent = New AttributeReference With {.Tag = Value(f, "tag")}
                Case "BlockReference"
                    Dim s = Value(f, "scale", "1,1,1").Split(","c).Select(Function(x) Double.Parse(x, Inv)).ToArray()
                    ent = New BlockReference(points(0), db.BlockTable(f("ref"))) With {.ScaleFactors = New Scale3d(s(0), s(1), s(2)),
                        .Rotation = Double.Parse(Value(f, "rotation", "0"), Inv)}
                Case Else : Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Unknown entity type " & Value(f, "type"))
            End Select
            ent.Points = points
            ent.Size = Double.Parse(Value(f, "size", If(TypeOf ent Is DBText, "1", "0")), Inv)
            ent.Layer = Value(f, "layer", "0")
            If f.ContainsKey("color") Then ent.Color = Color.Parse(f("color"))
            ent.GraphicsModified = CInt(Value(f, "redraws", "0"))
            If TypeOf ent Is DBText Then
                DirectCast(ent, DBText).TextString = Value(f, "text")
                If f.ContainsKey("style") Then DirectCast(ent, DBText).StyleHandle = db.TextStyleTable(f("style")).HandleValue
            End If
            Return ent
        End Function

        ''' <summary>
        ''' Saving a real DWG keeps every object and property. Here only the record kinds and fields
        ''' written below survive a round trip, and any other entity or table-record property is
        ''' lost.
        ''' </summary>
        Friend Sub Write(db As Database, fileName As String)
            Dim out As New List(Of String) From {"# Drawing written by the AutoCAD stand-in", "MEASUREMENT|value=" & db.Measurement.ToString()}
            Dim records = Function(t As SymbolTable) t.Cast(Of ObjectId).Select(Function(i) db.Lookup(i.HandleValue)).ToList()
            For Each lt As LinetypeTableRecord In records(db.LinetypeTable)
                out.Add("LINETYPE|name=" & lt.Name)
            Next
            For Each ts As TextStyleTableRecord In records(db.TextStyleTable)
                out.Add("TEXTSTYLE|name=" & ts.Name & "|font=" & ts.Font.TypeFace)
            Next
            For Each l As LayerTableRecord In records(db.LayerTable)
                out.Add(String.Join("|", "LAYER", "handle=" & l.Handle.ToString(), "name=" & l.Name, "color=" & l.Color.ToString(),
                    "linetype=" & DirectCast(db.Lookup(l.LinetypeObjectId.HandleValue), SymbolTableRecord).Name, "lineweight=" & CInt(l.LineWeight),
                    "transparency=" & l.Transparency.Alpha, "plot=" & l.IsPlottable, "off=" & l.IsOff, "frozen=" & l.IsFrozen, "locked=" & l.IsLocked,
                    "vpfreeze=" & l.ViewportVisibilityDefault, "description=" & l.Description))
            Next
            Dim blocks = records(db.BlockTable).Cast(Of BlockTableRecord).ToList()
            For Each b In blocks.Where(Function(x) Not x.Name.StartsWith("*"))
                out.Add("BLOCK|name=" & b.Name & "|comments=" & b.Comments & "|scaling=" & b.BlockScaling.ToString())
            Next
            For Each b In blocks
                For Each id As ObjectId In b
                    Dim e = DirectCast(db.Lookup(id.HandleValue), Entity)
                    out.Add(EntityLine(e, If(b.Name = BlockTableRecord.ModelSpace, "", "|block=" & b.Name)))
                    If TypeOf e Is BlockReference Then
                        For Each a As ObjectId In DirectCast(e, BlockReference).AttributeCollection
                            out.Add(EntityLine(DirectCast(db.Lookup(a.HandleValue), Entity), "|owner=H" & e.Handle.ToString()))
                        Next
                    End If
                Next
            Next
            WriteFilters(db.LayerFilters.Root, "", out)
            Dim settings = DirectCast(db.Lookup(db.CivilSettingsId.HandleValue), Civil.Settings.ObjectLayerSettingsRecord)
            For Each pair In settings.Layers
                out.Add("OBJECTLAYER|type=" & pair.Key.ToString() & "|layer=" & pair.Value)
            Next
            For Each s In db.Objects.Values.OfType(Of StyleBase).Where(Function(x) Not x.IsErased)
                If TypeOf s Is LabelStyle Then
                    Dim ls = DirectCast(s, LabelStyle)
                    out.Add("STYLE|kind=Label|name=" & s.Name & "|description=" & s.Description & "|height=" & ls.TextHeight.ToString(Inv) &
                        "|point=" & If(ls.PointStyleId.IsNull, "", DirectCast(db.Lookup(ls.PointStyleId.HandleValue), StyleBase).Name))
                Else
                    out.Add("STYLE|kind=Point|name=" & s.Name & "|description=" & s.Description & "|size=" & DirectCast(s, PointStyle).MarkerSize.ToString(Inv))
                End If
            Next
            IO.File.WriteAllLines(fileName, out)
        End Sub

        Private Function EntityLine(e As Entity, placement As String) As String
            Dim line = "ENTITY" & placement & "|id=H" & e.Handle.ToString() & "|type=" & If(TypeOf e Is DBText AndAlso e.GetType() Is GetType(DBText), "Text", e.GetType().Name) &
                "|layer=" & e.Layer & "|points=" & String.Join(";", e.Points.Select(Function(p) p.ToString())) & "|size=" & e.Size.ToString(Inv)
            If e.Color.ColorMethod <> ColorMethod.ByLayer Then line &= "|color=" & e.Color.ToString()
            If e.GraphicsModified > 0 Then line &= "|redraws=" & e.GraphicsModified
            If TypeOf e Is DBText Then
                Dim t = DirectCast(e, DBText)
                line &= "|text=" & t.TextString & If(t.TextStyleName = "", "", "|style=" & t.TextStyleName)
            End If
            If TypeOf e Is AttributeDefinition Then line &= "|tag=" & DirectCast(e, AttributeDefinition).Tag
            If TypeOf e Is AttributeReference Then line &= "|tag=" & DirectCast(e, AttributeReference).Tag
            If TypeOf e Is BlockReference Then
                Dim r = DirectCast(e, BlockReference)
                line &= "|ref=" & r.Name & "|scale=" & String.Join(",", {r.ScaleFactors.X, r.ScaleFactors.Y, r.ScaleFactors.Z}.Select(Function(x) x.ToString(Inv))) & "|rotation=" & r.Rotation.ToString(Inv)
            End If
            If TypeOf e Is Hatch AndAlso DirectCast(e, Hatch).Associated.Count > 0 Then line &= "|boundary=" & String.Join(";", DirectCast(e, Hatch).Associated.Select(Function(h) "H" & h.ToString("X")))
            Return line
        End Function

        Private Sub WriteFilters(parent As LayerFilter, path As String, out As List(Of String))
            For Each f As LayerFilter In parent.NestedFilters
                Dim p = If(path = "", f.Name, path & "/" & f.Name)
                out.Add("FILTER|path=" & p & "|expression=" & f.FilterExpression & "|idfilter=" & f.IsIdFilter & "|allowdelete=" & f.AllowDelete)
                WriteFilters(f, p, out)
            Next
        End Sub
    End Module
End Namespace
