Imports AlreLor.DataSourceClasses
Imports AlreLor.DataSourceClasses.QueryHelpers

Public Class DataTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub SplitQueryCutsScriptAtSeparators()
        Dim parts = QueryHelpers.SplitQuery("select 1" & vbCrLf & "GO" & vbCrLf & "-- TABLE NAME: t2" & vbCrLf & "select 2" & vbCrLf & "merge" & vbCrLf & "select 3")
        Assert.Equal(3, parts.Count)
        Assert.Equal("t2", parts(1).TableName)
        Assert.Equal(New QuerySplittersEnum() {QuerySplittersEnum.GO, QuerySplittersEnum.GO, QuerySplittersEnum.MERGE}, parts.Select(Function(p) p.OperationType).ToArray())
        Assert.Equal("select 3", parts(2).Query)
    End Sub

    <Fact>
    Public Sub SplitQueryIgnoresSeparatorInsideBlockComment()
        Dim parts = QueryHelpers.SplitQuery("select 1" & vbCrLf & "/*" & vbCrLf & "GO" & vbCrLf & "*/" & vbCrLf & "select 2")
        Assert.Single(parts)
    End Sub

    <Fact>
    Public Sub SplitQueryReadsCommentAfterSeparator()
        Dim parts = QueryHelpers.SplitQuery("select 1" & vbCrLf & "GO -- UNION" & vbCrLf & "select 2" & vbCrLf & "GO -- note" & vbCrLf & "select 3")
        Assert.Equal(QuerySplittersEnum.UNION, parts(1).OperationType)
        Assert.Equal("-- note" & Environment.NewLine & "select 3", parts(2).Query)
    End Sub

    <Fact>
    Public Sub IntersectKeepsRowsInBothTables()
        Dim t1 As New DataTable("a"), t2 As New DataTable("b")
        t1.Columns.Add("x", GetType(Integer)) : t2.Columns.Add("x", GetType(Integer))
        For Each v In {1, 2, 3} : t1.Rows.Add(v) : Next
        For Each v In {2, 3, 4} : t2.Rows.Add(v) : Next
        Dim r = QueryHelpers.ProcessTableOperation(t1, t2, QuerySplittersEnum.LPL_INTERSECT)
        Assert.Equal(2, r.Rows.Count)
    End Sub

    <Fact>
    Public Sub SQLiteDataSourceReturnsRowsFromFileDatabase()
        Dim dbFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Dim ds As New SQLiteDataSource() With {.DbConnectionString = $"Data Source={dbFile};Version=3;"}
        ds.GetData("create table t(a integer, b text); insert into t values (1, 'x'), (2, 'y');")
        Dim result = CType(ds.GetData("select * from t order by a"), DataSet)
        Assert.Equal(2, result.Tables(0).Rows.Count)
        Assert.Equal("y", result.Tables(0).Rows(1)("b"))
        Assert.True(File.Exists(dbFile))
    End Sub

    <Fact>
    Public Sub SqlServerDataSourceReachesTheConnection()
        Dim ds As New SqlServerDataSource() With {.DbConnectionString = "Server=127.0.0.1,1;Database=db;User Id=u;Password=p;Connect Timeout=2"}
        Assert.ThrowsAny(Of Data.Common.DbException)(Function() ds.GetData("select 1"))
    End Sub
End Class
