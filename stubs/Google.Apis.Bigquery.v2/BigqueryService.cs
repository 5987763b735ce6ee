// Stands in for Google.Apis.Bigquery.v2 (the BigQuery REST client): the service, its Jobs.Query
// request and the data classes the callers read. No remote service is called here: Execute refuses.
using System;
using System.Collections.Generic;

namespace Google.Apis.Bigquery.v2
{
    public class BigqueryService
    {
        /// <summary>
        /// The initializer is ignored, so no credentials or application name are used. Query below
        /// also ignores its body and project id.
        /// </summary>
        public BigqueryService(Google.Apis.Services.BaseClientService.Initializer initializer) { Jobs = new JobsResource(); }
        public JobsResource Jobs { get; }

        public static class Scope
        {
            public const string Bigquery = "https://www.googleapis.com/auth/bigquery";
        }

        public class JobsResource
        {
            public QueryRequest Query(Data.QueryRequest body, string projectId) => new QueryRequest();

            public class QueryRequest
            {
                public Data.QueryResponse Execute()
                {
                    throw new NotSupportedException("The BigQuery service is not reachable from this build.");
                }
            }
        }
    }
}

namespace Google.Apis.Bigquery.v2.Data
{
    public class QueryRequest { public string Query { get; set; } }
    public class TableFieldSchema { public string Name { get; set; } public string Type { get; set; } }
    public class TableSchema { public IList<TableFieldSchema> Fields { get; set; } = new List<TableFieldSchema>(); }
    public class TableCell { public object V { get; set; } }
    public class TableRow { public IList<TableCell> F { get; set; } = new List<TableCell>(); }
    public class QueryResponse
    {
        public TableSchema Schema { get; set; }
        public IList<TableRow> Rows { get; set; } = new List<TableRow>();
    }
}
