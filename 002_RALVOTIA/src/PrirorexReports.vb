' Builds HTML reports about a drawing's layers through ReportWriter: each public report method
' opens a writer on a file, writes the page shell and heading, then fills in tables directly or
' through the Append and Add helpers. Every Begin call is paired with its End call in nesting
' order. CreateFullTransformationReport summarises a layer conversion using counts it derives from
' the processed, unchanged and purged lists. WriteLayerReport chooses one of three compliance
' listings by ReportType, and each listing reads LayerCompliance notations in which a value
' wrapped in square brackets counts as a problem. Option Compare Text makes the string = and <>
' tests here case-insensitive, so "unknown" matches "Unknown".
Option Compare Text

Imports System.Resources
Imports Autodesk.AutoCAD.DatabaseServices
Imports RALVOTIA.ReportWriter

Public Class PrirorexReports

    ''' <summary>
    ''' Writes a one-off HTML summary of a layer conversion. ProcessedLayers pairs an original name
    ''' (Key) with a resulting name (Value). An empty Key means the layer was imported rather than
    ''' renamed, and that split drives both the counts and which detail table each entry appears in.
    ''' WasProccessed switches the wording between proposed and made changes, and decides whether
    ''' the drawing's real layer table is counted.
    ''' </summary>
    Public Shared Sub CreateFullTransformationReport(ProcessedLayers As List(Of KeyValuePair(Of String, String)),
                                                     Unmolested As List(Of String),
                                                     PurgedLayers As List(Of String),
                                                     ObjectDefaultListings As List(Of xObjectDefault),
                                                     CompliantUniclass As Integer,
                                                     NonCompliant As Integer,
                                                     Acaddoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                                     WasProccessed As Boolean,
                                                     TargetTemplate As String,
                                                     TargetStandard As String,
                                                     filename As String)

        Dim newtitle As String = Nothing
        Dim objectcount As Integer = 0
        ' The original count starts from the unchanged layers and grows by one for each renamed
        ' entry below, so renamed = OldLayercount - Unmolested.Count later on.
        Dim OldLayercount As Integer = Unmolested.Count
        Dim importedLayercount As Integer = 0


        ' Example: 10 unchanged layers and 4 processed entries, 3 with a Key and 1 without, give
        ' OldLayercount 13 and importedLayercount 1.
        For Each Status In ProcessedLayers
            If Status.Key = "" Then
                importedLayercount += 1
            Else
                OldLayercount += 1
            End If
        Next

        ' Only successful object default listings are counted here. The detail table further down
        ' still lists every listing.
        For Each ObjectDefaultListing In ObjectDefaultListings
            If ObjectDefaultListing.SuccessFullyCreated = True Then
                objectcount += 1
            End If
        Next

        If WasProccessed = False Then
            newtitle = "Proposed updates to Layers in"
        Else
            newtitle = "Changes made to Layers in"
        End If
        Dim oHtmlWriter = New ReportWriter(filename)

        oHtmlWriter.HtmlBegin()
        oHtmlWriter.RenderHeader("Civil 3D UKIE Layer Update Report")
        oHtmlWriter.BodyBegin()

        oHtmlWriter.RenderH(newtitle & " " & Acaddoc.Name, 1, "center")
        oHtmlWriter.RenderUserSetting()

        oHtmlWriter.RenderHr()
        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Prepared on:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd(Date.Now.ToLongDateString)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TableEnd()

        oHtmlWriter.RenderHr()
        oHtmlWriter.RenderBr()

        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Summary:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Target Template [" & TargetTemplate & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Target Standard [" & TargetStandard & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Original layer count [" & OldLayercount & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        ' Equals the number of ProcessedLayers entries with a non-empty Key, because OldLayercount
        ' was Unmolested.Count plus exactly those entries.
        oHtmlWriter.RenderTd("Renamed layers [" & OldLayercount - Unmolested.Count & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("New (imported) new layers [" & importedLayercount & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Purged layers [" & PurgedLayers.Count & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Unchanged layers [" & Unmolested.Count & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        ' Predicted total is original plus imported minus purged: with the numbers above and 2
        ' purged layers, 13 + 1 - 2 = 12. The row stays open here because the branch below decides
        ' where it ends.
        oHtmlWriter.RenderTd("Calculated final layer count [" & OldLayercount + importedLayercount - PurgedLayers.Count & "]")
        If WasProccessed = True Then
            Dim count = 0
            ' Counts the layer table records of the live drawing by enumerating the table inside a
            ' transaction. It only reads, so nothing is committed. The result can then be compared
            ' with the calculated figure.
            Dim db As Database = Acaddoc.Database
                Using LayerTransaction As Transaction = db.TransactionManager.StartTransaction
                    Using Ltr As LayerTable = LayerTransaction.GetObject(db.LayerTableId, OpenMode.ForRead)
                        For Each Lay In Ltr
                            count += 1
                        Next
                    End Using
                End Using
            ' Closes the calculated count's row before starting a separate row for the actual
            ' count.
            oHtmlWriter.TrEnd()
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("Actual final layer count [" & count & "]")
        End If
        ' This closes the last row begun, the actual count's or, when nothing was processed, the
        ' calculated count's.
        oHtmlWriter.TrEnd()
        ' The compliance rows are skipped when the standard is "Unknown", in any letter case
        ' because of Option Compare Text.
        If TargetStandard <> "Unknown" Then
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("Final count of layers that are " & TargetStandard & " compliant [" & CompliantUniclass.ToString & "]")
            oHtmlWriter.TrEnd()
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("Final count of layers that are noncompliant [" & NonCompliant.ToString & "]")
            oHtmlWriter.TrEnd()
        End If

        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Object Defaults updated [" & objectcount & "]")
        oHtmlWriter.TrEnd()
        oHtmlWriter.TableEnd()

        oHtmlWriter.RenderHr()
        oHtmlWriter.RenderBr()

        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Detail of changed (renamed) layers:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        ' A nested table for renamed layers, begun inside the outer table's open row.
        oHtmlWriter.TableBegin("CHANGED LAYERS")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Original Layername", True)
        oHtmlWriter.RenderTd("Layername renamed to", True)
        oHtmlWriter.TrEnd()
        For Each Status In ProcessedLayers
            ' A non-empty Key marks a rename: the Key is shown as the original name and the Value
            ' as the new one.
            If Status.Key <> "" Then
                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(Status.Key)
                oHtmlWriter.RenderTd(Status.Value)
                oHtmlWriter.TrEnd()
            End If
        Next
        oHtmlWriter.TableEnd()

        oHtmlWriter.RenderBr()
        oHtmlWriter.RenderHr()
        oHtmlWriter.RenderBr()

        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Detail of imported layers:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.TableBegin("IMPORTED LAYERS")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("New Layer names imported", True)
        oHtmlWriter.TrEnd()
        For Each Status In ProcessedLayers
            ' The reverse test of the renamed table: an entry with an empty Key is listed here by
            ' its Value alone.
            If Status.Key = "" Then
                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(Status.Value)
                oHtmlWriter.TrEnd()
            End If
        Next
        oHtmlWriter.TableEnd()

        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Detail of unaltered layer names:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderBr()
        oHtmlWriter.RenderHr()
        oHtmlWriter.RenderBr()
        oHtmlWriter.TableBegin("UNALTERED LAYERS")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Unchanged layers", True)
        oHtmlWriter.TrEnd()
        ' Unchanged and purged names are listed as given, one row each, in list order.
        For Each Status In Unmolested
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd(Status)
            oHtmlWriter.TrEnd()
        Next
        oHtmlWriter.TableEnd()


        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Detail of purged layers:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderBr()
        oHtmlWriter.RenderHr()
        oHtmlWriter.RenderBr()
        oHtmlWriter.TableBegin("Removed layers")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Removed layers", True)
        oHtmlWriter.TrEnd()
        For Each Status In PurgedLayers
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd(Status)
            oHtmlWriter.TrEnd()
        Next
        oHtmlWriter.TableEnd()

        oHtmlWriter.RenderBr()
        oHtmlWriter.RenderHr()
        oHtmlWriter.RenderBr()
        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("State of Objectdefaults:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.TableBegin("Object DEFAULTS")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Object Default Name", True)
        oHtmlWriter.RenderTd("Exisiting Value", True)
        oHtmlWriter.RenderTd("New Value", True)
        oHtmlWriter.RenderTd("Updated", True)
        oHtmlWriter.TrEnd()
        ' Every object default listing gets a row whatever its outcome. The last column shows the
        ' SuccessFullyCreated flag as text.
        For Each Item In ObjectDefaultListings
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd(Item.ObjectDefaultName)
            oHtmlWriter.RenderTd(Item.OldLayer)
            oHtmlWriter.RenderTd(Item.NewLayer)
            oHtmlWriter.RenderTd(Item.SuccessFullyCreated)
            oHtmlWriter.TrEnd()
        Next

        oHtmlWriter.TableEnd()
        oHtmlWriter.RenderBr()
        oHtmlWriter.BodyEnd()
        oHtmlWriter.HtmlEnd()

    End Sub
    ''' <summary>
    ''' Writes a compliance report on the layers in ReportList. ReportType 1, 2 or 3 chooses both
    ''' the title and the listing section. Any other value gets the title "Unknown Report" and no
    ''' listing section. GG184 chooses the heading prefix. NoTables chooses between a plain note and
    ''' a list of the cached Uniclass tables used.
    ''' </summary>
    Public Shared Sub WriteLayerReport(ReportType As Integer, Acaddoc As Autodesk.AutoCAD.ApplicationServices.Document, GG184 As Boolean, filename As String, ReportList As List(Of LayerCompliance), UniclassTables As List(Of ClassificationNode), NoTables As Boolean)
        Dim newtitle As String = Nothing
        Dim reportTitle As String = Nothing

        Select Case ReportType
            Case 1
                reportTitle = "Basic Report Of Non-Compliant Layers"
            Case 2
                reportTitle = "Detailed Report Of Non-Compliant Layers"
            Case 3
                reportTitle = "Full Layer Report (Compliant \ Non Compliant)"
            Case Else
                reportTitle = "Unknown Report"
        End Select

        Dim oHtmlWriter = New ReportWriter(filename)

        oHtmlWriter.HtmlBegin()
        oHtmlWriter.RenderHeader("Civil 3D UKIE Uniclass 2015 Report")
        oHtmlWriter.BodyBegin()
        If GG184 = True Then
            oHtmlWriter.RenderH("GG184  - " & reportTitle & " (" & Acaddoc.Name & ")", 1, "center")
        Else
            oHtmlWriter.RenderH("Uniclass 2015 - " & reportTitle & " (" & Acaddoc.Name & ")", 1, "center")
        End If
        oHtmlWriter.RenderUserSetting()

        ' When NoTables is set, a warning row replaces the table list. AppendUniclassDetails is
        ' then never called, so UniclassTables is not read.
        If NoTables = True Then
            'NB this report does not refer to anything in the "Tables folder"
            oHtmlWriter.RenderHr()
            oHtmlWriter.TableBegin("0")
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("IMPORTANT NOTE: This report does NOT reference the Uniclass Tables, only basic formatting is considered", True)
            oHtmlWriter.TrEnd()
            oHtmlWriter.TableEnd()
        Else
            AppendUniclassDetails(UniclassTables, oHtmlWriter)
        End If

        oHtmlWriter.RenderHr()
        oHtmlWriter.TableBegin("0")
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd("Prepared On:", True)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd(Date.Now.ToLongDateString)
        oHtmlWriter.TrEnd()
        oHtmlWriter.TableEnd()


        ' The listing is written after the header, the table details and the date, so it comes
        ' last on the page.
        Select Case ReportType
            Case 1
                AppendBasicNonCompliancyReport(ReportList, oHtmlWriter)
            Case 2
                AppendDetailedNonCompliancyReport(ReportList, oHtmlWriter)
            Case 3
                AppendFullListingReport(ReportList, oHtmlWriter)
            Case Else
                reportTitle = "Unknown Report"
        End Select

        oHtmlWriter.BodyEnd()
        oHtmlWriter.HtmlEnd()

    End Sub

    ''' <summary>
    ''' Lists each classification table with the last-write time of its cached file. The path is
    ''' built as LocalNBSTableLocation\UniclassCachedRole_&lt;Notation&gt;.xml, so a Notation of
    ''' "Pr" reads UniclassCachedRole_Pr.xml. FileDateTime raises an error if that file does not
    ''' exist. The file's time is what appears as "downloaded on".
    ''' </summary>
    Public Shared Sub AppendUniclassDetails(UniclassTables As List(Of ClassificationNode), oHtmlwriter As ReportWriter)
        Dim uniclassReportTables As New List(Of KeyValuePair(Of String, DateTime))
        Dim workingPth As String = Nothing
        For Each unicTable In UniclassTables
            workingPth = PrirorexUniclassConnect.LocalNBSTableLocation & "\" & "UniclassCachedRole" & "_" & unicTable.Notation & ".xml"
            uniclassReportTables.Add(New KeyValuePair(Of String, DateTime)(
                                     key:=unicTable.Notation & " - " & unicTable.Title,
                                     value:=FileDateTime(workingPth)))
        Next
        oHtmlwriter.RenderHr()
        oHtmlwriter.TableBegin("0")
        ' With no tables the heading row is skipped, but an empty table between the rule and
        ' TableEnd is still written.
        If uniclassReportTables.Count > 0 Then
            oHtmlwriter.TrBegin()
            oHtmlwriter.RenderTd("Uniclass Tables Used:", True)
            oHtmlwriter.TrEnd()
            For Each table In uniclassReportTables
                oHtmlwriter.TrBegin()
                oHtmlwriter.RenderTd("<font color = 'blue'>" & table.Key & "</font> downloaded on " & table.Value.ToShortDateString)
                oHtmlwriter.TrEnd()
            Next
        End If
        oHtmlwriter.TableEnd()

    End Sub


    ''' <summary>
    ''' Lists every layer in ReportList with its compliance flag and reasons. Compliant rows are
    ''' coloured darkgreen and the rest indianred. Nothing is written when no writer is supplied.
    ''' </summary>
    Public Shared Sub AppendFullListingReport(ReportList As List(Of LayerCompliance), oHtmlWriter As ReportWriter)
        Dim rowColour As String

        If oHtmlWriter Is Nothing = False Then
            oHtmlWriter.RenderHr()
            oHtmlWriter.RenderBr()
            oHtmlWriter.TableBegin("Full Layer Listings")
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("Layer", True)
            oHtmlWriter.RenderTd("Compliant", True, "center")
            oHtmlWriter.RenderTd("Reason", True)
            oHtmlWriter.TrEnd()
            For Each Item In ReportList
                rowColour = "darkgreen"
                If Item.Compliant = False Then
                    rowColour = "indianred"
                End If

                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(Item.LayerName, False, , , , , , , rowColour)
                oHtmlWriter.RenderTd(Item.Compliant.ToString, True, "center", , , , , , rowColour)
                ' Starts as Nothing. VB's += treats Nothing as an empty string, so the first
                ' append works. A layer with no notations leaves the cell value as Nothing.
                Dim reasons As String = Nothing

                For Each Classification In Item.NotationList
                    ' A value both starting with "[" and ending with "]" is shown in red. For
                    ' example Key "Role" with Value "[Bad]" gives "Role: <font color =
                    ' 'red'>[Bad]</font><br>". And evaluates both sides, and Left/Right on a short
                    ' or empty value just return what is there.
                    If Left(Classification.Value, 1) = "[" And Right(Classification.Value, 1) = "]" Then
                        reasons += Classification.Key & ": " & "<font color = 'red'>" & Classification.Value & "</font>" & "<br>"
                    ElseIf Classification.Value = "Complies" Then
                        ' A "Complies" value replaces everything gathered so far with the single
                        ' line "Format: Ok<br>". Notations after it are still appended.
                        reasons = "Format: Ok<br>"
                    Else
                        reasons += Classification.Key & ": " & Classification.Value & "<br>"
                    End If
                Next
                ' When the text begins with a space and a backslash, Mid from position 4 removes
                ' the first three characters.
                If Left(reasons, 2) = " \" Then
                    reasons = Mid(reasons, 4)
                End If
                oHtmlWriter.RenderTd(reasons, , , , , , , , rowColour)
                oHtmlWriter.TrEnd()
            Next
            oHtmlWriter.TableEnd()
            oHtmlWriter.RenderBr()

        End If

    End Sub

    ''' <summary>
    ''' Writes a row for every item passed, with no filtering on Compliant here. The breakdown lists
    ''' all notations and highlights the bracketed ones in red.
    ''' </summary>
    Public Shared Sub AppendDetailedNonCompliancyReport(ReportList As List(Of LayerCompliance), oHtmlWriter As ReportWriter)
        If oHtmlWriter Is Nothing = False Then
            oHtmlWriter.RenderHr()
            oHtmlWriter.RenderBr()
            oHtmlWriter.TableBegin("Detailed Non-Compliant Layer Listings")
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("Layer", True)
            oHtmlWriter.RenderTd("Compliant", True, "center")
            oHtmlWriter.RenderTd("Breakdown", True)
            oHtmlWriter.TrEnd()
            For Each Item In ReportList
                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(Item.LayerName)
                oHtmlWriter.RenderTd(Item.Compliant.ToString, True, "center")
                Dim reasons As String = Nothing
                Dim found As Boolean = False
                For Each Classification In Item.NotationList
                    If Left(Classification.Value, 1) = "[" And Right(Classification.Value, 1) = "]" Then
                        reasons += Classification.Key & ": " & "<font color = 'red'>" & Classification.Value & "</font>" & "<br>"
                        found = True
                    Else
                        reasons += Classification.Key & ": " & Classification.Value & "<br>"
                    End If
                Next
                ' If no notation was bracketed, a red "Error: [UnknownReason]" line is added after
                ' whatever notations were listed.
                If found = False Then
                    reasons += "Error: " & "<font color = 'red'>" & "[" & "UnknownReason" & "]" & "</font>"
                End If
                oHtmlWriter.RenderTd(reasons)
                oHtmlWriter.TrEnd()
            Next
            oHtmlWriter.TableEnd()
            oHtmlWriter.RenderBr()
        End If
    End Sub

    ''' <summary>
    ''' A shorter form of the detailed listing: each row shows only the first bracketed notation,
    ''' without colour, and stops looking once it is found.
    ''' </summary>
    Public Shared Sub AppendBasicNonCompliancyReport(ReportList As List(Of LayerCompliance), oHtmlWriter As ReportWriter)
        If oHtmlWriter Is Nothing = False Then
            oHtmlWriter.RenderHr()
            oHtmlWriter.RenderBr()
            oHtmlWriter.TableBegin("Basic Non-Compliant Layer Listings")
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("Layer", True)
            oHtmlWriter.RenderTd("Compliant", True, "center")
            oHtmlWriter.RenderTd("Reason", True)
            oHtmlWriter.TrEnd()
            For Each Item In ReportList
                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(Item.LayerName)
                oHtmlWriter.RenderTd(Item.Compliant.ToString, True, "center")
                Dim found As Boolean = False
                Dim reasons As String = Nothing
                ' Example: notations ("A","ok") then ("B","[x]") then ("C","[y]") give "B:
                ' [x]<br>". The later "[y]" is never reached because of Exit For.
                For Each Classification In Item.NotationList
                    If Left(Classification.Value, 1) = "[" And Right(Classification.Value, 1) = "]" Then
                        found = True
                        reasons = Classification.Key & ": " & Classification.Value & "<br>"
                        Exit For
                    End If
                Next

                ' When nothing bracketed is found, the reason cell holds the marker.
                If found = False Then
                    reasons = "Error: " & "[" & "UnknownReason" & "]"
                End If
                oHtmlWriter.RenderTd(reasons)
                oHtmlWriter.TrEnd()
            Next
            oHtmlWriter.TableEnd()

            oHtmlWriter.RenderBr()
        End If
    End Sub

    ''' <summary>
    ''' Writes a layer conversion table to fileName, with the user and date blocks above it. Of the
    ''' parameters, only fileName and ReportList are used by this code.
    ''' </summary>
    Public Shared Sub WriteHtmlReport(fileName As String, ReportList As List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))), Unmolested As List(Of String), UniclassBefore As Boolean, UniclassAfter As Boolean)

        Dim oHtmlWriter = New ReportWriter(fileName)

        oHtmlWriter.HtmlBegin()
        oHtmlWriter.RenderHeader("Layer Conversion Report")
        oHtmlWriter.BodyBegin()

        oHtmlWriter.RenderH("Top of the morning to you", 1, "center")

        oHtmlWriter.RenderUserSetting()
        oHtmlWriter.RenderDateInfo()

        AddReportList(ReportList, oHtmlWriter)
        oHtmlWriter.BodyEnd()
        oHtmlWriter.HtmlEnd()
    End Sub

    ''' <summary>
    ''' Each item nests two pairs: Item.Key holds (old name, new name) and Item.Value holds (process
    ''' label, success flag). These fill the four columns in that order.
    ''' </summary>
    Public Shared Sub AddReportList(ReportList As List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))), oHtmlWriter As ReportWriter)
        If Not oHtmlWriter Is Nothing Then
            oHtmlWriter.RenderHr()
            oHtmlWriter.RenderBr()
            oHtmlWriter.TableBegin("FullReportList")
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("OriginalLayer", True)
            oHtmlWriter.RenderTd("Updated Layer", True)
            oHtmlWriter.RenderTd("Process", True)
            oHtmlWriter.RenderTd("Success", True, "center")
            oHtmlWriter.TrEnd()
            For Each Item In ReportList
                Dim oldLayer As String = Item.Key.Key
                ' An empty old name is shown as "n/a", so a layer with no original still has a
                ' filled cell.
                If oldLayer = "" Then oldLayer = "n/a"
                Dim newLayer As String = Item.Key.Value
                Dim process As String = Item.Value.Key
                Dim isSuccess As Boolean = Item.Value.Value

                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(oldLayer)
                oHtmlWriter.RenderTd(newLayer)
                oHtmlWriter.RenderTd(process)
                oHtmlWriter.RenderTd(isSuccess)
                oHtmlWriter.TrEnd()
            Next
            oHtmlWriter.TableEnd()
            oHtmlWriter.RenderBr()
        End If

    End Sub

    Sub AddUnMolested(unmolested As List(Of String))

    End Sub
    ''' <summary>
    ''' An instance method, unlike the Shared report methods, so it needs a PrirorexReports object.
    ''' It writes a one-column table with one row per name in listoflayers, in list order.
    ''' </summary>
    Public Sub AppendReport(listoflayers As List(Of String), oHtmlWriter As ReportWriter)

        If oHtmlWriter Is Nothing = False Then
            oHtmlWriter.RenderHr()
            Dim heading As String = "AAAAAAAAAAAAAAAAAAAAA "
            oHtmlWriter.RenderLine(heading, False)
            oHtmlWriter.RenderLine("bbbbbbbbbbbbbbbbbbbbbbb", False)
            oHtmlWriter.RenderLine("cccccccccccccccccccccccc", False)
            oHtmlWriter.RenderLine("dddddddddddddddddddddd", False)
            oHtmlWriter.RenderBr()
            oHtmlWriter.TableBegin("1")
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd("layername", True)
            oHtmlWriter.TrEnd()

            For Each Layer In listoflayers
                oHtmlWriter.TrBegin()
                oHtmlWriter.RenderTd(Layer)
                oHtmlWriter.TrEnd()
            Next
            oHtmlWriter.TableEnd()
            oHtmlWriter.RenderBr()
        End If

    End Sub

End Class
