Namespace TALMEBEX.Services.Base.BusinessObjects

    ' The fault detail of every operation: the tracking number of the error log row, and what the exception said.
    <DataContract()>
    Public Class TALMEBEXServiceException

        <DataMember()> Public Property ErrorTrackingNo As Integer
        <DataMember()> Public Property Message As String
        <DataMember()> Public Property StackTrace As String
        <DataMember()> Public Property Source As String
        <DataMember()> Public Property InnerExceptionMessage As String

        ''' <summary>
        ''' Keeps only the inner exception's message, so the detail carries text rather than an
        ''' Exception object; a missing inner exception leaves it Nothing.
        ''' </summary>
        Public Sub New(errorTrackingNo As Integer, message As String, stackTrace As String, source As String, innerException As Exception)
            Me.ErrorTrackingNo = errorTrackingNo
            Me.Message = message
            Me.StackTrace = stackTrace
            Me.Source = source
            InnerExceptionMessage = innerException?.Message
        End Sub

    End Class

    <DataContract()>
    Public Class ServiceEntity

        ''' <summary>
        ''' The session each request carries; ActiveSessionService.IsSessionExist can check it
        ''' against ActiveSession.
        ''' </summary>
        <DataMember()> Public Property SessionID As Guid

    End Class

    <DataContract()>
    Public Class ServiceBusinessObject

        <DataMember()> Public Property ID As Guid
        ''' <summary>
        ''' DatasetConvertor sets False on every object it loads; LoadCollectionIntoDataset adds
        ''' rows for True objects as inserts.
        ''' </summary>
        <DataMember()> Public Property IsNew As Boolean = True

    End Class

End Namespace
