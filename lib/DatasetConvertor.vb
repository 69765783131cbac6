Namespace TALMEBEX.SystemAdminClinicServices

    ' Moves the rows of a table into an entity's list of business objects and back, each column to the property of
    ' the same name.
    Public Class DatasetConvertor(Of TEntity As {ServiceEntity, New}, TBusinessObject As {ServiceBusinessObject, New})

        Private ReadOnly tableName As String
        Private ReadOnly list As Func(Of TEntity, ServiceList(Of TBusinessObject))

        Public Sub New(tableName As String, list As Func(Of TEntity, ServiceList(Of TBusinessObject)))
            Me.tableName = tableName
            Me.list = list
        End Sub

        Public Function LoadDatasetIntoCollection(dataSet As DataSet) As TEntity
            Dim entity As New TEntity()
            For Each row As DataRow In dataSet.Tables(tableName).Rows
                Dim item As New TBusinessObject() With {.IsNew = False}
                For Each column As DataColumn In row.Table.Columns
                    GetType(TBusinessObject).GetProperty(column.ColumnName)?.SetValue(item, If(row.IsNull(column), Nothing, row(column)))
                Next
                list(entity).Add(item)
            Next
            Return entity
        End Function

        ' Each object's values go into the row with its ID; where there is none, a row is added, as a new row if the
        ' object is new, else as an existing row that is then changed.
        Public Sub LoadCollectionIntoDataset(dataSet As DataSet, entity As TEntity)
            Dim table = dataSet.Tables(tableName)
            For Each item In list(entity)
                Dim row = table.Rows.Find(item.ID)
                If row Is Nothing Then
                    row = table.NewRow()
                    row("ID") = item.ID
                    table.Rows.Add(row)
                    If Not item.IsNew Then row.AcceptChanges()
                End If
                For Each column As DataColumn In table.Columns
                    Dim member = GetType(TBusinessObject).GetProperty(column.ColumnName)
                    If member IsNot Nothing Then row(column) = If(member.GetValue(item), DBNull.Value)
                Next
            Next
        End Sub

    End Class

End Namespace
