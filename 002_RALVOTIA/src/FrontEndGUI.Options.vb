' Handles the form's report-output and template options, and two Civil 3D object-layer actions.
' Ticking or unticking the report checkbox turns the report name, browse button and format radio
' buttons on or off, and each format button rewrites the report file's extension through
' ChangeFileExtension. Changing the template text reads the template drawing into a separate
' database and picks Uniclass, GG184 or ignore from two counts taken from it. Button10 lists every
' object-layer default of the active drawing, and Button11 sets one of them. StyleInfo holds a
' style's parent, name, type and parameter values and can format them as text.
Option Compare Text

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Settings
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.IO
Imports Autodesk.AutoCAD.EditorInput
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class FrontEndGUI
    Inherits System.Windows.Forms.Form

    Private Sub CheckBoxGenerateReport_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxGenerateReport.CheckedChanged


        ' Unticking the report while the drawing update is also unticked turns the update back on,
        ' so this handler cannot leave both options off.
        If CheckBoxGenerateReport.Checked = False And CheckBoxUpdateDrawing.Checked = False Then
            CheckBoxUpdateDrawing.Checked = True
        End If
        ' Every report-specific control follows the checkbox, so they can't be edited while no
        ' report is wanted.
        TextBoxReportName.Enabled = CheckBoxGenerateReport.Checked
        ButtonBrowseToSetReportFile.Enabled = CheckBoxGenerateReport.Checked
        RadioButtonExcel.Enabled = CheckBoxGenerateReport.Checked
        RadioButtonHTML.Enabled = CheckBoxGenerateReport.Checked
        RadioButtonPDF.Enabled = CheckBoxGenerateReport.Checked
        RadioButtonTEXT.Enabled = CheckBoxGenerateReport.Checked
        RadioButtonWord.Enabled = CheckBoxGenerateReport.Checked

    End Sub

    Private Sub RadioButtonHTML_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonHTML.CheckedChanged
        ' CheckedChanged fires both for the button losing the check and for the one gaining it, so
        ' only the newly checked button rewrites the extension.
        If RadioButtonHTML.Checked = True Then
            ChangeFileExtension("html")
        End If
    End Sub

    Private Sub RadioButtonExcel_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonExcel.CheckedChanged
        If RadioButtonExcel.Checked = True Then

            ChangeFileExtension("xls")
        End If
    End Sub

    Private Sub RadioButtonWord_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonWord.CheckedChanged
        If RadioButtonWord.Checked = True Then
            ChangeFileExtension("doc")
        End If
    End Sub

    Private Sub RadioButtonPDF_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonPDF.CheckedChanged
        If RadioButtonPDF.Checked = True Then
            ChangeFileExtension("pdf")

        End If
    End Sub

    Private Sub RadioButtonTEXT_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonTEXT.CheckedChanged
        If RadioButtonTEXT.Checked = True Then

            ChangeFileExtension("txt")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the name from its directory and base name plus the new extension: "C:\out\rep.txt"
    ''' with "pdf" gives "C:\out\rep.pdf", and a bare "rep" gives "rep.pdf". Empty text is left as
    ''' it is, and the Tag is given the base name without extension.
    ''' </summary>
    Private Sub ChangeFileExtension(Ext As String)
        If TextBoxReportName.Text <> "" Then
            Dim Path As String = System.IO.Path.GetDirectoryName(TextBoxReportName.Text)
            Dim FileName As String = System.IO.Path.GetFileNameWithoutExtension(TextBoxReportName.Text)
            TextBoxReportName.Text = If(Path = "", "", Path + "\") + FileName + "." + Ext
            TextBoxReportName.Tag = FileName

        End If
    End Sub

    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        ' Writes each SettingsObjectLayerType value and its default layer name to the command
        ' line. The loop only reads settings, and nothing is committed.
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument

        Using trcd As Transaction = db.TransactionManager.StartTransaction()
            Dim stvals As System.Array = System.Enum.GetValues(GetType(Autodesk.Civil.Settings.SettingsObjectLayerType))
            Dim layername As String = ""
            For Each Item As SettingsObjectLayerType In stvals
                layername = civilDoc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(Item).LayerName.ToString
                ed.WriteMessage(vbLf & "Info: '" & Item.ToString() & "' object default = '" & layername & "'")

            Next

        End Using
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim destDb As Database = acDoc.Database
        Dim ed As Editor = acDoc.Editor

        Dim destDoc As CivilDocument = CivilDocument.GetCivilDocument(destDb)

        Using acTrans As Transaction = destDb.TransactionManager.StartTransaction()

            ' Renames the layer for the object layer type whose numeric value is 54, and the
            ' commit below makes the change stay in the drawing.
            destDoc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(CType(54, SettingsObjectLayerType)).LayerName = "C-Ac_15_75_45-M_GeologicalBoulders"

            acTrans.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Compares the two counts that QuickStandardCheck returns for the False and True arguments,
    ''' and sets the group caption, the radio buttons and the GG184 checkbox from them.
    ''' </summary>
    Private Sub SetStandardBasedOnRemoteTemplate(TemplateName As String)

        Dim UniclassCount As Integer = 0
        Dim gg184Count As Integer = 0


        ' The template is read into a side database with FileShare.Read and no password, and it is
        ' disposed before the form controls change.
        Using IncomingDatabase As New Database(False, False)
            IncomingDatabase.ReadDwgFile(TemplateName, System.IO.FileShare.Read, True, "")

            UniclassCount = PrirorexModule.QuickStandardCheck(IncomingDatabase, False)
            gg184Count = PrirorexModule.QuickStandardCheck(IncomingDatabase, True)

        End Using

        ' Ties go to Uniclass: 10 and 10 selects Uniclass, while 4 against 7 selects GG184.
        If UniclassCount >= gg184Count Then
            GroupBoxTemplate.Text = "Source Template (currently NBS Uniclass based)"
            RadioButtonUniclass.Checked = True
            CheckBoxGG184.Enabled = False
            CheckBoxGG184.Checked = False
        Else
            GroupBoxTemplate.Text = "Source Template (currently DMRB GG184 based)"
            RadioButtonGG184.Checked = True
            CheckBoxGG184.Enabled = True
            CheckBoxGG184.Checked = True

        End If

        ' Runs after the choice above and overrides it when neither count reaches 5. For example,
        ' 4 and 2 first picks Uniclass, then ends as ignore with GG184 disabled.
        If gg184Count < 5 And UniclassCount < 5 Then
            GroupBoxTemplate.Text = "Source Template"
            RadioButtonIgnore.Checked = True
            CheckBoxGG184.Enabled = False
            CheckBoxGG184.Checked = False

        End If

    End Sub

    Private Sub TextBoxTemplate_TextChanged(sender As Object, e As EventArgs) Handles TextBoxTemplate.TextChanged

        ' The existence check uses the Tag, not the visible text, so the template is only read
        ' when the Tag holds the path of an existing file.
        If File.Exists(TextBoxTemplate.Tag) Then


            SetStandardBasedOnRemoteTemplate(TextBoxTemplate.Tag)

        End If
    End Sub

    Public Class StyleInfo

        Public Parent As String
        Public name As String
        Public type As String
        Public paramValues As New Dictionary(Of String, String)

        ''' <summary>
        ''' Writes one header line, then one indented "key-value" line for each parameter, in the
        ''' dictionary's enumeration order.
        ''' </summary>
        Public Function toString() As String
            Dim outstring As String = "Patent: " + Parent + " Style: " + name + " Type: " + type + vbNewLine

            For Each kv In paramValues
                outstring += "   Param: " + kv.Key + "-" + kv.Value + vbNewLine
            Next

            Return outstring
        End Function
    End Class

    Private Async Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click

    End Sub

End Class
