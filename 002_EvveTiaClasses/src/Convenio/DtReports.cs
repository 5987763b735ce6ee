using System.Data;

namespace EvveTia.Classes.Convenio
{
    /// <summary>
    /// The data set the agreement reports are filled from: companies, members, purchases, products and the
    /// company logo. Each table takes its columns from the query that loads it (DataTable.Load).
    /// </summary>
    public class DtReports : DataSet
    {
        public DataTable Empresas { get; }
        public DataTable Conveniados { get; }
        public DataTable Compras { get; }
        public DataTable Produtos { get; }
        public DataTable Imagem { get; }

        public DtReports()
        {
            DataSetName = "DtReports";
            Empresas = Tables.Add("Empresas");
            Conveniados = Tables.Add("Conveniados");
            Compras = Tables.Add("Compras");
            Produtos = Tables.Add("Produtos");
            Imagem = Tables.Add("Imagem");
        }
    }
}
