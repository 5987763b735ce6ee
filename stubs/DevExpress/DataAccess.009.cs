// Stand-in for DevExpress.DataAccess (SQL data source, its connections, storage service and wizard UI):
// the members 009 uses. The data source keeps its name and connection parameters and round-trips them
// through XML; the connection wizard is not rebuilt and reports that the user cancelled.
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
    public partial class SqlQuery { public string Name { get; set; } }

    public partial class SqlDataSource : Component
    {
        public SqlDataSource() { }
        public SqlDataSource(string connectionName, DataConnectionParametersBase parameters) { ConnectionName = connectionName; Connection = new SqlDataConnection(connectionName, parameters); }
        public string Name { get; set; }
        public string ConnectionName { get; set; }
        public SqlDataConnection Connection { get; private set; } = new SqlDataConnection();
        public List<SqlQuery> Queries { get; } = new List<SqlQuery>();
        public XElement SaveToXml()
        {
            var cs = (Connection.ConnectionParameters as CustomStringConnectionParameters)?.ConnectionString;
            return new XElement("SqlDataSource", new XAttribute("Name", Name ?? ""), new XElement("Connection", new XAttribute("Name", ConnectionName ?? ""), new XAttribute("ConnectionString", cs ?? "")));
        }
        public void LoadFromXml(XElement element)
        {
            var c = element.Element("Connection");
            if (c == null) return;
            Connection = new SqlDataConnection(ConnectionName ?? (string)c.Attribute("Name"), new CustomStringConnectionParameters((string)c.Attribute("ConnectionString")));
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
    /// <summary>The connection and query wizards are not rebuilt: they return as if cancelled.</summary>
    public static partial class SqlDataSourceUIHelper
    {
        public static bool ConfigureConnection(DevExpress.DataAccess.Sql.SqlDataSource dataSource, ConfigureConnectionContext context) { return false; }
        public static bool AddQuery(DevExpress.DataAccess.Sql.SqlDataSource dataSource, EditQueryContext context) { return false; }
    }
}

namespace DevExpress.DataAccess.Excel { public partial class ExcelDataSource : Component { } }
