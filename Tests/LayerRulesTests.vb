Imports RALVOTIA

''' <summary>
''' These tests call the static name rules directly, with no fixture, drawing or service.
''' </summary>
Public Class LayerRulesTests
    <Fact>
    Public Sub UniclassNamesPassTheFormatAndEachRuleGivesItsReason()
        ' The pair holds whether the name passes and a reason; each malformed name below breaks
        ' one rule so the reason names that rule.
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "FormatAppearsOk"), PrirorexUniclassConnect.LayerIsUniclass("C-Ac_15_75_45-M_GeologicalConcrete", True, True))
        Assert.Equal("NoUnderscoreBeforeDescription", PrirorexUniclassConnect.LayerIsUniclass("C-Ac_15_75_45-MGeologicalConcrete", True, True).Value)
        Assert.Equal("LayerFormatMatchesGG184", PrirorexUniclassConnect.LayerIsUniclass("C-Ac1575-M-GeologicalConcrete", True, True).Value)
        Assert.Equal("ReservedByAutoCAD", PrirorexUniclassConnect.LayerIsUniclass("Defpoints", True, True).Value)
        ' The reason quotes the offending part: the child "7A" is not numeric.
        Assert.Equal("ChildShouldBeNumeric'7A'", PrirorexUniclassConnect.LayerIsUniclass("C-Ac_15_7A-M_GeologicalConcrete", True, True).Value)
        Assert.Equal("BadDescriptionCharacters'%'", PrirorexUniclassConnect.LayerIsUniclass("C-Ac_15_75_45-M_GeologicalConcrete%", True, True).Value)
    End Sub

    <Fact>
    Public Sub GG184NamesPassTheFormatAndEachRuleGivesItsReason()
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "Success"), PrirorexUniclassConnect.LayerIsGG184("C-Ac1575-M-GeologicalConcrete", True, True))
        ' "C-Ac15" is rejected for its length before any field is checked; "Ac157" fails because
        ' its code has three digits where "Ac1575" has two two-digit levels.
        Assert.Equal("NameTooShort", PrirorexUniclassConnect.LayerIsGG184("C-Ac15", True, True).Value)
        Assert.Equal("ClassificationLengthIncorrect'Ac157'", PrirorexUniclassConnect.LayerIsGG184("C-Ac157-M-Concrete", True, True).Value)
        ' A name in the underscore form is recognised and reported as matching the NBS Uniclass
        ' format instead.
        Assert.Equal("LayerFormatMatchesNBSUniclass", PrirorexUniclassConnect.LayerIsGG184("C-Ac_15_75_45-M_GeologicalConcrete", True, True).Value)
    End Sub

    <Fact>
    Public Sub Convert2GG184KeepsTwoNotationLevelsAndRefusesNamesThatAreNotUniclass()
        ' Only two levels survive: "Ac_15_75_45" becomes "Ac1575", the 45 level is dropped, and
        ' "-M_" becomes "-M-".
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "C-Ac1575-M-GeologicalConcrete"), PrirorexModule.Convert2GG184("C-Ac_15_75_45-M_GeologicalConcrete", True, True))
        Dim refused = PrirorexModule.Convert2GG184("C-Ac1575-M-GeologicalConcrete", True, True)
        Assert.False(refused.Key)
        ' A refusal prefixes the Uniclass check's reason with "Conversion Failure: ".
        Assert.Equal("Conversion Failure: LayerFormatMatchesGG184", refused.Value)
    End Sub

    <Fact>
    Public Sub TheHandleFileKeepsEachYearsNameUnderItsHandle()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Dim template = IO.Path.Combine(Examples, "Template.dwt")
        ' Both calls write to the same CSV, once for 2015 and once for 2027, so the second must
        ' add to the rows the first wrote.
        PrirorexModule.HandleFile(file, template, 2015, 13)
        PrirorexModule.HandleFile(file, template, 2027, 13)
        Dim lines = IO.File.ReadAllLines(file)
        ' An empty database without a document is made first, and the template is read into it.
        Dim db As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
        db.ReadDwgFile(template, IO.FileShare.Read, True, "")
        Dim roads = Layer(db, "C-Co_80_35-M_Roads").Handle.Value
        ' The row holds the layer's handle, its name, eleven empty fields and the name again, so
        ' both years' names sit in the one row keyed by the handle.
        Assert.Contains(roads & ",C-Co_80_35-M_Roads,,,,,,,,,,,,C-Co_80_35-M_Roads", lines)
        ' Both years score 100, as each was recorded from the same template.
        Assert.Equal(100, PrirorexModule.CalculateSuitabilityPercentage(db, "2015", lines))
        Assert.Equal(100, PrirorexModule.CalculateSuitabilityPercentage(db, "2027", lines))
    End Sub
End Class
