Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>Opens the examples as the host does, answers message boxes and reads drawings back.</summary>
Friend Module Harness
    ''' <summary>
    ''' Resolved once, when the module is first used; every helper and test builds example paths
    ''' from it.
    ''' </summary>
    Friend ReadOnly Examples As String = FindExamples()

    ''' <summary>
    ''' Walks up from the test binary's folder, one parent at a time, until it finds one holding
    ''' stubs/examples.
    ''' </summary>
    Private Function FindExamples() As String
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not IO.Directory.Exists(IO.Path.Combine(dir.FullName, "stubs", "examples"))
            dir = dir.Parent
        End While
        Return IO.Path.Combine(dir.FullName, "stubs", "examples")
    End Function

    ''' <summary>A copy of an example drawing, opened as the active document.</summary>
    Friend Function OpenExample(name As String) As Document
        ' The template and the all-users root are pointed at the examples folder before opening,
        ' so the drawing opens with Template.dwt as its new-drawing template.
        Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Files.QNewTemplateFile = IO.Path.Combine(Examples, "Template.dwt")
        HostApplicationServices.Current.AllUsersRootFolder = Examples & "/"
        ' Each call opens a GUID-named temp copy, so tests that change the drawing never alter the
        ' example and every open gives a distinct document.
        Dim copy = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & "-" & name)
        IO.File.Copy(IO.Path.Combine(Examples, name), copy)
        Return Core.Application.DocumentManager.Open(copy)
    End Function

    ''' <summary>Runs the action, answering every message box it shows; returns their texts.</summary>
    Friend Function AnswerMessageBoxes(answer As DialogResult, action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, and a modal message box's loop still
        ' dispatches its ticks, so boxes shown during the action get answered every 20 ms.
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick, Sub()
                                   ' ToList takes a snapshot because setting DialogResult closes
                                   ' the box and changes OpenForms during the loop.
                                   For Each box In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       Dim message = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       ' The text comes from a private field read by reflection;
                                       ' if that field is absent, ?. gives Nothing and only the
                                       ' caption and ": " are recorded.
                                       texts.Add(box.Text & ": " & CStr(message?.GetValue(box)))
                                       box.DialogResult = answer
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Stopping in Finally keeps the timer from answering boxes shown after the action,
            ' even when the action throws.
            timer.Stop()
        End Try
        Return texts
    End Function

    ''' <summary>The text pieces that a PDF's pages show, one a line.</summary>
    Friend Function PdfText(file As String) As String
        Dim reader As New iTextSharp.text.pdf.PdfReader(file)
        ' Each page's raw content stream is decoded as ISO-8859-1, one character per byte, so the
        ' regex sees the bytes unchanged.
        Dim content = String.Concat(Enumerable.Range(1, reader.NumberOfPages).Select(Function(p) Text.Encoding.GetEncoding("iso-8859-1").GetString(reader.GetPageContent(p))))
        ' Only literal strings drawn with Tj are taken, and backslash escapes are undone:
        ' "(a\)b)Tj" gives "a)b". Text drawn by other operators is not returned.
        Return String.Join(vbLf, Text.RegularExpressions.Regex.Matches(content, "\(((?:\\.|[^\\)])*)\)Tj").Cast(Of Text.RegularExpressions.Match).
            Select(Function(m) Text.RegularExpressions.Regex.Replace(m.Groups(1).Value, "\\(.)", "$1")))
    End Function

    Friend Function LayerNames(db As Database) As List(Of String)
        Using t = db.TransactionManager.StartTransaction()
            ' ToList runs inside the Using, so every record is opened before the transaction is
            ' disposed; a lazy query would open them afterwards.
            Return DirectCast(t.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable).Cast(Of ObjectId).Select(Function(i) DirectCast(t.GetObject(i, OpenMode.ForRead), LayerTableRecord).Name).ToList()
        End Using
    End Function

    Friend Function ModelSpace(db As Database) As List(Of Entity)
        Using t = db.TransactionManager.StartTransaction()
            ' Like LayerNames, the list is built inside the transaction; every model-space object
            ' is cast to Entity.
            Return DirectCast(t.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).
                Select(Function(i) DirectCast(t.GetObject(i, OpenMode.ForRead), Entity)).ToList()
        End Using
    End Function

    Friend Function Layer(db As Database, name As String) As LayerTableRecord
        Using t = db.TransactionManager.StartTransaction()
            Return DirectCast(t.GetObject(DirectCast(t.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)(name), OpenMode.ForRead), LayerTableRecord)
        End Using
    End Function
End Module
