' Stand-in for AutoCAD's geometry types (Autodesk.AutoCAD.Geometry): points, scales and 4x4 matrices.
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Function TransformBy(m As Matrix3d) As Point3d
            Return m.Apply(Me)
        End Function
        Public Overrides Function ToString() As String
            ' The text is "x,y,z" without brackets. AutoCAD's Point3d.ToString wraps the
            ' coordinates in parentheses.
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", X, Y, Z)
        End Function
        Public Shared Function Parse(text As String) As Point3d
            Dim p = text.Split(","c).Select(Function(s) Double.Parse(s.Trim, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Return New Point3d(p(0), p(1), If(p.Length > 2, p(2), 0))
        End Function
    End Structure

    Public Structure Scale3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(factor As Double)
            Me.New(factor, factor, factor)
        End Sub
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    ''' <summary>Affine transform held as a row-major 4x4 matrix.</summary>
    Public Structure Matrix3d
        Friend M As Double(,)
        Friend Sub New(values As Double(,))
            M = values
        End Sub
        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d(New Double(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}})
            End Get
        End Property
        Public Shared Function Scaling(factor As Double, center As Point3d) As Matrix3d
            Return Displacement(center.X, center.Y, center.Z) * Scale(factor, factor, factor) * Displacement(-center.X, -center.Y, -center.Z)
        End Function
        Friend Shared Function Scale(x As Double, y As Double, z As Double) As Matrix3d
            Return New Matrix3d(New Double(,) {{x, 0, 0, 0}, {0, y, 0, 0}, {0, 0, z, 0}, {0, 0, 0, 1}})
        End Function
        Friend Shared Function Displacement(x As Double, y As Double, z As Double) As Matrix3d
            Return New Matrix3d(New Double(,) {{1, 0, 0, x}, {0, 1, 0, y}, {0, 0, 1, z}, {0, 0, 0, 1}})
        End Function
        Friend Shared Function Rotation(angle As Double) As Matrix3d
            Dim c = Math.Cos(angle), s = Math.Sin(angle)
            Return New Matrix3d(New Double(,) {{c, -s, 0, 0}, {s, c, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}})
        End Function
        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim r(3, 3) As Double
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        r(i, j) += a.M(i, k) * b.M(k, j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Operator
        Friend Function Apply(p As Point3d) As Point3d
            Return New Point3d(M(0, 0) * p.X + M(0, 1) * p.Y + M(0, 2) * p.Z + M(0, 3),
                               M(1, 0) * p.X + M(1, 1) * p.Y + M(1, 2) * p.Z + M(1, 3),
                               M(2, 0) * p.X + M(2, 1) * p.Y + M(2, 2) * p.Z + M(2, 3))
        End Function
        ''' <summary>Length change of a unit vector in X, used for radii and text heights.</summary>
        Friend ReadOnly Property LinearScale As Double
            Get
                Return Math.Sqrt(M(0, 0) * M(0, 0) + M(1, 0) * M(1, 0))
            End Get
        End Property
    End Structure
End Namespace

' Stand-in for AutoCAD's colour type (Autodesk.AutoCAD.Colors).
Namespace Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
    End Enum

    Public Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        Public ReadOnly Property ColorIndex As Short
        Public ReadOnly Property Red As Byte
        Public ReadOnly Property Green As Byte
        Public ReadOnly Property Blue As Byte
        Private Sub New(method As ColorMethod, index As Short, r As Byte, g As Byte, b As Byte)
            ColorMethod = method : ColorIndex = index : Red = r : Green = g : Blue = b
        End Sub
        Public Shared Function FromRgb(r As Byte, g As Byte, b As Byte) As Color
            Return New Color(ColorMethod.ByColor, 0, r, g, b)
        End Function
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color(method, index, 0, 0, 0)
        End Function
        ''' <summary>"7" for an index colour, "r,g,b" for a true colour; Parse reads either back.</summary>
        Public Overrides Function ToString() As String
            Return If(ColorMethod = ColorMethod.ByColor, Red & "," & Green & "," & Blue, CStr(ColorIndex))
        End Function
        Public Shared Function Parse(text As String) As Color
            Dim p = text.Split(","c)
            If p.Length = 3 Then Return FromRgb(CByte(p(0)), CByte(p(1)), CByte(p(2)))
            Return FromColorIndex(ColorMethod.ByAci, CShort(text))
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Color AndAlso obj.ToString() = ToString()
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return ToString().GetHashCode()
        End Function
    End Class
End Namespace

' Stand-in for AutoCAD's font description (Autodesk.AutoCAD.GraphicsInterface).
Namespace Autodesk.AutoCAD.GraphicsInterface
    Public Structure FontDescriptor
        Public ReadOnly Property TypeFace As String
        Public ReadOnly Property Bold As Boolean
        Public ReadOnly Property Italic As Boolean
        ''' <summary>
        ''' The character set and pitch-and-family arguments are dropped here. AutoCAD's
        ''' FontDescriptor keeps both and returns them as properties.
        ''' </summary>
        Public Sub New(typeFace As String, bold As Boolean, italic As Boolean, characterSet As Integer, pitchAndFamily As Integer)
            Me.TypeFace = typeFace : Me.Bold = bold : Me.Italic = italic
        End Sub
    End Structure
End Namespace
