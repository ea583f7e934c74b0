''' <summary>
''' Plain record of long and short names, description and ID.
''' </summary>
Public Class UniclassProperty
    Public LongName As String
    Public ShortName As String
    Public Description As String
    Public ID As String
End Class
