''' <summary>
''' Runs a SQL query against Google BigQuery for the configured project and turns the response into
''' a DataTable. GetData first gets OAuth user credentials from the client id and secret, builds a
''' BigQuery service with them and runs the query synchronously. It then creates one typed column
''' per schema field, renaming duplicates, and fills one row per result row, converting each cell's
''' text by its column type.
''' </summary>
Public Class BigQueryDataSource
    Inherits OtherDataSourceBase

    ''' <summary>
    ''' Stored encrypted by the custom serializer, like ClientSecret and ProjectId.
    ''' </summary>
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property ClientId As String = ""
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property ClientSecret As String = ""
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property ProjectId As String = ""

    Public Sub New()
        MyBase.New()
        ' The three settings are preset only when a debugger is attached; otherwise they start
        ' empty.
        If Debugger.IsAttached Then
            ClientId = "<client-id>.apps.googleusercontent.com"
            ClientSecret = "<client-secret>"
            ProjectId = "<project-id>"
        End If
    End Sub

    Public Overrides Function GetData(query As String) As Object

        Dim ClientSecrets = New Google.Apis.Auth.OAuth2.ClientSecrets With {
             .ClientId = ClientId,
            .ClientSecret = ClientSecret
        }
        ' Blocks on the asynchronous authorization; the "user" key selects which stored token the
        ' broker reuses.
        Dim Creds As Google.Apis.Auth.OAuth2.UserCredential = Google.Apis.Auth.OAuth2.GoogleWebAuthorizationBroker.AuthorizeAsync(ClientSecrets, {Google.Apis.Bigquery.v2.BigqueryService.Scope.Bigquery}, "user", System.Threading.CancellationToken.None).Result
        Dim bqsvc = New Google.Apis.Bigquery.v2.BigqueryService(New Google.Apis.Services.BaseClientService.Initializer() With {.ApplicationName = "Log Parser Lizard", .HttpClientInitializer = Creds})

        Dim runQuery = New Google.Apis.Bigquery.v2.Data.QueryRequest With {.Query = query}
        ' Runs the query as a job in ProjectId and waits for the response, which carries both
        ' schema and rows.
        Dim bigQuery As Google.Apis.Bigquery.v2.Data.QueryResponse = bqsvc.Jobs.Query(runQuery, ProjectId).Execute()

        Dim Data As New Data.DataTable()

        ' The suffix counter is shared by all fields, not reset per name: fields a, a, a, b, b
        ' give columns a, a 1, a 2, b, b 3.
        Dim k As Integer = 1
        For Each Field As Google.Apis.Bigquery.v2.Data.TableFieldSchema In bigQuery.Schema.Fields
            Dim fName As String = Field.Name
            Do While Data.Columns.IndexOf(fName) >= 0
                fName = Field.Name & " " & k
                k += 1
            Loop
            ' Only these four type names get typed columns; any other field type is kept as text.
            Select Case Field.Type.ToUpper.Trim
                Case "INTEGER"
                    Data.Columns.Add(fName, GetType(Integer))
                Case "BOOLEAN"
                    Data.Columns.Add(fName, GetType(Boolean))
                Case "FLOAT"
                    Data.Columns.Add(fName, GetType(Double))
                Case "TIMESTAMP"
                    Data.Columns.Add(fName, GetType(DateTime))
                Case Else
                    Data.Columns.Add(fName, GetType(String))
            End Select

        Next

        ' Fixes the decimal separator to a dot so numeric text parses the same under any current
        ' culture.
        Dim NumberFormatInfo As New Globalization.NumberFormatInfo
        NumberFormatInfo.NumberDecimalSeparator = "."

        For Each Result As Google.Apis.Bigquery.v2.Data.TableRow In bigQuery.Rows
            Dim nrow As Data.DataRow = Data.NewRow
            For k = 0 To Data.Columns.Count - 1
                If Result.F.Count < k Then Continue For
                If Result.F(k).V Is Nothing Then
                    nrow(k) = DBNull.Value
                ElseIf Data.Columns(k).DataType Is GetType(Double) Then
                    nrow(k) = Double.Parse(Result.F(k).V.ToString, NumberFormatInfo)
                ElseIf Data.Columns(k).DataType Is GetType(Integer) Then
                    nrow(k) = Integer.Parse(Result.F(k).V.ToString, NumberFormatInfo)
                ElseIf Data.Columns(k).DataType Is GetType(Boolean) Then
                    nrow(k) = Boolean.Parse(Result.F(k).V.ToString)
                ElseIf Data.Columns(k).DataType Is GetType(DateTime) Then
                    ' TIMESTAMP cells are read as seconds since the Unix epoch, possibly
                    ' fractional: 86400.5 becomes 2 January 1970 00:00:00.5 UTC.
                    nrow(k) = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(Double.Parse(Result.F(k).V.ToString, NumberFormatInfo))
                Else
                    nrow(k) = Result.F(k).V.ToString
                End If
            Next
            Data.Rows.Add(nrow)
        Next

        Return Data

    End Function

End Class
