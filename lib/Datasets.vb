Namespace TALMEBEX.Services.SystemAdministration.Datasets

    ''' <summary>
    ''' Each class here only names its table, plus an optional WHERE clause and parameters, for
    ''' FillTable and SaveTable. The table name must match what the paired convertor gives
    ''' DatasetConvertor.
    ''' </summary>
    Public Class GrowthDataDataset
        Inherits ServiceDataset

        Public Sub FillGrowthDataDataset()
            FillTable("GrowthData")
        End Sub

    End Class

    Public Class BloodWorkRiskValueDataSet
        Inherits ServiceDataset

        ''' <summary>
        ''' Despite the Get prefix, it returns nothing; it makes the same single-argument FillTable
        ''' call as the other fills.
        ''' </summary>
        Public Sub GetBloodRiskValueDataset()
            FillTable("BloodWorkRiskValue")
        End Sub

    End Class

    Public Class NETopicPamphletsDataset
        Inherits ServiceDataset

        Public Sub FillNETopicPamphletsDataset()
            FillTable("NETopicPamphlet")
        End Sub

        ''' <summary>
        ''' Only the table name is passed, so changes made through LoadCollectionIntoDataset have to
        ''' be in the table before this call.
        ''' </summary>
        Public Sub SaveNETopicPamphletsDataset()
            SaveTable("NETopicPamphlet")
        End Sub

    End Class

    ''' <summary>
    ''' Fill-only counterpart of NutritionEdTopicsDataset over the same NutritionEducationTopic
    ''' table.
    ''' </summary>
    Public Class NutritionEducationTopicsDataset
        Inherits ServiceDataset

        Public Sub FillNutritionEducationTopicsDataset()
            FillTable("NutritionEducationTopic")
        End Sub

        ' The topics of the category that have at least one pamphlet.
        Public Sub FillNutritionEducationTopicsPamphletItemsDataset(category As String)
            ' Category is bound as @category, not joined into the text; a category with no
            ' pamphlet topics gives an empty result.
            FillTable("NutritionEducationTopic", "WHERE Category = @category AND ID IN (SELECT NETopic_ID FROM NETopicPamphlet)",
                      {New SqlParameter("@category", category)})
        End Sub

    End Class

    Public Class NutritionEdTopicsDataset
        Inherits ServiceDataset

        Public Sub FillNutritionEducationTopicsDataset()
            FillTable("NutritionEducationTopic")
        End Sub

        Public Sub SaveNutritionEducationTopicsDataset()
            SaveTable("NutritionEducationTopic")
        End Sub

    End Class

    Public Class NutritionEducationSubTopicDataset
        Inherits ServiceDataset

        Public Sub FillNutritionEducationSubTopic()
            FillTable("NutritionEducationSubTopic")
        End Sub

        Public Sub SaveNutritionEducationSubTopicDataset()
            SaveTable("NutritionEducationSubTopic")
        End Sub

    End Class

    Public Class NutritionEducationTitlesDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' The table is NutritionEducationClass, the same name NutritionEducationTitleConvertor
        ''' uses.
        ''' </summary>
        Public Sub FillNutritionEducationClassDataset()
            FillTable("NutritionEducationClass")
        End Sub

        Public Sub SaveNutritionEducationClassDataset()
            SaveTable("NutritionEducationClass")
        End Sub

    End Class

    ''' <summary>
    ''' The only survey class here that calls SaveTable.
    ''' </summary>
    Public Class SurveyDataset
        Inherits ServiceDataset

        Public Function GetSurveyDataset(id As Guid) As DataSet
            Return FillTable("Survey", "WHERE ID = @id", {New SqlParameter("@id", id)})
        End Function

        Public Sub SaveSurveyDataset()
            SaveTable("Survey")
        End Sub

    End Class

    Public Class SurveyReadonlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Same Survey table as SurveyDataset, with no WHERE clause.
        ''' </summary>
        Public Sub FillSurveyReadonlyDataset()
            FillTable("Survey")
        End Sub

    End Class

    Public Class SurveySearchResultsDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Passes no search condition, so it makes the same call as the read-only survey fill.
        ''' </summary>
        Public Sub FillSearchSurveyResult()
            FillTable("Survey")
        End Sub

    End Class

    Public Class WaitlistDataset
        Inherits ServiceDataset

        Public Sub FillWaitListsDataset()
            FillTable("Waitlist")
        End Sub

        Public Sub SaveWaitlistDataset()
            SaveTable("Waitlist")
        End Sub

    End Class

    ''' <summary>
    ''' Two fills and one save over the SignaturePad table.
    ''' </summary>
    Public Class SignaturePadDataset
        Inherits ServiceDataset

        Public Sub FillSignaturePadDataset()
            FillTable("SignaturePad")
        End Sub

        ''' <summary>
        ''' Both codes are bound as parameters and must match together; returns FillTable's DataSet,
        ''' while FillSignaturePadDataset returns nothing.
        ''' </summary>
        Public Function GetSignaturePadDatasetByCode(typeCode As String, languageCode As String) As DataSet
            Return FillTable("SignaturePad", "WHERE TypeCode = @typeCode AND LanguageCode = @languageCode",
                             {New SqlParameter("@typeCode", typeCode), New SqlParameter("@languageCode", languageCode)})
        End Function

        Public Sub SaveSignaturePadDataset()
            SaveTable("SignaturePad")
        End Sub

    End Class

    Public Class SignaturePadPromptReadonlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Prompts have a fill and no save.
        ''' </summary>
        Public Sub FillSignaturePadPrompt()
            FillTable("SignaturePadPrompt")
        End Sub

    End Class

    Public Class RiskDataset
        Inherits ServiceDataset

        Public Sub FillRiskDataset()
            FillTable("Risk")
        End Sub

        Public Sub SaveRiskDataset()
            SaveTable("Risk")
        End Sub

    End Class

    Public Class ProgramParticipationDataset
        Inherits ServiceDataset

        Public Sub FillProgramParticipationDataset()
            FillTable("ProgramParticipation")
        End Sub

        Public Sub SaveProgramParticipationDataset()
            SaveTable("ProgramParticipation")
        End Sub

    End Class

    Public Class OrganizationDataset
        Inherits ServiceDataset

        Public Sub FillOrganizationDataset()
            FillTable("Organization")
        End Sub

        Public Sub SaveOrganizationDataset()
            SaveTable("Organization")
        End Sub

    End Class

    Public Class OrganizationReadOnlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Names the Organization table with no save beside it, the read-only side of
        ''' OrganizationDataset.
        ''' </summary>
        Public Sub FillOragainzationDataset()
            FillTable("Organization")
        End Sub

    End Class

    Public Class IncomeGuidelinesDataset
        Inherits ServiceDataset

        Public Sub FillIncomeGuidelineDataset()
            FillTable("IncomeGuideline")
        End Sub

        Public Sub SaveIncomeGuidelineDataset()
            SaveTable("IncomeGuideline")
        End Sub

    End Class

    Public Class IncomeGuidelinesReadOnlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Read-only counterpart of IncomeGuidelinesDataset, naming the same IncomeGuideline table.
        ''' </summary>
        Public Sub FillIncomeGuideLines()
            FillTable("IncomeGuideline")
        End Sub

    End Class

    Public Class ClinicStaffingProfileDataset
        Inherits ServiceDataset

        Public Sub FillClinicStaffingProfileDataset()
            FillTable("ClinicStaffingProfile")
        End Sub

        Public Sub SaveClinicStaffingProfileDataset()
            SaveTable("ClinicStaffingProfile")
        End Sub

    End Class

    Public Class ClinicEducatorDataset
        Inherits ServiceDataset

        Public Sub FillClinicEducatorDataset()
            FillTable("ClinicEducator")
        End Sub

        Public Sub SaveClinicEducatorDataset()
            SaveTable("ClinicEducator")
        End Sub

    End Class

    Public Class ClinicEdudatorReadOnlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Names the ClinicEducator table; ClinicEducatorReadOnlyConvertor takes this class's
        ''' entity.
        ''' </summary>
        Public Sub FillGetClinicEducator()
            FillTable("ClinicEducator")
        End Sub

    End Class

    Public Class BFPCSetupDataset
        Inherits ServiceDataset

        Public Sub FillBFPCDataset()
            FillTable("BFPC")
        End Sub

        Public Sub SaveBFPCSetupDataset()
            SaveTable("BFPC")
        End Sub

    End Class

    Public Class BFPCReadOnlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Same method name and table as BFPCSetupDataset.FillBFPCDataset, without the save.
        ''' </summary>
        Public Sub FillBFPCDataset()
            FillTable("BFPC")
        End Sub

    End Class

    Public Class BFPCDocumentationDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' BFPCDocumentationConvertor uses the same table name as this fill and the save below.
        ''' </summary>
        Public Sub FillBFPCDocumentationsDataset()
            FillTable("BFPCDocumentation")
        End Sub

        Public Sub SaveBFPCDocumentationsDataset()
            SaveTable("BFPCDocumentation")
        End Sub

    End Class

    Public Class InterviewStartersDataset
        Inherits ServiceDataset

        Public Sub FillInterviewStartersDataset()
            FillTable("InterviewStarter")
        End Sub

        Public Sub SaveInterviewStarters()
            SaveTable("InterviewStarter")
        End Sub

    End Class

    Public Class HotCardReasonDataset
        Inherits ServiceDataset

        Public Sub FillHotCardReasonDataset()
            FillTable("HotCardReason")
        End Sub

    End Class

    Public Class FMGrowingSeasonReadonlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' No state filter, unlike GetFMGrowingSeason in the next class.
        ''' </summary>
        Public Sub FillFMGrowingSeasonReadonly()
            FillTable("FMGrowingSeason")
        End Sub

    End Class

    Public Class FMGrowingSeasonDataset
        Inherits ServiceDataset

        Public Function GetFMGrowingSeason(stateAbbreviation As String) As DataSet
            Return FillTable("FMGrowingSeason", "WHERE StateAbbreviation = @stateAbbreviation",
                             {New SqlParameter("@stateAbbreviation", stateAbbreviation)})
        End Function

        Public Sub SaveFMGrowingSeasonDataset()
            SaveTable("FMGrowingSeason")
        End Sub

    End Class

    Public Class FarmerMarketCountDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Passes the FarmerMarket table, the name FarmerMarketConvertor reads.
        ''' </summary>
        Public Sub FillFarmerMarketDataset()
            FillTable("FarmerMarket")
        End Sub

    End Class

    Public Class ParticipantFarmerCountDataSet
        Inherits ServiceDataset

        ''' <summary>
        ''' Fill only; ParticipantFarmerCountConvertor reads the table under the same name.
        ''' </summary>
        Public Sub FillParticipantFarmerCountDataset()
            FillTable("ParticipantFarmerCount")
        End Sub

    End Class

    Public Class UIOutputTemplateDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Named plain Fill, unlike the other classes, but makes the same single-argument FillTable
        ''' call.
        ''' </summary>
        Public Sub Fill()
            FillTable("UIOutputTemplate")
        End Sub

    End Class

    Public Class VendorPeerGroupDataset
        Inherits ServiceDataset

        Public Sub FillVendorPeerGroup(vendorId As Guid)
            FillTable("VendorPGFactor", "WHERE Vendor_ID = @vendorId", {New SqlParameter("@vendorId", vendorId)})
        End Sub

    End Class

    Public Class CardReaderTextDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Named Get but returns nothing; it makes a plain FillTable call.
        ''' </summary>
        Public Sub GetCardReaderTexts()
            FillTable("CardReaderText")
        End Sub

        Public Sub SaveCardReaderTexts()
            SaveTable("CardReaderText")
        End Sub

    End Class

    Public Class CardReaderTextReadOnlyDataset
        Inherits ServiceDataset

        ''' <summary>
        ''' Same call as CardReaderTextDataset.GetCardReaderTexts, with no save beside it.
        ''' </summary>
        Public Sub GetCardReaderTexts()
            FillTable("CardReaderText")
        End Sub

    End Class

    ' Never filled: its FI table has its columns from the start.
    Public Class EmergencyPrepDataSet
        Inherits ServiceDataset

        Public Sub New()
            Dim table = Tables.Add("FI")
            ' All four columns take Guid values; DatasetConvertor copies only from properties
            ' whose names match these.
            For Each name In {"ID", "Part_ID", "Cln_ID", "SFI_ID"}
                table.Columns.Add(name, GetType(Guid))
            Next
            ' Without this key, Rows.Find in LoadCollectionIntoDataset throws
            ' MissingPrimaryKeyException.
            table.PrimaryKey = {table.Columns("ID")}
        End Sub

        Public Sub SaveEmergencyPrepDataSet()
            ' The rows come from EmergencyPrepConvertor: rows for new objects stay Added, while
            ' others are accepted first and then edited.
            SaveTable("FI")
        End Sub

    End Class

End Namespace
