Imports System.IO

''' <summary>
''' Writes an HTML report to the file it is given, one element per call. Text is written as given,
''' so callers may embed markup such as font tags and line breaks. HtmlEnd closes the file.
''' Tables do not nest, as a browser shows them: a table, heading, line or rule begun while a table
''' is open closes that table first. A table and its rows are written with their first cell, so
''' the page stays well formed for every format.
''' </summary>
Public Class ReportWriter
    Private ReadOnly _writer As StreamWriter
    Private _pendingTable As String
    Private _tableOpen As Boolean
    Private _rowOpen As Boolean

    Public Sub New(filename As String)
        _writer = New StreamWriter(filename, False, System.Text.Encoding.UTF8)
    End Sub

    Public Sub HtmlBegin()
        _writer.WriteLine("<!DOCTYPE html>")
        _writer.WriteLine("<html>")
    End Sub

    Public Sub RenderHeader(title As String)
        _writer.WriteLine("<head><meta charset='utf-8'></head>")
    End Sub

    Public Sub BodyBegin()
        _writer.WriteLine("<body>")
    End Sub

    Public Sub RenderH(text As String, Optional level As Integer = 1, Optional align As String = "left")
        TableEnd()
        _writer.WriteLine("<h" & level & " align='" & align & "'>" & text & "</h" & level & ">")
    End Sub

    ''' <summary>Who prepared the report, and on which machine.</summary>
    Public Sub RenderUserSetting()
        RenderLine("Prepared by: " & Environment.UserName & " on " & Environment.MachineName, False)
    End Sub

    Public Sub RenderDateInfo()
        RenderLine("Date: " & Date.Now.ToLongDateString & " " & Date.Now.ToShortTimeString, False)
    End Sub

    Public Sub RenderHr()
        TableEnd()
        _writer.WriteLine("<hr>")
    End Sub

    Public Sub RenderBr()
        TableEnd()
        _writer.WriteLine("<br>")
    End Sub

    Public Sub RenderLine(text As String, Optional bold As Boolean = False)
        TableEnd()
        _writer.WriteLine("<p>" & If(bold, "<b>" & text & "</b>", text) & "</p>")
    End Sub

    ''' <summary>A number sets the border width; any other text names the table, which gets a border.</summary>
    Public Sub TableBegin(name As String)
        TableEnd()
        If IsNumeric(name) Then
            _pendingTable = "<table border='" & name & "'>"
        Else
            _pendingTable = "<table border='1' id='" & name & "'>"
        End If
    End Sub

    Public Sub TrBegin()
        TrEnd()
    End Sub

    Public Sub RenderTd(text As String, Optional bold As Boolean = False, Optional align As String = "left", Optional colSpan As Integer = 1,
                        Optional rowSpan As Integer = 1, Optional width As String = "", Optional vAlign As String = "top",
                        Optional backColour As String = "", Optional textColour As String = "")
        If Not _tableOpen Then _writer.WriteLine(_pendingTable)
        If Not _rowOpen Then _writer.WriteLine("<tr>")
        _tableOpen = True
        _rowOpen = True
        Dim cell As String = If(bold, "<b>" & text & "</b>", text)
        If textColour <> "" Then cell = "<font color='" & textColour & "'>" & cell & "</font>"
        _writer.WriteLine("<td align='" & align & "' valign='" & vAlign & "' colspan='" & colSpan & "' rowspan='" & rowSpan & "'" &
                          If(width = "", "", " width='" & width & "'") & If(backColour = "", "", " bgcolor='" & backColour & "'") & ">" & cell & "</td>")
    End Sub

    Public Sub TrEnd()
        If _rowOpen Then _writer.WriteLine("</tr>")
        _rowOpen = False
    End Sub

    Public Sub TableEnd()
        TrEnd()
        If _tableOpen Then _writer.WriteLine("</table>")
        _tableOpen = False
    End Sub

    Public Sub BodyEnd()
        TableEnd()
        _writer.WriteLine("</body>")
    End Sub

    Public Sub HtmlEnd()
        _writer.WriteLine("</html>")
        _writer.Close()
    End Sub
End Class
