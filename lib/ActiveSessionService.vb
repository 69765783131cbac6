Namespace TALMEBEX.ActiveSessionService.Services

    ' The sessions of signed-in staff, one ActiveSession row each.
    Public Class ActiveSessionService
        Implements IDisposable

        ''' <summary>
        ''' True when at least one ActiveSession row has this id; every call runs a fresh query.
        ''' </summary>
        Public Function IsSessionExist(sessionId As Guid) As Boolean
            Return Session(sessionId).Rows.Count > 0
        End Function

        ''' <summary>
        ''' An unknown id has no row, so Rows(0) throws; IsSessionExist can test the id first, at
        ''' the cost of a second query.
        ''' </summary>
        Public Function GetStaffPersonId(sessionId As Guid) As Guid
            Return CType(Session(sessionId).Rows(0)("StfpID"), Guid)
        End Function

        Private Shared Function Session(sessionId As Guid) As DataTable
            Return DataUtility.Fill(New DataTable(), "SELECT ID, StfpID FROM ActiveSession WHERE ID = @ID", New SqlParameter("@ID", sessionId))
        End Function

        ''' <summary>
        ''' The class keeps no fields, so there is nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
