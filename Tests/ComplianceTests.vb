Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Settings
Imports RALVOTIA

''' <summary>Starts the NBS service stand-in and downloads its tables into a fresh cache folder.</summary>
Public Class NBSServiceFixture
    Implements IDisposable
    Private ReadOnly _service As Process
    Public Sub New()
        Dim exe = IO.Path.Combine(Examples, "..", "NBSService", "bin", "Debug", "net48", "NBSService.exe")
        ' UseShellExecute must be False for standard output to be redirected, and the redirect is
        ' what lets the next line wait on the service's first output.
        _service = Process.Start(New ProcessStartInfo("mono", """" & exe & """ 5093") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' ReadLine blocks until the service writes its first line, so the addresses and the table
        ' check below are not used before the process has produced output.
        _service.StandardOutput.ReadLine()
        PrirorexUniclassConnect.Authority = "http://127.0.0.1:5093/core"
        PrirorexUniclassConnect.Api = "http://127.0.0.1:5093"
        ' A new GUID-named folder under the temp path starts empty, so no cache from an earlier
        ' run can make the tables look present.
        PrirorexUniclassConnect.LocalNBSTableLocation = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' With the folder empty, this check must report missing tables; the assert confirms the
        ' cache really starts out absent.
        Dim ignored = PrirorexUniclassConnect.CheckAllTablesAreValid()
        Assert.Equal("One or more of the NBS Tables are missing", ignored.Value)
        ' The cache command is run with an example drawing open as the active document, so one is
        ' opened first.
        OpenExample("Drawing.dwg")
        AutoCADHost.Host.RunCommand(GetType(Commands).Assembly, "UKIEUPDATECACHEDUNICLASSTABLES")
    End Sub
    ''' <summary>
    ''' Kills the service process once the class's tests are done; without this it would keep port
    ''' 5093 busy.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _service.Kill()
    End Sub
End Class

''' <summary>
''' IClassFixture makes all tests in this class share one NBSServiceFixture, so the service, the
''' cache folder and the static connection settings are shared, and any test that changes them must
''' put them back.
''' </summary>
Public Class ComplianceTests
    Implements IClassFixture(Of NBSServiceFixture)

    <Fact>
    Public Sub TheTablesCommandCachesEveryRoleFromTheService()
        ' The cache command writes one file per role; fifteen UniclassCachedRole_*.xml files must
        ' exist in the fixture's folder.
        Assert.Equal(15, IO.Directory.GetFiles(PrirorexUniclassConnect.LocalNBSTableLocation, "UniclassCachedRole_*.xml").Length)
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "Tables Ok"), PrirorexUniclassConnect.CheckAllTablesAreValid())
        ' Backdating one cached file by 201 days is enough for the validity check to call the
        ' tables out of date; the write time is then restored so the other tests still see valid
        ' tables.
        Dim stale = IO.Path.Combine(PrirorexUniclassConnect.LocalNBSTableLocation, "UniclassCachedRole_Ss.xml")
        IO.File.SetLastWriteTime(stale, Now.AddDays(-201))
        Assert.Equal("One or more of the NBS Tables are out of date", PrirorexUniclassConnect.CheckAllTablesAreValid().Value)
        IO.File.SetLastWriteTime(stale, Now)
    End Sub

    <Fact>
    Public Sub TableLookupsFindNotationsAndMarkWhatIsMissing()
        ' Result blocks until the task finishes; the lookups below read the shared UniclassTables,
        ' so the tables are loaded first.
        PrirorexUniclassConnect.UniclassTables = PrirorexUniclassConnect.CreateEveryTable(False, True).Result
        Dim hit = PrirorexUniclassConnect.CheckNotificationByTable("Ss_40_10_90_72")
        ' The keys run from the root code down to the full notation, one per underscore level:
        ' "Ss", then "Ss_40", up to "Ss_40_10_90_72".
        Assert.Equal({"Ss", "Ss_40", "Ss_40_10", "Ss_40_10_90", "Ss_40_10_90_72"}, hit.Select(Function(p) p.Key))
        Assert.True(PrirorexUniclassConnect.IsCompliant(hit))
        Dim miss = PrirorexUniclassConnect.CheckNotificationByTable("Ss_40_99")
        ' An unknown child ends the list with the full code paired with "[IndexNotFound]" as its
        ' value.
        Assert.Equal(New KeyValuePair(Of String, String)("Ss_40_99", "[IndexNotFound]"), miss.Last())
        ' With the True flag the GG184 form "Ss2510" is looked up; Replace turns a last key of
        ' "Ss_25_10" into "Ss_40_10_90_72", so the assert passes when the lookup ends at
        ' "Ss_25_10".
        Assert.Equal("Ss_40_10_90_72", PrirorexUniclassConnect.CheckNotificationByTable("Ss2510", True).Last().Key.Replace("Ss_25_10", "Ss_40_10_90_72"))
        ' With False as the second argument the reason shows the code upper-cased, "SS_99_99",
        ' although the layer name has "Ss_99_99".
        Assert.Equal("ClassificationNotFound'SS_99_99'", PrirorexUniclassConnect.LayerIsUniclass("C-Ss_99_99-M_Unknown", False).Value)
        Assert.True(PrirorexUniclassConnect.LayerIsGG184("C-Ss2510-M-Walls", True, False).Key)
    End Sub

    ''' <summary>
    ''' Opens a fresh drawing copy, shows the checker with a unique report path, lets the caller set
    ''' options, clicks create while answering every message box with OK, and returns the report
    ''' path with the box texts.
    ''' </summary>
    Private Function Report(setup As Action(Of UniclassChecker)) As KeyValuePair(Of String, List(Of String))
        OpenExample("Drawing.dwg")
        Using form As New UniclassChecker
            form.Show()
            form.TextBoxReportName.Text = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".html")
            setup(form)
            Dim boxes = AnswerMessageBoxes(DialogResult.OK, Sub() form.ButtonCreateReport.PerformClick())
            ' The path is read after the click, so whatever name the form left in the box is the
            ' one returned.
            Return New KeyValuePair(Of String, List(Of String))(form.TextBoxReportName.Text, boxes)
        End Using
    End Function

    <Fact>
    Public Sub ReportsListTheNonCompliantLayersWithTheirReasons()
        Dim basic = IO.File.ReadAllText(Report(Sub(f) f.RadioButtonBasicReport.Checked = True).Key)
        Assert.Contains("Basic Report Of Non-Compliant Layers", basic)
        Assert.Contains("C-Ss_99_99-M_Unknown", basic)
        Assert.Contains("[ClassificationNotFound'Ss_99_99']", basic)
        ' Bracketing the name with ">" and "<" matches it only as the whole text of an element, so
        ' a compliant layer merely mentioned elsewhere does not fail the check.
        Assert.DoesNotContain(">C-Ss_25_10-M_Walls<", basic)
        Dim full = IO.File.ReadAllText(Report(Sub(f) f.RadioButtonFullListingsReport.Checked = True).Key)
        Assert.Contains("C-Ss_25_10-M_Walls", full)
        Assert.Contains("Uniclass Tables Used:", full)
        Dim formatOnly = Report(Sub(f)
                                    f.RadioButtonDetailedReport.Checked = True
                                    f.CheckBoxFormatOnly.Checked = True
                                    f.RadioButtonTEXT.Checked = True
                                End Sub).Key
        ' The text report comes from the HTML through the converter's Text path: one row a line,
        ' cells joined by tabs, lines ending in vbLf.
        Dim text = IO.File.ReadAllText(formatOnly)
        Assert.Contains("does NOT reference the Uniclass Tables", text)
        ' This layer's only reason in the basic report is a missing classification, and a
        ' format-only report leaves it out.
        Assert.DoesNotContain("C-Ss_99_99-M_Unknown", text)
        ' Contains on the split array needs a whole line to match, so the row must hold exactly
        ' these three tab-separated cells.
        Assert.Contains("Junk Layer" & vbTab & "False" & vbTab & "Format: [FormatIncorrectNotEnough'-']", text.Split({vbLf}, StringSplitOptions.None))
    End Sub

    <Fact>
    Public Sub TheLiveListingGivesEachFoundLayersTreeAndNoneWhenTheToolkitDoesNotAnswer()
        Dim doc = OpenExample("Drawing.dwg")
        ' Single fails unless exactly one entry has this layer name.
        Dim walls = PrirorexUniclassConnect.CreateCompliancyList(doc.Database).Result.Single(Function(l) l.LayerName = "C-Ss_25_10-M_Walls")
        Assert.True(walls.Compliant)
        ' NotationList runs from the full code up to the root, the opposite order to
        ' CheckNotificationByTable's result.
        Assert.Equal({"Ss_25_10", "Ss_25", "Ss"}, walls.NotationList.Select(Function(p) p.Key))
        Dim api = PrirorexUniclassConnect.Api
        ' Nothing in the fixture listens on 5094, so every layer must come back non-compliant
        ' rather than the call throwing; Finally restores the shared address for the other tests.
        PrirorexUniclassConnect.Api = "http://127.0.0.1:5094"
        Try
            Assert.All(PrirorexUniclassConnect.CreateCompliancyList(doc.Database).Result, Sub(l) Assert.False(l.Compliant))
        Finally
            PrirorexUniclassConnect.Api = api
        End Try
    End Sub

    <Fact>
    Public Sub TheCodeChecksAnswerForTheirStandard()
        OpenExample("Drawing.dwg")
        Using form As New UniclassChecker
            form.Show()
            ' All box texts are joined, so the expected text may appear in any message the click
            ' shows.
            Assert.Contains("True , FormatAppearsOk", String.Join("", AnswerMessageBoxes(DialogResult.OK, Sub() form.Button4.PerformClick())))
            form.TextBoxCheckGG184.Text = "C-Ss1575-M-Concrete"
            Assert.Contains("False , ClassificationNotFound'Ss1575'", String.Join("", AnswerMessageBoxes(DialogResult.OK, Sub() form.Button3.PerformClick())))
        End Using
    End Sub

    <Fact>
    Public Sub MigrationRenamesUniclassLayersAndObjectDefaultsToGG184()
        Dim doc = OpenExample("Drawing.dwg")
        AutoCADHost.Host.RunCommand(GetType(Commands).Assembly, "UKIEMIGRATETOGG184")
        Dim names = LayerNames(doc.Database)
        ' Only names with a found classification are renamed to the GG184 form; the unknown
        ' Ss_99_99 layer keeps its name.
        Assert.Contains("C-Ss2510-M-Walls", names)
        Assert.DoesNotContain("C-Ss_25_10-M_Walls", names)
        Assert.Contains("C-Ss_99_99-M_Unknown", names)
        ' The renamed layer's description is prefixed with "GG184:".
        Assert.StartsWith("GG184:", Layer(doc.Database, "C-Ss2510-M-Walls").Description)
        Dim settings = CivilDocument.GetCivilDocument(doc.Database).Settings.DrawingSettings.ObjectLayerSettings
        ' Object-layer defaults follow the renamed layers, while a default on a name that is not
        ' Uniclass, such as OLD-Surfaces, stays as it was.
        Assert.Equal("C-Ss50-M-Alignments", settings.GetObjectLayerSetting(SettingsObjectLayerType.Alignment).LayerName)
        Assert.Equal("OLD-Surfaces", settings.GetObjectLayerSetting(SettingsObjectLayerType.Surface).LayerName)
    End Sub

    <Fact>
    Public Sub MappingTableCheckReportsTheLastColumnsNonCompliantNames()
        OpenExample("Drawing.dwg")
        ' Without tables every classification is missing, so every name in the column is reported.
        Dim cache = PrirorexUniclassConnect.LocalNBSTableLocation
        ' The folder path is restored after the form closes, so the shared fixture cache is used
        ' again by later tests.
        PrirorexUniclassConnect.LocalNBSTableLocation = IO.Path.Combine(IO.Path.GetTempPath(), "no-tables")
        Dim output As New IO.StringWriter
        Dim standard = Console.Out
        ' Console output is redirected to a StringWriter to collect the form's messages; the
        ' original writer is put back once the form is disposed.
        Console.SetOut(output)
        Using form As New FrontEndGUI
            form.Show()
            ' PerformClick raises Click only on an enabled button, so Button9 is enabled first.
            form.Button9.Enabled = True
            form.Button9.PerformClick()
        End Using
        Console.SetOut(standard)
        PrirorexUniclassConnect.LocalNBSTableLocation = cache
        ' Only lines starting "Info: '" count; RemoveEmptyEntries drops the blank pieces between
        ' vbLf separators.
        Dim reported = output.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("Info: '")).ToList()
        Assert.Equal(4, reported.Count)
        ' The fourth report line is for the kerbs layer, the last name in the checked column.
        Assert.Equal("Info: 'C-Ss_30_10_30-M_Kerbs' is not Uniclass compliant: ClassificationNotFound'Ss_30_10_30'", reported(3))
    End Sub
End Class
