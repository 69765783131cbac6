' The reads that take part of a table: each gives the rows that match and none that doesn't.
Public Class FilteredReadTests
    Inherits ServiceTest

    <Fact>
    Public Sub NutritionEducationTopicsWithPamphletsKeepsTheCategorysTopicsThatHaveOne()
        Dim withPamphlet = Guid.NewGuid()
        Dim withoutPamphlet = Guid.NewGuid()
        Dim otherCategory = Guid.NewGuid()
        Insert("NutritionEducationTopic", "ID", withPamphlet, "DescriptionDc", "Iron", "Category", "Child")
        Insert("NutritionEducationTopic", "ID", withoutPamphlet, "DescriptionDc", "Milk", "Category", "Child")
        Insert("NutritionEducationTopic", "ID", otherCategory, "DescriptionDc", "Folate", "Category", "Pregnant")
        For Each topic In {withPamphlet, otherCategory}
            Insert("NETopicPamphlet", "ID", Guid.NewGuid(), "NETopic_ID", topic, "DescriptionDc", "Pamphlet")
        Next
        Dim topics = Service.GetNutritionEducationTopicsWithPamphlets(Session, "Child").NutritionEducationTopicList
        ' Only the topic that passes both filters may come back.
        Assert.Equal(withPamphlet, Assert.Single(topics).ID)
    End Sub

    <Fact>
    Public Sub SignaturePadTextByCodeKeepsThatTypeAndLanguage()
        Dim match = Guid.NewGuid()
        ' Each non-matching row differs from the match in one field only, so a filter that drops
        ' the type or the language check returns two rows.
        Insert("SignaturePad", "ID", match, "TypeCode", "CERT", "LanguageCode", "EN", "DescriptionDc", "I agree")
        Insert("SignaturePad", "ID", Guid.NewGuid(), "TypeCode", "CERT", "LanguageCode", "ES", "DescriptionDc", "Acepto")
        Insert("SignaturePad", "ID", Guid.NewGuid(), "TypeCode", "ISSUE", "LanguageCode", "EN", "DescriptionDc", "Received")
        Dim texts = Service.GetSignaturePadTextByCode(Session, "CERT", "EN").SignaturePadList
        Assert.Equal("I agree", Assert.Single(texts).DescriptionDc)
        Assert.Equal(match, texts(0).ID)
    End Sub

    <Fact>
    Public Sub FMGrowingSeasonKeepsThatStatesSeasons()
        Dim michigan = Guid.NewGuid()
        ' The two states have different dates, so BeginDt also shows the right row was read.
        Insert("FMGrowingSeason", "ID", michigan, "StateAbbreviation", "MI", "BeginDt", #6/1/2026#, "EndDt", #10/31/2026#)
        Insert("FMGrowingSeason", "ID", Guid.NewGuid(), "StateAbbreviation", "OH", "BeginDt", #5/1/2026#, "EndDt", #11/30/2026#)
        Dim season = Assert.Single(Service.GetFMGrowingSeason(Session, "MI").FMGrowingSeasonList)
        Assert.Equal(michigan, season.ID)
        Assert.Equal(#6/1/2026#, season.BeginDt.Value)
    End Sub

    <Fact>
    Public Sub SaveFMGrowingSeasonSavesANewSeasonAndReturnsThatStatesSeasonsOnly()
        ' A stored OH season lets the save's return show it keeps only the state passed in, while
        ' the table count of 2 shows the new MI row was written.
        Insert("FMGrowingSeason", "ID", Guid.NewGuid(), "StateAbbreviation", "OH", "BeginDt", #5/1/2026#, "EndDt", #11/30/2026#)
        Dim entity As New FMGrowingSeasonDatasetEntity With {.SessionID = Session}
        Dim season As New FMGrowingSeason With {.ID = Guid.NewGuid(), .StateAbbreviation = "MI", .BeginDt = #6/1/2026#, .EndDt = #10/31/2026#}
        entity.FMGrowingSeasonList.Add(season)
        Dim saved = Assert.Single(Service.SaveFMGrowingSeason(entity, "MI").FMGrowingSeasonList)
        Assert.Equal(season.ID, saved.ID)
        Assert.Equal(#10/31/2026#, saved.EndDt.Value)
        Assert.Equal(2, Rows("SELECT ID FROM FMGrowingSeason").Rows.Count)
    End Sub

    <Fact>
    Public Sub VendorPeerGroupKeepsThatVendorsFactors()
        Dim vendor = Guid.NewGuid()
        Dim factor = Guid.NewGuid()
        Insert("VendorPGFactor", "ID", factor, "Vendor_ID", vendor, "DescriptionDc", "Urban")
        ' The second factor belongs to another vendor, so a read that ignores Vendor_ID would
        ' return two rows.
        Insert("VendorPGFactor", "ID", Guid.NewGuid(), "Vendor_ID", Guid.NewGuid(), "DescriptionDc", "Rural")
        Dim factors = Service.GetVendorPeerGroup(Session, vendor).VendorPGFactorList
        Assert.Equal(factor, Assert.Single(factors).ID)
        Assert.Equal(vendor, factors(0).Vendor_ID)
    End Sub

End Class
