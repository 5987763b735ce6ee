Imports System.IO

Namespace Global.AlreLor.Utilities
    ''' <summary>
    ''' Gathers result tables into one DataSet.
    ''' </summary>
    Public NotInheritable Class DataSetHelpers
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Moves a DataTable, or every table of a DataSet, into target. A table keeps its name, or
        ''' takes tableName when one is given; a name already in target gets a number appended.
        ''' </summary>
        Public Shared Sub MoveTablesToDataSet(target As DataSet, data As Object, Optional tableName As String = Nothing)
            If data Is Nothing Then Return
            If TypeOf data Is DataSet Then
                For Each t As DataTable In CType(data, DataSet).Tables.Cast(Of DataTable)().ToList()
                    MoveTablesToDataSet(target, t, tableName)
                Next
                Return
            End If
            Dim dt = CType(data, DataTable)
            If dt.DataSet IsNot Nothing Then
                If dt.DataSet Is target Then Return
                dt.DataSet.Tables.Remove(dt)
            End If
            Dim name = If(String.IsNullOrEmpty(tableName), If(String.IsNullOrEmpty(dt.TableName), "Table", dt.TableName), tableName)
            Dim unique = name
            Dim n = 1
            Do While target.Tables.Contains(unique)
                n += 1
                unique = name & " " & n
            Loop
            dt.TableName = unique
            target.Tables.Add(dt)
        End Sub
    End Class

    ''' <summary>
    ''' Writes a DataTable as delimited text: a header line, then one line per row.
    ''' </summary>
    Public NotInheritable Class DataTableHelpers
        Private Sub New()
        End Sub

        ''' <summary>Results come as a DataTable or as a DataSet, whose first table is written.</summary>
        Public Shared Sub DataTable2CSV(data As Object, fileName As String)
            Write(FirstTable(data), fileName, ","c)
        End Sub

        Public Shared Sub DataTable2TSV(data As Object, fileName As String)
            Write(FirstTable(data), fileName, ControlChars.Tab)
        End Sub

        Private Shared Function FirstTable(data As Object) As DataTable
            Return If(TypeOf data Is DataSet, CType(data, DataSet).Tables(0), CType(data, DataTable))
        End Function

        Private Shared Sub Write(data As DataTable, fileName As String, separator As Char)
            Dim quote = Function(v As Object) As String
                            Dim s = If(v Is Nothing OrElse TypeOf v Is DBNull, "", Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                            If s.IndexOfAny({separator, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
                            Return s
                        End Function
            Using sw As New StreamWriter(fileName, False, Text.Encoding.UTF8)
                sw.WriteLine(String.Join(separator, data.Columns.Cast(Of DataColumn)().Select(Function(c) quote(c.ColumnName))))
                For Each r As DataRow In data.Rows
                    sw.WriteLine(String.Join(separator, r.ItemArray.Select(quote)))
                Next
            End Using
        End Sub
    End Class
End Namespace
