using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace AlreLor.UniversalLogParser.Common
{
    /// <summary>
    /// Generates a query as a string that can be used for virtual table queries.
    /// </summary>
    public class QueryBuilder
    {
        /// <summary>
        /// Name of the table to be declared in the query.
        /// </summary>
        public string TableName { get; set; } = "datasource";

        /// <summary>
        /// Retrieves query with the given parameters.
        /// </summary>
        /// <param name="dataSourcePath"></param>
        /// <param name="inputType"></param>
        /// <param name="dataSourceOptions"></param>
        /// <param name="options"></param>
        /// <returns></returns>
        public string GetQuery(string dataSourcePath, string inputType, string dataSourceOptions, QueryBuilderOptions options)
        {
            var sb = new System.Text.StringBuilder();

            // Initialize
            sb.AppendLine("-- Initialize");
            sb.AppendLine(GetCreateVirtualTableStatement(dataSourcePath, inputType, dataSourceOptions));
            sb.AppendLine();

            // Select data
            sb.AppendLine("-- Select data");
            sb.AppendLine(GetSelectStatement(options));

            return sb.ToString();
        }

        /// <summary>
        /// Creates the virtual table definition using the ParsingModule.
        /// </summary>
        /// <param name="dataSourcePath"></param>
        /// <param name="inputType"></param>
        /// <param name="dataSourceOptions"></param>
        /// <returns></returns>
        public string GetCreateVirtualTableStatement(string dataSourcePath, string inputType, string dataSourceOptions)
        {
            // Single quotes are doubled so the path and options stay inside their SQL string
            // literals; the table name sits inside brackets without any escaping. dataSourcePath
            // and dataSourceOptions must not be null, but inputType may be, giving "-i: " followed
            // by the options.
            return $"DROP TABLE IF EXISTS [{this.TableName}];{Environment.NewLine}CREATE VIRTUAL TABLE [{this.TableName}] USING ParsingModule('{dataSourcePath.Replace("'", "''")}', '-i:{inputType?.Replace("'", "''")} {dataSourceOptions.Replace("'", "''").TrimStart()}');";
        }

        /// <summary>
        /// Creates the SELECT statement based on the configured options.
        /// </summary>
        public string GetSelectStatement(QueryBuilderOptions options)
        {
            // Select, From, Where, GroupBy, Having and OrderBy are pasted into the SQL as they
            // are, so they must already be valid SQL fragments.
            StringBuilder queryBuilder = new StringBuilder();

            // Start with the SELECT clause
            queryBuilder.AppendLine("SELECT " + (options.Distinct ? "DISTINCT " : "") + options.Select + " FROM " + options.From);

            // Prepare the WHERE clause by combining conditions
            StringBuilder whereClauseBuilder = new StringBuilder();

            // Add filter for levels (Information, Warning, Error, etc.)
            if (options.FilterLevel != QueryBuilder.FilterLevelEnum.NoFilter)
            {
                // The flag check above compares against NoFilter only, so a value with no known
                // bits set would leave "IN" with nothing to trim but the opening parenthesis.
                whereClauseBuilder.Append("EventTypeName IN (");
                if ((options.FilterLevel & QueryBuilder.FilterLevelEnum.Information) != 0)
                    whereClauseBuilder.Append("'Information',");
                if ((options.FilterLevel & QueryBuilder.FilterLevelEnum.Warning) != 0)
                    whereClauseBuilder.Append("'Warning',");
                if ((options.FilterLevel & QueryBuilder.FilterLevelEnum.Error) != 0)
                    whereClauseBuilder.Append("'Error',");
                if ((options.FilterLevel & QueryBuilder.FilterLevelEnum.Critical) != 0)
                    whereClauseBuilder.Append("'Critical',");
                if ((options.FilterLevel & QueryBuilder.FilterLevelEnum.Verbose) != 0)
                    whereClauseBuilder.Append("'Verbose',");
                if ((options.FilterLevel & QueryBuilder.FilterLevelEnum.LogAlways) != 0)
                    whereClauseBuilder.Append("'LogAlways',");
                // Every branch adds a trailing comma, so one character is removed; for
                // Warning|Error this gives EventTypeName IN ('Warning','Error').
                whereClauseBuilder.Remove(whereClauseBuilder.Length - 1, 1); // Remove last comma
                whereClauseBuilder.Append(")");
            }

            // Add filter for date range
            if (options.FilterDate != QueryBuilder.FilterByDateEnum.NoFilter)
            {
                if (whereClauseBuilder.Length > 0) whereClauseBuilder.Append(" AND ");
                // Only a lower bound is applied, so LastWeek, LastMonth and PreviousQuarter also
                // match everything up to now. The date is written as text in the ISO form the
                // ParsingModule gives DateTime columns (2024-01-02T03:04:05...), so it sorts with them.
                whereClauseBuilder.Append($"TimeCreated >= '{GetFilterDate(options.FilterDate):yyyy-MM-ddTHH:mm:ss}'");
            }

            // Add HTTP Status Code filter
            if (options.HttpStatusCodeFilter != QueryBuilder.HttpStatusCodeFilterEnum.NoFilter)
            {
                if (whereClauseBuilder.Length > 0) whereClauseBuilder.Append(" AND ");
                // The OR terms are wrapped in parentheses so they do not bind looser than the AND
                // joining them to the other filters.
                whereClauseBuilder.Append("(");
                if ((options.HttpStatusCodeFilter & QueryBuilder.HttpStatusCodeFilterEnum.Informational) != 0)
                    whereClauseBuilder.Append("[HTTPStatus] BETWEEN 100 AND 199 OR ");
                if ((options.HttpStatusCodeFilter & QueryBuilder.HttpStatusCodeFilterEnum.Success) != 0)
                    whereClauseBuilder.Append("[HTTPStatus] BETWEEN 200 AND 299 OR ");
                if ((options.HttpStatusCodeFilter & QueryBuilder.HttpStatusCodeFilterEnum.Redirection) != 0)
                    whereClauseBuilder.Append("[HTTPStatus] BETWEEN 300 AND 399 OR ");
                if ((options.HttpStatusCodeFilter & QueryBuilder.HttpStatusCodeFilterEnum.ClientError) != 0)
                    whereClauseBuilder.Append("[HTTPStatus] BETWEEN 400 AND 499 OR ");
                if ((options.HttpStatusCodeFilter & QueryBuilder.HttpStatusCodeFilterEnum.ServerError) != 0)
                    whereClauseBuilder.Append("[HTTPStatus] BETWEEN 500 AND 599 OR ");
                // Each term ends in " OR ", four characters, and that is what is cut; for
                // Success|ClientError this gives ([HTTPStatus] BETWEEN 200 AND 299 OR [HTTPStatus]
                // BETWEEN 400 AND 499).
                whereClauseBuilder.Remove(whereClauseBuilder.Length - 4, 4); // Remove last "OR"
                whereClauseBuilder.Append(")");
            }

            // Add custom "WHERE" clause
            if (!string.IsNullOrEmpty(options.Where))
            {
                if (whereClauseBuilder.Length > 0) whereClauseBuilder.Append(" AND ");
                // The custom condition is wrapped in parentheses, so an OR inside it does not
                // bind looser than the AND before it and widen the generated filters.
                whereClauseBuilder.Append("(" + options.Where + ")");
            }

            // If any filters were added, append the WHERE clause
            if (whereClauseBuilder.Length > 0)
            {
                queryBuilder.AppendLine("WHERE");
                queryBuilder.AppendLine(whereClauseBuilder.ToString());
            }

            // Add GROUP BY, HAVING, ORDER BY, LIMIT, OFFSET clauses
            if (!string.IsNullOrEmpty(options.GroupBy)) queryBuilder.AppendLine("GROUP BY " + options.GroupBy);
            if (!string.IsNullOrEmpty(options.Having)) queryBuilder.AppendLine("HAVING " + options.Having);
            if (!string.IsNullOrEmpty(options.OrderBy)) queryBuilder.AppendLine("ORDER BY " + options.OrderBy);
            // Limit defaults to 100 in QueryBuilderOptions, so a query returns at most 100 rows
            // unless Limit is set to null.
            if (options.Limit != null) queryBuilder.AppendLine($"LIMIT {options.Limit.Value}");
            // SQLite only accepts OFFSET after a LIMIT, so setting Offset while Limit is null
            // gives invalid SQL.
            if (options.Offset != null) queryBuilder.AppendLine($"OFFSET {options.Offset.Value}");

            return queryBuilder.ToString();
        }

        /// <summary>
        /// Gets the date to filter logs with.
        /// </summary>
        /// <param name="filterDate"></param>
        /// <returns></returns>
        private DateTime GetFilterDate(QueryBuilder.FilterByDateEnum filterDate)
        {
            // Day-based cases use DateTime.Today (local midnight); hour- and day-count cases use
            // DateTime.Now, so they move with the current time.
            switch (filterDate)
            {
                case QueryBuilder.FilterByDateEnum.Today:
                    return DateTime.Today;
                case QueryBuilder.FilterByDateEnum.ThisWeek:
                    // DayOfWeek counts from Sunday as 0, so weeks begin on Sunday: on a Wednesday
                    // this goes back 3 days.
                    return DateTime.Today.AddDays(-(int)DateTime.Today.DayOfWeek);
                case QueryBuilder.FilterByDateEnum.LastWeek:
                    // One more week back from the start of this week; on a Wednesday it goes back
                    // 3 + 7 = 10 days.
                    return DateTime.Today.AddDays(-(int)DateTime.Today.DayOfWeek - 7);
                case QueryBuilder.FilterByDateEnum.ThisMonth:
                    return new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1);
                case QueryBuilder.FilterByDateEnum.LastMonth:
                    // Starts from the first of this month before subtracting, so the day is always
                    // valid; in January it gives December 1 of the previous year.
                    return new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1).AddMonths(-1);
                case QueryBuilder.FilterByDateEnum.ThisYear:
                    return new DateTime(DateTime.Today.Year, 1, 1);
                case QueryBuilder.FilterByDateEnum.Last30Minutes:
                    return DateTime.Now.AddMinutes(-30);
                case QueryBuilder.FilterByDateEnum.LastHour:
                    return DateTime.Now.AddHours(-1);
                case QueryBuilder.FilterByDateEnum.Last6Hours:
                    return DateTime.Now.AddHours(-6);
                case QueryBuilder.FilterByDateEnum.Last24Hours:
                    return DateTime.Now.AddHours(-24);
                case QueryBuilder.FilterByDateEnum.Last7Days:
                    return DateTime.Now.AddDays(-7);
                case QueryBuilder.FilterByDateEnum.Last30Days:
                    return DateTime.Now.AddDays(-30);
                case QueryBuilder.FilterByDateEnum.Last365Days:
                    return DateTime.Now.AddDays(-365);
                case QueryBuilder.FilterByDateEnum.ThisQuarter:
                    // Rounds the month down to the first of its quarter: month 8 gives (7 / 3) * 3
                    // + 1 = 7, that is July 1.
                    return new DateTime(DateTime.Today.Year, ((DateTime.Today.Month - 1) / 3) * 3 + 1, 1);
                case QueryBuilder.FilterByDateEnum.PreviousQuarter:
                    // Three months before this quarter's start, so in Q1 this is October 1 of the
                    // previous year.
                    return new DateTime(DateTime.Today.Year, ((DateTime.Today.Month - 1) / 3) * 3 + 1, 1).AddMonths(-3);
                default:
                    // NoFilter never reaches this switch because GetSelectStatement checks for it
                    // first; other unknown values filter from DateTime.MinValue.
                    return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Filter log entries by HTTP status codes.
        /// </summary>
        [Flags]
        public enum HttpStatusCodeFilterEnum
        {
            /// <summary>
            /// No filter applied.
            /// </summary>
            [Description("No filter applied.")]
            NoFilter = 0,

            /// <summary>
            /// 1xx informational responses.
            /// </summary>
            [Description("1xx informational responses.")]
            Informational = 1 << 0,

            /// <summary>
            /// 2xx successful responses.
            /// </summary>
            [Description("2xx successful responses.")]
            Success = 1 << 1,

            /// <summary>
            /// 3xx redirection responses.
            /// </summary>
            [Description("3xx redirection responses.")]
            Redirection = 1 << 2,

            /// <summary>
            /// 4xx client errors.
            /// </summary>
            [Description("4xx client errors.")]
            ClientError = 1 << 3,

            /// <summary>
            /// 5xx server errors.
            /// </summary>
            [Description("5xx server errors.")]
            ServerError = 1 << 4
        }

        /// <summary>
        /// Filter log entries by date range.
        /// </summary>
        public enum FilterByDateEnum
        {
            /// <summary>
            /// No date filter applied.
            /// </summary>
            [Description("No date filter applied.")]
            NoFilter = 0,

            /// <summary>
            /// Logs from the last 30 minutes.
            /// </summary>
            [Description("Logs from the last 30 minutes.")]
            Last30Minutes = 1,

            /// <summary>
            /// Logs from the last hour.
            /// </summary>
            [Description("Logs from the last hour.")]
            LastHour = 2,

            /// <summary>
            /// Logs from the last 6 hours.
            /// </summary>
            [Description("Logs from the last 6 hours.")]
            Last6Hours = 3,

            /// <summary>
            /// Logs from the last 24 hours.
            /// </summary>
            [Description("Logs from the last 24 hours.")]
            Last24Hours = 4,

            /// <summary>
            /// Logs from the last 7 days.
            /// </summary>
            [Description("Logs from the last 7 days.")]
            Last7Days = 5,

            /// <summary>
            /// Logs from the last 30 days.
            /// </summary>
            [Description("Logs from the last 30 days.")]
            Last30Days = 6,

            /// <summary>
            /// Logs from the last 365 days.
            /// </summary>
            [Description("Logs from the last 365 days.")]
            Last365Days = 7,

            /// <summary>
            /// Logs from today.
            /// </summary>
            [Description("Logs from today.")]
            Today = 8,

            /// <summary>
            /// Logs from this week.
            /// </summary>
            [Description("Logs from this week.")]
            ThisWeek = 9,

            /// <summary>
            /// Logs from last week.
            /// </summary>
            [Description("Logs from last week.")]
            LastWeek = 10,

            /// <summary>
            /// Logs from this month.
            /// </summary>
            [Description("Logs from this month.")]
            ThisMonth = 11,

            /// <summary>
            /// Logs from last month.
            /// </summary>
            [Description("Logs from last month.")]
            LastMonth = 12,

            /// <summary>
            /// Logs from this quarter.
            /// </summary>
            [Description("Logs from this quarter.")]
            ThisQuarter = 13,

            /// <summary>
            /// Logs from the previous quarter.
            /// </summary>
            [Description("Logs from the previous quarter.")]
            PreviousQuarter = 14,

            /// <summary>
            /// Logs from this year.
            /// </summary>
            [Description("Logs from this year.")]
            ThisYear = 15
        }

        /// <summary>
        /// Flags let several levels be combined; each bit set adds one name to the IN list built in
        /// GetSelectStatement.
        /// </summary>
        [Flags]
        public enum FilterLevelEnum
        {
            /// <summary>
            /// No filter applied.
            /// </summary>
            [Description("No filter applied.")]
            NoFilter = 0,

            /// <summary>
            /// Information-level logs.
            /// </summary>
            [Description("Information-level logs.")]
            Information = 1 << 0,

            /// <summary>
            /// Warning-level logs.
            /// </summary>
            [Description("Warning-level logs.")]
            Warning = 1 << 1,

            /// <summary>
            /// Error-level logs.
            /// </summary>
            [Description("Error-level logs.")]
            Error = 1 << 2,

            /// <summary>
            /// Critical-level logs.
            /// </summary>
            [Description("Critical-level logs.")]
            Critical = 1 << 3,

            /// <summary>
            /// Verbose-level logs.
            /// </summary>
            [Description("Verbose-level logs.")]
            Verbose = 1 << 4,

            /// <summary>
            /// Always log.
            /// </summary>
            [Description("Always log.")]
            LogAlways = 1 << 5
        }
    }
}
