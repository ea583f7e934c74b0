Imports RALVOTIA

Public Class LayerRulesTests
    <Fact>
    Public Sub UniclassNamesPassTheFormatAndEachRuleGivesItsReason()
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "FormatAppearsOk"), PrirorexUniclassConnect.LayerIsUniclass("C-Ac_15_75_45-M_GeologicalConcrete", True, True))
        Assert.Equal("NoUnderscoreBeforeDescription", PrirorexUniclassConnect.LayerIsUniclass("C-Ac_15_75_45-MGeologicalConcrete", True, True).Value)
        Assert.Equal("LayerFormatMatchesGG184", PrirorexUniclassConnect.LayerIsUniclass("C-Ac1575-M-GeologicalConcrete", True, True).Value)
        Assert.Equal("ReservedByAutoCAD", PrirorexUniclassConnect.LayerIsUniclass("Defpoints", True, True).Value)
    End Sub

    <Fact>
    Public Sub GG184NamesPassTheFormatAndEachRuleGivesItsReason()
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "Success"), PrirorexUniclassConnect.LayerIsGG184("C-Ac1575-M-GeologicalConcrete", True, True))
        Assert.Equal("NameTooShort", PrirorexUniclassConnect.LayerIsGG184("C-Ac15", True, True).Value)
        Assert.Equal("ClassificationLengthIncorrect'Ac157'", PrirorexUniclassConnect.LayerIsGG184("C-Ac157-M-Concrete", True, True).Value)
        Assert.Equal("LayerFormatMatchesNBSUniclass", PrirorexUniclassConnect.LayerIsGG184("C-Ac_15_75_45-M_GeologicalConcrete", True, True).Value)
    End Sub

    <Fact>
    Public Sub Convert2GG184KeepsTwoNotationLevelsAndRefusesNamesThatAreNotUniclass()
        Assert.Equal(New KeyValuePair(Of Boolean, String)(True, "C-Ac1575-M-GeologicalConcrete"), PrirorexModule.Convert2GG184("C-Ac_15_75_45-M_GeologicalConcrete", True, True))
        Dim refused = PrirorexModule.Convert2GG184("C-Ac1575-M-GeologicalConcrete", True, True)
        Assert.False(refused.Key)
        Assert.Equal("Conversion Failure: LayerFormatMatchesGG184", refused.Value)
    End Sub
End Class
