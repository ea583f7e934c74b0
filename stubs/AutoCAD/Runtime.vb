' Stand-in for AutoCAD's runtime services (Autodesk.AutoCAD.Runtime): command attribute, progress meter,
' runtime classes and AutoCAD's own exception type.
Namespace Autodesk.AutoCAD.Runtime

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>Counts progress and prints the percentage in tens on the command line.</summary>
    Public Class ProgressMeter
        Implements IDisposable
        Private _limit As Integer = 100, _position As Integer, _shown As Integer = -1
        Public Sub Start(message As String)
            Console.WriteLine(message)
            _position = 0
        End Sub
        Public Sub SetLimit(limit As Integer)
            _limit = Math.Max(1, limit)
        End Sub
        Public Sub MeterProgress()
            _position += 1
            Dim tenth As Integer = Math.Min(10, _position * 10 \ _limit)
            If tenth > _shown Then
                _shown = tenth
                Console.Write(tenth * 10 & "% ")
            End If
        End Sub
        Public Sub [Stop]()
            Console.WriteLine()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _shown = -1
        End Sub
    End Class

    ''' <summary>One instance per managed type, so runtime classes compare by reference as in AutoCAD.</summary>
    Public Class RXClass
        Private Shared ReadOnly Known As New Dictionary(Of Type, RXClass)
        Public ReadOnly Property Name As String
        Private Sub New(name As String)
            Me.Name = name
        End Sub
        Friend Shared Function [For](t As Type) As RXClass
            SyncLock Known
                ' The name is built as AcDb plus the managed type name, so it matches AutoCAD's
                ' native class name only where the two agree.
                If Not Known.ContainsKey(t) Then Known(t) = New RXClass("AcDb" & t.Name)
                Return Known(t)
            End SyncLock
        End Function
    End Class

    Public Class RXObject
        Public Shared Function GetClass(t As Type) As RXClass
            Return RXClass.For(t)
        End Function
    End Class

    ''' <summary>
    ''' Only five statuses exist here, far fewer than AutoCAD's own ErrorStatus.
    ''' </summary>
    Public Enum ErrorStatus
        KeyNotFound
        InvalidInput
        DuplicateRecordName
        WasErased
        WrongDatabase
    End Enum

    Public Class Exception
        Inherits System.Exception
        Public ReadOnly Property ErrorStatus As ErrorStatus
        Public Sub New(status As ErrorStatus, Optional message As String = Nothing)
            MyBase.New(If(message, status.ToString()))
            ErrorStatus = status
        End Sub
    End Class
End Namespace
