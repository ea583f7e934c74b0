' Runs a layer-standardisation pass over the active drawing, driven by the options ticked on the
' form. It counts the existing layers, loads a template drawing and a layer mapping table, then
' runs a fixed sequence of rename, add, legacy, entity, GG184, filter and purge steps. Most steps
' add their old-to-new name pairs to AllRenamedLayers, and later steps receive that list, so the
' order of the steps decides which step handles a layer. With DoUpdates False the steps still work
' out and report their counts, but their ProcessLayers, entity and purge calls are skipped. Option
' Compare Text makes every string "=" in this file ignore case.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.DatabaseServices

Imports Autodesk.AutoCAD.Runtime
Partial Public Class FrontEndGUI
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Being an Async Sub, control returns to the caller at the first Await that does not complete
    ''' at once, and the caller cannot await completion. UpdateMessage is spliced into every count
    ''' message, so the default gives text such as "5 layers were updated due to safe Handle match".
    ''' </summary>
    Public Async Sub ProcessOps(DoUpdates As Boolean, CreateHTMLReport As Boolean, Optional UpdateMessage As String = " were ")
        Dim pm As New ProgressMeter()
        ' The steps below advance the meter in blocks of 10000. The fifteen blocks add up to
        ' 150000 when every step runs, which stays within the limit set next.
        pm.Start("UKIE Layer Update")

        'extract information from fields
        pm.SetLimit(160000) 'this maybe too high
        ' Every way out of the steps below, an early Exit Sub included, stops the meter.
        Try
        Dim UseGG184 As Boolean = Me.RadioButtonGG184.Checked
        ' StandardUsed is only used in messages and in the report.
        Dim StandardUsed As String = If(UseGG184, "GG184", "Uniclass")
        Dim UnmolestedLayerNames As New List(Of String)

        'define storage lists
        Dim AllRenamedLayers As New List(Of KeyValuePair(Of String, String))
        ' Each of these lists holds pairs produced by a single step. They are kept apart so each
        ' step's count can be reported, while AllRenamedLayers gathers all of them.
        Dim RenamedBasedOnHandleMatch As New List(Of KeyValuePair(Of String, String))
        Dim RenamedbySupport As New List(Of KeyValuePair(Of String, String))
        Dim NewAddedLayers As New List(Of KeyValuePair(Of String, String))
        Dim NewAddedBasedOnObjectDefault As New List(Of KeyValuePair(Of String, String))
        ' These are filled from the template in step 2 and then read by steps 5, 7, 8, 9 and 11,
        ' and by the report.
        Dim ObjectDefaults As New List(Of xObjectDefault)
        Dim PropLegacy As New List(Of KeyValuePair(Of String, String))
        Dim ListGG184 As New List(Of KeyValuePair(Of String, String))
        Dim PropConverted As New List(Of KeyValuePair(Of ObjectId, String))
        Dim PreviouslyUpdatedLayers As New List(Of KeyValuePair(Of String, String))
        Dim MappingTableMatches As Integer = 0
        ' This collects whatever ProcessLayers returns for each step whose changes are applied. It
        ' is filled only when DoUpdates is True.
        Dim ReportEvents As New List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean)))

        'Get Template information
        Dim CurrentDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = CurrentDoc.Database
        Dim UseLiveTables As Boolean = Me.CheckBoxUseLiveTables.Checked
        ' The table check runs only when live tables are requested. If it fails and the user
        ' chooses Yes, UseLiveTables is switched off, so every later IsStandard call gets True for
        ' its fourth argument and does only the format check.
        If UseLiveTables = True Then 'Runs a sanity test. But only when necessary

            Dim sanitycheck As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.CheckAllTablesAreValid(200)
            If sanitycheck.Key = False Then
                Select Case MsgBox($"{sanitycheck.Value}, you should run 'UKIEUPDATECACHEDUNICLASSTABLES' to update the tables or tick the box to disable the layer specification check. Are you sure you wish to continue?", MsgBoxStyle.YesNo, "UKIE Layer Tool")
                    Case MsgBoxResult.Yes
                    Case MsgBoxResult.No
                        ' Leaving here still runs the Finally block, so the progress meter is
                        ' stopped.
                        Exit Sub
                End Select
                UseLiveTables = False
            End If
        End If

        ' The tables are rebuilt on each run and stored on the shared UniclassTables property
        ' before any compliance check. An empty result only triggers a warning, and processing
        ' goes on.
        PrirorexUniclassConnect.UniclassTables = Await PrirorexUniclassConnect.Createtables(db, False, True, UseGG184)
        If PrirorexUniclassConnect.UniclassTables.Count = 0 Then
            CurrentDoc.Editor.WriteMessage(vbLf & "Warning: Unable to find any NBS classification tables. Compliancy checks maybe degraded")
        End If

        Dim Template As New List(Of TransposedLayer)
        Dim CountLayers As Integer = 0
        Dim CountCompliant As Integer = 0
        Dim CountNonCompliant As Integer = 0
        Dim ReportFailures As New List(Of String)
        'count the number of local layers before processing
        Try
            Dim nonCompliantList As New List(Of String)
            Using trans As Transaction =
                CurrentDoc.Database.TransactionManager.StartTransaction
                Using lyrTbl As LayerTable =
                    DirectCast(trans.GetObject(CurrentDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                    For Each layerId As ObjectId In lyrTbl
                        Using layerTblRec As LayerTableRecord =
                            DirectCast(trans.GetObject(layerId, OpenMode.ForRead),
                                     LayerTableRecord)
                            CountLayers = CountLayers + 1
                            If Me.CheckBoxEnsureCompliance.Checked = True Then
                                ' The compliance check runs only when the box is ticked. Otherwise
                                ' CountCompliant and CountNonCompliant stay at 0, and their
                                ' messages below are suppressed as well.
                                Dim check As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.IsStandard(UseGG184, layerTblRec.Name, True, Not UseLiveTables, True)
                                If check.Key = True Then
                                    CountCompliant = CountCompliant + 1
                                Else
                                    CountNonCompliant = CountNonCompliant + 1
                                    nonCompliantList.Add(layerTblRec.Name)
                                End If
                            End If
                        End Using
                    Next
                End Using
            End Using
            CurrentDoc.Editor.WriteMessage(vbLf & "Info: Layers found in current drawing = " & CountLayers)
            If Me.CheckBoxEnsureCompliance.Checked = True Then
                CurrentDoc.Editor.WriteMessage(vbLf & "Info: of which " & CountCompliant & " appear to be " & StandardUsed & " Compliant (" & If(UseLiveTables = True, "full check", "format check only") & ")")
                CurrentDoc.Editor.WriteMessage(vbLf & "Info: leaving " & CountNonCompliant & " uncompliant layers")

            End If

        Catch
            CurrentDoc.Editor.WriteMessage(vbLf & "Error: Something went wrong counting local layers (Step 1)")
        End Try
        ProgressUp(pm, 10000)
        ' The mapping table comes from an embedded resource and is shared by steps 3, 4, 8 and 10.
        ' A Nothing result is the one failure that closes the form before any change is made.
        Dim FindReplace As String(,) = CreateArrayFromLayerMappingTable(My.Resources.UKIE_Layer_Handles)

        If FindReplace Is Nothing Then
            CurrentDoc.Editor.WriteMessage(vbLf & "Error: Something went wrong building the layer mapping table (Step 1a)")
            MsgBox("Error: Something went wrong building the layer mapping table (Step 1a)", MsgBoxStyle.Critical, "UKIE Country Kit")
            Me.Close()

            Exit Sub
        End If

        ' The template database is opened once and lives until the End Using after step 11, so
        ' only steps 2 to 11 can read it. Step 13 opens the template again on its own.
        Using DBTemplate As Database = New Database(Nothing, False)
            Try
                Try
                    ' A failed read is only recorded. DWGLayerClass still runs on the unread
                    ' database, which normally yields an empty Template and triggers the message
                    ' below.
                    DBTemplate.ReadDwgFile(TextBoxTemplate.Tag, IO.FileShare.Read, True, "")
                Catch
                    ReportFailures.Add("Error: Something prevented '" & TextBoxTemplate.Tag & "' from being read")
                End Try

                Template = DWGLayerClass(DBTemplate, UseGG184)
                If Template.Count = 0 Then
                    ReportFailures.Add("Error: No layers found in the template file. Please check the file is a valid AutoCAD drawing or template")
                    ReportFailures.Add("       Full Path To Template : '" & TextBoxTemplate.Tag & "'")
                End If
                ObjectDefaults = ObjectLayerNames(db, DBTemplate, CurrentDoc.Editor, UseGG184)
                Dim TemplateMeasurement As String = DBTemplate.Measurement.ToString
                Dim TargetMeasurement As String = db.Measurement.ToString

                ' VB evaluates the "=" operators left to right, so this reads as
                ' "(TemplateMeasurement = TargetMeasurement) = False". The prompt therefore
                ' appears only when the template and the drawing use different measurement systems
                ' and linetype updating is ticked.
                If TemplateMeasurement = TargetMeasurement = False And Me.CheckBoxLayerLineType.Checked = True Then
                    Select Case MsgBox("There Is a discrepancy between drawing units (ACAD.LIN vs ACADISO.LIN).Linetypes may Not be scaled correctly! Do you wish To Continue? ", MsgBoxStyle.YesNo, "Linetype Issue?")
                        Case MsgBoxResult.Yes
                        Case MsgBoxResult.No
                            Me.Close()
                            Exit Sub
                    End Select
                End If
            Catch : ReportFailures.Add("Error: Something went wrong gathering information from the template file (Step 2)")
            End Try
            ProgressUp(pm, 10000)

            Try
                'This is the bit that promotes UKIE compatibility and the new naming conventions. It matches layers based on the handle 
                MappingTableMatches = PrecountTableMatches(CurrentDoc, FindReplace)
                ' With 99 matches the user is asked whether to continue, and with 100 or more
                ' processing goes on silently.
                If MappingTableMatches < 100 Then 'The threshold of 100 may need to be adjusted. 
                    Select Case MsgBox($"The current drawing was not based on a previous UKIE Template. {vbCr}{vbCr}(info: {MappingTableMatches} layers matched criteria). {vbCr}{vbCr}Processing can proceed, but results maybe inconsistant. Are you sure that you wish to continue?", MsgBoxStyle.YesNo, "Continue Processing")
                        Case MsgBoxResult.Yes
                        Case MsgBoxResult.No
                            Me.Close()
                            Exit Sub
                    End Select
                End If
                CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & MappingTableMatches & " are UKIE compatible")

            Catch
                ReportFailures.Add("Error: Something went wrong building the layer mapping table (Step 3)")
            End Try

            ProgressUp(pm, 10000)

            ' Each step has its own Try, so a failure is recorded in ReportFailures and the
            ' next step still runs with whatever earlier steps produced.
            Try
                If Me.CheckBoxRenameByHandleMatch.Checked = True Then
                    'rename layers based on matching handles
                    RenamedBasedOnHandleMatch.AddRange(ChangeLayersThatMatch(CurrentDoc, FindReplace, Template, UseGG184, Nothing))
                    AllRenamedLayers.AddRange(RenamedBasedOnHandleMatch)
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & RenamedBasedOnHandleMatch.Count & " layers" & UpdateMessage & "updated due to safe Handle match")
                    If DoUpdates = True Then
                        ' Renames are applied only when DoUpdates is True. In a dry run the pairs
                        ' are still added to AllRenamedLayers, so later steps and the final counts
                        ' act as though the renames had happened.
                        ReportEvents.AddRange(ProcessLayers(CurrentDoc, "Safe Handle Match", RenamedBasedOnHandleMatch, Template, Me.CheckBoxUpdateLayerProperties.Checked))
                    End If
                End If
            Catch : ReportFailures.Add("Error: Something went wrong renaming layers by handle match (Step 4)")
            End Try
            ProgressUp(pm, 10000)

            Try
                If Me.CheckBoxRenameBasedOnObjectDefaults.Checked Then
                    'rename layers based on new Object Defaults
                    RenamedbySupport.AddRange(UpdateLayersBasedOnNewObjectDefaults(CurrentDoc, ObjectDefaults, AllRenamedLayers))
                    AllRenamedLayers.AddRange(RenamedbySupport)
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & RenamedbySupport.Count & " layers" & UpdateMessage & "updated due to cross match with Object Defaults" & vbCrLf)
                    If DoUpdates = True Then
                        ReportEvents.AddRange(ProcessLayers(CurrentDoc, "Matching to new Object Defaults", RenamedbySupport, Template, Me.CheckBoxUpdateLayerProperties.Checked))
                    End If
                End If
            Catch : ReportFailures.Add("Error: Something went wrong renaming layers by Object Default match (Step 5)")
            End Try
            ProgressUp(pm, 10000)

            Try
                If Me.CheckBoxAddMissingLayers.Checked Then
                    'Add new layers
                    NewAddedLayers.AddRange(AddMissingLayers(CurrentDoc, Template, AllRenamedLayers))
                    AllRenamedLayers.AddRange(NewAddedLayers)
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & NewAddedLayers.Count & " new layers" & UpdateMessage & "imported into current drawing")
                    If DoUpdates = True Then
                        ReportEvents.AddRange(ProcessLayers(CurrentDoc, "New Layer found in target", NewAddedLayers, Template, Me.CheckBoxUpdateLayerProperties.Checked))
                    End If
                End If
            Catch : ReportFailures.Add("Error: Something went wrong adding missing layers (Step 6)")
            End Try
            ProgressUp(pm, 10000)

            Try
                If Me.CheckBoxAddLayersNotLinkedObjectDefaults.Checked = True Then
                    'Add layers not yet linked to specific object defaults
                    NewAddedBasedOnObjectDefault.AddRange(AddMissingObjectLayers(CurrentDoc, ObjectDefaults, AllRenamedLayers))
                    AllRenamedLayers.AddRange(NewAddedBasedOnObjectDefault)
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & NewAddedBasedOnObjectDefault.Count & " additional new layers" & UpdateMessage & "created as they are missing")
                    If DoUpdates = True Then
                        ReportEvents.AddRange(ProcessLayers(CurrentDoc, "Missing Object Default Layer", NewAddedBasedOnObjectDefault, Template, Me.CheckBoxUpdateLayerProperties.Checked))
                    End If
                End If
            Catch : ReportFailures.Add("Error: Something went wrong adding missing layers from Object Defaults (Step 7)")
            End Try
            ProgressUp(pm, 10000)

            Try
                ' UnmolestedLayerNames is rebuilt before each later step because AllRenamedLayers
                ' has grown since the last call. The value built in step 14 is the one used in
                ' the final totals.
                UnmolestedLayerNames = FindUnmolestedLayerNames(CurrentDoc, AllRenamedLayers, Not DoUpdates)
                'Renames layers that have an additional text string defined
                If Me.CheckBoxUpdateLayerMods.Checked = True Then
                    ' This works only on names that no earlier step has touched, using the mapping
                    ' table and the object defaults to rename variants that carry an extra text
                    ' string.
                    PreviouslyUpdatedLayers.AddRange(UpdateLayersThatHaveBeenModified(CurrentDoc, FindReplace, UnmolestedLayerNames, ObjectDefaults, AllRenamedLayers))

                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & PreviouslyUpdatedLayers.Count & " layers that" & UpdateMessage & "identified as modified variants" & UpdateMessage & "updated" & vbCrLf)
                    AllRenamedLayers.AddRange(PreviouslyUpdatedLayers)

                    If DoUpdates = True Then
                        ReportEvents.AddRange(ProcessLayers(CurrentDoc, "Layer renamed as having a modifier", PreviouslyUpdatedLayers, Template, Me.CheckBoxUpdateLayerProperties.Checked))

                    End If
                End If
            Catch : ReportFailures.Add("Error: Something went wrong updating layers identified as modified (Step 8)")
            End Try
            ProgressUp(pm, 10000)

            Try
                If Me.CheckBoxUpdateObjectDefaults.Checked = True Then
                    'Updates Object Defaults
                    For Each Obj In ObjectDefaults
                        Obj.SuccessFullyCreated = MatchObjectDefaults(Obj, db, False)
                        ' Each object default advances the meter by an equal share of 10000. With
                        ' 4 defaults that is 2500 each. With 3 it is CInt(3333.33) = 3333 each,
                        ' 9999 in total. An empty list skips the loop, so the division never runs
                        ' with a zero count.
                        ProgressUp(pm, CInt(10000 / ObjectDefaults.Count))
                    Next
                Else
                    ProgressUp(pm, 10000)
                End If
            Catch : ReportFailures.Add("Error: Something went wrong updating Object Defaults (Step 9)")
            End Try

            Try
                'Updates old Legacy Layers
                UnmolestedLayerNames = FindUnmolestedLayerNames(CurrentDoc, AllRenamedLayers, Not DoUpdates)
                For Each LayerName As String In UnmolestedLayerNames
                    Dim replacement = LegacyReplacement(CurrentDoc, LayerName, FindReplace, UseGG184)
                    ' A result whose Key is Nothing, such as a default KeyValuePair, means no
                    ' legacy replacement was found, and it is skipped.
                    If IsNothing(replacement.Key) = False Then
                        PropLegacy.Add(replacement)
                    End If
                Next

                CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & PropLegacy.Count & " confirmed legacy layer(s)" & UpdateMessage & "updated" & vbCrLf)
                AllRenamedLayers.AddRange(PropLegacy)
                If DoUpdates = True Then
                    ReportEvents.AddRange(ProcessLayers(CurrentDoc, "Layers identified as Legacy", PropLegacy, Template, Me.CheckBoxUpdateLayerProperties.Checked))
                End If
            Catch : ReportFailures.Add("Error: Something went wrong updating legacy layers (Step 10)")
            End Try
            ProgressUp(pm, 10000)

            Try
                UnmolestedLayerNames = FindUnmolestedLayerNames(CurrentDoc, AllRenamedLayers, Not DoUpdates)
                If Me.CheckBoxChangeEntities.Checked = True Then
                    'update entities
                    PropConverted = FindEntitiesThatMatchOldObjectdefaults(CurrentDoc, ObjectDefaults, UnmolestedLayerNames)
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & PropConverted.Count & " drawing entities" & UpdateMessage & "updated to match the Layer name specified in the new Object defaults" & vbCrLf)
                End If
                Dim EntityChanges As New List(Of KeyValuePair(Of ObjectId, KeyValuePair(Of String, Boolean)))
                If DoUpdates = True Then
                    ' The entity changes found above are applied only when DoUpdates is True. In a
                    ' dry run only the count message is written.
                    EntityChanges.AddRange(RatifyEnititychanges(CurrentDoc, PropConverted))
                End If
            Catch : ReportFailures.Add("Error: Something went wrong updating entities (Step 11)")
            End Try

        End Using

        ProgressUp(pm, 10000)
        Try
            ' This step runs after the template database has been disposed, and works only from
            ' AllRenamedLayers and the drawing itself.
            UnmolestedLayerNames = FindUnmolestedLayerNames(CurrentDoc, AllRenamedLayers, Not DoUpdates)
            If Me.CheckBoxGG184.Checked = True Then
                For Each item In UnmolestedLayerNames
                    ' Convert2GG184 returns success in Key and the converted name in Value. Only
                    ' successful conversions become old-to-new pairs. This runs whenever its
                    ' checkbox is ticked, whichever standard is selected.
                    Dim CheckResult As KeyValuePair(Of Boolean, String) = Convert2GG184(item, False, True)
                    If CheckResult.Key = True Then
                        ListGG184.Add(New KeyValuePair(Of String, String)(item, CheckResult.Value))
                    End If
                Next
                AllRenamedLayers.AddRange(ListGG184)
                CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & ListGG184.Count & " layers" & UpdateMessage & "updated as conversion to GG184 was possible")
                If DoUpdates = True Then
                    ReportEvents.AddRange(ProcessLayers(CurrentDoc, "Unreconciled Uniclass layers that were converted to GG185", ListGG184, Template, Me.CheckBoxUpdateLayerProperties.Checked))
                End If
            End If
        Catch : ReportFailures.Add("Error: Something went wrong attempting to convert rouge layers to GG184 (Step 12)")
        End Try

        ProgressUp(pm, 10000)

        Try

            ' Filters are changed only on a real run. A dry run writes no filter message at all.
            If Me.CheckBoxLayerFilters.Checked = True And DoUpdates = True Then
                'Updates layer Filters
                Dim LayerFiltersTarget As Autodesk.AutoCAD.LayerManager.LayerFilterTree = db.LayerFilters

                'first of all add missing filters
                Using DBTemplate2 As Database = New Database(Nothing, False)
                    ' This second read of the template is not wrapped separately, so a read
                    ' failure here falls to the Catch for step 13 and the drawing's filters stay
                    ' as they were.
                    DBTemplate2.ReadDwgFile(TextBoxTemplate.Tag, IO.FileShare.Read, True, "")

                    Dim LayerFiltersTemplate As Autodesk.AutoCAD.LayerManager.LayerFilterTree = DBTemplate2.LayerFilters
                    Dim LayerFilterFamily As Autodesk.AutoCAD.LayerManager.LayerFilterCollection = LayerFiltersTemplate.Root.NestedFilters
                    Dim CurrentLayerFilter As Autodesk.AutoCAD.LayerManager.LayerFilter = LayerFiltersTarget.Root
                    Dim Count As Integer = 0

                    ' New filters from the template's top-level nested filters are merged into the
                    ' drawing's tree first, starting at its root, before any deletion is
                    ' considered.
                    UpdateFilterTree(LayerFiltersTarget, CurrentLayerFilter, LayerFilterFamily, Count)

                    'then delete out of date or non UKIE compatible filters

                    If Me.CheckBoxDeleteUnmatchedFilters.Checked = True Then
                        CurrentLayerFilter = LayerFiltersTarget.Root
                        ' Deletion walks the tree again from the root with a fresh count,
                        ' comparing against the same template filter family.
                        Count = 0
                        DeleteFilterTree(LayerFiltersTarget, CurrentLayerFilter, LayerFilterFamily, Count)
                    End If
                End Using
                'update layer Filters
                db.LayerFilters = LayerFiltersTarget

                CurrentDoc.Editor.WriteMessage(vbLf & "Info: Layerfilters have been updated" & vbCrLf)

            End If
        Catch : ReportFailures.Add("Error: Something went wrong updating Layer Filters (Step 13)")
        End Try
        ProgressUp(pm, 10000)
        Dim PurgeList As New List(Of String)
        Dim UnableToPurgeList As New List(Of String)
        Dim PurgedSuccessfully As New List(Of String)
        Dim PurgeFailures As New List(Of String)
        Try
            'files that have UKIE layers
            UnmolestedLayerNames = FindUnmolestedLayerNames(CurrentDoc, AllRenamedLayers, Not DoUpdates)
            'strictly filter out non-Uniclass compliant layers (also includes our opinion of 'valid' prefixes)
            If Me.CheckBoxPurgeNonUniclass.Checked Then
                For Each item In UnmolestedLayerNames
                    Dim purge As Boolean = False
                    Dim Notation As String = PrirorexUniclassConnect.GetUniclassNotification(item, False)
                    ' A layer is a candidate for purging if it fails IsStandard or has no Uniclass
                    ' notation. Both tests always run because "Or" does not short-circuit.
                    If PrirorexUniclassConnect.IsStandard(UseGG184, item, True, Not UseLiveTables, False).Key = False Or IsNothing(Notation) = True Then purge = True
                    If purge = True Then
                        ' CanIPurge splits the candidates into purgeable names and names reported
                        ' as in use. Nothing is removed until the loop below, and that loop runs
                        ' only when DoUpdates is True.
                        If CanIPurge(CurrentDoc, db, item) = True Then
                            PurgeList.Add(item)
                        Else
                            UnableToPurgeList.Add(item)
                        End If

                    End If
                Next
                CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & PurgeList.Count & " non-compliant " & StandardUsed & " layers are eligible for purge (" & If(UseLiveTables = True, "full check", "format check only") & ")")
                CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & UnableToPurgeList.Count & " layers cannot be purged as they are in use")
                If DoUpdates = True Then
                    'purge layers
                    For Each LayerName As String In PurgeList
                        ' A failed purge is reported by name and counted, but the loop goes on to
                        ' the remaining layers.
                        If PurgeLayer(CurrentDoc, db, LayerName) = True Then
                            PurgedSuccessfully.Add(LayerName)
                        Else
                            CurrentDoc.Editor.WriteMessage(vbLf & "Info: Purge Failed = " & LayerName)
                            PurgeFailures.Add(LayerName)
                        End If
                    Next
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & PurgedSuccessfully.Count & " non-compliant " & StandardUsed & " layers were successfully purged")
                    CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & PurgeFailures.Count & " non-compliant " & StandardUsed & " layers could not be purged")

                End If
            End If
        Catch : ReportFailures.Add("Error: Something went wrong purging (Step 14)")
        End Try
        ProgressUp(pm, 10000)
        'count the number of layers after procesing
        Dim CountLayersAfter As Integer = 0
        Dim CountCompliantAfter As Integer = 0
        Dim CountNonCompliantAfter As Integer = 0
        ' The layer table is counted again after all steps. This count runs whether or not the
        ' compliance box was ticked, and it uses the stricter purge test (IsStandard plus a
        ' notation), so the before and after compliance figures can differ in method as well as in
        ' result.
        Using trans As Transaction =
        CurrentDoc.Database.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable =
                DirectCast(trans.GetObject(CurrentDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
            For Each layerId As ObjectId In lyrTbl
                Using layerTblRec As LayerTableRecord =
                    DirectCast(trans.GetObject(layerId, OpenMode.ForRead),
                             LayerTableRecord)
                    Dim LName As String = layerTblRec.Name
                    Dim Notation As String = PrirorexUniclassConnect.GetUniclassNotification(LName, False)
                    Dim check As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.IsStandard(UseGG184, LName, True, Not UseLiveTables, True)
                    If check.Key = False Or IsNothing(Notation) = True Then
                        CountNonCompliantAfter = CountNonCompliantAfter + 1

                    Else
                        CountCompliantAfter = CountCompliantAfter + 1

                    End If
                    CountLayersAfter = CountLayersAfter + 1
                End Using
            Next
        End Using

        ' This is the expected total, printed beside the counted one as a cross-check. For
        ' example, 120 pairs plus 30 untouched layers minus 5 purged gives 145, to be compared
        ' with CountLayersAfter.
        Dim ProcessedlayerCount As Integer = AllRenamedLayers.Count + UnmolestedLayerNames.Count - PurgedSuccessfully.Count
        CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & AllRenamedLayers.Count & " total layers" & UpdateMessage & "processed, including new ones")
        CurrentDoc.Editor.WriteMessage(vbLf & "Info: " & UnmolestedLayerNames.Count - PurgedSuccessfully.Count & " layers" & UpdateMessage & "left alone and not processed" & vbCrLf)
        CurrentDoc.Editor.WriteMessage(vbLf & "Info: Total layers at completion " & ProcessedlayerCount.ToString & "(" & CountLayersAfter & " check)" & vbCrLf)
        CurrentDoc.Editor.WriteMessage(vbLf & "Info: Total layers " & StandardUsed & " compliant at completion " & CountCompliantAfter.ToString & " (" & If(UseLiveTables = True, "full check", "format check only") & ")" & vbCrLf)
        CurrentDoc.Editor.WriteMessage(vbLf & "Info: Total layers noncompliant with " & StandardUsed & " at completion " & CountNonCompliantAfter.ToString & vbCrLf)
        ProgressUp(pm, 10000)
        If CreateHTMLReport = True Then
            Try
                'uses a html temp file and converts (where possible) to pdf
                Dim tempHtmlPath As String = ReportConverter.GetRandomTempHtmlPath()
                ' The report is first written as HTML to a random temporary path, then converted
                ' into the chosen format at the path in TextBoxReportName.
                PrirorexReports.CreateFullTransformationReport(AllRenamedLayers, UnmolestedLayerNames, PurgedSuccessfully, ObjectDefaults, CountCompliantAfter, CountNonCompliantAfter, CurrentDoc, DoUpdates, TextBoxTemplate.Text, StandardUsed, tempHtmlPath)
                ' This defaults to HTML when no format button is checked. Otherwise the buttons
                ' are tested in order, and the last checked one wins.
                Dim filetype As ReportConverter.FileType = ReportConverter.FileType.Html
                If Me.RadioButtonExcel.Checked = True Then filetype = ReportConverter.FileType.Excel
                If Me.RadioButtonWord.Checked = True Then filetype = ReportConverter.FileType.Doc
                If Me.RadioButtonPDF.Checked = True Then filetype = ReportConverter.FileType.Pdf
                If Me.RadioButtonTEXT.Checked = True Then filetype = ReportConverter.FileType.Text
                ReportConverter.GenerateReportFileFromHTML(tempHtmlPath, Me.TextBoxReportName.Text, filetype)
                ReportUtilities.OpenFileByDefaultBrowser(Me.TextBoxReportName.Text)
            Catch
                ReportFailures.Add("ERROR: Something went wrong creating the report (Final Step)")
            End Try
        End If
        ' Failures from every step are printed together at the end, so they are not lost among the
        ' Info lines written during processing.
        If ReportFailures.Count > 0 Then
            CurrentDoc.Editor.WriteMessage(vbLf & "-v-v-v-v--IMPORTANT ERRORS--v-v-v-v-")
            For Each Item In ReportFailures
                CurrentDoc.Editor.WriteMessage(vbLf & " " & Item)
            Next
            CurrentDoc.Editor.WriteMessage(vbLf & "-^-^-^-^--IMPORTANT ERRORS--^-^-^-^-")
        End If
        Finally
        ' This runs on every exit path, including the early Exit Sub branches and any exception
        ' that no step catches.
        pm.Stop()
        pm.Dispose()
        End Try
    End Sub

End Class
