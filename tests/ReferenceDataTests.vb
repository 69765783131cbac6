' Each reference table: a Save writes a new object and a changed one, and both come back from the Save and from
' each Get; a table with a Get alone gives back its rows.
Public Class ReferenceDataTests
    Inherits ServiceTest

    ''' <summary>
    ''' Stores one item directly as "stored", then sends it marked as not new with the text
    ''' "changed" together with a new item reading "new"; the list returned by the Save and the list
    ''' from each read must hold exactly these two with the sent texts, so a Save that inserted the
    ''' changed item again or left "stored" in place fails.
    ''' </summary>
    Private Sub SavesNewAndChanged(Of TEntity As {ServiceEntity, New}, TItem As {ServiceBusinessObject, New})(
            table As String, field As String, list As Func(Of TEntity, ServiceList(Of TItem)), save As Func(Of TEntity, TEntity),
            ParamArray reads() As Func(Of Guid, ServiceList(Of TItem)))
        ' IsNew = False marks this item as an existing row to be updated; the row is inserted
        ' first so there is something to update.
        Dim changed As New TItem With {.ID = Guid.NewGuid(), .IsNew = False}
        Insert(table, "ID", changed.ID, field, "stored")
        ' CallByName sets the property named by field late-bound, letting one helper serve item
        ' types whose text property has a different name; field is also the column name used by
        ' Insert.
        CallByName(changed, field, CallType.Let, "changed")
        Dim added As New TItem With {.ID = Guid.NewGuid()}
        CallByName(added, field, CallType.Let, "new")
        Dim entity As New TEntity With {.SessionID = Session}
        ' The list selector picks out the entity's typed list, so the same helper fills and later
        ' reads lists of any entity type.
        list(entity).AddRange({changed, added})

        ' The first list to check is the one in the entity the Save returns; each read then
        ' fetches afresh with the same session.
        Dim results As New List(Of ServiceList(Of TItem)) From {list(save(entity))}
        results.AddRange(reads.Select(Function(read) read(Session)))
        For Each items In results
            ' ToDictionary throws on a repeated ID, and the count of 2 rules out any other rows
            ' coming back.
            Dim texts = items.ToDictionary(Function(item) item.ID, Function(item) CStr(CallByName(item, field, CallType.Get)))
            Assert.Equal(2, texts.Count)
            Assert.Equal("changed", texts(changed.ID))
            Assert.Equal("new", texts(added.ID))
        Next
    End Sub

    ''' <summary>
    ''' For tables the service only reads: one row inserted straight into the table must come back
    ''' as the single item, with its ID, IsNew False and the stored text in field, which defaults to
    ''' DescriptionDc.
    ''' </summary>
    Private Sub ReadsStoredRows(Of TItem As ServiceBusinessObject)(table As String, read As Func(Of Guid, ServiceList(Of TItem)),
                                                                  Optional field As String = "DescriptionDc", Optional value As String = "stored")
        Dim id = Guid.NewGuid()
        Insert(table, "ID", id, field, value)
        Dim item = Assert.Single(read(Session))
        Assert.Equal(id, item.ID)
        Assert.False(item.IsNew)
        Assert.Equal(value, CStr(CallByName(item, field, CallType.Get)))
    End Sub

    <Fact>
    Public Sub NETopicPamphlets()
        SavesNewAndChanged("NETopicPamphlet", "DescriptionDc", Function(e As NETopicPamphletsDatasetEntity) e.NETopicPamphletList,
                           AddressOf Service.SaveNETopicPamphlets, Function(s) Service.GetNETopicPamphlets(s).NETopicPamphletList)
    End Sub

    <Fact>
    Public Sub NutritionEducationTopics()
        ' The editable Get and the read-only Get must both return what the Save wrote.
        SavesNewAndChanged("NutritionEducationTopic", "DescriptionDc", Function(e As NutritionEdTopicsDatasetEntity) e.NutritionEducationTopicList,
                           AddressOf Service.SaveNutritionEducationTopics, Function(s) Service.GetNutritionEducationTopics(s).NutritionEducationTopicList,
                           Function(s) Service.GetReadonlyNutritionEducationTopics(s).NutritionEducationTopicList)
    End Sub

    <Fact>
    Public Sub NutritionEducationSubTopics()
        SavesNewAndChanged("NutritionEducationSubTopic", "DescriptionDc", Function(e As NutritionEducationSubTopicDatasetEntity) e.NutritionEducationSubTopicList,
                           AddressOf Service.SaveNutritionEducationSubTopics, Function(s) Service.GetNutritionEducationSubTopics(s).NutritionEducationSubTopicList)
    End Sub

    <Fact>
    Public Sub NutritionEducationTitles()
        ' The title items are stored in the NutritionEducationClass table and carry their text in
        ' TitleDc rather than DescriptionDc.
        SavesNewAndChanged("NutritionEducationClass", "TitleDc", Function(e As NutritionEducationTitlesDatasetEntity) e.NutritionEducationTitleList,
                           AddressOf Service.SaveNutritionEducationTitles, Function(s) Service.GetNutritionEducationTitles(s).NutritionEducationTitleList)
    End Sub

    <Fact>
    Public Sub WaitList()
        SavesNewAndChanged("Waitlist", "DescriptionDc", Function(e As WaitlistDatasetEntity) e.WaitlistList,
                           AddressOf Service.SaveWaitList, Function(s) Service.GetWaitList(s).WaitlistList)
    End Sub

    <Fact>
    Public Sub SignaturePad()
        SavesNewAndChanged("SignaturePad", "DescriptionDc", Function(e As SignaturePadDatasetEntity) e.SignaturePadList,
                           AddressOf Service.SaveSignaturepad, Function(s) Service.GetSignaturepad(s).SignaturePadList)
    End Sub

    <Fact>
    Public Sub Risk()
        SavesNewAndChanged("Risk", "DescriptionDc", Function(e As RiskDatasetEntity) e.RiskList,
                           AddressOf Service.SaveRisk, Function(s) Service.GetRisk(s).RiskList)
    End Sub

    <Fact>
    Public Sub ProgramParticipation()
        SavesNewAndChanged("ProgramParticipation", "DescriptionDc", Function(e As ProgramParticipationDatasetEntity) e.ProgramParticipationList,
                           AddressOf Service.SaveProgramParticipation, Function(s) Service.GetProgramParticipation(s).ProgramParticipationList)
    End Sub

    <Fact>
    Public Sub Organization()
        ' Both GetOrganization and GetOrganizations are checked against the saved pair.
        SavesNewAndChanged("Organization", "DescriptionDc", Function(e As OrganizationDatasetEntity) e.OrganizationList,
                           AddressOf Service.SaveOrganization, Function(s) Service.GetOrganization(s).OrganizationList,
                           Function(s) Service.GetOrganizations(s).OrganizationList)
    End Sub

    <Fact>
    Public Sub IncomeGuidelines()
        SavesNewAndChanged("IncomeGuideline", "DescriptionDc", Function(e As IncomeGuidelinesDatasetEntity) e.IncomeGuidelineList,
                           AddressOf Service.SaveIncomeGuidelines, Function(s) Service.GetIncomeGuidelines(s).IncomeGuidelineList,
                           Function(s) Service.GetIncomeGuidelinesReadOnly(s).IncomeGuidelineList)
    End Sub

    <Fact>
    Public Sub ClinicStaffingProfiles()
        SavesNewAndChanged("ClinicStaffingProfile", "DescriptionDc", Function(e As ClinicStaffingProfileDatasetEntity) e.ClinicStaffingProfileList,
                           AddressOf Service.SaveClinicStaffingProfiles, Function(s) Service.GetClinicStaffingProfiles(s).ClinicStaffingProfileList)
    End Sub

    <Fact>
    Public Sub ClinicEducator()
        SavesNewAndChanged("ClinicEducator", "DescriptionDc", Function(e As ClinicEducatorDatasetEntity) e.ClinicEducatorList,
                           AddressOf Service.SaveClinicEducator, Function(s) Service.GetClinicEducator(s).ClinicEducatorList,
                           Function(s) Service.GetClinicEducators(s).ClinicEducatorList)
    End Sub

    <Fact>
    Public Sub BFPCSetup()
        ' BFPC items are read back through both GetBFPCSetup and GetBFPCs.
        SavesNewAndChanged("BFPC", "DescriptionDc", Function(e As BFPCSetupDatasetEntity) e.BFPCList,
                           AddressOf Service.SaveBFPCSetup, Function(s) Service.GetBFPCSetup(s).BFPCList, Function(s) Service.GetBFPCs(s).BFPCList)
    End Sub

    <Fact>
    Public Sub BFPCDocumentation()
        SavesNewAndChanged("BFPCDocumentation", "DescriptionDc", Function(e As BFPCDocumentationDatasetEntity) e.BFPCDocumentationList,
                           AddressOf Service.SaveBFPCDocumentation, Function(s) Service.GetBFPCDocumentation(s).BFPCDocumentationList)
    End Sub

    <Fact>
    Public Sub InterviewStarters()
        SavesNewAndChanged("InterviewStarter", "DescriptionDc", Function(e As InterviewStartersDatasetEntity) e.InterviewStarterList,
                           AddressOf Service.SaveInterviewStarters, Function(s) Service.GetInterviewStarters(s).InterviewStarterList)
    End Sub

    <Fact>
    Public Sub CardReaderTexts()
        SavesNewAndChanged("CardReaderText", "DescriptionDc", Function(e As CardReaderTextDatasetEntity) e.CardReaderTextList,
                           AddressOf Service.SaveCardReaderTexts, Function(s) Service.GetCardReaderTexts(s).CardReaderTextList,
                           Function(s) Service.GetCardReaderTextsReadOnly(s).CardReaderTextList)
    End Sub

    <Fact>
    Public Sub GrowthData()
        ' GrowthData has no Save here, so only a stored row is read back; the same holds for the
        ' tests below.
        ReadsStoredRows("GrowthData", Function(s) Service.GetGrowthData(s).GrowthDataList)
    End Sub

    <Fact>
    Public Sub BloodWorkRiskValues()
        ReadsStoredRows("BloodWorkRiskValue", Function(s) Service.GetBloodWorkRiskValues(s).BloodWorkRiskValueList)
    End Sub

    <Fact>
    Public Sub SignaturePadPrompts()
        ReadsStoredRows("SignaturePadPrompt", Function(s) Service.GetSignaturePadPrompts(s).SignaturePadPromptList)
    End Sub

    <Fact>
    Public Sub HotCardReasons()
        ReadsStoredRows("HotCardReason", Function(s) Service.GetHotCardReasons(s).HotCardReasonList)
    End Sub

    <Fact>
    Public Sub FMGrowingSeasonReadonly()
        ' This table is checked on StateAbbreviation with the value MI instead of the default
        ' DescriptionDc text.
        ReadsStoredRows("FMGrowingSeason", Function(s) Service.GetFMGrowingSeasonReadonly(s).FMGrowingSeasonList, "StateAbbreviation", "MI")
    End Sub

    <Fact>
    Public Sub FarmersMarketCount()
        ' The result is a list of FarmerMarket rows rather than a number, and it must hold the one
        ' stored row.
        ReadsStoredRows("FarmerMarket", Function(s) Service.GetFarmersMarketCount(s).FarmerMarketList)
    End Sub

    <Fact>
    Public Sub ParticipantFarmerCount()
        ReadsStoredRows("ParticipantFarmerCount", Function(s) Service.GetParticipantFarmerCount(s).ParticipantFarmerCountList)
    End Sub

    <Fact>
    Public Sub UIOutputTemplates()
        ' UIOutputTemplate rows come back from GetUIOutputTemplates under the default
        ' DescriptionDc check.
        ReadsStoredRows("UIOutputTemplate", Function(s) Service.GetUIOutputTemplates(s).UIOutputTemplateList)
    End Sub

End Class
