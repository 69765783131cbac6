' Stand-in for SQL Server and its ADO.NET client (System.Data.SqlClient): SQL Server can't be had here, so these
' classes run the program's SQL on an SQLite file through Microsoft.Data.Sqlite, doing what SQL Server does for it.
Namespace System.Data.SqlClient

    Public Class SqlConnection

        Friend ReadOnly Connection As SqliteConnection

        Public Sub New(connectionString As String)
            Connection = New SqliteConnection(connectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

    End Class

    Public Class SqlParameter

        Public ReadOnly ParameterName As String
        Public Property Value As Object

        Public Sub New(parameterName As String, dbType As SqlDbType)
            Me.ParameterName = parameterName
        End Sub

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

    End Class

    Public Class SqlCommand

        Private Shared ReadOnly GuidLiteral As New Regex("'[0-9A-F]{8}(-[0-9A-F]{4}){3}-[0-9A-F]{12}'", RegexOptions.IgnoreCase)
        Private Shared ReadOnly StatementStart As New Regex("\G(update|delete|insert|exec)\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly DayOfColumn As New Regex("convert\s*\(\s*datetime\s*,\s*convert\s*\(\s*varchar\s*\(\s*10\s*\)\s*,\s*([\w.]+)\s*,\s*101\s*\)\s*\)", RegexOptions.IgnoreCase)

        Private ReadOnly commandText As String
        Friend ReadOnly Connection As SqlConnection
        Public ReadOnly Parameters As New List(Of SqlParameter)

        Public Sub New(commandText As String, connection As SqlConnection)
            Me.commandText = commandText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return CreateCommand().ExecuteNonQuery()
        End Function

        ' Parameter names match whatever their case, as SQL Server's do; GUIDs, and texts that are GUIDs, are bound as lowercase text.
        Friend Function CreateCommand() As SqliteCommand
            Dim command = Connection.Connection.CreateCommand()
            command.CommandText = Batch(commandText)
            For Each parameter In Parameters
                Dim written = Regex.Match(command.CommandText, Regex.Escape(parameter.ParameterName) & "\b", RegexOptions.IgnoreCase)
                Dim value = If(TypeOf parameter.Value Is Guid, parameter.Value.ToString(), If(parameter.Value, DBNull.Value))
                If TypeOf value Is String AndAlso Guid.TryParseExact(value, "D", Nothing) Then value = value.ToLowerInvariant()
                command.Parameters.AddWithValue(If(written.Success, written.Value, parameter.ParameterName), value)
            Next
            Return command
        End Function

        ' SQL Server takes a batch whose statements follow one another without ';', compares GUIDs whatever their
        ' letter case, and gives a DATETIME's day by CONVERT to varchar with style 101 and back: each statement that
        ' begins outside quotes and brackets gets its ';', GUID literals are lowercased like the stored GUIDs, and
        ' that CONVERT of a column becomes SQLite's date(column).
        Private Shared Function Batch(text As String) As String
            text = GuidLiteral.Replace(text, Function(literal) literal.Value.ToLowerInvariant())
            text = DayOfColumn.Replace(text, "date($1)")
            Dim result As New Text.StringBuilder()
            Dim depth = 0
            Dim quoted = False
            For i = 0 To text.Length - 1
                Dim c = text(i)
                If c = "'"c Then quoted = Not quoted
                If Not quoted AndAlso c = "("c Then depth += 1
                If Not quoted AndAlso c = ")"c Then depth -= 1
                If Not quoted AndAlso depth = 0 AndAlso i > 0 AndAlso (Char.IsWhiteSpace(text(i - 1)) OrElse text(i - 1) = ")"c) AndAlso
                   StatementStart.IsMatch(text, i) Then
                    result.Append(";"c)
                End If
                result.Append(c)
            Next
            Return result.ToString()
        End Function

    End Class

    Public Class SqlDataAdapter

        Private ReadOnly selectCommand As SqlCommand

        Public Sub New(selectCommand As SqlCommand)
            Me.selectCommand = selectCommand
        End Sub

        ' Each column takes the .NET type of its declared SQL Server type; a row whose primary key the table holds
        ' replaces it.
        Public Function Fill(dataTable As DataTable) As Integer
            Dim connection = selectCommand.Connection.Connection
            Dim wasClosed = connection.State = ConnectionState.Closed
            If wasClosed Then connection.Open()
            Dim count = 0
            Try
                Using reader = selectCommand.CreateCommand().ExecuteReader()
                    For i = 0 To reader.FieldCount - 1
                        If Not dataTable.Columns.Contains(reader.GetName(i)) Then
                            dataTable.Columns.Add(reader.GetName(i), ClrType(reader.GetDataTypeName(i)))
                        End If
                    Next
                    While reader.Read()
                        Dim values(dataTable.Columns.Count - 1) As Object
                        For i = 0 To reader.FieldCount - 1
                            Dim column = dataTable.Columns(reader.GetName(i))
                            values(column.Ordinal) = ReadValue(reader, i, column.DataType)
                        Next
                        dataTable.LoadDataRow(values, True)
                        count += 1
                    End While
                End Using
            Finally
                If wasClosed Then connection.Close()
            End Try
            Return count
        End Function

        Private Shared Function ClrType(declaredType As String) As Type
            Select Case declaredType.Split("("c)(0).Trim().ToUpperInvariant()
                Case "UNIQUEIDENTIFIER" : Return GetType(Guid)
                Case "DATETIME" : Return GetType(Date)
                Case "INT", "INTEGER" : Return GetType(Integer)
                Case "SMALLINT" : Return GetType(Short)
                Case "TINYINT" : Return GetType(Byte)
                Case "BIT" : Return GetType(Boolean)
                Case "VARBINARY", "BLOB" : Return GetType(Byte())
                Case Else : Return GetType(String)
            End Select
        End Function

        Private Shared Function ReadValue(reader As SqliteDataReader, ordinal As Integer, type As Type) As Object
            If reader.IsDBNull(ordinal) Then Return DBNull.Value
            If type Is GetType(Guid) Then Return reader.GetGuid(ordinal)
            If type Is GetType(Date) Then Return reader.GetDateTime(ordinal)
            Return Convert.ChangeType(reader.GetValue(ordinal), type)
        End Function

    End Class

End Namespace
