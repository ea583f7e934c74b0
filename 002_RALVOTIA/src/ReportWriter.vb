Imports System.IO

''' <summary>
''' Writes an HTML report to the file it is given, one element per call. Text is written as given,
''' so callers may embed markup such as font tags and line breaks. HtmlEnd closes the file.
''' </summary>
Public Class ReportWriter
    Private ReadOnly _writer As StreamWriter

    Public Sub New(filename As String)
        _writer = New StreamWriter(filename, False, System.Text.Encoding.UTF8)
    End Sub

    Public Sub HtmlBegin()
        _writer.WriteLine("<!DOCTYPE html>")
        _writer.WriteLine("<html>")
    End Sub

    Public Sub RenderHeader(title As String)
        _writer.WriteLine("<head><meta charset='utf-8'><title>" & title & "</title>")
        _writer.WriteLine("<style>body{font-family:Arial,sans-serif;font-size:10pt} td{padding:2px 6px;vertical-align:top}</style></head>")
    End Sub

    Public Sub BodyBegin()
        _writer.WriteLine("<body>")
    End Sub

    Public Sub RenderH(text As String, Optional level As Integer = 1, Optional align As String = "left")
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
        _writer.WriteLine("<hr>")
    End Sub

    Public Sub RenderBr()
        _writer.WriteLine("<br>")
    End Sub

    Public Sub RenderLine(text As String, Optional bold As Boolean = False)
        _writer.WriteLine("<p>" & If(bold, "<b>" & text & "</b>", text) & "</p>")
    End Sub

    ''' <summary>A number sets the border width; any other text names the table, which gets a border.</summary>
    Public Sub TableBegin(name As String)
        If IsNumeric(name) Then
            _writer.WriteLine("<table border='" & name & "'>")
        Else
            _writer.WriteLine("<table border='1' id='" & name & "'>")
        End If
    End Sub

    Public Sub TrBegin()
        _writer.WriteLine("<tr>")
    End Sub

    Public Sub RenderTd(text As String, Optional bold As Boolean = False, Optional align As String = "left", Optional colSpan As Integer = 1,
                        Optional rowSpan As Integer = 1, Optional width As String = "", Optional vAlign As String = "top",
                        Optional backColour As String = "", Optional textColour As String = "")
        Dim cell As String = If(bold, "<b>" & text & "</b>", text)
        If textColour <> "" Then cell = "<font color='" & textColour & "'>" & cell & "</font>"
        _writer.WriteLine("<td align='" & align & "' valign='" & vAlign & "' colspan='" & colSpan & "' rowspan='" & rowSpan & "'" &
                          If(width = "", "", " width='" & width & "'") & If(backColour = "", "", " bgcolor='" & backColour & "'") & ">" & cell & "</td>")
    End Sub

    Public Sub TrEnd()
        _writer.WriteLine("</tr>")
    End Sub

    Public Sub TableEnd()
        _writer.WriteLine("</table>")
    End Sub

    Public Sub BodyEnd()
        _writer.WriteLine("</body>")
    End Sub

    Public Sub HtmlEnd()
        _writer.WriteLine("</html>")
        _writer.Close()
    End Sub
End Class
