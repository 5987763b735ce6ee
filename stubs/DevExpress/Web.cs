// Stand-in for DevExpress.Web (ASP.NET WebForms controls): each control derives from the nearest
// System.Web WebControl; the grid shows its rows with a selection check box per row.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace DevExpress.Web
{
    public partial class ASPxButton : Button { }

    public partial class ASPxRoundPanel : Panel
    {
        public string HeaderText { get; set; }
        public bool ShowHeader { get; set; } = true;
        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (ShowHeader && !string.IsNullOrEmpty(HeaderText)) { writer.RenderBeginTag(HtmlTextWriterTag.Div); writer.WriteEncodedText(HeaderText); writer.RenderEndTag(); }
            base.RenderContents(writer);
        }
    }

    public partial class ASPxComboBox : DropDownList
    {
        public string ValueField { get { return DataValueField; } set { DataValueField = value; } }
        public string TextField { get { return DataTextField; } set { DataTextField = value; } }
        /// <summary>
        /// Reading gives the selected item's value as a string, and setting converts the value to a
        /// string, whereas DevExpress keeps an item's value as an object of its own type.
        /// </summary>
        public object Value { get { return SelectedItem?.Value; } set { SelectedValue = Convert.ToString(value); } }
        /// <summary>
        /// Text is read-only here, while DevExpress also lets it be set.
        /// </summary>
        public string Text { get { return SelectedItem?.Text; } }
    }

    public partial class ASPxGridViewEditorEventArgs : EventArgs
    {
        public object Column { get; set; }
        public object Editor { get; set; }
        public object Value { get; set; }
    }

    public partial class ASPxGridViewBeforeHeaderFilterFillItemsEventArgs : EventArgs
    {
        public object Column { get; set; }
        public bool Handled { get; set; }
    }

    /// <summary>GridView with a selection check box in front of each data row; keeps each row's field values.</summary>
    public partial class ASPxGridView : GridView
    {
        const string SelectId = "dxSelect";
        List<Dictionary<string, object>> rowValues = new List<Dictionary<string, object>>();
        public event EventHandler SelectionChanged;

        /// <summary>The named fields of every checked row: one value per row for one field, else an object[] per row.</summary>
        public List<object> GetSelectedFieldValues(params string[] fieldNames)
        {
            var result = new List<object>();
            // Only the rows rendered on the current page are checked here, whereas DevExpress
            // returns the values of every selected row on all pages.
            foreach (GridViewRow row in Rows)
            {
                var box = row.FindControl(SelectId) as CheckBox;
                if (box == null || !box.Checked || row.RowIndex >= rowValues.Count) continue;
                var values = rowValues[row.RowIndex];
                var picked = Array.ConvertAll(fieldNames, f => values.TryGetValue(f, out var v) ? v : null);
                result.Add(fieldNames.Length == 1 ? picked[0] : picked);
            }
            return result;
        }

        protected override void OnRowCreated(GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow && e.Row.Cells.Count > 0)
            {
                var box = new CheckBox { ID = SelectId, AutoPostBack = true };
                box.CheckedChanged += (s, a) => SelectionChanged?.Invoke(this, EventArgs.Empty);
                e.Row.Cells[0].Controls.AddAt(0, box);
            }
            base.OnRowCreated(e);
        }

        protected override void OnRowDataBound(GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                var values = new Dictionary<string, object>();
                foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(e.Row.DataItem)) values[p.Name] = p.GetValue(e.Row.DataItem);
                while (rowValues.Count <= e.Row.RowIndex) rowValues.Add(null);
                rowValues[e.Row.RowIndex] = values;
            }
            base.OnRowDataBound(e);
        }

        protected override void OnDataBinding(EventArgs e) { rowValues = new List<Dictionary<string, object>>(); base.OnDataBinding(e); }

        protected override object SaveViewState()
        {
            var saved = new System.Collections.ArrayList();
            foreach (var d in rowValues) { var h = new System.Collections.Hashtable(); if (d != null) foreach (var kv in d) h[kv.Key] = kv.Value; saved.Add(h); }
            return new Pair(base.SaveViewState(), saved);
        }
        protected override void LoadViewState(object savedState)
        {
            var p = savedState as Pair;
            if (p == null) { base.LoadViewState(savedState); return; }
            base.LoadViewState(p.First);
            rowValues = new List<Dictionary<string, object>>();
            foreach (System.Collections.Hashtable h in (System.Collections.ArrayList)p.Second)
            {
                var d = new Dictionary<string, object>();
                foreach (System.Collections.DictionaryEntry en in h) d[(string)en.Key] = en.Value;
                rowValues.Add(d);
            }
        }
    }
}
