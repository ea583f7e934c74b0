Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Settings
Imports System.Reflection
Imports System.IO

Imports RALVOTIA.FrontEndGUI
Imports System.Text


''' <summary>
''' Moves layer names, layer properties, layer filters and Civil 3D object default layers from a
''' remote drawing into the active drawing, pairing layers by their handle value. Comma-separated
''' handle tables link them: column 0 holds the handle, and each later column holds that layer's
''' name for one year, at index year − 2014. HandleFile and Add2HandleFile build these tables,
''' CreateArrayFromLayerMappingTable turns one into a String(,), and TableSaysOk,
''' LayerIsFoundInTable and LegacyReplacement query it. Planning functions return OldName:NewName
''' pairs, where an empty old name means create the layer, and ProcessLayers applies them. Each
''' planning call takes earlier results as AlreadyDone, so DoesLayerExist treats planned names as
''' existing. Option Compare Text makes string = and InStr/Replace case-insensitive, except where
''' String.Compare is called with ignoreCase False.
''' </summary>
Module PrirorexModule
    ''' <summary>
    ''' The loop runs from 0 to count inclusive, so the meter advances count + 1 times; the default
    ''' gives 10001 calls.
    ''' </summary>
    Sub ProgressUp(PassPm As ProgressMeter, Optional count As Integer = 10000)
        For i As Integer = 0 To count
            PassPm.MeterProgress()
        Next
    End Sub
    ''' <summary>
    ''' Loads the remote DWG into a separate, empty Database that no editor is attached to, and
    ''' records each of its layers in the handle CSV under the column for SYSATIXYear.
    ''' Add2HandleFile reads and rewrites the whole CSV once per layer, so the cost grows with
    ''' layers times rows.
    ''' </summary>
    Sub HandleFile(HandleFileName As String, RemoteDWGfilename As String, SYSATIXYear As Integer, commas As Integer)
        Using PassDatabase As Database = New Database(False, False)
            PassDatabase.ReadDwgFile(RemoteDWGfilename, IO.FileShare.Read, True, "")
            Using trans As Transaction = PassDatabase.TransactionManager.StartTransaction()
                Dim LayerTable As LayerTable = trans.GetObject(PassDatabase.LayerTableId, OpenMode.ForRead)
                ' The transaction is only read from and is never committed, so disposing it at the
                ' end of the Using block discards nothing of value.
                For Each entry As ObjectId In LayerTable
                    Dim ThisRecord As LayerTableRecord = trans.GetObject(entry, OpenMode.ForRead)
                    Add2HandleFile(HandleFileName, ThisRecord.Handle, ThisRecord.Name, SYSATIXYear, commas)
                Next
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Upserts one layer into the handle CSV. The target column is SYSATIXYear − 2014. For example,
    ''' 2019 gives column 5, which is the 2019 header column because column 0 is HANDLE and 2015 is
    ''' column 1. Every row with the same handle is updated, and a new row is added only if no row
    ''' matched.
    ''' </summary>
    Sub Add2HandleFile(HandleFileName As String, DeclaredHandle As Handle, DeclaredLayerName As String, SYSATIXYear As Integer, Commas As Integer)
        ' The header is written without a line terminator. ReadAllLines then sees it as the single
        ' first line, and WriteAllLines later adds the newline.
        If Not IO.File.Exists(HandleFileName) Then
            Dim fs As FileStream = File.Create(HandleFileName)
            Dim title As Byte() = New UTF8Encoding(True).GetBytes("HANDLE,2015,2016,2017,2018,2019,2020,2021,2022,2023,2024,2025,2026,2027")
            fs.Write(title, 0, title.Length)
            fs.Close()
        End If
        Dim HandleLines() As String = IO.File.ReadAllLines(HandleFileName)
        Dim LineFound As Boolean = False
        For i = 0 To HandleLines.Length - 1
            ' Pads each row until it has at least Commas separators (Commas + 1 fields), so
            ' ReplaceCol and CopyLegacy can reach the year column. With the 13-year header, Commas
            ' = 13 gives 14 fields.
            Do Until HandleLines(i).Split(",").Length - 1 >= Commas
                HandleLines(i) = HandleLines(i) & ","
            Loop
            ' Column 0 is compared whole (compensate False) against the decimal string of the
            ' handle value. The header text HANDLE therefore never matches a layer.
            If FindCol(HandleLines(i), 0, False) = DeclaredHandle.Value.ToString Then
                HandleLines(i) = ReplaceCol(HandleLines(i), SYSATIXYear - 2014, DeclaredLayerName)
                LineFound = True
            End If
        Next
        If Not LineFound Then
            ' ReDim with the old Length as the new upper bound grows the array by exactly one
            ' slot. The new row starts as the handle followed by Commas empty fields, and then the
            ' year column is filled.
            ReDim Preserve HandleLines(HandleLines.Length)
            Dim spacers As String = ""
            For i As Integer = 1 To Commas
                spacers += ","
            Next
            HandleLines(HandleLines.Length - 1) = DeclaredHandle.Value.ToString + spacers
            HandleLines(HandleLines.Length - 1) = ReplaceCol(HandleLines(HandleLines.Length - 1), SYSATIXYear - 2014, DeclaredLayerName)
        End If
        ' Runs after the upsert across all rows, so any row that has a "####LEGACY:" cell gets
        ' that cell copied into the current year column when that column is still empty.
        For i = 0 To HandleLines.Length - 1
            HandleLines(i) = CopyLegacy(HandleLines(i), SYSATIXYear - 2014)
        Next

        ' Rewrites the whole file, including rows that did not change in this call.
        IO.File.WriteAllLines(HandleFileName, HandleLines)
    End Sub

    ''' <summary>
    ''' Returns True for a letter accepted by IsCharAlpha under the same case options, or for an
    ''' ASCII digit (codes 48–57). In VB, And binds tighter than Or, so the two digit bounds are
    ''' tested together. An empty string makes Asc throw, and the Catch turns that into False.
    ''' </summary>
    Public Function IsCharAlphaNumeric(Character As String, Optional ConsiderCase As Boolean = True, Optional UpperCase As Boolean = True) As Boolean
        Try
            If IsCharAlpha(Character, ConsiderCase, UpperCase) Or Asc(Character) > 47 And Asc(Character) < 58 Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Tests one character by its ASCII code. With ConsiderCase False, the character is uppercased
    ''' and must fall in A–Z (65–90). Otherwise UpperCase True allows only A–Z, and UpperCase False
    ''' allows only a–z (97–122). For example, "b" with the defaults gives False, but with
    ''' ConsiderCase False it gives True.
    ''' </summary>
    Public Function IsCharAlpha(Character As String, Optional ConsiderCase As Boolean = True, Optional UpperCase As Boolean = True) As Boolean
        Try
            If Not Len(Character) = 1 Then Return False 'Single Character Checks Only.

            If Not ConsiderCase Then 'Whatever case the letter is in, it'll be accepted as True.
                Character = UCase(Character)
                If Asc(Character) > 64 And Asc(Character) < 91 Then Return True Else Return False
            End If

            If UpperCase Then 'Uppercase check only
                If Asc(Character) > 64 And Asc(Character) < 91 Then Return True Else Return False
            End If

            'Lowercase check only
            If Asc(Character) > 96 And Asc(Character) < 123 Then Return True Else Return False
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Scans data rows from 1 (row 0 is the header) and data columns from 1 (column 0 is the
    ''' handle). A cell matches if its raw text or its GG184 form equals LayerName. The column bound
    ''' stops at UBound − 1, and the Nothing check skips the padding row and column that
    ''' CreateArrayFromLayerMappingTable leaves unfilled at the upper bounds.
    ''' </summary>
    Function LayerIsFoundInTable(LayerName As String, LayerMappingTable As String(,)) As Boolean
        For tableRow As Integer = 1 To UBound(LayerMappingTable)
            For tableCol As Integer = 1 To UBound(LayerMappingTable, 2) - 1
                If Not LayerMappingTable(tableRow, tableCol) Is Nothing Then
                    If LayerMappingTable(tableRow, tableCol) = LayerName Then Return True
                    If ForceStandardLayerName(True, LayerMappingTable(tableRow, tableCol)) = LayerName Then
                        Return True
                    End If
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the table row for the remote layer's handle lists both the remote
    ''' name and the current local name, in raw or GG184 form. For example, a row "123,A,B" with
    ''' remote name B and local name A passes. A handle with no row gives False.
    ''' </summary>
    Public Function TableSaysOk(RemoteHandle As Handle, RemoteLayerName As String, LocalLayerName As String, LayerMappingTable As String(,)) As Boolean
        Dim tablerow As Integer = FindHandleLineNumber(RemoteHandle.Value.ToString, LayerMappingTable)
        Dim MatchNewLayer As Boolean = False
        Dim MatchOldLayer As Boolean = False
        If tablerow = -1 Then Return False
        For MemberInRow As Integer = 1 To UBound(LayerMappingTable, 2) - 1
            Dim FromTable As String = LayerMappingTable(tablerow, MemberInRow)
            ' Converting the table cell lets a table that holds the older Uniclass-style name
            ' still match a drawing whose layer already carries the GG184 name.
            Dim GG184FromTable As String = ForceStandardLayerName(True, FromTable)

            If FromTable = LocalLayerName Or GG184FromTable = LocalLayerName Then MatchNewLayer = True
            If FromTable = RemoteLayerName Or GG184FromTable = RemoteLayerName Then
                MatchOldLayer = True
            End If
        Next
        If MatchNewLayer And MatchOldLayer Then Return True Else Return False

    End Function
    ''' <summary>
    ''' Returns the first row whose column 0 equals the handle string, or −1 if none does. Row 0 is
    ''' skipped as the header. The bound stops at UBound − 1 because the last row of an array from
    ''' CreateArrayFromLayerMappingTable is unfilled padding.
    ''' </summary>
    Function FindHandleLineNumber(HandleAsString As String, MultiStringArrray As String(,)) As Integer
        For tableRow As Integer = 1 To UBound(MultiStringArrray) - 1
            If MultiStringArrray(tableRow, 0).ToString = HandleAsString Then Return tableRow
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Splits on every comma, with no handling of quoted fields. A column past the end gives
    ''' Nothing. For column 0, compensate drops the first character, so "#123" becomes "123" and
    ''' "HANDLE" becomes "ANDLE". Other columns are returned as they are.
    ''' </summary>
    Function FindCol(PassLine As String, ColNum As Integer, Optional compensate As Boolean = True) As String
        Dim workArray() As String = PassLine.Split(",".ToCharArray)
        If ColNum > (workArray.Length - 1) Then Return Nothing
        If ColNum = 0 Then
            If compensate Then Return Mid(workArray(ColNum), 2) Else Return Mid(workArray(ColNum), 1)
        End If
        Return workArray(ColNum)
    End Function

    ''' <summary>
    ''' Parses CSV text, split on Environment.NewLine, into a String(,) whose row 0 is the header
    ''' and whose column 0 is the handle. Any exception gives Nothing, as does a header whose first
    ''' cell does not come out as HANDLE.
    ''' </summary>
    Public Function CreateArrayFromLayerMappingTable(LayerMappingTable As String) As String(,)
        Try

            Dim Lines() As String = LayerMappingTable.Split({Environment.NewLine}, StringSplitOptions.None)
            ' If the header starts with plain HANDLE, dropping its first character gives "ANDLE",
            ' so hashed is False and column 0 is kept whole. A header such as "#HANDLE" gives
            ' hashed True, so one leading character is stripped from column 0 of every row.
            Dim hashed As Boolean = (Not FindCol(Lines(0), 0, True) = "ANDLE") ' this bit is a fudge in case the array does not have a header
            ' The column count comes from the header alone, with empty entries removed. Extra
            ' fields in later rows are ignored, and short rows leave Nothing in the missing cells.
            Dim width As String() = Lines(0).Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            ' Dimensions give upper bounds of Lines.Length and width.Length, one past the last
            ' filled row and column. That padding stays Nothing, and the scanning functions' loop
            ' bounds depend on it.
            Dim MappingArray(Lines.Length, width.Length) As String
            ' Convert comma delimited string to array
            For i As Integer = 0 To UBound(Lines)
                For j As Integer = 0 To UBound(width)
                    MappingArray(i, j) = FindCol(Lines(i), j, hashed)
                Next
            Next
            ' Option Compare Text makes this check case-insensitive, so "handle" is also accepted.
            If Not MappingArray(0, 0) = "HANDLE" Then Return Nothing 'Error avoidance, can only compare using handles
            Return MappingArray
        Catch ex As System.Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the percentage of layers in pDb that have a FileLines row with the same handle and
    ''' the layer's current name in the column for SYSATIXYear. The year arrives as a String and is
    ''' converted implicitly when 2014 is subtracted, so "2019" selects column 5.
    ''' </summary>
    Public Function CalculateSuitabilityPercentage(pDb As Database, SYSATIXYear As String, FileLines() As String) As Integer
        Dim Total As Integer = 0
        Dim Match As Integer = 0
        Using pTx As Transaction = pDb.TransactionManager.StartTransaction
            Dim lt As LayerTable = pTx.GetObject(pDb.LayerTableId, OpenMode.ForRead)
            For Each oid As ObjectId In lt
                Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                Total += 1

                For Each entry As String In FileLines
                    ' Uses And rather than AndAlso, so both FindCol calls always run. A line too
                    ' short to reach the year column gives Nothing and counts as no match. Two
                    ' rows that match the same layer both add to Match.
                    If FindCol(entry, 0, False) = ltr.Handle.Value.ToString And FindCol(entry, SYSATIXYear - 2014) = ltr.Name Then Match += 1
                Next

            Next
        End Using
        ' Dividing Integers with / gives a Double, and CInt rounds half to even. For example, 1
        ' match in 8 layers gives 12.5, which becomes 12.
        Return CInt(Match / Total * 100)
    End Function
    ''' <summary>
    ''' Builds a GG184 name from a Uniclass-style layer name and validates it with LayerIsGG184. The
    ''' result is (True, name) or (False, reason). The name is assembled as first letter, then
    ''' notation, then the text between the last hyphen and the next underscore, then the rest.
    ''' </summary>
    Public Function Convert2GG184(OldLayerName As String, ConsiderCase As Boolean, SkipTableCheck As Boolean) As KeyValuePair(Of Boolean, String)
        Dim xCheck As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.LayerIsUniclass(OldLayerName, ConsiderCase, SkipTableCheck, True)
        If Not xCheck.Key Then Return New KeyValuePair(Of Boolean, String)(False, "Conversion Failure: " + xCheck.Value)

        ' Cuts the old name at its last hyphen. For "R-Pr_20_76_71_91-M_Turnouts", ProcessName is
        ' "-M_Turnouts", idx is 3, NamePart is "Turnouts", and EdgePart is "M" once the hyphen and
        ' underscore are trimmed.
        Dim StartCode As Integer = InStrRev(OldLayerName, "-", -1, CompareMethod.Text)
        Dim ProcessName As String = Mid(OldLayerName, StartCode)
        Dim idx As Integer = InStr(ProcessName, "_", CompareMethod.Text)
        Dim NamePart As String = Mid(ProcessName, idx + 1)
        Dim NotationPart As String = PrirorexUniclassConnect.GetUniclassNotification(OldLayerName, False)
        Dim EdgePart As String = Strings.Left(ProcessName, idx).TrimStart("-").TrimEnd("_")
        Dim newName As String = Nothing

        ' The notation from GetUniclassNotification must split on underscores into 2 to 5 groups.
        ' The first three groups are then joined without separators, so "Pr_20_76_71_91" becomes
        ' "Pr2076".
        Dim NotationGroups() As String = NotationPart.Split({"_"}, StringSplitOptions.None)
        Dim GroupCount As Integer = NotationGroups.Length
        Dim lyrNotation As String = ""
        If GroupCount < 2 Or GroupCount > 5 Then Return New KeyValuePair(Of Boolean, String)(False, "Conversion Failure: Notation Too Long(" & GroupCount & ")")
        For i As Integer = 0 To UBound(NotationGroups)
            lyrNotation += NotationGroups(i)
            ' Stops after index 2, so at most three groups are kept, whatever GroupCount is.
            If i = 2 Then Exit For
        Next

        Dim testLayer As KeyValuePair(Of Boolean, String)
        ' Only the first character of the old name is uppercased and used as the prefix.
        ' Continuing the example, the result is "R-Pr2076-M-Turnouts".
        newName = Strings.Left(OldLayerName, 1).ToUpper + "-" + lyrNotation + "-" + EdgePart + "-" + NamePart
        testLayer = PrirorexUniclassConnect.LayerIsGG184(newName, False, True, True)
        If testLayer.Key Then Return New KeyValuePair(Of Boolean, String)(True, newName)

        Return New KeyValuePair(Of Boolean, String)(False, "Failed with '" + newName + "' - " + testLayer.Value)
    End Function
    ''' <summary>
    ''' Works on the active document in two phases, each inside its own Try so a crash in the first
    ''' phase still lets the second run. The first phase renames every convertible standard layer to
    ''' its GG184 name. The second points the Civil 3D object layer settings at the converted names.
    ''' No return value is assigned, so the function returns Nothing.
    ''' </summary>
    Function MigrateAllLayersToGG184()
        Dim makeChanges As Boolean = False
        Dim c3doc As CivilDocument
        Dim ObjectLayerTypes As Array
        Dim acadDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acadDB As Database
        acadDB = acadDoc.Database
        Dim ed As Editor = acadDoc.Editor

        ' Processing Layers
        Try
            ed.WriteMessage(vbLf + "Processing Layers" & vbCrLf)
            Using pTx As Transaction = acadDoc.Database.TransactionManager.StartTransaction
                Using lt As LayerTable = pTx.GetObject(acadDoc.Database.LayerTableId, OpenMode.ForRead)
                    For Each oid As ObjectId In lt
                        Using ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                            Dim SourceName As String = ltr.Name
                            ' Layers "0" and "Defpoints" are always skipped.
                            If Not SourceName = "0" And Not SourceName = "Defpoints" Then
                                Dim isStd As KeyValuePair(Of Boolean, String) = PrirorexUniclassConnect.IsStandard(False, SourceName, False, True, True)
                                If isStd.Key Then
                                    Dim newKVP As KeyValuePair(Of Boolean, String) = Convert2GG184(SourceName, True, False)
                                    If newKVP.Key Then
                                        Try ' Do Layer Renames
                                            ' The record was opened ForRead and must be upgraded
                                            ' before renaming. A rename that throws, such as one
                                            ' whose name is already taken, is caught per layer, so
                                            ' the remaining layers are still processed.
                                            ltr.UpgradeOpen()
                                            ltr.Name = newKVP.Value
                                            ltr.Description = "GG184:" & ltr.Description
                                            ed.WriteMessage(vbLf & "   Info: " + SourceName + " --> " + newKVP.Value + vbCrLf)
                                            makeChanges = True
                                        Catch
                                            ed.WriteMessage(vbLf & "   ****FAILURE *****: [" & SourceName & "]  could not be processed!" & vbCrLf)
                                        End Try
                                    End If ' GG184 KVP
                                End If ' IsStandard
                            End If
                        End Using
                    Next
                End Using
                ' The transaction is committed only when at least one rename succeeded. Otherwise
                ' disposal aborts it, which also discards the description prefixes.
                If makeChanges Then pTx.Commit()
            End Using
            ed.WriteMessage(vbLf + "Finished Processing Layers" & vbCrLf)

        Catch
            ed.WriteMessage(vbLf + "FAILURE: I CRASHED DURING PROCESSING LAYERS!" &
                            vbCrLf)
        End Try

        ' Processing Object Defaults
        Try
            ' Object default settings are changed on the CivilDocument directly, not through a
            ' transaction opened here.
            makeChanges = False
            ed.WriteMessage(vbLf + "Updating Object Defaults" & vbCrLf)
            c3doc = CivilDocument.GetCivilDocument(acadDB)
            ObjectLayerTypes = System.Enum.GetValues(GetType(SettingsObjectLayerType))
            For Each enumVal As SettingsObjectLayerType In ObjectLayerTypes
                Dim sobj = c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(enumVal).ObjectType.ToString
                Dim curlayer = c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(enumVal).LayerName.ToString
                Dim newKVP As KeyValuePair(Of Boolean, String) = Convert2GG184(curlayer, True, False)
                ' The converted layer must already exist in the real layer table (AlreadyDone is
                ' Nothing). In practice that means the first phase renamed it; a setting whose
                ' layer was never renamed is left as it is.
                If newKVP.Key AndAlso DoesLayerExist(acadDB, newKVP.Value, Nothing) Then
                    Try
                        c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(enumVal).LayerName = newKVP.Value
                        ed.WriteMessage(vbLf & "   Info: " + sobj + " --> " + newKVP.Value + vbCrLf)
                        makeChanges = True
                    Catch
                        ed.WriteMessage(vbLf & "   ****FAILURE *****: [" & sobj & "]  was not be processed!" & vbCrLf)
                    End Try
                End If
            Next
            ed.WriteMessage(vbLf + "Finished Updating Oject Defaults" & vbCrLf)
            ed.WriteMessage(vbLf + "Completed" & vbCrLf)

        Catch
            ed.WriteMessage(vbLf + "FAILURE: I CRASHED DURING PROCESSING OBJECTDEFAULTS!" &
                            vbCrLf)
        End Try

    End Function
    ''' <summary>
    ''' Scores how well the drawing's layers match each year column of the embedded handle table.
    ''' The result is an Integer array indexed like the table columns, so index i is year 2014 + i
    ''' and holds the percentage of this drawing's layers that carry that year's name.
    ''' </summary>
    Function CalculateSYSATIXYears(pDb As Database) As Integer()
        Dim TableLines() As String = My.Resources.SYSATIX_Layer_Handles.Split({Environment.NewLine}, StringSplitOptions.None)
        Dim fields() As String = TableLines(0).Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        ' The array length is fields.Length + 1. With the 14-field header, that gives indices 0 to
        ' 14. Only 1 to 13 are counted, so index 0 and the last index stay 0.
        Dim count(fields.Length) As Integer
        Dim total As Integer = 0

        Using pTx As Transaction = pDb.TransactionManager.StartTransaction
            Dim lt As LayerTable = pTx.GetObject(pDb.LayerTableId, OpenMode.ForRead)
            For Each oid As ObjectId In lt
                Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                total += 1
                ' Row 0 is the header and is skipped. Each row is tested once per year column, so
                ' one layer can add to several years when its name did not change between them.
                For row As Integer = 1 To TableLines.Length - 1
                    For col As Integer = 1 To fields.Length - 1
                        ' Continue For moves to the next column, so a handle mismatch is re-tested
                        ' for each column before the next row is reached.
                        If Not ltr.Handle.Value.ToString = FindCol(TableLines(row), 0, False) Then Continue For
                        If Not ltr.Name = FindCol(TableLines(row), col, True) Then Continue For
                        count(col) += 1
                    Next
                Next
            Next
        End Using

        For counter As Integer = 0 To count.Length - 1
            ' Turns counts into percentages of all layers, rounding half to even. For example, 30
            ' of 120 layers gives 25.
            count(counter) = CInt(count(counter) / total * 100)
        Next
        Return count

    End Function


    Function AddAdditionalCommas(PassLine As String, NumberOfCommas As Integer) As String
    End Function

    ''' <summary>
    ''' Copies a "####LEGACY:" cell into column LastColNumber when that column is empty. If several
    ''' cells carry the prefix, the last one wins. The line must already reach LastColNumber, as
    ''' Add2HandleFile ensures by padding, or the index throws.
    ''' </summary>
    Public Function CopyLegacy(PassLine As String, LastColNumber As Integer) As String
        Dim Columns() As String = Split(PassLine, ",")
        Dim sToCopy As String = Nothing
        For Each Column As String In Columns
            If Strings.Left(Column, 11) = "####LEGACY:" Then sToCopy = Column
        Next
        If Not IsNothing(sToCopy) AndAlso Columns(LastColNumber) = "" Then Columns(LastColNumber) = sToCopy
        CopyLegacy = Join(Columns, ",")
    End Function
    ''' <summary>
    ''' Replaces field ColNum in a comma line, keeping the fields on either side. The appended comma
    ''' guarantees a terminator after the last field. For "123,A,B" and ColNum 1, the first comma is
    ''' at position 4, so PresentStart is 5 and the result is "123,X,B".
    ''' </summary>
    Function ReplaceCol(PassLine As String, ColNum As Integer, ReplacementValue As String) As String
        Dim cArray As String = PassLine + ","
        Dim PreviousStart As Integer = 1
        Dim PresentStart As Integer = 1
        Dim i As Integer
        ' After the loop, PresentStart is the 1-based position where field ColNum begins. When
        ' InStr finds no further comma it returns 0, which resets PresentStart to 1.
        For i = 0 To ColNum - 1
            PreviousStart = PresentStart
            PresentStart = InStr(PresentStart, (cArray), ",", CompareMethod.Text) + 1
        Next

        ' ColNum 0, or a line without enough commas, leaves PresentStart at 1, and the line comes
        ' back unchanged. Column 0 (the handle) is therefore never replaced.
        If PresentStart = 1 Then
            Return PassLine
        ElseIf PresentStart = Len(cArray) Then
            ' The target is the empty field after the final comma of PassLine. For example,
            ' "123,A," with ColNum 2 gives PresentStart 7 = Len("123,A,,"), and the value is
            ' simply appended.
            Return PassLine & ReplacementValue
        Else
            ' Joins the text before the field, the new value, and everything from the field's
            ' closing comma. For "123,A,B" with ColNum 2, Mid starts past the end of PassLine and
            ' returns "", giving "123,A,X".
            Return Strings.Left(PassLine, PresentStart - 1) & ReplacementValue & Mid(PassLine, InStr(PresentStart, cArray, ","))
        End If
    End Function
    ''' <summary>
    ''' Depth-first, pre-order search that compares names without regard to case and returns the
    ''' first filter found, or Nothing. Passing Nothing throws ArgumentNullException, and an empty
    ''' name throws ArgumentException. The name is checked again at each level of recursion.
    ''' </summary>
    Function FindLayerFilter(filter As LayerFilter, name As String) As LayerFilter

        ' Validate the parameters

        If Not filter Is Nothing Then
            If String.IsNullOrEmpty(name) Then
                Throw New ArgumentException("name")
            End If

            ' Return this filter if it's the one we're looking for,
            ' otherwise recurse on any nested filters

            If filter.Name.Equals(name,
                    StringComparison.InvariantCultureIgnoreCase) Then
                Return filter
            Else
                Dim result As LayerFilter = Nothing
                ' Stops at the first nested branch that returns a match, so later siblings are not
                ' searched.
                For Each f As LayerFilter In filter.NestedFilters
                    result = FindLayerFilter(f, name)
                    If Not result Is Nothing Then
                        Exit For
                    End If
                Next
                Return result
            End If
        Else
            Throw New ArgumentNullException("parent")
        End If

    End Function

    ''' <summary>
    ''' Returns the names of every filter below the given one in pre-order (parent before its
    ''' children), excluding the given filter's own name. Duplicate names are kept.
    ''' </summary>
    Function ListOfLayerFilterNames(filter As LayerFilter) As List(Of String)
        Dim MainList As New List(Of String)
        Dim WorkList As New List(Of String)
        For Each f As LayerFilter In filter.NestedFilters
            WorkList.Add(f.Name.ToString)
            If f.NestedFilters.Count > 0 Then
                ' MainList is only a holder for each child's result, which is appended straight
                ' into WorkList.
                MainList = ListOfLayerFilterNames(f)
                WorkList.AddRange(MainList)
            End If
        Next
        Return WorkList
    End Function


    ''' <summary>
    ''' Lists each layer's handle and name in layer table order, inside a read-only transaction that
    ''' is never committed.
    ''' </summary>
    Function DWGLayerNames(PassedCADDb As Database) As List(Of KeyValuePair(Of Handle, String))
        Dim mainList As New List(Of KeyValuePair(Of Handle, String))
        Using pTx As Transaction = PassedCADDb.TransactionManager.StartTransaction
            Dim lt As LayerTable = pTx.GetObject(PassedCADDb.LayerTableId, OpenMode.ForRead)
            For Each oid As ObjectId In lt
                Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                mainList.Add(New KeyValuePair(Of Handle, String)(ltr.Handle, ltr.Name))
            Next
        End Using
        Return mainList
    End Function

    ''' <summary>
    ''' Returns the id of the layer with this name, or Nothing, which becomes ObjectId.Null. Has is
    ''' checked first so that an absent name skips the enumeration. The = comparison is
    ''' case-insensitive under Option Compare Text.
    ''' </summary>
    Function GetLayerObjectId(AcadDB As Database, LayerName As String) As ObjectId
        Dim layerList As New List(Of TransposedLayer)
        Using pTx As Transaction = AcadDB.TransactionManager.StartTransaction
            Dim lt As LayerTable = pTx.GetObject(AcadDB.LayerTableId, OpenMode.ForRead)
            If lt.Has(LayerName) Then
                For Each oid As ObjectId In lt
                    Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                    ' Returning inside the Using disposes the read-only transaction without
                    ' committing it.
                    If ltr.Name = LayerName Then Return ltr.ObjectId
                Next
            End If
        End Using
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the GG184 form only when gg184 is True, LayerIsUniclass accepts the name and
    ''' Convert2GG184 succeeds. Every other case returns LayerName unchanged, so callers can always
    ''' compare the result directly.
    ''' </summary>
    Function ForceStandardLayerName(gg184 As Boolean, LayerName As String) As String
        Dim outLayer = LayerName
        If gg184 And PrirorexUniclassConnect.LayerIsUniclass(LayerName, True, True, False).Key Then
            Dim testLayer As KeyValuePair(Of Boolean, String) = Convert2GG184(LayerName, True, False)
            If testLayer.Key Then outLayer = testLayer.Value

        End If
        Return outLayer
    End Function

    ''' <summary>
    ''' Takes a snapshot of every layer as a TransposedLayer, including the linetype name looked up
    ''' from the linetype record. An exception ends the scan silently and returns the layers
    ''' gathered up to that point.
    ''' </summary>
    Function DWGLayerClass(PassedCADDb As Database, GG184 As Boolean) As List(Of TransposedLayer)
        Dim layerList As New List(Of TransposedLayer)

        Try
            Using pTx As Transaction = PassedCADDb.TransactionManager.StartTransaction
                Dim lt As LayerTable = pTx.GetObject(PassedCADDb.LayerTableId, OpenMode.ForRead)
                For Each oid As ObjectId In lt
                    Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)

                    Dim LayerName As String = ltr.Name
                    ' Two specific source names are replaced by fixed names before the snapshot,
                    ' so later name comparisons see the replacements rather than the stored names.
                    If (LayerName = "C-Zz8085ee-Outline") Then LayerName = "C-Zz8085-M-2DTree_Outline"
                    If (LayerName = "C-Zz8085ee-Hatch") Then LayerName = "C-Zz8085-M-2DTree_Hatch"
                    Dim ltyr As LinetypeTableRecord = pTx.GetObject(ltr.LinetypeObjectId, OpenMode.ForRead)
                    layerList.Add(New TransposedLayer(ltr.Handle, LayerName, ltyr.Name, ltr.Color,
                                                       ltr.LineWeight,
                                                       ltr.Transparency,
                                                       ltr.IsPlottable,
                                                       ltr.IsFrozen,
                                                       ltr.IsOff,
                                                       ltr.IsLocked,
                                                       ltr.ViewportVisibilityDefault))
                Next
            End Using
        Catch
        End Try
        Return layerList
    End Function
    ''' <summary>
    ''' Copies the remote layer's properties onto LocalLayer, one property per module-level flag
    ''' (pColour, pLineWeight and so on). LocalLayer must already be open for write; ProcessLayers
    ''' passes newly created or upgraded records. Returns "OK" or a message describing the linetype
    ''' problem.
    ''' </summary>
    Function UpdateLayerProperties(ByRef CurrentDb As Database, ByRef CurrentTransaction As Transaction, ByRef LocalLayer As LayerTableRecord, RemoteLayer As TransposedLayer) As String
        Dim problem As String = "OK"
        If pColour Then LocalLayer.Color = RemoteLayer.Colour
        If pLineWeight Then LocalLayer.LineWeight = RemoteLayer.LineWeight
        If pTranparency Then LocalLayer.Transparency = RemoteLayer.Transparency
        ' A linetype is applied only when a record with that name already exists in the local
        ' linetype table; nothing is loaded here. Exceptions in this section are swallowed,
        ' leaving the message as it was.
        If pLineType Then 'question of loading lineTypes
            Try
                Using tryLineTypeRec As LinetypeTableRecord = CurrentTransaction.GetObject(LocalLayer.LinetypeObjectId, OpenMode.ForRead)
                    Dim oldName As String = tryLineTypeRec.Name
                    ' When the names already match, the linetype section is skipped, so no lookup
                    ' or message happens.
                    If Not oldName = RemoteLayer.LineTypeName Then
                        Using LineTypeTable As LinetypeTable = CurrentTransaction.GetObject(CurrentDb.LinetypeTableId, OpenMode.ForRead)
                            '  Check to see if LT is loaded
                            If Not LineTypeTable.Has(RemoteLayer.LineTypeName) Then
                                ' When the linetype is absent, the Else branch below sets its own
                                ' message afterwards and replaces this one, so that later text is
                                ' what gets returned.
                                If Not pLoadLineTypes Then problem = "Layer: '" & RemoteLayer.Name & "' did not set linetype '" & RemoteLayer.LineTypeName & "'"
                            End If
                            ' Walks the table to get the ObjectId of the record whose name
                            ' matches, comparing without regard to case, and stops at the first
                            ' match.
                            If LineTypeTable.Has(RemoteLayer.LineTypeName) Then
                                For Each ltObjectId As ObjectId In LineTypeTable
                                    Using ltr As LinetypeTableRecord = CurrentTransaction.GetObject(ltObjectId, OpenMode.ForRead)
                                        If ltr.Name = RemoteLayer.LineTypeName Then
                                            LocalLayer.LinetypeObjectId = ltr.ObjectId
                                            Exit For
                                        End If
                                    End Using
                                Next
                            Else
                                problem = "Layer: '" & RemoteLayer.Name & "' could not set linetype '" & RemoteLayer.LineTypeName & "' the request to import failed."
                            End If
                        End Using

                    End If
                End Using
            Catch
            End Try
        End If
        ' These flags are applied after the linetype step, so a linetype failure does not stop
        ' them from being set.
        If pPlot Then LocalLayer.IsPlottable = RemoteLayer.Plotable
        If playOn Then LocalLayer.IsOff = RemoteLayer.SwitchedOff
        If pLayLock Then LocalLayer.IsLocked = RemoteLayer.Locked
        If pFreeze Then LocalLayer.IsFrozen = RemoteLayer.Frozen
        If pVPFreeze Then LocalLayer.ViewportVisibilityDefault = RemoteLayer.NewVPFreeze
        UpdateLayerProperties = problem
    End Function
    ''' <summary>
    ''' Pairs each Civil 3D object layer setting type with the local layer name and the remote layer
    ''' name, in SettingsObjectLayerType enum order. Each xObjectDefault is built from the object
    ''' type name, the local layer, the remote layer and False. An exception outside the per-type
    ''' Try blocks writes a failure message and returns Nothing.
    ''' </summary>
    Function ObjectLayerNames(LocalDB As Database, RemoteDB As Database, PassED As Editor, GG184 As Boolean) As List(Of xObjectDefault)

        Dim xRemoteC3doc As CivilDocument = CivilDocument.GetCivilDocument(RemoteDB)
        Dim xLocalC3doc As CivilDocument = CivilDocument.GetCivilDocument(LocalDB)
        Try
            Dim xObjectlist As New List(Of xObjectDefault)

            Using TransactionRemote As Transaction = RemoteDB.TransactionManager.StartTransaction
                Using TransactionLocal As Transaction = LocalDB.TransactionManager.StartTransaction
                    Dim ObjectLayerTypes As Array
                    Dim localLayername As String
                    Dim RemoteLayerName As String
                    Dim robjectDefault As String
                    ObjectLayerTypes = System.Enum.GetValues(GetType(SettingsObjectLayerType))

                    localLayername = ""
                    RemoteLayerName = ""
                    robjectDefault = ""
                    ' Each enum value is handled separately, so one type that cannot be read does
                    ' not stop the others.
                    For Each t As SettingsObjectLayerType In ObjectLayerTypes
                        Try
                            localLayername = xLocalC3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).LayerName.ToString
                            RemoteLayerName = xRemoteC3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).LayerName.ToString
                            ' One fixed remote name is rewritten to its GG184 form only when GG184
                            ' is requested.
                            If RemoteLayerName = "R-Pr_20_76_71_91-M_Turnouts" And GG184 Then
                                RemoteLayerName = "R-Pr2076-M-Turnouts"
                            End If
                        Catch
                            ' If either document's setting cannot be read, both names are blanked
                            ' for this type.
                            localLayername = ""
                            RemoteLayerName = ""
                            PassED.WriteMessage(vbLf &
                   "Info: target is missing: '" & t.ToString & "' object default.")
                        End Try

                        Try
                            ' The object type name is read from the remote document. If that
                            ' fails, the enum name is used instead. The Intersection and
                            ' IntersectionLabeling types then get a fixed remote layer chosen by
                            ' GG184, and any other type gets local layer "0".
                            robjectDefault = xRemoteC3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).ObjectType.ToString

                        Catch
                            'Resolve known Missing Object Default Types for older code. In this case the enum name is the object default type.
                            robjectDefault = t.ToString
                            If robjectDefault = "Intersection" Then
                                PassED.WriteMessage(vbLf &
                   "Info: hardcoding 'Intersection' object default.")
                                RemoteLayerName = If(GG184, "C-SL8035-M-JunctionWizardJunctions", "C-SL_80_35_44-M_JunctionWizardJunctions")

                            ElseIf robjectDefault = "IntersectionLabeling" Then
                                PassED.WriteMessage(vbLf &
                   "Info: hardcoding 'IntersectionLabeling' object default.")
                                RemoteLayerName = If(GG184, "C-SL8035-T-JunctionWizardLabels", "C-SL_80_35_44-T_JunctionWizardLabels")

                            Else
                                localLayername = "0"
                                PassED.WriteMessage(vbLf &
                   "Info: missing target set to 'Layer 0' !!!")
                            End If

                        End Try
                        ' An entry is added for every enum value, including those whose names were
                        ' blanked or defaulted above.
                        xObjectlist.Add(New xObjectDefault(robjectDefault, localLayername, RemoteLayerName, False))
                    Next
                End Using
            End Using
            Return xObjectlist
        Catch ex As System.Exception
            PassED.WriteMessage(vbLf &
                "Failed: target Object list was NOT created")
        End Try
    End Function

    ''' <summary>
    ''' Looks only at Keys (old names). A Nothing list gives False, and the = comparison ignores
    ''' case.
    ''' </summary>
    Function HasOldLayerBeenProcessed(LayerName As String, AlreadyDone As List(Of KeyValuePair(Of String, String))) As Boolean
        If Not IsNothing(AlreadyDone) Then
            For Each kvp In AlreadyDone
                If kvp.Key = LayerName Then Return True
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Counts a name as existing when it is either planned as a new name (a Value in AlreadyDone)
    ''' or present in the layer table. The AlreadyDone check ignores case even when CaseSensitive is
    ''' True.
    ''' </summary>
    Function DoesLayerExist(PassedCADDb As Database, LayerName As String, AlreadyDone As List(Of KeyValuePair(Of String, String)), Optional CaseSensitive As Boolean = False) As Boolean
        If Not IsNothing(AlreadyDone) Then
            For Each kvp As KeyValuePair(Of String, String) In AlreadyDone
                If kvp.Value = LayerName Then Return True
            Next
        End If
        Using pTx As Transaction = PassedCADDb.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(PassedCADDb.LayerTableId, OpenMode.ForRead)
                ' With CaseSensitive, String.Compare with ignoreCase False requires an exact
                ' match, so "ABC" is not found when only "abc" exists.
                If CaseSensitive Then
                    For Each oid As ObjectId In lt
                        Using ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                            If String.Compare(ltr.Name, LayerName, False) = 0 Then
                                Return True
                            End If
                        End Using
                    Next
                Else ' Case doesn't matter
                    Return lt.Has(LayerName)

                End If
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Removes local nested filters whose names are absent from RemoteFilterCollection at the same
    ''' depth, when AllowDelete permits, and counts each removal in dCounter. A filter that does
    ''' match recurses into its children, so deletion follows the remote tree level by level.
    ''' </summary>
    Sub DeleteFilterTree(ByRef LocalTree As LayerFilterTree, ByRef LocalLF As LayerFilter, ByRef RemoteFilterCollection As LayerFilterCollection, ByRef dCounter As Integer)
        ' Iterates over a ToList copy, because removing from NestedFilters while enumerating it
        ' directly would break the enumeration.
        For Each LocalNestedFilter As LayerFilter In LocalLF.NestedFilters.Cast(Of LayerFilter).ToList()
            Dim pass As Boolean = False
            For Each RemoteNetstedFilter As LayerFilter In RemoteFilterCollection
                If LocalNestedFilter.Name = RemoteNetstedFilter.Name Then
                    pass = True
                    If LocalNestedFilter.NestedFilters.Count > 0 Then
                        DeleteFilterTree(LocalTree, LocalNestedFilter, RemoteNetstedFilter.NestedFilters, dCounter)
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            Next
            ' Removing a filter also removes everything nested under it, and only the removed
            ' filter itself is counted.
            If Not pass Then
                If LocalNestedFilter.AllowDelete Then
                    LocalLF.NestedFilters.Remove(LocalNestedFilter)
                    dCounter += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes the local tree follow the remote one by name, level by level. A matching filter gets
    ''' the remote FilterExpression unless the local one is an ID (group) filter. A missing remote
    ''' filter is created, but only if it is not an ID filter. uCounter counts both updates and
    ''' additions.
    ''' </summary>
    Sub UpdateFilterTree(ByRef LocalTree As LayerFilterTree, ByRef LocalLF As LayerFilter, ByRef RemoteFilterCollection As LayerFilterCollection, ByRef uCounter As Integer)
        For Each RemoteNetstedFilter As LayerFilter In RemoteFilterCollection
            Dim pass As Boolean = False
            ' Only the first local filter with the same name is updated; Exit For ends the search
            ' in both branches.
            For Each LocalNestedFilter As LayerFilter In LocalLF.NestedFilters
                If LocalNestedFilter.Name = RemoteNetstedFilter.Name Then
                    pass = True
                    If Not LocalNestedFilter.IsIdFilter Then
                        LocalNestedFilter.FilterExpression = RemoteNetstedFilter.FilterExpression
                        uCounter += 1
                    End If
                    If RemoteNetstedFilter.NestedFilters.Count > 0 Then
                        UpdateFilterTree(LocalTree, LocalNestedFilter, RemoteNetstedFilter.NestedFilters, uCounter)
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            Next
            If Not pass Then
                ' Group filters that exist only remotely are never created, so their children are
                ' not copied either.
                If Not RemoteNetstedFilter.IsIdFilter Then
                    ' The new filter is attached before recursion, so its children are added under
                    ' it.
                    Dim newFilter As LayerFilter = New LayerFilter()
                    newFilter.Name = RemoteNetstedFilter.Name
                    newFilter.FilterExpression = RemoteNetstedFilter.FilterExpression
                    LocalLF.NestedFilters.Add(newFilter)
                    uCounter += 1
                    If RemoteNetstedFilter.NestedFilters.Count > 0 Then
                        UpdateFilterTree(LocalTree, newFilter, RemoteNetstedFilter.NestedFilters, uCounter)
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True when no entity in the drawing is on ProposedLayer. Layers "0" and "Defpoints"
    ''' always return False, as does any exception. DXF group code 8 in the selection filter matches
    ''' the layer name.
    ''' </summary>
    Function CanIPurge(LocalDoc As Document, acadDB As Database, ProposedLayer As String) As Boolean
        Try
            Using pTX As Transaction = acadDB.TransactionManager.StartTransaction
                If Not ProposedLayer = "0" And Not ProposedLayer = "Defpoints" Then
                    Dim selList(0) As TypedValue
                    selList(0) = New TypedValue(8, ProposedLayer)
                    Dim sf As SelectionFilter = New SelectionFilter(selList)
                    Dim result As PromptSelectionResult = LocalDoc.Editor.SelectAll(sf)

                    ' SelectAll returns a non-OK status when nothing matches, and that case falls
                    ' through to True.
                    If result.Status = PromptStatus.OK AndAlso result.Value.GetObjectIds.Length > 0 Then
                        Return False
                    End If

                Else : Return False
                End If
            End Using
            Return True
        Catch

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Erases the named layer record and commits. It returns True even when the layer does not
    ''' exist or is "0" or "Defpoints", because makeChanges starts True and is never cleared. Only
    ''' an AutoCAD runtime exception gives False; other exception types propagate.
    ''' </summary>
    Function PurgeLayer(LocalDoc As Document, acadDB As Database, ProposedLayer As String) As Boolean
        Try
            Dim makeChanges As Boolean = True


            If Not ProposedLayer = "0" And Not ProposedLayer = "Defpoints" Then
                Using pTx As Transaction = acadDB.TransactionManager.StartTransaction
                    ' Erase(True) needs the record open for write, and the table is opened for
                    ' write as well.
                    Using lt As LayerTable = pTx.GetObject(acadDB.LayerTableId, OpenMode.ForWrite)
                        If lt.Has(ProposedLayer) Then
                            Dim ltID As ObjectId = lt(ProposedLayer)
                            Using ltr As LayerTableRecord = pTx.GetObject(ltID, OpenMode.ForWrite)
                                ltr.Erase(True)
                            End Using
                        End If
                    End Using
                    If makeChanges Then pTx.Commit()

                End Using
            End If
            Return makeChanges
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False

        End Try
    End Function


    Function UpdateLayerOfObjects(acadDB As Database, c3doc As CivilDocument, OriginalLayerName As String, NewLayerName As String) As Integer
        Return Nothing

    End Function
    ''' <summary>
    ''' Writes one message per type in the executing assembly and returns Nothing; no settings are
    ''' changed.
    ''' </summary>
    Function ChangeLayersInCivil3DSettings(LocalDoc As Document, CivilDoc As CivilDocument)
        Dim AssemblyTypes() As Type = Assembly.GetExecutingAssembly.GetTypes
        For Each AssemblyType As Type In AssemblyTypes
            LocalDoc.Editor.WriteMessage("Info: Type " & AssemblyType.Name & "' " & vbCrLf)
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Exact comparison against raw table cells from row 1 and column 1 to the upper bounds, with
    ''' no GG184 conversion, unlike LayerIsFoundInTable.
    ''' </summary>
    Function DoesLayerExistInMappingTable(LTA As String(,), LayerName As String) As Boolean
        For r As Integer = 1 To UBound(LTA)
            For c As Integer = 1 To UBound(LTA, 2)
                If LayerName = LTA(r, c) Then Return True
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Proposes renames for layers that nothing else has touched, by substituting an object
    ''' default's new layer name for its old name inside the layer name. For example, old "C-Road",
    ''' new "C-Rd" and layer "C-Road-Labels" give "C-Rd-Labels". The first object default that
    ''' qualifies wins for each layer.
    ''' </summary>
    Function UpdateLayersThatHaveBeenModified(LocalDoc As Document, LayerMappingTable As String(,), UnmolestedLayerNames As List(Of String),
                           ObjectLayerUpdates As List(Of xObjectDefault),
                                              Optional AlreadyDone As List(Of KeyValuePair(Of String, String)) = Nothing
                                              ) As List(Of KeyValuePair(Of String, String))

        ' structure of list: OldLayerName:NewLayerName
        Dim outList As New List(Of KeyValuePair(Of String, String))


        ' Will use the xObjectDefault list because of the Change layer aspect.
        Using pTx As Transaction = LocalDoc.Database.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(LocalDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each oid As ObjectId In lt
                    Using ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                        ' Only names in UnmolestedLayerNames that the mapping table does not
                        ' already control are considered.
                        If UnmolestedLayerNames.Contains(ltr.Name) Then
                            If Not DoesLayerExistInMappingTable(LayerMappingTable, ltr.Name) Then
                                For Each ODL As xObjectDefault In ObjectLayerUpdates
                                    If Not ODL.OldLayer = ODL.NewLayer Then
                                        ' InStr returns an Integer position, which And combines
                                        ' bitwise with the Boolean (True is −1). Any nonzero
                                        ' position together with a differing name therefore counts
                                        ' as True, and a zero position counts as False.
                                        If InStr(ltr.Name, ODL.OldLayer, CompareMethod.Text) And Not ltr.Name = ODL.OldLayer Then
                                            ' Check to see if I can create the new layer name
                                            Dim possibleNewLayer As String = Replace(ltr.Name, ODL.OldLayer, ODL.NewLayer, 1, -1, CompareMethod.Text)
                                            'Is there already a layer mapped to that name
                                            If DoesLayerExistInMappingTable(LayerMappingTable, possibleNewLayer) Then
                                            ElseIf DoesLayerExist(LocalDoc.Database, possibleNewLayer, AlreadyDone) Then
                                            ElseIf DoesLayerExist(LocalDoc.Database, ODL.OldLayer, Nothing) Then
                                                'Need to add layer change to list
                                                outList.Add(New KeyValuePair(Of String, String)(ltr.Name, possibleNewLayer))

                                                ' Reached only when the proposed name is neither in
                                                ' the mapping table nor an existing or planned
                                                ' layer, and the old default layer still exists. The
                                                ' empty branches above move on to the next object
                                                ' default without proposing anything.
                                                Exit For 'Go to next layer
                                            End If
                                        End If ' Check if contains OBJECTDEFAULT layer
                                    End If ' Check to see if needing to change OBJDEF
                                Next 'Get next Object layer update
                            End If ' Check to see if layer does not exist in mapping table
                        End If ' Only look at objects that are not going to be molested
                    End Using
                Next 'Get next layer
            End Using
        End Using


        Return outList
    End Function


    ''' <summary>
    ''' Moves each entity to its target layer inside one transaction and records per item whether
    ''' the assignment threw. An id that is not an Entity fails the cast and is recorded as False.
    ''' The single Commit keeps every assignment that succeeded, even when others failed.
    ''' </summary>
    Function RatifyEnititychanges(LocalDoc As Document, ItemsToChange As List(Of KeyValuePair(Of ObjectId, String))) As List(Of KeyValuePair(Of ObjectId, KeyValuePair(Of String, Boolean)))
        Dim outlist As New List(Of KeyValuePair(Of ObjectId, KeyValuePair(Of String, Boolean)))

        Using pTx As Transaction = LocalDoc.Database.TransactionManager.StartTransaction
            For Each itchange As KeyValuePair(Of ObjectId, String) In ItemsToChange
                Dim changeSucceeded As Boolean = False
                Try
                    CType(pTx.GetObject(itchange.Key, OpenMode.ForWrite), Entity).Layer = itchange.Value
                    changeSucceeded = True
                Catch
                    changeSucceeded = False
                End Try
                Dim insertKVP As New KeyValuePair(Of String, Boolean)(itchange.Value, changeSucceeded)
                outlist.Add(New KeyValuePair(Of ObjectId, KeyValuePair(Of String, Boolean))(itchange.Key, insertKVP))
            Next
            pTx.Commit()
            Return outlist
        End Using

    End Function

    ''' <summary>
    ''' For each object default whose layer changes, selects every entity on the old layer and pairs
    ''' it with the new layer. The old layer must still be unmolested and not "0" or "Defpoints". An
    ''' entity on a layer shared by several defaults appears once per default, and
    ''' RatifyEnititychanges applies them in list order.
    ''' </summary>
    Function FindEntitiesThatMatchOldObjectdefaults(LocalDoc As Document, ObjectLayerUpdates As List(Of xObjectDefault), UnmolestedLayerNames As List(Of String)) As List(Of KeyValuePair(Of ObjectId, String))
        Dim ResultObjectList As New List(Of KeyValuePair(Of ObjectId, String))
        Using pTx As Transaction = LocalDoc.Database.TransactionManager.StartTransaction
            For Each LayerTranslation As xObjectDefault In ObjectLayerUpdates
                If Not LayerTranslation.OldLayer = LayerTranslation.NewLayer _
                    AndAlso (UnmolestedLayerNames.Contains(LayerTranslation.OldLayer) _
                    And Not LayerTranslation.OldLayer = "0" _
                    And Not LayerTranslation.OldLayer = "Defpoints") Then
                    Dim selList(0) As TypedValue
                    selList(0) = New TypedValue(8, LayerTranslation.OldLayer)
                    Dim sf As SelectionFilter = New SelectionFilter(selList)
                    Dim result As PromptSelectionResult = LocalDoc.Editor.SelectAll(sf)

                    ' A selection with no matches returns a non-OK status and adds nothing.
                    If result.Status = PromptStatus.OK Then
                        For Each xid As ObjectId In result.Value.GetObjectIds
                            ResultObjectList.Add(New KeyValuePair(Of ObjectId, String)(xid, LayerTranslation.NewLayer))
                        Next
                    End If

                End If ' Check to see if layers should be changed
            Next 'Look at next change item
        End Using
        Return ResultObjectList
    End Function

    ''' <summary>
    ''' Returns the names of layers that do not appear in the processed list. The comparison uses
    ''' the old name (Key) when ProcessByOld is set, and the new name (Value) otherwise.
    ''' </summary>
    Function FindUnmolestedLayerNames(LocalDoc As Document, Listofprocessedlayers As List(Of KeyValuePair(Of String, String)),
                                      ProcessByOld As Boolean
                                      ) As List(Of String)
        Dim result As New List(Of String)
        Using pTx As Transaction = LocalDoc.Database.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(LocalDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each oid As ObjectId In lt
                    Using ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                        Dim Unmolested As Boolean = False
                        For Each processed As KeyValuePair(Of String, String) In Listofprocessedlayers
                            ' Not binds tighter than And, and And tighter than Or, so this reads
                            ' (Not ProcessByOld And name = Value) Or (ProcessByOld And name =
                            ' Key). The flag named Unmolested is set when the name is found, and
                            ' found names are left out.
                            If Not ProcessByOld And ltr.Name = processed.Value Or ProcessByOld And ltr.Name = processed.Key Then Unmolested = True
                        Next
                        If Not Unmolested Then result.Add(ltr.Name)

                    End Using
                Next
            End Using
        End Using
        Return result
    End Function

    ' Function to count the number of layers that match the mapping table.
    Function PrecountTableMatches(AcadDoc As Document, LTA As String(,)) As Integer
        ' Each layer counts at most once, and LayerIsFoundInTable also accepts the GG184 form of
        ' table names.
        Dim totalCounter As Integer = 0

        Using pTx As Transaction = AcadDoc.Database.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(AcadDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each oid As ObjectId In lt
                    Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                    If LayerIsFoundInTable(ltr.Name, LTA) Then totalCounter += 1
                Next
            End Using
        End Using
        Return totalCounter
    End Function
    ''' <summary>
    ''' Counts the layers that IsStandard accepts, passing GG184 through as its first argument.
    ''' </summary>
    Function QuickStandardCheck(AcadDB As Database, Optional GG184 As Boolean = False) As Integer
        Dim Total As Integer = 0
        Using pTx As Transaction = AcadDB.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(AcadDB.LayerTableId, OpenMode.ForRead)
                For Each oid As ObjectId In lt
                    Dim ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                    If PrirorexUniclassConnect.IsStandard(GG184, ltr.Name, False, True, True).Key Then Total += 1
                Next

            End Using
        End Using
        Return Total
    End Function
    ''' <summary>
    ''' Finds the first table row with a cell equal to LayerName and returns (LayerName, legacy
    ''' name) built from that row's "####LEGACY:" cell. The text after the 11-character prefix gets
    ''' "Legacy" appended and is then converted to GG184 when requested. With no matching row or no
    ''' legacy cell, the result is the default pair, with Nothing in both parts.
    ''' </summary>
    Function LegacyReplacement(AcadDoc As Document, LayerName As String, LayerMappingTable As String(,), GG184 As Boolean) As KeyValuePair(Of String, String)
        Dim Matched As Boolean = False
        For row As Integer = 1 To UBound(LayerMappingTable) - 1
            For col As Integer = 1 To UBound(LayerMappingTable, 2) - 1
                If LayerMappingTable(row, col) = LayerName Then
                    Matched = True
                    ' The legacy search scans the whole matched row, including the padding column,
                    ' regardless of which cell matched.
                    For LegacyCol As Integer = 1 To UBound(LayerMappingTable, 2)
                        If Strings.Left(LayerMappingTable(row, LegacyCol), 11) = "####LEGACY:" Then
                            Dim LegacyName As String = ForceStandardLayerName(GG184, Mid(LayerMappingTable(row, LegacyCol), 12) + "Legacy")
                            Return New KeyValuePair(Of String, String)(LayerName, LegacyName)
                        End If
                    Next
                    Exit For ' Need to exit if comparison level has match to reduce number to legacy codes
                End If
            Next
            If Matched Then Exit For ' Need to exit if we have a match to reduce number to legacy codes.
        Next
        ' Reached when no row matched, or when the matched row had no legacy cell.
        Return Nothing

    End Function
    ''' <summary>
    ''' Proposes renaming a local layer to the remote layer that shares its handle. The mapping
    ''' table row for that handle must list both names, the names must differ in exact case, and the
    ''' remote name must not already exist or be planned (AlreadyDone). Failures are added to
    ''' FrontEndGUI.ListOfErrors and written to the editor.
    ''' </summary>
    Function ChangeLayersThatMatch(AcadDoc As Document, LTA As String(,), RemoteLayerT As List(Of TransposedLayer), GG184 As Boolean, Optional AlreadyDone As List(Of KeyValuePair(Of String, String)) = Nothing) As List(Of KeyValuePair(Of String, String))
        ' structure of list: OldLayerName:NewLayerName
        Dim outList As New List(Of KeyValuePair(Of String, String))
        Using pTx As Transaction = AcadDoc.Database.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(AcadDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each oid As ObjectId In lt
                    Using ltr As LayerTableRecord = pTx.GetObject(oid, OpenMode.ForRead)
                        Dim RecentName As String = ltr.Name
                        If Not RecentName = "0" And Not RecentName = "Defpoints" Then
                            For Each LayerDefinition As TransposedLayer In RemoteLayerT
                                'Check to see if they are both non-standard
                                If LayerDefinition.Handle = ltr.Handle Then
                                    Dim ProposedName As String = LayerDefinition.Name
                                    Try
                                        ' String.Compare with ignoreCase False treats a case-only
                                        ' difference as a real difference. A layer whose name
                                        ' differs only by case still gets a rename proposed,
                                        ' because the existence check below is also exact-case.
                                        If TableSaysOk(LayerDefinition.Handle, LayerDefinition.Name, RecentName, LTA) _
                                        AndAlso Not String.Compare(LayerDefinition.Name, ltr.Name, False) = 0 Then
                                            If DoesLayerExist(AcadDoc.Database, ProposedName, AlreadyDone, True) _
                                            Then
                                            Else : outList.Add(New KeyValuePair(Of String, String)(RecentName, ProposedName))
                                            End If
                                        End If
                                        ' Handles are unique, so scanning the remote list stops
                                        ' after the first layer with the same handle, whether or
                                        ' not a rename was proposed.
                                        Exit For

                                    Catch
                                        FrontEndGUI.ListOfErrors.Add("Failed to rename layer [" & LayerDefinition.Name & "]")
                                        AcadDoc.Editor.WriteMessage(vbLf & "Error: Failed to rename layer '" & LayerDefinition.Name & "'")
                                        Exit For
                                    End Try
                                End If
                            Next
                        End If
                    End Using
                Next
            End Using
        End Using
        Return outList
    End Function
    ''' <summary>
    ''' Returns ("", name) for each remote layer whose name neither exists locally nor is planned in
    ''' AlreadyDone. The empty key tells ProcessLayers to create the layer rather than rename one.
    ''' Duplicate remote names would produce duplicate entries.
    ''' </summary>
    Function AddMissingLayers(LocalDoc As Document, TLRL As List(Of TransposedLayer), Optional AlreadyDone As List(Of KeyValuePair(Of String, String)) = Nothing) As List(Of KeyValuePair(Of String, String))
        ' structure of list: OldLayerName:NewLayerName
        Dim outList As New List(Of KeyValuePair(Of String, String))
        Using pTx As Transaction = LocalDoc.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(LocalDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each sourceLayer As TransposedLayer In TLRL
                    Dim pName As String = sourceLayer.Name
                    If Not DoesLayerExist(LocalDoc.Database, pName, AlreadyDone) Then
                        outList.Add(New KeyValuePair(Of String, String)("", pName))
                    End If
                Next
                ' Returning inside the Using blocks disposes the read-only transaction without
                ' committing it.
                Return outList
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns ("", layer) creation entries for object default target layers that neither exist
    ''' locally nor are planned in AlreadyDone. Two defaults that share one missing layer produce
    ''' two entries, because the output list itself is not checked.
    ''' </summary>
    Function AddMissingObjectLayers(LocalDoc As Document, ObjectList As List(Of xObjectDefault), Optional AlreadyDone As List(Of KeyValuePair(Of String, String)) = Nothing) As List(Of KeyValuePair(Of String, String))
        ' structure of list: OldLayerName:NewLayerName
        Dim CurrentLayers As New List(Of String)
        Dim outList As New List(Of KeyValuePair(Of String, String))
        Using pTx As Transaction = LocalDoc.Database.TransactionManager.StartTransaction
            Using lt As LayerTable = pTx.GetObject(LocalDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each olayer As ObjectId In lt
                    Using ltr As LayerTableRecord = pTx.GetObject(olayer, OpenMode.ForRead)
                        CurrentLayers.Add(ltr.Name)
                    End Using
                Next
                ' The end result is that an entry is added exactly when DoesLayerExist reports the
                ' new layer absent.
                For Each xobject As xObjectDefault In ObjectList
                    Dim ExistingLayer As Boolean = False
                    For Each clayer As String In CurrentLayers
                        If Not xobject.NewLayer = clayer Then Exit For
                        ExistingLayer = True
                        Exit For
                    Next

                    If Not ExistingLayer Then
                        If Not DoesLayerExist(LocalDoc.Database, xobject.NewLayer, AlreadyDone) Then
                            outList.Add(New KeyValuePair(Of String, String)("", xobject.NewLayer))
                        End If
                    End If
                Next
            End Using

            Return outList

        End Using


    End Function
    ''' <summary>
    ''' Applies each OldName:NewName pair in its own transaction, so one failure does not undo the
    ''' others. An empty old name creates a layer named by the Value; otherwise the layer whose name
    ''' equals the Key is renamed. Returns each pair with (Action, success). Success is False when
    ''' nothing matched or an exception was caught, and the transaction is then disposed without
    ''' commit.
    ''' </summary>
    Function ProcessLayers(LocalDoc As Document,
                           Action As String,
                           ListOfLayersToRename As List(Of KeyValuePair(Of String, String)),
                           RemoteLayers As List(Of TransposedLayer),
                           UpdateProperties As Boolean) As List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean)))


        Dim outList As New List(Of KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean)))
        ' Rename Layer
        'for each move/rename process the Old layer name to the new layer name
        For Each LayerVariant As KeyValuePair(Of String, String) In ListOfLayersToRename

            Using pTx As Transaction = LocalDoc.Database.TransactionManager.StartTransaction
                Dim changeSucceeded As Boolean = False

                Try
                    Dim manychanges As Boolean = False
                    Using lt As LayerTable = pTx.GetObject(LocalDoc.Database.LayerTableId, OpenMode.ForRead)
                        ' An empty Key is the creation marker produced by AddMissingLayers and
                        ' AddMissingObjectLayers.
                        If LayerVariant.Key = "" Then

                            lt.UpgradeOpen()
                            ' The new record is added to the table and registered with the
                            ' transaction before its properties are copied. Adding a name that
                            ' already exists throws, and the pair is then reported as failed.
                            Dim ltr As New LayerTableRecord()
                            ltr.Name = LayerVariant.Value
                            ltr.Description = "Layer added using SYSATIX Layer Conversion Tool"
                            lt.Add(ltr)
                            pTx.AddNewlyCreatedDBObject(ltr, True)
                            ' Properties come from the remote layer that has the same name as the
                            ' new layer. The message returned by UpdateLayerProperties is not
                            ' kept.
                            If UpdateProperties Then
                                For Each RemoteLayerdef In RemoteLayers
                                    If Not RemoteLayerdef.Name = ltr.Name Then Continue For
                                    UpdateLayerProperties(LocalDoc.Database, pTx, ltr, RemoteLayerdef)
                                Next
                            End If
                            manychanges = True
                        Else
                            For Each pLayerID As ObjectId In lt
                                Dim ltr As LayerTableRecord = pTx.GetObject(pLayerID, OpenMode.ForRead)
                                ' The comparison ignores case, so a Key that differs from the
                                ' stored name only in case still finds the layer.
                                If ltr.Name = LayerVariant.Key Then
                                    ltr.UpgradeOpen()
                                    ' The new name must be unique in the table; a clash throws,
                                    ' and the whole pair fails and is rolled back.
                                    ltr.Name = LayerVariant.Value
                                    ltr.Description = ltr.Description & "(Layer renamed using SYSATIX Layer Conversion Tool)"
                                    If UpdateProperties Then
                                        For Each RemoteLayerdef In RemoteLayers
                                            If Not RemoteLayerdef.Name = ltr.Name Then Continue For
                                            UpdateLayerProperties(LocalDoc.Database, pTx, ltr, RemoteLayerdef)
                                        Next
                                    End If
                                    manychanges = True
                                End If
                            Next
                        End If
                    End Using
                    ' Commits only when a layer was created or renamed. A Key that matched no
                    ' layer leaves the transaction uncommitted and reports failure.
                    If manychanges Then
                        pTx.Commit()
                        changeSucceeded = True
                    Else : changeSucceeded = False
                    End If
                Catch
                    changeSucceeded = False
                End Try
                Dim changeKVP As New KeyValuePair(Of String, Boolean)(Action, changeSucceeded)
                outList.Add(New KeyValuePair(Of KeyValuePair(Of String, String), KeyValuePair(Of String, Boolean))(LayerVariant, changeKVP))
            End Using

        Next
        Return outList

    End Function


    ''' <summary>
    ''' Proposes renaming each object default's old layer to its new layer. Both names must be other
    ''' than "0" and must differ, the old layer must exist or be planned, and no AlreadyDone pair
    ''' may already rename the old name or produce the new name. AlreadyDone is enumerated directly,
    ''' so it must be a list, even an empty one, rather than Nothing.
    ''' </summary>
    Function UpdateLayersBasedOnNewObjectDefaults(LocalDoc As Document, RemoteObjectList As List(Of xObjectDefault), AlreadyDone As List(Of KeyValuePair(Of String, String))) As List(Of KeyValuePair(Of String, String))
        Dim ListOfChangeLayerNames As New List(Of String)
        Dim newListOfChanges As New List(Of KeyValuePair(Of String, String))
        'If we have a object default name then we need to check if there needs to process old layer naming.
        For Each xObject As xObjectDefault In RemoteObjectList
            Dim objectName As String = xObject.ObjectDefaultName
            Dim oldname As String = xObject.OldLayer
            Dim newname As String = xObject.NewLayer

            ' Layer "0" on either side is never renamed from or to.
            If Not oldname = "0" And Not newname = "0" And Not oldname = newname Then
                If DoesLayerExist(LocalDoc.Database, oldname, AlreadyDone) Then
                    Dim tripped As Boolean = False
                    For Each kvp As KeyValuePair(Of String, String) In AlreadyDone
                        If kvp.Key = oldname Or kvp.Value = newname Then tripped = True
                    Next
                    If ListOfChangeLayerNames.Contains(oldname) Then tripped = True ' There may be instance where we need to do layers again, so this is needded.
                    ' Each old layer is proposed at most once per call, even when several object
                    ' defaults point at it.
                    If Not tripped Then
                        ListOfChangeLayerNames.Add(oldname)

                        newListOfChanges.Add(New KeyValuePair(Of String, String)(oldname, newname))
                    End If
                End If
            End If
        Next
        Return newListOfChanges
    End Function

    ''' <summary>
    ''' Points every Civil 3D object layer setting whose object type name equals EntryName's
    ''' ObjectDefaultName at EntryName's NewLayer. The layer must exist in the real table and differ
    ''' from the current one. Returns True when a change was made and committed; a failed assignment
    ''' adds a message to ListOfErrors.
    ''' </summary>
    Function MatchObjectDefaults(EntryName As xObjectDefault, LocalDb As Database, Optional ReverseChange As Boolean = False) As Boolean
        Dim bChangeMade As Boolean = False
        Try
            Dim c3doc As CivilDocument = CivilDocument.GetCivilDocument(LocalDb)
            Dim outList As New List(Of KeyValuePair(Of String, KeyValuePair(Of String, String)))
            Using pTx As Transaction = LocalDb.TransactionManager.StartTransaction
                Dim ObjectLayerTypes As Array = System.Enum.GetValues(GetType(SettingsObjectLayerType))
                Dim ToThisLayer As String = ""
                Dim ObjectTypeName As String = ""
                ' Every enum value is checked, so more than one setting can be changed when
                ' several share the type name.
                For Each t2 As SettingsObjectLayerType In ObjectLayerTypes
                    ObjectTypeName = c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t2).ObjectType.ToString
                    If EntryName.ObjectDefaultName = ObjectTypeName Then
                        ToThisLayer = EntryName.NewLayer
                        ' AlreadyDone is not consulted here, so the layer must already exist in
                        ' the database, not merely be planned.
                        If DoesLayerExist(LocalDb, ToThisLayer, Nothing) Then
                            If Not c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t2).LayerName = ToThisLayer Then
                                Try
                                    c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t2).LayerName = ToThisLayer
                                    Dim Layerchange As New KeyValuePair(Of String, String)(EntryName.OldLayer, ToThisLayer)
                                    outList.Add(New KeyValuePair(Of String, KeyValuePair(Of String, String))(ObjectTypeName, Layerchange))
                                    bChangeMade = True
                                Catch
                                    ListOfErrors.Add("Object Default was not changed! [" & ObjectTypeName & "] [" & EntryName.OldLayer & "] >> [" & ToThisLayer & "] x")
                                    bChangeMade = False
                                End Try

                            End If
                        End If
                    End If
                Next
                If bChangeMade Then pTx.Commit()
            End Using
        Catch
            bChangeMade = False
        End Try
        Return bChangeMade
    End Function
    ''' <summary>
    ''' Applies (object type name, target layer) pairs to the Civil 3D object layer settings. The
    ''' result lists (type, (previous layer, target)) for each setting that differs from its target.
    ''' With DoUpdate False, nothing is assigned and the transaction is aborted, but the same list
    ''' is returned as a preview. Targets that do not exist are reported only when DoUpdate is True.
    ''' </summary>
    Public Function UpdateObjectDefaults(acadDB As Database, c3doc As CivilDocument, AcadDoc As Document, ObjectList As List(Of KeyValuePair(Of String, String)), Optional DoUpdate As Boolean = True, Optional AlreadyDone As List(Of KeyValuePair(Of String, String)) = Nothing) As List(Of KeyValuePair(Of String, KeyValuePair(Of String, String)))
        Dim outList As New List(Of KeyValuePair(Of String, KeyValuePair(Of String, String)))
        ' The transaction is opened on the active document's database, not on acadDB.
        Using pTx As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Dim ObjectLayerTypes As Array = System.Enum.GetValues(GetType(SettingsObjectLayerType)) ' Get ENUM of all object layers
            For Each t As SettingsObjectLayerType In ObjectLayerTypes ' for each OBJECTDEFAULT ENUM
                Dim sName As SettingsObjectLayerType = c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).ObjectType
                Dim tname As String = sName.ToString
                ' The current layer is read once per setting type, before the pairs are applied.
                ' The "previous" value recorded is therefore the layer as it was before this call.
                Dim curLay As String = c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).LayerName.ToString
                For Each skv As KeyValuePair(Of String, String) In ObjectList 'Search through the kvp for any match on layer
                    If skv.Key = tname Then 'When it does find the object that needs changing
                        ' A target planned in AlreadyDone counts as existing, so a preview can
                        ' include layers that have not been created yet.
                        If DoesLayerExist(acadDB, skv.Value, AlreadyDone) Then
                            If Not c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).LayerName = skv.Value Then
                                ' If two pairs name the same type, the second is compared against
                                ' the value the first just set.
                                If DoUpdate Then c3doc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(t).LayerName = skv.Value
                                Dim LayerChange As New KeyValuePair(Of String, String)(curLay, skv.Value)
                                outList.Add(New KeyValuePair(Of String, KeyValuePair(Of String, String))(tname, LayerChange))
                            End If
                        Else
                            If DoUpdate Then
                                ListOfErrors.Add("Error: Object Default layer does not exist! [" & tname & "] [" & skv.Value & "]")
                                AcadDoc.Editor.WriteMessage(vbLf & "Error: Object Default layer does not exist! [" & tname & "] [" & skv.Value & "]")
                            End If
                        End If ' Check to see if proposed object default layer exists
                    End If
                Next
            Next
            ' The commit or abort decides only what happens to this transaction; the return value
            ' is the same list in both modes.
            If DoUpdate Then
                pTx.Commit()
            Else : pTx.Abort()
            End If

        End Using
        Return outList
    End Function


    ''' <summary>
    ''' The template that QNEW starts new drawings from, as AutoCAD's file preferences give it.
    ''' </summary>
    Function GetQNEWTemplate() As String
        Return Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Files.QNewTemplateFile
    End Function

End Module
