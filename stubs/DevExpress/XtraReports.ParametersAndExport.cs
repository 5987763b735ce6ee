// Stand-in for DevExpress.XtraReports (report layouts and export): only the members MeldeVo uses. No
// renderer: a layout (.repx XML) gives only its parameters, and every export writes its format's name
// and then the parameters as "Name=Value" lines to the output file.
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DevExpress.XtraReports.Parameters;

namespace DevExpress.XtraReports.UI
{
    public partial class XtraReport : Component
    {
        public ParameterCollection Parameters { get; } = new ParameterCollection();
        public bool RequestParameters { get; set; } = true;

        public static XtraReport FromFile(string path, bool loadState)
        {
            var report = new XtraReport();
            foreach (XElement item in XDocument.Load(path).Root.Elements("Parameters").Elements())
            {
                // Only each parameter's Name is read, so every Value starts null; the real
                // FromFile loads the whole layout.
                report.Parameters.Add(new Parameter { Name = (string)item.Attribute("Name") });
            }
            return report;
        }

        /// <summary>
        /// Empty in this stub; in the real library this builds the report's pages.
        /// </summary>
        public void CreateDocument() { }
        public void ExportToCsv(string path) { Export(path, "csv"); }
        public void ExportToDocx(string path) { Export(path, "docx"); }
        public void ExportToHtml(string path) { Export(path, "html"); }
        public void ExportToImage(string path) { Export(path, "image"); }
        public void ExportToPdf(string path) { Export(path, "pdf"); }
        public void ExportToRtf(string path) { Export(path, "rtf"); }
        public void ExportToText(string path) { Export(path, "text"); }
        public void ExportToXls(string path) { Export(path, "xls"); }
        public void ExportToXlsx(string path) { Export(path, "xlsx"); }

        private void Export(string path, string format)
        {
            File.WriteAllLines(path, new[] { format }.Concat(Parameters.Select(p => p.Name + "=" + p.Value)));
        }
    }
}

namespace DevExpress.XtraReports.Parameters
{
    public partial class Parameter
    {
        public string Name { get; set; }
        public object Value { get; set; }
        public bool Visible { get; set; } = true;
    }

    public partial class ParameterCollection : List<Parameter> { }
}
