Namespace TALMEBEX.Services.SystemAdministration.BusinessObjects

    ''' <summary>
    ''' Each class below wraps one or two ServiceLists as data contract members, so a whole set of
    ''' rows travels in one message along with whatever ServiceEntity carries. No Name is given, so
    ''' the class and property names are the contract names, and renaming either changes what the
    ''' DataContractSerializer writes and expects to read.
    ''' </summary>
    <DataContract()>
    Public Class GrowthDataDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' The New initializer gives an entity built in code an empty list to add to. The
        ''' DataContractSerializer does not run initializers when it reads a message, so a received
        ''' list holds only what that message carried.
        ''' </summary>
        <DataMember()> Public Property GrowthDataList As New ServiceList(Of GrowthData)

    End Class

    <DataContract()>
    Public Class BloodWorkRiskValueDataSetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property BloodWorkRiskValueList As New ServiceList(Of BloodWorkRiskValue)

    End Class

    <DataContract()>
    Public Class NETopicPamphletsDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' A pamphlet points at its topic by NETopic_ID, and the topics-with-pamphlets read keeps a
        ''' topic only when such a pamphlet exists.
        ''' </summary>
        <DataMember()> Public Property NETopicPamphletList As New ServiceList(Of NETopicPamphlet)

    End Class

    <DataContract()>
    Public Class NutritionEducationTopicsDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' NutritionEdTopicsDatasetEntity below has the same member name and element type; the two
        ''' are separate contract types of the same shape, told apart only by their class name.
        ''' </summary>
        <DataMember()> Public Property NutritionEducationTopicList As New ServiceList(Of NutritionEducationTopic)

    End Class

    <DataContract()>
    Public Class NutritionEdTopicsDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property NutritionEducationTopicList As New ServiceList(Of NutritionEducationTopic)

    End Class

    <DataContract()>
    Public Class NutritionEducationSubTopicDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property NutritionEducationSubTopicList As New ServiceList(Of NutritionEducationSubTopic)

    End Class

    <DataContract()>
    Public Class NutritionEducationTitlesDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property NutritionEducationTitleList As New ServiceList(Of NutritionEducationTitle)

    End Class

    <DataContract()>
    Public Class SurveyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property SurveyList As New ServiceList(Of Survey)

    End Class

    <DataContract()>
    Public Class SurveyReadonlyDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' Same member, name and element type as SurveyDatasetEntity; the readonly variant differs
        ''' only as a contract type, and so do the other ReadOnly and Readonly pairs in this file.
        ''' </summary>
        <DataMember()> Public Property SurveyList As New ServiceList(Of Survey)

    End Class

    <DataContract()>
    Public Class SurveySearchResultsDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property SurveySearchResultList As New ServiceList(Of SurveySearchResult)

    End Class

    <DataContract()>
    Public Class WaitlistDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property WaitlistList As New ServiceList(Of Waitlist)

    End Class

    <DataContract()>
    Public Class SignaturePadDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property SignaturePadList As New ServiceList(Of SignaturePad)

    End Class

    <DataContract()>
    Public Class SignaturePadPromptReadonlyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property SignaturePadPromptList As New ServiceList(Of SignaturePadPrompt)

    End Class

    <DataContract()>
    Public Class RiskDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property RiskList As New ServiceList(Of Risk)

    End Class

    <DataContract()>
    Public Class ProgramParticipationDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property ProgramParticipationList As New ServiceList(Of ProgramParticipation)

    End Class

    <DataContract()>
    Public Class OrganizationDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property OrganizationList As New ServiceList(Of Organization)

    End Class

    <DataContract()>
    Public Class OrganizationReadOnlyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property OrganizationList As New ServiceList(Of Organization)

    End Class

    <DataContract()>
    Public Class IncomeGuidelinesDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property IncomeGuidelineList As New ServiceList(Of IncomeGuideline)

    End Class

    <DataContract()>
    Public Class IncomeGuidelinesReadOnlyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property IncomeGuidelineList As New ServiceList(Of IncomeGuideline)

    End Class

    <DataContract()>
    Public Class ClinicStaffingProfileDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property ClinicStaffingProfileList As New ServiceList(Of ClinicStaffingProfile)

    End Class

    <DataContract()>
    Public Class ClinicEducatorDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property ClinicEducatorList As New ServiceList(Of ClinicEducator)

    End Class

    <DataContract()>
    Public Class ClinicEdudatorReadOnlyDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' Its list member matches ClinicEducatorDatasetEntity's exactly, so moving items between
        ''' the two needs only a copy of the list, not a conversion.
        ''' </summary>
        <DataMember()> Public Property ClinicEducatorList As New ServiceList(Of ClinicEducator)

    End Class

    <DataContract()>
    Public Class BFPCSetupDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property BFPCList As New ServiceList(Of BFPC)

    End Class

    <DataContract()>
    Public Class BFPCReadOnlyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property BFPCList As New ServiceList(Of BFPC)

    End Class

    <DataContract()>
    Public Class BFPCDocumentationDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property BFPCDocumentationList As New ServiceList(Of BFPCDocumentation)

    End Class

    <DataContract()>
    Public Class InterviewStartersDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property InterviewStarterList As New ServiceList(Of InterviewStarter)

    End Class

    <DataContract()>
    Public Class HotCardReasonDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property HotCardReasonList As New ServiceList(Of HotCardReason)

    End Class

    <DataContract()>
    Public Class FMGrowingSeasonReadonlyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property FMGrowingSeasonList As New ServiceList(Of FMGrowingSeason)

    End Class

    <DataContract()>
    Public Class FMGrowingSeasonDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property FMGrowingSeasonList As New ServiceList(Of FMGrowingSeason)

    End Class

    <DataContract()>
    Public Class FarmerMarketCountDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' The member holds FarmerMarket items themselves; the class declares no count member.
        ''' </summary>
        <DataMember()> Public Property FarmerMarketList As New ServiceList(Of FarmerMarket)

    End Class

    <DataContract()>
    Public Class ParticipantFarmerCountDataSetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property ParticipantFarmerCountList As New ServiceList(Of ParticipantFarmerCount)

    End Class

    <DataContract()>
    Public Class UIOutputTemplateDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property UIOutputTemplateList As New ServiceList(Of UIOutputTemplate)

    End Class

    <DataContract()>
    Public Class VendorPeerGroupDatasetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' The vendor peer group read fills this list with the factors whose Vendor_ID is the
        ''' vendor asked for, and with no other vendor's.
        ''' </summary>
        <DataMember()> Public Property VendorPGFactorList As New ServiceList(Of VendorPGFactor)

    End Class

    <DataContract()>
    Public Class CardReaderTextDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property CardReaderTextList As New ServiceList(Of CardReaderText)

    End Class

    <DataContract()>
    Public Class CardReaderTextReadOnlyDatasetEntity
        Inherits ServiceEntity

        <DataMember()> Public Property CardReaderTextList As New ServiceList(Of CardReaderText)

    End Class

    <DataContract()>
    Public Class EmergencyPrepDataSetEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' Each FI points at its clinic through Cln_ID and at a state FI through SFI_ID. When a
        ''' stored state FI has the same contents, the save points the FI at that stored one instead
        ''' of the ID sent.
        ''' </summary>
        <DataMember()> Public Property FIList As New ServiceList(Of FI)
        ''' <summary>
        ''' A StateRx carries its SRxContents, each of those its StateFI, and each StateFI its
        ''' SFIContents, so the whole tree goes in one member. The entity that SaveEmergencyPrep
        ''' returns comes back with this list empty.
        ''' </summary>
        <DataMember()> Public Property StateRxList As New ServiceList(Of StateRx)

    End Class

    ''' <summary>
    ''' No members are declared, so this entity carries only what ServiceEntity gives it, such as
    ''' the SessionID.
    ''' </summary>
    <DataContract()>
    Public Class ClinicRosterDatasetEntity
        Inherits ServiceEntity
    End Class

    <DataContract()>
    Public Class MergeUtilityEntity
        Inherits ServiceEntity

        ''' <summary>
        ''' One entry per table change, and each entry can name many records of that table.
        ''' </summary>
        <DataMember()> Public Property MergeUtilityDataChangeList As New ServiceList(Of MergeUtilityDataChange)

    End Class

    ' One change of a merge: the records of a table that are to point at ChangeToId, or to take SetClause.
    <DataContract()>
    Public Class MergeUtilityDataChange

        <DataMember()> Public Property TableName As String
        ''' <summary>
        ''' Several records of one table share one change, so a single entry can carry a whole batch
        ''' of IDs.
        ''' </summary>
        <DataMember()> Public Property RecordId As New List(Of Guid)
        ''' <summary>
        ''' ChangeToId and SetClause are separate members, so one change can carry either or both;
        ''' nothing in this class requires exactly one.
        ''' </summary>
        <DataMember()> Public Property ChangeToId As Guid
        <DataMember()> Public Property SetClause As String

    End Class

End Namespace
