// Stand-in for DevExpress.Spreadsheet and DevExpress.Spreadsheet.Export: FormModeler_Dotnet only
// imports these namespaces and uses none of their members.
namespace DevExpress.Spreadsheet
{
    public partial interface IWorkbook { }
}

namespace DevExpress.Spreadsheet.Export
{
    public partial class DataTableExporter { }
}
