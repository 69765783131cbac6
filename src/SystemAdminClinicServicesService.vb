Imports TALMEBEX.MPSCWICBusinessObjects
Imports TALMEBEX.SystemAdminClinicServicesBO
Imports TALMEBEX.SystemAdminClinicServices
Imports TALMEBEX.ActiveSessionService
Imports TALMEBEX.ErrorLoggingServices.Services
Imports TALMEBEX.Services
Imports TALMEBEX.Services.ServiceUtility
Imports TALMEBEX.Services.Base
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.SystemAdministration.BusinessObjects
Imports TALMEBEX.Services.SystemAdministration.Datasets
Imports System.ServiceModel
Imports System.Collections.Generic

''' <summary>
''' Implementation class of ISystemAdminClinicServicesService
''' </summary>
''' <remarks></remarks>
Public Class SystemAdminClinicServicesService
    Implements ISystemAdminClinicServicesService, IDisposable

    Private disposedValue As Boolean = False        ' To detect redundant calls

#Region "GrowthData"

    ''' <summary>
    ''' Return GrowthDataDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGrowthData(ByVal sessionId As Guid) As GrowthDataDatasetEntity Implements ISystemAdminClinicServicesService.GetGrowthData
        ' Starts as an empty entity, but every path that reaches the Return has replaced it with
        ' the convertor's result, because any earlier failure ends in a thrown fault instead.
        Dim entity As New GrowthDataDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session is checked before any data is read. A missing session throws inside
                ' the Try, so it goes through the same logging and fault path as a data error, and
                ' the caller gets a FaultException rather than an empty result.
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New GrowthDataDataset()
            ' The dataset belongs to this call alone. It is filled first and then handed to the
            ' convertor, which builds the business-object collection that is returned.
            dataSet.FillGrowthDataDataset()
            entity = New GrowthDataConvertor().LoadDatasetIntoCollection(dataSet)
            ' Clear empties the dataset's tables once the convertor has produced the entity. The
            ' reference is then set to Nothing because nothing later in the method uses the
            ' dataset.
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            ' SaveErrorLog returns a tracking number, which is passed into
            ' TALMEBEXServiceException. The fault the client receives therefore carries the same
            ' number as the stored log entry. The tag string names the operation in the log.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetGrowthData")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            ' FaultException(Of TALMEBEXServiceException) sends the detail object to the client as
            ' a typed fault, with the message as its FaultReason and the fault code fixed at
            ' "Service". The original exception is not rethrown, so callers see only the fault.
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

#End Region

#Region "SurveySearchResults"

    ''' <summary>
    ''' Return SurveySearchResultsDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSurveySearch(ByVal sessionId As Guid, surveyName As String, clinicID As Integer?, localAgencyID As Short?, startDate As Date?, endDate As Date?) As SurveySearchResultsDatasetEntity Implements ISystemAdminClinicServicesService.GetSurveySearch
        ' This entity is filled with every search row and then trimmed in place, so the object
        ' returned is the same one the convertor produced.
        Dim entity As New SurveySearchResultsDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New SurveySearchResultsDataset()
            ' All survey search rows are loaded without any criteria. Narrowing by name, clinic,
            ' agency and dates happens afterwards in memory, so the database work is the same
            ' however selective the arguments are.
            dataSet.FillSearchSurveyResult()
            entity = New SurveySearchConvertor().LoadDatasetIntoCollection(dataSet)

            ' findSearch maps property names of SurveySearchResult to required values. Only the
            ' arguments the caller supplied become entries, so an omitted argument puts no
            ' constraint on the result.
            Dim findSearch As New Hashtable

            ' The test is for Nothing only. An empty surveyName still becomes a TitleDc criterion
            ' and goes to FindInTheList like any other value.
            If surveyName IsNot Nothing Then
                findSearch.Add("TitleDc", surveyName)
            End If
            If clinicID.HasValue Then
                ' CInt and CShort unwrap the nullable arguments, whose HasValue was just checked.
                ' The hashtable therefore holds plain Integer and Short values.
                findSearch.Add("FFClinicID", CInt(clinicID))
            End If
            If localAgencyID.HasValue Then
                findSearch.Add("FFLocalAgencyID", CShort(localAgencyID))
            End If
            Dim filteredSurveys As ServiceList(Of SurveySearchResult) = Nothing
            ' With at least one criterion, FindInTheList produces the narrowed list. The two dates
            ' are never put in the hashtable; they are applied in the loop below.
            If findSearch.Keys.Count > 0 Then
                filteredSurveys = entity.SurveySearchResultList.FindInTheList(findSearch)
            Else
                ' Without criteria, the results are copied into a new list instead of being
                ' reused. The entity's own list is cleared next, and the loop must still be able
                ' to read every survey.
                filteredSurveys = New ServiceList(Of SurveySearchResult)
                For Each survey As SurveySearchResult In entity.SurveySearchResultList
                    filteredSurveys.Add(survey)
                Next
            End If

            ' The entity's list is emptied and refilled with only the surveys that pass the date
            ' rules, so the returned entity keeps its original list object.
            entity.SurveySearchResultList.Clear()
            For Each survey As SurveySearchResult In filteredSurveys
                Dim includeRecord As Boolean = True
                ' When both dates are given, a survey is kept only if it has both its own dates
                ' and lies wholly inside the range by calendar day. For a range from day 10 to day
                ' 20, a survey running from day 12 to day 18 stays, one from day 12 to day 21 is
                ' dropped, and one with no end date is dropped.
                If startDate.HasValue AndAlso endDate.HasValue Then
                    If survey.BeginDt.HasValue AndAlso survey.EndDt.HasValue Then
                        ' Every side is compared through .Date, so the time of day on any of the
                        ' four values never affects inclusion.
                        If Not (survey.BeginDt.Value.Date >= startDate.Value.Date AndAlso survey.EndDt.Value.Date <= endDate.Value.Date) Then
                            includeRecord = False
                        End If
                    Else
                        includeRecord = False
                    End If
                ElseIf startDate.HasValue Then
                    If survey.BeginDt.HasValue Then
                        If survey.BeginDt.Value.Date <> startDate.Value.Date Then
                            includeRecord = False
                        End If
                    Else
                        includeRecord = False
                    End If
                ElseIf endDate.HasValue Then
                    If survey.EndDt.HasValue Then
                        If survey.EndDt.Value.Date <> endDate.Value.Date Then
                            includeRecord = False
                        End If
                    Else
                        includeRecord = False
                    End If
                End If
                ' When neither date is supplied, includeRecord stays True, so every survey that
                ' passed the name, clinic and agency step is kept.
                If includeRecord Then
                    entity.SurveySearchResultList.Add(survey)
                End If
            Next
            ' The dataset is only cleared after the filtering, since the surveys in the entity
            ' came from it through the convertor.
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetSurveySearch")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

#End Region

#Region "NETopicPampehlets"

    ''' <summary>
    ''' Return NETopicPamphletsDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNETopicPamphlets(ByVal sessionId As Guid) As NETopicPamphletsDatasetEntity Implements ISystemAdminClinicServicesService.GetNETopicPamphlets
        ' The empty entity is replaced on success; on failure a fault is thrown, so this initial
        ' object never reaches the caller.
        Dim entity As New NETopicPamphletsDatasetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New NETopicPamphletsDataset()
            ' The pamphlet rows are read with FillNETopicPamphletsDataset. SaveNETopicPamphlets
            ' calls the same method before and after saving, so reads and saves work on the same
            ' set of rows.
            dataSet.FillNETopicPamphletsDataset()
            ' NutritionEducationTopicPamphletsConvertor is also the convertor SaveNETopicPamphlets
            ' uses in both directions, which keeps the shape of the returned entity the same for a
            ' read and for a save.
            entity = New NutritionEducationTopicPamphletsConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            ' The log tag names this operation, so log entries for pamphlet reads can be told
            ' apart from pamphlet saves.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetNETopicPamphlets")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

    ''' <summary>
    ''' Save NutritionEducationTopicPamphletsDatasetEntity with exist valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveNETopicPamphlets(entity As NETopicPamphletsDatasetEntity) As NETopicPamphletsDatasetEntity Implements ISystemAdminClinicServicesService.SaveNETopicPamphlets
        ' intErrorTrackingNo stays 0 whenever no log entry is written, which is the case for an
        ' unknown session. The fault then carries tracking number 0.
        Dim intErrorTrackingNo As Integer = 0
        ' isInvalidSessionID lets the Catch tell a session failure from a save failure, since both
        ' arrive there as exceptions.
        Dim isInvalidSessionID As Boolean = False
        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session id travels inside the entity rather than as its own argument. A
                ' Nothing entity therefore fails here with NullReferenceException, and the Catch
                ' reads entity.SessionID again while logging, so that exception leaves the Catch
                ' instead of becoming a typed fault.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New NETopicPamphletsDataset()
            ' The dataset is filled with the current rows before the entity is loaded into it. The
            ' convertor then has existing rows to write over or compare against, rather than an
            ' empty table.
            dataSet.FillNETopicPamphletsDataset()
            Dim objectConvertor As New NutritionEducationTopicPamphletsConvertor()
            ' LoadCollectionIntoDataset writes the caller's pamphlet objects into the filled
            ' dataset, and SaveNETopicPamphletsDataset then persists those dataset changes. The
            ' two must run in this order, because the save only sees what the convertor has
            ' already written.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveNETopicPamphletsDataset()
            ' Refilling after the save and converting again means the returned entity is read back
            ' from storage rather than being an echo of what the caller sent.
            dataSet.FillNETopicPamphletsDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Only failures that are not session failures are logged. For those, the caller's
            ' entity is compressed with GZipCompression and attached to the log entry, so the
            ' payload that failed can be inspected later.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                ' The compression object is disposed by Using as soon as the byte array exists,
                ' before the log call is made.
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of NETopicPamphletsDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' This overload of SaveErrorLog takes the compressed bytes as well as the
                ' exception and session, and returns the tracking number placed in the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveNETopicPamphlets")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "NewSurvey"

    ''' <summary>
    ''' Return a new SurveyDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewSurvey(ByVal sessionId As Guid) As SurveyDatasetEntity Implements ISystemAdminClinicServicesService.GetNewSurvey
        ' The result is a freshly constructed SurveyDatasetEntity with no data loaded. The only
        ' work this call does is the session check, so an invalid session yields a fault and a
        ' valid one yields this blank entity.
        Dim entity As New SurveyDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

        Catch ex As Exception
            ' Unlike the save methods, this getter logs an unknown session too, so a stale session
            ' still produces a log entry and a nonzero tracking number.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetNewSurvey")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity

    End Function

#End Region

#Region "NETopics"

    ''' <summary>
    ''' Return NutritionEducationTopicsDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetReadonlyNutritionEducationTopics(ByVal sessionId As Guid) As NutritionEducationTopicsDatasetEntity Implements ISystemAdminClinicServicesService.GetReadonlyNutritionEducationTopics
        Dim entity As New NutritionEducationTopicsDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service

            Dim dataSet As New NutritionEducationTopicsDataset()
            ' The topics dataset is filled by FillNutritionEducationTopicsDataset and converted by
            ' the read-only convertor. This is a different dataset class and convertor from the
            ' ones GetNutritionEducationTopics uses, even though both results describe topics.
            dataSet.FillNutritionEducationTopicsDataset()
            entity = New NutritionEducationTopicReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetReadonlyNutritionEducationTopics")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' This follows the same flow as the read-only topics call, but fills the dataset through
    ''' FillNutritionEducationTopicsPamphletItemsDataset with the caller's category. The same
    ''' read-only convertor then builds the returned entity.
    ''' </summary>
    Public Function GetNutritionEducationTopicsWithPamphlets(ByVal sessionId As Guid, category As String) As NutritionEducationTopicsDatasetEntity Implements ISystemAdminClinicServicesService.GetNutritionEducationTopicsWithPamphlets
        Dim entity As New NutritionEducationTopicsDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service

            Dim dataSet As New NutritionEducationTopicsDataset()
            ' category is passed straight to the fill method; this method does not check it for
            ' Nothing or for an empty string.
            dataSet.FillNutritionEducationTopicsPamphletItemsDataset(category)
            entity = New NutritionEducationTopicReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' The log tag names this operation, so a failure here is recorded separately from
            ' failures of GetReadonlyNutritionEducationTopics, even though both share a convertor.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetNutritionEducationTopicsWithPamphlets")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "NEsubTopics"

    ''' <summary>
    ''' Return NutritionEducationSubTopicDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNutritionEducationSubTopics(ByVal sessionId As Guid) As NutritionEducationSubTopicDatasetEntity Implements ISystemAdminClinicServicesService.GetNutritionEducationSubTopics
        ' The initial entity is only a placeholder; on success the convertor's result replaces it,
        ' and on failure a fault is thrown.
        Dim entity As New NutritionEducationSubTopicDatasetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            Dim dataSet As New NutritionEducationSubTopicDataset()
            ' Subtopic rows are read by FillNutritionEducationSubTopic.
            ' SaveNutritionEducationSubTopics uses the same fill before and after its save, so
            ' reads and saves see the same row set.
            dataSet.FillNutritionEducationSubTopic()
            ' NutritionEducationSubTopicConvertor turns the filled dataset into the entity; the
            ' save method uses one instance of the same convertor in both directions.
            entity = New NutritionEducationSubTopicConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetNutritionEducationSubTopics")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

    ''' <summary>
    ''' Save NutritionEducationSubTopicDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveNutritionEducationSubTopics(entity As NutritionEducationSubTopicDatasetEntity) As NutritionEducationSubTopicDatasetEntity Implements ISystemAdminClinicServicesService.SaveNutritionEducationSubTopics
        ' Stays 0 unless the Catch writes a log entry, so a session failure reaches the client
        ' with tracking number 0.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session comes from the entity. When it is unknown, the flag is set before
                ' throwing so the Catch can skip logging.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New NutritionEducationSubTopicDataset()
            ' The dataset must hold the current subtopic rows before the entity is written into
            ' it, so the convertor can match the caller's objects to stored rows.
            dataSet.FillNutritionEducationSubTopic()
            Dim objectConvertor As New NutritionEducationSubTopicConvertor
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            ' SaveNutritionEducationSubTopicDataset persists whatever LoadCollectionIntoDataset
            ' changed in the filled dataset; calling it before the load would save nothing from
            ' the caller.
            dataSet.SaveNutritionEducationSubTopicDataset()
            ' The second fill after the save replaces the dataset's contents with the stored
            ' state, which the same convertor then turns into the returned entity.
            dataSet.FillNutritionEducationSubTopic()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' A session failure skips the log entirely. Every other failure is logged together
            ' with a GZip-compressed copy of the entity as it stood when the exception was thrown.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of NutritionEducationSubTopicDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The returned tracking number links the fault sent to the client to this stored
                ' log entry and its attached payload.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveNutritionEducationSubTopics")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "BFPCDocumentation"

    ''' <summary>
    ''' Returns the BFPC documentation rows for a valid session. It follows the same check, fill,
    ''' convert and clear steps as the other getters, and any failure becomes a logged typed fault.
    ''' </summary>
    Public Function GetBFPCDocumentation(ByVal sessionId As Guid) As BFPCDocumentationDatasetEntity Implements ISystemAdminClinicServicesService.GetBFPCDocumentation
        Dim entity As New BFPCDocumentationDatasetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New BFPCDocumentationDataset()
            ' FillBFPCDocumentationsDataset is also the fill SaveBFPCDocumentation runs before and
            ' after saving, so this read shows the same rows a save would start from.
            dataSet.FillBFPCDocumentationsDataset()
            ' BFPCDocumentationConvertor maps the dataset to the entity; the save path uses the
            ' same convertor class to map back the other way.
            entity = New BFPCDocumentationConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Even an unknown session is logged here, because this getter has no flag to skip
            ' logging the way the save methods do.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetBFPCDocumentation")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "BFPCSetup"

    ''' <summary>
    ''' Return BFPCSetupDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBFPCSetup(ByVal sessionId As Guid) As BFPCSetupDatasetEntity Implements ISystemAdminClinicServicesService.GetBFPCSetup
        ' The placeholder entity is replaced by the convertor result; any failure throws before
        ' the Return, so this empty object is never returned.
        Dim entity As New BFPCSetupDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New BFPCSetupDataset()
            ' FillBFPCDataset here belongs to BFPCSetupDataset. GetBFPCs calls a method of the
            ' same name on BFPCReadOnlyDataset, which is a different dataset class.
            dataSet.FillBFPCDataset()
            ' BFPCSetupConvertor builds the returned entity; SaveBFPCSetup uses one instance of it
            ' both to write the caller's data in and to read the saved rows back.
            entity = New BFPCSetupConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetBFPCSetup")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "ClinicEducator"

    ''' <summary>
    ''' Return ClinicEducatorDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetClinicEducator(ByVal sessionId As Guid) As ClinicEducatorDatasetEntity Implements ISystemAdminClinicServicesService.GetClinicEducator
        ' The empty entity only holds the place until the convertor result replaces it.
        Dim entity As New ClinicEducatorDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New ClinicEducatorDataset()
            ' FillClinicEducatorDataset reads the editable educator rows. GetClinicEducators
            ' instead fills ClinicEdudatorReadOnlyDataset, which is the read-only form.
            dataSet.FillClinicEducatorDataset()
            ' ClinicEducatorConvertor maps the filled dataset to the entity, and
            ' SaveClinicEducator uses the same convertor class.
            entity = New ClinicEducatorConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetClinicEducator")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "ClinicStaffingProfile"

    ''' <summary>
    ''' Return ClinicStaffingProfileDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetClinicStaffingProfiles(ByVal sessionId As Guid) As ClinicStaffingProfileDatasetEntity Implements ISystemAdminClinicServicesService.GetClinicStaffingProfiles
        ' The initial entity is replaced on success and never returned on failure, because
        ' failures throw.
        Dim entity As New ClinicStaffingProfileDatasetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New ClinicStaffingProfileDataset()
            ' Staffing profile rows are read by FillClinicStaffingProfileDataset, the same fill
            ' that SaveClinicStaffingProfiles calls before and after its save.
            dataSet.FillClinicStaffingProfileDataset()
            ' ClinicStaffingProfileConvertor builds the entity from the dataset's tables.
            entity = New ClinicStaffingProfileConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetClinicStaffingProfiles")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "IncomeGuidelines"

    ''' <summary>
    ''' Return IncomeGuidelinesDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIncomeGuidelines(ByVal sessionId As Guid) As IncomeGuidelinesDatasetEntity Implements ISystemAdminClinicServicesService.GetIncomeGuidelines
        ' This starts as Nothing, unlike most getters here. The success path always assigns the
        ' convertor's result and every failure throws, so this initial Nothing is never what the
        ' method returns.
        Dim entity As IncomeGuidelinesDatasetEntity = Nothing
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New IncomeGuidelinesDataset()
            ' FillIncomeGuidelineDataset reads the editable guideline rows.
            ' GetIncomeGuidelinesReadOnly reads through a separate read-only dataset and
            ' convertor.
            dataSet.FillIncomeGuidelineDataset()
            ' IncomeGuidelineConvertor builds the returned entity; SaveIncomeGuidelines uses the
            ' same convertor class to write changes back.
            entity = New IncomeGuidelineConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetIncomeGuidelines")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "NutritionEducationTitle"
    ''' <summary>
    ''' Return NutritionEducationClassDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNutritionEducationTitles(ByVal sessionId As Guid) As NutritionEducationTitlesDatasetEntity Implements ISystemAdminClinicServicesService.GetNutritionEducationTitles
        ' The empty titles entity is only a placeholder for the convertor result.
        Dim entity As New NutritionEducationTitlesDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New NutritionEducationTitlesDataset()
            ' The titles dataset is filled through FillNutritionEducationClassDataset.
            ' SaveNutritionEducationTitles runs the same fill before and after saving, so both
            ' calls read the same rows.
            dataSet.FillNutritionEducationClassDataset()
            ' NutritionEducationTitleConvertor builds the returned entity from the filled dataset.
            entity = New NutritionEducationTitleConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetNutritionEducationTitles")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "NutritionEdTopics"

    ''' <summary>
    ''' Return NutritionEducationTopicsDataset for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNutritionEducationTopics(ByVal sessionId As Guid) As NutritionEdTopicsDatasetEntity Implements ISystemAdminClinicServicesService.GetNutritionEducationTopics
        ' Returns the NutritionEdTopics form of the topics, which is a different entity type from
        ' the one the read-only topics getter returns.
        Dim entity As New NutritionEdTopicsDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New NutritionEdTopicsDataset()
            ' This FillNutritionEducationTopicsDataset belongs to NutritionEdTopicsDataset, not to
            ' the NutritionEducationTopicsDataset used by the read-only getter, even though the
            ' method names are the same.
            dataSet.FillNutritionEducationTopicsDataset()
            ' NutritionEdTopicConvertor builds the entity; SaveNutritionEducationTopics uses the
            ' same convertor class in both directions.
            entity = New NutritionEdTopicConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' The log tag reads "GetNutritionEdTopics" rather than the method name, so a search of
            ' the error log for this method needs that spelling.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetNutritionEdTopics")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "Organization"

    ''' <summary>
    ''' Return Organization for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetOrganization(ByVal sessionId As Guid) As OrganizationDatasetEntity Implements ISystemAdminClinicServicesService.GetOrganization
        ' The placeholder organization entity is replaced by the convertor result before the
        ' Return.
        Dim entity As New OrganizationDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New OrganizationDataset()
            ' FillOrganizationDataset reads the editable organization rows. GetOrganizations uses
            ' a separate read-only dataset and convertor for listings.
            dataSet.FillOrganizationDataset()
            ' OrganizationConvertor builds the returned entity; SaveOrganization uses the same
            ' convertor class to write edits back.
            entity = New OrganizationConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetOrganization")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

    ''' <summary>
    ''' Returns the program participation rows for a valid session. It runs the same session check,
    ''' fill, convert and clear steps as the other getters, and turns any failure into a logged
    ''' typed fault.
    ''' </summary>
    Public Function GetProgramParticipation(ByVal sessionId As Guid) As ProgramParticipationDatasetEntity Implements ISystemAdminClinicServicesService.GetProgramParticipation
        Dim entity As New ProgramParticipationDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New ProgramParticipationDataset()
            ' FillProgramParticipationDataset is the same fill SaveProgramParticipation uses
            ' around its save.
            dataSet.FillProgramParticipationDataset()
            entity = New ProgramParticipationConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetProgramParticipation")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function


    ''' <summary>
    ''' Return Risk for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRisk(ByVal sessionId As Guid) As RiskDatasetEntity Implements ISystemAdminClinicServicesService.GetRisk
        ' Starts as Nothing; the method never returns it as is, because success assigns the
        ' convertor's result and failure throws.
        Dim entity As RiskDatasetEntity = Nothing

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New RiskDataset()
            ' FillRiskDataset reads the risk rows that SaveRisk also reloads before and after
            ' writing.
            dataSet.FillRiskDataset()
            ' RiskConvertor maps the filled dataset to the returned entity.
            entity = New RiskConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetRisk")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function
#End Region

#Region "SignaturePad"

    ''' <summary>
    ''' Return SignaturePadDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSignaturepad(ByVal sessionId As Guid) As SignaturePadDatasetEntity Implements ISystemAdminClinicServicesService.GetSignaturepad
        ' Like the other getters that start from Nothing, this value is always replaced or the
        ' method throws before reaching the Return.
        Dim entity As SignaturePadDatasetEntity = Nothing

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New SignaturePadDataset()
            ' FillSignaturePadDataset reads every signature pad row. GetSignaturePadTextByCode
            ' reads a subset selected by type and language codes instead.
            dataSet.FillSignaturePadDataset()
            ' SignaturePadConvertor is shared with GetSignaturePadTextByCode and SaveSignaturepad,
            ' so all three produce the same entity shape.
            entity = New SignaturePadConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetSignaturepad")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function
#End Region

#Region "Survey"

    ''' <summary>
    ''' Loads one survey by its id after checking the session. Unlike the other getters, the dataset
    ''' is obtained from a method's return value instead of being filled in place.
    ''' </summary>
    Public Function GetSurvey(ByVal sessionId As Guid, id As Guid) As SurveyDatasetEntity Implements ISystemAdminClinicServicesService.GetSurvey
        Dim entity As New SurveyDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New SurveyDataset
            ' GetSurveyDataset(id) returns a dataset that CType converts back to SurveyDataset,
            ' replacing the empty instance that was created only to make the call. If the returned
            ' object is not a SurveyDataset, CType throws InvalidCastException, which is logged
            ' and turned into a fault.
            dataSet = CType(dataSet.GetSurveyDataset(id), SurveyDataset)
            ' SurveyConvertor maps the loaded survey to the entity; SaveSurvey uses the same
            ' convertor with the same id-based load.
            entity = New SurveyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetSurvey")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

    ''' <summary>
    ''' Lists every survey in read-only form through its own dataset and convertor, unlike
    ''' GetSurvey, which loads a single survey by id.
    ''' </summary>
    Public Function GetSurveys(ByVal sessionId As Guid) As SurveyReadonlyDatasetEntity Implements ISystemAdminClinicServicesService.GetSurveys
        Dim entity As New SurveyReadonlyDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New SurveyReadonlyDataset
            ' FillSurveyReadonlyDataset takes no argument, so the result is not narrowed by
            ' anything the caller passes; only the session is checked.
            dataSet.FillSurveyReadonlyDataset()
            entity = New SurveyReadonlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetSurveys")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

#End Region

#Region "WaitList"

    ''' <summary>
    ''' Return WaitListDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetWaitList(ByVal sessionId As Guid) As WaitlistDatasetEntity Implements ISystemAdminClinicServicesService.GetWaitList
        ' Starts as Nothing; success assigns the convertor's result, and any failure throws before
        ' the Return.
        Dim entity As WaitlistDatasetEntity = Nothing

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New WaitlistDataset
            ' FillWaitListsDataset is the fill SaveWaitList also uses before and after its save.
            dataSet.FillWaitListsDataset()
            ' WaitListConvertor builds the returned entity from the filled dataset.
            entity = New WaitListConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetWaitList")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

#End Region

    ''' <summary>
    ''' Saves BFPC documentation in the cycle every save here follows: check the session in the
    ''' entity, fill the current rows, write the entity into them, save, refill, and convert back.
    ''' The caller therefore receives the stored state rather than its own input.
    ''' </summary>
    Public Function SaveBFPCDocumentation(entity As BFPCDocumentationDatasetEntity) As BFPCDocumentationDatasetEntity Implements ISystemAdminClinicServicesService.SaveBFPCDocumentation
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session id is read from the entity. An unknown id sets the flag so the Catch
                ' neither logs nor compresses anything.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New BFPCDocumentationDataset()
            ' The dataset is filled before the entity is loaded into it, so the convertor writes
            ' into the existing rows instead of an empty table.
            dataSet.FillBFPCDocumentationsDataset()
            Dim objectConvertor As New BFPCDocumentationConvertor()
            ' The convertor instance created above is reused at the reload step, so a single
            ' object handles both directions.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            ' SaveBFPCDocumentationsDataset persists whatever the convertor changed in the
            ' dataset; it must follow LoadCollectionIntoDataset to include the caller's edits.
            dataSet.SaveBFPCDocumentationsDataset()
            ' Refilling replaces the dataset contents with what is stored after the save; the
            ' entity is then rebuilt from those rows.
            dataSet.FillBFPCDocumentationsDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Only failures that are not session failures reach the log, with the entity
            ' compressed and attached so the rejected payload is kept.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of BFPCDocumentationDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number returned here travels to the client inside the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveBFPCDocumentation")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save BFPCSetupDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveBFPCSetup(entity As BFPCSetupDatasetEntity) As BFPCSetupDatasetEntity Implements ISystemAdminClinicServicesService.SaveBFPCSetup
        ' Stays 0 unless a log entry is written, which never happens for an unknown session.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' An unknown session sets the flag before throwing, so the Catch skips logging for
                ' that case.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New BFPCSetupDataset()
            ' FillBFPCDataset loads the current setup rows that the caller's entity is then
            ' written over.
            dataSet.FillBFPCDataset()
            Dim objectConvertor As New BFPCSetupConvertor()
            ' LoadCollectionIntoDataset copies the caller's setup objects into the filled dataset;
            ' the save that follows persists those changes.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveBFPCSetupDataset()
            ' Reloading after SaveBFPCSetupDataset means the returned entity reflects storage, not
            ' the request.
            dataSet.FillBFPCDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' For a failure that is not a session failure, the entity is GZip-compressed and
            ' logged alongside the exception.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of BFPCSetupDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number returned by SaveErrorLog is what the client sees in the
                ' fault detail.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveBFPCSetup")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save ClinicEducatorDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveClinicEducator(entity As ClinicEducatorDatasetEntity) As ClinicEducatorDatasetEntity Implements ISystemAdminClinicServicesService.SaveClinicEducator
        ' Left at 0 when no log entry is made, as with an unknown session.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session check reads entity.SessionID; a Nothing entity fails here before any
                ' data work starts.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New ClinicEducatorDataset()
            ' The educator rows are filled first so the convertor can place the caller's objects
            ' over existing rows.
            dataSet.FillClinicEducatorDataset()
            ' The inferred local holds a single ClinicEducatorConvertor, used both to write the
            ' entity in and to read the saved rows back.
            Dim objectConvertor = New ClinicEducatorConvertor()
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            ' SaveClinicEducatorDataset persists the dataset after the convertor has applied the
            ' caller's changes; reversing the two steps would save unmodified rows.
            dataSet.SaveClinicEducatorDataset()
            ' The second fill gives the stored state, which is converted into the entity returned
            ' to the caller.
            dataSet.FillClinicEducatorDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' A session failure skips logging, while other failures log a compressed copy of the
            ' entity.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of ClinicEducatorDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' SaveErrorLog with compressed bytes returns the tracking number placed in the
                ' fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveClinicEducator")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save ClinicStaffingProfiles for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveClinicStaffingProfiles(entity As ClinicStaffingProfileDatasetEntity) As ClinicStaffingProfileDatasetEntity Implements ISystemAdminClinicServicesService.SaveClinicStaffingProfiles
        ' Holds 0 unless the Catch logs, which it skips when the session is unknown.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session id comes from the entity; the flag set here is read only in the
                ' Catch.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New ClinicStaffingProfileDataset()
            ' Current staffing profile rows are loaded before the caller's entity is written into
            ' them.
            dataSet.FillClinicStaffingProfileDataset()
            Dim objectConvertor = New ClinicStaffingProfileConvertor()
            ' The caller's staffing profiles are written into the filled dataset;
            ' SaveClinicStaffingProfileDataset then persists them.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveClinicStaffingProfileDataset()
            ' Refilling after the save makes the returned entity reflect the stored rows.
            dataSet.FillClinicStaffingProfileDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Only failures that are not session failures are logged, with the entity
            ' GZip-compressed as an attachment.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of ClinicStaffingProfileDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number links the client's fault to this log entry.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveClinicStaffingProfiles")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save IncomeGuidelinesDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveIncomeGuidelines(entity As IncomeGuidelinesDatasetEntity) As IncomeGuidelinesDatasetEntity Implements ISystemAdminClinicServicesService.SaveIncomeGuidelines
        ' Remains 0 when no log entry is written, which is the case for an unknown session.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The entity carries its own session id, and that is what is checked here.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New IncomeGuidelinesDataset()
            ' The current guideline rows are filled first so the convertor writes over existing
            ' data.
            dataSet.FillIncomeGuidelineDataset()
            Dim objectConvertor = New IncomeGuidelineConvertor()
            ' IncomeGuidelineConvertor writes the caller's guidelines into the dataset;
            ' SaveIncomeGuidelineDataset persists them on the next line.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveIncomeGuidelineDataset()
            ' Reloading after the save returns the stored guidelines rather than the caller's
            ' input.
            dataSet.FillIncomeGuidelineDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' For any failure except an unknown session, the entity is compressed and stored with
            ' the error.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of IncomeGuidelinesDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The number returned here reaches the client inside the fault detail.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveIncomeGuidelines")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save NutritionEducationTitlesDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveNutritionEducationTitles(entity As NutritionEducationTitlesDatasetEntity) As NutritionEducationTitlesDatasetEntity Implements ISystemAdminClinicServicesService.SaveNutritionEducationTitles
        ' Stays 0 for a session failure, because that case is not logged.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The check reads the session from the entity; the flag tells the Catch not to
                ' log.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New NutritionEducationTitlesDataset()
            ' The same FillNutritionEducationClassDataset used by GetNutritionEducationTitles
            ' loads the rows the caller's titles are written into.
            dataSet.FillNutritionEducationClassDataset()
            Dim objectConvertor = New NutritionEducationTitleConvertor()
            ' The convertor writes the caller's titles into the filled dataset before
            ' SaveNutritionEducationClassDataset persists them.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveNutritionEducationClassDataset()
            ' The refill after saving is what the returned entity is built from.
            dataSet.FillNutritionEducationClassDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Failures after a valid session are logged with a compressed copy of the entity.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of NutritionEducationTitlesDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number ties the client's fault to the stored log entry.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveNutritionEducationTitles")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save NutritionEducationTopicsDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveNutritionEducationTopics(entity As NutritionEdTopicsDatasetEntity) As NutritionEdTopicsDatasetEntity Implements ISystemAdminClinicServicesService.SaveNutritionEducationTopics
        ' Holds 0 unless a log entry is written.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' An unknown session sets the flag so that logging is skipped in the Catch.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New NutritionEdTopicsDataset()
            ' The NutritionEdTopicsDataset is filled first, so the convertor writes over the
            ' stored topics rather than an empty table.
            dataSet.FillNutritionEducationTopicsDataset()
            Dim objectConvertor = New NutritionEdTopicConvertor()
            ' NutritionEdTopicConvertor applies the caller's topics to the filled dataset; the
            ' save follows on the next line.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveNutritionEducationTopicsDataset()
            ' Reloading after the save makes the returned entity match storage.
            dataSet.FillNutritionEducationTopicsDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Non-session failures are logged with the entity compressed and attached.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of NutritionEdTopicsDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The log tag reads "SaveNutritionEdTopics" rather than the method name, which
                ' matters when searching the log.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveNutritionEdTopics")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save OrganizationDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveOrganization(entity As OrganizationDatasetEntity) As OrganizationDatasetEntity Implements ISystemAdminClinicServicesService.SaveOrganization
        ' Stays 0 whenever the Catch does not log.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session id checked here is the one inside the entity being saved.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New OrganizationDataset()
            ' The organization rows are filled before the caller's data is written into them.
            dataSet.FillOrganizationDataset()
            Dim objectConvertor As New OrganizationConvertor()
            ' The caller's organization objects go into the dataset first; SaveOrganizationDataset
            ' then persists them.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveOrganizationDataset()
            ' The refill after the save provides the rows that become the returned entity.
            dataSet.FillOrganizationDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' For failures other than an unknown session, the entity is GZip-compressed and saved
            ' with the error.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of OrganizationDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number is returned to the client through the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveOrganization")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Saves program participation rows in the usual cycle: session from the entity, fill, write
    ''' the entity in, save, refill, convert back. Failures become typed faults, logged unless the
    ''' session was unknown.
    ''' </summary>
    Public Function SaveProgramParticipation(entity As ProgramParticipationDatasetEntity) As ProgramParticipationDatasetEntity Implements ISystemAdminClinicServicesService.SaveProgramParticipation
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session comes from the entity; an unknown one sets the flag and throws.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New ProgramParticipationDataset()
            ' The dataset is filled with the stored rows before the caller's entity is applied to
            ' them.
            dataSet.FillProgramParticipationDataset()
            Dim objectConvertor = New ProgramParticipationConvertor()
            ' ProgramParticipationConvertor writes the entity into the dataset, and
            ' SaveProgramParticipationDataset persists it on the next line.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveProgramParticipationDataset()
            ' The second fill reloads storage so the returned entity reflects what was saved.
            dataSet.FillProgramParticipationDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)

            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Session failures are not logged; every other failure is logged with the compressed
            ' entity.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of ProgramParticipationDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The returned tracking number ends up in the fault's detail object.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveProgramParticipation")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save RiskDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveRisk(entity As RiskDatasetEntity) As RiskDatasetEntity Implements ISystemAdminClinicServicesService.SaveRisk
        ' 0 unless a log entry is created in the Catch.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session to check is taken from the entity being saved.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New RiskDataset()
            ' The current risk rows are loaded first, so the caller's risks are applied to
            ' existing data.
            dataSet.FillRiskDataset()
            Dim objectConvertor = New RiskConvertor()
            ' RiskConvertor writes the entity into the dataset; SaveRiskDataset then persists the
            ' result.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveRiskDataset()
            ' Refilling after the save produces the stored state that the method returns.
            dataSet.FillRiskDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)

            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' A failure after a valid session is logged with the entity compressed alongside it.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of RiskDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number from the log goes to the client inside the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveRisk")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save SignaturePadDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveSignaturepad(entity As SignaturePadDatasetEntity) As SignaturePadDatasetEntity Implements ISystemAdminClinicServicesService.SaveSignaturepad
        ' Remains 0 when the session is unknown, since that failure is not logged.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' entity.SessionID is checked; the flag records a session failure for the Catch.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New SignaturePadDataset()
            ' FillSignaturePadDataset loads every signature pad row before the caller's entity is
            ' written into them.
            dataSet.FillSignaturePadDataset()
            Dim objectConvertor = New SignaturePadConvertor()
            ' The caller's signature pad objects are applied to the dataset, then
            ' SaveSignaturePadDataset persists them.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveSignaturePadDataset()
            ' The refill provides the stored rows from which the returned entity is built.
            dataSet.FillSignaturePadDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Non-session failures are logged with a GZip-compressed copy of the entity.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of SignaturePadDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number returned here reaches the client through the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveSignaturepad")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#Region "Survey"

    ''' <summary>
    ''' The survey that is loaded, saved and reloaded is chosen by the id argument, not by anything
    ''' inside entity; entity supplies the session and the values to write. Both loads call
    ''' GetSurveyDataset(id), so the returned entity is the stored state of the survey named by id.
    ''' </summary>
    Public Function SaveSurvey(id As Guid, entity As SurveyDatasetEntity) As SurveyDatasetEntity Implements ISystemAdminClinicServicesService.SaveSurvey
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session id is taken from the entity even though the survey id comes
                ' separately.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service

            Dim dataSet As New SurveyDataset
            ' As in GetSurvey, the empty instance only serves to call GetSurveyDataset; the
            ' returned dataset, cast with CType, replaces it.
            dataSet = CType(dataSet.GetSurveyDataset(id), SurveyDataset)
            Dim objectConvertor As New SurveyConvertor()
            ' The convertor writes the caller's survey into the dataset loaded for id;
            ' SaveSurveyDataset then persists it.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveSurveyDataset()
            ' The survey is loaded again by id after the save, and the same convertor instance
            ' turns it into the returned entity.
            dataSet = CType(dataSet.GetSurveyDataset(id), SurveyDataset)
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' A failure after a valid session is logged with the compressed entity, so the
            ' rejected survey can be examined later.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of SurveyDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number ties the fault the client receives to this log entry.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveSurvey")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

#Region "WaitList"

    ''' <summary>
    ''' Save WaitlistDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveWaitList(entity As WaitlistDatasetEntity) As WaitlistDatasetEntity Implements ISystemAdminClinicServicesService.SaveWaitList
        ' 0 unless the Catch writes a log entry.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' An unknown session in the entity sets the flag so the Catch skips logging.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New WaitlistDataset()
            ' The waitlist rows are filled first, so the convertor applies the caller's changes to
            ' stored data.
            dataSet.FillWaitListsDataset()
            Dim objectConvertor = New WaitListConvertor()
            ' WaitListConvertor writes the entity into the dataset, and SaveWaitlistDataset
            ' persists it on the next line.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveWaitlistDataset()
            ' The refill after saving makes the returned entity reflect what is stored.
            dataSet.FillWaitListsDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Failures other than an unknown session are logged with the compressed entity
            ' attached.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of WaitlistDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The log's tracking number is passed to the client in the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveWaitList")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

#End Region

    ''' <summary>
    ''' Returns the interview starter rows for a valid session using the same check, fill, convert
    ''' and clear steps as the other getters.
    ''' </summary>
    Public Function GetInterviewStarters(sessionId As Guid) As InterviewStartersDatasetEntity Implements ISystemAdminClinicServicesService.GetInterviewStarters
        Dim entity As New InterviewStartersDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New InterviewStartersDataset()
            ' FillInterviewStartersDataset is the fill SaveInterviewStarters also calls before and
            ' after saving.
            dataSet.FillInterviewStartersDataset()
            ' InterviewStarterConvertor builds the returned entity; the save path uses the same
            ' convertor class.
            entity = New InterviewStarterConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetInterviewStarters")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

        Return entity
    End Function

    ''' <summary>
    ''' Saves interview starters in the shared cycle: check the entity's session, fill, apply the
    ''' entity, save, refill, convert back. The save step here is SaveInterviewStarters on the
    ''' dataset.
    ''' </summary>
    Public Function SaveInterviewStarters(entity As InterviewStartersDatasetEntity) As InterviewStartersDatasetEntity Implements ISystemAdminClinicServicesService.SaveInterviewStarters
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session is read from the entity; the flag marks a session failure for the
                ' Catch.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New InterviewStartersDataset()
            ' The stored rows are filled first so the entity is applied over existing data.
            dataSet.FillInterviewStartersDataset()
            Dim objectConvertor = New InterviewStarterConvertor()
            ' The caller's interview starters go into the dataset, and the dataset's
            ' SaveInterviewStarters persists them.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveInterviewStarters()
            ' Refilling after the save gives the stored state that the method returns.
            dataSet.FillInterviewStartersDataset()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Logging happens only for failures after a valid session, with the entity compressed.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of InterviewStartersDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number is carried to the client inside the fault detail.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveInterviewStarters")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns BFPCs in read-only form, through BFPCReadOnlyDataset and BFPCReadOnlyConvertor
    ''' rather than the setup dataset GetBFPCSetup uses.
    ''' </summary>
    Public Function GetBFPCs(ByVal sessionId As Guid) As BFPCReadOnlyDatasetEntity Implements ISystemAdminClinicServicesService.GetBFPCs
        Dim entity As New BFPCReadOnlyDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New BFPCReadOnlyDataset()
            ' This FillBFPCDataset belongs to BFPCReadOnlyDataset; despite the shared name, it is
            ' a different method from the one on BFPCSetupDataset.
            dataSet.FillBFPCDataset()
            entity = New BFPCReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetBFPCs")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns clinic educators in read-only form. The dataset and entity classes are spelled
    ''' "Edudator", and those spellings must be kept when they are referenced.
    ''' </summary>
    Public Function GetClinicEducators(ByVal sessionId As Guid) As ClinicEdudatorReadOnlyDatasetEntity Implements ISystemAdminClinicServicesService.GetClinicEducators
        Dim entity As New ClinicEdudatorReadOnlyDatasetEntity
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service

            Dim dataSet As New ClinicEdudatorReadOnlyDataset()
            ' FillGetClinicEducator fills the read-only educator dataset that
            ' ClinicEducatorReadOnlyConvertor then converts.
            dataSet.FillGetClinicEducator()
            entity = New ClinicEducatorReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetClinicEducators")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns organizations in read-only form through a separate dataset and convertor from the
    ''' editable GetOrganization.
    ''' </summary>
    Public Function GetOrganizations(ByVal sessionId As Guid) As OrganizationReadOnlyDatasetEntity Implements ISystemAdminClinicServicesService.GetOrganizations
        Dim entity As New OrganizationReadOnlyDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New OrganizationReadOnlyDataset()
            ' The fill method's spelling, FillOragainzationDataset, is the member name on
            ' OrganizationReadOnlyDataset and must be kept as it is.
            dataSet.FillOragainzationDataset()
            entity = New OrganizationReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetOrganizations")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function
    ''' <summary>
    ''' Returns blood work risk values for a valid session. The dataset is loaded by calling
    ''' GetBloodRiskValueDataset on it, then converted by BloodRiskValueConvertor.
    ''' </summary>
    Public Function GetBloodWorkRiskValues(sessionId As Guid) As BloodWorkRiskValueDataSetEntity Implements ISystemAdminClinicServicesService.GetBloodWorkRiskValues
        Dim entity As New BloodWorkRiskValueDataSetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service

            Dim dataSet As New BloodWorkRiskValueDataSet()

            ' The call's return value is not used; the convertor then reads the same dataSet
            ' instance.
            dataSet.GetBloodRiskValueDataset()
            entity = New BloodRiskValueConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetBloodWorkRiskValues")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Return GetSignaturePadTextByTypeCode for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSignaturePadTextByCode(sessionId As Guid, typeCode As String, languageCode As String) As SignaturePadDatasetEntity Implements ISystemAdminClinicServicesService.GetSignaturePadTextByCode
        Dim entity As New SignaturePadDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service
            Dim dataSet As New SignaturePadDataset
            ' typeCode and languageCode go unchanged to GetSignaturePadDatasetByCode, whose result
            ' replaces the empty instance through CType. Neither code is checked here for Nothing
            ' or emptiness.
            dataSet = CType(dataSet.GetSignaturePadDatasetByCode(typeCode, languageCode), SignaturePadDataset)
            ' The same SignaturePadConvertor as GetSignaturepad is used, so a narrowed result has
            ' the same entity shape as the full list.
            entity = New SignaturePadConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' The log tag reads "GetSignaturePadTextByTypeCode", which differs from the method
            ' name, and searches of the log need that form.
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetSignaturePadTextByTypeCode")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns income guidelines in read-only form, through a dataset and convertor separate from
    ''' the editable GetIncomeGuidelines.
    ''' </summary>
    Public Function GetIncomeGuidelinesReadOnly(sessionId As Guid) As IncomeGuidelinesReadOnlyDatasetEntity Implements ISystemAdminClinicServicesService.GetIncomeGuidelinesReadOnly
        Dim entity As New IncomeGuidelinesReadOnlyDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using
            ' Call business service
            Dim dataSet As New IncomeGuidelinesReadOnlyDataset
            ' FillIncomeGuideLines loads the read-only dataset that
            ' IncomeGuidelinesReadOnlyConvertor converts on the next line.
            dataSet.FillIncomeGuideLines()
            entity = New IncomeGuidelinesReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetIncomeGuidelinesReadOnly")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns hot card reasons for a valid session, using the same check, fill, convert and clear
    ''' steps as the other getters.
    ''' </summary>
    Public Function GetHotCardReasons(sessionId As Guid) As HotCardReasonDatasetEntity Implements ISystemAdminClinicServicesService.GetHotCardReasons
        Dim entity As New HotCardReasonDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New HotCardReasonDataset()
            ' FillHotCardReasonDataset loads the rows that HotCardReasonDatasetConvertor turns
            ' into the returned entity.
            dataSet.FillHotCardReasonDataset()
            entity = New HotCardReasonDatasetConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetHotCardReasons")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns farmers market growing seasons in read-only form, with no state filter, unlike
    ''' GetFMGrowingSeason.
    ''' </summary>
    Public Function GetFMGrowingSeasonReadonly(sessionId As Guid) As FMGrowingSeasonReadonlyDatasetEntity Implements ISystemAdminClinicServicesService.GetFMGrowingSeasonReadonly
        Dim entity As New FMGrowingSeasonReadonlyDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New FMGrowingSeasonReadonlyDataset()
            ' FillFMGrowingSeasonReadonly takes no argument, so every stored season row is read.
            dataSet.FillFMGrowingSeasonReadonly()
            entity = New FMGrowingSeasonReadonlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetFMGrowingSeasonReadonly")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Get FMGrowingSeason for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFMGrowingSeason(ByVal sessionId As Guid, stateAbbreviation As String) As FMGrowingSeasonDatasetEntity Implements ISystemAdminClinicServicesService.GetFMGrowingSeason
        ' The placeholder is replaced by the convertor's result once the state's seasons are
        ' loaded.
        Dim entity As New FMGrowingSeasonDatasetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New FMGrowingSeasonDataset()
            ' stateAbbreviation is passed straight through to the dataset; the return value of
            ' this call is not used, and the convertor reads dataSet itself.
            dataSet.GetFMGrowingSeason(stateAbbreviation)
            ' FMGrowingSeasonDatasetConvertor builds the entity; SaveFMGrowingSeason uses the same
            ' convertor with the same state argument.
            entity = New FMGrowingSeasonDatasetConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetFMGrowingSeason")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function


    ''' <summary>
    ''' Save FMGrowingSeason for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveFMGrowingSeason(entity As FMGrowingSeasonDatasetEntity, stateAbbreviation As String) As FMGrowingSeasonDatasetEntity Implements ISystemAdminClinicServicesService.SaveFMGrowingSeason
        ' Stays 0 unless a log entry is created, which is skipped for an unknown session.
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session is taken from the entity, while the state comes from the separate
                ' argument.
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New FMGrowingSeasonDataset()
            ' The current seasons for stateAbbreviation are loaded, and the returned dataset
            ' replaces the empty instance through CType. The entity is written into this
            ' state-scoped data.
            dataSet = CType(dataSet.GetFMGrowingSeason(stateAbbreviation), FMGrowingSeasonDataset)
            Dim objectConvertor As New FMGrowingSeasonDatasetConvertor()
            ' The caller's seasons are written into the loaded dataset; SaveFMGrowingSeasonDataset
            ' then persists the changes.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveFMGrowingSeasonDataset()
            ' After the save the state's seasons are loaded again, and the same convertor turns
            ' them into the returned entity.
            dataSet = CType(dataSet.GetFMGrowingSeason(stateAbbreviation), FMGrowingSeasonDataset)
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' For failures other than an unknown session, the entity is compressed and logged with
            ' the error.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of FMGrowingSeasonDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                ' The tracking number from the log reaches the client through the fault.
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveFMGrowingSeason")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Reserves a block of roster numbers for a clinic and returns what
    ''' DataUtility.SaveClinicRoster produces. idType picks the counter: "FAM" uses the family
    ''' counter column and "PART" the member counter column. The staff person behind the session is
    ''' passed along.
    ''' </summary>
    Public Function GetClinicRosterIds(ByVal sessionId As System.Guid, ByVal idType As String, ClnID As Guid, ByVal count As Integer) As Integer Implements ISystemAdminClinicServicesService.GetClinicRosterIds
        Dim entity As New ClinicRosterDatasetEntity
        ' The result is set through the function name. It starts at 0 and is only replaced by
        ' SaveClinicRoster's value, because every failure throws.
        GetClinicRosterIds = 0
        Dim staffPersonId As Guid = Guid.Empty
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                ' The session is checked first, and the staff person id is then read through the
                ' same ActiveSessionService instance before it is disposed.
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
                ' GetStaffPersonId runs only after IsSessionExist has passed, since the Throw
                ' above leaves the Using block first.
                staffPersonId = svcActiveSession.GetStaffPersonId(sessionId)
            End Using

            Dim utility As New DataUtility()
            Dim columnName As String = String.Empty
            ' Trim removes surrounding spaces, but the match stays case sensitive: "fam" matches
            ' neither case. Any other value leaves columnName empty, and that empty name is still
            ' passed to SaveClinicRoster. A Nothing idType fails at Trim with
            ' NullReferenceException, which is logged as a fault.
            Select Case idType.Trim()
                Case "FAM"
                    columnName = "AssignedFFFamilyIDs"
                Case "PART"
                    columnName = "AssignedFFMemberIDs"
            End Select

            ' count and ClnID go to SaveClinicRoster unchanged. Whatever it returns becomes this
            ' method's result, so the meaning of the number is set by that call.
            GetClinicRosterIds = utility.SaveClinicRoster(columnName, count, ClnID, staffPersonId)

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetClinicRosterIds")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try

    End Function

    ''' <summary>
    ''' Saves emergency preparation data in stages. New FIs are counted, state FI and state Rx sets
    ''' are matched against stored ones or inserted, the entity is saved through the dataset, and
    ''' finally the clinic's count of issued FI numbers is updated. Any failure becomes a typed
    ''' fault.
    ''' </summary>
    Public Function SaveEmergencyPrep(entity As EmergencyPrepDataSetEntity) As EmergencyPrepDataSetEntity Implements ISystemAdminClinicServicesService.SaveEmergencyPrep
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        ' The dataset is created before the Try because its WicConnectionString is also what the
        ' state FI and Rx helpers use for their own queries and inserts.
        Dim dataSet As New EmergencyPrepDataSet
        Dim dataConvertor As New EmergencyPrepConvertor()
        ' count and ClnId collect, from the FI list, how many FIs are new and the clinic they
        ' belong to. Both feed the FI number update after the save.
        Dim count As Integer = 0
        Dim ClnId As Guid = Guid.Empty
        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            'Update the for state data...save into state table.....
            '1. Find if it's newly entered FI information into FI List....
            For Each fiItem As FI In entity.FIList
                ' Each FI flagged isNew adds one to count. ClnId is overwritten every time, so
                ' when new FIs name different clinics, only the last one's Cln_ID is used.
                If (fiItem.isNew) Then
                    'Get the FI number ( this is used to keep track of reseting the FI Number...
                    ClnId = fiItem.Cln_ID
                    count += 1
                End If
            Next

            ' FI matching must run before Rx matching. It sets each SRxContents' SFI_ID to an
            ' existing stored id when one matches, and the Rx step then compares those SFI_ID
            ' values against stored SRxContents rows.
            UpdateStateFIInformation(entity, dataSet.WicConnectionString)
            ' Both helpers also strip handled StateFI and StateRx objects from the entity before
            ' LoadCollectionIntoDataset runs, so the dataset save below does not write them a
            ' second time.
            UpdateStateRxInformation(entity, dataSet.WicConnectionString)

            ' The entity reaches the convertor only after the FI SFI_IDs have been repointed by
            ' UpdateFIs, so saved FI rows refer to the matched state FI ids.
            dataConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveEmergencyPrepDataSet()

            ' StateRxList is emptied after the save, so the returned entity holds no state Rx
            ' objects.
            entity.StateRxList.Clear()

            ' The issued-number update runs only when there was at least one new FI with a
            ' non-empty clinic id. CByte throws OverflowException for more than 255 new FIs, and
            ' that happens after the dataset has already been saved.
            If (count > 0) AndAlso (Not ClnId.Equals(Guid.Empty)) Then
                Dim utility As New DataUtility()
                utility.UpdateFINumbersIssued(ClnId, CByte(count))
            End If

            dataSet.Clear()
            dataSet = Nothing
            dataConvertor = Nothing
        Catch ex As Exception
            ' A session failure is not logged; any other failure logs a compressed copy of the
            ' entity as it stood when the exception was raised, which may already be partly
            ' rewritten by the helpers.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of EmergencyPrepDataSetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveEmergencyPrep")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Update the state FI Information...
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <remarks></remarks>
    Private Sub UpdateStateFIInformation(ByVal entity As EmergencyPrepDataSetEntity, ByVal connectionString As String)

        ' The loops walk every StateFI under every SRxContents of every StateRx. Each StateFI
        ' either is matched to a stored state FI with the same contents or is inserted as a new
        ' one.
        For Each sRx As StateRx In entity.StateRxList

            For Each rxContents As SRxContents In sRx.SRxContentsList
                Dim stateFIList As ServiceList(Of StateFI)
                Dim hash As Hashtable
                For Each currentStateFI As StateFI In rxContents.StateFIList
                    'Check if there is an entry with the same number of sharacteristics
                    Dim sqlConnetion As New SqlClient.SqlConnection(connectionString)
                    ' The first query lists stored state FIs whose SFIContents row count equals
                    ' this StateFI's contents count; only those can hold exactly the same set of
                    ' items. A StateFI with three contents rows, for example, is compared only
                    ' with stored state FIs that have three rows.
                    Dim sqlText As String = "select sfi_id, count(*) from SFIContents group by sfi_id having count(*) = @Count"
                    Dim command As New SqlClient.SqlCommand(sqlText, sqlConnetion)
                    Dim param As New SqlClient.SqlParameter("@Count", Data.SqlDbType.Int)
                    param.Value = currentStateFI.SFIContentsList.Count
                    command.Parameters.Add(param)
                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter(command)
                    Dim dt As New Data.DataTable("PossibleMatches")
                    ' The connection is never opened here; SqlDataAdapter.Fill opens a closed
                    ' connection itself and closes it again when done.
                    sqlDataAdapter.Fill(dt)
                    Dim x As Integer = dt.Rows.Count
                    Dim foundMatch As Boolean = False
                    Dim sfiId As Guid = Guid.Empty
                    Dim newSfiId As Guid = Guid.Empty
                    ' Candidates are tried from the last row back to the first, and the search
                    ' stops at the first candidate whose rows cover every in-memory contents item.
                    While x > 0 And Not foundMatch
                        sqlText = "select * from SFIContents where sfi_id=@sfiId"
                        Dim command2 As New SqlClient.SqlCommand(sqlText, sqlConnetion)
                        Dim param2 As New SqlClient.SqlParameter("@sfiId", Data.SqlDbType.UniqueIdentifier)
                        ' The candidate's sfi_id comes from the first query's result, and it
                        ' selects that state FI's contents rows into dt2.
                        param2.Value = dt.Rows(x - 1)("sfi_id")
                        command2.Parameters.Add(param2)
                        Dim sqlDataAdapter2 As New SqlClient.SqlDataAdapter(command2)
                        Dim dt2 As New Data.DataTable("CurrentSet")
                        sqlDataAdapter2.Fill(dt2)
                        Dim valueMatch As Boolean = False
                        ' Each in-memory SFIContents must find a row with the same PCon_ID and
                        ' ItemQt. One miss ends the check for this candidate, and valueMatch is
                        ' then False.
                        For Each stateFIContents As SFIContents In currentStateFI.SFIContentsList
                            valueMatch = StateFIInTable(stateFIContents, dt2)
                            If Not valueMatch Then
                                Exit For
                            End If
                        Next
                        If valueMatch Then
                            ' newSfiId keeps the StateFI's own id, the one its FIs currently refer
                            ' to, so UpdateFIs can find those FIs after the contents are cleared.
                            newSfiId = currentStateFI.ID
                            foundMatch = True
                            ' The SRxContents now points at the stored state FI, which is the
                            ' value the Rx matching later compares against.
                            rxContents.SFI_ID = CType(dt.Rows(x - 1)("sfi_id"), Guid)
                            sfiId = CType(dt.Rows(x - 1)("sfi_id"), Guid)
                        End If
                        x -= 1
                    End While
                    'If we got a succesful match clean up the contents and set the id
                    If foundMatch Then
                        'update the old with new.........
                        'update all of the fi's in the FI List with the correct ID
                        UpdateFIs(entity, newSfiId, sfiId)
                    Else
                        ' With no match, the StateFI row is inserted first and its contents rows
                        ' after it. The contents rows carry the SFI_ID of the new StateFI.
                        AddStateFI(currentStateFI, connectionString)
                        For Each stateFIContents As SFIContents In currentStateFI.SFIContentsList
                            AddStateFIContents(stateFIContents, connectionString)
                        Next
                    End If
                    ' Clearing the contents and setting ID to Guid.Empty marks this StateFI as
                    ' handled, whether it was matched or inserted.
                    currentStateFI.SFIContentsList.Clear()
                    currentStateFI.ID = Guid.Empty
                Next
                stateFIList = New ServiceList(Of StateFI)
                hash = New Hashtable
                hash.Add("ID", Guid.Empty)
                ' FindInTheList is asked for StateFIs whose ID equals Guid.Empty, which is what
                ' the loop above set on each one it handled. Those are then removed from the
                ' SRxContents list.
                rxContents.StateFIList.FindInTheList(hash, stateFIList)
                For Each item As StateFI In stateFIList
                    rxContents.StateFIList.Remove(item)
                Next

            Next
        Next
    End Sub

    ''' <summary>
    ''' Scans the rows from last to first and returns True at the first row that matches the
    ''' contents item. An empty table returns False.
    ''' </summary>
    Private Function StateFIInTable(ByVal stateFIContents As SFIContents, ByVal dt As Data.DataTable) As Boolean
        Dim x As Integer = dt.Rows.Count
        Dim found As Boolean = False
        While x > 0 And Not found
            found = StateFICompareValues(stateFIContents, dt.Rows(x - 1))
            x -= 1
        End While
        Return (found)
    End Function

    ''' <summary>
    ''' A row matches when both PCon_ID and ItemQt are equal. PCon_ID is cast to Guid, so a DBNull
    ''' there throws InvalidCastException. ItemQt uses late-bound equality between the row value and
    ''' the property.
    ''' </summary>
    Private Function StateFICompareValues(ByVal stateFIContents As SFIContents, ByVal sFIRow As Data.DataRow) As Boolean
        Dim found As Boolean = True
        If (Not CType(sFIRow("PCon_ID"), Guid) = stateFIContents.PCon_ID) Or
           Not (sFIRow("ItemQt") = stateFIContents.ItemQt) Then
            found = False
        End If
        Return (found)
    End Function

    ''' <summary>
    ''' Inserts one StateFI row with its id and the insert staff and date. Each value is sent as a
    ''' typed SQL parameter.
    ''' </summary>
    Private Sub AddStateFI(ByVal stateFIEntity As StateFI, ByVal connectionString As String)
        Dim sqlConnection As New SqlClient.SqlConnection(connectionString)
        Dim sqlText As String = "INSERT INTO StateFI " &
                                "([ID]" &
                                ",[InsertStfpID]" &
                                ",[InsertDt])" &
                                "VALUES(@ID, @InsertStfpID, @InsertDt)"
        Dim command As New SqlClient.SqlCommand(sqlText, sqlConnection)
        Dim param As New SqlClient.SqlParameter("@ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateFIEntity.ID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertStfpID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateFIEntity.InsertStfpID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertDt", Data.SqlDbType.DateTime)
        param.Value = stateFIEntity.InsertDt
        command.Parameters.Add(param)
        ' The connection is opened just before executing, and the Finally closes it whether or not
        ' the insert throws, so an insert error still releases the connection.
        sqlConnection.Open()
        Try
            command.ExecuteNonQuery()
        Finally
            sqlConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one SFIContents row. SFI_ID must already name the StateFI inserted just before it,
    ''' since the contents are added right after their parent row.
    ''' </summary>
    Private Sub AddStateFIContents(ByVal stateFIContents As SFIContents, ByVal connectionString As String)
        Dim sqlConnection As New SqlClient.SqlConnection(connectionString)
        Dim sqlText As String = "INSERT INTO SFIContents " &
                                "([ID]" &
                                ",[PCon_ID]" &
                                ",[SFI_ID]" &
                                ",[ItemQt]" &
                                ",[InsertStfpID]" &
                                ",[InsertDt])" &
                                "VALUES(@ID, @PCon_ID, @SFI_ID, @ItemQt, @InsertStfpID, @InsertDt)"
        Dim command As New SqlClient.SqlCommand(sqlText, sqlConnection)
        Dim param As New SqlClient.SqlParameter("@ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateFIContents.ID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@PCon_ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateFIContents.PCon_ID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@SFI_ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateFIContents.SFI_ID
        command.Parameters.Add(param)
        ' ItemQt is sent as SmallInt, so a value outside that type's range fails when the command
        ' executes.
        param = New SqlClient.SqlParameter("@ItemQt", Data.SqlDbType.SmallInt)
        param.Value = stateFIContents.ItemQt
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertStfpID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateFIContents.InsertStfpID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertDt", Data.SqlDbType.DateTime)
        param.Value = stateFIContents.InsertDt
        command.Parameters.Add(param)
        ' The connection is opened only for this single insert and closed in the Finally, even
        ' when ExecuteNonQuery throws.
        sqlConnection.Open()
        Try
            command.ExecuteNonQuery()
        Finally
            sqlConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' For each StateRx, looks for a stored state Rx with exactly the same SRxContents, judged by
    ''' SFI_ID and FISeqNr. When none exists, the StateRx and its contents are inserted. Every
    ''' StateRx is then marked handled and removed from the entity.
    ''' </summary>
    Private Sub UpdateStateRxInformation(ByVal entity As EmergencyPrepDataSetEntity, ByVal connectionString As String)

        For Each sRx As StateRx In entity.StateRxList
            Dim sqlConnetion As New SqlClient.SqlConnection(connectionString)
            ' Only stored state Rx ids whose SRxContents row count equals this StateRx's count
            ' become candidates. As in the FI step, SqlDataAdapter.Fill opens and closes the
            ' connection itself.
            Dim sqlText As String = "select sRx_id, count(*) from SRxContents group by sRx_id having count(*) = @count"
            Dim command As New SqlClient.SqlCommand(sqlText, sqlConnetion)
            Dim param As New SqlClient.SqlParameter("@Count", Data.SqlDbType.Int)
            param.Value = sRx.SRxContentsList.Count
            command.Parameters.Add(param)
            Dim sqlDataAdapter As New SqlClient.SqlDataAdapter(command)
            Dim dt As New Data.DataTable("PossibleMatches")
            sqlDataAdapter.Fill(dt)
            Dim x As Integer = dt.Rows.Count
            Dim foundMatch As Boolean = False
            ' Candidates are tried from last to first, and the loop stops at the first one whose
            ' rows contain every in-memory contents item.
            While x > 0 And Not foundMatch
                sqlText = "select SFI_ID, FISeqNr from SRXContents where SRx_ID=@srxId"
                Dim command2 As New SqlClient.SqlCommand(sqlText, sqlConnetion)
                Dim param2 As New SqlClient.SqlParameter("@srxId", Data.SqlDbType.UniqueIdentifier)
                ' The result column is read as "SRx_ID" although the query selects "sRx_id";
                ' DataTable column lookup falls back to a case-insensitive match, so the value is
                ' found.
                param2.Value = dt.Rows(x - 1)("SRx_ID")
                command2.Parameters.Add(param2)
                Dim sqlDataAdapter2 As New SqlClient.SqlDataAdapter(command2)
                Dim dt2 As New Data.DataTable("CurrentSet")
                sqlDataAdapter2.Fill(dt2)
                Dim valueMatch As Boolean = False
                ' Every SRxContents must match some row by SFI_ID and FISeqNr; the first miss ends
                ' the check for this candidate.
                For Each stateRXContents As SRxContents In sRx.SRxContentsList
                    valueMatch = StateRXInTable(stateRXContents, dt2)
                    If Not valueMatch Then
                        Exit For
                    End If
                Next

                ' A match only stops the search. Nothing is inserted, and unlike the FI step no id
                ' in the entity is repointed.
                If valueMatch Then
                    foundMatch = True
                End If
                x -= 1
            End While
            If Not foundMatch Then
                ' With no matching stored set, the StateRx row is inserted before its contents
                ' rows, which refer to it through SRx_ID.
                AddStateRx(sRx, connectionString)
                For Each stateRxContents As SRxContents In sRx.SRxContentsList
                    AddStateRxContents(stateRxContents, connectionString)
                Next
            End If

            ' Clearing contents and setting ID to Guid.Empty marks the StateRx as handled for the
            ' removal pass below.
            sRx.SRxContentsList.Clear()
            sRx.ID = Guid.Empty
        Next
        Dim serviceListBusObj = New ServiceList(Of StateRx)
        Dim hash As New Hashtable
        hash.Add("ID", Guid.Empty)
        ' FindInTheList is asked for StateRx objects with ID Guid.Empty, the value just given to
        ' each handled one. They are removed from the entity's list after the loop, not while it
        ' is being enumerated.
        entity.StateRxList.FindInTheList(hash, serviceListBusObj)
        For Each item As StateRx In serviceListBusObj
            entity.StateRxList.Remove(item)
        Next

    End Sub

    ''' <summary>
    ''' Returns True as soon as any row, scanned from last to first, matches the contents item. An
    ''' empty table returns False.
    ''' </summary>
    Private Function StateRXInTable(ByVal stateRXContents As SRxContents, ByVal dt As Data.DataTable) As Boolean
        Dim x As Integer = dt.Rows.Count
        Dim found As Boolean = False
        While x > 0 And Not found
            found = StateRXCompareValues(stateRXContents, dt.Rows(x - 1))
            x -= 1
        End While
        Return (found)
    End Function

    ''' <summary>
    ''' A row matches when both SFI_ID and FISeqNr agree. SFI_ID is compared with Equals on the
    ''' boxed column value, so a DBNull there never equals a Guid.
    ''' </summary>
    Private Function StateRXCompareValues(ByVal stateRXContents As SRxContents, ByVal sRxRow As Data.DataRow) As Boolean
        Dim found As Boolean = True
        If (Not sRxRow("SFI_ID").Equals(stateRXContents.SFI_ID)) Or
           Not (sRxRow("FISeqNr") = stateRXContents.FISeqNr) Then
            found = False
        End If
        Return (found)
    End Function


    ''' <summary>
    ''' Inserts one StateRx row with its id and the insert staff and date, as typed parameters.
    ''' </summary>
    Private Sub AddStateRx(ByVal stateRxEntity As StateRx, ByVal connectionString As String)
        Dim sqlConnection As New SqlClient.SqlConnection(connectionString)
        Dim sqlText As String = "INSERT INTO StateRx " &
                                "([ID]" &
                                ",[InsertStfpID]" &
                                ",[InsertDt])" &
                                "VALUES(@ID, @InsertStfpID, @InsertDt)"
        Dim command As New SqlClient.SqlCommand(sqlText, sqlConnection)
        Dim param As New SqlClient.SqlParameter("@ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateRxEntity.ID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertStfpID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateRxEntity.InsertStfpID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertDt", Data.SqlDbType.DateTime)
        param.Value = stateRxEntity.InsertDt
        command.Parameters.Add(param)
        ' The Finally closes the connection after the insert, including when ExecuteNonQuery
        ' throws.
        sqlConnection.Open()
        Try
            command.ExecuteNonQuery()
        Finally
            sqlConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one SRxContents row linking a state Rx to a state FI, with its sequence number.
    ''' SFI_ID may hold an id that the FI matching step set earlier.
    ''' </summary>
    Private Sub AddStateRxContents(ByVal stateRxContents As SRxContents, ByVal connectionString As String)
        Dim sqlConnection As New SqlClient.SqlConnection(connectionString)
        Dim sqlText As String = "INSERT INTO SRxContents " &
                                "([ID]" &
                                ",[SRx_ID]" &
                                ",[SFI_ID]" &
                                ",[FISeqNr]" &
                                ",[InsertStfpID]" &
                                ",[InsertDt])" &
                                "VALUES(@ID, @SRx_ID, @SFI_ID, @FISeqNr, @InsertStfpID, @InsertDt)"
        Dim command As New SqlClient.SqlCommand(sqlText, sqlConnection)
        Dim param As New SqlClient.SqlParameter("@ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateRxContents.ID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@SRx_ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateRxContents.SRx_ID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@SFI_ID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateRxContents.SFI_ID
        command.Parameters.Add(param)
        ' FISeqNr is sent as TinyInt, so values outside 0 to 255 fail when the command executes.
        param = New SqlClient.SqlParameter("@FISeqNr", Data.SqlDbType.TinyInt)
        param.Value = stateRxContents.FISeqNr
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertStfpID", Data.SqlDbType.UniqueIdentifier)
        param.Value = stateRxContents.InsertStfpID
        command.Parameters.Add(param)
        param = New SqlClient.SqlParameter("@InsertDt", Data.SqlDbType.DateTime)
        param.Value = stateRxContents.InsertDt
        command.Parameters.Add(param)
        ' The connection lives only for this single insert and is closed in the Finally.
        sqlConnection.Open()
        Try
            command.ExecuteNonQuery()
        Finally
            sqlConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Repoints every FI whose SFI_ID equals oldSFiId to newSFiId. The caller passes the in-memory
    ''' StateFI id as oldSFiId and the matched stored id as newSFiId, so FIs end up referring to the
    ''' stored state FI.
    ''' </summary>
    Private Sub UpdateFIs(ByVal entity As EmergencyPrepDataSetEntity, ByVal oldSFiId As Guid, ByVal newSFiId As Guid)
        For Each fiItem As FI In entity.FIList
            If fiItem.SFI_ID.Equals(oldSFiId) Then
                fiItem.SFI_ID = newSFiId
            End If
        Next
    End Sub

    ''' <summary>
    ''' Get FarmerMarkets for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFarmersMarketCount(ByVal sessionId As Guid) As FarmerMarketCountDatasetEntity Implements ISystemAdminClinicServicesService.GetFarmersMarketCount
        ' The placeholder is replaced by the convertor's result once the farmers market counts are
        ' loaded.
        Dim entity As New FarmerMarketCountDatasetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New FarmerMarketCountDataset()
            ' FillFarmerMarketDataset loads the counts that FarmerMarketConvertor turns into the
            ' returned entity.
            dataSet.FillFarmerMarketDataset()
            entity = New FarmerMarketConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetFarmersMarketCount")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Returns the participant farmer counts for a valid session using the same check, fill,
    ''' convert and clear steps as the other getters.
    ''' </summary>
    Public Function GetParticipantFarmerCount(ByVal sessionId As Guid) As ParticipantFarmerCountDataSetEntity Implements ISystemAdminClinicServicesService.GetParticipantFarmerCount
        Dim entity As New ParticipantFarmerCountDataSetEntity

        Try
            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New ParticipantFarmerCountDataSet()
            ' FillParticipantFarmerCountDataset takes no argument, so the counts are not filtered
            ' by anything the caller passes.
            dataSet.FillParticipantFarmerCountDataset()
            entity = New ParticipantFarmerCountConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetParticipantFarmerCount")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Return UIOutputTemplateDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUIOutputTemplates(sessionId As Guid) As UIOutputTemplateDatasetEntity Implements ISystemAdminClinicServicesService.GetUIOutputTemplates
        ' The placeholder is replaced by the read-only template entity once the dataset is filled.
        Dim entity As New UIOutputTemplateDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New UIOutputTemplateDataset()
            ' The dataset's parameterless Fill loads the templates, and
            ' UIOutputTemplateReadOnlyConvertor builds the read-only entity from them.
            dataSet.Fill()
            entity = New UIOutputTemplateReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetUIOutputTemplates")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Return VendorPeerGroupDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetVendorPeerGroup(ByVal sessionId As Guid, vendorId As Guid) As VendorPeerGroupDatasetEntity Implements ISystemAdminClinicServicesService.GetVendorPeerGroup
        ' The placeholder is replaced once the peer group data for vendorId is loaded.
        Dim entity As New VendorPeerGroupDatasetEntity

        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New VendorPeerGroupDataset()
            ' vendorId goes straight to FillVendorPeerGroup; VendorPGFactorConvertor then builds
            ' the returned entity from the filled dataset.
            dataSet.FillVendorPeerGroup(vendorId)
            entity = New VendorPGFactorConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing
        Catch ex As Exception
            Dim intErrorTrackingNo As Integer = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetVendorPeerGroup")
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Return GetSignaturePadPrompts for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSignaturePadPrompts(sessionId As Guid) As SignaturePadPromptReadonlyDatasetEntity Implements ISystemAdminClinicServicesService.GetSignaturePadPrompts
        Dim entity As New SignaturePadPromptReadonlyDatasetEntity
        ' Unlike most getters here, this one tracks a session failure so it can skip logging for
        ' that case.
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New SignaturePadPromptReadonlyDataset
            ' FillSignaturePadPrompt loads the prompts that the read-only convertor turns into the
            ' entity.
            dataSet.FillSignaturePadPrompt()
            entity = New SignaturePadPromptReadonlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' The tracking number starts at 0 and is set only when the failure is logged. An
            ' unknown session therefore reaches the client as a fault with tracking number 0, and
            ' no log entry is written.
            Dim intErrorTrackingNo As Integer = 0
            If Not isInvalidSessionID Then
                intErrorTrackingNo = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetSignaturePadPrompts")
            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Return GetCardReaderTexts for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCardReaderTexts(sessionId As Guid) As CardReaderTextDatasetEntity Implements ISystemAdminClinicServicesService.GetCardReaderTexts
        Dim entity As New CardReaderTextDatasetEntity
        ' The flag lets the Catch skip logging when the session is unknown, as in the save
        ' methods.
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New CardReaderTextDataset
            ' The dataset is loaded by calling its GetCardReaderTexts, and the convertor reads the
            ' same instance afterwards.
            dataSet.GetCardReaderTexts()
            entity = New CardReaderTextConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Remains 0 when the failure was an unknown session, since no log entry is written for
            ' that case.
            Dim intErrorTrackingNo As Integer = 0
            If Not isInvalidSessionID Then
                intErrorTrackingNo = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetCardReaderTexts")
            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Save CardReaderTextDatasetEntity for user who has valid session
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveCardReaderTexts(entity As CardReaderTextDatasetEntity) As CardReaderTextDatasetEntity Implements ISystemAdminClinicServicesService.SaveCardReaderTexts
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim dataSet As New CardReaderTextDataset
            ' GetCardReaderTexts loads the stored texts before the caller's entity is applied to
            ' them.
            dataSet.GetCardReaderTexts()
            Dim objectConvertor As New CardReaderTextConvertor()
            ' The caller's texts go into the loaded dataset; the dataset's SaveCardReaderTexts
            ' persists them next.
            objectConvertor.LoadCollectionIntoDataset(dataSet, entity)
            dataSet.SaveCardReaderTexts()
            ' Loading again after the save makes the returned entity reflect the stored texts.
            dataSet.GetCardReaderTexts()
            entity = objectConvertor.LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' For failures other than an unknown session, the entity is compressed and logged.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of CardReaderTextDatasetEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - SaveCardReaderTexts")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Return GetCardReaderTextsReadOnly for user who has valid session
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCardReaderTextsReadOnly(sessionId As Guid) As CardReaderTextReadOnlyDatasetEntity Implements ISystemAdminClinicServicesService.GetCardReaderTextsReadOnly
        Dim entity As New CardReaderTextReadOnlyDatasetEntity
        ' A session failure is flagged so the Catch records no log entry for it.
        Dim isInvalidSessionID As Boolean = False
        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(sessionId) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service
            Dim dataSet As New CardReaderTextReadOnlyDataset
            ' The read-only dataset's GetCardReaderTexts loads the texts that
            ' CardReaderTextReadOnlyConvertor converts.
            dataSet.GetCardReaderTexts()
            entity = New CardReaderTextReadOnlyConvertor().LoadDatasetIntoCollection(dataSet)
            dataSet.Clear()
            dataSet = Nothing

        Catch ex As Exception
            ' Tracking number 0 is sent when the failure was an unknown session, since that case
            ' is not logged.
            Dim intErrorTrackingNo As Integer = 0
            If Not isInvalidSessionID Then
                intErrorTrackingNo = (New ErrorLoggingService).SaveErrorLog(ex, sessionId, "WCF Services - GetCardReaderTextsReadOnly")
            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Builds a parenthesized, comma-separated list of quoted GUIDs, followed by two line breaks
    ''' that separate it from the next statement. Two ids a and b give "('a', 'b')". An empty list
    ''' gives "()".
    ''' </summary>
    Private Function MakeInStr(ByVal recordIds As List(Of System.Guid)) As String
        Dim inStr As String = "("
        Dim firstPass As Boolean = True
        For Each recordId As System.Guid In recordIds
            ' The first id is written without a leading comma; every later one is preceded by ",
            ' ".
            If firstPass Then
                inStr = inStr + "'" & recordId.ToString() & "'"
                firstPass = False
            Else
                inStr = inStr & ", '" & recordId.ToString() & "'"
            End If
        Next
        ' The trailing line breaks are what separate statements in the merge batch, since the
        ' IN-list branches append no separator of their own.
        inStr = inStr & ")" & vbCrLf & vbCrLf
        Return inStr
    End Function

    ' A set clause is a list of column = value, where a value is a quoted text, a number or null: each value is
    ' added to parameters and the clause names it by its parameter.
    Private Function MakeSetClause(ByVal setClause As String, ByVal parameters As List(Of SqlClient.SqlParameter)) As String
        ' One assignment is a word-character column name, an equals sign, and a value that is a
        ' quoted string (optionally N-prefixed, with '' for an embedded quote), a signed integer
        ' or decimal, or null. "set a = 5, b = 'x''y'" parses; "set a = 1e5" or "set t.a = 1" does
        ' not.
        Dim assignment As String = "(?<column>\w+)\s*=\s*(?<value>N?'(?:[^']|'')*'|-?\d+(?:\.\d+)?|null)"
        ' The whole text must match, with "set" and null compared case-insensitively. Repeating
        ' the named groups collects every column and value as separate captures, in order, which
        ' the loop below reads by index.
        Dim clause As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(setClause, "^\s*set\s+" & assignment & "(?:\s*,\s*" & assignment & ")*\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' A clause that does not match throws; in the merge method this ends up in the Catch and
        ' becomes a logged fault before any SQL is run.
        If Not clause.Success Then
            Throw New Exception("Set clause is not a list of column = value")
        End If
        Dim setStr As String = "set "
        For i As Integer = 0 To clause.Groups("column").Captures.Count - 1
            Dim text As String = clause.Groups("value").Captures(i).Value
            ' Parameter names use the shared list's count, so they stay unique across every clause
            ' in one batch. If two parameters are already in the list, this clause's first value
            ' becomes @set2.
            Dim param As New SqlClient.SqlParameter("@set" & parameters.Count, DBNull.Value)
            If text.EndsWith("'") Then
                ' For a quoted value the text between the first and last quote is kept and each ''
                ' becomes a single quote. N'O''Hara' becomes O'Hara, and the N prefix is dropped.
                param.Value = text.Substring(text.IndexOf("'"c) + 1, text.Length - text.IndexOf("'"c) - 2).Replace("''", "'")
            ElseIf Not text.ToLower() = "null" Then
                ' Numbers are parsed as Decimal with the invariant culture, so "-12.5" always
                ' means minus twelve and a half whatever the server's regional settings. A null
                ' value keeps the DBNull.Value set at construction.
                param.Value = Decimal.Parse(text, Globalization.CultureInfo.InvariantCulture)
            End If
            ' The rebuilt clause names each column followed by its parameter, so no value text
            ' from the input ends up in the SQL. "set a = 5, b = null" becomes "set a = @set0, b =
            ' @set1".
            setStr = setStr & If(i = 0, "", ", ") & clause.Groups("column").Captures(i).Value & " = " & param.ParameterName
            parameters.Add(param)
        Next
        Return setStr
    End Function

    ''' <summary>
    ''' Builds one SQL batch from the entity's list of data changes and runs it through
    ''' DataUtility.MergeBenefitFamilyData. Each change moves the listed records of one table to a
    ''' new parent id. The entity is returned without changes once the batch has run.
    ''' </summary>
    Public Function MergebBenefitFamilyData(ByVal entity As MergeUtilityEntity) As MergeUtilityEntity Implements ISystemAdminClinicServicesService.MergebBenefitFamilyData
        Dim intErrorTrackingNo As Integer = 0
        Dim isInvalidSessionID As Boolean = False


        Try

            ' Check the active session
            Using svcActiveSession As New ActiveSessionService.Services.ActiveSessionService
                If Not svcActiveSession.IsSessionExist(entity.SessionID) Then
                    isInvalidSessionID = True
                    Throw New Exception("Session does not exist")
                End If
            End Using

            ' Call business service

            Dim cmdText As String = String.Empty
            ' This parameter list is shared by every IncomeFamily set clause in the batch and is
            ' passed along with the command text.
            Dim parameters As New List(Of SqlClient.SqlParameter)


            For Each dataChange As MergeUtilityDataChange In entity.MergeUtilityDataChangeList
                ' The table name is matched case-insensitively by lowering both sides. A name that
                ' is not listed adds nothing to the batch and is not reported.
                Select Case dataChange.TableName.ToLower()
                    Case "ebtcard".ToLower()
                        ' A single id gives a "where id =" statement ending in two line breaks.
                        ' Any other count uses an IN list from MakeInStr, so zero ids produce "in
                        ' ()".
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ebtcard set incf_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ebtcard set incf_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "IncomeFamily".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            ' IncomeFamily is the one table whose new values come from the
                            ' change's SetClause rather than ChangeToId. MakeSetClause turns that
                            ' clause into parameter references and adds its values to the shared
                            ' list.
                            cmdText = cmdText & "update incomefamily " & MakeSetClause(dataChange.SetClause, parameters) & " where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update incomefamily " & MakeSetClause(dataChange.SetClause, parameters) & " where id in " & inStr
                        End If
                    Case "IncomeDeterm".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            ' Moving an income determination also deletes the adjunct eligibility
                            ' rows tied to it, in the same batch and right after the update.
                            cmdText = cmdText & "update incomedeterm set incf_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                            cmdText = cmdText & "delete from adjuncteligibility where incd_id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update incomedeterm set incf_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                            cmdText = cmdText & "delete from adjuncteligibility where incd_id in " & inStr
                        End If
                    Case "AdjunctEligibility".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update AdjunctEligibility set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update adjuncteligibility set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "SignatureImage".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            ' Signature images are moved to the new family and their family member
                            ' link is set to null in the same statement.
                            cmdText = cmdText & "update SignatureImage set bfam_id = '" & dataChange.ChangeToId.ToString() & "', fmem_id = null where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update SignatureImage set bfam_id = '" & dataChange.ChangeToId.ToString() & "', fmem_id = null where id in " & inStr
                        End If
                    Case "Residency".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update Residency set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update Residency set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "FamilyAddress".ToLower()
                        If dataChange.RecordId.Count = 1 Then

                            cmdText = cmdText & "update FamilyAddress set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf

                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update FamilyAddress set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                        ' After the family addresses are moved, a stored procedure is run for the
                        ' target family id whenever at least one record was listed.
                        If dataChange.RecordId.Count > 0 Then
                            cmdText = cmdText & " exec usp_MergeUtilityFixEffectiveDates_FamilyAddress '" & dataChange.ChangeToId.ToString() & "' " & vbCrLf & vbCrLf
                        End If


                    Case "FamilyClinic".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update FamilyClinic set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update FamilyClinic set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                        ' The same follow-up applies to family clinics: the procedure for the
                        ' target family runs after the rows are moved, but only when there was at
                        ' least one record.
                        If dataChange.RecordId.Count > 0 Then
                            cmdText = cmdText & " exec usp_MergeUtilityFixEffectiveDates_FamilyClinic '" & dataChange.ChangeToId.ToString() & "' " & vbCrLf & vbCrLf
                        End If
                    Case "MotorVoter".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update MotorVoter set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update MotorVoter set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ScannedDocument".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ScannedDocument set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ScannedDocument set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "FamilyCarePlan".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update FamilyCarePlan set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update FamilyCarePlan set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "CustomerService".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update CustomerService set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update CustomerService set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "FamilyReferral".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update FamilyReferral set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update FamilyReferral set bfam_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantViolation".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantViolation set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantViolation set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantReferral".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantReferral set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantReferral set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "Application".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            ' Before the applications are moved, CertificationSnapshot rows are
                            ' repointed to the target participant's family member. Only snapshots
                            ' belonging to the moved application's family member whose
                            ' certification start day matches a certification of that application
                            ' change. The convert with style 101 drops the time, so only the day
                            ' is compared.
                            cmdText = cmdText & "update CertificationSnapshot set fmem_id = ( select fmem_id from participant where id = '" & dataChange.ChangeToId.ToString() & "') where fmem_id =  (select distinct fm.id from familymember fm inner join participant p on p.fmem_id = fm.id inner join application a on a.part_id = p.id where a.id ='" & dataChange.RecordId.Item(0).ToString() & "') and convert (datetime, convert(varchar(10), certificationStartDt, 101)) in (select convert (datetime, convert(varchar(10), certificationStartDt, 101)) from Certification c  inner join application a on a.id = c.app_id where a.id ='" & dataChange.RecordId.Item(0).ToString() & "')" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update CertificationSnapshot set fmem_id = ( select fmem_id from participant where id = '" & dataChange.ChangeToId.ToString() & "') where fmem_id =  (select distinct fm.id from familymember fm inner join participant p on p.fmem_id = fm.id inner join application a on a.part_id = p.id where a.id in " & inStr & ") and convert (datetime, convert(varchar(10), certificationStartDt, 101)) in (select convert (datetime, convert(varchar(10), certificationStartDt, 101)) from Certification c inner join application a on a.id = c.app_id where a.id in " & inStr & ")"
                        End If


                        ' The application update has to come after the snapshot update, because
                        ' the snapshot statement finds the old family member by joining
                        ' application.part_id. Reversing the order would make that join find the
                        ' target participant instead.
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update Application set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update Application set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "RiskHeader".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update RiskHeader set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update RiskHeader set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantBenefitRestriction".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantBenefitRestriction set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantBenefitRestriction set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantSanction".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantSanction set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantSanction set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantType".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantType set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantType set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantHearing".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantHearing set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantHearing set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "Comment".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update Comment set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update Comment set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantWaitlist".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantWaitlist set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantWaitlist set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantIdentity".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantIdentity set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantIdentity set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "Anthro".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update Anthro set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update Anthro set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "BloodWork".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update BloodWork set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update BloodWork set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "CompletedNtrEd".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update CompletedNtrEd set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update CompletedNtrEd set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantCarePlan".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantCarePlan set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantCarePlan set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "Pregnancy".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update Pregnancy set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update Pregnancy set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "SerializedInventoryItemHistory".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update SerializedInventoryItemHistory set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update SerializedInventoryItemHistory set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "InterviewInfant".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update InterviewInfant set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update InterviewInfant set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "InterviewChild".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update InterviewChild set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update InterviewChild set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "InterviewPregnant".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update InterviewPregnant set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update InterviewPregnant set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "InterviewPPBF".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update InterviewPPBF set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update InterviewPPBF set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantScannedDocument".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            ' This case writes to the ScannedDocument table like the
                            ' "ScannedDocument" case, but changes Part_ID instead of bfam_id.
                            cmdText = cmdText & "update ScannedDocument set Part_ID = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ScannedDocument set Part_ID = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ReturnedFormula".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ReturnedFormula set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ReturnedFormula set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantRX".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantRX set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantRX set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "FI".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update FI set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update FI set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "ParticipantEBTIssuance".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update ParticipantEBTIssuance set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update ParticipantEBTIssuance set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                    Case "FMCheckBook".ToLower()
                        If dataChange.RecordId.Count = 1 Then
                            cmdText = cmdText & "update FMCheckBook set part_id = '" & dataChange.ChangeToId.ToString() & "' where id = '" & dataChange.RecordId.Item(0).ToString() & "'" & vbCrLf & vbCrLf
                        Else
                            Dim inStr As String = MakeInStr(dataChange.RecordId)
                            cmdText = cmdText & "update FMCheckBook set part_id = '" & dataChange.ChangeToId.ToString() & "' where id in " & inStr
                        End If
                End Select
            Next


            Dim utility As New DataUtility()
            ' The whole batch goes to MergeBenefitFamilyData in one call, with the IncomeFamily
            ' parameters as an array. When no change matched a known table, the command text
            ' passed is empty.
            utility.MergeBenefitFamilyData(cmdText, parameters.ToArray())


        Catch ex As Exception
            ' Unless the session was unknown, the entity is compressed and logged, so the
            ' requested changes can be reviewed against the error.
            If Not isInvalidSessionID Then
                Dim errorLogService As New ErrorLoggingService
                ' compress entity
                Dim compressedEntity As Byte() = Nothing
                Using compression As New Microsoft.ServiceModel.Samples.GZipCompression(Of MergeUtilityEntity)
                    compressedEntity = compression.Compress(entity)
                End Using
                intErrorTrackingNo = errorLogService.SaveErrorLog(compressedEntity, ex, entity.SessionID, "WCF Services - MergeBenefitFamilyData")

            End If
            Dim errorBO As New TALMEBEXServiceException(intErrorTrackingNo, ex.Message, ex.StackTrace, ex.Source, ex.InnerException)
            Throw New FaultException(Of TALMEBEXServiceException)(errorBO, New FaultReason(errorBO.Message), New FaultCode("Service"))
        End Try


        ' The same entity the caller sent is returned; nothing in it is reread from storage after
        ' the batch runs.
        Return entity
    End Function

#Region " IDisposable Support "
    ''' <summary>
    ''' Nothing is released here, since the class holds no disposable fields. The method only
    ''' records that disposal has happened.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' dispose of any disposable resources.

        End If
        ' disposedValue is set whether or not disposing is True, so any later call skips the
        ' guarded block.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Public entry point of the dispose pattern; it always passes True to the overridable method.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' SuppressFinalize tells the runtime that no finalizer needs to run for this instance
        ' after an explicit Dispose.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
