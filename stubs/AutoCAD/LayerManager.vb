' Stand-in for AutoCAD's layer filters (Autodesk.AutoCAD.LayerManager): a tree of named filters with
' their expressions.
Namespace Autodesk.AutoCAD.LayerManager

    Public Class LayerFilter
        Public Property Name As String = ""
        ''' <summary>
        ''' Any text is stored as the expression here. AutoCAD parses it when it is set and throws
        ''' on syntax it cannot read.
        ''' </summary>
        Public Property FilterExpression As String = ""
        Public Property IsIdFilter As Boolean
        Public Property AllowDelete As Boolean = True
        Public ReadOnly Property NestedFilters As New LayerFilterCollection
        Friend Function Copy() As LayerFilter
            Dim c As New LayerFilter With {.Name = Name, .FilterExpression = FilterExpression, .IsIdFilter = IsIdFilter, .AllowDelete = AllowDelete}
            For Each f As LayerFilter In NestedFilters
                c.NestedFilters.Add(f.Copy())
            Next
            Return c
        End Function
    End Class

    ''' <summary>Enumerates its list itself, so removing a filter during enumeration throws.</summary>
    Public Class LayerFilterCollection
        Implements IEnumerable
        Private ReadOnly _filters As New List(Of LayerFilter)
        Public Sub Add(filter As LayerFilter)
            _filters.Add(filter)
        End Sub
        Public Sub Remove(filter As LayerFilter)
            _filters.Remove(filter)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _filters.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _filters.GetEnumerator()
        End Function
    End Class

    Public Class LayerFilterTree
        Public ReadOnly Property Root As New LayerFilter With {.Name = "All", .AllowDelete = False}
        Friend Function Copy() As LayerFilterTree
            Dim t As New LayerFilterTree
            For Each f As LayerFilter In Root.NestedFilters
                t.Root.NestedFilters.Add(f.Copy())
            Next
            Return t
        End Function
    End Class
End Namespace
