' Serves the stored query catalogue as JSON over HTTP and runs a single stored query on request.
' Handle matches the /api/queries route and picks one of three paths: a flat listing from
' GetQueries, a listing nested by group from GetQueriesGrouped, or running one query by GUID
' through RunQuery. Other paths and non-GET methods go to the next handler. Both listings walk the
' shared cursors of the main form's QueriesSet, and every path filters groups through
' IsGroupAllowed, which reads the comma-wrapped list built by the constructor. RunQuery calls
' PreProcessQuery, which expands imports, runs inline <% %> VB.NET blocks through
' EvaluateVbNetScript and replaces #NAME# placeholders; RunQuery then executes the resulting
' batches and merges their tables into one DataSet.
Imports AlreLor.DataSourceClasses
Imports AlreLor.DataSourceClasses.QueryHelpers
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.Utilities
Imports uhttpsharp
Imports uhttpsharp.Handlers
Imports uhttpsharp.Headers

Namespace LocalWebServer
    ''' <summary>
    ''' This handler provides routes for the Queries APIs 
    ''' </summary>
    ''' <remarks>
    ''' The following APIs should be provided: /queries
    ''' </remarks>
    Public Class QueryApiHandler
        Implements IHttpRequestHandler

        ''' <summary>
        ''' Group ids that are allowed 
        ''' </summary>
        Private m_AllowedGroupIDs As String = Nothing

        ''' <summary>
        ''' The list is lower-cased, stripped of spaces and wrapped in commas so that IsGroupAllowed
        ''' can test membership with one substring search. For example, "G1, G2" becomes ",g1,g2,".
        ''' A null, empty or blank argument leaves the field Nothing, and IsGroupAllowed then allows
        ''' every group.
        ''' </summary>
        Public Sub New(ByVal allowedGroups As String)
            If Not String.IsNullOrWhiteSpace(allowedGroups) Then
                m_AllowedGroupIDs = "," & allowedGroups.ToLower.Replace(" ", "") & ","
            End If
        End Sub

        ''' <summary>
        ''' Returns True when the leading elements of arr equal startsWith item by item, ignoring
        ''' case. Two Nothing arrays count as a match, and exactly one Nothing does not. For
        ''' example, {"api","queries","grouped"} starts with {"api","queries"}, but {"api"} does
        ''' not, because the prefix is longer than the array. That same length test keeps arr(i) in
        ''' range.
        ''' </summary>
        Private Function DoesArrayStartsWith(ByVal arr As String(), ByVal startsWith As String()) As Boolean
            If arr Is Nothing Then
                If startsWith Is Nothing Then Return True Else Return False
            Else
                If startsWith Is Nothing Then Return False
                If startsWith.Length > arr.Length Then Return False

                For i As Integer = 0 To startsWith.Length - 1
                    If Not String.Equals(startsWith(i), arr(i), StringComparison.OrdinalIgnoreCase) Then Return False
                Next
                Return True
            End If
        End Function

        ''' <summary>
        ''' Routes by URL segments. Two segments list the queries, and a third segment "grouped"
        ''' nests them by group. Any other third segment is parsed as a query GUID and that query is
        ''' run. Four or more segments throw.
        ''' </summary>
        Public Async Function Handle(context As IHttpContext, [next] As Func(Of Task)) As Task Implements IHttpRequestHandler.Handle
            Dim content As String = Nothing

            If DoesArrayStartsWith(context.Request.RequestParameters, {"api", "queries"}) Then
                ' Only GET is served on this route. Other methods are passed to the next handler
                ' unchanged, so another handler can still answer them.
                If context.Request.Method <> HttpMethods.Get Then
                    Await [next].Invoke().ConfigureAwait(False)
                    Return
                End If
                If context.Request.RequestParameters.Length = 2 Then
                    content = GetQueries()
                ElseIf context.Request.RequestParameters.Length = 3 AndAlso
                        String.Equals(context.Request.RequestParameters(2), "grouped", StringComparison.OrdinalIgnoreCase) Then
                    content = GetQueriesGrouped()
                ElseIf context.Request.RequestParameters.Length = 3 Then
                    ' A segment that is not in a GUID format makes the Guid constructor throw a
                    ' FormatException, which leaves Handle without setting a response.
                    Dim queryId As New Guid(context.Request.RequestParameters(2))
                    ' RunQuery catches its own errors and reports them in OutputLog, so this path
                    ' answers with status Ok even when the query failed. Clients tell success from
                    ' failure by the start of OutputLog.
                    Dim runResult As LplExecutionResults = RunQuery(queryId)
                    context.Response = Await JsonResponseProvider.Default.Provide(runResult, HttpResponseCode.Ok)
                    ' The result is disposed only after the awaited JSON response has been built
                    ' from it. Return skips the shared response code below, because the response
                    ' is already set.
                    runResult.Dispose()
                    Return
                Else
                    ' Reached with four or more segments, such as /api/queries/x/y. The segments
                    ' are joined with backslashes in the message.
                    Throw New ArgumentException($"Too many parameters in api route: {String.Join("\", context.Request.RequestParameters)}")
                End If

                ' The JSON text is encoded as UTF-8 to match the charset declared in the content
                ' type, and keep-alive follows the request's own header.
                Dim memoryStream = New IO.MemoryStream(Text.Encoding.UTF8.GetBytes(content))
                context.Response = New HttpResponse(HttpResponseCode.Ok, "application/json; charset=utf-8", memoryStream, context.Request.Headers.KeepAliveConnection())
            Else
                Await [next].Invoke().ConfigureAwait(False)
            End If

        End Function

        ''' <summary>
        ''' Builds one JSON object holding two parallel arrays, QueryGroups and Queries, each
        ''' filtered by IsGroupAllowed. Clients join the two arrays by GroupId.
        ''' </summary>
        Private Function GetQueries() As String
            Dim qsHlp As QueriesSet = GlobalAppProperties.MainForm.QueriesSet
            Dim sb As New System.Text.StringBuilder()
            Using sw As New IO.StringWriter(sb)
                Using jsonWriter As Newtonsoft.Json.JsonTextWriter = New Newtonsoft.Json.JsonTextWriter(sw)
                    jsonWriter.Formatting = Newtonsoft.Json.Formatting.Indented
                    jsonWriter.WriteStartObject() ' Start first object

                    'groups
                    jsonWriter.WritePropertyName("QueryGroups")
                    jsonWriter.WriteStartArray()
                    With qsHlp.Groups
                        ' The cursor belongs to the shared QueriesSet and may have been left
                        ' anywhere by an earlier walk, so it is rewound before reading starts at
                        ' the first row.
                        .Rewind()
                        Do Until .EOF
                            ' A row that throws is reported to the debug exception handler and
                            ' skipped, so one bad record does not abort the whole listing.
                            Try
                                If IsGroupAllowed(.fld_QueryGroupGUID) Then
                                    Dim record As New System.Dynamic.ExpandoObject
                                    jsonWriter.WriteStartObject() ' Start first object
                                    jsonWriter.WritePropertyName("GroupId")
                                    jsonWriter.WriteValue(.fld_QueryGroupGUID)
                                    jsonWriter.WritePropertyName("GroupName")
                                    jsonWriter.WriteValue(.sfld_QueryGroupName)
                                    jsonWriter.WriteEndObject() ' End first object
                                End If
                            Catch ex As Exception
                                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                            End Try
                            ' MoveNext sits outside the Try so the cursor advances even after a
                            ' row throws. Without that, the loop would never reach EOF.
                            .MoveNext()
                        Loop
                    End With
                    jsonWriter.WriteEndArray()

                    'queries
                    jsonWriter.WritePropertyName("Queries")
                    jsonWriter.WriteStartArray()
                    With qsHlp.Queries
                        .Rewind()
                        Do Until .EOF
                            Try
                                If IsGroupAllowed(.fld_QueryGroupGUID) Then
                                    Dim record As New System.Dynamic.ExpandoObject
                                    jsonWriter.WriteStartObject() ' Start first object
                                    jsonWriter.WritePropertyName("QueryId")
                                    jsonWriter.WriteValue(.fld_QueryGUID)
                                    jsonWriter.WritePropertyName("GroupId")
                                    jsonWriter.WriteValue(.fld_QueryGroupGUID)
                                    jsonWriter.WritePropertyName("Name")
                                    jsonWriter.WriteValue(.sfld_QueryName)
                                    jsonWriter.WritePropertyName("Type")
                                    ' Type carries the enum member name (format "G") for clients
                                    ' to match on, while TypeName carries the display text from
                                    ' the member's description attribute. The output format fields
                                    ' follow the same pattern.
                                    jsonWriter.WriteValue(CType(.fld_QueryType, DataFactory.InputTypes).ToString("G"))
                                    jsonWriter.WritePropertyName("TypeName")
                                    jsonWriter.WriteValue(EnumDescriptionAttribute.GetEnumDescription(CType(.fld_QueryType, DataFactory.InputTypes)))
                                    jsonWriter.WritePropertyName("OutputType")
                                    jsonWriter.WriteValue(CType(.fld_OutputFormat, DataFactory.OutputTypes).ToString("G"))
                                    jsonWriter.WritePropertyName("OutputTypeName")
                                    jsonWriter.WriteValue(EnumDescriptionAttribute.GetEnumDescription(CType(.fld_OutputFormat, DataFactory.OutputTypes)))
                                    jsonWriter.WritePropertyName("Description")
                                    jsonWriter.WriteValue(.sfld_Description)
                                    jsonWriter.WritePropertyName("RunUrl")
                                    ' RunUrl is the route that Handle treats as a request to run a
                                    ' query: /api/queries/ followed by the query GUID.
                                    jsonWriter.WriteValue($"/api/queries/{ .fld_QueryGUID }")
                                    jsonWriter.WriteEndObject() ' End first object
                                End If
                            Catch ex As Exception
                                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                            End Try
                            .MoveNext()
                        Loop
                    End With
                    jsonWriter.WriteEndArray()

                    jsonWriter.WriteEndObject() ' End json object
                End Using
            End Using
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Produces a single QueryGroups array in which each allowed group object holds its own
        ''' Queries array. For each group, the queries cursor is rewound and scanned in full, so the
        ''' work grows with groups times queries. Unlike GetQueries, there is no per-row Try, so any
        ''' exception ends the whole listing.
        ''' </summary>
        Private Function GetQueriesGrouped() As String
            Dim qsHlp As QueriesSet = GlobalAppProperties.MainForm.QueriesSet
            Dim sb As New System.Text.StringBuilder()
            Using sw As New IO.StringWriter(sb)
                Using jsonWriter As Newtonsoft.Json.JsonTextWriter = New Newtonsoft.Json.JsonTextWriter(sw)
                    jsonWriter.Formatting = Newtonsoft.Json.Formatting.Indented
                    jsonWriter.WriteStartObject() ' Start first object

                    jsonWriter.WritePropertyName("QueryGroups")
                    jsonWriter.WriteStartArray()

                    'groups: each group is a separate object with queries inside
                    With qsHlp.Groups
                        .Rewind()
                        Do Until .EOF
                            ' Filtering happens at group level only. Queries are included by
                            ' matching the current group's GUID, so a query appears exactly when
                            ' its group is allowed.
                            If IsGroupAllowed(.fld_QueryGroupGUID) Then
                                jsonWriter.WriteStartObject() ' Start first object

                                jsonWriter.WritePropertyName("GroupName")
                                jsonWriter.WriteValue(.sfld_QueryGroupName)
                                jsonWriter.WritePropertyName("GroupId")
                                jsonWriter.WriteValue(.fld_QueryGroupGUID)

                                jsonWriter.WritePropertyName("Queries")
                                jsonWriter.WriteStartArray()
                                With qsHlp.Queries
                                    ' The inner cursor must be rewound for every group, because
                                    ' the previous group's scan left it at EOF.
                                    .Rewind()
                                    Do Until .EOF
                                        ' Compares the outer cursor's current group with the inner
                                        ' cursor's current query. This is why the outer row must
                                        ' not move while the inner loop runs.
                                        If qsHlp.Groups.fld_QueryGroupGUID = qsHlp.Queries.fld_QueryGroupGUID Then
                                            jsonWriter.WriteStartObject() ' Start first object
                                            jsonWriter.WritePropertyName("QueryId")
                                            jsonWriter.WriteValue(.fld_QueryGUID)
                                            jsonWriter.WritePropertyName("GroupId")
                                            jsonWriter.WriteValue(.fld_QueryGroupGUID)
                                            jsonWriter.WritePropertyName("Name")
                                            jsonWriter.WriteValue(.sfld_QueryName)
                                            jsonWriter.WritePropertyName("Type")
                                            jsonWriter.WriteValue(CType(.fld_QueryType, DataFactory.InputTypes).ToString("G"))
                                            jsonWriter.WritePropertyName("TypeName")
                                            jsonWriter.WriteValue(EnumDescriptionAttribute.GetEnumDescription(CType(.fld_QueryType, DataFactory.InputTypes)))
                                            jsonWriter.WritePropertyName("OutputType")
                                            jsonWriter.WriteValue(CType(.fld_OutputFormat, DataFactory.OutputTypes).ToString("G"))
                                            jsonWriter.WritePropertyName("OutputTypeName")
                                            jsonWriter.WriteValue(EnumDescriptionAttribute.GetEnumDescription(CType(.fld_OutputFormat, DataFactory.OutputTypes)))
                                            jsonWriter.WritePropertyName("Description")
                                            jsonWriter.WriteValue(.sfld_Description)
                                            jsonWriter.WritePropertyName("RunUrl")
                                            jsonWriter.WriteValue($"/api/queries/{ .fld_QueryGUID }")
                                            jsonWriter.WriteEndObject() ' End first object
                                        End If
                                        .MoveNext()
                                    Loop
                                End With
                                jsonWriter.WriteEndArray()

                                jsonWriter.WriteEndObject()
                            End If
                            ' The outer cursor advances only after the inner scan finishes, which
                            ' keeps qsHlp.Groups on the group being written.
                            .MoveNext()
                        Loop
                    End With
                    jsonWriter.WriteEndArray()

                    jsonWriter.WriteEndObject() ' End json object
                End Using
            End Using
            Return sb.ToString
        End Function

        ''' <summary>
        ''' With no configured list, every group is allowed. Otherwise the GUID's default lower-case
        ''' text is wrapped in commas and searched for. The commas stop one id from matching inside
        ''' a longer entry, and the constructor's lower-casing lets ids configured in upper case
        ''' still match.
        ''' </summary>
        Private Function IsGroupAllowed(ByVal gId As Guid) As Boolean
            If String.IsNullOrEmpty(m_AllowedGroupIDs) Then Return True
            If m_AllowedGroupIDs?.Contains("," & gId.ToString & ",") Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Runs query and returns results 
        ''' </summary>
        Private Function RunQuery(ByVal quid As Guid) As LplExecutionResults
            ' Runs every batch of one stored query and returns a result carrying the merged
            ' DataSet, the counters and a text log. Errors do not escape this method. A failing
            ' batch is recorded and the run continues. Setup failures, such as a missing query, a
            ' denied group or a script compile error, fall to the Catch blocks at the end, which
            ' only set OutputLog to an "ERROR: ..." text. runStartTime marks the start used for
            ' the total time in the summary.
            Dim runStartTime As DateTime = DateTime.Now
            Dim resultOutput As New System.Text.StringBuilder 'outputlog output all events and errors 
            Dim result As New LplExecutionResults

            Try
                'check if we can find the query in the set 
                Dim q As LplQuries = GlobalAppProperties.MainForm.QueriesSet.GetQueryClone(quid)
                Dim queryString As String = q?.sfld_Query
                ' A missing id, a Nothing clone and an empty query text are all reported the same
                ' way. The NullReferenceException is caught by the last Catch, so the caller sees
                ' the message in OutputLog.
                If String.IsNullOrWhiteSpace(queryString) Then Throw New NullReferenceException($"Can't find the query in the set or query is empty: ID={quid.ToString}")

                'check if this group is allowed 
                If Not IsGroupAllowed(q.fld_QueryGroupGUID) Then Throw New UnauthorizedAccessException("Access is denied to run this query ")

                'populate the result record
                result.QueryName = q.fld_QueryName
                ' QueryName and QueryId are filled in before preprocessing, so they are present in
                ' the result even when a later step fails.
                result.QueryId = q.fld_QueryGUID

                'process query base
                queryString = PreProcessQuery(q)

                'process comamnd types 
                Dim InputFomratType As DataFactory.InputTypes = q.fld_QueryType
                ' The input and output formats are read once from the stored query and reapplied
                ' at the start of every batch below.
                Dim OutputFomratType As DataFactory.OutputTypes = q.fld_OutputFormat

                'record
                Dim mainOutputDataSet As New System.Data.DataSet("QueryResults")

                'union results from each batch
                Dim batchErrors As New System.Text.StringBuilder 'keeps tack of errors for batch 
                ' A single DataFactory instance runs all batches in turn, so its counters, Output
                ' and Data are read per batch right after each RunQuery call.
                Using LplInstance As New DataFactory(q.sfld_QueryGUID)
                    LplInstance.InputFomratType = InputFomratType
                    LplInstance.OutputFomratType = OutputFomratType

                    'process command string 
                    Dim queries As List(Of QuerySplits) = SplitQuery(queryString)
                    ' The note is logged only when splitting yields more than one batch. The
                    ' per-batch STARTED header and echoed query text follow the same rule.
                    If queries.Count > 1 Then
                        resultOutput.AppendLine($"Executing multiple queries in a single command.")
                    End If

                    ' curQueryIndex is 1-based. It appears in the log lines and in the names of
                    ' error tables.
                    Dim curQueryIndex As Integer = 1
                    For Each qSplit As QuerySplits In queries
                        Dim currentBatchStartTime As DateTime = Now
                        Try
                            If queries.Count > 1 Then
                                ' The d and T format specifiers give the short date and long time
                                ' of the current culture.
                                resultOutput.AppendLine($"----- COMMAND {curQueryIndex} EXECUTION STARTED: {currentBatchStartTime:d} {currentBatchStartTime:T}. -----")
                                resultOutput.AppendLine(qSplit.Query.Trim)
                            End If

                            'set the properties 
                            LplInstance.InputFomratType = InputFomratType
                            ' Formats and both property strings are restored from the stored query
                            ' at the start of each batch. Each batch therefore starts from the
                            ' stored settings before its own LplProps are parsed.
                            LplInstance.OutputFomratType = OutputFomratType
                            LplInstance.InputFormatProperties = q.sfld_Options
                            LplInstance.OutputFormatProperties = q.fld_OutputProperties

                            'set input properties 
                            If Not String.IsNullOrWhiteSpace(qSplit.LplProps) Then LplInstance.ParseLplPropertiesString(qSplit.LplProps, InputFomratType)

                            'run query
                            LplInstance.RunQuery(qSplit.Query)

                            'Push dataset to output if any results produced by executor
                            If LplInstance.OutputFomratType = DataFactory.OutputTypes.None Then
                                ' Results are collected only when the output type is None. For any
                                ' other output type, a batch adds nothing to mainOutputDataSet,
                                ' only log lines and counters. A batch with a named splitter has
                                ' OperationType greater than zero and logs that splitter's name;
                                ' otherwise it logs GO.
                                If qSplit.OperationType > 0 Then
                                    resultOutput.AppendLine(qSplit.OperationType.ToString("G"))
                                Else
                                    resultOutput.AppendLine("GO")
                                End If
                                ' Text the executor produced during the batch is appended,
                                ' trimmed, after an OUTPUT: label.
                                If LplInstance.Output.Length > 0 Then
                                    resultOutput.AppendLine("OUTPUT:")
                                    resultOutput.AppendLine(LplInstance.Output.ToString.Trim)
                                End If

                                'if errored? move to next batch
                                If (LplInstance?.Data?.Tables?.Count = 0 OrElse (LplInstance?.Data?.Tables?.Count = 1 AndAlso LplInstance?.Data?.Tables(0).Columns.Count = 0)) Then Continue For

                                'Change the table name.
                                Dim curTable As System.Data.DataTable = Nothing
                                ' Batches with no table, or with one table that has no columns,
                                ' were skipped just above by Continue For. That jump also passes
                                ' over the FINISHED log line and the counter updates at the end of
                                ' the loop. The first batch with data moves its tables into
                                ' mainOutputDataSet and leaves curTable Nothing, so the combining
                                ' step is skipped. Each later batch takes the last table already
                                ' collected as curTable. For example, batch 1 yields table A;
                                ' batch 2 then combines its tables with A.
                                If mainOutputDataSet?.Tables.Count > 0 Then
                                    curTable = mainOutputDataSet.Tables(mainOutputDataSet.Tables.Count - 1)
                                Else
                                    DataSetHelpers.MoveTablesToDataSet(mainOutputDataSet, LplInstance.Data, qSplit.TableName)
                                End If

                                '7/1/2018: Added UNQUE and/or SUMMARIZE capability for each iteratively for all iterations 
                                'so we can do COMPARE 
                                If curTable IsNot Nothing Then
                                    ' UNIONALL and UNIONALLSUMMARIZE move each new table into the
                                    ' dataset and also pass it, with curTable, to
                                    ' ProcessTableOperation, whose return value is not kept.
                                    ' UNIONSUMMARIZE and UNIONUNIQUE add the combined table and
                                    ' remove curTable. INTERSECT, EXCEPT, INTERSECTUNIQUE and
                                    ' EXCEPTUNIQUE add the combined table after curTable.
                                    Select Case qSplit.OperationType
                                        Case QuerySplittersEnum.UNIONALL, QuerySplittersEnum.INTERSECT, QuerySplittersEnum.EXCEPT,
                                                 QuerySplittersEnum.UNIONALLSUMMARIZE, QuerySplittersEnum.UNIONSUMMARIZE,
                                                 QuerySplittersEnum.UNIONUNIQUE, QuerySplittersEnum.INTERSECTUNIQUE, QuerySplittersEnum.EXCEPTUNIQUE

                                            ' A DataTable can belong to only one DataSet, so
                                            ' moving a table out of LplInstance.Data changes that
                                            ' set's Tables collection. Copying the tables into a
                                            ' list first keeps the loop from enumerating the
                                            ' collection while it changes.
                                            Dim curDataTables As New List(Of System.Data.DataTable)
                                            For Each curResults As System.Data.DataTable In LplInstance.Data.Tables
                                                'Get each table and union it.

                                                curDataTables.Add(curResults)
                                            Next

                                            For Each curResults As System.Data.DataTable In curDataTables
                                                If qSplit.OperationType = QuerySplittersEnum.UNIONALL OrElse
                                            qSplit.OperationType = QuerySplittersEnum.UNIONALLSUMMARIZE Then
                                                    'Get each table and union it. 
                                                    DataSetHelpers.MoveTablesToDataSet(mainOutputDataSet, curResults, qSplit.TableName)
                                                    QueryHelpers.ProcessTableOperation(curTable, curResults, qSplit.OperationType)
                                                ElseIf qSplit.OperationType = QuerySplittersEnum.UNIONSUMMARIZE OrElse
                                                          qSplit.OperationType = QuerySplittersEnum.UNIONUNIQUE Then

                                                    Dim tmpTable As System.Data.DataTable
                                                    tmpTable = QueryHelpers.ProcessTableOperation(curTable, curResults, qSplit.OperationType)
                                                    DataSetHelpers.MoveTablesToDataSet(mainOutputDataSet, tmpTable, qSplit.TableName)
                                                    ' Removing curTable after adding the combined table
                                                    ' leaves the combined result as the last table. The
                                                    ' next batch then picks it up as its curTable.
                                                    mainOutputDataSet.Tables.Remove(curTable)
                                                Else
                                                    Dim tmpTable As System.Data.DataTable
                                                    tmpTable = QueryHelpers.ProcessTableOperation(curTable, curResults, qSplit.OperationType)
                                                    DataSetHelpers.MoveTablesToDataSet(mainOutputDataSet, tmpTable, qSplit.TableName)
                                                End If
                                            Next

                                        Case Else
                                            ' Any other splitter, including a plain GO, keeps the
                                            ' batch's tables as separate result tables.
                                            DataSetHelpers.MoveTablesToDataSet(mainOutputDataSet, LplInstance.Data, qSplit.TableName)
                                    End Select

                                End If
                            End If
                        Catch ex As Exception
                            ' A failing batch does not stop the run. The error goes into
                            ' batchErrors, which turns the final log into an ERROR log, and into
                            ' resultOutput. Execution then continues with the next batch.
                            batchErrors.AppendLine($"Error in batch {curQueryIndex}: {ex.Message}")

                            resultOutput.AppendLine($"COMMAND EXECUTION  ERROR: { ex.Message}")

                            ' The error is also returned as data, in a one-row table named after
                            ' the batch index and table name. For example, batch 2 with TableName
                            ' "Results" yields "COMMAND EXECUTION ERROR ON BATCH 2 Results", so
                            ' clients see failures next to the results.
                            Dim tb As New System.Data.DataTable("COMMAND EXECUTION ERROR ON BATCH " & curQueryIndex.ToString & " " & qSplit.TableName)
                            tb.Columns.Add("Message")
                            tb.Columns.Add("Query")
                            tb.Columns.Add("QueryIndex", GetType(Integer))
                            tb.Columns.Add("ScriptLineNo", GetType(Integer))
                            tb.Columns.Add("BatchSeparator")
                            tb.Columns.Add("TableName")
                            tb.Columns.Add("CommandProperties")
                            tb.Columns.Add("ExceptionTime", GetType(Date))
                            Dim newRow As System.Data.DataRow = tb.NewRow()
                            newRow("Message") = ex.Message
                            newRow("Query") = qSplit.Query
                            newRow("QueryIndex") = curQueryIndex.ToString
                            ' The split's end line minus one is reported as the batch's script
                            ' line. BatchSeparator stays empty when the batch had no named
                            ' splitter.
                            newRow("ScriptLineNo") = qSplit.SplitEndLineNo - 1
                            newRow("BatchSeparator") = If(qSplit.OperationType > 0, qSplit.OperationType.ToString("G"), Nothing)
                            newRow("TableName") = qSplit.TableName
                            newRow("CommandProperties") = qSplit.LplProps
                            newRow("ExceptionTime") = DateTime.Now
                            tb.Rows.Add(newRow)

                            'Add the exception table to the output data set
                            DataSetHelpers.MoveTablesToDataSet(mainOutputDataSet, tb, Nothing)
                        End Try

                        '================================
                        resultOutput.AppendLine(String.Format("----- COMMAND {0} EXECUTION FINISHED: {1:d} {1:T}. {2} -----", curQueryIndex, DateTime.Now, "Total: Input records processed: " & LplInstance.InputUnitsProcessed.ToString("#,##0") & ", Output records: " & LplInstance.OutputUnitsProcessed.ToString("#,##0") & ", Time: " & (DateTime.Now.Subtract(currentBatchStartTime)).ToString.Substring(0, 8)))

                        ' The executor's per-batch counts are added into the run totals, and the
                        ' index advances for the next batch's log lines and error table names.
                        curQueryIndex += 1
                        result.InputUnitsProcessed += LplInstance.InputUnitsProcessed
                        result.OutputUnitsProcessed += LplInstance.OutputUnitsProcessed
                        result.OutputColumns += LplInstance.OutputColumns

                    Next 'qSplit

                End Using

                ' Data is assigned only on this path, after all batches. The Catch blocks below
                ' set OutputLog but not Data.
                result.Data = mainOutputDataSet
                Dim resultSummary As String = $"Total: Input records processed: {result.InputUnitsProcessed.ToString("#,##0")}, Output records: {result.OutputUnitsProcessed.ToString("#,##0")}, Time: {DateTime.Now.Subtract(runStartTime).ToString.Substring(0, 8)}"
                ' The notification uses the whole-run summary. "finished WITH ERRORS" is chosen
                ' whenever at least one batch wrote to batchErrors. The line is inserted at the
                ' start of the log so the outcome reads first.
                Dim resultNotification As String = String.Format(" Command execution {5}: {0:d} {0:T}. {4}. Query: {2} - {3} (Query ID={1}).", DateTime.Now, q.fld_QueryGUID.ToString.ToUpper, q.sfld_QueryName, q.QueryGroupName, resultSummary, If(batchErrors.Length > 0, "finished WITH ERRORS", "finished"))
                resultOutput.Insert(0, resultNotification & vbNewLine)

                ' OutputLog begins with "ERROR:" or "SUCCESS:". This prefix is what clients of the
                ' run route test, since the HTTP status is Ok either way.
                If batchErrors.Length > 0 Then
                    result.OutputLog = $"ERROR: There were errors executing queries): {batchErrors}. {vbNewLine} Output log: {resultOutput.ToString.Trim}"
                Else
                    result.OutputLog = "SUCCESS: " & resultOutput.ToString.Trim
                End If

                Dim visibleRowIndex As Integer = 0, visiblerowsCount As Integer = 0
                LogHelper.Log.Debug(result.OutputLog.ToString)
            Catch ex As ArgumentException When ex.Message = "Cannot specify an INTO-entity when calling Execute() [The parameter is incorrect.]"
                ' This filter recognises the executor's message for an INTO clause used without an
                ' output type and replaces it with a plain instruction. The log gathered so far is
                ' first sent to the main form's debug output, when that form exists.
                If resultOutput.Length > 0 Then
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebugLine(resultOutput.ToString.Trim)
                End If
                LogHelper.Log.Error($"WebServer: Error while executing the query. You must choose Output Type when using INTO-entity in SQL query", ex)
                result.OutputLog = "ERROR: You must choose Output Type when using INTO-entity in SQL query."
            Catch ex As Runtime.InteropServices.COMException When ex.Message.Contains("Exception has been thrown by the target of an invocation. [Exception occurred.]")
                ' The reflection wrapper text is cut from the COM message so OutputLog shows only
                ' the underlying error. The COM exception stays attached as the inner exception
                ' for the log entry.
                Dim x As New Exception(ex.Message.Replace("Exception has been thrown by the target of an invocation. [Exception occurred.]", ""), ex)
                LogHelper.Log.Error($"WebServer: Error while executing the query: {ex.Message}", x)
                result.OutputLog = "ERROR: " & x.Message
            Catch ex As Exception
                ' Every other exception ends here as "ERROR: " plus its message. This includes the
                ' not-found and access-denied exceptions thrown above and script compile errors
                ' raised during preprocessing.
                LogHelper.Log.Error($"WebServer: Error while executing the query: {ex.Message}", ex)
                result.OutputLog = "ERROR: " & ex.Message
            End Try

            ' Every path through the Try or its Catch blocks reaches this line, so callers always
            ' get a result object.
            Return result
        End Function

        ''' <summary>
        ''' Do pre-processing of the input 
        ''' </summary>
        ''' <param name="query">query to process </param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Performs the following operations: 
        ''' 1. Import included queries
        '''   '@Inlcude:GUID_VALUE  -- should be a comment 
        ''' 2. Replace system variables and constants 
        ''' 3. Run VB.Net extensions if any 
        ''' </remarks>
        Protected Function PreProcessQuery(ByVal query As LplQuries) As String
            ' Changes the passed query object: afterwards, sfld_Query holds the import-expanded
            ' text. The steps run in a fixed order: imports, inline script, then two rounds of
            ' placeholder replacement.
            Dim queryString As String = query.sfld_Query

            '1. Import included queries
            queryString = AlreLor.TextUtils.TextHelpers.ProcessImportText(queryString, "--")
            ' Writing back here is what passes the imported text on to EvaluateVbNetScript, which
            ' reads query.sfld_Query rather than this local variable.
            query.sfld_Query = queryString

            '2. Replace the variables
            '--------------------------
            '2.1 at this point, we can edit the script. Shall we run the script engine?
            '--------------------------
            queryString = EvaluateVbNetScript(query)

            'now, replace the placeholders (for constants and variables)
            Dim StartupConstants As New Dictionary(Of String, String)
            ' LAST_RUN_UTC formats the stored LastRun as is, while LAST_RUN converts it with
            ' ToLocalTime first. Both use year-first order with milliseconds, so they sort
            ' correctly as text. A define with the same name below overwrites either entry.
            StartupConstants.Add("LAST_RUN_UTC", query.MetaData.AdvancedProperties.LastRun.ToString("yyyy-MM-dd HH:mm:ss.fff"))
            StartupConstants.Add("LAST_RUN", query.MetaData.AdvancedProperties.LastRun.ToLocalTime.ToString("yyyy-MM-dd HH:mm:ss.fff"))

            'replace the code-defined defined values 
            Dim matches As System.Text.RegularExpressions.MatchCollection

            'Pull out the defined values.
            matches = System.Text.RegularExpressions.Regex.Matches(queryString, "^\s*--\s*(?:define)\:\s+(?<const>\w+)\s*(?:\s+|=)\s*(?<value>.*?)(?:\r\n|\r|\n|\n\r)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.ExplicitCapture)
            ' The pattern finds comment lines such as "-- define: NAME value" or "-- define: NAME
            ' = value" at the start of any line, ignoring case, with at least one space after the
            ' colon. For "-- define: LIMIT = 10" followed by a line break, it captures LIMIT and
            ' 10. The value must be followed by a line break, so a define on the final line
            ' without one is not found. A later define of the same name overwrites an earlier one.
            For Each curMatch As System.Text.RegularExpressions.Match In matches
                If Not String.IsNullOrEmpty(curMatch.Groups(0).Value) Then
                    StartupConstants(curMatch.Groups("const").Value) = curMatch.Groups("value").Value
                End If
            Next

            ' The first pass replaces #NAME# tokens with the last-run values and defines; for
            ' example, #LIMIT# becomes 10.
            queryString = AlreLor.Utilities.StringHelpers.ReplacePlaceholders(queryString, StartupConstants, "#(\w+)#")

            '3 constants 
            For Each r As System.Data.DataRow In LogParserConstants.Current.Constants.Rows
                Dim c As String = r("Value").ToString
                If c.ToLower.StartsWith(".net.") Then
                    c = c.Remove(0, 5)
                    Try
                        c = AlreLor.Utilities.ReflectionHelpers.GetSharedPropertyValue(c)
                    Catch ex As Exception
                        GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                    End Try
                Else
                    c = c.ToString
                End If

                ' A constant overwrites any define or last-run entry with the same key, and a
                ' Nothing value becomes an empty string.
                StartupConstants(r("Key")) = If(c Is Nothing, "", c.ToString)
            Next

            ' The second pass replaces the tokens still left, including any inside define values
            ' inserted by the first pass. Tokens already replaced are gone by now, so for a name
            ' defined in both places, the define wins.
            queryString = AlreLor.Utilities.StringHelpers.ReplacePlaceholders(queryString, StartupConstants, "#(\w+)#")

            Return queryString
        End Function

        ''' <summary>
        ''' Matches each &lt;% ... %&gt; block lazily, so two blocks on one line stay separate, and
        ''' Singleline lets a block span several lines. The VbCode group holds the code between the
        ''' tags.
        ''' </summary>
        Public Shared m_regexVbScript As New System.Text.RegularExpressions.Regex("<%(?<VbCode>.*?)%>", System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.Singleline Or System.Text.RegularExpressions.RegexOptions.CultureInvariant)
        ''' <summary>
        ''' Evaluates query properties as text input and executes visual studio script code 
        ''' </summary>
        ''' <param name="query"></param>
        ''' <returns>Evaluated VB.dll Script code</returns>
        ''' <remarks>
        ''' HOW WE RUN SCRIPT: 
        '''   1. GET THE SCRIPT CODE TO RUN 
        '''   2. GET INPUT VARIABLES FROM THE PROPERTIES
        '''   3. RUN SCRIPT CODE 
        '''   4. UPDATE THE CONTENT OF PROPERTIES
        '''   5. RETURN OUTPUT SCRIPT CODE <%Output%>
        ''' </remarks>
        Private Function EvaluateVbNetScript(ByVal query As LplQuries) As String
            ' Returns the text unchanged when scripting is off or the text has no <% %> block.
            ' Compile errors in either mode are thrown, and the exception travels through
            ' PreProcessQuery to RunQuery's last Catch.
            Dim queryString As String = query.sfld_Query

            'exit if scripting is turned off
            If Not MyAppSettings.UseVbNetScript Then Return queryString

            'Get the script tags for less or if we need to run inline 
            Dim vbnetScriptMacthes As System.Text.RegularExpressions.MatchCollection = m_regexVbScript.Matches(queryString)

            'exit if no regex found 
            If vbnetScriptMacthes.Count = 0 Then Return queryString

            'indicates if compile issues taking place
            Dim isCompileError As Boolean = False

            'Get if it is needed to run as separate script first line.
            Dim runScriptIsolated As Boolean = MyAppSettings.ExecuteInlineVBScriptSeparately

            'process the lplprops scriptmode -- override settings to be multiline 
            Dim firstLineEnd As Integer = queryString.IndexOf(vbCrLf)
            ' The first line can override the app setting. It is lower-cased, leading dashes,
            ' quotes and slashes are trimmed, and spaces, colons, equals signs and underscores are
            ' removed. For example, "--LplProps-ScriptMode: Separated" becomes
            ' "lplprops-scriptmodeseparated" and forces separate mode. Only a CRLF ends the first
            ' line; with other line endings, the whole text is tested.
            Dim fl As String = If(firstLineEnd >= 0, queryString.Substring(0, firstLineEnd), queryString)?.ToLower.TrimStart("-"c, "'"c, "/"c)
            fl = AlreLor.Utilities.StringHelpers.RemoveChars(fl, " "c, ":"c, "="c, "_"c)
            If fl.StartsWith("lplprops-scriptmodeseparated") OrElse fl.StartsWith("properties-scriptmodeseparated") OrElse fl.StartsWith("queryproperties-scriptmodeseparated") Then
                runScriptIsolated = True
            ElseIf fl.StartsWith("lplprops-scriptmodecombined") OrElse fl.StartsWith("properties-scriptmodecombined") OrElse fl.StartsWith("queryproperties-scriptmodecombined") Then
                runScriptIsolated = False
            End If

            'Get the scripting engine 
            Dim LPLScript As New AlreLor.Utilities.VBEvalProvider

            ' Separate mode evaluates each block on its own with the query's options and puts each
            ' block's returned value back where that block stood.
            If runScriptIsolated Then
                Dim m_scriptOutput As New System.Collections.Specialized.StringCollection

                'sooooo, we have the script text.. now 
                For Each m As Text.RegularExpressions.Match In vbnetScriptMacthes

                    'set input script properties  
                    Dim x As String = CStr(LPLScript.Eval(m.Groups("VbCode").Value, query.sfld_Options))
                    Dim curScriptMessage As New System.Text.StringBuilder 'keeps tack of errors for batch 
                    curScriptMessage.AppendLine("VB.Net code:")
                    curScriptMessage.AppendLine(m.Groups("VbCode").Value)
                    curScriptMessage.Append(vbCrLf)

                    isCompileError = False

                    ' CompilerErrors is checked after each Eval. On any error, an exception is
                    ' thrown listing every error's line, column, number and text, so no partly
                    ' substituted query is returned.
                    If LPLScript.CompilerErrors.Count = 0 Then
                        m_scriptOutput.Add(x)
                    Else
                        'record compile error - we still need to substitute it 
                        m_scriptOutput.Add("<% COMPILE ERROR %>")
                        isCompileError = True
                        curScriptMessage.AppendLine("INLINE VB.NET COMPILE ERRORS:")
                        For Each e As System.CodeDom.Compiler.CompilerError In LPLScript.CompilerErrors
                            curScriptMessage.Append("Line ")
                            curScriptMessage.Append(e.Line)
                            curScriptMessage.Append(" Column ")
                            curScriptMessage.Append(e.Column)
                            curScriptMessage.Append(": ")
                            curScriptMessage.Append(e.ErrorNumber)
                            curScriptMessage.Append(" ")
                            curScriptMessage.AppendLine(e.ErrorText)
                        Next

                        Throw New Exception("In-line VB.Net Compile Error. Note: scripting engine implements older versions of Visual Basic 9.0 " & vbCrLf & curScriptMessage.ToString)
                    End If

                    'do we need to send script code 
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine(curScriptMessage.ToString.Trim, Nothing)
                Next

                ' The replacement runs the same regex over the same unchanged text, so the nth
                ' match receives the nth collected output. curIndex starts at -1 because it is
                ' incremented before use.
                Dim curIndex As Integer = -1
                Dim ev As New Text.RegularExpressions.MatchEvaluator(
                        Function(m As Text.RegularExpressions.Match) As String
                            curIndex += 1
                            Return m_scriptOutput(curIndex)
                        End Function)

                'now, find again
                queryString = m_regexVbScript.Replace(queryString, ev)

            Else
                'create the script 
                Dim finalScriptCode As New System.Text.StringBuilder
                ' Combined mode turns the whole query into one program. Literal text becomes
                ' Output.Append calls, with block code pasted between them. Blocks therefore share
                ' variables, and a loop opened in one block and closed in a later one repeats the
                ' text between them.
                finalScriptCode.AppendLine("Dim Output As New System.Text.StringBuilder")
                ' The pattern has a named capture, so Split returns the captured code between the
                ' pieces of text. The array therefore alternates text and code, starting with
                ' text, and flip tracks which kind the current element is. For example, "SELECT
                ' <%Output.Append(1)%> FROM t" gives "SELECT ", "Output.Append(1)" and " FROM t".
                Dim codes() As String = m_regexVbScript.Split(queryString)
                Dim flip As Boolean = False
                For Each c As String In codes
                    If c IsNot Nothing Then
                        If flip Then
                            finalScriptCode.AppendLine(c)
                        Else
                            finalScriptCode.Append("Output.Append(""")
                            ' Quotes are doubled to stay valid inside a VB string literal. Each
                            ' CRLF closes the current Append, emits Output.AppendLine() and opens
                            ' a new Append, because a VB string literal cannot span lines.
                            finalScriptCode.Append(c.Replace("""", """""").Replace(vbCrLf, """) " & vbCrLf & "Output.AppendLine()" & vbCrLf & "Output.Append("""))
                            finalScriptCode.Append(""")")
                            finalScriptCode.AppendLine()
                        End If
                    End If
                    flip = Not flip
                Next
                finalScriptCode.AppendLine()
                ' The generated program returns the accumulated text, which replaces the whole
                ' query on success.
                finalScriptCode.AppendLine("Return Output.ToString()")
                Dim x As String = CStr(LPLScript.Eval(finalScriptCode.ToString, query.fld_Options))
                Dim curScriptMessage As New System.Text.StringBuilder 'keeps tack of errors for batch 
                curScriptMessage.Append("VB.Net code:")
                curScriptMessage.Append(vbCrLf)
                curScriptMessage.Append(finalScriptCode.ToString)
                curScriptMessage.Append(vbCrLf)
                curScriptMessage.Append(vbCrLf)

                isCompileError = False
                ' On success, the script's return value becomes the new query text. On failure, an
                ' exception is thrown with the full generated code and each error's position.
                If LPLScript.CompilerErrors.Count = 0 Then
                    queryString = x
                Else
                    isCompileError = True
                    curScriptMessage.Append("INLINE VB.NET COMPILE ERRORS:")
                    curScriptMessage.Append(vbCrLf)
                    For Each e As System.CodeDom.Compiler.CompilerError In LPLScript.CompilerErrors
                        curScriptMessage.Append("Line ")
                        curScriptMessage.Append(e.Line)
                        curScriptMessage.Append(" Column ")
                        curScriptMessage.Append(e.Column)
                        curScriptMessage.Append(": ")
                        curScriptMessage.Append(e.ErrorNumber)
                        curScriptMessage.Append(" ")
                        curScriptMessage.Append(e.ErrorText)
                        curScriptMessage.Append(vbCrLf)
                    Next

                    Throw New Exception("In-line VB.Net Compile Error. Note: scripting engine implements older versions of Visual Basic 9.0 " & vbCrLf & curScriptMessage.ToString)
                End If

                'does the query hide the output?
                If Not isCompileError Then
                    ' The generated code is written to the main form's debug output when that form
                    ' exists.
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebug(curScriptMessage.ToString)
                Else
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendError(curScriptMessage.ToString)
                End If
            End If

            If isCompileError Then
                Return ""
            Else
                Return queryString
            End If
        End Function

    End Class

End Namespace
