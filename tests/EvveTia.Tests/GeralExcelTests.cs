/*
 * Exports a one-row table through a data reader and reads the written file back line by line. The
 * test expects the title, then the headers in the order of the requested column list rather than
 * the table's, then the row.
 */
using System.Data;
using System.IO;
using EvveTia.Classes.Geral;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>002's spreadsheet export, through the Excel stand-in (its SaveAs writes the cells as tab-separated text).</summary>
    public class GeralExcelTests
    {
        [Fact]
        public void Exportar_reader_poe_os_titulos_na_ordem_das_colunas_pedidas()
        {
            var t = new DataTable();
            t.Columns.Add("Nome", typeof(string));
            t.Columns.Add("Codigo", typeof(int));
            t.Rows.Add("Ana", 1);
            var arquivo = Path.Combine(Path.GetTempPath(), "GeralExcelTests.xlsx");

            _Excel.ExportarExcell("Clientes", arquivo, new[] { "Codigo", "Nome" }, t.CreateDataReader());

            var linhas = File.ReadAllLines(arquivo);
            File.Delete(arquivo);
            Assert.Equal(new[] { "Clientes", "Codigo\tNome", "1\tAna" }, linhas);
        }
    }
}
