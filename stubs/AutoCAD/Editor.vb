' Stand-in for AutoCAD's command line (Autodesk.AutoCAD.EditorInput): messages go to standard output,
' points are typed on standard input, selections are made from the drawing's entities.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' Error and Cancel take each other's numbers in this stub: in AutoCAD, Error is -5001 and
    ''' Cancel is -5002.
    ''' </summary>
    Public Enum PromptStatus
        [Error] = -5002
        Cancel = -5002 + 1
        None = 5000
        OK = 5100
    End Enum

    Public Class PromptPointOptions
        Public Property Message As String
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Point3d
        Friend Sub New(status As PromptStatus, value As Point3d)
            Me.Status = status : Me.Value = value
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(id As ObjectId)
            ObjectId = id
        End Sub
    End Class

    Public Class SelectionSet
        Implements IEnumerable
        Private ReadOnly _ids As List(Of ObjectId)
        Friend Sub New(ids As List(Of ObjectId))
            _ids = ids
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _ids.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As SelectedObject
            Get
                Return New SelectedObject(_ids(index))
            End Get
        End Property
        Public Function GetObjectIds() As ObjectId()
            Return _ids.ToArray()
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ids.Select(Function(i) New SelectedObject(i)).GetEnumerator()
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(ids As List(Of ObjectId))
            ' When nothing is selected, Value is still an empty set here, not null as in AutoCAD.
            Status = If(ids.Count > 0, PromptStatus.OK, PromptStatus.Error)
            Value = New SelectionSet(ids)
        End Sub
    End Class

    Public Class SelectionFilter
        Friend ReadOnly Values As TypedValue()
        Public Sub New(values As TypedValue())
            Me.Values = values
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly _doc As ApplicationServices.Document
        Friend Sub New(doc As ApplicationServices.Document)
            _doc = doc
        End Sub

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Console.Write(If(parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ''' <summary>Reads "x,y[,z]" from standard input; an empty line or the end of input cancels.</summary>
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Console.Write(vbLf & options.Message & " ")
            Dim line = Console.In.ReadLine()
            If String.IsNullOrWhiteSpace(line) Then Return New PromptPointResult(PromptStatus.Cancel, New Point3d)
            Try
                Return New PromptPointResult(PromptStatus.OK, Point3d.Parse(line))
            Catch ex As FormatException
                Return New PromptPointResult(PromptStatus.Error, New Point3d)
            End Try
        End Function

        Private Function SpaceEntities() As List(Of Entity)
            Dim db = _doc.Database
            Return {BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace}.SelectMany(Function(n) DirectCast(db.Lookup(db.BlockTable(n).HandleValue), BlockTableRecord).EntityHandles).
                Select(Function(h) DirectCast(db.Lookup(h), Entity)).Where(Function(e) Not e.Erased).ToList()
        End Function

        ''' <summary>The newest entity of model or paper space.</summary>
        Public Function SelectLast() As PromptSelectionResult
            Dim ents = SpaceEntities()
            Return New PromptSelectionResult(ents.OrderBy(Function(e) e.HandleValue).Skip(Math.Max(0, ents.Count - 1)).Select(Function(e) e.ObjectId).ToList())
        End Function

        Public Function SelectAll() As PromptSelectionResult
            Return SelectAll(Nothing)
        End Function

        ''' <summary>Honours layer (8) and entity type (0) filter values.</summary>
        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            Dim ents = SpaceEntities()
            If filter IsNot Nothing Then
                ' Only layer (8) and entity type (0) values filter here, and any other code is
                ' ignored. AutoCAD applies every DXF group code and accepts wildcards and comma
                ' lists in the value, whereas this stub needs an exact, case-insensitive match.
                For Each tv In filter.Values
                    Dim wanted = CStr(tv.Value)
                    If tv.TypeCode = 8 Then ents = ents.Where(Function(e) String.Equals(e.Layer, wanted, StringComparison.OrdinalIgnoreCase)).ToList()
                    ' The type is matched against the .NET class name, such as "DBText" or
                    ' "BlockReference". AutoCAD matches DXF names such as "TEXT" or "INSERT", so a
                    ' filter written for AutoCAD finds nothing here.
                    If tv.TypeCode = 0 Then ents = ents.Where(Function(e) String.Equals(e.GetType().Name, wanted, StringComparison.OrdinalIgnoreCase)).ToList()
                Next
            End If
            Return New PromptSelectionResult(ents.Select(Function(e) e.ObjectId).ToList())
        End Function

        ''' <summary>
        ''' Runs a command given as its name and its answers. -INSERTCONTENT takes a drawing file, a
        ''' block name, a point, one or two scales and a rotation: it copies the block definition from
        ''' that drawing when this one lacks it, and inserts a reference in model space.
        ''' </summary>
        Public Sub Command(ParamArray parameter As Object())
            Dim name = CStr(parameter(0)).ToUpperInvariant()
            ' Only -INSERTCONTENT runs in this stub, and any other command throws. AutoCAD's
            ' Editor.Command runs any command it knows.
            If name <> "-INSERTCONTENT" Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Unknown command " & name)
            Dim db = _doc.Database
            Dim source As New Database(False, True)
            source.ReadDwgFile(CStr(parameter(1)), IO.FileShare.Read, True, "")
            Dim block = source.BlockTable.Find(CStr(parameter(2)))
            If block Is Nothing Then Throw New Runtime.Exception(Runtime.ErrorStatus.KeyNotFound, CStr(parameter(2)))
            Using t = db.TransactionManager.StartTransaction()
                Dim ids As New ObjectIdCollection
                ids.Add(block.ObjectId)
                source.WblockCloneObjects(ids, db.BlockTableId, New IdMapping, DuplicateRecordCloning.Ignore, False)
                Dim x = CDbl(parameter(4))
                Dim y = If(parameter.Length > 6, CDbl(parameter(5)), x)
                Dim ref As New BlockReference(DirectCast(parameter(3), Point3d), db.BlockTable(block.Name)) With {.Rotation = CDbl(parameter(parameter.Length - 1)) * Math.PI / 180}
                ref.ScaleFactors = New Scale3d(x, y, x)
                db.ModelSpace.AppendEntity(ref)
                t.Commit()
            End Using
        End Sub
    End Class
End Namespace
