Public NotInheritable Class Extenders
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Same as the overload below, then names the table.
    ''' </summary>
    Public Shared Function ToDataTable(Of T)(ByVal collection As IEnumerable(Of T), ByVal tableName As String) As DataTable
        Dim dt As DataTable = ToDataTable(collection)
        dt.TableName = tableName
        Return dt
    End Function

    ''' <summary>
    ''' Makes one column per public property of T, typed as that property. A Nullable(Of ...)
    ''' property type makes Columns.Add throw, because this happens outside the Try. A property
    ''' holding Nothing gives DBNull, and any other failure while filling rows is thrown on.
    ''' </summary>
    Public Shared Function ToDataTable(Of T)(ByVal collection As IEnumerable(Of T)) As DataTable
        Dim tbl As New DataTable()
        Dim props As System.Reflection.PropertyInfo() = GetType(T).GetProperties()

        For Each item As System.Reflection.PropertyInfo In props
            tbl.Columns.Add(item.Name, item.PropertyType)
        Next

        Try
            For Each item As T In collection
                Dim row As DataRow = tbl.NewRow()

                row.BeginEdit()

                For Each prop As System.Reflection.PropertyInfo In props
                    row(prop.Name) = If(prop.GetValue(item, Nothing), DBNull.Value)
                Next

                row.EndEdit()
                tbl.Rows.Add(row)
            Next
        Catch
            Throw
        End Try

        Return tbl
    End Function

End Class
