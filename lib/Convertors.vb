Namespace TALMEBEX.SystemAdminClinicServices

    ''' <summary>
    ''' Names the table and entity list for DatasetConvertor, which does all the copying. The name
    ''' must match the table GrowthDataDataset passes to FillTable, or Tables(tableName) returns
    ''' Nothing and loading throws.
    ''' </summary>
    Public Class GrowthDataConvertor
        Inherits DatasetConvertor(Of GrowthDataDatasetEntity, GrowthData)

        Public Sub New()
            MyBase.New("GrowthData", Function(entity) entity.GrowthDataList)
        End Sub

    End Class

    ''' <summary>
    ''' The table is BloodWorkRiskValue, as BloodWorkRiskValueDataSet.GetBloodRiskValueDataset names
    ''' it, though this class name shortens it.
    ''' </summary>
    Public Class BloodRiskValueConvertor
        Inherits DatasetConvertor(Of BloodWorkRiskValueDataSetEntity, BloodWorkRiskValue)

        Public Sub New()
            MyBase.New("BloodWorkRiskValue", Function(entity) entity.BloodWorkRiskValueList)
        End Sub

    End Class

    ''' <summary>
    ''' NETopicPamphletsDataset names the same table for FillTable and SaveTable, so this convertor
    ''' serves both directions.
    ''' </summary>
    Public Class NutritionEducationTopicPamphletsConvertor
        Inherits DatasetConvertor(Of NETopicPamphletsDatasetEntity, NETopicPamphlet)

        Public Sub New()
            MyBase.New("NETopicPamphlet", Function(entity) entity.NETopicPamphletList)
        End Sub

    End Class

    ''' <summary>
    ''' Read-only counterpart of NutritionEdTopicConvertor: same table and business object,
    ''' different entity type.
    ''' </summary>
    Public Class NutritionEducationTopicReadOnlyConvertor
        Inherits DatasetConvertor(Of NutritionEducationTopicsDatasetEntity, NutritionEducationTopic)

        Public Sub New()
            MyBase.New("NutritionEducationTopic", Function(entity) entity.NutritionEducationTopicList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with NutritionEdTopicsDataset, which can save. LoadCollectionIntoDataset needs ID as
    ''' the table's primary key for Rows.Find.
    ''' </summary>
    Public Class NutritionEdTopicConvertor
        Inherits DatasetConvertor(Of NutritionEdTopicsDatasetEntity, NutritionEducationTopic)

        Public Sub New()
            MyBase.New("NutritionEducationTopic", Function(entity) entity.NutritionEducationTopicList)
        End Sub

    End Class

    ''' <summary>
    ''' NutritionEducationSubTopicDataset names the same table for both its fill and its save.
    ''' </summary>
    Public Class NutritionEducationSubTopicConvertor
        Inherits DatasetConvertor(Of NutritionEducationSubTopicDatasetEntity, NutritionEducationSubTopic)

        Public Sub New()
            MyBase.New("NutritionEducationSubTopic", Function(entity) entity.NutritionEducationSubTopicList)
        End Sub

    End Class

    Public Class NutritionEducationTitleConvertor
        Inherits DatasetConvertor(Of NutritionEducationTitlesDatasetEntity, NutritionEducationTitle)

        Public Sub New()
            ' The table is NutritionEducationClass rather than NutritionEducationTitle, matching
            ' NutritionEducationTitlesDataset.
            MyBase.New("NutritionEducationClass", Function(entity) entity.NutritionEducationTitleList)
        End Sub

    End Class

    Public Class SurveyConvertor
        Inherits DatasetConvertor(Of SurveyDatasetEntity, Survey)

        Public Sub New()
            MyBase.New("Survey", Function(entity) entity.SurveyList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with SurveyReadonlyDataset, whose fill passes no WHERE clause.
    ''' </summary>
    Public Class SurveyReadonlyConvertor
        Inherits DatasetConvertor(Of SurveyReadonlyDatasetEntity, Survey)

        Public Sub New()
            MyBase.New("Survey", Function(entity) entity.SurveyList)
        End Sub

    End Class

    ''' <summary>
    ''' The objects are SurveySearchResult, so the list is SurveySearchResultList rather than
    ''' SurveyList, while the table is still Survey.
    ''' </summary>
    Public Class SurveySearchConvertor
        Inherits DatasetConvertor(Of SurveySearchResultsDatasetEntity, SurveySearchResult)

        Public Sub New()
            MyBase.New("Survey", Function(entity) entity.SurveySearchResultList)
        End Sub

    End Class

    ''' <summary>
    ''' WaitlistDataset names this table for both fill and save.
    ''' </summary>
    Public Class WaitListConvertor
        Inherits DatasetConvertor(Of WaitlistDatasetEntity, Waitlist)

        Public Sub New()
            MyBase.New("Waitlist", Function(entity) entity.WaitlistList)
        End Sub

    End Class

    ''' <summary>
    ''' Serves both SignaturePadDataset fills, the unfiltered one and the one narrowed by TypeCode
    ''' and LanguageCode.
    ''' </summary>
    Public Class SignaturePadConvertor
        Inherits DatasetConvertor(Of SignaturePadDatasetEntity, SignaturePad)

        Public Sub New()
            MyBase.New("SignaturePad", Function(entity) entity.SignaturePadList)
        End Sub

    End Class

    ''' <summary>
    ''' SignaturePadPromptReadonlyDataset has a fill and no save.
    ''' </summary>
    Public Class SignaturePadPromptReadonlyConvertor
        Inherits DatasetConvertor(Of SignaturePadPromptReadonlyDatasetEntity, SignaturePadPrompt)

        Public Sub New()
            MyBase.New("SignaturePadPrompt", Function(entity) entity.SignaturePadPromptList)
        End Sub

    End Class

    ''' <summary>
    ''' RiskDataset names the Risk table for fill and save.
    ''' </summary>
    Public Class RiskConvertor
        Inherits DatasetConvertor(Of RiskDatasetEntity, Risk)

        Public Sub New()
            MyBase.New("Risk", Function(entity) entity.RiskList)
        End Sub

    End Class

    ''' <summary>
    ''' ProgramParticipationDataset names this table for fill and save.
    ''' </summary>
    Public Class ProgramParticipationConvertor
        Inherits DatasetConvertor(Of ProgramParticipationDatasetEntity, ProgramParticipation)

        Public Sub New()
            MyBase.New("ProgramParticipation", Function(entity) entity.ProgramParticipationList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with OrganizationDataset, which can save; the read-only convertor below maps the same
    ''' table.
    ''' </summary>
    Public Class OrganizationConvertor
        Inherits DatasetConvertor(Of OrganizationDatasetEntity, Organization)

        Public Sub New()
            MyBase.New("Organization", Function(entity) entity.OrganizationList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with OrganizationReadOnlyDataset, which has no save.
    ''' </summary>
    Public Class OrganizationReadOnlyConvertor
        Inherits DatasetConvertor(Of OrganizationReadOnlyDatasetEntity, Organization)

        Public Sub New()
            MyBase.New("Organization", Function(entity) entity.OrganizationList)
        End Sub

    End Class

    ''' <summary>
    ''' IncomeGuidelinesDataset names this table for fill and save.
    ''' </summary>
    Public Class IncomeGuidelineConvertor
        Inherits DatasetConvertor(Of IncomeGuidelinesDatasetEntity, IncomeGuideline)

        Public Sub New()
            MyBase.New("IncomeGuideline", Function(entity) entity.IncomeGuidelineList)
        End Sub

    End Class

    ''' <summary>
    ''' Same table and object as IncomeGuidelineConvertor, for the read-only entity.
    ''' </summary>
    Public Class IncomeGuidelinesReadOnlyConvertor
        Inherits DatasetConvertor(Of IncomeGuidelinesReadOnlyDatasetEntity, IncomeGuideline)

        Public Sub New()
            MyBase.New("IncomeGuideline", Function(entity) entity.IncomeGuidelineList)
        End Sub

    End Class

    ''' <summary>
    ''' ClinicStaffingProfileDataset names this table for fill and save.
    ''' </summary>
    Public Class ClinicStaffingProfileConvertor
        Inherits DatasetConvertor(Of ClinicStaffingProfileDatasetEntity, ClinicStaffingProfile)

        Public Sub New()
            MyBase.New("ClinicStaffingProfile", Function(entity) entity.ClinicStaffingProfileList)
        End Sub

    End Class

    ''' <summary>
    ''' ClinicEducatorDataset names this table for fill and save.
    ''' </summary>
    Public Class ClinicEducatorConvertor
        Inherits DatasetConvertor(Of ClinicEducatorDatasetEntity, ClinicEducator)

        Public Sub New()
            MyBase.New("ClinicEducator", Function(entity) entity.ClinicEducatorList)
        End Sub

    End Class

    ''' <summary>
    ''' Takes the entity spelled ClinicEdudatorReadOnlyDatasetEntity, which matches
    ''' ClinicEdudatorReadOnlyDataset.
    ''' </summary>
    Public Class ClinicEducatorReadOnlyConvertor
        Inherits DatasetConvertor(Of ClinicEdudatorReadOnlyDatasetEntity, ClinicEducator)

        Public Sub New()
            MyBase.New("ClinicEducator", Function(entity) entity.ClinicEducatorList)
        End Sub

    End Class

    ''' <summary>
    ''' BFPCSetupDataset names the BFPC table for fill and save.
    ''' </summary>
    Public Class BFPCSetupConvertor
        Inherits DatasetConvertor(Of BFPCSetupDatasetEntity, BFPC)

        Public Sub New()
            MyBase.New("BFPC", Function(entity) entity.BFPCList)
        End Sub

    End Class

    ''' <summary>
    ''' Read-only counterpart over the same BFPC table.
    ''' </summary>
    Public Class BFPCReadOnlyConvertor
        Inherits DatasetConvertor(Of BFPCReadOnlyDatasetEntity, BFPC)

        Public Sub New()
            MyBase.New("BFPC", Function(entity) entity.BFPCList)
        End Sub

    End Class

    ''' <summary>
    ''' BFPCDocumentationDataset names this table for fill and save.
    ''' </summary>
    Public Class BFPCDocumentationConvertor
        Inherits DatasetConvertor(Of BFPCDocumentationDatasetEntity, BFPCDocumentation)

        Public Sub New()
            MyBase.New("BFPCDocumentation", Function(entity) entity.BFPCDocumentationList)
        End Sub

    End Class

    ''' <summary>
    ''' InterviewStartersDataset names this table for fill and save.
    ''' </summary>
    Public Class InterviewStarterConvertor
        Inherits DatasetConvertor(Of InterviewStartersDatasetEntity, InterviewStarter)

        Public Sub New()
            MyBase.New("InterviewStarter", Function(entity) entity.InterviewStarterList)
        End Sub

    End Class

    ''' <summary>
    ''' HotCardReasonDataset has a fill and no save.
    ''' </summary>
    Public Class HotCardReasonDatasetConvertor
        Inherits DatasetConvertor(Of HotCardReasonDatasetEntity, HotCardReason)

        Public Sub New()
            MyBase.New("HotCardReason", Function(entity) entity.HotCardReasonList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with the fill that passes no state filter; FMGrowingSeasonDatasetConvertor covers the
    ''' one-state dataset.
    ''' </summary>
    Public Class FMGrowingSeasonReadonlyConvertor
        Inherits DatasetConvertor(Of FMGrowingSeasonReadonlyDatasetEntity, FMGrowingSeason)

        Public Sub New()
            MyBase.New("FMGrowingSeason", Function(entity) entity.FMGrowingSeasonList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with FMGrowingSeasonDataset, whose fill is narrowed to one StateAbbreviation and which
    ''' can save the table back.
    ''' </summary>
    Public Class FMGrowingSeasonDatasetConvertor
        Inherits DatasetConvertor(Of FMGrowingSeasonDatasetEntity, FMGrowingSeason)

        Public Sub New()
            MyBase.New("FMGrowingSeason", Function(entity) entity.FMGrowingSeasonList)
        End Sub

    End Class

    ''' <summary>
    ''' The entity is FarmerMarketCountDatasetEntity, yet the table and list are FarmerMarket.
    ''' </summary>
    Public Class FarmerMarketConvertor
        Inherits DatasetConvertor(Of FarmerMarketCountDatasetEntity, FarmerMarket)

        Public Sub New()
            MyBase.New("FarmerMarket", Function(entity) entity.FarmerMarketList)
        End Sub

    End Class

    ''' <summary>
    ''' ParticipantFarmerCountDataSet has a fill and no save.
    ''' </summary>
    Public Class ParticipantFarmerCountConvertor
        Inherits DatasetConvertor(Of ParticipantFarmerCountDataSetEntity, ParticipantFarmerCount)

        Public Sub New()
            MyBase.New("ParticipantFarmerCount", Function(entity) entity.ParticipantFarmerCountList)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs with UIOutputTemplateDataset.Fill, which names this table.
    ''' </summary>
    Public Class UIOutputTemplateReadOnlyConvertor
        Inherits DatasetConvertor(Of UIOutputTemplateDatasetEntity, UIOutputTemplate)

        Public Sub New()
            MyBase.New("UIOutputTemplate", Function(entity) entity.UIOutputTemplateList)
        End Sub

    End Class

    Public Class VendorPGFactorConvertor
        Inherits DatasetConvertor(Of VendorPeerGroupDatasetEntity, VendorPGFactor)

        Public Sub New()
            MyBase.New("VendorPGFactor", Function(entity) entity.VendorPGFactorList)
        End Sub

    End Class

    ''' <summary>
    ''' CardReaderTextDataset names this table for fill and save.
    ''' </summary>
    Public Class CardReaderTextConvertor
        Inherits DatasetConvertor(Of CardReaderTextDatasetEntity, CardReaderText)

        Public Sub New()
            MyBase.New("CardReaderText", Function(entity) entity.CardReaderTextList)
        End Sub

    End Class

    ''' <summary>
    ''' Read-only counterpart over the same CardReaderText table.
    ''' </summary>
    Public Class CardReaderTextReadOnlyConvertor
        Inherits DatasetConvertor(Of CardReaderTextReadOnlyDatasetEntity, CardReaderText)

        Public Sub New()
            MyBase.New("CardReaderText", Function(entity) entity.CardReaderTextList)
        End Sub

    End Class

    ''' <summary>
    ''' Writes into the FI table that EmergencyPrepDataSet builds in its constructor, keyed on ID as
    ''' Rows.Find requires. Only properties named ID, Part_ID, Cln_ID or SFI_ID can reach its
    ''' columns.
    ''' </summary>
    Public Class EmergencyPrepConvertor
        Inherits DatasetConvertor(Of EmergencyPrepDataSetEntity, FI)

        Public Sub New()
            MyBase.New("FI", Function(entity) entity.FIList)
        End Sub

    End Class

End Namespace
