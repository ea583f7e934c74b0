Imports System.IO
Imports System.Text.RegularExpressions
Imports iTextSharp.text
Imports iTextSharp.text.html.simpleparser
Imports iTextSharp.text.pdf

''' <summary>
''' Turns an HTML report into the chosen kind of file. Excel and Word open HTML saved under their
''' own extensions, so those are copies; Text keeps the page's text without tags.
''' </summary>
Public Class ReportConverter
    Public Enum FileType
        Html
        Excel
        Doc
        Pdf
        Text
    End Enum

    Public Shared Function GetRandomTempHtmlPath() As String
        Return Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) & ".html")
    End Function

    ''' <summary>Returns whether the target file was written.</summary>
    Public Shared Function GenerateReportFileFromHTML(HtmlFile As String, TargetFile As String, Type As FileType) As Boolean
        Try
            Select Case Type
                Case FileType.Html, FileType.Excel, FileType.Doc
                    File.Copy(HtmlFile, TargetFile, True)
                Case FileType.Text
                    ' One line a row, its cells separated by tabs; a cell's own line breaks are kept.
                    Dim page As String = Regex.Replace(File.ReadAllText(HtmlFile), ">\s+<", "><")
                    page = Regex.Replace(page, "</td><td", vbTab & "<td", RegexOptions.IgnoreCase)
                    page = Regex.Replace(page, "<br>|</tr>|</p>|</h\d>|<hr>", vbLf, RegexOptions.IgnoreCase)
                    page = Regex.Replace(page, "<[^>]*>", "")
                    page = Regex.Replace(page, "\n\s*\n+", vbLf)
                    File.WriteAllText(TargetFile, Net.WebUtility.HtmlDecode(page).Trim() & vbLf)
                Case FileType.Pdf
                    Using output As New FileStream(TargetFile, FileMode.Create)
                        Dim pdf As New Document(PageSize.A4.Rotate(), 20, 20, 20, 20)
                        PdfWriter.GetInstance(pdf, output)
                        pdf.Open()
                        For Each element As IElement In HtmlWorker.ParseToList(New StringReader(File.ReadAllText(HtmlFile)), Nothing)
                            pdf.Add(element)
                        Next
                        pdf.Close()
                    End Using
            End Select
            Return File.Exists(TargetFile)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
