// Stand-in for the ASP.NET Chart control (System.Web.UI.DataVisualization.Charting in System.Web.DataVisualization):
// no drawing; the bound points of each series are shown as a plain list.
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace System.Web.UI.DataVisualization.Charting
{
    public class Series
    {
        public string Name { get; set; }
        public string XValueMember { get; set; }
        public string YValueMembers { get; set; }
    }

    public class SeriesCollection : List<Series> { }

    [ParseChildren(true), PersistChildren(false)]
    public class Chart : WebControl
    {
        readonly SeriesCollection series = new SeriesCollection();
        readonly List<string> points = new List<string>();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public SeriesCollection Series { get { return series; } }

        public object DataSource { get; set; }

        public override void DataBind()
        {
            base.DataBind();
            points.Clear();
            var rows = DataSource as IEnumerable ?? (DataSource as IListSource)?.GetList();
            if (rows == null) return;
            // YValueMembers is passed to DataBinder.Eval as one member name here, while the real
            // Series accepts a comma-separated list of several Y value members.
            foreach (Series s in series)
                foreach (object row in rows)
                    points.Add(s.Name + ": " + DataBinder.Eval(row, s.XValueMember) + " = " + DataBinder.Eval(row, s.YValueMembers));
        }

        protected override HtmlTextWriterTag TagKey { get { return HtmlTextWriterTag.Ul; } }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            foreach (string p in points) { writer.RenderBeginTag(HtmlTextWriterTag.Li); writer.WriteEncodedText(p); writer.RenderEndTag(); }
        }
    }
}
