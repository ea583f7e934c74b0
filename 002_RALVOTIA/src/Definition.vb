''' <summary>
''' Plain record of title, description, type and notation plus untyped Data.
''' </summary>
Public Class Definition
    Public Title As String
    Public Description As String
    Public Type As String
    Public Notation As String
    Public Data As Object
End Class
