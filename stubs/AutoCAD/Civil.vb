' Stand-in for Civil 3D's document, object layer settings and styles (Autodesk.Civil.*), kept in the
' AutoCAD stand-in's database so that transactions cover them and the drawing file stores them.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.Civil.Settings
    ''' <summary>
    ''' Civil 3D's enumeration has more object types than the nineteen defined here.
    ''' </summary>
    Public Enum SettingsObjectLayerType
        Alignment
        AlignmentLabeling
        Assembly
        Corridor
        CorridorSection
        Intersection
        IntersectionLabeling
        Parcel
        ParcelLabeling
        Pipe
        PipeNetwork
        Point
        PointLabeling
        Profile
        ProfileView
        SampleLine
        [Structure]
        Surface
        SurfaceLabeling
    End Enum

    ''' <summary>Object type to default layer name; types not set use layer 0.</summary>
    Friend Class ObjectLayerSettingsRecord
        Inherits DBObject
        Friend Layers As New Dictionary(Of SettingsObjectLayerType, String)
    End Class

    Public Class ObjectLayerSetting
        Private ReadOnly _record As ObjectLayerSettingsRecord
        Public ReadOnly Property ObjectType As SettingsObjectLayerType
        Friend Sub New(record As ObjectLayerSettingsRecord, type As SettingsObjectLayerType)
            _record = record : ObjectType = type
        End Sub
        Public Property LayerName As String
            Get
                Return If(_record.Layers.ContainsKey(ObjectType), _record.Layers(ObjectType), "0")
            End Get
            Set(value As String)
                _record.Layers(ObjectType) = value
            End Set
        End Property
    End Class

    Public Class SettingsObjectLayers
        Private ReadOnly _record As ObjectLayerSettingsRecord
        Friend Sub New(record As ObjectLayerSettingsRecord)
            _record = record
        End Sub
        Public Function GetObjectLayerSetting(type As SettingsObjectLayerType) As ObjectLayerSetting
            If Not [Enum].IsDefined(GetType(SettingsObjectLayerType), type) Then Throw New ArgumentException("Unknown object type " & CInt(type))
            Return New ObjectLayerSetting(_record, type)
        End Function
    End Class

    Public Class SettingsDrawing
        Public ReadOnly Property ObjectLayerSettings As SettingsObjectLayers
        Friend Sub New(record As ObjectLayerSettingsRecord)
            ObjectLayerSettings = New SettingsObjectLayers(record)
        End Sub
    End Class

    Public Class SettingsRoot
        Public ReadOnly Property DrawingSettings As SettingsDrawing
        Friend Sub New(record As ObjectLayerSettingsRecord)
            DrawingSettings = New SettingsDrawing(record)
        End Sub
    End Class
End Namespace

Namespace Autodesk.Civil.DatabaseServices.Styles
    Public MustInherit Class StyleBase
        Inherits DBObject
        Public Property Name As String = ""
        Public Property Description As String = ""
    End Class

    Public Class PointStyle
        Inherits StyleBase
        Public Property MarkerSize As Double
    End Class

    ''' <summary>A label style refers to the point style that it labels.</summary>
    Public Class LabelStyle
        Inherits StyleBase
        Public Property TextHeight As Double
        Public Property PointStyleId As ObjectId
    End Class

    Public Class StyleCollectionBase
        Implements IEnumerable
        Friend ReadOnly Db As Database
        Friend ReadOnly Kind As Type
        Friend Sub New(db As Database, kind As Type)
            Me.Db = db : Me.Kind = kind
        End Sub
        Friend Function Styles() As List(Of StyleBase)
            Return Db.Objects.Values.Where(Function(o) o.GetType() Is Kind AndAlso Not o.IsErased).Cast(Of StyleBase).OrderBy(Function(s) s.Handle.Value).ToList()
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Styles().Select(Function(s) s.ObjectId).GetEnumerator()
        End Function
    End Class

    Public Class PointStyleCollection
        Inherits StyleCollectionBase
        Friend Sub New(db As Database)
            MyBase.New(db, GetType(PointStyle))
        End Sub
    End Class

    ''' <summary>Indexed by style name; an unknown name throws ArgumentException.</summary>
    Public Class LabelStyleCollection
        Inherits StyleCollectionBase
        Friend Sub New(db As Database)
            MyBase.New(db, GetType(LabelStyle))
        End Sub
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim style = Styles().FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
                If style Is Nothing Then Throw New ArgumentException("No label style named " & name)
                Return style.ObjectId
            End Get
        End Property
    End Class

    Public Class PointLabelStylesRoot
        Public ReadOnly Property LabelStyles As LabelStyleCollection
        Friend Sub New(db As Database)
            LabelStyles = New LabelStyleCollection(db)
        End Sub
    End Class

    Public Class LabelStylesRoot
        Public ReadOnly Property PointLabelStyles As PointLabelStylesRoot
        Friend Sub New(db As Database)
            PointLabelStyles = New PointLabelStylesRoot(db)
        End Sub
    End Class

    Public Class StylesRoot
        Public ReadOnly Property PointStyles As PointStyleCollection
        Public ReadOnly Property LabelStyles As LabelStylesRoot
        Friend Sub New(db As Database)
            PointStyles = New PointStyleCollection(db)
            LabelStyles = New LabelStylesRoot(db)
        End Sub
    End Class
End Namespace

Namespace Autodesk.Civil.ApplicationServices
    Public Class CivilDocument
        Public ReadOnly Property Settings As Civil.Settings.SettingsRoot
        Public ReadOnly Property Styles As Civil.DatabaseServices.Styles.StylesRoot
        Private Sub New(db As Database)
            Settings = New Civil.Settings.SettingsRoot(DirectCast(db.Lookup(db.CivilSettingsId.HandleValue), Civil.Settings.ObjectLayerSettingsRecord))
            Styles = New Civil.DatabaseServices.Styles.StylesRoot(db)
        End Sub
        Public Shared Function GetCivilDocument(db As Database) As CivilDocument
            Return New CivilDocument(db)
        End Function
    End Class

    Public Class CivilApplication
        Public Shared ReadOnly Property ActiveDocument As CivilDocument
            Get
                Return CivilDocument.GetCivilDocument(AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database)
            End Get
        End Property
    End Class
End Namespace
