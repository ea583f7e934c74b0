' Stand-in for AutoCAD's symbol tables and block, layer, linetype and text style records
' (Autodesk.AutoCAD.DatabaseServices).
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Names compare ignoring case, as in AutoCAD. Enumeration works on a copy of the id list and
    ''' skips erased records, so a record may be renamed or erased while its table is enumerated.
    ''' </summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable
        Friend RecordHandles As New List(Of Long)

        ''' <summary>
        ''' Erased records are skipped, so Has and the indexer never report them, while AutoCAD's
        ''' lookup by name can still return an erased record.
        ''' </summary>
        Friend Function Find(name As String) As SymbolTableRecord
            For Each h In RecordHandles
                Dim r = DirectCast(Db.Lookup(h), SymbolTableRecord)
                If Not r.Erased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase) Then Return r
            Next
            Return Nothing
        End Function
        Public Function Has(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim r = Find(name)
                If r Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, name)
                Return r.ObjectId
            End Get
        End Property
        ''' <summary>
        ''' No open mode is checked, so a table opened for read still takes new records, which
        ''' AutoCAD refuses with eNotOpenForWrite.
        ''' </summary>
        Public Function Add(record As SymbolTableRecord) As ObjectId
            If Has(record.Name) Then Throw New Runtime.Exception(ErrorStatus.DuplicateRecordName, record.Name)
            Return AddRecord(record)
        End Function
        Friend Function AddRecord(record As SymbolTableRecord) As ObjectId
            Db.Add(record)
            record.OwnerHandle = HandleValue
            RecordHandles.Add(record.HandleValue)
            Return record.ObjectId
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return LiveIds(RecordHandles)
        End Function
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class
    Public Class LayerTable
        Inherits SymbolTable
    End Class
    Public Class TextStyleTable
        Inherits SymbolTable
    End Class
    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Private _name As String = ""
        ''' <summary>A name that another record of the same table already has, in any case, throws.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                Dim other = If(Db Is Nothing OrElse OwnerHandle = 0, Nothing, DirectCast(Db.Lookup(OwnerHandle), SymbolTable).Find(value))
                If other IsNot Nothing AndAlso other IsNot Me Then Throw New Runtime.Exception(ErrorStatus.DuplicateRecordName, value)
                _name = value
            End Set
        End Property
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
        Public Property Font As GraphicsInterface.FontDescriptor
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Friend LinetypeHandle As Long
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Public Property LineWeight As LineWeight = LineWeight.ByLineWeightDefault
        Public Property Transparency As Transparency = New Transparency(255)
        Public Property IsPlottable As Boolean = True
        Public Property IsFrozen As Boolean
        Public Property IsOff As Boolean
        Public Property IsLocked As Boolean
        Public Property ViewportVisibilityDefault As Boolean
        Public Property Description As String = ""
        ''' <summary>A new layer takes the drawing's Continuous linetype when it is added.</summary>
        Public Property LinetypeObjectId As ObjectId
            Get
                If LinetypeHandle = 0 AndAlso Db IsNot Nothing Then LinetypeHandle = Db.LinetypeTable("Continuous").HandleValue
                Return New ObjectId(Db, LinetypeHandle)
            End Get
            Set(value As ObjectId)
                LinetypeHandle = value.HandleValue
            End Set
        End Property
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"
        Friend EntityHandles As New List(Of Long)
        Public Property Comments As String = ""
        Public Property BlockScaling As BlockScaling = BlockScaling.Any
        ''' <summary>The text drawing format holds no dynamic blocks.</summary>
        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' An entity already in a database is not refused with eAlreadyInDb as in AutoCAD; it only
        ''' takes this block as owner and gains a second entry in a block's list.
        ''' </summary>
        Public Function AppendEntity(ent As Entity) As ObjectId
            If ent.Db Is Nothing Then Db.Add(ent)
            ent.OwnerHandle = HandleValue
            EntityHandles.Add(ent.HandleValue)
            Return ent.ObjectId
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return LiveIds(EntityHandles)
        End Function
    End Class
End Namespace

' Stand-in for the dynamic block evaluation graph (Autodesk.AutoCAD.Internal.DatabaseServices);
' the text drawing format has no dynamic blocks, so a graph has no nodes.
Namespace Autodesk.AutoCAD.Internal.DatabaseServices
    Public Class EvalGraph
        Inherits Autodesk.AutoCAD.DatabaseServices.DBObject
        Friend Nodes As New List(Of Long)
        Public Function GetAllNodes() As Integer()
            Return Enumerable.Range(0, Nodes.Count).ToArray()
        End Function
        ''' <summary>
        ''' The mode and transaction are ignored; the node object comes straight from the database.
        ''' </summary>
        Public Function GetNode(index As UInteger, mode As Autodesk.AutoCAD.DatabaseServices.OpenMode, trans As Autodesk.AutoCAD.DatabaseServices.Transaction) As Autodesk.AutoCAD.DatabaseServices.DBObject
            Return Db.Lookup(Nodes(CInt(index)))
        End Function
    End Class
End Namespace
