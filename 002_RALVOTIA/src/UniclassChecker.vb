' Checks the active AutoCAD drawing's layer names against the Uniclass or GG184 layer standard and
' produces a report file. On load it scores the drawing against both standards to preselect one.
' The format and report-type radio buttons keep the output path's extension and base name in step
' with the chosen options. Create Report awaits the classification tables, sorts every layer into
' compliant and non-compliant lists inside a read transaction, writes HTML to a temporary path,
' then converts that file to the chosen type at the path in the text box. Option Compare Text
' makes every = string test in the file case-insensitive, including the default-name test in
' ChangeFileName and the "ReservedByAutoCAD" test.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class UniclassChecker
    Private Sub UniclassChecker_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The default output goes in My Documents as HTML. Tag holds the bare base name here and
        ' in the rename helpers, but the browse dialog stores the full path in it.
        TextBoxReportName.Text = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\LayerReport.html"
        TextBoxReportName.Tag = "LayerReport"
        Dim Adoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim UniclassCount As Integer = 0
        Dim GG184Count As Integer = 0
        Dim dbcurrent As Database = Adoc.Database
            'get quick score for current dwg
            UniclassCount = PrirorexModule.QuickStandardCheck(dbcurrent, False)
            ' The same quick check runs twice on the active database; the flag selects which
            ' standard is scored, giving one count per standard.
            GG184Count = PrirorexModule.QuickStandardCheck(dbcurrent, True)
        ' A standard is recommended only when at least one score reaches 10; otherwise Uniclass is
        ' checked with a neutral caption. For example, scores of 5 and 9 give plain "Standard"
        ' with Uniclass checked, 12 and 12 recommend Uniclass because a tie favours it, and 3 and
        ' 15 recommend GG184.
        If UniclassCount < 10 And GG184Count < 10 Then
            'no clue, set NBS as default
            GroupBoxChooseStandard.Text = "Standard"
            RadioButtonUniclass.Checked = True
        Else
            If UniclassCount >= GG184Count Then
                GroupBoxChooseStandard.Text = "Standard (recommended Uniclass)"
                RadioButtonUniclass.Checked = True
            Else
                GroupBoxChooseStandard.Text = "Standard (recommended GG184)"
                RadioButtonGG184.Checked = True
            End If
        End If

    End Sub

    Private Sub ButtonBrowseToSetReportFile_Click(sender As Object, e As EventArgs) Handles ButtonBrowseToSetReportFile.Click
        ' The dialog opens in the folder of the current path. The suggested file name follows the
        ' checked report type and is left unchanged if none is checked.
        SaveFileDialogReport.InitialDirectory = IO.Path.GetDirectoryName(TextBoxReportName.Text)
        If RadioButtonBasicReport.Checked Then
            SaveFileDialogReport.FileName = "BasicReport"
        ElseIf RadioButtonDetailedReport.Checked Then
            SaveFileDialogReport.FileName = "DetailedReport"
        ElseIf RadioButtonFullListingsReport.Checked Then
            SaveFileDialogReport.FileName = "FullListingReport"
        End If
        If SaveFileDialogReport.ShowDialog() = DialogResult.OK Then
            ' Unlike the other writers of Tag, this stores the full chosen path rather than the
            ' base name.
            TextBoxReportName.Tag = SaveFileDialogReport.FileName
            TextBoxReportName.Text = SaveFileDialogReport.FileName
        End If
    End Sub

    ''' <summary>
    ''' Each format handler acts only for the button being checked, so unchecking the previous
    ''' format does not rewrite the path a second time.
    ''' </summary>
    Private Sub RadioButtonHTML_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonHTML.CheckedChanged
        If RadioButtonHTML.Checked Then
            ChangeFileExtension("html")
        End If
    End Sub
    Private Sub RadioButtonExcel_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonExcel.CheckedChanged
        If RadioButtonExcel.Checked Then ChangeFileExtension("xls")
    End Sub
    Private Sub RadioButtonWord_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonWord.CheckedChanged
        If RadioButtonWord.Checked Then ChangeFileExtension("doc")
    End Sub

    Private Sub RadioButtonPDF_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonPDF.CheckedChanged
        If RadioButtonPDF.Checked Then ChangeFileExtension("pdf")
    End Sub
    Private Sub RadioButtonTEXT_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonTEXT.CheckedChanged
        If RadioButtonTEXT.Checked Then ChangeFileExtension("txt")
    End Sub
    ''' <summary>
    ''' Rebuilds the path from its folder, base name and the new extension. For example,
    ''' "C:\Docs\LayerReport.html" with "pdf" becomes "C:\Docs\LayerReport.pdf". An empty text box
    ''' is left as it is.
    ''' </summary>
    Private Sub ChangeFileExtension(Ext As String)
        If TextBoxReportName.Text <> "" Then
            Dim Dir As String = IO.Path.GetDirectoryName(TextBoxReportName.Text)
            Dim Fname As String = IO.Path.GetFileNameWithoutExtension(TextBoxReportName.Text)
            TextBoxReportName.Text = Dir & "\" & Fname & "." & Ext
            TextBoxReportName.Tag = Fname
        End If
    End Sub
    ''' <summary>
    ''' Swaps the base name only while the current one is a default name, so a name the user typed
    ''' or browsed to survives report-type changes while the extension is kept. For example,
    ''' "C:\Docs\BasicReport.xls" with "DetailedReport" becomes "C:\Docs\DetailedReport.xls".
    ''' </summary>
    Private Sub ChangeFileName(FName As String)
        If TextBoxReportName.Text <> "" Then
            Dim Dir As String = IO.Path.GetDirectoryName(TextBoxReportName.Text)
            Dim Fext As String = IO.Path.GetExtension(TextBoxReportName.Text)
            Dim curFName As String = IO.Path.GetFileNameWithoutExtension(TextBoxReportName.Text)
            If curFName = "LayerReport" Or curFName = "BasicReport" Or curFName = "DetailedReport" Or curFName = "FullLayerListings" Then
                TextBoxReportName.Text = Dir & "\" & FName & Fext
                TextBoxReportName.Tag = FName
            End If
        End If
    End Sub
    ''' <summary>
    ''' These handlers don't test Checked, so they run both when a report-type button is checked and
    ''' when it is unchecked.
    ''' </summary>
    Private Sub RadioButtonBasicReport_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonBasicReport.CheckedChanged
        ChangeFileName("BasicReport")
    End Sub
    Private Sub RadioButtonDetailedReport_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonDetailedReport.CheckedChanged
        ChangeFileName("DetailedReport")
    End Sub
    Private Sub RadioButtonFullListingsReport_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonFullListingsReport.CheckedChanged
        ChangeFileName("FullLayerListings")
    End Sub

    ''' <summary>
    ''' Walks every Civil 3D object-layer setting type and shows one message box for each configured
    ''' layer name that the drawing's layer table lacks.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim dbcurrent As Database = Core.Application.DocumentManager.MdiActiveDocument.Database 'get current db
        Dim civdoc = Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(dbcurrent)
        Dim LayTypes As Array
        Using dbtran As Transaction = dbcurrent.TransactionManager.StartTransaction
            LayTypes = System.Enum.GetValues(GetType(Autodesk.Civil.Settings.SettingsObjectLayerType))
            For Each LayerType As Autodesk.Civil.Settings.SettingsObjectLayerType In LayTypes
                Dim t As String = civdoc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(LayerType).ObjectType.ToString
                Dim setLayer As String = civdoc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(LayerType).LayerName

                If PrirorexModule.DoesLayerExist(dbcurrent, setLayer, Nothing, False) = False Then
                    MsgBox("layer: [" & setLayer & "] does not exist")
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Async void handler: the form stays responsive while the tables load, and the rest of the
    ''' method resumes after the await.
    ''' </summary>
    Private Async Sub ButtonCreateReport_Click(sender As Object, e As EventArgs) Handles ButtonCreateReport.Click
        Dim useGG184 As Boolean = RadioButtonGG184.Checked

        Dim Adoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim dbcurrent As Database = Adoc.Database
            ' The loaded tables go into the shared UniclassTables property, which is also passed
            ' to the report writer below.
            Dim LayerTableCon = Await PrirorexUniclassConnect.Createtables(dbcurrent, CheckBoxNBSTables.Checked, False, useGG184)
            PrirorexUniclassConnect.UniclassTables = LayerTableCon
            ' With no tables there is nothing to check against, so the handler stops before any
            ' layer is read or any report is written.
            If PrirorexUniclassConnect.UniclassTables.Count = 0 Then
                MsgBox("Failed to load find suitable Uniclass Tables. Check your internet connection", vbInformation, "UKIE Layer Tool")
                Exit Sub
            End If


            Dim CompliantLayers As New List(Of LayerCompliance)
            Dim NonCompliantLayers As New List(Of LayerCompliance)
            Dim AllLayers As New List(Of LayerCompliance)

            ' The transaction is only read from and is disposed without a commit.
            Using dbTrans As Transaction = dbcurrent.TransactionManager.StartTransaction
                Using LayerTable = DirectCast(dbTrans.GetObject(dbcurrent.LayerTableId, OpenMode.ForRead), LayerTable)
                    For Each LayerTableID As ObjectId In LayerTable
                        Using LayerTableRecord As LayerTableRecord = DirectCast(dbTrans.GetObject(LayerTableID, OpenMode.ForRead), LayerTableRecord)
                            Dim LayerTableRecordName As String = LayerTableRecord.Name


                            'GG184 warning first
                            Dim Notation As String = PrirorexUniclassConnect.GetUniclassNotification(LayerTableRecordName, False)
                            ' IsStandard returns a pass flag and a reason. A "ReservedByAutoCAD"
                            ' reason is filed under the "Ok" key instead of "Format", so it is
                            ' kept apart from real format failures.
                            Dim NameResult As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.IsStandard(useGG184, LayerTableRecordName, CheckBoxRespectCase.Checked, CheckBoxFormatOnly.Checked, True)
                            Dim layerFails As New List(Of KeyValuePair(Of String, String))

                            ' Every layer gets exactly one name-format entry first; any table
                            ' errors are appended after it.
                            If NameResult.Key Then
                                layerFails.Add(New KeyValuePair(Of String, String)("Format", "Complies"))
                            Else
                                If NameResult.Value = "ReservedByAutoCAD" Then
                                    layerFails.Add(New KeyValuePair(Of String, String)("Ok", "[" & NameResult.Value & "]"))
                                Else
                                    layerFails.Add(New KeyValuePair(Of String, String)("Format", "[" & NameResult.Value & "]"))
                                End If

                            End If

                            ' Table checks run only when a notation was found and Format Only
                            ' is off.
                            If Notation IsNot Nothing And CheckBoxFormatOnly.Checked = False Then
                                Dim ErrorResult As List(Of KeyValuePair(Of String, String)) = PrirorexUniclassConnect.CheckNotificationByTable(Notation, useGG184, True)
                                layerFails.AddRange(ErrorResult)
                            End If

                            ' Compliance is decided over the combined entries. Each layer is added
                            ' to AllLayers and to exactly one of the two split lists.
                            Dim isCompliant As Boolean = PrirorexUniclassConnect.IsCompliant(layerFails)
                            Dim layerComplied As New LayerCompliance(LayerTableRecordName, isCompliant, layerFails)
                            AllLayers.Add(layerComplied)

                            If isCompliant = True Then
                                CompliantLayers.Add(layerComplied)
                            Else
                                NonCompliantLayers.Add(layerComplied)
                            End If
                        End Using
                    Next
                End Using
            End Using


            ' The report is always written as HTML to a temporary file first; the user's chosen
            ' format is produced from it afterwards.
            Dim rptPath As String = ReportConverter.GetRandomTempHtmlPath

            ' Levels 1 and 2 receive only the non-compliant layers; level 3 receives every layer.
            If RadioButtonBasicReport.Checked Then
                'basic report
                PrirorexReports.WriteLayerReport(1, Adoc, useGG184, rptPath, NonCompliantLayers, PrirorexUniclassConnect.UniclassTables, CheckBoxFormatOnly.Checked)
            End If

            If RadioButtonDetailedReport.Checked Then
                'detailed report
                PrirorexReports.WriteLayerReport(2, Adoc, useGG184, rptPath, NonCompliantLayers, PrirorexUniclassConnect.UniclassTables, CheckBoxFormatOnly.Checked)
            End If

            If RadioButtonFullListingsReport.Checked Then
                'full listings report
                PrirorexReports.WriteLayerReport(3, Adoc, useGG184, rptPath, AllLayers, PrirorexUniclassConnect.UniclassTables, CheckBoxFormatOnly.Checked)
            End If

            ' HTML is the fallback. The radio buttons share a group, so at most one of the
            ' following overrides applies.
            Dim MyFileType As ReportConverter.FileType = ReportConverter.FileType.Html
            If RadioButtonExcel.Checked Then MyFileType = ReportConverter.FileType.Excel
            If RadioButtonWord.Checked Then MyFileType = ReportConverter.FileType.Doc
            If RadioButtonPDF.Checked Then MyFileType = ReportConverter.FileType.Pdf
            If RadioButtonTEXT.Checked Then MyFileType = ReportConverter.FileType.Text
            ' The converted file is opened at the text box path only when the conversion reports
            ' success.
            If ReportConverter.GenerateReportFileFromHTML(rptPath, TextBoxReportName.Text, MyFileType) Then
                'open the converted file
                ReportUtilities.OpenFileByDefaultBrowser(TextBoxReportName.Text)
            End If
    End Sub

    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Await PrirorexUniclassConnect.CreateAllTables(False, False)
    End Sub

    Private Async Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Tables are fetched again on each click, and only while Format Only is off; with it on,
        ' the check runs against whatever UniclassTables already holds.
        If Not CheckBoxFormatOnly.Checked Then PrirorexUniclassConnect.UniclassTables = Await PrirorexUniclassConnect.CreateEveryTable(CheckBoxNBSTables.Checked)
        Dim res As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.LayerIsGG184(TextBoxCheckGG184.Text, CheckBoxRespectCase.Checked, CheckBoxFormatOnly.Checked)
        ' Shows the pass flag and the reason, joined by " , ".
        MsgBox(res.Key & " , " & res.Value)
    End Sub

    Private Async Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' This mirrors the GG184 test button, but checks the Uniclass text box against the
        ' Uniclass rules.
        If Not CheckBoxFormatOnly.Checked Then PrirorexUniclassConnect.UniclassTables = Await PrirorexUniclassConnect.CreateEveryTable(CheckBoxNBSTables.Checked)
        Dim res As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.LayerIsUniclass(TextBoxUniclass.Text, CheckBoxRespectCase.Checked, CheckBoxFormatOnly.Checked)
        MsgBox(res.Key & " , " & res.Value)
    End Sub
End Class
