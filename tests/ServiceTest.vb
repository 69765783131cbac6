<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs on a database file of its own, made by the start's own code, with one session in it.
Public MustInherit Class ServiceTest

    Protected ReadOnly Session As Guid = Guid.NewGuid()
    Protected ReadOnly StaffPerson As Guid = Guid.NewGuid()
    Protected ReadOnly Service As New SystemAdminClinicServicesService()

    Protected Sub New()
        DataUtility.WicConnectionString = "Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Program.CreateTables()
        Insert("ActiveSession", "ID", Session, "StfpID", StaffPerson)
    End Sub

    ' Insert("Risk", "ID", id, "DescriptionDc", "text") puts one row in the table.
    Protected Shared Sub Insert(table As String, ParamArray columnsAndValues() As Object)
        Dim names = Enumerable.Range(0, columnsAndValues.Length \ 2).Select(Function(i) CStr(columnsAndValues(2 * i))).ToArray()
        DataUtility.Execute("INSERT INTO " & table & " (" & String.Join(", ", names) & ") VALUES (@" & String.Join(", @", names) & ")",
                            names.Select(Function(name, i) New SqlParameter("@" & name, columnsAndValues(2 * i + 1))).ToArray())
    End Sub

    Protected Shared Function Rows(sqlText As String, ParamArray parameters() As SqlParameter) As DataTable
        Return DataUtility.Fill(New DataTable(), sqlText, parameters)
    End Function

End Class
