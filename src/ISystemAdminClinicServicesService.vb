' Declares the WCF service contract through which clients read and write clinic administration
' reference data, such as surveys, nutrition education topics, income guidelines, signature pad
' texts and farmers market growing seasons. Many operations come in Get/Save pairs over one
' dataset entity type. The Get takes the caller's session Guid and returns the entity, and the
' matching Save takes that entity and returns an entity of the same type. Read-only variants
' return separate entity types that no Save operation here accepts. A few operations take extra
' filter arguments or return a plain Integer.
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.SystemAdministration
Imports System.ServiceModel

''' <summary>
''' With no Name or Namespace set, WCF names the contract after the interface itself, so renaming
''' the interface changes the contract that clients bind to.
''' </summary>
<ServiceContract()>
Public Interface ISystemAdminClinicServicesService

    ''' <summary>
    ''' Every operation declares TALMEBEXServiceException as a fault, so clients can catch
    ''' FaultException(Of TALMEBEXServiceException). An operation without that declaration would
    ''' deliver the same fault untyped. Method names double as operation names and SOAP actions,
    ''' so renaming a method or adding an overload breaks existing clients.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetBloodWorkRiskValues(ByVal sessionId As Guid) As BusinessObjects.BloodWorkRiskValueDataSetEntity

    ''' <summary>
    ''' Returns the same entity type that SaveNETopicPamphlets accepts, so a client can fetch this
    ''' result, edit it and send it back.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetNETopicPamphlets(ByVal sessionId As Guid) As BusinessObjects.NETopicPamphletsDatasetEntity

    ''' <summary>
    ''' Save operations take no sessionId parameter, unlike the Gets. The entity crosses the wire by
    ''' value, so the caller's own instance is not updated; clients should keep the entity that
    ''' comes back rather than the one they sent.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveNETopicPamphlets(ByVal entity As BusinessObjects.NETopicPamphletsDatasetEntity) As BusinessObjects.NETopicPamphletsDatasetEntity

    ''' <summary>
    ''' Returns NutritionEducationTopicsDatasetEntity, not the NutritionEdTopicsDatasetEntity used
    ''' by GetNutritionEducationTopics and SaveNutritionEducationTopics. This result, like that of
    ''' GetNutritionEducationTopicsWithPamphlets, therefore cannot be passed to that save.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetReadonlyNutritionEducationTopics(ByVal sessionId As Guid) As BusinessObjects.NutritionEducationTopicsDatasetEntity

    ''' <summary>
    ''' Parameter names form part of each message's wire format, so renaming sessionId or category
    ''' breaks existing clients even when the types stay the same.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetNutritionEducationTopicsWithPamphlets(ByVal sessionId As Guid, ByVal category As String) As BusinessObjects.NutritionEducationTopicsDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetNutritionEducationSubTopics(ByVal sessionId As Guid) As BusinessObjects.NutritionEducationSubTopicDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveNutritionEducationSubTopics(ByVal entity As BusinessObjects.NutritionEducationSubTopicDatasetEntity) As BusinessObjects.NutritionEducationSubTopicDatasetEntity

    ''' <summary>
    ''' Returns the same SurveyDatasetEntity type as GetSurvey, so its result can be filled in and
    ''' passed to SaveSurvey.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetNewSurvey(ByVal sessionId As Guid) As BusinessObjects.SurveyDatasetEntity

    ''' <summary>
    ''' Each filter after sessionId is nullable, so a client can send Nothing for any of them.
    ''' LocalAgencyID is a Short?, so values above 32767 cannot be sent. The result type is separate
    ''' from SurveyDatasetEntity, and no save here accepts it.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetSurveySearch(ByVal sessionId As Guid, ByVal surveyName As String, ByVal clinicID As Integer?, ByVal LocalAgencyID As Short?, ByVal startDate As Date?, ByVal endTime As Date?) As BusinessObjects.SurveySearchResultsDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetWaitList(ByVal sessionId As Guid) As BusinessObjects.WaitlistDatasetEntity

    ''' <summary>
    ''' Takes the survey Guid as its own argument alongside the session. SaveSurvey likewise takes
    ''' an id next to the entity rather than only inside it.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetSurvey(ByVal sessionId As Guid, ByVal Id As Guid) As BusinessObjects.SurveyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetSurveys(ByVal sessionId As Guid) As BusinessObjects.SurveyReadonlyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetSignaturepad(ByVal sessionId As Guid) As BusinessObjects.SignaturePadDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetRisk(ByVal sessionId As Guid) As BusinessObjects.RiskDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetProgramParticipation(ByVal sessionId As Guid) As BusinessObjects.ProgramParticipationDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetOrganization(ByVal sessionId As Guid) As BusinessObjects.OrganizationDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetOrganizations(ByVal sessionId As Guid) As BusinessObjects.OrganizationReadOnlyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetGrowthData(ByVal sessionId As Guid) As BusinessObjects.GrowthDataDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetNutritionEducationTopics(ByVal sessionId As Guid) As BusinessObjects.NutritionEdTopicsDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetNutritionEducationTitles(ByVal sessionId As Guid) As BusinessObjects.NutritionEducationTitlesDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetIncomeGuidelines(ByVal sessionId As Guid) As BusinessObjects.IncomeGuidelinesDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetClinicStaffingProfiles(ByVal sessionId As Guid) As BusinessObjects.ClinicStaffingProfileDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetClinicEducator(ByVal sessionId As Guid) As BusinessObjects.ClinicEducatorDatasetEntity

    ''' <summary>
    ''' No Save operation in this contract accepts this read-only list type, or those returned by
    ''' GetBFPCs and GetOrganizations. Only the types returned by GetClinicEducator, GetBFPCSetup
    ''' and GetOrganization have matching saves.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetClinicEducators(ByVal sessionId As Guid) As BusinessObjects.ClinicEdudatorReadOnlyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetBFPCSetup(ByVal sessionId As Guid) As BusinessObjects.BFPCSetupDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetBFPCs(ByVal sessionId As Guid) As BusinessObjects.BFPCReadOnlyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetBFPCDocumentation(ByVal sessionId As Guid) As BusinessObjects.BFPCDocumentationDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetInterviewStarters(ByVal sessionId As Guid) As BusinessObjects.InterviewStartersDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveWaitList(ByVal entity As BusinessObjects.WaitlistDatasetEntity) As BusinessObjects.WaitlistDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveSurvey(ByVal id As Guid, ByVal entity As BusinessObjects.SurveyDatasetEntity) As BusinessObjects.SurveyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveSignaturepad(ByVal entity As BusinessObjects.SignaturePadDatasetEntity) As BusinessObjects.SignaturePadDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveRisk(ByVal entity As BusinessObjects.RiskDatasetEntity) As BusinessObjects.RiskDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveProgramParticipation(ByVal entity As BusinessObjects.ProgramParticipationDatasetEntity) As BusinessObjects.ProgramParticipationDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveOrganization(ByVal entity As BusinessObjects.OrganizationDatasetEntity) As BusinessObjects.OrganizationDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveNutritionEducationTopics(ByVal entity As BusinessObjects.NutritionEdTopicsDatasetEntity) As BusinessObjects.NutritionEdTopicsDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveNutritionEducationTitles(ByVal entity As BusinessObjects.NutritionEducationTitlesDatasetEntity) As BusinessObjects.NutritionEducationTitlesDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveIncomeGuidelines(ByVal entity As BusinessObjects.IncomeGuidelinesDatasetEntity) As BusinessObjects.IncomeGuidelinesDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveClinicStaffingProfiles(ByVal entity As BusinessObjects.ClinicStaffingProfileDatasetEntity) As BusinessObjects.ClinicStaffingProfileDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveClinicEducator(ByVal entity As BusinessObjects.ClinicEducatorDatasetEntity) As BusinessObjects.ClinicEducatorDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveBFPCSetup(ByVal entity As BusinessObjects.BFPCSetupDatasetEntity) As BusinessObjects.BFPCSetupDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveBFPCDocumentation(ByVal entity As BusinessObjects.BFPCDocumentationDatasetEntity) As BusinessObjects.BFPCDocumentationDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveInterviewStarters(ByVal entity As BusinessObjects.InterviewStartersDatasetEntity) As BusinessObjects.InterviewStartersDatasetEntity

    ''' <summary>
    ''' Filters by two string codes. It returns SignaturePadDatasetEntity, the same type as
    ''' GetSignaturepad, so SaveSignaturepad accepts its result.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetSignaturePadTextByCode(ByVal sessionId As Guid, ByVal typeCode As String, ByVal languageCode As String) As BusinessObjects.SignaturePadDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetIncomeGuidelinesReadOnly(ByVal sessionId As Guid) As BusinessObjects.IncomeGuidelinesReadOnlyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetHotCardReasons(ByVal sessionId As Guid) As BusinessObjects.HotCardReasonDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetFMGrowingSeasonReadonly(ByVal sessionId As Guid) As BusinessObjects.FMGrowingSeasonReadonlyDatasetEntity

    ''' <summary>
    ''' This pair differs from the other saves: SaveFMGrowingSeason takes a stateAbbreviation
    ''' argument alongside the entity, matching the filter that GetFMGrowingSeason takes. The
    ''' read-only variant takes no state.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetFMGrowingSeason(ByVal sessionId As Guid, ByVal stateAbbreviation As String) As BusinessObjects.FMGrowingSeasonDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveFMGrowingSeason(ByVal entity As BusinessObjects.FMGrowingSeasonDatasetEntity, ByVal stateAbbreviation As String) As BusinessObjects.FMGrowingSeasonDatasetEntity

    ''' <summary>
    ''' Returns a plain Integer rather than a dataset entity. ClnID is a Guid here, whereas the
    ''' clinic filter in GetSurveySearch is an Integer?.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetClinicRosterIds(ByVal sessionId As Guid, ByVal idType As String, ByVal ClnID As Guid, ByVal count As Integer) As Integer

    ''' <summary>
    ''' Has no matching Get operation in this contract; its EmergencyPrepDataSetEntity type appears
    ''' in no other operation here.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveEmergencyPrep(ByVal entity As BusinessObjects.EmergencyPrepDataSetEntity) As BusinessObjects.EmergencyPrepDataSetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetFarmersMarketCount(ByVal sessionId As Guid) As BusinessObjects.FarmerMarketCountDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetParticipantFarmerCount(ByVal sessionId As Guid) As BusinessObjects.ParticipantFarmerCountDataSetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetUIOutputTemplates(ByVal sessionId As Guid) As BusinessObjects.UIOutputTemplateDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetVendorPeerGroup(ByVal sessionId As Guid, ByVal vendorId As Guid) As BusinessObjects.VendorPeerGroupDatasetEntity

    ''' <summary>
    ''' Takes and returns MergeUtilityEntity, the only operation here whose entity type is not a
    ''' dataset entity.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function MergebBenefitFamilyData(ByVal entity As BusinessObjects.MergeUtilityEntity) As BusinessObjects.MergeUtilityEntity

    ''' <summary>
    ''' Returns a read-only prompt type, not SignaturePadDatasetEntity, so its result cannot be
    ''' passed to SaveSignaturepad.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetSignaturePadPrompts(ByVal sessionId As Guid) As BusinessObjects.SignaturePadPromptReadonlyDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetCardReaderTexts(ByVal sessionId As Guid) As BusinessObjects.CardReaderTextDatasetEntity

    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function SaveCardReaderTexts(ByVal entity As BusinessObjects.CardReaderTextDatasetEntity) As BusinessObjects.CardReaderTextDatasetEntity

    ''' <summary>
    ''' GetCardReaderTexts and SaveCardReaderTexts share CardReaderTextDatasetEntity. This read-only
    ''' variant returns a separate type that no save in this contract accepts.
    ''' </summary>
    <FaultContract(GetType(TALMEBEXServiceException)), OperationContract()>
    Function GetCardReaderTextsReadOnly(ByVal sessionId As Guid) As BusinessObjects.CardReaderTextReadOnlyDatasetEntity

End Interface
