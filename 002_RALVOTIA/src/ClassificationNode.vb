''' <summary>
''' Tree node holding a notation, title, two string arrays and child nodes.
''' </summary>
Public Class ClassificationNode
    Public Notation As String
    Public Title As String
    Public Lods() As String
    Public Lois() As String
    Public Children As List(Of ClassificationNode)
End Class
