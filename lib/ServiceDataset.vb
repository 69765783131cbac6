Namespace TALMEBEX.Services.SystemAdministration.Datasets

    ' A dataset of the one database's tables, each keyed by its ID column.
    Public Class ServiceDataset
        Inherits DataSet

        Public ReadOnly Property WicConnectionString As String
            Get
                Return DataUtility.WicConnectionString
            End Get
        End Property

        ' Fills the table with its rows, all or those of the where clause; a second fill gives the rows as they now stand.
        Protected Function FillTable(tableName As String, Optional whereClause As String = "", Optional parameters As SqlParameter() = Nothing) As DataSet
            Dim table = If(Tables(tableName), Tables.Add(tableName))
            DataUtility.Fill(table, "SELECT * FROM " & tableName & " " & whereClause, If(parameters, New SqlParameter() {}))
            table.PrimaryKey = {table.Columns("ID")}
            Return Me
        End Function

        ' Saves the table: an INSERT for each added row, an UPDATE by ID for each changed one.
        Protected Sub SaveTable(tableName As String)
            Dim table = Tables(tableName)
            Dim names = table.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName).ToList()
            For Each row As DataRow In table.Rows
                Dim sqlText As String
                Select Case row.RowState
                    Case DataRowState.Added
                        sqlText = "INSERT INTO " & tableName & " (" & String.Join(", ", names) & ") VALUES (@" & String.Join(", @", names) & ")"
                    Case DataRowState.Modified
                        sqlText = "UPDATE " & tableName & " SET " & String.Join(", ", names.Where(Function(name) name <> "ID").Select(Function(name) name & " = @" & name)) & " WHERE ID = @ID"
                    Case Else
                        Continue For
                End Select
                DataUtility.Execute(sqlText, names.Select(Function(name) New SqlParameter("@" & name, row(name))).ToArray())
            Next
            table.AcceptChanges()
        End Sub

    End Class

End Namespace
