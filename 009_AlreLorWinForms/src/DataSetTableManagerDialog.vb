''' <summary>
''' Dialog that lists the tables of a caller-supplied DataSet and builds new tables from two
''' selected ones by join, union, Cartesian product or merge. It can also relate, rename or remove
''' tables. Each handler checks how many names are selected in the list box and looks the tables up
''' by those names in the shared DataSet. Most handlers write their result back into that same
''' DataSet and then call PopulateTableList. The list box text therefore acts as the key into the
''' DataSet, so it must be rebuilt after every change that adds, renames or drops a table.
''' </summary>
Public Class DataSetTableManagerDialog
    ''' <summary>
    ''' Set once in the constructor and never replaced, so every derived table is added to the
    ''' caller's own DataSet.
    ''' </summary>
    Private _dataSet As DataSet = Nothing

    ''' <summary>
    ''' Rejects Nothing before InitializeComponent runs, then fills the list with the tables present
    ''' when the dialog opens.
    ''' </summary>
    Public Sub New(ByVal dataSet As DataSet)
        If dataSet Is Nothing Then
            Throw New ArgumentNullException(NameOf(dataSet))
        End If
        _dataSet = dataSet

        InitializeComponent()
        PopulateTableList()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch, which also clears the selection, so the shown names always
    ''' match the names the handlers look up.
    ''' </summary>
    Private Sub PopulateTableList()
        listBoxTables.Items.Clear()
        For Each table As DataTable In _dataSet.Tables
            listBoxTables.Items.Add(table.TableName)
        Next
    End Sub

    Private Sub BtnJoin_Click(sender As Object, e As EventArgs) Handles btnJoin.Click
        If listBoxTables.SelectedItems.Count <> 2 Then
            MessageBox.Show("Select exactly two tables for JOIN.")
            Exit Sub
        End If

        ' SelectedItems follows list order, not click order, so the table higher in the list
        ' becomes the left side.
        Dim leftTable = _dataSet.Tables(listBoxTables.SelectedItems(0).ToString)
        Dim rightTable = _dataSet.Tables(listBoxTables.SelectedItems(1).ToString)

        ' Find Common column(s)
        Dim commonColumnNames As List(Of String) = leftTable.Columns.Cast(Of DataColumn)().
            Select(Function(c) c.ColumnName).
            Intersect(rightTable.Columns.Cast(Of DataColumn)().
            Select(Function(c) c.ColumnName)).
            ToList()

        If commonColumnNames.Count = 0 Then
            MessageBox.Show("No common columns for JOIN.")
            Exit Sub
        End If

        ' Only the first shared name is used, taken in the left table's column order. For example,
        ' left (Id, Name) and right (Id, Total) join on Id.
        Dim commonColumnName = commonColumnNames.First()

        ' Perform Inner Join
        Dim joined = From l In leftTable.AsEnumerable()
                     Join r In rightTable.AsEnumerable()
                     On l(commonColumnName) Equals r(commonColumnName)
                     Select l.ItemArray.Concat(r.ItemArray).ToArray()

        ' The join query is deferred and only runs in the row loop below, after this name check
        ' has passed.
        If _dataSet.Tables.Contains($"Joined_{leftTable.TableName}_{rightTable.TableName}") Then
            MessageBox.Show("A joined table for these tables already exists.")
            Exit Sub
        End If

        ' Create joined table
        Dim joinedTable As New DataTable($"Joined_{leftTable.TableName}_{rightTable.TableName}")

        ' Add columns from left and right
        For Each col As DataColumn In leftTable.Columns
            ' The suffixes keep both copies of a shared column distinct. The example gives Id_L,
            ' Name_L, Id_R, Total_R, which matches the order of the concatenated ItemArray values.
            joinedTable.Columns.Add($"{col.ColumnName}_L", col.DataType)
        Next
        For Each col As DataColumn In rightTable.Columns
            joinedTable.Columns.Add($"{col.ColumnName}_R", col.DataType)
        Next

        ' Add rows
        For Each row In joined
            ' Each object array is added by position. A left row that matches two right rows
            ' yields two joined rows.
            joinedTable.Rows.Add(row)
        Next

        ' Add the table to the DataSet
        _dataSet.Tables.Add(joinedTable)

        PopulateTableList()
    End Sub

    Private Sub BtnUnion_Click(sender As Object, e As EventArgs) Handles btnUnion.Click
        If listBoxTables.SelectedItems.Count <> 2 Then
            MessageBox.Show("Select exactly two tables for UNION.")
            Exit Sub
        End If

        Dim tableA = _dataSet.Tables(listBoxTables.SelectedItems(0).ToString)
        Dim tableB = _dataSet.Tables(listBoxTables.SelectedItems(1).ToString)

        ' Check for matching schema
        If tableA.Columns.Count <> tableB.Columns.Count OrElse
           Not tableA.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType).SequenceEqual(
               tableB.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType)) Then
            MessageBox.Show("Tables must have same schema.")
            Exit Sub
        End If

        ' Perform UNION
        Dim union = tableA.AsEnumerable().Union(tableB.AsEnumerable(), DataRowComparer.Default)
        ' The schema check compares only column count and types by position, not names. The result
        ' clones tableA, so the column names come from tableA.
        Dim resultTable = tableA.Clone()
        ' DataRowComparer.Default compares rows by value, so repeated rows appear once. For
        ' example, 3 rows plus 2 rows that share one identical row give 4.
        For Each row As DataRow In union
            ' ImportRow copies each row, because the source rows still belong to tableA or tableB.
            resultTable.ImportRow(row)
        Next
        resultTable.TableName = $"Union_{tableA.TableName}_{tableB.TableName}"
        _dataSet.Tables.Add(resultTable)

        PopulateTableList()
    End Sub

    Private Sub BtnProduct_Click(sender As Object, e As EventArgs) Handles btnProduct.Click
        If listBoxTables.SelectedItems.Count <> 2 Then
            MessageBox.Show("Select exactly two tables for Cartesian Product.")
            Exit Sub
        End If

        Dim tableA = _dataSet.Tables(listBoxTables.SelectedItems(0).ToString)
        Dim tableB = _dataSet.Tables(listBoxTables.SelectedItems(1).ToString)

        ' Create a new DataTable for the result
        Dim resultTable As New DataTable($"Product_{tableA.TableName}_{tableB.TableName}")

        ' Add columns from both tables
        For Each col As DataColumn In tableA.Columns.Cast(Of DataColumn)()
            resultTable.Columns.Add($"{col.ColumnName}_A", col.DataType)
        Next
        For Each col As DataColumn In tableB.Columns.Cast(Of DataColumn)()
            resultTable.Columns.Add($"{col.ColumnName}_B", col.DataType)
        Next

        ' Combine rows (Cartesian product)
        For Each rowA As DataRow In tableA.Rows
            For Each rowB As DataRow In tableB.Rows
                ' Every A row pairs with every B row, so 3 and 4 rows give 12. If either table is
                ' empty, the result has columns but no rows and is still added.
                resultTable.Rows.Add(rowA.ItemArray.Concat(rowB.ItemArray).ToArray())
            Next
        Next

        ' Add the new table to the DataSet
        _dataSet.Tables.Add(resultTable)

        PopulateTableList()
    End Sub

    Private Sub BtnMerge_Click(sender As Object, e As EventArgs) Handles btnMerge.Click
        If listBoxTables.SelectedItems.Count <> 2 Then
            MessageBox.Show("Select two tables to merge.")
            Exit Sub
        End If

        Dim tableA = _dataSet.Tables(listBoxTables.SelectedItems(0).ToString)
        Dim tableB = _dataSet.Tables(listBoxTables.SelectedItems(1).ToString)

        ' Copy the first table (the one we will merge into)
        Dim mergedTable = tableA.Copy()

        ' Merge data from the second table
        mergedTable.Merge(tableB)

        ' Set a name for the merged table and add it to the DataSet
        mergedTable.TableName = $"Merged_{tableA.TableName}_{tableB.TableName}"
        ' The merge runs on a copy, so tableA itself is untouched. DataTable.Merge appends B's
        ' rows, matching on a primary key if one exists, and by default adds any columns B has
        ' that A lacks.
        _dataSet.Tables.Add(mergedTable)

        PopulateTableList()
    End Sub

    Private Sub BtnCreateRelation_Click(sender As Object, e As EventArgs) Handles btnCreateRelation.Click
        If listBoxTables.SelectedItems.Count <> 2 Then
            MessageBox.Show("Select exactly two tables to relate.")
            Exit Sub
        End If

        ' The table higher in the list becomes the parent and supplies the key column.
        Dim parentTable = _dataSet.Tables(listBoxTables.SelectedItems(0).ToString)
        Dim childTable = _dataSet.Tables(listBoxTables.SelectedItems(1).ToString)

        ' Assuming the columns for the relation are the same in both tables

        Dim columnName = parentTable.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).Intersect(childTable.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)).FirstOrDefault()

        ' FirstOrDefault returns Nothing when no column name is shared, so this check stands in
        ' for a count test.
        If columnName Is Nothing Then
            MessageBox.Show("No matching column found.")
            Exit Sub
        End If


        ' Adding the relation also creates constraints on both columns. Duplicate parent values or
        ' child values without a parent make the add throw, and only ArgumentException or
        ' DataException is caught and shown.
        Try
            ' Create a relation between the two tables
            Dim relation As New DataRelation($"Rel_{parentTable.TableName}_{childTable.TableName}",
                                             parentTable.Columns(columnName),
                                             childTable.Columns(columnName))

            ' Add the relation to the DataSet
            _dataSet.Relations.Add(relation)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is DataException
            MessageBox.Show($"Relation could not be added: {ex.Message}")
            Exit Sub
        End Try

        MessageBox.Show("Relation added.")
    End Sub

    Private Sub BtnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click
        If listBoxTables.SelectedItems.Count <> 1 Then
            MessageBox.Show("Select a table to rename.")
            Exit Sub
        End If

        Dim oldName As String = listBoxTables.SelectedItem.ToString()
        Dim newName As String = InputBox.Show("Enter new table name:", "Rename Table", oldName)

        ' Blank input, or a name already in the DataSet, leaves the table unchanged without any
        ' message.
        If Not String.IsNullOrWhiteSpace(newName) AndAlso Not _dataSet.Tables.Contains(newName) Then
            _dataSet.Tables(oldName).TableName = newName
            PopulateTableList()
        End If
    End Sub

    Private Sub BtnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click

        ' Works on any number of selected tables. The selection is copied to a list first, so the
        ' loop runs over a fixed set of names.
        For Each tableName In listBoxTables.SelectedItems.Cast(Of String)().ToList()
            ' CanRemove is false for a table that takes part in a relation or constraint. Such a
            ' table stays in the DataSet and gets its own message.
            If _dataSet.Tables.CanRemove(_dataSet.Tables(tableName)) Then
                _dataSet.Tables.Remove(tableName)
            Else
                MessageBox.Show($"Table '{tableName}' takes part in a relation or constraint and was not removed.")
            End If
        Next

        PopulateTableList()
    End Sub

End Class
