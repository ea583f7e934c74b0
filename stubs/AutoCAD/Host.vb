' Stand-in for the AutoCAD program itself: opens a drawing as the active document, loads a plug-in
' assembly and runs its CommandMethod commands in order (or, given none, the assembly's entry point),
' keeping the Windows Forms message loop going while a form that a command opened is shown, and its
' own loop while an Async Sub command's awaited work is pending.
' SAVEAS <file> among the commands writes the active drawing.
'   acad.exe [--qnew <template>] [--root <folder>] <drawing> [<plug-in.dll> [COMMAND | SAVEAS <file>]...]
' The QNEW template and the all-users root folder also come from ACAD_QNEW and ACAD_ROOT, and default
' to the examples in stubs/examples.
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Namespace AutoCADHost
    Public Module Host
        <STAThread>
        Public Function Main(args As String()) As Integer
            Dim rest As New List(Of String)(args)
            Dim examples = FindExamples()
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Files.QNewTemplateFile = If(TakeOption(rest, "--qnew"), If(Environment.GetEnvironmentVariable("ACAD_QNEW"), IO.Path.Combine(examples, "Template.dwt")))
            HostApplicationServices.Current.AllUsersRootFolder = If(TakeOption(rest, "--root"), If(Environment.GetEnvironmentVariable("ACAD_ROOT"), examples & IO.Path.DirectorySeparatorChar))
            If rest.Count = 0 Then
                Console.Error.WriteLine("usage: acad.exe [--qnew <template>] [--root <folder>] <drawing> [<plug-in.dll> [COMMAND | SAVEAS <file>]...]")
                Return 2
            End If
            Core.Application.DocumentManager.Open(rest(0))
            If rest.Count = 1 Then Return 0
            Dim plugin = Assembly.LoadFrom(IO.Path.GetFullPath(rest(1)))
            ' Like AutoCAD, finds a plug-in's own dependencies beside it, whatever version is asked for.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve,
                Function(sender, e)
                    Dim candidate = IO.Path.Combine(IO.Path.GetDirectoryName(plugin.Location), New AssemblyName(e.Name).Name & ".dll")
                    Return If(IO.File.Exists(candidate), Assembly.LoadFrom(candidate), Nothing)
                End Function
            If rest.Count = 2 Then
                Dim entry = plugin.EntryPoint
                entry.Invoke(Nothing, If(entry.GetParameters().Length = 0, Nothing, New Object() {New String() {}}))
                Return 0
            End If
            Dim i = 2
            While i < rest.Count
                If rest(i).ToUpperInvariant() = "SAVEAS" Then
                    Core.Application.DocumentManager.MdiActiveDocument.Database.SaveAs(rest(i + 1))
                    Console.WriteLine(vbLf & "Saved " & rest(i + 1))
                    i += 2
                Else
                    RunCommand(plugin, rest(i))
                    i += 1
                End If
            End While
            Return 0
        End Function

        Private Function TakeOption(args As List(Of String), name As String) As String
            Dim at = args.IndexOf(name)
            If at < 0 OrElse at + 1 >= args.Count Then Return Nothing
            Dim value = args(at + 1)
            args.RemoveRange(at, 2)
            Return value
        End Function

        Private Function FindExamples() As String
            Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While dir IsNot Nothing AndAlso Not IO.Directory.Exists(IO.Path.Combine(dir.FullName, "examples"))
                dir = dir.Parent
            End While
            Return If(dir Is Nothing, "", IO.Path.Combine(dir.FullName, "examples"))
        End Function

        ''' <summary>
        ''' The host thread's synchronization context while a command runs, as AutoCAD's message
        ''' loop: an Async Sub command reports its start and end to it, and what is posted to it runs
        ''' on the host's thread.
        ''' </summary>
        Private Class CommandContext
            Inherits Threading.SynchronizationContext
            Friend Pending As Integer
            Private ReadOnly _posted As New Concurrent.ConcurrentQueue(Of Action)
            Public Overrides Sub OperationStarted()
                Threading.Interlocked.Increment(Pending)
            End Sub
            Public Overrides Sub OperationCompleted()
                Threading.Interlocked.Decrement(Pending)
            End Sub
            Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
                _posted.Enqueue(Sub() d(state))
            End Sub
            ''' <summary>Runs what was posted; an error that a command throws is printed.</summary>
            Friend Sub RunPosted()
                Dim work As Action = Nothing
                While _posted.TryDequeue(work)
                    Try
                        work()
                    Catch ex As Exception
                        Console.WriteLine(vbLf & ex.Message)
                    End Try
                End While
            End Sub
        End Class

        ''' <summary>Runs one command and waits while it has a form open or async work pending.</summary>
        Public Sub RunCommand(plugin As Assembly, name As String)
            Dim method = plugin.GetTypes().SelectMany(Function(t) t.GetMethods()).FirstOrDefault(
                Function(m) m.GetCustomAttributes(GetType(CommandMethodAttribute), False).Cast(Of CommandMethodAttribute).Any(Function(a) String.Equals(a.GlobalName, name, StringComparison.OrdinalIgnoreCase)))
            If method Is Nothing Then
                Console.WriteLine(vbLf & "Unknown command """ & name.ToUpperInvariant() & """.")
                Return
            End If
            Console.WriteLine(vbLf & "Command: " & name.ToUpperInvariant())
            Dim target = If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType))
            Dim previous = Threading.SynchronizationContext.Current
            Dim context As New CommandContext
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Try
                method.Invoke(target, Nothing)
                While context.Pending > 0 OrElse System.Windows.Forms.Application.OpenForms.Cast(Of Form).Any(Function(f) f.Visible)
                    context.RunPosted()
                    ' Windows Forms puts its own context in place once a control is made; its
                    ' messages then need pumping too.
                    If Threading.SynchronizationContext.Current IsNot context OrElse System.Windows.Forms.Application.OpenForms.Count > 0 Then System.Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(previous)
            End Try
        End Sub
    End Module
End Namespace
