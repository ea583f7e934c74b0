' Handles the form's events: the check box choices are copied into shared variables, a template
' drawing is picked, and the layer update is run against the active drawing. The template's full
' path lives in TextBoxTemplate.Tag, while the Text shows only the file name. The button handlers
' for the update, the filter merge and the counting all read the file from that Tag. The main
' button counts old- and new-standard layers on both sides, may ask for confirmation, then calls
' SetPublicVariables before ProcessOps, which may lead to CreateReports. Other buttons only print
' checks to the command line or message boxes, and Option Compare Text makes every = string
' comparison here case-insensitive.
Option Compare Text
#Disable Warning BC42016, BC42017, BC42018, BC42019, BC42032, BC42036, BC42314, BC42355, BC42356 ' Ignore run-time errors during compiling
#Disable Warning BC42351 'This seems to cause a problem. Not sure what

Imports System.Reflection
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.UI

Partial Public Class FrontEndGUI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each check box into the shared settings read by the update routines, so it must run
    ''' before ProcessOps. pLoadLineTypes comes from the purge box, which
    ''' CheckBoxLayerLineType_CheckedChanged keeps tied to the linetype box.
    ''' </summary>
    Public sub SetPublicVariables()
        pLineType = Me.CheckBoxLayerLineType.Checked
        pColour = Me.CheckBoxLayerColour.Checked
        pLineWeight = Me.CheckBoxLineWeight.Checked
        pTranparency = Me.CheckBoxLayerTransparancy.Checked
        pPlot = Me.CheckBoxLayerPlot.Checked
        playOn = Me.CheckBoxLayerON.Checked
        pFreeze = Me.CheckBoxLayerFrozen.Checked
        pLayLock = Me.CheckBoxLayerLock.Checked
        pVPFreeze = Me.CheckBoxLayerNewVPFreeze.Checked
        pLoadLineTypes = Me.CheckBoxPurgeNonUniclass.Checked
        ' New lists on each call keep errors and totals from an earlier run on this form out of
        ' the next run.
        ListOfErrors = New List(Of String)    'Force a new list of errors
        TotalsLog = New List(Of String)   'Create a new list of Totals
    End sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        MsgBox("look at the code! nothing will happen unless code is uncommented!")
        ' HandleFile runs only when the user answers Yes, and it runs on the UI thread. The "END"
        ' box therefore appears only after HandleFile returns.
        If MsgBox("This will update the layer mapping file, make sure you fully understand what is about to happen. I would check the code first! Do you wish to run me?", vbYesNo, "UPDATE")  = vbYes Then
            MsgBox("PRESS OK TO START. BE PATIENT, WAIT FOR MESSAGE TO DECLARE END")
            PrirorexModule.HandleFile("C:\dummycode\LAYERUPDATER4\LAYERUPDATER4\Resources\UKIE_Layer_Handles-NEW.csv", "C:\Users\User\myFiles\_Autodesk Civil 3D 2027 UKIE.dwt", 2027, 13)
            MsgBox("END")
        End If
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

    End Sub
    Private Function GCN(ByVal dllname As String) As List(Of String)

    End Function

    ''' <summary>
    ''' Merges the template's layer filters into the active drawing. The template is read into a
    ''' side database with no document. UpdateFilterTree then walks the current tree from its root
    ''' at depth 0 against the template's top-level nested filters. The delete pass runs only when
    ''' its box is ticked, and the whole tree is then assigned back.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim dbFILTERS As Autodesk.AutoCAD.LayerManager.LayerFilterTree = db.LayerFilters

        ' The side database is disposed at End Using, so both passes that use db2Filters must run
        ' inside this block.
        Using db2 As New Autodesk.AutoCAD.DatabaseServices.Database(False, False)
            db2.ReadDwgFile(TextBoxTemplate.Tag, IO.FileShare.Read, True, "")
            'Clone of filter collection
            Dim db2FILTERS2 As Autodesk.AutoCAD.LayerManager.LayerFilterTree = db2.LayerFilters
            Dim db2Filters As Autodesk.AutoCAD.LayerManager.LayerFilterCollection = db2FILTERS2.Root.NestedFilters
            'Go through all layers in the original, match them to replacement, update it.
            UpdateFilterTree(dbFILTERS, dbFILTERS.Root, db2Filters, 0)

            If CheckBoxDeleteUnmatchedFilters.Checked Then
                DeleteFilterTree(dbFILTERS, dbFILTERS.Root, db2Filters, 0)
            End If

        End Using
        'Finally, commit the layer updates to the original. Did face a problem here where Commit wasnt available if the Active Document (db) was passed in. Using it directly doesnt seem to have a problem though'
        db.LayerFilters = dbFILTERS     'Write settings back to the original data. 
        MsgBox("DONE")
    End Sub


    ''' <summary>
    ''' The dialog starts in the current template's folder. Tag keeps the full path for ReadDwgFile,
    ''' and Text shows only the file name.
    ''' </summary>
    Private Sub ButtonBrowse2Source_Click(sender As Object, e As EventArgs) Handles ButtonBrowse2Source.Click
        OpenFileDialogBrowseForSource.InitialDirectory = IO.Path.GetDirectoryName(TextBoxTemplate.Tag)
        OpenFileDialogBrowseForSource.Filter = "AutoCAD Drawing Template (*.dwt)|*.dwt|AutoCAD Drawing (*.dwg)|*.dwg|All files (*.*)|*.*"
        If OpenFileDialogBrowseForSource.ShowDialog() = DialogResult.OK Then
            TextBoxTemplate.Tag = IO.Path.GetFullPath(OpenFileDialogBrowseForSource.FileName)     'Source of layers to import
            TextBoxTemplate.Text = IO.Path.GetFileName(OpenFileDialogBrowseForSource.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Starts on the QNEW template. The report defaults to LayerReport.html in the user's Documents
    ''' folder.
    ''' </summary>
    Private Sub FrontEndGUI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Default settings to QNEW template
        Dim qnewTemplate As String = GetQNEWTemplate()
        Me.TextBoxTemplate.Tag = qnewTemplate
        Me.TextBoxTemplate.Text = IO.Path.GetFileName(qnewTemplate)
        'Set a reasonable default report location, didnt seem to want to play nicely in design mode.
        Me.TextBoxReportName.Text = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\LayerReport.html"
    End Sub

    ''' <summary>
    ''' Choosing Custom keeps the current path until the user browses. Only the text box and the
    ''' browse button follow this radio button.
    ''' </summary>
    Private Sub RadioButtonCustom_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonCustom.CheckedChanged
        Me.TextBoxTemplate.Enabled = Me.RadioButtonCustom.Checked
        Me.ButtonBrowse2Source.Enabled = Me.RadioButtonCustom.Checked
    End Sub

    ''' <summary>
    ''' Going back to QNEW overwrites any browsed path with the QNEW template again.
    ''' </summary>
    Private Sub RadioButtonQNEW_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonQNEW.CheckedChanged
        If Me.RadioButtonQNEW.Checked Then
            Dim res As String = GetQNEWTemplate()
            Me.TextBoxTemplate.Tag = res
            Me.TextBoxTemplate.Text = IO.Path.GetFileName(res)
        End If
    End Sub

    ''' <summary>
    ''' Ticking linetypes also ticks purge, and unticking linetypes clears and disables purge. So
    ''' pLoadLineTypes can be True only when linetypes are also being updated.
    ''' </summary>
    Private Sub CheckBoxLayerLineType_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxLayerLineType.CheckedChanged
        CheckBoxPurgeNonUniclass.Checked = CheckBoxLayerLineType.Checked
        CheckBoxPurgeNonUniclass.Enabled = CheckBoxLayerLineType.Checked

    End Sub

    ''' <summary>
    ''' Unticking filters forces the delete option to False, so Button3 cannot delete filters unless
    ''' the filter option is on.
    ''' </summary>
    Private Sub CheckBoxLayerFilters_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxLayerFilters.CheckedChanged
        If CheckBoxLayerFilters.Checked Then
            CheckBoxDeleteUnmatchedFilters.Enabled = True
        Else
            CheckBoxDeleteUnmatchedFilters.Checked = False
            CheckBoxDeleteUnmatchedFilters.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Prints the .NET type and layer of each object returned by SelectAll to the command line.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

        ' Get the current document and database
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = acDoc.Database

        ' Get the current drawing editor
        Dim acDocEd As Autodesk.AutoCAD.EditorInput.Editor = acDoc.Editor

        ' Selects all objects on the screen
        Dim acSSPrompt As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = acDocEd.SelectAll
        Dim acObject As Autodesk.AutoCAD.DatabaseServices.DBObject



        ' Start a transaction
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acCurDb.TransactionManager.StartTransaction()
        Try

            ' Check the prompt status
            If (acSSPrompt.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK) Then

                ' When the selection is not OK, no Commit happens, and the Finally disposes the
                ' transaction unused.
                Dim acSSet As Autodesk.AutoCAD.EditorInput.SelectionSet = acSSPrompt.Value


                ' Will loop through and ONLY return ENTITIES, that is what is important'
                For Each accObjectId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acSSet.GetObjectIds
                    acObject = acTrans.GetObject(accObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    ' Every id in the selection set is cast to Entity. If the cast failed, the
                    ' Catch would print the exception and abort.
                    Dim acLayerName As String = CType(acObject, Autodesk.AutoCAD.DatabaseServices.Entity).Layer
                    acDocEd.WriteMessage(acObject.GetType().ToString() + " - " + "Layer '" + acLayerName + "'" + vbCrLf)
                Next

                acTrans.Commit()
            End If

        Catch ex As Exception
            acDocEd.WriteMessage(ex.ToString)
            ' Abort here and Dispose in Finally means a failed listing leaves nothing open.
            acTrans.Abort()
        Finally

            ' Dispose of the transaction object
            If acTrans IsNot Nothing Then
                acTrans.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Shows the Boolean and message from CheckNotification as "True , text" or "False , text".
    ''' </summary>
    Private Async Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim res As KeyValuePair(Of Boolean, String) = Await CheckNotification(TextBoxNotation.Text)
        MsgBox(res.Key & " , " & res.Value)
    End Sub

    ''' <summary>
    ''' Writes each name in the mapping table's last column that fails the Uniclass rules, with its
    ''' reason, to the command line.
    ''' </summary>
    Private Async Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        ' The Uniclass tables must be loaded before LayerIsUniclass below can check names against
        ' them.
        PrirorexUniclassConnect.UniclassTables = Await PrirorexUniclassConnect.CreateEveryTable(False, True)
        Dim FindReplace As String(,) = CreateArrayFromLayerMappingTable(My.Resources.UKIE_Layer_Handles)
        Dim Ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' Row 0 and the last row are skipped. For example, if the first dimension's upper bound is
        ' 10, rows 1 to 9 are read. The name comes from the column one below the second
        ' dimension's upper bound.
        For row As Integer = 1 To UBound(FindReplace) - 1
            Dim LayerName As String = FindReplace(row, UBound(FindReplace, 2) - 1)
            If String.IsNullOrEmpty(LayerName) Then Continue For
            ' A legacy marker names its layer after the marker's 11 characters, as the update reads it.
            If Strings.Left(LayerName, 11) = "####LEGACY:" Then LayerName = Mid(LayerName, 12)
            Dim check As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.LayerIsUniclass(LayerName)
            ' Only failing names are printed, each on a new line with the reason from the check.
            If Not check.Key Then Ed.WriteMessage(vbLf & "Info: '" & LayerName & "' is not Uniclass compliant: " & check.Value)
        Next
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Shows the Boolean and text returned by Convert2GG184 for the typed name.
        Dim res As KeyValuePair(Of Boolean, String) = Convert2GG184(TextBoxUpdate.Text, True, False)
        MsgBox(res.Key & " , " & res.Value)
    End Sub

    Private Sub ButtonLightsCameraAction_Click(sender As Object, e As EventArgs) Handles ButtonLightsCameraAction.Click
        'CheckStandards, the actual update functions will take this and act accordingly.
        'This simply checks whether one is newer than the other - and sets a message advising the user 
        'this conversion is about to happen.
        Dim NewCountTarget As Integer = 0
        Dim OldCountTarget As Integer = 0
        Dim NewCountLocal As Integer = 0
        Dim OldCountLocal As Integer = 0
        Dim ThreshWarn As String                'String of warning if needed.

        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            ' The False call fills the New counts and the True call fills the Old counts, for the
            ' drawing here and for the template below.
            NewCountLocal = QuickStandardCheck(db, False)
            OldCountLocal = QuickStandardCheck(db, True)
        ' The template is opened read-only just for counting and is closed before any update
        ' starts.
        Using db2 As New Autodesk.AutoCAD.DatabaseServices.Database(False, False)
            db2.ReadDwgFile(Me.TextBoxTemplate.Tag, IO.FileShare.Read, True, "")
            NewCountTarget = QuickStandardCheck(db2, False)
            OldCountTarget = QuickStandardCheck(db2, True)
        End Using


        ThreshWarn = Nothing

        ' The warning appears only when both sides have more than 10 layers of opposite standards.
        ' For example, 25 old local layers and 40 new template layers give the first message, but
        ' 8 old local layers give none. If both tests hold, the first message wins.
        If (OldCountLocal > 10) And (NewCountTarget > 10) Then 'Warn that this is about to happen
            ThreshWarn = "The current drawing contains layers in 'GG184' format (" & OldCountLocal & "), and the selected template contains layers matching 'Uniclass 2015'. Whilst layers will be transposed where possible, it is likely that you may end up with a mix of the two standards. It is recommended that you make a backup of this drawing before proceeding!" & vbCr & vbCr & "Do you wish to Continue?"
        ElseIf (NewCountLocal > 10) And (OldCountTarget > 10) Then   'Warn this is about to happen.
            ThreshWarn = "The current drawing contains layers In 'Uniclass 2015' format (" & NewCountLocal _
& "), and the selected template contains layers formatted to 'GG184'. This means that those " & NewCountLocal & " local layers will be updated to 'GG184'. Whilst this a supported transition, please ensure that this is what you were expecting!" & vbCr & vbCr & "Do you wish to continue?"
        End If

        ' With no warning the update goes ahead. Answering No exits before the form is hidden or
        ' any setting is copied.
        If ThreshWarn Is Nothing Then 'Carry on
        Else
            If MsgBox(ThreshWarn, vbYesNo, "UKIE Country Kit") = vbNo Then Exit Sub

        End If

        ' The form hides before the work starts. SetPublicVariables then has to run before
        ' ProcessOps reads the shared settings.
        Me.Hide()

        SetPublicVariables()

        ' The first argument says whether the drawing is changed. The last argument is the wording
        ' used in messages: " were " for a real update and " will be " for a preview.
        If Me.CheckBoxUpdateDrawing.Checked Then ProcessOps(True, Me.CheckBoxGenerateReport.Checked, " were ") Else ProcessOps(False, Me.CheckBoxGenerateReport.Checked, " will be ")
        ' The completion box is shown only without a report, because the report path opens the
        ' report instead.
        If Me.CheckBoxGenerateReport.Checked = False Then MsgBox("Layer Update Complete", MsgBoxStyle.Information, "UKIE Country Kit")

    End Sub

    ''' <summary>
    ''' Reads the collection property pf from MyStylesRoot by reflection and opens each style
    ''' read-only in one transaction that is never committed. Each style's public declared
    ''' properties go into a StyleInfo as strings. The StyleInfo is tagged with pf.Name and added to
    ''' SL.
    ''' </summary>
    Private Sub ListCollection(ByRef Acaddoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef objectType As Type, ByRef pf As PropertyInfo, ByRef MyStylesRoot As Object, ByRef SL As ArrayList)
        Dim param() As Object = Nothing
        Dim styles As Object = objectType.InvokeMember(pf.Name, BindingFlags.GetProperty, Nothing, MyStylesRoot, param)

        If Not styles Is Nothing Then
            Dim styleBase As Autodesk.Civil.DatabaseServices.Styles.StyleCollectionBase = CType(styles, Autodesk.Civil.DatabaseServices.Styles.StyleCollectionBase)
            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = Acaddoc.Database.TransactionManager.StartTransaction()
                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In styleBase
                    Dim style As Autodesk.Civil.DatabaseServices.Styles.StyleBase = CType(tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Styles.StyleBase) 'This seems to be the offending command
                    Dim ns As New StyleInfo
                    ns.name = style.Name
                    ns.type = style.GetType.ToString
                    Dim c As Type = style.GetType()
                    Dim pi As PropertyInfo() = c.GetProperties(BindingFlags.Public Or
                         BindingFlags.Instance Or BindingFlags.DeclaredOnly)

                    For Each prop As PropertyInfo In pi
                        Dim value As Object = Nothing

                        ' String.Contains is case-sensitive even under Option Compare Text, so
                        ' only "Application" and "Document" with those capitals are skipped.
                        If prop.Name.Contains("Application") Or
                                                    prop.Name.Contains("Document") Then
                            Continue For
                        End If
                        Try


                            value = c.InvokeMember(
                            prop.Name, BindingFlags.GetProperty, Nothing,
                            style, param)
                            ' A property returning an ObjectId is replaced by the referenced
                            ' style's name. If the id is not a style, the cast throws and the
                            ' value becomes "NULL".
                            If value.GetType.Name = "ObjectId" Then     'Lots of Object References would be found here.
                                Dim obRef As Autodesk.AutoCAD.DatabaseServices.ObjectId = CType(value, Autodesk.AutoCAD.DatabaseServices.ObjectId)
                                Dim RefStyle As Autodesk.Civil.DatabaseServices.Styles.StyleBase = CType(tr.GetObject(obRef, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Styles.StyleBase)
                                value = RefStyle.Name
                            End If
                        Catch tie As System.Reflection.TargetInvocationException
                            ' A getter that throws, or a Nothing value that fails at
                            ' value.GetType, is recorded as "NULL".
                            value = "NULL"
                        Catch ex As Exception
                            value = "NULL"
                        End Try
                        ' When property names repeat, the first value is kept.
                        If Not ns.paramValues.ContainsKey(prop.Name) Then
                            ns.paramValues.Add(prop.Name, value.ToString)
                        End If
                    Next
                    ns.Parent = pf.Name
                    SL.Add(ns)
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Walks a styles root recursively. Collection-typed properties are listed, and properties
    ''' whose type name contains "Root" are walked into.
    ''' </summary>
    Public Sub ListRoot(acaddoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal root As Object, ByRef SL As ArrayList)
        Dim objectType As Type = root.GetType

        ' Each root visited prints its type name, so the recursion can be followed on the command
        ' line.
        acaddoc.Editor.WriteMessage("Object Type is : " + objectType.Name + vbCrLf)
        Dim pi As PropertyInfo() = objectType.GetProperties(BindingFlags.Public Or
                        BindingFlags.Instance Or BindingFlags.DeclaredOnly)

        For Each pf As PropertyInfo In pi
            ' Type names are tested as strings, and "Collection" is tested first. A type whose
            ' name holds both "Collection" and "Root" is listed, not walked into.
            If (pf.PropertyType.ToString.Contains("Collection")) Then
                acaddoc.Editor.WriteMessage("Found collection: " + pf.Name + vbCrLf)
                ListCollection(acaddoc, objectType, pf, root, SL)
            ElseIf (pf.PropertyType.ToString.Contains("Root")) Then
                Dim params() As Object = Nothing
                Dim subobject As Object = objectType.InvokeMember(pf.Name, BindingFlags.GetProperty, Nothing, root, params)
                acaddoc.Editor.WriteMessage("do i ever get here ??? " + pf.Name + vbCrLf)
                ' A sub-root that returns Nothing ends the loop, so the rest of this root's
                ' properties are not visited.
                If subobject Is Nothing Then
                    Exit For
                End If
                ListRoot(acaddoc, (subobject), SL)
            ElseIf pf.PropertyType.ToString.Contains("Default") Then


            End If
        Next
    End Sub

    ''' <summary>
    ''' The name indexer throws ArgumentException when no point label style has that name. That case
    ''' leaves the result False, and any other exception propagates.
    ''' </summary>
    Public Function PointLabelStyleExists(ByVal civDoc As CivilDocument,
                                      ByVal name As String) As Boolean
        PointLabelStyleExists = False
        Dim labelStyles As LabelStyleCollection = civDoc.Styles.LabelStyles.PointLabelStyles.LabelStyles

        Try
            Dim labelStyleId As Autodesk.AutoCAD.DatabaseServices.ObjectId = labelStyles(name)
            PointLabelStyleExists = True
        Catch ex As System.ArgumentException
        End Try

    End Function

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs)
        MsgBox("This is Version 2.0.0a", MsgBoxStyle.Information, "Help")
    End Sub

    ''' <summary>
    ''' Prints each layer in the active drawing with the Boolean from LayerIsGG184. The layer table
    ''' is only read, and the transaction is never committed.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        ' Get the current database
        Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = acDoc.Database

        ' Start a transaction
        Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Open the Layer table for read
            Dim acLyrTbl As Autodesk.AutoCAD.DatabaseServices.LayerTable
            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId,
                                         Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            For Each objID As Autodesk.AutoCAD.DatabaseServices.ObjectId In acLyrTbl

                Dim acLyrTblRec As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
                acLyrTblRec = acTrans.GetObject(objID,
                                                Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                acDoc.Editor.WriteMessage(vbLf &
                    acLyrTblRec.Name & " = " & LayerIsGG184(acLyrTblRec.Name, True, False, True).Key)

            Next

        End Using
    End Sub

    ''' <summary>
    ''' The HTML goes to a temporary path first and is then converted to the chosen report file. Any
    ''' failure is shown in a message box, and the report is opened only on success.
    ''' </summary>
    Public Sub CreateReports(ReportList As List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))), Unmolested As List(Of String), UniclassBefore As Boolean, UniclassAfter As Boolean)
        Try
            ' HTML is written to a fresh temporary path, so an existing report file is touched
            ' only by the conversion step.
            Dim tempHtmlPath As String = ReportConverter.GetRandomTempHtmlPath()
            WriteHtmlReport(tempHtmlPath, ReportList, Unmolested, UniclassBefore, UniclassAfter)
            ' Converts the file as the Excel type to whatever path is in TextBoxReportName, which
            ' defaults to a .html name.
            ReportConverter.GenerateReportFileFromHTML(tempHtmlPath, Me.TextBoxReportName.Text, ReportConverter.FileType.Excel)
        Catch ex As Exception
            MsgBox("Unable to create the report: " & ex.Message, MsgBoxStyle.Exclamation, "UKIE Country Kit")
            Return
        End Try
        ' Reached only when both writing and conversion succeeded, because the Catch returns
        ' first.
        OpenFileByDefaultBrowser(Me.TextBoxReportName.Text)


    End Sub

    ''' <summary>
    ''' Report-only mode: nothing in the drawing changes, and the form hides after ProcessOps
    ''' instead of before it.
    ''' </summary>
    Private Sub ButtonReportsOnly_Click(sender As Object, e As EventArgs)
        SetPublicVariables()

        ProcessOps(False, True, " will be ")

        Me.Hide()
    End Sub

    Private Sub CheckBoxHTMLReport_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub ButtonBrowseToSetReportFile_Click(sender As Object, e As EventArgs) Handles ButtonBrowseToSetReportFile.Click

        ' The dialog starts in the folder of the current report path. The chosen name is stored in
        ' full in both Tag and Text.
        SaveFileDialogReport.InitialDirectory = IO.Path.GetDirectoryName(TextBoxReportName.Text)
        If SaveFileDialogReport.ShowDialog = DialogResult.OK Then
            TextBoxReportName.Tag = (SaveFileDialogReport.FileName)
            TextBoxReportName.Text = SaveFileDialogReport.FileName
        End If

    End Sub

    Private Sub CheckBoxUpdateDrawing_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxUpdateDrawing.CheckedChanged
        ' Keeps at least one output on: unticking the update while the report is off ticks the
        ' report again. Only changes to the update box are watched here.
        If CheckBoxGenerateReport.Checked = False And CheckBoxUpdateDrawing.Checked = False Then
            CheckBoxGenerateReport.Checked = True
        End If

    End Sub
End Class
