Imports System.Runtime.CompilerServices
Imports AlreLor.Extensions

Namespace Extensions
''' <summary>
''' Conversions between collections and DataTables.
''' </summary>
Public Module DataExtensions

    ''' <summary>
    ''' Copy an Generic collection into a System.Data.DataTable
    ''' </summary>
    ''' <typeparam name="T">Generic value to convert (ex. Of Integer)</typeparam>
    ''' <param name="collection">Item to be converted to DataTable - must be default dictionary (do not specify comparer)</param>
    ''' <param name="tableName">Name of DataTable to be returned</param>
    <Extension()>
    Public Function ToDataTable(Of T)(collection As IEnumerable(Of T), tableName As String) As DataTable
        Dim tbl As DataTable = ToDataTable(Of T)(collection)
        tbl.TableName = tableName
        Return tbl
    End Function

    <Extension()>
    Public Function ToDataTable(Of T)(collection As IEnumerable(Of T)) As DataTable
        Dim dt As New DataTable()
        Dim Type As Type = GetType(T)
        ' Columns come from the public properties of the declared type T, not of each item's
        ' runtime type. A Nullable(Of ...) property type makes Columns.Add throw
        ' NotSupportedException.
        Dim pArray() As System.Reflection.PropertyInfo = Type.GetProperties()
        For Each prop As System.Reflection.PropertyInfo In pArray
            dt.Columns.Add(prop.Name, prop.PropertyType)
        Next
        For Each rec As T In collection
            Dim dr As DataRow = dt.NewRow()
            dr.BeginEdit()
            For Each prop As System.Reflection.PropertyInfo In pArray
                Try
                    ' A failing getter, such as an indexer called without arguments, is logged,
                    ' and that cell keeps its default.
                    dr.Item(prop.Name) = prop.GetValue(rec, Nothing)
                Catch ex As Exception
                    CommonServiceProviders.Logger.Warning("Error while converting IEnumerable to DataTable. Can't get value for property " & prop.Name & ": " & ex.Message)
                End Try
            Next
            dr.EndEdit()
            dt.Rows.Add(dr)
        Next
        Return dt
    End Function

    <Extension()>
    Public Function ToDataTable(collection As IEnumerable) As DataTable
        Dim dt As New DataTable()
        Dim TypeObj As Type = Nothing

        For Each rec As Object In collection
            ' Columns come from the first item's runtime type, so an empty collection gives a
            ' table with no columns.
            If TypeObj Is Nothing Then
                TypeObj = rec.GetType()
                Dim pArray() As System.Reflection.PropertyInfo = TypeObj.GetProperties()
                For Each prop As System.Reflection.PropertyInfo In pArray
                    dt.Columns.Add(prop.Name, prop.PropertyType)
                Next
            End If
            Dim pArray2() As System.Reflection.PropertyInfo = TypeObj.GetProperties()
            Dim dr As DataRow = dt.NewRow()
            dr.BeginEdit()
            For Each prop As System.Reflection.PropertyInfo In pArray2
                Try
                    ' Items of another type fail here and are logged, and their cells keep their
                    ' defaults.
                    dr.Item(prop.Name) = prop.GetValue(rec, Nothing)
                Catch ex As Exception
                    CommonServiceProviders.Logger.Warning("Error while converting IEnumerable to DataTable. Can't get value for property " & prop.Name & ": " & ex.Message)
                End Try
            Next
            dr.EndEdit()
            dt.Rows.Add(dr)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Converts a DataTable to a dynamic enumerable that uses the Data Table field Names as the dynamic properties.
    ''' </summary>
    ''' <param name="table">The source Data Table object.</param>
    ''' <returns>the dynamic enumerable made out of the table.</returns>
    <Extension()>
    Public Iterator Function AsDynamicEnumerable(table As DataTable) As IEnumerable(Of IDictionary(Of String, Object))
        ' A Nothing table yields no rows. Keys are column names and are compared case-sensitively.
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                Dim r As New Dictionary(Of String, Object)()
                For Each column As DataColumn In table.Columns
                    Dim item As Object = row(column.ColumnName)
                    ' DBNull becomes Nothing so callers can test values with Is Nothing.
                    r(column.ColumnName) = If(Convert.IsDBNull(item), Nothing, item)
                Next

                Yield r
            Next
        End If
    End Function

End Module
End Namespace
