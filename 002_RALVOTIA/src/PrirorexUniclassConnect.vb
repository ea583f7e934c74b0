' Checks AutoCAD layer names against two naming layouts and loads the Uniclass 2015 tables those
' checks consult. The Uniclass layout uses underscores, as in "A-Ss_25_10-M_Walls"; the GG184
' layout has four dash-separated parts, as in "A-Ss2510-M-Walls". IsStandard picks LayerIsUniclass
' or LayerIsGG184, which test the name's shape piece by piece, can reject names that also fit the
' other layout, and then pass the notation to NotationIndexCheck to walk the trees in
' UniclassTables. Tables come from the NBS toolkit API through GetToken and CallApiAsync, or from
' XML cache files under LocalNBSTableLocation that CreateTable writes after each download. Option
' Compare Text makes = and InStr ignore case throughout, so only String.Equals and the explicit
' UCase calls treat case as significant.
Option Compare Text
Imports System.Net.Http
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Thinktecture.IdentityModel.Client
Imports System.Net.Http.Headers
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text.Json.Serialization
Imports Newtonsoft.Json

Module PrirorexUniclassConnect

    ''' <summary>
    ''' The NBS identity and toolkit addresses; the UKIE_NBS_AUTHORITY and UKIE_NBS_API environment
    ''' settings point them elsewhere.
    ''' </summary>
    Public Authority As String = If(Environment.GetEnvironmentVariable("UKIE_NBS_AUTHORITY"), "https://identity.thenbs.com/core")
    Public Api As String = If(Environment.GetEnvironmentVariable("UKIE_NBS_API"), "https://toolkit-api.thenbs.com")

    ''' <summary>
    ''' Client identifier and secret that GetToken sends to the token endpoint under the
    ''' client-credentials grant.
    ''' </summary>
    Public CLientSecretID As String = "YOUR_CLIENT_ID"
    Public ClientSecret As String = "YOUR_CLIENT_SECRET"

    ''' <summary>
    ''' Built once when the module initialises and read by CheckRole and NotationIndexCheck; the
    ''' table-loading routines call CreateIndexes afresh instead.
    ''' </summary>
    Public UniclassIndexes As List(Of KeyValuePair(Of String, String)) = CreateIndexes()

    ''' <summary>
    ''' Top-level classification trees that CheckNotificationByTable searches. CreateTable removes
    ''' an entry whose Notation equals the role it loads but never adds one, so a caller must place
    ''' loaded trees here. While the list is empty, every table lookup reports the notation as not
    ''' found.
    ''' </summary>
    Public UniclassTables As List(Of ClassificationNode) = New List(Of ClassificationNode)

    ''' <summary>
    ''' Folder of the cached tables, each stored as UniclassCachedRole_&lt;code&gt;.xml, e.g.
    ''' UniclassCachedRole_Ss.xml for Systems; CheckAllTablesAreValid and CreateTable both build
    ''' file names this way.
    ''' </summary>
    Public LocalNBSTableLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\Autodesk\Uniclass2015Tables"

    Public TablesQuiteABitOutOfDate As Boolean = False

    ''' <summary>
    ''' Returns a new list on each call: fifteen table names paired with their two-letter codes, in
    ''' a fixed order that sets the order of every per-table loop below.
    ''' </summary>
    Public Function CreateIndexes() As List(Of KeyValuePair(Of String, String))
        Dim Result As List(Of KeyValuePair(Of String, String))
        Result = New List(Of KeyValuePair(Of String, String)) From {
        (New KeyValuePair(Of String, String)("Activities", "Ac")),
        (New KeyValuePair(Of String, String)("Complexes", "Co")),
        (New KeyValuePair(Of String, String)("Entities", "En")),
        (New KeyValuePair(Of String, String)("Spaces/Locations", "SL")),
        (New KeyValuePair(Of String, String)("Elements/Functions", "EF")),
        (New KeyValuePair(Of String, String)("Systems", "Ss")),
        (New KeyValuePair(Of String, String)("Products", "Pr")),
        (New KeyValuePair(Of String, String)("Tools and Equipment", "TE")),
        (New KeyValuePair(Of String, String)("Project Management", "PM")),
        (New KeyValuePair(Of String, String)("Form of Information", "FI")),
        (New KeyValuePair(Of String, String)("Roles", "Ro")),
        (New KeyValuePair(Of String, String)("Materials", "Ma")),
        (New KeyValuePair(Of String, String)("Properties and characteristics", "PC")),
        (New KeyValuePair(Of String, String)("CAD", "Zz")),
        (New KeyValuePair(Of String, String)("Risk", "RK"))}

        Return Result
    End Function

    ''' <summary>
    ''' Maps a two-letter code back to its table name, e.g. "Ss" gives "Systems". String.Equals is
    ''' ordinal, so "SS" or "ss" give Nothing, as does any code not in UniclassIndexes.
    ''' </summary>
    Public Function CheckRole(ByVal Role As String) As String

        For Each Pair As KeyValuePair(Of String, String) In UniclassIndexes
            If String.Equals(Pair.Value, Role) Then
                Return Pair.Key
            End If
        Next

        Return Nothing

    End Function


    ''' <summary>
    ''' Reports whether every cached table file exists and is no older than MaxAgeInDays, judged by
    ''' its last write time. The first failing code in CreateIndexes order ends the loop with the
    ''' missing or out-of-date message. With the default of 200, a file last written 201 days ago
    ''' fails. True comes back only when all fifteen files pass.
    ''' </summary>
    Public Function CheckAllTablesAreValid(Optional MaxAgeInDays As Integer = 200) As KeyValuePair(Of Boolean, String)
        Dim AllRoles As New List(Of String)
        Dim Roles As List(Of KeyValuePair(Of String, String)) = CreateIndexes()
        If AllRoles.Count = 0 Then

            For Each Pair In Roles
                AllRoles.Add(Pair.Value)
            Next

        End If


        For Each Entry As String In AllRoles

            Dim UniclassFileName As String = PrirorexUniclassConnect.LocalNBSTableLocation & "\" & "UniclassCachedRole_" & Entry & ".xml"
            Dim Modified As Date = File.GetLastWriteTime(UniclassFileName)

            If File.Exists(UniclassFileName) Then
                Dim DaysOnTableNow As Integer = DateDiff(DateInterval.Day, Modified, Now())

                If DaysOnTableNow <= MaxAgeInDays Then
                    Continue For
                Else
                    Return New KeyValuePair(Of Boolean, String)(False, "One or more of the NBS Tables are out of date")
                End If

            Else
                Return New KeyValuePair(Of Boolean, String)(False, "One or more of the NBS Tables are missing")
            End If

        Next


        Return New KeyValuePair(Of Boolean, String)(True, "Tables Ok")

    End Function

    ''' <summary>
    ''' Requests a client-credentials token for the "bimtoolkitapi" scope and blocks until it
    ''' arrives. Any failure returns Nothing, including a response without a token, because the
    ''' Throw below is caught by this same handler. CallApiAsync and CreateCompliancyList then pass
    ''' that Nothing on as the bearer token.
    ''' </summary>
    Public Function GetToken() As String
        Try
            Dim response As TokenResponse = New OAuth2Client(New Uri(Authority & "/connect/token"), CLientSecretID, ClientSecret).RequestClientCredentialsAsync("bimtoolkitapi").GetAwaiter().GetResult()

            If response IsNot Nothing AndAlso Not String.IsNullOrEmpty(response.AccessToken) Then
                Return response.AccessToken
            Else
                Throw New Exception("Failed to retrieve access token from OAuth2 response.")
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns False if any entry's title is wrapped in square brackets, such as "[IndexNotFound]",
    ''' which is how GetRecursiveNotification marks a level it could not find. An empty list counts
    ''' as compliant.
    ''' </summary>
    Public Function IsCompliant(TreeList As List(Of KeyValuePair(Of String, String))) As Boolean
        For Each Entry As KeyValuePair(Of String, String) In TreeList
            Try
                If Left(Entry.Value, 1) = "[" And Right(Entry.Value, 1) = "]" Then
                    Return False
                End If
            Catch
            End Try

        Next

        Return True
    End Function

    ''' <summary>
    ''' Matches the notation against the tree one level at a time. Level is the prefix length
    ''' compared: 2 for the table code, then 5, 8 and 11 as each "_NN" group is added. For
    ''' "Ss_25_10" it looks for "Ss" at the top, "Ss_25" among that node's children, then
    ''' "Ss_25_10"; at 11 the notation is too short and recursion stops. A matching node adds its
    ''' prefix and title; a level with no match adds the prefix with "[IndexNotFound]" and goes no
    ''' deeper.
    ''' </summary>
    Public Function GetRecursiveNotification(NodeTree As List(Of ClassificationNode), Notation As String, Level As Integer, Optional ConsiderCase As Boolean = True) As List(Of KeyValuePair(Of String, String))

        Dim ReturnList As New List(Of KeyValuePair(Of String, String))

        ' A notation shorter than Level yields an empty list, which is what ends the recursion.
        If Len(Notation) >= Level Then
            Dim FoundHit As Boolean = False

            For Each Entry As ClassificationNode In NodeTree

                ' With ConsiderCase off both sides are upper-cased. The comparison below uses =,
                ' which Option Compare Text already makes ignore case.
                Dim NodeNotation As String = If(ConsiderCase, Entry.Notation, UCase(Entry.Notation))
                Dim SoughtNotation As String = If(ConsiderCase, Left(Notation, Level), UCase(Left(Notation, Level)))


                If NodeNotation = SoughtNotation Then 'we have a match


                    FoundHit = True

                    ' The key is cut to Level characters, so a node whose notation is longer than
                    ' the sought prefix still reports only that prefix.
                    Dim Pair As New KeyValuePair(Of String, String)(Left(Entry.Notation, Level), Entry.Title)
                    ReturnList.Add(Pair)

                    ' Descends into this node's children with three more characters. Every
                    ' matching sibling is followed, so duplicate nodes in the tree produce
                    ' duplicate entries.
                    ReturnList.AddRange(GetRecursiveNotification(Entry.Children, Notation, Level + 3, ConsiderCase))
                End If
            Next

            If Not FoundHit Then

                Dim Pair As New KeyValuePair(Of String, String)(Left(Notation, Level), "[IndexNotFound]")
                ReturnList.Add(Pair)

            End If
        End If

        Return ReturnList
    End Function

    ''' <summary>
    ''' Looks a notation up in UniclassTables, starting at the two-character table code. With GG184
    ''' set, compact notations gain the underscores the tree uses: "Ss2510" becomes "Ss25_10" and
    ''' then "Ss_25_10", and "Ss25" becomes "Ss_25". Other lengths pass through unchanged.
    ''' </summary>
    Public Function CheckNotificationByTable(Notification As String, Optional GG184 As Boolean = False, Optional ConsiderCase As Boolean = True) As List(Of KeyValuePair(Of String, String))
        Dim Notation As String = Notification

        If GG184 Then
            If Len(Notation) = 6 Then
                Notation = Notation.Insert(4, "_").Insert(2, "_")
            End If
            ' After the six-character case the notation is eight characters long, so this only
            ' fires for a four-character input.
            If Len(Notation) = 4 Then
                Notation = Notation.Insert(2, "_")
            End If
        End If

        Dim RoleLevel As Integer = 2

        Dim ReturnList As New List(Of KeyValuePair(Of String, String))
        ReturnList.AddRange(GetRecursiveNotification(UniclassTables, Notation, RoleLevel, ConsiderCase))
        Return ReturnList
    End Function


    ''' <summary>
    ''' Checks a description and returns the first failing rule's code, or "Success". The first
    ''' character must equal its upper-case form, which digits and underscore always do. The
    ''' underscore and dash rules depend on GG184; the callers in this module pass no GG184
    ''' argument, so they get the non-GG184 rules.
    ''' </summary>
    Public Function CheckDescriptionCharacters(description As String, ConsiderCase As Boolean, Optional GG184 As Boolean = False) As KeyValuePair(Of Boolean, String)
        Dim Result As KeyValuePair(Of Boolean, String)

        Dim Culprits As String = Nothing
        If Not String.Equals(Left(description, 1), Left(description, 1).ToUpper) And ConsiderCase Then 'first character of description should be capitalized unless it is numeric
            Result = New KeyValuePair(Of Boolean, String)(False, "FirstDescriptionCharacterShouldBeUpperCase")
            Return Result
        End If
        If GG184 Then
            If Left(description, 1) = "_" Or Right(description, 1) = "_" Then
                Result = New KeyValuePair(Of Boolean, String)(False, "BadUnderScoreInDescription")
                Return Result
            End If
        Else

            If Right(description, 1) = "_" Then
                Result = New KeyValuePair(Of Boolean, String)(False, "BadUnderScoreInDescription")
                Return Result
            End If


            If InStr(description, "-") > 0 Then
                Result = New KeyValuePair(Of Boolean, String)(False, "BadDashInDescription")
                Return Result
            End If

        End If


        ' Collects every character that IsCharAlphaNumeric rejects, other than underscore, into
        ' Culprits so the failure message lists them all at once. Culprits stays Nothing when none
        ' are found, and that is the success test below.
        For counter As Integer = 1 To Len(description) Step 1
            Dim ctest As String = Mid(description, counter, 1)
            If Not PrirorexModule.IsCharAlphaNumeric(ctest, False, True) And Not ctest = "_" Then
                Culprits &= ctest
            End If
        Next

        If Culprits IsNot Nothing Then
            Result = New KeyValuePair(Of Boolean, String)(False, "BadDescriptionCharacters'" & Culprits & "'")
            Return Result
        Else
            Result = New KeyValuePair(Of Boolean, String)(True, "Success")
        End If
        Return Result
    End Function


    ''' <summary>
    ''' Checks a presentation code: one letter from the allowed list, optionally followed by one
    ''' digit, e.g. "M" or "M1". The order of tests decides which message wins: empty, then longer
    ''' than two, then a non-numeric second character, then an unlisted first letter, then wrong
    ''' case. So "XA" reports its second character before the unlisted X.
    ''' </summary>
    Public Function CheckPresentationChar(UntrimmedPresentation As String, ConsiderCase As Boolean, GG184 As Boolean, Optional AlreadyTrimmed As Boolean = False) As KeyValuePair(Of Boolean, String)
        Dim Result As KeyValuePair(Of Boolean, String)

        ' The array has 27 slots (0 to 26) but holds 24 letters; the last three stay Nothing and
        ' never match. D and X are not in the list, so "D" fails as unrecognised.
        Dim AllowedPresentationChars(26) As String
        AllowedPresentationChars(0) = "M"
        AllowedPresentationChars(1) = "T"
        AllowedPresentationChars(2) = "A"
        AllowedPresentationChars(3) = "E"
        AllowedPresentationChars(4) = "H"
        AllowedPresentationChars(5) = "J"
        AllowedPresentationChars(6) = "K"
        AllowedPresentationChars(7) = "G"
        AllowedPresentationChars(8) = "Y"
        AllowedPresentationChars(9) = "Z"
        AllowedPresentationChars(10) = "U"
        AllowedPresentationChars(11) = "R"
        AllowedPresentationChars(12) = "C"
        AllowedPresentationChars(13) = "P"
        AllowedPresentationChars(14) = "B"
        AllowedPresentationChars(15) = "F"
        AllowedPresentationChars(16) = "O"
        AllowedPresentationChars(17) = "V"
        AllowedPresentationChars(18) = "W"
        AllowedPresentationChars(19) = "N"
        AllowedPresentationChars(20) = "I"
        AllowedPresentationChars(21) = "L"
        AllowedPresentationChars(22) = "S"
        AllowedPresentationChars(23) = "Q"


        Try

            Dim Presentation As String
            If Not AlreadyTrimmed Then

                ' Unless the input is already trimmed, dashes are stripped from both ends. Outside
                ' GG184 this result is replaced by the raw input with leading dashes and trailing
                ' underscores removed, so "-M1_" becomes "M1".
                Presentation = UntrimmedPresentation.Trim("-")

                If Not GG184 Then
                    Presentation = UntrimmedPresentation.TrimStart("-").TrimEnd("_")
                End If


            Else
                Presentation = UntrimmedPresentation
            End If

            If Len(Presentation) = 0 Then
                Result = New KeyValuePair(Of Boolean, String)(False, "MissingPresentationCharacter")
                Return Result
            End If

            If Len(Presentation) > 2 Then
                Result = New KeyValuePair(Of Boolean, String)(False, "PresentationIncorrectLength='" & Presentation & "'")
                Return Result
            End If

            Dim NoteStart As Boolean = False
            Dim NoteMatchesCase As Boolean = False

            Dim firstChar As String = Left(Presentation, 1)

            ' For each entry the exact String.Equals test runs before the upper-case one, so an
            ' exact match sets both flags. A lower-case "m" reaches only the second test and sets
            ' NoteStart alone.
            For counter As Integer = 0 To UBound(AllowedPresentationChars)
                If String.Equals(AllowedPresentationChars(counter), firstChar) Then
                    NoteMatchesCase = True
                    NoteStart = True
                    Exit For
                End If
                If AllowedPresentationChars(counter) = firstChar.ToUpper Then
                    NoteStart = True
                    Exit For
                End If
            Next

            If Len(Presentation) = 2 Then
                Dim seccondChar As String = Right(Presentation, 1)
                Dim SecondDigit As Integer = 0
                If Not Integer.TryParse(seccondChar, SecondDigit) Then
                    Result = New KeyValuePair(Of Boolean, String)(False, "2ndPresentationCharacterNotNumeric'" & seccondChar & "'")
                    Return Result
                End If
            End If

            If NoteStart = False Then
                Result = New KeyValuePair(Of Boolean, String)(False, "PresentationCharacterUnrecognised'" & Presentation & "'")
                Return Result
            End If
            ' A lower-case letter passes only when ConsiderCase is off: "m1" then succeeds, but
            ' with ConsiderCase on it fails with the case message.
            If NoteMatchesCase = False And ConsiderCase Then
                Result = New KeyValuePair(Of Boolean, String)(False, "PresentationCharacterUnrecognisedOrCaseIncorrect'" & Presentation & "'")
                Return Result
            Else
                Result = New KeyValuePair(Of Boolean, String)(True, "Success")
                Return Result
            End If
        Catch ex As Exception
            ' Any exception, such as a Nothing input reaching Trim, becomes
            ' UnknownPresentationFailure instead of propagating.
            Result = New KeyValuePair(Of Boolean, String)(False, "UnknownPresentationFailure")
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Pulls the classification notation out of a layer name, from position 3 up to the next dash.
    ''' For "A-Ss_25_10-M_Walls" that dash is at 11, giving "Ss_25_10" ("Ss" when leading is set);
    ''' for "A-Ss2510-M-Walls" it gives "Ss2510". The result is Nothing when no such dash exists
    ''' (Mid then gets a negative length and throws), when the notation is under four characters, or
    ''' when its digits do not parse as an Integer.
    ''' </summary>
    Public Function GetUniclassNotification(ProspectLayerName As String, Optional leading As Boolean = False) As String
        Dim role As String
        Dim content As String

        Try
            Dim DashPosition As Integer = InStr(3, ProspectLayerName, "-")

            role = Mid(ProspectLayerName, 3, 2)

            content = Mid(ProspectLayerName, 3, DashPosition - 3)

            Dim dodgy As Boolean = False

            If content.Length < 4 Or Not role.Length = 2 Then

                dodgy = True

            End If

            Dim numeric As Integer = 0

            ' Only the digits after the code are tested. Underscores are removed first so both
            ' layouts pass, and digit strings too long for Integer fail as non-numeric.
            Dim Digits As String = Mid(content, 3).Replace("_", "")
            If Not Integer.TryParse(Digits, numeric) Then
                dodgy = True
            End If

            If dodgy Then
                Return Nothing
            End If


        Catch ex As Exception
            Return Nothing
        End Try

        If leading Then

            Return role

        Else

            Return content

        End If


    End Function

    ''' <summary>
    ''' Routes to one layout's checker; the last flag becomes that checker's cross-check against the
    ''' other layout.
    ''' </summary>
    Public Function IsStandard(GG184 As Boolean, LayerName As String, Optional ConsiderCase As Boolean = True, Optional SkipTableQuery As Boolean = False, Optional DoubleCheckByLoop As Boolean = True) As KeyValuePair(Of Boolean, String)
        If Not GG184 Then
            Return LayerIsUniclass(LayerName, ConsiderCase, SkipTableQuery, DoubleCheckByLoop)
        Else
            Return LayerIsGG184(LayerName, ConsiderCase, SkipTableQuery, DoubleCheckByLoop)
        End If
    End Function

    ''' <summary>
    ''' Validates the GG184 layout Role-Notation-Presentation-Description, e.g. "A-Ss2510-M-Walls",
    ''' returning the first failure code or "Success". It splits on dashes and checks the role and
    ''' leading characters. It then re-derives notation, presentation and description by position
    ''' and requires each to equal its split part, so both readings must agree. The table lookup
    ''' runs last unless SkipTableQuery is set.
    ''' </summary>
    Public Function LayerIsGG184(LayerName As String, Optional ConsiderCase As Boolean = True, Optional SkipTableQuery As Boolean = False, Optional CheckUniclass As Boolean = True) As KeyValuePair(Of Boolean, String)
        Dim Compliance As KeyValuePair(Of Boolean, String)

        Try

            ' Under Option Compare Text these reserved-name tests also match "DEFPOINTS" or
            ' "defpoints".
            If LayerName = "0" Or LayerName = "Defpoints" Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "ReservedByAutoCAD")
                Return Compliance
            End If

            If CheckUniclass Then
                ' The Uniclass check is called with CheckGG184 False so it does not call back
                ' here; without that, the two functions would recurse into each other.
                If LayerIsUniclass(LayerName, False, True, False).Key Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "LayerFormatMatchesNBSUniclass")
                    Return Compliance
                End If
            End If

            If Len(LayerName) < 8 Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "NameTooShort")
                Return Compliance
            End If

            Dim Components() As String = LayerName.Split("-")

            ' Exactly three dashes are required, giving four parts. When that fails, the dash
            ' count picks between the too-many and not-enough messages.
            If Not UBound(Components) = 3 Then

                If LayerName.Length - LayerName.Replace("-", "").Length > 3 Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "FormatIncorrectTooMany'-'")
                    Return Compliance
                Else
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "FormatIncorrectNotEnough'-'")
                    Return Compliance
                End If
            Else

                Dim RolePart As String = Components(0)
                Dim ClassificationPart As String = Components(1)
                Dim PresentationPart As String = Components(2)
                Dim DescriptionPart As String = Components(3)


                ' Exceptions in these character checks are swallowed, and the notation checks
                ' below still run.
                Try


                    ' The parts were split before this point, so they keep their original case;
                    ' only later reads of LayerName see the upper-cased copy. Because = ignores
                    ' case, NotationEx still equals ClassificationPart afterwards.
                    If Not ConsiderCase Then
                        LayerName = UCase(LayerName)
                    End If

                    If Not Len(RolePart) = 1 Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "RoleShouldBeSingleCharacter'" & RolePart & "'")
                        Return Compliance
                    End If
                    If Not IsCharAlpha(RolePart, ConsiderCase, True) Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, If(ConsiderCase, "FirstCharacterNotA-Z(OrWrongCase)", "FirstCharacterNotA-Z"))
                        Return Compliance
                    End If

                    If Not Mid(LayerName, 2, 1) = "-" Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "SecondCharacterNot'-'")
                        Return Compliance
                    End If

                    If RolePart.Contains("_") Or ClassificationPart.Contains("_") Or PresentationPart.Contains("_") Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "UnderscoreOnlyAllowedInDescription")
                        Return Compliance
                    End If

                    If Not IsCharAlpha(Mid(LayerName, 3, 1), ConsiderCase, True) Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ThirdCharacterNotA-Z" & If(ConsiderCase, "(OrWrongCase)", ""))
                        Return Compliance
                    End If
                    If Not IsCharAlpha(Mid(LayerName, 4, 1), False, False) Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ForthCharacterNotA-Z")
                        Return Compliance
                    End If

                Catch

                End Try


                ' A Nothing result from GetUniclassNotification fails the comparison below, since
                ' VB treats Nothing as an empty string there.
                Dim NotationEx As String = GetUniclassNotification(LayerName)

                Try
                    If Not NotationEx = ClassificationPart Then


                        Compliance = New KeyValuePair(Of Boolean, String)(False, "*ERR*NotationClassificationMismatch")

                        Return Compliance

                    End If

                    ' Together with the next two tests this allows only four or six characters: a
                    ' code plus one or two digit pairs, such as "Ss25" or "Ss2510".
                    If Len(NotationEx) > 6 Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ClassificationhTooLong'" & NotationEx & "'")
                        Return Compliance
                    End If
                    If Len(NotationEx) < 4 Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ClassificationTooShort'" & NotationEx & "'")
                        Return Compliance
                    End If
                    If Len(NotationEx) = 5 Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ClassificationLengthIncorrect'" & NotationEx & "'")
                        Return Compliance
                    End If

                    Dim testChars As String = Mid(NotationEx, 3)
                    Dim numeric As Integer = 0
                    If Not Integer.TryParse(testChars, numeric) Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ClassificationNotNumeric'" & testChars & "'")
                        Return Compliance
                    End If

                Catch
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "UnknownFormatFail")
                    Return Compliance
                End Try

                ' Residual starts just after the notation. For "A-Ss2510-M-Walls", 3 + 6 = 9 gives
                ' "-M-Walls", then "M-Walls" once the dash is dropped, so the presentation is "M"
                ' and the description "Walls".
                Dim Residual As String = Mid(LayerName, 3 + Len(NotationEx))

                Try


                    If Not Left(Residual, 1) = "-" Then

                        Compliance = New KeyValuePair(Of Boolean, String)(False, "'-'MissingAfterNotation'" & Residual & "'")
                        Return Compliance
                    Else
                        Residual = Mid(Residual, 2)
                    End If
                    Dim DashPosition As Integer = InStr(Residual, "-")
                    If DashPosition = 0 Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "PresentationNotTerminated'" & Residual & "'")
                        Return Compliance
                    End If
                    Dim Presentation As String = Left(Residual, DashPosition - 1)
                    If Not Presentation = PresentationPart Then

                        Compliance = New KeyValuePair(Of Boolean, String)(False, "*ERR*PresentationSplitMismatch")

                        Return Compliance

                    End If
                    ' The presentation is passed as already trimmed, so its characters are checked
                    ' exactly as written.
                    Dim ppres As KeyValuePair(Of Boolean, String) = CheckPresentationChar(Presentation, ConsiderCase, True, True)
                    If Not ppres.Key Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, ppres.Value)
                        Return Compliance
                    End If
                    Dim PossibleDescription As String = Mid(Residual, DashPosition + 1)


                    If Not PossibleDescription = DescriptionPart Then

                        Compliance = New KeyValuePair(Of Boolean, String)(False, "*ERR*DescriptionSplitMismatch")

                        Return Compliance

                    End If

                    If Len(PossibleDescription) < 1 Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "DescriptionMissing")
                        Return Compliance
                    End If

                    If Not IsCharAlphaNumeric(Left(PossibleDescription, 1), ConsiderCase, True) Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "DescriptionShouldStartWithCapital")
                        Return Compliance
                    Else
                        Dim pdesc As KeyValuePair(Of Boolean, String) = CheckDescriptionCharacters(PossibleDescription, ConsiderCase)
                        If Not pdesc.Key Then
                            Compliance = New KeyValuePair(Of Boolean, String)(False, pdesc.Value)
                            Return Compliance
                        End If

                    End If

                Catch
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "UnknownFormatFail")
                    Return Compliance
                End Try


                'Check against tables

                Try
                    ' The table lookup needs UniclassTables to be filled. Callers pass
                    ' SkipTableQuery when only the shape matters, as the cross-check from
                    ' LayerIsUniclass does.
                    If Not SkipTableQuery Then

                        Dim NotationTest As String = NotationIndexCheck(LayerName, ConsiderCase, True)

                        If Not NotationTest Is Nothing Then

                            Compliance = New KeyValuePair(Of Boolean, String)(False, NotationTest)
                            Return Compliance

                        End If


                    End If
                Catch
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "UnknownClassificationFail")
                    Return Compliance
                End Try
            End If


        Catch
            ' Anything unexpected outside the inner handlers ends as *ERR*Unknown*.
            Compliance = New KeyValuePair(Of Boolean, String)(False, "*ERR*Unknown*")
            Return Compliance
        End Try


        Compliance = New KeyValuePair(Of Boolean, String)(True, "Success")
        Return Compliance


    End Function

    ''' <summary>
    ''' Validates the Uniclass layout Role-Notation-Presentation_Description, e.g.
    ''' "A-Ss_25_10-M_Walls", returning the first failure code or "FormatAppearsOk". It runs two
    ''' passes. The first is split-based and its exceptions are ignored; the second is positional,
    ''' walks the notation three characters at a time, and fails any exception as UnknownFormatFail.
    ''' The table lookup follows unless SkipTableCheck is set.
    ''' </summary>
    Public Function LayerIsUniclass(LayerName As String, Optional ConsiderCase As Boolean = True, Optional SkipTableCheck As Boolean = False, Optional CheckGG184 As Boolean = True) As KeyValuePair(Of Boolean, String)
        Dim Compliance As KeyValuePair(Of Boolean, String)

        If LayerName = "0" Or LayerName = "Defpoints" Then
            Compliance = New KeyValuePair(Of Boolean, String)(False, "ReservedByAutoCAD")
            Return Compliance
        End If

        ' Upper-casing happens before any test, so with ConsiderCase off every later check sees
        ' capitals.
        If Not ConsiderCase Then
            LayerName = UCase(LayerName)
        End If

        If Len(LayerName) < 8 Then
            Compliance = New KeyValuePair(Of Boolean, String)(False, "NameTooShort")
            Return Compliance
        End If

        If CheckGG184 Then
            ' The GG184 check runs with table lookup skipped and CheckUniclass False, which stops
            ' it calling back into this function.
            If LayerIsGG184(LayerName, ConsiderCase, True, False).Key Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "LayerFormatMatchesGG184")
                Return Compliance
            End If
        End If


        Try
            Dim Components() As String = LayerName.Split("-")

            ' Exactly two dashes are required here, so for the example the parts are "A",
            ' "Ss_25_10" and "M_Walls".
            If Not UBound(Components) = 2 Then

                If LayerName.Length - LayerName.Replace("-", "").Length > 2 Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "FormatIncorrectTooMany'-'")
                    Return Compliance
                Else
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "FormatIncorrectNotEnough'-'")
                    Return Compliance
                End If
            Else

                Dim RolePart As String = Components(0)
                Dim ClassificationPart As String = Components(1)
                Dim ContentPart As String = Components(2)


                If Not Len(RolePart) = 1 Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "RoleShouldBeSingleCharacter'" & RolePart & "'")
                    Return Compliance
                End If
                If Not IsCharAlpha(RolePart, ConsiderCase, True) Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, If(ConsiderCase, "FirstCharacterNotA-Z(OrWrongCase)", "FirstCharacterNotA-Z"))
                    Return Compliance
                End If

                ' The first underscore in the content part ends the presentation: "M_Walls" gives
                ' "M" and the description "Walls". An empty presentation passes this pass and is
                ' caught by LowBar later.
                Dim us As Integer = InStr(ContentPart, "_")

                If us = 0 Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "NoUnderscoreBeforeDescription")
                    Return Compliance
                End If

                Dim Presentation As String = Left(ContentPart, us - 1)

                If Len(Presentation) > 2 Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "PresentationTooLong'" & Presentation & "'")
                    Return Compliance
                End If

                Dim Description As String = Mid(ContentPart, us + 1)

                If Not IsCharAlphaNumeric(Left(Description, 1), ConsiderCase, True) Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "DescriptionShouldStartWithCapital'" & Description & "'")
                    Return Compliance
                Else
                    Dim pdesc As KeyValuePair(Of Boolean, String) = CheckDescriptionCharacters(Description, ConsiderCase)

                    If Not pdesc.Key Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, pdesc.Value)
                        Return Compliance
                    End If


                End If

                If Not IsCharAlpha(Mid(LayerName, 3, 1), ConsiderCase, True) Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "ThirdCharacterNotA-Z" & If(ConsiderCase, "(OrWrongCase)", ""))
                    Return Compliance
                End If
                If Not IsCharAlpha(Mid(LayerName, 4, 1), False, False) Then
                    Compliance = New KeyValuePair(Of Boolean, String)(False, "ForthCharacterNotA-Z")
                    Return Compliance
                End If


            End If
        Catch ex As Exception

        End Try

        ' The positional pass repeats the leading checks and decides the outcome, whatever the
        ' first pass did.
        Try


            If Not IsCharAlpha(Left(LayerName, 1), ConsiderCase, True) Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, If(ConsiderCase, "FirstCharacterNotA-Z(OrWrongCase)", "FirstCharacterNotA-Z"))
                Return Compliance
            End If

            If Not Mid(LayerName, 2, 1) = "-" Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "SecondCharacterNot'-'")
                Return Compliance
            End If

            ' Position 5 must hold the underscore after the two-letter code, as in "A-Ss_".
            If Not Mid(LayerName, 5, 1) = "_" Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "missing'_'atposition5")
                Return Compliance
            End If

            Dim SegmentStart As Integer = 6
            'Now check content is classification with presentation codes
            Dim Terminator As Boolean = False

            ' Walks the notation in three-character steps from position 6. Each group must be two
            ' digits and an underscore, or two digits and the "-" that closes the notation. For
            ' "A-Ss_25_10-M_Walls" the segments are "25_" then "10-", leaving SegmentStart at 12,
            ' the first presentation character. A segment cut short by the end of the name ends in
            ' neither "-" nor "_" and fails, so the loop cannot run past the name.
            Do Until Terminator
                Dim Segment As String = Mid(LayerName, SegmentStart, 3)

                If Right(Segment, 1) = "-" Then
                    Terminator = True
                End If
                    If Right(Segment, 1) = "_" Or Terminator Then
                        Dim Classification As Integer = 0
                        If Not Integer.TryParse(Left(Segment, 2), Classification) Then
                            Compliance = New KeyValuePair(Of Boolean, String)(False, "ChildShouldBeNumeric'" & Left(Segment, 2) & "'")
                            Return Compliance
                        End If
                    Else
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "ChildRefNotTerminatedCorrectly'" & Right(Segment, 1) & "'")
                        Return Compliance
                    End If
                SegmentStart += 3
            Loop

            ' LowBar is the presentation length: the distance from SegmentStart to the next
            ' underscore. In the example, "_" at 13 minus 12 gives 1, while "M1_Walls" gives 2.
            ' With no underscore, InStr returns 0, LowBar goes negative and fails the 1-or-2 test.
            Dim LowBar As Integer = InStr(SegmentStart, LayerName, "_") - SegmentStart

            If Not LowBar = 1 And Not LowBar = 2 Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "PresentationCodeMaybeIncorrect")
                Return Compliance
            End If

            If Not IsCharAlpha(Mid(LayerName, SegmentStart, 1), ConsiderCase, True) Then

                Compliance = New KeyValuePair(Of Boolean, String)(False, "PresentationCodeMaybeIncorrect")
                Return Compliance
            End If

            If LowBar = 2 And Not IsCharAlphaNumeric(Mid(LayerName, SegmentStart + 1, 1), ConsiderCase, True) Then

                Compliance = New KeyValuePair(Of Boolean, String)(False, "PresentationCodeMaybeIncorrect")
                Return Compliance
            End If

            If Not Mid(LayerName, SegmentStart + LowBar, 1) = "_" Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "UnderscoreDoesNotTerminatePresentationCode")
                Return Compliance
            End If

            'Finally Check that there is a leading capital on first letter of description
            Dim Description2 As String = Mid(LayerName, SegmentStart + LowBar + 1)

            If Not IsCharAlphaNumeric(Left(Description2, 1), ConsiderCase, True) Then
                Compliance = New KeyValuePair(Of Boolean, String)(False, "DescriptionShouldStartWithCapital")
                Return Compliance
            End If

            ' Unlike the first pass, which sends the description through
            ' CheckDescriptionCharacters, this loop also accepts a dash in it.
            For counter As Integer = 1 To Len(Description2) Step 1
                Dim ctest As String = Mid(Description2, counter, 1)
                If Not IsCharAlphaNumeric(ctest, False, True) Then
                    If Not ctest = "_" And Not ctest = "-" Then
                        Compliance = New KeyValuePair(Of Boolean, String)(False, "DescriptionContainsInvalidCharacters")
                        Return Compliance
                    End If
                End If
            Next

        Catch

            Compliance = New KeyValuePair(Of Boolean, String)(False, "UnknownFormatFail")
            Return Compliance
        End Try

        'Check against tables

        Try
            ' NotationIndexCheck is told this is not GG184, so the notation is searched as
            ' written, with its underscores.
            If Not SkipTableCheck Then

                Dim NotationTest As String = NotationIndexCheck(LayerName, ConsiderCase, False)

                If Not NotationTest Is Nothing Then

                    Compliance = New KeyValuePair(Of Boolean, String)(False, NotationTest)
                    Return Compliance

                End If


            End If
        Catch
            Compliance = New KeyValuePair(Of Boolean, String)(False, "UnknownClassificationFail")
            Return Compliance
        End Try


        Compliance = New KeyValuePair(Of Boolean, String)(True, "FormatAppearsOk")
        Return Compliance

    End Function

    ''' <summary>
    ''' Returns Nothing when the layer's table code and notation are found, otherwise a failure
    ''' code. The code at positions 3 and 4 is matched to UniclassIndexes ignoring case. With
    ''' ConsiderCase on, a name coded "SS" gives "IndexHasWrongTxtCase'SS'", and an unknown code
    ''' such as "Xx" gives "IndexNotFound". A known code then needs the full notation to resolve in
    ''' UniclassTables at every level; otherwise "ClassificationNotFound" names it.
    ''' </summary>
    Private Function NotationIndexCheck(LayerName As String, ConsiderCase As Boolean, GG184 As Boolean) As String

        Dim NotationEx As String = GetUniclassNotification(LayerName)
        Dim Index As String = Mid(LayerName, 3, 2)


        Dim Result As String = "IndexNotFound"

        For Each Pair As KeyValuePair(Of String, String) In UniclassIndexes
            If String.Equals(UCase(Pair.Value), UCase(Index)) Then

                If ConsiderCase Then 'Exact match case needed
                    If String.Equals(Pair.Value, Index) Then

                    Else
                        Result = "IndexHasWrongTxtCase'" & Index & "'"
                        Return Result
                    End If

                    Result = Nothing
                Else

                    Result = Nothing
                End If

                Exit For
            End If
        Next

        If Not Result Is Nothing Then
            Return Result
        End If

        ' The table search runs with ConsiderCase False because case was already judged on the
        ' code above. A Nothing notation skips the search and fails.
        If NotationEx IsNot Nothing AndAlso IsCompliant(CheckNotificationByTable(NotationEx, GG184, False)) Then

            Return Nothing

        End If
        Return "ClassificationNotFound'" & NotationEx & "'"
    End Function


    ''' <summary>
    ''' Downloads every table live and rewrites its cache file, returning True only if all fifteen
    ''' came back. After the first failure, later calls run with messages suppressed, so the user
    ''' sees at most one warning. The returned trees are discarded, and CreateTable also removes any
    ''' matching entry from UniclassTables, so loaded tables must be set again afterwards.
    ''' </summary>
    Public Async Function CreateAllTables(Optional supresserrormessages As Boolean = False, Optional ReportSuccess As Boolean = False) As Task(Of Boolean)
        Dim CheckSoFar As Boolean = True
        Dim Roles As List(Of KeyValuePair(Of String, String)) = CreateIndexes()
        Dim SupressAfterFirst As Boolean = supresserrormessages
        Try
            For Each Item In Roles
                Dim Result As ClassificationNode = Await CreateTable(Item.Value, True, SupressAfterFirst)
                If Result Is Nothing Then

                    CheckSoFar = False
                    SupressAfterFirst = True 'once one has failed don't keep annoyoing the user with more warnings
                End If
            Next


        Catch
            Return False
        End Try

        Return CheckSoFar
    End Function


    ''' <summary>
    ''' Loads each table in CreateIndexes order, live or from cache as LiveCheck says, and returns
    ''' the ones that loaded. Failed tables are left out, so the list may hold fewer than fifteen
    ''' entries.
    ''' </summary>
    Public Async Function CreateEveryTable(LiveCheck As Boolean, Optional supresserrormessages As Boolean = False) As Task(Of List(Of ClassificationNode))
        Dim Roles As List(Of KeyValuePair(Of String, String)) = CreateIndexes()

        Dim Returnlist As New List(Of ClassificationNode)
        For Each Item In Roles
            Dim Table As ClassificationNode = Await CreateTable(Item.Value, LiveCheck, supresserrormessages)
            If Not IsNothing(Table) Then


                Returnlist.Add(Table)

            End If


        Next

        Return Returnlist

    End Function

    ''' <summary>
    ''' Loads only the tables the drawing uses. Each layer name is tested against both layouts,
    ''' ignoring case, without table lookup or cross-check, and the two-letter code of each passing
    ''' layer is collected once. If reading the layers throws, or no code is found, it falls back to
    ''' all fifteen codes. Tables are then loaded with messages suppressed, and one message covers
    ''' any exception during loading.
    ''' </summary>
    Public Async Function Createtables(acCurdb As Database, LiveCheck As Boolean, Optional supresserrormessages As Boolean = False, Optional GG184 As Boolean = False) As Task(Of List(Of ClassificationNode))

        Dim Roles As New List(Of String)
        Dim ReturnList As New List(Of ClassificationNode)

        Try
            Using acTrans As Transaction = acCurdb.TransactionManager.StartTransaction
                Dim LayerTable As LayerTable = acTrans.GetObject(acCurdb.LayerTableId, OpenMode.ForRead)
                For Each LayerId As ObjectId In LayerTable
                    Dim LayerTableRecord As LayerTableRecord = acTrans.GetObject(LayerId, OpenMode.ForRead)
                    Dim CADlayername = LayerTableRecord.Name
                    Dim Uniclass As KeyValuePair(Of Boolean, String) = IsStandard(False, CADlayername, False, True, False)
                    Dim GG184Result As KeyValuePair(Of Boolean, String) = IsStandard(True, CADlayername, False, True, False)

                    If Uniclass.Key Or GG184Result.Key Then
                        Dim role As String = GetUniclassNotification(CADlayername, True)

                        ' CheckRole compares exactly, so a layer whose code is written "SS"
                        ' contributes nothing even though the case-insensitive layout test passed.
                        If Not IsNothing(CheckRole(role)) Then
                            If Not Roles.Contains(role) Then

                                Roles.Add(role)

                            End If
                        End If

                    End If



                Next


            End Using
        Catch
            ' A partial list is cleared on failure, so the Finally block falls back to every table
            ' rather than loading only some.
            Roles.Clear()
        Finally

            If Roles.Count = 0 Then
                Dim Indexes As List(Of KeyValuePair(Of String, String)) = CreateIndexes()
                For Each Item In Indexes
                    Roles.Add(Item.Value)
                Next
            End If


        End Try

        Try

            For Each acRole In Roles
                Dim Table As ClassificationNode = Await CreateTable(acRole, LiveCheck, True)


                If Not IsNothing(Table) Then

                    ReturnList.Add(Table)

                End If
            Next

        Catch
            MsgBox("Failed during download of NBS tables", MsgBoxStyle.Exclamation, "UKIE Layer Tool")
        End Try


        Return ReturnList

    End Function

    ''' <summary>
    ''' Loads one table's tree, from the toolkit API when LiveCheck is set and otherwise from its
    ''' cached XML file, returning Nothing on failure. Any UniclassTables entry with the same
    ''' notation is removed first, but the new tree is not added there; that is left to the caller.
    ''' </summary>
    Public Async Function CreateTable(Role As String, LiveCheck As Boolean, Optional supresserrormessages As Boolean = False) As Task(Of ClassificationNode)

        Dim Serializer As New System.Xml.Serialization.XmlSerializer(GetType(ClassificationNode))

        Dim RoleFileName As String


        Try
            ' Exit For is needed because removing from a list being walked with For Each would
            ' throw on the next step.
            For Each ExistingTable In UniclassTables

                If String.Equals(ExistingTable.Notation, Role) Then

                    UniclassTables.Remove(ExistingTable)

                    Exit For

                End If

            Next
        Catch

        End Try

        ' Sent as the last segment of the request path, e.g. "Definitions/uniclass2015/Ss/4".
        Dim ClassificationLevel As Integer = 4

        RoleFileName = PrirorexUniclassConnect.LocalNBSTableLocation & "\" & "UniclassCachedRole_" & Role & ".xml"

        Dim ImportedFromXML As ClassificationNode = Nothing
        Dim Modified As Date = File.GetLastWriteTime(RoleFileName)
        ' The live path never falls back to the cache. A missing or unsuccessful response jumps to
        ' PostTotal and returns Nothing without a message; only a successful response with a blank
        ' body shows the warning.
        If LiveCheck Then


            Dim response As HttpResponseMessage = Await CallApiAsync("Definitions/uniclass2015/" & Role & "/" & ClassificationLevel)
            Dim data As String = Nothing

            If response IsNot Nothing AndAlso response.IsSuccessStatusCode Then
                Try
                    data = Await response.Content.ReadAsStringAsync()
                Catch
                End Try

                If Not String.IsNullOrWhiteSpace(data) And Not data Is Nothing Then

                    ' The JSON reply becomes a node and is at once written as XML to the cache
                    ' file, replacing the old copy. That write is outside any Try, so a failure
                    ' there faults the returned task.
                    ImportedFromXML = JsonConvert.DeserializeObject(Of ClassificationNode)(data)

                    Dim writer As New System.IO.StreamWriter(RoleFileName)
                    Serializer.Serialize(writer, ImportedFromXML)
                    writer.Close()
                Else

                    If Not supresserrormessages Then MsgBox("Unable to contact NBS website", MsgBoxStyle.Exclamation, "UKIE Layer Tool")
                    Return Nothing
                End If
            End If
            GoTo PostTotal
        End If

        If File.Exists(RoleFileName) Then

            Try
                Dim DaysOnTableNow As Integer = DateDiff(DateInterval.Day, Modified, Now())

                ' A stale cache still loads; its age only triggers a warning, whereas
                ' CheckAllTablesAreValid, with its default of 200, fails the same file.
                If DaysOnTableNow > 200 Then

                    If Not supresserrormessages Then
                        MsgBox("Local Copy Of the NBS table [" & Role & "] Is " & DaysOnTableNow & " days out Of Date, Run 'UKIEUPDATECACHEDUNICLASSTABLES' to attempt upload to bring the tables up to date", MsgBoxStyle.Exclamation, "Stale Tables")
                    End If
                End If

                ' Any read or parse error is caught below and returns Nothing, with a message
                ' unless suppressed.
                Using reader As New System.IO.StreamReader(RoleFileName)
                ImportedFromXML = Serializer.Deserialize(reader)
                End Using

            Catch

                If Not supresserrormessages Then

                    MsgBox("Failed during read of '" & Role & "' from cached NBS .xml files", MsgBoxStyle.Exclamation, "UKIE Connection Issue")

                End If

                Return Nothing

            End Try

        Else

            If Not supresserrormessages Then

                MsgBox("Failed to Read Roll '" & Role & "' from cached NBS .xml files", MsgBoxStyle.Exclamation, "UKIE Connection Issue")

            End If

            Return Nothing

        End If


PostTotal:
        Return ImportedFromXML

    End Function

    ''' <summary>
    ''' Sends a GET to Api &amp; "/" &amp; Path. Without a supplied client it fetches a fresh token,
    ''' blocking, and builds a new HttpClient for the call; CreateCompliancyList passes a shared one
    ''' instead. Unsuccessful status codes are returned for the caller to inspect; only exceptions,
    ''' such as a failed connection, turn into Nothing.
    ''' </summary>
    Public Async Function CallApiAsync(Path As String, Optional UniclassHTTPClient As HttpClient = Nothing) As Task(Of HttpResponseMessage)
        Dim HttpClient As HttpClient


        Try

            If IsNothing(UniclassHTTPClient) Then
                Dim Token As String = GetToken()
                HttpClient = New HttpClient
                HttpClient.SetBearerToken(Token)
            Else
                HttpClient = UniclassHTTPClient
            End If

            Dim response As HttpResponseMessage = Await HttpClient.GetAsync(Api & "/" & Path)

            Return response


        Catch ex As Exception
            Return Nothing
        End Try


    End Function


    ''' <summary>
    ''' Asks the API for one notation's definition. It returns (True, body) on success and (False,
    ''' status number) on an error status, so 404 gives "404". When no response came back it returns
    ''' (False, Nothing).
    ''' </summary>
    Public Async Function CheckNotification(Notification As String) As Task(Of KeyValuePair(Of Boolean, String))
        Dim response As HttpResponseMessage = Await CallApiAsync("Definitions/uniclass2015/" & Notification & "/1")
        If response Is Nothing Then Return New KeyValuePair(Of Boolean, String)(False, Nothing)
        If response.IsSuccessStatusCode Then
            Dim data As String = Await response.Content.ReadAsStringAsync()
            Return New KeyValuePair(Of Boolean, String)(True, data)
        Else

            Return New KeyValuePair(Of Boolean, String)(False, CStr(CInt(response.StatusCode)))
        End If


    End Function

    ''' <summary>
    ''' Builds a compliance entry for every layer in the drawing. A layer with a notation that
    ''' passes LayerIsUniclass under its defaults is checked live: if the definition is found, its
    ''' node and then its ancestors go into the tree and the entry is marked True. API failures give
    ''' False with no tree. Layers that are not Uniclass get False with a single "INFO:" / "Not
    ''' Uniclass" pair.
    ''' </summary>
    Public Async Function CreateCompliancyList(AutoCADDatabase As Database) As Task(Of List(Of LayerCompliance))

        Dim ValidToken As String

        ' This token and client serve the definition and ancestor requests. The CheckNotification
        ' gate below goes through CallApiAsync without a client, so it fetches its own token each
        ' time.
        ValidToken = GetToken()

        Dim UniclassHTTPClient As New HttpClient

        UniclassHTTPClient.SetBearerToken(ValidToken)

        Dim Compliant As New List(Of LayerCompliance)

        Using acTrans As Transaction = AutoCADDatabase.TransactionManager.StartTransaction
            Dim LayerTable As LayerTable = acTrans.GetObject(AutoCADDatabase.LayerTableId, OpenMode.ForRead)
            Dim CADlayername As String
            For Each LayerId As ObjectId In LayerTable
                Dim LayerTableRecord As LayerTableRecord = acTrans.GetObject(LayerId, OpenMode.ForRead)
                CADlayername = LayerTableRecord.Name
                Dim Notation As String = GetUniclassNotification(CADlayername)
                Dim PossibleTree As New List(Of KeyValuePair(Of String, String))


                ' And does not short-circuit, so LayerIsUniclass runs on every layer, including
                ' its table lookup against UniclassTables.
                If Not IsNothing(Notation) And LayerIsUniclass(CADlayername).Key Then
                    Dim ApiQuery As KeyValuePair(Of Boolean, String) = Await CheckNotification(Notation)
                    If ApiQuery.Key Then
                        ' Once CheckNotification has confirmed the notation exists, the same
                        ' definition is requested again through the shared client and parsed into
                        ' a node.
                        Dim response As HttpResponseMessage = Await CallApiAsync("Definitions/uniclass2015/" & Notation & "/1", UniclassHTTPClient)
                        If response IsNot Nothing AndAlso response.IsSuccessStatusCode Then
                            Dim data As String = Await response.Content.ReadAsStringAsync()
                            Dim CurrentNode As ClassificationNode = JsonConvert.DeserializeObject(Of ClassificationNode)(data)

                            ' The tree lists the layer's own node first, then its ancestors in the
                            ' order the API returns them.
                            PossibleTree.Add(New KeyValuePair(Of String, String)(CurrentNode.Notation, CurrentNode.Title))
                            Dim responseAnc As HttpResponseMessage = Await CallApiAsync("Definitions/uniclass2015/ancestors/" & Notation, UniclassHTTPClient)

                            ' Without an answer from the ancestors request the tree holds the node alone.
                            If responseAnc IsNot Nothing AndAlso responseAnc.IsSuccessStatusCode Then
                            Dim dataAnc As String = Await responseAnc.Content.ReadAsStringAsync()
                            Dim Ancestors As List(Of ClassificationNode) = JsonConvert.DeserializeObject(Of List(Of ClassificationNode))(dataAnc)

                            For Each ancestor As ClassificationNode In Ancestors
                                PossibleTree.Add(New KeyValuePair(Of String, String)(ancestor.Notation, ancestor.Title))
                            Next
                            End If

                            Compliant.Add(New LayerCompliance(CADlayername, True, PossibleTree))
                        Else
                            Compliant.Add(New LayerCompliance(CADlayername, False, Nothing))
                        End If
                    Else
                        Compliant.Add(New LayerCompliance(CADlayername, False, Nothing))
                    End If
                Else
                    PossibleTree.Add(New KeyValuePair(Of String, String)("INFO:", "Not Uniclass"))
                    Compliant.Add(New LayerCompliance(CADlayername, False, PossibleTree))
                End If

            Next


        End Using

        Return Compliant

    End Function


End Module
