using System.ComponentModel;

namespace AlreLor.UniversalLogParser.Common
{
    /// <summary>
    /// Options for building a query, including filters, groupings, and sorting.
    /// </summary>
    public class QueryBuilderOptions
    {
        /// <summary>
        /// Filter condition for the query.
        /// </summary>
        [Category("Query Options"), Description("Filter condition for the query.")]
        public string Where { get; set; }

        /// <summary>
        /// Group by clause for the query.
        /// </summary>
        [Category("Query Options"), Description("Group by clause for the query.")]
        public string GroupBy { get; set; }

        /// <summary>
        /// Having clause for the query.
        /// </summary>
        [Category("Query Options"), Description("Having clause for the query.")]
        public string Having { get; set; }

        /// <summary>
        /// Order by clause for the query.
        /// </summary>
        [Category("Query Options"), Description("Order by clause for the query.")]
        public string OrderBy { get; set; }

        /// <summary>
        /// Offset for the query results.
        /// </summary>
        [Category("Query Options"), Description("Offset for the query results.")]
        public int? Offset { get; set; }

        /// <summary>
        /// Columns to select in the query. Default is '*'.
        /// </summary>
        [Category("Query Options"), Description("Columns to select in the query. Default is '*'.")]
        public string Select { get; set; } = "*";

        /// <summary>
        /// Table or source to query from. Default is 'default_table'.
        /// </summary>
        [Category("Query Options"), Description("Table or source to query from. Default is 'default_table'.")]
        public string From { get; set; } = "default_table";

        /// <summary>
        /// Limit the number of rows returned. Default is 100.
        /// </summary>
        [Category("Query Options"), Description("Limit the number of rows returned. Default is 100.")]
        public int? Limit { get; set; } = 100;

        /// <summary>
        /// Indicates whether to select distinct rows. Default is false.
        /// </summary>
        [Category("Query Options"), Description("Indicates whether to select distinct rows. Default is false.")]
        public bool Distinct { get; set; } = false;

        /// <summary>
        /// Filter level for the query (e.g., Information, Warning, Error). Default is NoFilter.
        /// </summary>
        [Category("Filter Options"), Description("Filter level for the query (e.g., Information, Warning, Error). Default is NoFilter.")]
        public QueryBuilder.FilterLevelEnum FilterLevel { get; set; } = QueryBuilder.FilterLevelEnum.NoFilter;

        /// <summary>
        /// Filter by date range for the query. Default is NoFilter.
        /// </summary>
        [Category("Filter Options"), Description("Filter by date range for the query. Default is NoFilter.")]
        public QueryBuilder.FilterByDateEnum FilterDate { get; set; } = QueryBuilder.FilterByDateEnum.NoFilter;

        /// <summary>
        /// Filter logs by HTTP status codes (e.g., Success, UserErrors, ServerError). Default is NoFilter.
        /// </summary>
        [Category("Filter Options"), Description("Filter logs by HTTP status codes (e.g., Success, UserErrors, ServerError). Default is NoFilter.")]
        public QueryBuilder.HttpStatusCodeFilterEnum HttpStatusCodeFilter { get; set; } = QueryBuilder.HttpStatusCodeFilterEnum.NoFilter;
    }
}
