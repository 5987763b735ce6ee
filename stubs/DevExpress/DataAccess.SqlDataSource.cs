// Stand-in for DevExpress.DataAccess (SQL data source, its connections, storage service and wizard UI):
// the members 009 and 013 use. The data source keeps its name, connection parameters and SQL queries and
// round-trips them through XML; in place of the wizards, one plain dialog asks for the connection's name and
// connection string, or for the query's name and SQL (its Fill is in Misc.SqlFillAndZipArchive.cs).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.DataAccess.ConnectionParameters;

namespace DevExpress.DataAccess.ConnectionParameters
{
    public partial class DataConnectionParametersBase { }
    public partial class CustomStringConnectionParameters : DataConnectionParametersBase
    {
        public CustomStringConnectionParameters() { }
        public CustomStringConnectionParameters(string connectionString) { ConnectionString = connectionString; }
        public string ConnectionString { get; set; }
    }
}

namespace DevExpress.DataAccess.Sql
{
    public partial interface IDataConnection { string Name { get; } bool StoreConnectionNameOnly { get; set; } }
    public partial class SqlDataConnection : IDataConnection
    {
        public SqlDataConnection() { }
        public SqlDataConnection(string name, DataConnectionParametersBase parameters) { Name = name; ConnectionParameters = parameters; }
        public string Name { get; set; }
        public bool StoreConnectionNameOnly { get; set; }
        public DataConnectionParametersBase ConnectionParameters { get; set; }
        public DataConnectionParametersBase CreateDataConnectionParameters() { return ConnectionParameters; }
    }
    public partial class SqlQuery
    {
        /// <summary>
        /// Unlike the library, where SqlQuery is abstract and SQL text sits on CustomSqlQuery, this
        /// class is created directly and carries its SQL in the internal Sql property below.
        /// </summary>
        public string Name { get; set; }
        /// <summary>The query's SQL text, as the stand-in's query dialog takes it.</summary>
        internal string Sql { get; set; }
    }

    public partial class SqlDataSource : Component
    {
        public SqlDataSource() { }
        public SqlDataSource(string connectionName, DataConnectionParametersBase parameters) { ConnectionName = connectionName; Connection = new SqlDataConnection(connectionName, parameters); }
        public string Name { get; set; }
        public string ConnectionName { get; set; }
        public SqlDataConnection Connection { get; internal set; } = new SqlDataConnection();
        public List<SqlQuery> Queries { get; } = new List<SqlQuery>();
        /// <summary>
        /// Writes a small format of its own: the name, the connection's name and custom connection
        /// string, and each query's name with its SQL as element text; the library serializes far
        /// more, in its own layout.
        /// </summary>
        public XElement SaveToXml()
        {
            var cs = (Connection.ConnectionParameters as CustomStringConnectionParameters)?.ConnectionString;
            return new XElement("SqlDataSource", new XAttribute("Name", Name ?? ""), new XElement("Connection", new XAttribute("Name", ConnectionName ?? ""), new XAttribute("ConnectionString", cs ?? "")),
                Queries.ConvertAll(q => new XElement("Query", new XAttribute("Name", q.Name ?? ""), q.Sql)));
        }
        public void LoadFromXml(XElement element)
        {
            foreach (var q in element.Elements("Query")) Queries.Add(new SqlQuery { Name = (string)q.Attribute("Name"), Sql = q.Value });
            var c = element.Element("Connection");
            if (c == null) return;
            ConnectionName = ConnectionName ?? (string)c.Attribute("Name");
            Connection = new SqlDataConnection(ConnectionName, new CustomStringConnectionParameters((string)c.Attribute("ConnectionString")));
        }
    }
}

namespace DevExpress.DataAccess.Wizard
{
    public enum SensitiveInfoSavingBehavior { Prompt, Always, Never }
}

namespace DevExpress.DataAccess.Wizard.Model { public partial class DataSourceModel { } }

namespace DevExpress.DataAccess.Wizard.Services
{
    public partial interface IConnectionStorageService
    {
        bool CanSaveConnection { get; }
        bool Contains(string connectionName);
        IEnumerable<DevExpress.DataAccess.Sql.SqlDataConnection> GetConnections();
        void SaveConnection(string connectionName, DevExpress.DataAccess.Sql.IDataConnection connection, bool saveCredentials);
    }
}

namespace DevExpress.DataAccess.UI.Wizard { }

namespace DevExpress.DataAccess.Wizard
{
    [Flags] public enum SqlWizardOptions { None = 0, EnableCustomSql = 1, QueryBuilderLight = 2, AlwaysSaveCredentials = 4, DecideQueryStorageType = 8, SaveFileDataSourceDirectoryByDefault = 16, SetConnectionNameAsReadonly = 32 }
}

namespace DevExpress.DataAccess.UI.Sql
{
    using DevExpress.DataAccess.Wizard;
    public partial class EditQueryContext
    {
        public IWin32Window Owner { get; set; }
        public SqlWizardOptions Options { get; set; }
    }
    public partial class ConfigureConnectionContext : EditQueryContext
    {
        public DevExpress.DataAccess.Wizard.Services.IConnectionStorageService ConnectionStorageService { get; set; }
        public DevExpress.DataAccess.Wizard.SensitiveInfoSavingBehavior DatabaseCredentialsSavingBehavior { get; set; }
    }
    /// <summary>In place of the wizards: a plain dialog each; false when the user cancels it.</summary>
    public static partial class SqlDataSourceUIHelper
    {
        /// <summary>
        /// Of the context only Owner is read; Options, ConnectionStorageService and the
        /// credential-saving behavior, which steer the library's wizard, are ignored here, and
        /// nothing is saved to a connection store.
        /// </summary>
        public static bool ConfigureConnection(DevExpress.DataAccess.Sql.SqlDataSource dataSource, ConfigureConnectionContext context)
        {
            var cs = (dataSource.Connection.ConnectionParameters as CustomStringConnectionParameters)?.ConnectionString;
            // As the wizard's connection page: the connection opens (a Fill with no query) before the dialog closes.
            var v = Ask(context.Owner, "Data Connection", t => new DevExpress.DataAccess.Sql.SqlDataSource(t[0], new CustomStringConnectionParameters(t[1])).Fill(), "Name", dataSource.ConnectionName ?? "Connection", "ConnectionString", cs ?? "XpoProvider=SQLite;Data Source=");
            if (v == null) return false;
            dataSource.ConnectionName = v[0];
            dataSource.Connection = new DevExpress.DataAccess.Sql.SqlDataConnection(v[0], new CustomStringConnectionParameters(v[1]));
            return true;
        }
        /// <summary>
        /// Context options such as EnableCustomSql are ignored in this stub, and the query dialog
        /// takes any text without running it.
        /// </summary>
        public static bool AddQuery(DevExpress.DataAccess.Sql.SqlDataSource dataSource, EditQueryContext context)
        {
            var v = Ask(context.Owner, "Query", null, "Name", "Query", "Sql", "SELECT ");
            if (v == null) return false;
            dataSource.Queries.Add(new DevExpress.DataAccess.Sql.SqlQuery { Name = v[0], Sql = v[1] });
            return true;
        }

        /// <summary>A dialog of labelled text boxes (name, text pairs); their texts on OK, else null. What check throws on OK is shown and the dialog stays open.</summary>
        static string[] Ask(IWin32Window owner, string title, Action<string[]> check, params string[] fields)
        {
            using (var f = new Form { Text = title, Width = 640, Height = 300, StartPosition = owner == null ? FormStartPosition.CenterScreen : FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false })
            {
                var boxes = new List<TextBox>();
                var table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2 };
                table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
                for (int i = 0; i < fields.Length; i += 2)
                {
                    var last = i == fields.Length - 2;
                    var box = new TextBox { Name = fields[i], Text = fields[i + 1], Dock = DockStyle.Fill, Multiline = last, AcceptsReturn = last, ScrollBars = last ? ScrollBars.Both : ScrollBars.None };
                    table.RowStyles.Add(last ? new RowStyle(SizeType.Percent, 100) : new RowStyle(SizeType.AutoSize));
                    table.Controls.Add(new Label { Text = fields[i], AutoSize = true, Anchor = AnchorStyles.Left });
                    table.Controls.Add(box);
                    boxes.Add(box);
                }
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
                var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
                buttons.Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel });
                buttons.Controls.Add(ok);
                f.Controls.Add(table);
                f.Controls.Add(buttons);
                f.AcceptButton = ok;
                f.FormClosing += (s, e) =>
                {
                    if (check == null || f.DialogResult != DialogResult.OK) return;
                    try { check(boxes.ConvertAll(b => b.Text).ToArray()); }
                    catch (Exception ex)
                    {
                        DevExpress.XtraEditors.XtraMessageBox.Show(new DevExpress.XtraEditors.XtraMessageBoxArgs(f, ex.Message, title) { Icon = System.Drawing.SystemIcons.Error });
                        e.Cancel = true;
                        f.DialogResult = DialogResult.None;
                    }
                };
                return f.ShowDialog(owner) == DialogResult.OK ? boxes.ConvertAll(b => b.Text).ToArray() : null;
            }
        }
    }
}

namespace DevExpress.DataAccess.Excel { public partial class ExcelDataSource : Component { } }
