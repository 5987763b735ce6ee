' Splits a multi-statement query script into chunks at lines holding only a splitter keyword, and
' combines the DataTables those chunks return. SplitQuery first blanks block comments through
' RemoveComments with positions preserved, so line numbers still match the source, then walks the
' script line by line. Each chunk becomes a QuerySplits carrying its text, the splitter that
' preceded it, and property values read from comment directive lines. ProcessTableOperation later
' combines two result tables according to a chunk's OperationType. CommentString is shared state
' read by the splitter, directive and comment patterns alike.
Imports System.Text
Imports System.Text.RegularExpressions

Imports AlreLor.Utilities
Imports AlreLor.RunningApplication


Namespace DataSourceClasses
    Public Class QueryHelpers

        ''' <summary>
        ''' Names double as the keywords SplitQuery recognises on a line by themselves, matched
        ''' case-insensitively; GO is the default and marks a plain batch break.
        ''' </summary>
        Public Enum QuerySplittersEnum
            GO
            MERGE
            LPL_UNION
            LPL_INTERSECT
            LPL_PRODUCT
            RELATION_ON_FIRST_COLUMN
            RELATION_ON_SAME_COLUMNS
            JOIN_ON_FIRST_COLUMN
            JOIN_ON_SAME_COLUMNS
            UNION
            UNIONALL
            INTERSECT
            INTERSECTALL
            EXCEPT
            EXCEPTALL
            MINUS
            MINUSALL
            UNIONSUMMARIZE
            UNIONALLSUMMARIZE
            UNIONUNIQUE
            INTERSECTUNIQUE
            EXCEPTUNIQUE
        End Enum


        ''' <summary>
        ''' One chunk of a split script, together with its splitter and directive values.
        ''' </summary>
        Public Class QuerySplits
            Public Property Query As String
            Public Property OperationType As QuerySplittersEnum = QuerySplittersEnum.GO
            Public Property LplProps As String = ""
            Private Property BatchProps As String = ""

            Public Property TableName As String = "Table"

            Public Property QueryMode As String = "DEFAULT"
            Property SplitEndLineNo As Integer = 0

            Property QueryProperies As CommandLineArguments = Nothing
            Property BatchProperies As CommandLineArguments = Nothing

            ''' <summary>
            ''' LplProps is extended with BatchProps when the latter is non-empty, but
            ''' QueryProperies is parsed from the LplProps argument alone and BatchProperies from
            ''' BatchProps; either stays Nothing when its text is blank.
            ''' </summary>
            Public Sub New(Query As String, OperationType As QuerySplittersEnum, LplProps As String, BatchProps As String, TableName As String, SplitStartLineNo As Integer, queryMode As String)
                Me.Query = Query
                Me.OperationType = OperationType
                Me.LplProps = LplProps
                Me.BatchProps = BatchProps
                If Me.BatchProps.Length > 0 Then Me.LplProps = LplProps & " " & BatchProps
                Me.TableName = TableName
                ' Receives the 1-based line number SplitQuery was on when it closed the chunk: the
                ' splitter line, or the last line for the final chunk.
                Me.SplitEndLineNo = SplitStartLineNo
                ' A null mode stays Nothing instead of throwing; otherwise it is normalised, e.g.
                ' " default " becomes "DEFAULT".
                Me.QueryMode = queryMode?.Trim().ToUpper()
                If Not String.IsNullOrWhiteSpace(LplProps) Then
                    QueryProperies = New CommandLineArguments(LplProps)
                End If
                If Not String.IsNullOrWhiteSpace(BatchProps) Then
                    BatchProperies = New CommandLineArguments(BatchProps)
                End If
            End Sub

        End Class

        ''' <summary>
        ''' Line-comment marker used by every pattern in this class; changing it changes comment
        ''' stripping, splitter detection and directive detection together.
        ''' </summary>
        Public Shared Property CommentString As String = "--"

        ''' <summary>
        ''' Worked example: the lines "A", "UNION", "B" yield two chunks, A with GO and B with
        ''' UNION; each chunk gets the splitter seen before it, so the first chunk always keeps GO.
        ''' </summary>
        Public Shared Function SplitQuery(query As String) As List(Of QuerySplits)
            Dim cSplit As QuerySplittersEnum
            Dim outQueries As New List(Of QuerySplits)
            Dim spliters = System.Enum.GetNames(GetType(QuerySplittersEnum))
            ' Only block comments are blanked, with line breaks kept; line comments survive so the
            ' directive pattern can still see them.
            Dim qry = RemoveComments(query, True, True, False, False)
            Dim lines As String() = Regex.Split(qry, "\r\n|\r|\n")


            Dim sb As New StringBuilder
            Dim sb2 As New StringBuilder
            Dim tableName As String = ""
            Dim queryMode As String = "DEFAULT"
            Dim defaultProps As New StringBuilder
            ' Matches a line that is only a splitter name, optionally followed by a line comment;
            ' the trailing $ forces the whole name to match, so "UNIONALL" is not taken as UNION.
            Dim r = New Regex("^\s*(?<splitter>" & spliters.Aggregate(Function(a, b) a & "|" & Regex.Escape(b)) & ")\s*(?<restofline>" & Regex.Escape(CommentString) & ".*){0,1}$",
                              RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture Or RegexOptions.Compiled Or RegexOptions.Singleline Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.CultureInvariant)
            ' Matches directive comments such as "-- TABLE NAME = Orders" or "-- query_mode: X";
            ' the keyword may use a space, an underscore or nothing between its words.
            Dim r2 = New Regex("^\s*" & Regex.Escape(CommentString) & "\s*(?<kwrd>LPL[\s|_]{0,1}PROPS|QUERY[\s|_]{0,1}PROPERTIES|QUERY[\s|_]{0,1}MODE|BATCH[\s|_]{0,1}PROPERTIES|TABLE[\s|_]{0,1}NAME)" &
                                "\s*[\:|\=]\s*(?<val>.*)$", RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture Or RegexOptions.Compiled Or RegexOptions.Singleline Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.CultureInvariant)


            Dim l As Integer = 0
            For Each line In lines
                l = l + 1
                Dim mcol = r.Matches(line)
                If mcol.Count > 0 Then
                    ' A splitter with nothing collected before it, such as one at the top of the
                    ' script or two in a row, is skipped and does not change cSplit.
                    If sb.Length = 0 OrElse String.IsNullOrWhiteSpace(sb.ToString.Trim) Then
                        Continue For
                    End If
                    outQueries.Add(New QuerySplits(sb.ToString, QuerySplittersEnum.GO, sb2.ToString, defaultProps.ToString, tableName, l, queryMode))
                    ' The new chunk takes the splitter that ended the previous chunk; the first
                    ' chunk keeps GO.
                    If outQueries.Count > 1 Then outQueries(outQueries.Count - 1).OperationType = cSplit
                    ' Per-chunk state resets here, but sb2 is reseeded with the accumulated batch
                    ' properties, and queryMode is never reset, so it carries into later chunks.
                    tableName = ""
                    sb.Length = 0
                    sb2.Clear()
                    sb2.Append(defaultProps)
                    cSplit = [Enum].Parse(GetType(QuerySplittersEnum), mcol(0).Groups("splitter").Value?.ToString.ToUpper())
                    Dim restOfLine As String = mcol(0)?.Groups("restofline")?.Value
                    ' A GO line whose trailing comment names another splitter, e.g. "GO -- UNION",
                    ' sets cSplit to UNION; any other trailing comment becomes the first line of
                    ' the next chunk.
                    If Not String.IsNullOrWhiteSpace(restOfLine) AndAlso cSplit = QuerySplittersEnum.GO AndAlso
                        Array.IndexOf(spliters, restOfLine.Substring(CommentString.Length).Trim.ToUpper) >= 0 Then
                        cSplit = [Enum].Parse(GetType(QuerySplittersEnum), restOfLine.Substring(CommentString.Length).Trim.ToUpper)
                    Else
                        If Not String.IsNullOrEmpty(restOfLine) Then sb.AppendLine(restOfLine)
                    End If
                Else
                    Dim tbl = r2.Matches(line)
                    If tbl.Count > 0 Then
                        ' Spaces and underscores are stripped, so "LPL_PROPS", "LPL PROPS" and
                        ' "LPLPROPS" all land on the same case.
                        Dim outputParam = tbl(0).Groups("kwrd").Value.ToString.ToUpper.Replace("_", "").Replace(" ", "")
                        Dim outputParamVal = tbl(0).Groups("val").Value.ToString
                        ' Directive lines stay in the chunk text as comments as well as being
                        ' parsed.
                        sb.AppendLine(line.Trim({ControlChars.Cr, ControlChars.Lf}))

                        Select Case outputParam
                            ' Batch properties accumulate for the rest of the script, whereas LPL
                            ' and query properties apply only to the current chunk.
                            Case "BATCHPROPERTIES"
                                defaultProps.Append(outputParamVal)
                                defaultProps.Append(" ")
                            Case "LPLPROPS"
                                sb2.Append(outputParamVal)
                                sb2.Append(" ")
                            Case "QUERYPROPERTIES"
                                sb2.Append(outputParamVal)
                                sb2.Append(" ")
                            Case "QUERYMODE"
                                queryMode = outputParamVal
                            Case "TABLENAME"
                                tableName = outputParamVal
                        End Select
                    Else
                        sb.AppendLine(line.Trim({ControlChars.Cr, ControlChars.Lf}))
                    End If
                End If
            Next


            ' The final chunk is trimmed, unlike earlier ones, and takes the last splitter seen.
            If sb.Length > 0 And String.IsNullOrWhiteSpace(sb.ToString.Trim) = False Then
                outQueries.Add(New QuerySplits(sb.ToString.Trim, cSplit, sb2.ToString, defaultProps.ToString, tableName, l, queryMode))
                tableName = ""
            End If
            sb.Length = 0
            Return outQueries
        End Function


        ''' <summary>
        ''' Returns the names of t1 columns that also exist in t2, in t1's column order; empty when
        ''' none match.
        ''' </summary>
        Private Shared Function GetSameColumnNames(t1 As DataTable, t2 As DataTable) As String()
            Dim res As New List(Of String)
            For Each dataColumn As DataColumn In t1.Columns
                If t2.Columns.IndexOf(dataColumn.ColumnName) >= 0 Then
                    res.Add(dataColumn.ColumnName)
                End If
            Next
            Return res.ToArray
        End Function

        ''' <summary>
        ''' Depending on the operation, the result is t1 modified in place or a table from
        ''' DataTableOperations; any failure is rethrown with the operation's description prefixed
        ''' and the original as inner exception.
        ''' </summary>
        Public Shared Function ProcessTableOperation(t1 As DataTable, t2 As DataTable, o As QuerySplittersEnum) As DataTable
            Try
                Select Case o
                    Case QuerySplittersEnum.MERGE, QuerySplittersEnum.LPL_UNION, QuerySplittersEnum.UNIONALL, QuerySplittersEnum.UNIONALLSUMMARIZE
                        'just merge -> repeat records
                        t1.Merge(t2, preserveChanges:=False, missingSchemaAction:=MissingSchemaAction.Add)
                        ' MissingSchemaAction.Add gives t1 any columns only t2 has, so rows from
                        ' t2 keep all their values.
                        Return t1
                    Case QuerySplittersEnum.UNION, QuerySplittersEnum.UNIONSUMMARIZE, QuerySplittersEnum.UNIONUNIQUE
                        Return DataTableOperations.Union(t1, t2)
                    Case QuerySplittersEnum.EXCEPT, QuerySplittersEnum.EXCEPTALL, QuerySplittersEnum.MINUS, QuerySplittersEnum.MINUSALL, QuerySplittersEnum.EXCEPTUNIQUE
                        Return DataTableOperations.Difference(t1, t2)
                    Case QuerySplittersEnum.LPL_INTERSECT, QuerySplittersEnum.INTERSECT, QuerySplittersEnum.INTERSECTALL, QuerySplittersEnum.INTERSECTUNIQUE
                        Return DataTableOperations.Intersect(t1, t2)
                    Case QuerySplittersEnum.LPL_PRODUCT
                        Return DataTableOperations.Product(t1, t2)
                    Case QuerySplittersEnum.JOIN_ON_FIRST_COLUMN
                        Return DataTableOperations.Join(t1, t2, t1.Columns(0), t2.Columns(0))
                    Case QuerySplittersEnum.JOIN_ON_SAME_COLUMNS
                        ' Joins on every column name present in both tables; the by-name indexer
                        ' returns Nothing for a missing name, which is how non-shared columns are
                        ' skipped.
                        Dim left As New List(Of DataColumn)
                        Dim right As New List(Of DataColumn)

                        For Each dataColumn As DataColumn In t1.Columns
                            Dim dataColumn2 = t2.Columns(dataColumn.ColumnName)
                            If dataColumn2 IsNot Nothing Then
                                left.Add(dataColumn)
                                right.Add(dataColumn2)
                            End If
                        Next
                        Return DataTableOperations.Join(t1, t2, left.ToArray, right.ToArray)
                    Case QuerySplittersEnum.RELATION_ON_FIRST_COLUMN
                        ' createConstraints is False, so no unique or foreign-key constraint is
                        ' added; t1 must belong to a DataSet that also holds t2, or adding the
                        ' relation fails.
                        Dim r = New DataRelation("", t1.Columns(0), t2.Columns(0), False)
                        t1.DataSet.Relations.Add(r)
                        Return t1 'should return dataset
                    Case QuerySplittersEnum.RELATION_ON_SAME_COLUMNS
                        Dim left As New List(Of DataColumn)
                        Dim right As New List(Of DataColumn)

                        For Each dataColumn As DataColumn In t1.Columns
                            Dim dataColumn2 = t2.Columns(dataColumn.ColumnName)
                            If dataColumn2 IsNot Nothing Then
                                left.Add(dataColumn)
                                right.Add(dataColumn2)
                            End If
                        Next
                        Dim rel = New DataRelation("", left.ToArray, right.ToArray, False)
                        t1.DataSet.Relations.Add(rel)
                        Return t1 'should return dataset
                    ' Only GO reaches here among the enum's values; under a debugger it throws,
                    ' otherwise t1 is returned unchanged.
                    Case Else
                        If System.Diagnostics.Debugger.IsAttached Then
                            Throw New Exception("Unsupported operation " & o.ToString)
                        Else
                            Return t1
                        End If
                End Select
            Catch ex As Exception
                Throw New Exception("ERROR ON " & EnumDescriptionAttribute.GetEnumDescription(o) & ": " & ex.Message, ex)
            End Try
        End Function

        ''' <summary>
        ''' One alternation matches block comments, line comments, single-quoted literals, bracketed
        ''' names and double-quoted names left to right, so a comment marker inside a literal or
        ''' name is consumed with it and never starts a comment.
        ''' </summary>
        Public Shared Function RemoveComments(input As String, Optional preservePositions As Boolean = True, Optional removeMultilineComments As Boolean = True, Optional removeSinglelineComments As Boolean = True, Optional removeLiterals As Boolean = False) As String
            ' Matches any character except CR and LF, so replacing through it keeps line breaks.
            Dim nonWhitespace = New Regex("[^\r\n]")
            Dim replacer As MatchEvaluator =
           Function([me])
               If [me].Value.StartsWith("/*") AndAlso preservePositions Then
                   Return nonWhitespace.Replace([me].Value, " ")
               ElseIf [me].Value.StartsWith("/*") AndAlso Not preservePositions Then
                   Return ""
               ElseIf [me].Value.StartsWith(CommentString) AndAlso preservePositions Then
                   Return nonWhitespace.Replace([me].Value, " ")
               ElseIf [me].Value.StartsWith(CommentString) AndAlso Not preservePositions Then
                   ' Leaves only the line break the line-comment pattern consumed, so the line
                   ' count is unchanged.
                   Return nonWhitespace.Replace([me].Value, "")
               ElseIf [me].Value.StartsWith("[") OrElse [me].Value.StartsWith("""") Then
                   Return [me].Value
               ElseIf Not removeLiterals Then
                   Return [me].Value
               ElseIf removeLiterals AndAlso preservePositions Then
                   ' Literal contents become spaces between kept quotes, e.g. 'abc' becomes a
                   ' quote, three spaces and a quote.
                   Dim a = nonWhitespace.Replace([me].Value, " ")
                   Return "'" & a.Substring(1, a.Length - 2) & "'"
               ElseIf removeLiterals AndAlso Not preservePositions Then
                   Return "''"
               Else
                   Throw New NotImplementedException
               End If
           End Function
            Dim blockComments = "/\*" & vbCrLf _
                & "                                 (?>" & vbCrLf _
                & "                                 /\*  (?<LEVEL>)      # On opening push level" & vbCrLf _
                & "                                 | " & vbCrLf _
                & "                                 \*/ (?<-LEVEL>)     # On closing pop level" & vbCrLf _
                & "                                 |" & vbCrLf _
                & "                                 (?! /\* | \*/ ) . # Match any char unless the opening and closing strings   " & vbCrLf _
                & "                                 )+                         # /* or */ in the lookahead string" & vbCrLf _
                & "                                 (?(LEVEL)(?!))             # If level exists then fail" & vbCrLf _
                & "                                 \*/"
            ' The lazy match ends at the first line break; the end-of-input variant catches a
            ' comment on the last line that has none.
            Dim nonBlockComments = Regex.Escape(CommentString) & "(.*?)\r?\n"
            Dim nonBlockCommentsEof = Regex.Escape(CommentString) & "(.*?)$"
            ' Doubled quotes, and doubled closing brackets in names, are escapes that stay inside
            ' the match.
            Dim stringLiterals = "('(('')|[^'])*')"
            Dim tableNameLiterals = "\[((\]\])|[^\]])* \]"
            Dim commentString2 = "(\""((\""\"")|[^""])*\"")"
            Dim blocks As String = If(removeMultilineComments, blockComments & "|", "")
            Dim nonBlocks As String = If(removeSinglelineComments, nonBlockComments & "|" & nonBlockCommentsEof & "|", "")
            Dim pattern As String = blocks & nonBlocks & stringLiterals & "|" & tableNameLiterals & "|" & commentString2
            ' IgnorePatternWhitespace lets the embedded # notes and spaces in the block pattern be
            ' ignored.
            Return Regex.Replace(input, pattern, replacer, RegexOptions.Singleline Or RegexOptions.IgnorePatternWhitespace)
        End Function
    End Class

End Namespace
