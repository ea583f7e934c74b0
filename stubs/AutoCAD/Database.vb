' Stand-in for AutoCAD's drawing database (Autodesk.AutoCAD.DatabaseServices): an in-memory database of
' objects keyed by handle, read from and written to the plain text drawing format of DwgFile.vb.
Imports System.Reflection
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DuplicateRecordCloning
        NotApplicable = 0
        Ignore = 1
        Replace = 2
    End Enum

    Public Enum BlockScaling
        Any = 0
        Uniform = 1
    End Enum

    Public Enum MeasurementValue
        English = 0
        Metric = 1
    End Enum

    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight018 = 18
        LineWeight025 = 25
        LineWeight035 = 35
        LineWeight050 = 50
        LineWeight070 = 70
        LineWeight100 = 100
    End Enum

    Public Structure Transparency
        Public ReadOnly Property Alpha As Byte
        Public Sub New(alpha As Byte)
            Me.Alpha = alpha
        End Sub
    End Structure

    Public Structure Handle
        Public ReadOnly Property Value As Long
        Public Sub New(value As Long)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
        Public Shared Operator =(a As Handle, b As Handle) As Boolean
            Return a.Value = b.Value
        End Operator
        Public Shared Operator <>(a As Handle, b As Handle) As Boolean
            Return a.Value <> b.Value
        End Operator
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Db As Database
        Friend ReadOnly HandleValue As Long
        Friend Sub New(db As Database, handle As Long)
            Me.Db = db : HandleValue = handle
        End Sub
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Db Is Nothing
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Not IsNull AndAlso Db.Lookup(HandleValue).IsErased
            End Get
        End Property
        Public ReadOnly Property ObjectClass As RXClass
            Get
                Return RXClass.For(Db.Lookup(HandleValue).GetType())
            End Get
        End Property
        ''' <summary>
        ''' The mode is ignored, no transaction has to be open and an erased object is returned as
        ''' it is. AutoCAD opens through the top transaction, fails when there is none, and rejects
        ''' an erased object.
        ''' </summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            Return Db.Lookup(HandleValue)
        End Function
        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Db Is b.Db AndAlso a.HandleValue = b.HandleValue
        End Operator
        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function ToString() As String
            Return "(" & HandleValue & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Implements IEnumerable
        Private ReadOnly _ids As New List(Of ObjectId)
        Public Sub Add(id As ObjectId)
            _ids.Add(id)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _ids.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return _ids(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ids.GetEnumerator()
        End Function
    End Class

    ''' <summary>Source object id to the id of its copy, filled by WblockCloneObjects.</summary>
    Public Class IdMapping
        Friend ReadOnly Map As New Dictionary(Of ObjectId, ObjectId)
        Public Function Lookup(source As ObjectId) As ObjectId
            Return If(Map.ContainsKey(source), Map(source), New ObjectId)
        End Function
    End Class

    Public Class TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object
        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = CShort(typeCode) : Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Base of every stored object. Dispose frees nothing: the object stays in its database, as an
    ''' object opened in a transaction does in AutoCAD.
    ''' </summary>
    Public MustInherit Class DBObject
        Implements IDisposable
        Friend Db As Database
        Friend HandleValue As Long
        Friend OwnerHandle As Long
        Friend Erased As Boolean
        Friend WriteEnabled As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Db Is Nothing, New ObjectId, New ObjectId(Db, HandleValue))
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property
        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return New ObjectId(Db, OwnerHandle)
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Erased
            End Get
        End Property
        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return WriteEnabled
            End Get
        End Property
        ''' <summary>No object of this stand-in carries an extension dictionary.</summary>
        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property
        ''' <summary>
        ''' Enumerates the ids of the objects that are not erased from a copy of the handles, so the
        ''' caller may rename, add or erase records while it enumerates.
        ''' </summary>
        Friend Function LiveIds(handleValues As IEnumerable(Of Long)) As IEnumerator
            Return handleValues.Where(Function(h) Not Db.Lookup(h).Erased).Select(Function(h) New ObjectId(Db, h)).ToList().GetEnumerator()
        End Function
        Public Sub UpgradeOpen()
            WriteEnabled = True
        End Sub
        Public Sub [Erase]()
            [Erase](True)
        End Sub
        Public Overridable Sub [Erase](erasing As Boolean)
            ' Nothing checks that the object is open for write, whereas AutoCAD throws
            ' eNotOpenForWrite when an object opened for read is erased.
            Erased = erasing
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            WriteEnabled = False
        End Sub

        ''' <summary>A copy of every field, with lists and dictionaries copied too, for rollback.</summary>
        Friend Function SaveState() As DBObject
            Dim copy = DirectCast(MemberwiseClone(), DBObject)
            For Each f In StateFields(Me.GetType())
                Dim v = f.GetValue(Me)
                If TypeOf v Is ICollection AndAlso Not TypeOf v Is Array Then f.SetValue(copy, Activator.CreateInstance(v.GetType(), v))
            Next
            Return copy
        End Function
        Friend Sub LoadState(saved As DBObject)
            Dim copy = saved.SaveState()
            For Each f In StateFields(Me.GetType())
                f.SetValue(Me, f.GetValue(copy))
            Next
        End Sub
        Private Shared Function StateFields(t As Type) As List(Of FieldInfo)
            Dim result As New List(Of FieldInfo)
            While t IsNot Nothing AndAlso t IsNot GetType(Object)
                result.AddRange(t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly))
                t = t.BaseType
            End While
            Return result
        End Function
    End Class

    Public Class DBDictionaryEntry
        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As ObjectId
        Public Sub New(key As String, value As ObjectId)
            Me.Key = key : Me.Value = value
        End Sub
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable
        Friend Entries As New Dictionary(Of String, Long)
        Public Function GetAt(key As String) As ObjectId
            If Not Entries.ContainsKey(key) Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, key)
            Return New ObjectId(Db, Entries(key))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entries.Select(Function(e) New DBDictionaryEntry(e.Key, New ObjectId(Db, e.Value))).ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>Where the stand-in keeps its host settings: the all-users root folder.</summary>
    Public Class HostApplicationServices
        Public Shared ReadOnly Property Current As New HostApplicationServices
        Public Property AllUsersRootFolder As String = ""
    End Class

    Public Class SymbolUtilityServices
        Public Shared Function GetBlockModelSpaceId(db As Database) As ObjectId
            Return db.BlockTable(BlockTableRecord.ModelSpace)
        End Function
        Public Shared Function GetBlockPaperSpaceId(db As Database) As ObjectId
            Return db.BlockTable(BlockTableRecord.PaperSpace)
        End Function
    End Class

    Public Class Database
        Implements IDisposable
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Friend NextHandle As Long = &H10
        Friend ReadOnly Transactions As New List(Of Transaction)
        Private _filters As New LayerManager.LayerFilterTree
        Public ReadOnly Property TransactionManager As TransactionManager
        Public Property Measurement As MeasurementValue = MeasurementValue.Metric
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property TextStyleTableId As ObjectId
        Public ReadOnly Property LinetypeTableId As ObjectId
        Friend ReadOnly Property CivilSettingsId As ObjectId
        Public Property Filename As String = ""

        Public Sub New()
            Me.New(True, True)
        End Sub
        ''' <summary>Every database starts with layer 0, linetype Continuous, text style Standard and
        ''' both spaces; ReadDwgFile adds the file's records to them.</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            ' Both arguments are ignored and the defaults are always built. In AutoCAD, passing
            ' False for buildDefaultDrawing gives an empty database meant to be filled by
            ' ReadDwgFile.
            TransactionManager = New TransactionManager(Me)
            BlockTableId = Add(New BlockTable)
            LayerTableId = Add(New LayerTable)
            TextStyleTableId = Add(New TextStyleTable)
            LinetypeTableId = Add(New LinetypeTable)
            CivilSettingsId = Add(New Civil.Settings.ObjectLayerSettingsRecord)
            LinetypeTable.AddRecord(New LinetypeTableRecord With {.Name = "Continuous"})
            Dim zero As New LayerTableRecord With {.Name = "0"}
            zero.LinetypeObjectId = LinetypeTable("Continuous")
            LayerTable.AddRecord(zero)
            TextStyleTable.AddRecord(New TextStyleTableRecord With {.Name = "Standard"})
            BlockTable.AddRecord(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            BlockTable.AddRecord(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
        End Sub

        Friend ReadOnly Property BlockTable As BlockTable
            Get
                Return DirectCast(Lookup(BlockTableId.HandleValue), BlockTable)
            End Get
        End Property
        Friend ReadOnly Property LayerTable As LayerTable
            Get
                Return DirectCast(Lookup(LayerTableId.HandleValue), LayerTable)
            End Get
        End Property
        Friend ReadOnly Property TextStyleTable As TextStyleTable
            Get
                Return DirectCast(Lookup(TextStyleTableId.HandleValue), TextStyleTable)
            End Get
        End Property
        Friend ReadOnly Property LinetypeTable As LinetypeTable
            Get
                Return DirectCast(Lookup(LinetypeTableId.HandleValue), LinetypeTable)
            End Get
        End Property
        Friend ReadOnly Property ModelSpace As BlockTableRecord
            Get
                Return DirectCast(Lookup(BlockTable(BlockTableRecord.ModelSpace).HandleValue), BlockTableRecord)
            End Get
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                ' This is always model space. In AutoCAD it is paper space while a layout is
                ' current.
                Return ModelSpace.ObjectId
            End Get
        End Property

        ''' <summary>A copy: edits reach the drawing only when the tree is assigned back.</summary>
        Public Property LayerFilters As LayerManager.LayerFilterTree
            Get
                Return _filters.Copy()
            End Get
            Set(value As LayerManager.LayerFilterTree)
                _filters = value.Copy()
            End Set
        End Property

        Friend Function Lookup(handle As Long) As DBObject
            If Not Objects.ContainsKey(handle) Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "No object with handle " & handle.ToString("X"))
            Return Objects(handle)
        End Function

        ''' <summary>Stores the object under its own handle, or a new one when it has none.</summary>
        Friend Function Add(obj As DBObject) As ObjectId
            Dim ent = TryCast(obj, Entity)
            If ent IsNot Nothing AndAlso ent.LayerHandle = 0 Then ent.LayerHandle = LayerTable(ent.PendingLayer).HandleValue
            If obj.HandleValue = 0 OrElse Objects.ContainsKey(obj.HandleValue) Then obj.HandleValue = NextHandle
            NextHandle = Math.Max(NextHandle, obj.HandleValue + 1)
            obj.Db = Me
            Objects(obj.HandleValue) = obj
            For Each t In Transactions
                t.Created.Add(obj.HandleValue)
            Next
            Return obj.ObjectId
        End Function

        Public Sub ReadDwgFile(fileName As String, fileSharing As IO.FileShare, allowCPConversion As Boolean, password As String)
            ' The sharing mode, conversion flag and password are not used.
            DwgFile.Read(Me, fileName)
            Filename = fileName
        End Sub

        Public Sub SaveAs(fileName As String)
            DwgFile.Write(Me, fileName)
        End Sub

        ''' <summary>
        ''' Copies objects of this database (an id of another database throws WrongDatabase) into the
        ''' owner's database: block definitions into a block table, entities into a block table
        ''' record. The layers, text styles and block definitions that the copies use come along when
        ''' missing, or are overwritten under Replace.
        ''' </summary>
        Public Sub WblockCloneObjects(ids As ObjectIdCollection, ownerId As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            Dim target = ownerId.Database
            Dim owner = target.Lookup(ownerId.HandleValue)
            For Each id As ObjectId In ids
                If id.Database IsNot Me Then Throw New Runtime.Exception(ErrorStatus.WrongDatabase)
                If mapping.Map.ContainsKey(id) Then Continue For
                Dim source = id.Database.Lookup(id.HandleValue)
                If TypeOf source Is BlockTableRecord Then
                    mapping.Map(id) = CloneBlock(DirectCast(source, BlockTableRecord), target, mapping, cloning)
                Else
                    Dim copy = CloneEntity(DirectCast(source, Entity), target, mapping, cloning)
                    DirectCast(owner, BlockTableRecord).AppendEntity(copy)
                    mapping.Map(id) = copy.ObjectId
                End If
            Next
            ' deferTranslation is ignored, and only hatch associations are translated after
            ' copying. AutoCAD translates every reference the copies hold.
            For Each pair In mapping.Map
                Dim copy = TryCast(target.Lookup(pair.Value.HandleValue), Hatch)
                If copy Is Nothing Then Continue For
                Dim source = pair.Key.Db
                copy.Associated = copy.Associated.Select(Function(h)
                                                             Dim mapped = mapping.Lookup(New ObjectId(source, h))
                                                             Return If(mapped.IsNull, h, mapped.HandleValue)
                                                         End Function).ToList()
            Next
        End Sub

        Friend Shared Function CloneBlock(source As BlockTableRecord, target As Database, mapping As IdMapping, cloning As DuplicateRecordCloning) As ObjectId
            Dim existing = DirectCast(target.BlockTable.Find(source.Name), BlockTableRecord)
            If existing IsNot Nothing AndAlso cloning <> DuplicateRecordCloning.Replace Then Return existing.ObjectId
            Dim block = If(existing, New BlockTableRecord With {.Name = source.Name})
            block.Comments = source.Comments
            block.BlockScaling = source.BlockScaling
            If existing Is Nothing Then target.BlockTable.AddRecord(block)
            For Each old In block.EntityHandles.ToList()
                target.Lookup(old).Erased = True
            Next
            block.EntityHandles.Clear()
            For Each h In source.EntityHandles
                Dim ent = DirectCast(source.Db.Lookup(h), Entity)
                If ent.Erased Then Continue For
                Dim copy = CloneEntity(ent, target, mapping, cloning)
                block.AppendEntity(copy)
                mapping.Map(ent.ObjectId) = copy.ObjectId
            Next
            Return block.ObjectId
        End Function

        Friend Shared Function CloneEntity(source As Entity, target As Database, mapping As IdMapping, cloning As DuplicateRecordCloning) As Entity
            Dim layer = CloneSymbol(source.Db.LayerTable.Find(source.Layer), target.LayerTable, cloning)
            Dim copy = DirectCast(source.SaveState(), Entity)
            copy.HandleValue = 0 : copy.Db = Nothing : copy.OwnerHandle = 0 : copy.LayerHandle = layer.HandleValue
            ' Text styles, like nested block definitions and a layer's linetype below, are copied
            ' under Ignore whatever the caller chose, so an existing one is never replaced. In
            ' AutoCAD the caller's choice applies to these symbol table records too.
            If TypeOf source Is DBText AndAlso DirectCast(source, DBText).StyleHandle <> 0 Then
                Dim style = source.Db.Lookup(DirectCast(source, DBText).StyleHandle)
                DirectCast(copy, DBText).StyleHandle = CloneSymbol(DirectCast(style, SymbolTableRecord), target.TextStyleTable, DuplicateRecordCloning.Ignore).HandleValue
            End If
            target.Add(copy)
            If TypeOf source Is BlockReference Then
                Dim def = DirectCast(source.Db.Lookup(DirectCast(source, BlockReference).BlockHandle), BlockTableRecord)
                DirectCast(copy, BlockReference).BlockHandle = CloneBlock(def, target, mapping, DuplicateRecordCloning.Ignore).HandleValue
                DirectCast(copy, BlockReference).AttributeHandles.Clear()
                For Each h In DirectCast(source, BlockReference).AttributeHandles
                    Dim attribute = CloneEntity(DirectCast(source.Db.Lookup(h), Entity), target, mapping, cloning)
                    DirectCast(copy, BlockReference).AttributeCollection.AppendAttribute(DirectCast(attribute, AttributeReference))
                Next
            End If
            Return copy
        End Function

        Friend Shared Function CloneSymbol(source As SymbolTableRecord, table As SymbolTable, cloning As DuplicateRecordCloning) As ObjectId
            If source Is Nothing Then Return New ObjectId
            Dim existing = table.Find(source.Name)
            If existing IsNot Nothing AndAlso cloning <> DuplicateRecordCloning.Replace Then Return existing.ObjectId
            Dim copy = DirectCast(source.SaveState(), SymbolTableRecord)
            If TypeOf copy Is LayerTableRecord Then
                Dim lt = DirectCast(source.Db.Lookup(DirectCast(copy, LayerTableRecord).LinetypeHandle), SymbolTableRecord)
                DirectCast(copy, LayerTableRecord).LinetypeHandle = CloneSymbol(lt, table.Db.LinetypeTable, DuplicateRecordCloning.Ignore).HandleValue
            End If
            If existing IsNot Nothing Then
                copy.HandleValue = existing.HandleValue : copy.Db = table.Db : copy.OwnerHandle = existing.OwnerHandle
                existing.LoadState(copy)
                Return existing.ObjectId
            End If
            copy.HandleValue = 0 : copy.Db = Nothing
            table.AddRecord(copy)
            Return copy.ObjectId
        End Function

        ''' <summary>A disposed database, or one whose transaction manager is disposed, starts no transaction.</summary>
        Friend Disposed As Boolean
        Public Sub Dispose() Implements IDisposable.Dispose
            Disposed = True
        End Sub
    End Class

    Public Class TransactionManager
        Implements IDisposable
        Private ReadOnly _db As Database
        Friend Sub New(db As Database)
            _db = db
        End Sub
        Private _disposed As Boolean
        Public Function StartTransaction() As Transaction
            If _db.Disposed OrElse _disposed Then Throw New ObjectDisposedException("Database")
            Dim t As New Transaction(_db)
            _db.Transactions.Add(t)
            Return t
        End Function
        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return _db.Transactions.LastOrDefault()
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            _disposed = True
        End Sub
    End Class

    ''' <summary>
    ''' Saves the state of every object when it starts; disposed without Commit, it puts that state
    ''' back and drops the objects created since, so the drawing is as it was.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly _db As Database
        Private ReadOnly _saved As New Dictionary(Of Long, DBObject)
        Friend ReadOnly Created As New HashSet(Of Long)
        Private _ended As Boolean
        Friend Sub New(db As Database)
            _db = db
            ' Every object in the database is saved, not only those opened here, so aborting also
            ' undoes changes made to objects never opened through this transaction. AutoCAD rolls
            ' back only what the transaction opened.
            For Each pair In db.Objects
                _saved(pair.Key) = pair.Value.SaveState()
            Next
        End Sub
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False, False)
        End Function
        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function
        ''' <summary>
        ''' forceOpenOnLockedLayer is ignored and no layer lock is checked. AutoCAD throws
        ''' eOnLockedLayer when an entity on a locked layer is opened for write without it.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            If id.IsNull Then Throw New Runtime.Exception(ErrorStatus.InvalidInput, "Null object id")
            Dim obj = id.Database.Lookup(id.HandleValue)
            If obj.Erased AndAlso Not openErased Then Throw New Runtime.Exception(ErrorStatus.WasErased)
            If mode = OpenMode.ForWrite Then obj.WriteEnabled = True
            Return obj
        End Function
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            ' With add True nothing happens here, since Database.Add has already recorded the
            ' object for rollback, so leaving out this call changes nothing. AutoCAD leaves such
            ' an object outside the transaction.
            If Not add Then obj.Erased = True
        End Sub
        Public Sub Commit()
            ' Nesting is not checked, so an outer transaction may commit while an inner one is
            ' still open, which AutoCAD does not allow.
            _ended = True
            _db.Transactions.Remove(Me)
        End Sub
        Public Sub Abort()
            If _ended Then Return
            _ended = True
            For Each h In Created
                _db.Objects.Remove(h)
            Next
            For Each pair In _saved
                _db.Objects(pair.Key).LoadState(pair.Value)
            Next
            _db.Transactions.Remove(Me)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Abort()
        End Sub
    End Class
End Namespace
