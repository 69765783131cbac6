Namespace TALMEBEX.Services.ServiceUtility

    Public Class DataUtility

        ' The connection string of the one database, set by the start.
        Public Shared Property WicConnectionString As String

        ' Reserves count ids from the column of the clinic's roster and returns the first of them.
        Public Function SaveClinicRoster(columnName As String, count As Integer, clnId As Guid, staffPersonId As Guid) As Integer
            Dim clinic As New SqlParameter("@Cln_ID", clnId)
            ' The column name is joined into the text, and the increment happens inside one UPDATE
            ' on the stored value.
            Execute("UPDATE ClinicRoster SET " & columnName & " = " & columnName & " + @count, UpdateStfpID = @UpdateStfpID WHERE Cln_ID = @Cln_ID",
                    New SqlParameter("@count", count), New SqlParameter("@UpdateStfpID", staffPersonId), clinic)
            Dim roster = Fill(New DataTable(), "SELECT " & columnName & " FROM ClinicRoster WHERE Cln_ID = @Cln_ID", clinic)
            ' Example: counter at 100 and count 5, the UPDATE makes it 105 and this returns 101,
            ' so ids 101 to 105 are reserved. With no roster row for the clinic, Rows(0) throws.
            Return CInt(roster.Rows(0)(0)) - count + 1
        End Function

        Public Sub UpdateFINumbersIssued(clnId As Guid, count As Byte)
            ' Count is a Byte, so one call adds at most 255; the addition happens in the UPDATE
            ' itself.
            Execute("UPDATE Clinic SET FINumbersIssued = FINumbersIssued + @count WHERE ID = @ID",
                    New SqlParameter("@count", count), New SqlParameter("@ID", clnId))
        End Sub

        Public Sub MergeBenefitFamilyData(cmdText As String, ParamArray parameters() As SqlParameter)
            Execute(cmdText, parameters)
        End Sub

        ''' <summary>
        ''' A fresh connection per call, closed in Finally even when the command throws; returns the
        ''' affected row count.
        ''' </summary>
        Public Shared Function Execute(sqlText As String, ParamArray parameters() As SqlParameter) As Integer
            Dim connection As New SqlConnection(WicConnectionString)
            Dim command As New SqlCommand(sqlText, connection)
            command.Parameters.AddRange(parameters)
            connection.Open()
            Try
                Return command.ExecuteNonQuery()
            Finally
                connection.Close()
            End Try
        End Function

        ''' <summary>
        ''' The connection is never opened here: SqlDataAdapter.Fill opens and closes a closed
        ''' connection itself. Rows are added to the given table, and that same table is returned.
        ''' </summary>
        Public Shared Function Fill(table As DataTable, sqlText As String, ParamArray parameters() As SqlParameter) As DataTable
            Dim command As New SqlCommand(sqlText, New SqlConnection(WicConnectionString))
            command.Parameters.AddRange(parameters)
            Call New SqlDataAdapter(command).Fill(table)
            Return table
        End Function

    End Class

End Namespace
