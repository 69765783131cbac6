Namespace TALMEBEX.ErrorLoggingServices.Services

    ' Writes each failure into ErrorLog and hands back the row's tracking number.
    Public Class ErrorLoggingService

        ''' <summary>
        ''' The entity bytes are passed as Nothing, which the parameter binding turns into DBNull,
        ''' so CompressedEntity is stored as NULL.
        ''' </summary>
        Public Function SaveErrorLog(ex As Exception, sessionId As Guid, source As String) As Integer
            Return SaveErrorLog(Nothing, ex, sessionId, source)
        End Function

        Public Function SaveErrorLog(compressedEntity As Byte(), ex As Exception, sessionId As Guid, source As String) As Integer
            ' The ID is made here rather than by the database, so the same parameter object can
            ' find the new row again after the insert.
            Dim id As New SqlParameter("@ID", Guid.NewGuid())
            ' A Nothing ex fails here on ex.Message before anything is written; InsertDt takes the
            ' server's local time.
            DataUtility.Execute("INSERT INTO ErrorLog (ID, Session_ID, SourceDc, MessageDc, StackTraceDc, CompressedEntity, InsertDt) " &
                                "VALUES (@ID, @Session_ID, @SourceDc, @MessageDc, @StackTraceDc, @CompressedEntity, @InsertDt)",
                                id, New SqlParameter("@Session_ID", sessionId), New SqlParameter("@SourceDc", source),
                                New SqlParameter("@MessageDc", ex.Message), New SqlParameter("@StackTraceDc", ex.StackTrace),
                                New SqlParameter("@CompressedEntity", compressedEntity), New SqlParameter("@InsertDt", Date.Now))
            ' TrackingNo is not in the insert's column list, so its value comes from the database.
            ' Rows(0) throws if the row can't be read back.
            Return CInt(DataUtility.Fill(New DataTable(), "SELECT TrackingNo FROM ErrorLog WHERE ID = @ID", id).Rows(0)(0))
        End Function

    End Class

End Namespace
