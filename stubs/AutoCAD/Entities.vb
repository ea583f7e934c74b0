' Stand-in for AutoCAD's entities (Autodesk.AutoCAD.DatabaseServices): lines, circles, text,
' attributes, hatches and block references, held as points and sizes that TransformBy moves.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    Public MustInherit Class Entity
        Inherits DBObject
        Friend Points As New List(Of Point3d)
        Friend Size As Double
        Friend GraphicsModified As Integer
        Friend LayerHandle As Long
        Friend PendingLayer As String = "0"
        ''' <summary>
        ''' In a drawing the entity holds its layer's handle, so a renamed layer gives its new name, and
        ''' a name that no layer of the drawing has throws; until then it keeps the name it was given.
        ''' </summary>
        Public Property Layer As String
            Get
                Return If(Db Is Nothing OrElse LayerHandle = 0, PendingLayer, DirectCast(Db.Lookup(LayerHandle), SymbolTableRecord).Name)
            End Get
            Set(value As String)
                If Db Is Nothing Then PendingLayer = value Else LayerHandle = Db.LayerTable(value).HandleValue
            End Set
        End Property
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        ''' <summary>Moves every point and scales the size (radius, text height) with the matrix.</summary>
        Public Overridable Sub TransformBy(transform As Matrix3d)
            Points = Points.Select(Function(p) transform.Apply(p)).ToList()
            ' Radius and text height follow the X stretch alone, even for a non-uniform matrix.
            ' AutoCAD refuses to scale a circle non-uniformly.
            Size *= transform.LinearScale
        End Sub
        ''' <summary>Counts the redraw requests, which the drawing file records.</summary>
        Public Sub RecordGraphicsModified(setModified As Boolean)
            If setModified Then GraphicsModified += 1
        End Sub
        Public ReadOnly Property LayerId As ObjectId
            Get
                Return Db.LayerTable(Layer)
            End Get
        End Property
    End Class

    Public Class Line
        Inherits Entity
        Public Sub New()
            Points.AddRange({New Point3d, New Point3d})
        End Sub
        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Points.AddRange({startPoint, endPoint})
        End Sub
        ''' <summary>
        ''' StartPoint and EndPoint are read-only here, as are Circle.Center and
        ''' BlockReference.Position. AutoCAD lets each of them be set.
        ''' </summary>
        Public ReadOnly Property StartPoint As Point3d
            Get
                Return Points(0)
            End Get
        End Property
        Public ReadOnly Property EndPoint As Point3d
            Get
                Return Points(1)
            End Get
        End Property
    End Class

    Public Class Circle
        Inherits Entity
        Public Sub New()
            Points.Add(New Point3d)
        End Sub
        Public ReadOnly Property Center As Point3d
            Get
                Return Points(0)
            End Get
        End Property
        Public Property Radius As Double
            Get
                Return Size
            End Get
            Set(value As Double)
                Size = value
            End Set
        End Property
    End Class

    ''' <summary>A hatch remembers the entities that bound it.</summary>
    Public Class Hatch
        Inherits Entity
        Friend Associated As New List(Of Long)
        Public Function GetAssociatedObjectIds() As ObjectIdCollection
            Dim ids As New ObjectIdCollection
            For Each h In Associated
                ids.Add(New ObjectId(Db, h))
            Next
            Return ids
        End Function
    End Class

    Public Class DBText
        Inherits Entity
        Friend StyleHandle As Long
        Public Sub New()
            Points.Add(New Point3d)
            Size = 1
        End Sub
        Public Property TextString As String = ""
        Public Property Position As Point3d
            Get
                Return Points(0)
            End Get
            Set(value As Point3d)
                Points(0) = value
            End Set
        End Property
        Public Property Height As Double
            Get
                Return Size
            End Get
            Set(value As Double)
                Size = value
            End Set
        End Property
        Public Property TextStyleId As ObjectId
            Get
                Return New ObjectId(If(StyleHandle = 0, Nothing, Db), StyleHandle)
            End Get
            Set(value As ObjectId)
                StyleHandle = value.HandleValue
            End Set
        End Property
        Public ReadOnly Property TextStyleName As String
            Get
                Return If(StyleHandle = 0, "", DirectCast(Db.Lookup(StyleHandle), SymbolTableRecord).Name)
            End Get
        End Property
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
    End Class

    ''' <summary>AdjustAlignment records the text's alignment point as its position.</summary>
    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""
        Friend Aligned As Boolean
        Public Sub SetAttributeFromBlock(definition As AttributeDefinition, blockTransform As Matrix3d)
            Tag = definition.Tag
            TextString = definition.TextString
            Layer = definition.Layer
            Color = definition.Color
            StyleHandle = definition.StyleHandle
            Points = definition.Points.Select(Function(p) blockTransform.Apply(p)).ToList()
            Size = definition.Size * blockTransform.LinearScale
        End Sub
        Public Sub AdjustAlignment(db As Database)
            ' Only a flag is set here and the position is not recomputed. AutoCAD moves the text
            ' to fit its alignment point and justification.
            Aligned = True
        End Sub
    End Class

    Public Class AttributeCollection
        Implements IEnumerable
        Private ReadOnly _owner As BlockReference
        Friend Sub New(owner As BlockReference)
            _owner = owner
        End Sub
        Public Function AppendAttribute(attribute As AttributeReference) As ObjectId
            If attribute.Db Is Nothing Then _owner.Db.Add(attribute)
            attribute.OwnerHandle = _owner.HandleValue
            _owner.AttributeHandles.Add(attribute.HandleValue)
            Return attribute.ObjectId
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _owner.AttributeHandles.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _owner.AttributeHandles.Select(Function(h) New ObjectId(_owner.Db, h)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity
        Friend BlockHandle As Long
        Friend AttributeHandles As New List(Of Long)
        Friend Scales As New Scale3d(1)
        Public Property Rotation As Double
        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Points.Add(position)
            BlockHandle = blockTableRecord.HandleValue
        End Sub
        Public ReadOnly Property Position As Point3d
            Get
                Return Points(0)
            End Get
        End Property
        Public Property ScaleFactors As Scale3d
            Get
                Return Scales
            End Get
            Set(value As Scale3d)
                Scales = value
            End Set
        End Property
        Public ReadOnly Property BlockTableRecord As ObjectId
            Get
                Return New ObjectId(Db, BlockHandle)
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return DirectCast(Db.Lookup(BlockHandle), BlockTableRecord).Name
            End Get
        End Property
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return Matrix3d.Displacement(Position.X, Position.Y, Position.Z) * Matrix3d.Rotation(Rotation) * Matrix3d.Scale(Scales.X, Scales.Y, Scales.Z)
            End Get
        End Property
        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property
        Public Overrides Sub TransformBy(transform As Matrix3d)
            MyBase.TransformBy(transform)
            Dim s = transform.LinearScale
            ' Rotation keeps its old value here, and the attributes are not moved. In AutoCAD, a
            ' rotating matrix also changes the reference's Rotation, and TransformBy carries the
            ' attributes along with the reference.
            Scales = New Scale3d(Scales.X * s, Scales.Y * s, Scales.Z * s)
        End Sub
    End Class
End Namespace
