// Stand-in for Crystal Reports for .NET (CrystalDecisions.CrystalReports.Engine, .Shared, .ReportSource, .Web):
// the report is not rendered; an export writes a small PDF-like text naming the report file and the data it was given.
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Text;
using System.Web.UI.WebControls;

namespace CrystalDecisions.Shared
{
    public enum ExportFormatType { NoFormat, CrystalReport, RichText, WordForWindows, Excel, PortableDocFormat }

    public class ExportOptions { }

    public class RequestContext { }
}

namespace CrystalDecisions.CrystalReports.Engine
{
    using CrystalDecisions.Shared;

    public class ReportDocument : Component
    {
        public string FileName { get; private set; }
        public object DataSource { get; private set; }

        public void Load(string filename) { FileName = filename; }

        public void SetDataSource(object dataSource) { DataSource = dataSource; }

        /// <summary>A PDF-like text: the report file, then each table of the data source with its row count.</summary>
        public Stream ExportToStream(ExportFormatType formatType)
        {
            var text = new StringBuilder("%PDF-1.4\n% report stand-in (" + formatType + ")\nReport: " + Path.GetFileName(FileName) + "\n");
            var ds = DataSource as DataSet;
            if (ds != null)
                foreach (DataTable t in ds.Tables) text.Append("Table " + t.TableName + ": " + t.Rows.Count + " rows\n");
            else if (DataSource != null) text.Append("Data: " + DataSource + "\n");
            text.Append("%%EOF\n");
            return new MemoryStream(Encoding.UTF8.GetBytes(text.ToString()));
        }

        public void Close() { }
    }
}

namespace CrystalDecisions.ReportSource
{
    using CrystalDecisions.CrystalReports.Engine;
    using CrystalDecisions.Shared;

    public interface ICachedReport
    {
        bool IsCacheable { get; set; }
        bool ShareDBLogonInfo { get; set; }
        TimeSpan CacheTimeOut { get; set; }
        ReportDocument CreateReport();
        string GetCustomizedCacheKey(RequestContext request);
    }

    public static class CachedReportConstants
    {
        public static readonly TimeSpan DEFAULT_TIMEOUT = TimeSpan.FromHours(6);
    }
}

namespace CrystalDecisions.Web
{
    public class CrystalReportViewer : WebControl { }
}
