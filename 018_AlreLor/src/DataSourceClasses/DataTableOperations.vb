Imports System.Runtime.CompilerServices

''' <summary>
''' Class used to perform operations on DataSets
''' </summary>
''' <remarks></remarks>
Public Class DataTableOperations

#Region "Relational Comp"
    'Supprting functions for TClose
    ''' <summary>
    ''' Relational Project Operator on the DataTable
    ''' </summary>
    ''' <param name="Table">Input Table on which Project operation is to be performed.</param>
    ''' <param name="Columns">List of Columns passed in as DataColumn, to be acted upon</param>
    ''' <param name="Include">Option to either include the passed in column names, or exclude them</param>
    ''' <remarks>Returns the Resultant Table to the calling method/procedure</remarks>
    ''' <returns>Returns the DataTable as result of the Project Operation on the passed in DataTable 'Table'.</returns>
    Public Overloads Shared Function Project(Table As DataTable, Columns() As DataColumn, Include As Boolean) As DataTable
        ' Works on a copy, so the caller's table keeps all its columns and only the copy loses
        ' any.
        Dim Result As DataTable = Table.Copy
        Result.TableName = "Project"

        ' Number of columns to drop. Example: with 5 columns and 2 passed, Include True gives 3
        ' and Include False gives 2. Each passed column must name a different column of Table, or
        ' this count won't match the matches found below.
        Dim nDeleteCol As Integer = If(Include, Table.Columns.Count - Columns.Length, Columns.Length)
        Dim DeletedColumns(nDeleteCol - 1) As String
        Dim cDelCol As Integer = 0

        For i = 0 To Result.Columns.Count - 1
            Dim CurrentColumnName As String = Result.Columns.Item(i).ColumnName
            Dim Match As Boolean = False
            For j = 0 To Columns.Length - 1
                If CurrentColumnName = Columns(j).ColumnName Then
                    Match = True
                    Exit For
                End If
            Next
            ' Include True drops the unmatched columns; Include False drops the matched ones.
            If (Match Xor Include) Then
                DeletedColumns(cDelCol) = CurrentColumnName
                cDelCol += 1
            End If
        Next
        ' Removal waits until the scan ends, so the index loop above runs over an unchanging
        ' collection.
        For Each Col In DeletedColumns
            Result.Columns.Remove(Col)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Relational Project Operator on the DataTable
    ''' </summary>
    ''' <param name="Table">Input Table on which Project operation is to be performed</param>
    ''' <param name="Columns">List of Columns passed in as <see cref="DataColumn"/>, to be acted upon</param>
    ''' <remarks>Returns the Resultant Table to the calling method/procedure</remarks>
    ''' <returns>Returns the <see cref="DataTable"/> as result of the Project Operation on the passed in DataTable 'Table'.</returns>
    Public Overloads Shared Function Project(Table As DataTable, Columns() As DataColumn) As DataTable
        Return Project(Table, Columns, True)
    End Function

    ''' <summary>
    ''' Relational Project Operator on the <see cref="DataTable"/>
    ''' </summary>
    ''' <param name="Table">Input Table on which Project operation is to be performed</param>
    ''' <param name="Columns">List of Columns passed in as column names, to be acted upon</param>
    ''' <remarks>Returns the Resultant <see cref="DataTable"/> to the calling method/procedure</remarks>
    ''' <returns>Returns the <see cref="DataTable"/> as result of the Project Operation on the passed in <see cref="DataTable"/> 'Table'.</returns>
    Public Overloads Shared Function Project(Table As DataTable, ParamArray Columns() As String) As DataTable
        ' Names are looked up in Table, and each one must exist there.
        Dim _Columns(Columns.Length - 1) As DataColumn
        For i = 0 To Columns.Length - 1
            _Columns(i) = Table.Columns.Item(Columns(i))
        Next
        Return Project(Table, _Columns, True)
    End Function

    ''' <summary>
    ''' Relational Project Operator on the <see cref="DataTable"/>
    ''' </summary>
    ''' <param name="Table">Input <see cref="DataTable"/> on which Project operation is to be performed</param>
    ''' <param name="Columns">Names of the Column as <see cref="String"/>s, to be acted upon</param>
    ''' <param name="Include">Option to either include the passed in column names, or exclude them. Passing True implies that you want to include only the passed in columns, and vice versa.</param>
    ''' <remarks>Returns the Resultant <see cref="DataTable"/> to the calling method/procedure</remarks>
    ''' <returns>Returns the <see cref="DataTable"/> as result of the Project Operation on the passed in <see cref="DataTable"/> 'Table'.</returns>
    Public Overloads Shared Function Project(Table As DataTable, Include As Boolean, ParamArray Columns() As String) As DataTable
        Dim _Columns(Columns.Length - 1) As DataColumn
        For i = 0 To Columns.Length - 1
            _Columns(i) = Table.Columns.Item(Columns(i))
        Next
        Return Project(Table, _Columns, Include)
    End Function

    ''' <summary>
    ''' Union Operator
    ''' </summary>
    ''' <param name="First"><see cref="DataTable"/> on which Union Operation is to be performed</param>
    ''' <param name="Second"><see cref="DataTable"/> on which Union Operation is to be performed</param>
    ''' <returns><see cref="DataTable"/> as the result of Relational UNION Operation</returns>
    Public Shared Function Union(First As DataTable, Second As DataTable) As DataTable
        ' The schema comes from First only. Second's rows are loaded by position, so Second needs
        ' the same column count and compatible types in the same order. No key is set, so
        ' duplicate rows are kept.
        Dim NewTable As New DataTable("Union")
        Dim UnionColumns(First.Columns.Count - 1) As DataColumn
        For i = 0 To UnionColumns.Length - 1
            UnionColumns(i) = New DataColumn(First.Columns(i).ColumnName, First.Columns(i).DataType)
        Next
        NewTable.Columns.AddRange(UnionColumns)

        ' BeginLoadData suspends notifications, index upkeep and constraint checks until
        ' EndLoadData.
        NewTable.BeginLoadData()
        Dim Row As DataRow
        For Each Row In First.Rows
            NewTable.LoadDataRow(Row.ItemArray, True)
        Next
        For Each Row In Second.Rows
            NewTable.LoadDataRow(Row.ItemArray, True)
        Next
        NewTable.EndLoadData()
        Return NewTable
    End Function

    ''' <summary>
    ''' Performs the Product operation
    ''' </summary>
    ''' <param name="First">First Operand</param>
    ''' <param name="Second">Second Operand</param>
    ''' <returns>Returns the Resultant Table</returns>
    Public Shared Function Product(ByVal First As DataTable, ByVal Second As DataTable) As DataTable
        Dim ProductTable As New DataTable("Product")

        For i = 0 To First.Columns.Count - 1
            ProductTable.Columns.Add(New DataColumn(First.Columns(i).ColumnName, First.Columns(i).DataType))
        Next
        For i = 0 To Second.Columns.Count - 1
            If Not ProductTable.Columns.Contains(Second.Columns(i).ColumnName) Then
                ProductTable.Columns.Add(New DataColumn(Second.Columns(i).ColumnName, Second.Columns(i).DataType))
            Else
                ' On a name clash, "Id" becomes "Id_Second", then "Id_Second2", "Id_Second3" and
                ' so on until the name is unused. Item(name) returns Nothing for an absent name,
                ' which ends the loop.
                Dim NewColumnName As String = Second.Columns(i).ColumnName & "_Second"
                Dim NCount As Integer = 2
                While ProductTable.Columns.Item(NewColumnName) IsNot Nothing
                    NewColumnName = Second.Columns(i).ColumnName & "_Second" & NCount
                    NCount += 1
                End While
                ProductTable.Columns.Add(New DataColumn(NewColumnName, Second.Columns(i).DataType))
            End If
        Next
        ProductTable.BeginLoadData()
        For Each F As DataRow In First.Rows
            Dim FArray() As Object = F.ItemArray
            For Each S As DataRow In Second.Rows
                Dim SArray() As Object = S.ItemArray
                ' Each output row is the First values followed by the Second values. 3 rows by 4
                ' rows gives 12 rows, and an empty operand gives an empty result.
                Dim NArray(FArray.Length + SArray.Length - 1) As Object
                Array.Copy(FArray, 0, NArray, 0, FArray.Length)
                Array.Copy(SArray, 0, NArray, FArray.Length, SArray.Length)
                ProductTable.LoadDataRow(NArray, True)
            Next
        Next
        ProductTable.EndLoadData()
        Return ProductTable
    End Function

    ''' <summary>
    ''' Relational difference operator
    ''' </summary>
    ''' <param name="First">First Sets</param>
    ''' <param name="Second">Second Set</param>
    ''' <returns>Difference of First and Second Sets</returns>
    Public Shared Function Difference(First As DataTable, Second As DataTable) As DataTable
        Dim DifferenceTable As New DataTable("Difference")
        Using DifferenceDataSet As New DataSet
            ' Copies are added because a relation needs both tables in one DataSet, and a table
            ' can belong to only one DataSet. The caller's tables stay unattached.
            DifferenceDataSet.Tables.AddRange(New DataTable() {First.Copy, Second.Copy})
            Dim FCA(DifferenceDataSet.Tables(0).Columns.Count - 1) As DataColumn
            For Fi = 0 To FCA.Length - 1
                FCA(Fi) = DifferenceDataSet.Tables(0).Columns(Fi)
            Next

            Dim SCA(DifferenceDataSet.Tables(1).Columns.Count - 1) As DataColumn
            For Si = 0 To SCA.Length - 1
                SCA(Si) = DifferenceDataSet.Tables(1).Columns(Si)
            Next

            ' The relation pairs columns by position, so both tables need the same column count
            ' and matching types. With createConstraints False, First needs no unique key.
            Dim DifferenceRelation As New DataRelation(String.Empty, FCA, SCA, False)
            DifferenceDataSet.Relations.Add(DifferenceRelation)

            For i = 0 To First.Columns.Count - 1
                DifferenceTable.Columns.Add(First.Columns(i).ColumnName, First.Columns(i).DataType)
            Next

            DifferenceTable.BeginLoadData()
            For Each R As DataRow In DifferenceDataSet.Tables(0).Rows
                ' A First row is kept only when no Second row matches it in every column.
                ' Duplicate First rows are all kept.
                Dim ChildRows() As DataRow = R.GetChildRows(DifferenceRelation)
                If ChildRows Is Nothing OrElse ChildRows.Length = 0 Then
                    DifferenceTable.LoadDataRow(R.ItemArray, True)
                End If
            Next
            DifferenceTable.EndLoadData()
        End Using
        Return DifferenceTable
    End Function

    ''' <summary>
    ''' Relational Join Operator on <see cref="DataTable"></see>s
    ''' </summary>
    ''' <param name="First">First table on which inner join is to be performed</param>
    ''' <param name="Second">Second table on which inner join is to be performed</param>
    ''' <param name="FJC">First Table Join Column</param>
    ''' <param name="SJC">Second Table Join Column</param>
    ''' <returns>The resulting table after joining</returns>
    Public Overloads Shared Function Join(First As DataTable, Second As DataTable, FJC() As DataColumn, SJC() As DataColumn) As DataTable
        Dim JoinedTable As New DataTable("Join")

        Using JDS As New DataSet
            Dim T1 As DataTable = First.Copy
            T1.TableName = "T1"
            Dim T2 As DataTable = Second.Copy
            T2.TableName = "T2"
            JDS.Tables.AddRange(New DataTable() {T1, T2})
            ' Join columns are resolved by name against the copies, since the relation must use
            ' columns of tables inside JDS.
            Dim _FJC(FJC.Length - 1) As DataColumn
            For FJCI = 0 To _FJC.Length - 1
                _FJC(FJCI) = JDS.Tables(0).Columns(FJC(FJCI).ColumnName)
            Next
            Dim _SJC(SJC.Length - 1) As DataColumn
            For SJCI = 0 To _SJC.Length - 1
                _SJC(SJCI) = JDS.Tables(1).Columns(SJC(SJCI).ColumnName)
            Next

            ' No constraints are created, so join keys may repeat on either side, and every
            ' matching pair yields a row.
            Dim JDR As New DataRelation(String.Empty, _FJC, _SJC, False)
            JDS.Relations.Add(JDR)

            For i = 0 To First.Columns.Count - 1
                JoinedTable.Columns.Add(First.Columns(i).ColumnName, First.Columns(i).DataType)
            Next

            For i = 0 To Second.Columns.Count - 1
                If Not JoinedTable.Columns.Contains(Second.Columns(i).ColumnName) Then
                    JoinedTable.Columns.Add(Second.Columns(i).ColumnName, Second.Columns(i).DataType)
                Else
                    Dim NewColumnName As String = Second.Columns(i).ColumnName & "_Second"
                    Dim NCount As Integer = 2
                    While JoinedTable.Columns.Item(NewColumnName) IsNot Nothing
                        NewColumnName = Second.Columns(i).ColumnName & "_Second" & NCount
                        NCount += 1
                    End While
                    JoinedTable.Columns.Add(NewColumnName, Second.Columns(i).DataType)
                End If
            Next

            JoinedTable.BeginLoadData()

            For Each FR As DataRow In JDS.Tables(0).Rows
                Dim ChildRow() As DataRow = FR.GetChildRows(JDR)
                ' First rows with no match are dropped, which makes this an inner join.
                If ChildRow IsNot Nothing AndAlso ChildRow.Length > 0 Then
                    Dim FRArray() As Object = FR.ItemArray
                    For Each CR As DataRow In ChildRow
                        Dim CRArray() As Object = CR.ItemArray
                        Dim NArray(FRArray.Length + CRArray.Length - 1) As Object
                        Array.Copy(FRArray, 0, NArray, 0, FRArray.Length)
                        Array.Copy(CRArray, 0, NArray, FRArray.Length, CRArray.Length)
                        JoinedTable.LoadDataRow(NArray, True)
                    Next
                End If
            Next
            JoinedTable.EndLoadData()
        End Using
        ' Replaces the "Join" name with First's table name.
        JoinedTable.TableName = First.TableName
        Return JoinedTable
    End Function

    ''' <summary>
    ''' Relational Inner Join Operator on <see cref="DataTable"></see>s
    ''' </summary>
    ''' <param name="First">First table on which inner join is to be performed</param>
    ''' <param name="Second">Second table on which inner join is to be performed</param>
    ''' <param name="FJC">First Table Join Column as <see cref="DataColumn"/></param>
    ''' <param name="SJC">Second Table Join Column as <see cref="DataColumn"/></param>
    ''' <returns>The resulting <see cref="DataTable"/> after joining</returns>
    Public Overloads Shared Function Join(First As DataTable, Second As DataTable, FJC As DataColumn, SJC As DataColumn) As DataTable
        Return Join(First, Second, New DataColumn(0) {FJC}, New DataColumn(0) {SJC})
    End Function

    ''' <summary>
    ''' Relational Inner Join Operator on <see cref="DataTable"></see>s
    ''' </summary>
    ''' <param name="First">First table on which inner join is to be performed</param>
    ''' <param name="Second">Second table on which inner join is to be performed</param>
    ''' <param name="FJC">First Table Join Column as <see cref="String"/></param>
    ''' <param name="SJC">Second Table Join Column as <see cref="String"/></param>
    ''' <returns>The resulting <see cref="DataTable"/> after joining</returns>
    Public Overloads Shared Function Join(First As DataTable, Second As DataTable, FJC As String, SJC As String) As DataTable
        Return Join(First, Second, New DataColumn(0) {First.Columns(FJC)}, New DataColumn(0) {Second.Columns(SJC)})
    End Function

    ''' <summary>
    ''' Relational Intersect Operator on <see cref="DataTable"></see>s
    ''' </summary>
    ''' <param name="First">First table on which Intersect is to be performed</param>
    ''' <param name="Second">Second table on which Intersect is to be performed</param>
    ''' <returns>The resulting <see cref="DataTable"/> after Intersection</returns>
    Public Shared Function Intersect(First As DataTable, Second As DataTable) As DataTable
        ' Joins on every column paired by position, so the result holds both sides' columns, with
        ' clashing Second names renamed using "_Second". A row repeated in Second produces
        ' repeated output rows.
        Dim FJC(First.Columns.Count - 1) As DataColumn
        For i = 0 To FJC.Length - 1
            FJC(i) = First.Columns(i)
        Next
        Dim SJC(Second.Columns.Count - 1) As DataColumn
        For i = 0 To SJC.Length - 1
            SJC(i) = Second.Columns(i)
        Next
        Dim IntersectTable As DataTable = Join(First, Second, FJC, SJC)
        IntersectTable.TableName = "Intersect"
        Return IntersectTable
    End Function

    ''' <summary>
    ''' Private function for calculating if 2 values are same or not.
    ''' </summary>
    ''' <param name="Values">First set of Row Values</param>
    ''' <param name="OtherValues">Second set of Row Values</param>
    ''' <returns>Returns whether the 2 sets of rows are equal or not</returns>
    Private Shared Function RowEqual(Values() As Object, OtherValues() As Object) As Boolean
        ' Nothing means there is no previous row, so the first sorted row is always loaded. Values
        ' are compared with Object.Equals position by position, and OtherValues must be at least
        ' as long as Values.
        If Values Is Nothing Then Return False
        For i = 0 To Values.Length - 1
            If Not Values(i).Equals(OtherValues(i)) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Relational Duplicate-eliminating projection on one or more columns of a table
    ''' </summary>
    ''' <param name="Table">Table on which operation is to be performed</param>
    ''' <param name="Columns">Columns of the table on which Distinct is to be performed</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Overloads Shared Function Distinct(Table As DataTable, Columns() As DataColumn) As DataTable
        Dim Result As New DataTable("Distinct")
        Dim SortExpression As String = String.Empty
        For i = 0 To Columns.Length - 1
            Result.Columns.Add(Columns(i).ColumnName, Columns(i).DataType)
            ' Builds "A,B," and the trailing comma is cut below. At least one column is required,
            ' or Substring gets a length of -1.
            SortExpression &= Convert.ToString(Columns(i).ColumnName) & ","
        Next
        ' Sorting puts equal tuples next to each other, so comparing with the previous row alone
        ' removes every duplicate. The output follows this sort order.
        Dim DistinctColumns() As DataRow = Table.Select(String.Empty, SortExpression.Substring(0, SortExpression.Length - 1))
        Dim PreviousValues(), CurrentValues() As Object
        PreviousValues = Nothing
        CurrentValues = Nothing
        Result.BeginLoadData()
        For Each R As DataRow In DistinctColumns
            ReDim CurrentValues(Columns.Length - 1)
            For i = 0 To Columns.Length - 1
                CurrentValues(i) = R(Columns(i).ColumnName)
            Next
            If Not RowEqual(PreviousValues, CurrentValues) Then
                Result.LoadDataRow(CurrentValues, True)
            End If
            ReDim PreviousValues(Columns.Length - 1)
            For i = 0 To Columns.Length - 1
                PreviousValues(i) = R(Columns(i).ColumnName)
            Next
        Next
        Result.EndLoadData()
        Return Result
    End Function

    ''' <summary>
    ''' Relational Duplicate-eliminating projection on one or more columns of a table
    ''' </summary>
    ''' <param name="Table">Table on which operation is to be performed</param>
    ''' <param name="Column">Columns of the table on which Distinct is to be performed</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Overloads Shared Function Distinct(Table As DataTable, Column As DataColumn) As DataTable
        Return Distinct(Table, New DataColumn(0) {Column})
    End Function

    ''' <summary>
    ''' Relational Duplicate-eliminating projection on one or more columns of a table
    ''' </summary>
    ''' <param name="Table">Table on which operation is to be performed</param>
    ''' <param name="Column">Columns of the table on which Distinct is to be performed</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Overloads Shared Function Distinct(Table As DataTable, Column As String) As DataTable
        Return Distinct(Table, Table.Columns(Column))
    End Function

    ''' <summary>
    ''' Relational Duplicate-eliminating projection on one or more columns of a table
    ''' </summary>
    ''' <param name="Table">Table on which operation is to be performed</param>
    ''' <param name="Columns">Columns of the table on which Distinct is to be performed</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Overloads Shared Function Distinct(Table As DataTable, ParamArray Columns() As String) As DataTable
        Dim _C(Columns.Length - 1) As DataColumn
        For i = 0 To Columns.Length - 1
            _C(i) = Table.Columns(Columns(i))
        Next
        Return Distinct(Table, _C)
    End Function

    ''' <summary>
    ''' Relational Duplicate-eliminating projection on one or more columns of a table
    ''' </summary>
    ''' <param name="Table">Table on which operation is to be performed</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Overloads Shared Function Distinct(Table As DataTable) As DataTable
        Dim _C(Table.Columns.Count - 1) As DataColumn
        For i = 0 To _C.Length - 1
            _C(i) = Table.Columns(i)
        Next
        Return Distinct(Table, _C)
    End Function

    ''' <summary>
    ''' Relational DIVISION operator
    ''' </summary>
    ''' <param name="DEND">Dividend Table</param>
    ''' <param name="DOR">Divisor Table</param>
    ''' <param name="BY">The Column on which Division is to be performed</param>
    ''' <returns>Resultant <see cref="DataTable"/> of the DIVISION operation</returns>
    Public Shared Function Divide(DEND As DataTable, DOR As DataTable, BY As DataColumn) As DataTable
        ' Computes DEND divided by DOR as Distinct(BY) minus the BY values of (Distinct(BY) x DOR
        ' minus DEND). Example: DEND (a,x),(a,y),(b,x) and DOR x,y give the product
        ' a-x,a-y,b-x,b-y. Removing DEND leaves b-y, so b is dropped and the result is a.
        Dim DistinctDEND As DataTable = Distinct(DEND, BY)
        Dim ProductResult As DataTable = Product(DistinctDEND, DOR)
        ' Difference pairs columns by position, so DEND must list BY first, followed by DOR's
        ' columns in DOR's order.
        Dim Diff As DataTable = Difference(ProductResult, DEND)
        Diff = Project(Diff, New DataColumn() {Diff.Columns(BY.ColumnName)})
        Dim Result As DataTable = Difference(DistinctDEND, Diff)
        Result.TableName = "Divide"

        Return Result
    End Function

    ''' <summary>
    ''' Apply Transitive Closure on a <see cref="DataTable"/>
    ''' </summary>
    ''' <param name="Input">Input <see cref="DataTable"/> on which Transitive Closure is to be applied</param>
    ''' <param name="ParentColumn">Parent Column colum Name</param>
    ''' <param name="ChildColumn">Child Column Name</param>
    ''' <returns>Resulting <see cref="DataTable"/> with the specified Transitive Closure</returns>
    Public Shared Function TClose(ByVal Input As DataTable, ByVal ParentColumn As String, ByVal ChildColumn As String) As DataTable
        ' Only the parent and child columns take part.
        Dim Result As DataTable = Project(Input.Copy, ParentColumn, ChildColumn)
        Dim T1 As DataTable = Result.Copy
        T1.TableName = "temp"
        Dim T2 As DataTable = Result.Copy
        Dim iCount As Integer = 2
        ' Repeats until a round yields no pairs that are not already in Result.
        While (T1.Rows.Count > 0)
            Dim pcn As String = ParentColumn & "_Second"
            Dim cn As Integer = 2
            While Result.Columns.Item(pcn) IsNot Nothing
                pcn = ParentColumn & "_Second" & cn
                cn += 1
            End While

            If iCount Mod 2 = 0 Then
                T1 = Join(T1, T2, T1.Columns(ParentColumn), T2.Columns(ChildColumn))
            Else
                T1 = Join(T1, T2, T1.Columns(pcn), T2.Columns(ChildColumn))
            End If

            If iCount Mod 2 = 0 Then
                T1 = Project(T1, ChildColumn, pcn)
            Else
                T1 = Project(T1, ChildColumn, ParentColumn)
            End If
            T1.Columns(ChildColumn).SetOrdinal(Result.Columns(ChildColumn).Ordinal)
            T1.TableName = "temp"
            ' Keeping only pairs not yet in Result is what lets the loop stop on cyclic data.
            T1 = Difference(T1, Result)
            ' Union and Difference match columns by position, not by name.
            Result = Union(Result, T1)
            iCount += 1
        End While

        T1.Dispose()
        T2.Dispose()

        Return Result
    End Function
#End Region

    ''' <summary>
    ''' Convert <see cref="DataRow"/> collection to <see cref="DataTable"/>
    ''' </summary>
    ''' <param name="Rows">Rows to convert to a table</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Shared Function RowsToTable(Rows As DataRow()) As DataTable
        Dim Table As New DataTable("Converted")
        ' The schema comes from the first row's table, so Rows must hold at least one row. An
        ' empty array raises IndexOutOfRangeException.
        For Each Column As DataColumn In Rows(0).Table.Columns
            Table.Columns.Add(New DataColumn(Column.ColumnName, Column.DataType))
        Next
        Table.BeginLoadData()
        For Each R As DataRow In Rows
            Table.LoadDataRow(R.ItemArray, True)
        Next
        Table.EndLoadData()
        Return Table
    End Function

    ''' <summary>
    ''' Restrict rows of a table
    ''' </summary>
    ''' <param name="Table">Table on which restriction is to be applied</param>
    ''' <param name="WhereClause">Expression that determines rows to be returned</param>
    ''' <returns>Resulting <see cref="DataTable"/></returns>
    Public Shared Function Restrict(Table As DataTable, WhereClause As String) As DataTable
        ' A clause that matches no rows gives an empty table with the same columns.
        Dim Rows() As DataRow = Table.Select(WhereClause)
        If Rows.Length = 0 Then
            Dim Empty As New DataTable("Converted")
            For Each Column As DataColumn In Table.Columns
                Empty.Columns.Add(New DataColumn(Column.ColumnName, Column.DataType))
            Next
            Return Empty
        End If
        Return RowsToTable(Rows)
    End Function

End Class
