Namespace TALMEBEX.SystemAdminClinicServicesBO

    ''' <summary>
    ''' Like the other classes here, a data contract whose members, plus the inherited ID and IsNew,
    ''' cross the service boundary. DatasetConvertor fills it by matching column names to property
    ''' names, so renaming a property quietly drops its column.
    ''' </summary>
    <DataContract()>
    Public Class GrowthData
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    ''' <summary>
    ''' Filled from the BloodWorkRiskValue table by BloodRiskValueConvertor, whose name differs from
    ''' this class.
    ''' </summary>
    <DataContract()>
    Public Class BloodWorkRiskValue
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class NETopicPamphlet
        Inherits ServiceBusinessObject

        ''' <summary>
        ''' Ties the pamphlet to a NutritionEducationTopic;
        ''' FillNutritionEducationTopicsPamphletItemsDataset keeps only topics whose ID appears in
        ''' this column.
        ''' </summary>
        <DataMember()> Public Property NETopic_ID As Guid
        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class NutritionEducationTopic
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String
        ''' <summary>
        ''' The value FillNutritionEducationTopicsPamphletItemsDataset filters on.
        ''' </summary>
        <DataMember()> Public Property Category As String

    End Class

    <DataContract()>
    Public Class NutritionEducationSubTopic
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    ''' <summary>
    ''' Its convertor reads the NutritionEducationClass table, so TitleDc is filled only if that
    ''' table has a TitleDc column.
    ''' </summary>
    <DataContract()>
    Public Class NutritionEducationTitle
        Inherits ServiceBusinessObject

        <DataMember()> Public Property TitleDc As String

    End Class

    <DataContract()>
    Public Class Survey
        Inherits ServiceBusinessObject

        <DataMember()> Public Property TitleDc As String
        ''' <summary>
        ''' Nullable because DatasetConvertor sets Nothing for a DBNull cell and writes DBNull back
        ''' for Nothing. Reflection SetValue does not widen numbers, so this needs an int column,
        ''' and FFLocalAgencyID needs a smallint one.
        ''' </summary>
        <DataMember()> Public Property FFClinicID As Integer?
        <DataMember()> Public Property FFLocalAgencyID As Short?
        ''' <summary>
        ''' Nullable for the same reason: an empty date cell round-trips as Nothing.
        ''' </summary>
        <DataMember()> Public Property BeginDt As Date?
        <DataMember()> Public Property EndDt As Date?

    End Class

    ' A survey found by the search: the members of Survey.
    <DataContract()>
    Public Class SurveySearchResult
        Inherits Survey
    End Class

    ''' <summary>
    ''' Read and saved through WaitlistDataset by way of WaitListConvertor.
    ''' </summary>
    <DataContract()>
    Public Class Waitlist
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class SignaturePad
        Inherits ServiceBusinessObject

        ''' <summary>
        ''' TypeCode and LanguageCode are the two values GetSignaturePadDatasetByCode filters on
        ''' together.
        ''' </summary>
        <DataMember()> Public Property TypeCode As String
        <DataMember()> Public Property LanguageCode As String
        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class SignaturePadPrompt
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class Risk
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class ProgramParticipation
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    ''' <summary>
    ''' Mapped by both OrganizationConvertor and OrganizationReadOnlyConvertor over the same
    ''' Organization table.
    ''' </summary>
    <DataContract()>
    Public Class Organization
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class IncomeGuideline
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class ClinicStaffingProfile
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class ClinicEducator
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class BFPC
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class BFPCDocumentation
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class InterviewStarter
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class HotCardReason
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class FMGrowingSeason
        Inherits ServiceBusinessObject

        ''' <summary>
        ''' The filter of FMGrowingSeasonDataset.GetFMGrowingSeason; the nullable dates below
        ''' round-trip DBNull as Nothing.
        ''' </summary>
        <DataMember()> Public Property StateAbbreviation As String
        <DataMember()> Public Property BeginDt As Date?
        <DataMember()> Public Property EndDt As Date?

    End Class

    <DataContract()>
    Public Class FarmerMarket
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class ParticipantFarmerCount
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    ''' <summary>
    ''' Only read: UIOutputTemplateDataset has a fill and no save.
    ''' </summary>
    <DataContract()>
    Public Class UIOutputTemplate
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

    <DataContract()>
    Public Class VendorPGFactor
        Inherits ServiceBusinessObject

        ''' <summary>
        ''' The filter of VendorPeerGroupDataset.FillVendorPeerGroup.
        ''' </summary>
        <DataMember()> Public Property Vendor_ID As Guid
        <DataMember()> Public Property DescriptionDc As String

    End Class

    ''' <summary>
    ''' Shared by CardReaderTextConvertor and its read-only counterpart, which name the same
    ''' CardReaderText table.
    ''' </summary>
    <DataContract()>
    Public Class CardReaderText
        Inherits ServiceBusinessObject

        <DataMember()> Public Property DescriptionDc As String

    End Class

End Namespace
