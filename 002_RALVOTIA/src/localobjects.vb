' Plain record classes carry layer and object-default data between AutoCAD-facing code and the
' rest of the program. Each class copies its constructor arguments into private fields and exposes
' them through parameterless functions rather than properties. TransposedObjectDefaults groups a
' name, a parent and an expression. xObjectDefault pairs an object-default name with an old and a
' new layer name and an outcome flag. TransposedLayer captures a layer's display and state
' settings together with its drawing-database Handle.
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' All three strings are fixed at construction and there are no setters, so an instance never
''' changes after it is built.
''' </summary>
Public Class TransposedObjectDefaults

    Private _fname As String
    Private _fparent As String
    Private _fexpression As String

    Public Sub New(Name As String,
               Parent As String,
               Expression As String)
        _fname = Name
        _fparent = Parent
        _fexpression = Expression
    End Sub

    Public Function Name() As String
        Return _fname
    End Function

    Public Function Parent() As String
        Return _fparent
    End Function

    Public Function Expression() As String
        Return _fexpression
    End Function

End Class

Public Class xObjectDefault

    ''' <summary>
    ''' Leaves every string as Nothing and SuccessFullyCreated as False until the other constructor
    ''' or the property setter supplies values.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ObjectDefaultName As String, OldLayer As String, NewLayer As String, SuccessFullyCreated As Boolean)
        _objectDefaultName = ObjectDefaultName
        _oldlayer = OldLayer
        _newlayer = NewLayer
        _success = SuccessFullyCreated
    End Sub

    Public Function ObjectDefaultName() As String
        Return _objectDefaultName
    End Function

    Public Function OldLayer() As String
        Return _oldlayer
    End Function

    Public Function NewLayer() As String
        Return _newlayer
    End Function

    Private _objectDefaultName As String
    Private _oldlayer As String
    Private _newlayer As String
    ''' <summary>
    ''' This is the only member of the class that can change after construction, so a caller can
    ''' create the record first and mark the outcome afterwards.
    ''' </summary>
    Public Property SuccessFullyCreated As Boolean
        Get
            Return _success
        End Get
        Set(value As Boolean)
            _success = value
        End Set
    End Property
    Private _success As Boolean
End Class

''' <summary>
''' Values are copied once in the constructor, so the object keeps the layer's settings as they were
''' at that moment, and the Handle ties it back to the layer in the drawing.
''' </summary>
Public Class TransposedLayer


    Private _acadhandle As Handle
    Private _name As String
    Private _colour As Color
    Private _lw As LineWeight
    Private _trans As Transparency
    Private _plot As Boolean
    Private _freeze As Boolean
    Private _off As Boolean
    Private _lock As Boolean
    Private _ltname As String
    Private _vpfreeze As Boolean

    Public Sub New(handle As Handle,
                   name As String,
                   LineTypeName As String,
                   colour As Color,
                   lineweight As LineWeight,
                   transparency As Transparency,
                   plotable As Boolean,
                   frozen As Boolean,
                   switchedoff As Boolean,
                   locked As Boolean,
                   newVPfreeze As Boolean)
        _acadhandle = handle
        _name = name
        _colour = colour
        _lw = lineweight
        _trans = transparency
        _plot = plotable
        _freeze = frozen
        _off = switchedoff
        _lock = locked
        _ltname = LineTypeName
        _vpfreeze = newVPfreeze
    End Sub

    Public Function Name() As String
        Return _name
    End Function
    Public Function Handle() As Handle
        Return _acadhandle
    End Function
    Public Function LineTypeName() As String
        Return _ltname
    End Function
    Public Function Colour() As Color
        Return _colour
    End Function
    Public Function LineWeight() As LineWeight
        Return _lw
    End Function
    Public Function Transparency() As Transparency
        Return _trans
    End Function
    Public Function Plotable() As Boolean
        Return _plot
    End Function
    Public Function Frozen() As Boolean
        Return _freeze
    End Function
    Public Function SwitchedOff() As Boolean
        Return _off
    End Function
    Public Function Locked() As Boolean
        Return _lock
    End Function
    ''' <summary>
    ''' CStr turns the stored Boolean into the text "True" or "False", so callers get a string here
    ''' while the other flag accessors return Boolean.
    ''' </summary>
    Public Function NewVPFreeze() As String
        Return CStr(_vpfreeze)
    End Function
End Class
