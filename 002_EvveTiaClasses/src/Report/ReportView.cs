/*
 * Stores report definitions and runs them. DataTableDinamico executes a report's SQL with its
 * parameters taken from the one-row table built in Parametros. A string holding commas is expanded
 * into one SQL parameter per item. MontarRelatorio then lays out an XtraReport whose header
 * captions and detail fields follow the columns of the grid showing that result. Column order and
 * widths come from the DataTable and the grid, so both must describe the same columns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using Janus.Windows.GridEX;
using System.Windows.Forms;
using System.Drawing;
using DevExpress.XtraReports.UI;
using DevExpress.XtraPrinting;

namespace EvveTia.Classes.Report
{
    #region Campos
    /// <summary>
    /// Persisted through Gerenciador, with NumRelatorio flagged as the primary key field.
    /// </summary>
    [Database(DatabaseName = "SoldarenNew..")]
   public class ReportView:Gerenciador
    {
        [Field(IsPrimaryKey = true)]
        public int  NumRelatorio{ get; set;}
        public string NomeRelatorio{ get; set;}
        public string StringSql{ get; set;}
        public string XmlParametros{ get; set;}
        public string XmlReport{ get; set; }
        public string SqlBase { get; set; }
        public string Agrupador { get; set; }
        public int EnviaLoja { get; set; }
        #endregion
        #region Constutores
       /// <summary>
       /// SqlBase, Agrupador and EnviaLoja keep their type defaults here.
       /// </summary>
       public ReportView()
       {

           NumRelatorio = 0;
           NomeRelatorio = string.Empty;
           StringSql = string.Empty;
           XmlParametros = string.Empty;
           XmlReport = string.Empty;

       }
        #endregion Construtores

        #region Metodos

       /// <summary>
       /// Loads the stored definitions through Gerenciador.SelectTable.
       /// </summary>
       public static List<ReportView> ListaReportView()
       {
           return Gerenciador.SelectTable<ReportView>();
       }
        /// <summary>
        /// Without a parameter table the SQL runs as given, after the placeholder substitution.
        /// </summary>
        public static DataTable  DataTableDinamico(string strSql, DataTable dtbParameters=null)
        {
            IDbCommand dCommand = DAL.ObjectCommand();
            // A fixed placeholder token in the SQL is replaced by the value GetSenha returns,
            // before the text is placed on the command.
            strSql = strSql.Replace("@senhaSoldaren", EvveTia.Geral.GetSenha("<SENHA_CHAVE>"));
            dCommand.CommandText = strSql;

            if (dtbParameters != null)
            {             
                // Only the first row is read, matching the single row the parameter grid holds.
                DataRow row = dtbParameters.Rows[0];
                foreach (DataColumn cm in dtbParameters.Columns)
                {
                    object objValue = row[cm.ColumnName];
                    // A comma list becomes numbered parameters: column Cod holding "3, 7" adds
                    // @Cod_0 = "3" and @Cod_1 = "7" (trimmed), and "IN (@Cod)" becomes "IN
                    // (@Cod_0,@Cod_1)".
                    if (objValue is string && Convert.ToString(objValue).Contains(","))
                    {
                        string[] valores = Convert.ToString(objValue).Split(',');
                        List<string> nomesParametros = new List<string>();
                        for (int j = 0; j < valores.Length; j++)
                        {
                            string nomeItem = "@" + cm.ColumnName + "_" + j;
                            nomesParametros.Add(nomeItem);
                            dCommand.Parameters.Add(DAL.ObjectParameter(nomeItem, valores[j].Trim()));
                        }
                        dCommand.CommandText = strSql.Replace("@" + cm.ColumnName, string.Join(",", nomesParametros));
                        // strSql keeps the rewritten text, so a later column's expansion is
                        // applied on top of this one instead of discarding it.
                        strSql = dCommand.CommandText;
                    }
                    else
                    {
                        // Any other value, DBNull included, is bound as one parameter named after
                        // the column.
                        dCommand.Parameters.Add(DAL.ObjectParameter("@" + cm.ColumnName, row[cm.ColumnName]));
                    }
                }
            }
            return DAL.GetDataTable(dCommand);
        }

        /// <summary>
        /// Returns the column names in table order; MontarRelatorio uses that order for
        /// left-to-right layout.
        /// </summary>
        public  static List<string> RetornaColunasDataTable(DataTable Datr)
        {
            List < string > lista = new List<string>();

            for (var i = 0; i < Datr.Columns.Count; i++)
            {
                lista.Add(Datr.Columns[i].ColumnName);
            }

            return lista;     
        }

        /// <summary>
        /// The grid's DataSource must be a DataTable, and each of its columns must exist by name in
        /// the grid's first table, which supplies the widths.
        /// </summary>
        public static DevExpress.XtraReports.UI.XtraReport MontarRelatorio(string Titulo, GridEX dgConsulta)
        {
            DevExpress.XtraReports.UI.XtraReport loXtraReport = new DevExpress.XtraReports.UI.XtraReport();
            List<string> lstColunas = RetornaColunasDataTable((DataTable)dgConsulta.DataSource);
            loXtraReport.Margins.Bottom = 20;
            loXtraReport.Margins.Left = 20;
            loXtraReport.Margins.Right = 20;
            loXtraReport.Margins.Top = 20;

            DevExpress.XtraReports.UI.PageHeaderBand loPageHeaderBand1 = new DevExpress.XtraReports.UI.PageHeaderBand();
            DevExpress.XtraReports.UI.XRLabel loXRLabel1 = new DevExpress.XtraReports.UI.XRLabel();

            loXRLabel1.Borders = BorderSide.All;
            loXRLabel1.Font = new System.Drawing.Font(new System.Drawing.FontFamily("Microsoft Sans Serif"), 18F);

            // An empty title falls back to a fixed caption.
            loXRLabel1.Text = (String.IsNullOrEmpty(Titulo) ? "TITULO DO RELATORIO" : Titulo);
            loXRLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter;
            float ValorFinal = 0;

            XRLabel labelToAdd;

            for (var i = 0; i < lstColunas.Count; i++)
            {
                string NColuna = Convert.ToString(lstColunas[i]);
                labelToAdd = new DevExpress.XtraReports.UI.XRLabel();     
                labelToAdd.Text = NColuna;
                // Each label is its grid column's width plus 10. With widths 100 and 150, the
                // first label is 110 wide at left 10, and the second is 160 wide at left 120.
                labelToAdd.WidthF = dgConsulta.Tables[0].Columns[NColuna].Width + 10;
                labelToAdd.LeftF = ValorFinal + 10;
                // Captions sit just under the title label.
                labelToAdd.TopF = loXRLabel1.HeightF + 10;
                ValorFinal += labelToAdd.WidthF;
                labelToAdd.Font = new Font(new System.Drawing.FontFamily("Microsoft Sans Serif"), 8F, FontStyle.Bold);
                loPageHeaderBand1.Controls.Add(labelToAdd);
            }

            loPageHeaderBand1.HeightF = loXRLabel1.HeightF + 42;

            // A total width above 700 switches to landscape.
            if (ValorFinal > 700)
            {
                loXtraReport.Landscape = true;
            }


            // Set after the orientation, so the title and the line below it span the wider page
            // when landscape applies.
            loXRLabel1.WidthF = (float)loXtraReport.PageWidth - 50;
            loPageHeaderBand1.Controls.Add(loXRLabel1);

            DevExpress.XtraReports.UI.XRLine xRLine1 = new DevExpress.XtraReports.UI.XRLine();
            xRLine1.HeightF = 2;
            xRLine1.WidthF = loXRLabel1.WidthF;
            xRLine1.TopF = loXRLabel1.HeightF + 42;
            loPageHeaderBand1.Controls.Add(xRLine1);


            // Restarting the offset makes each detail field line up under its caption.
            ValorFinal = 0;

            DevExpress.XtraReports.UI.DetailBand loXreport = new DevExpress.XtraReports.UI.DetailBand();

            loXreport.HeightF = 25;

            for (var i = 0; i < lstColunas.Count; i++)
            {
                string NColuna = Convert.ToString(lstColunas[i]);
                labelToAdd = new DevExpress.XtraReports.UI.XRLabel();        
                // The bracketed column name is filled from each data row when the report runs.
                labelToAdd.Text = "[" + NColuna + "]";
                labelToAdd.WidthF = dgConsulta.Tables[0].Columns[NColuna].Width + 10;
                labelToAdd.LeftF = ValorFinal + 10;
                ValorFinal += labelToAdd.WidthF;
                loXreport.Controls.Add(labelToAdd);
            }


            loXtraReport.Bands.Add(loPageHeaderBand1);
            loXtraReport.Bands.Add(loXreport);
            loXtraReport.Bands.Add(new DevExpress.XtraReports.UI.PageFooterBand());


            // The report reads the same DataTable the grid shows.
            loXtraReport.DataSource = dgConsulta.DataSource;

             
            return loXtraReport;
        }

        #endregion Metodos

    }
}
