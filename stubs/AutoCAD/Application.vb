' Stand-in for AutoCAD's application and documents (Autodesk.AutoCAD.ApplicationServices): one active
' document, system variables and the QNEW template preference, set by the host program.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public Class Application
        ''' <summary>
        ''' Only these three variables exist, so reading any other throws here, while AutoCAD
        ''' defines hundreds. SetSystemVariable accepts any name and value, where AutoCAD rejects an
        ''' unknown name.
        ''' </summary>
        Private Shared ReadOnly SystemVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"CMDECHO", CShort(1)}, {"ATTREQ", CShort(1)}, {"FILEDIA", CShort(1)}}
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        Public Shared Function GetSystemVariable(name As String) As Object
            If Not SystemVariables.ContainsKey(name) Then Throw New ArgumentException("Unknown system variable " & name)
            Return SystemVariables(name)
        End Function
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            SystemVariables(name) = value
        End Sub
        ''' <summary>Nothing is drawn in the stand-in, so there is no screen to refresh.</summary>
        Public Shared Sub UpdateScreen()
            DocumentManager.ScreenUpdates += 1
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Inherits Core.Application
        ''' <summary>Late-bound as in AutoCAD: Preferences.Files.QNewTemplateFile.</summary>
        Public Shared ReadOnly Property Preferences As Object = New Preferences
    End Class

    Public Class Preferences
        Public ReadOnly Property Files As New FilePreferences
    End Class
    Public Class FilePreferences
        Public Property QNewTemplateFile As String = ""
    End Class

    Public Class DocumentCollection
        Implements IEnumerable
        Private ReadOnly _documents As New List(Of Document)
        Friend ScreenUpdates As Integer
        Public Property MdiActiveDocument As Document
        ''' <summary>Opens the drawing file and makes it the active document.</summary>
        Public Function Open(fileName As String) As Document
            Dim db As New Database(False, True)
            db.ReadDwgFile(fileName, IO.FileShare.Read, True, "")
            Dim doc As New Document(db, fileName)
            _documents.Add(doc)
            MdiActiveDocument = doc
            Return doc
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _documents.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _documents.GetEnumerator()
        End Function
    End Class

    Public Class DocumentLock
        Implements IDisposable
        Private ReadOnly _doc As Document
        Friend Sub New(doc As Document)
            _doc = doc
            _doc.LockCount += 1
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _doc.LockCount -= 1
        End Sub
    End Class

    Public Class Document
        Friend LockCount As Integer
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Public ReadOnly Property Name As String
        Public Sub New(db As Database, name As String)
            Database = db
            Me.Name = name
            Editor = New Editor(Me)
        End Sub
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock(Me)
        End Function
    End Class
End Namespace

' Stand-in for AutoCAD's content previews (Autodesk.AutoCAD.Windows.Data): a blank thumbnail of a block.
Namespace Autodesk.AutoCAD.Windows.Data
    Public Class CMLContentSearchPreviews
        ''' <summary>
        ''' The block argument is not used: every call gives the same white 64 by 64 image, whereas
        ''' AutoCAD renders the block's own geometry.
        ''' </summary>
        Public Shared Function GetBlockTRThumbnail(block As BlockTableRecord) As System.Windows.Media.Imaging.BitmapSource
            Const Side As Integer = 64
            Dim pixels(Side * Side * 3 - 1) As Byte
            For i = 0 To pixels.Length - 1
                pixels(i) = 255
            Next
            Return System.Windows.Media.Imaging.BitmapSource.Create(Side, Side, 96, 96, System.Windows.Media.PixelFormats.Bgr24, Nothing, pixels, Side * 3)
        End Function
    End Class
End Namespace
