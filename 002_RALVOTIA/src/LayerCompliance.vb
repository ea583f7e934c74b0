''' <summary>
''' Holds a layer name, a compliance flag and key/value pairs, set only by the constructor and read
''' back through three accessor functions.
''' </summary>
Public Class LayerCompliance
    Private _LayerName As String
    Private _Compliant As Boolean
    Private _Notation As List(Of KeyValuePair(Of String, String))
    'NotationKeyValuePair is list of KeyValuePair that represent which designated property (Key) equals notation item (Value)
    Public Sub New(LayerName As String, IsCompliant As Boolean, NotationKeyValuePairList As List(Of KeyValuePair(Of String, String)))
        Me._LayerName = LayerName
        Me._Compliant = IsCompliant
        Me._Notation = NotationKeyValuePairList
    End Sub
    Public Function LayerName() As String
        Return Me._LayerName
    End Function
    Public Function Compliant() As Boolean
        Return Me._Compliant
    End Function
    ''' <summary>
    ''' Hands back the same list object given to the constructor, so a caller's edits to it show
    ''' through here.
    ''' </summary>
    Public Function NotationList() As List(Of KeyValuePair(Of String, String))
        Return Me._Notation
    End Function
End Class
