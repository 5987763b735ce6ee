/*
 * Lets the user choose product filter values in a grid of filterable fields, then narrows the
 * product grid held in Grid to the matching products. Load fills dgResultado with a fixed list of
 * fields, and a column button on a row opens a lookup built by RetornaSQL and writes the chosen
 * codes back into that row. On confirm, MontaSql turns each filled row into an IN clause through
 * MontaLista and runs the query through DAL. Only the rows of Grid whose CodProduto the query
 * returned are kept.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Security.AccessControl;
using System.Text;
using System.Windows.Forms;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Forms
{
    public partial class FrmFilProd : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Set to false when the user cancels.
        /// </summary>
        public bool Feito { get; set; }
        public FrmFilProd()
        {
            InitializeComponent();
        }

        private void FrmFilProd_Load(object sender, EventArgs e)
        {
            // The Nome values are the keys RetornaSQL matches and the qualified column names
            // MontaSql puts into the query; Valor starts empty, so a row adds no filter until a
            // value is chosen or typed.
            var t = (new[]
            {
                new { Nome = "CodFabricante", Descricao = "Cód.Fabricante", Valor = "" },
                new { Nome = "Classe", Descricao = "Classe", Valor = "" },
                new { Nome = "CodGrupo", Descricao = "Cód.Grupo", Valor = "" },
                new { Nome = "CodGrupoPreco", Descricao = "Grupo Preço", Valor = "" },
                new { Nome = "CodLinha", Descricao = "Cód.Linha", Valor = "" },
                new { Nome = "CodPrecificacao", Descricao = "Cód.Precificação", Valor = "" },
                new { Nome = "CodTipoProduto", Descricao = "Tipo Produto", Valor = "" },
                new { Nome = "MedControlado", Descricao = "Med.Controlado", Valor = "" },
                new { Nome = "Tributacao", Descricao = "Tributacao", Valor = "" },
                new { Nome = "AliquotaICMS", Descricao = "AliquotaICMS", Valor = "" },
                new { Nome = "ProdLoja.Status", Descricao = "Status", Valor = "" },
                new { Nome = "Produto.Status", Descricao = "Status Geral", Valor = "" },

            }).ToList();

            dgResultado.DataSource = t;

        }

        private void cmdCancela_Click(object sender, EventArgs e)
        {
            Feito = false;
            Close();
        }

        /// <summary>
        /// Names without a case, such as Tributacao and AliquotaICMS, return an empty string, which
        /// makes the column button do nothing for that row.
        /// </summary>
        private string RetornaSQL(string Coluna)
        {
            switch (Coluna)
            {
                case "CodFabricante":
                    return "Select CodFabricante,NomeFantasia from DETNEW..ProdFabricante ";
                case "Classe":
                    return "Select '''A''' as Classe UNION SELECT '''B''' UNION SELECT '''C''' ";
                case "CodGrupo":
                    return "Select CodGrupo,Descricao from DETNEW..Prodgrupo ";
                case "CodGrupoPreco":
                    return "Select CodGrupoPreco,Descricao from DETNEW..ProdgrupoPreco ";
                case "CodLinha":
                    return "Select CodLinha,Descricao from DETNEW..ProdLinha ";
                case "CodPrecificacao":
                    return "Select CodPrecificacao,DescricaoPrecificacao from DETNEW..ProdPrecificacao ";
                case "CodTipoProduto":
                    return "Select CodTipoProduto,Descricao from DETNEW..ProdTipo ";
                case "MedControlado":
                    return "Select 'S' as Controlado UNION SELECT 'N'";
                case "ProdLoja.Status":
                    return "Select '''A''' as Status,'Ativo' as Descricao UNION SELECT '''C''','Cancelado'";
                case "Produto.Status":
                    return "Select '''A''' as Status,'Ativo' as Descricao UNION SELECT '''C''','Cancelado'";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Moving dgResultado.Row makes CurrentRow each row in turn, and the grid is left on the
        /// last row. A row counts only when its second cell is neither empty nor "%". The first
        /// such row opens with WHERE and the rest join with AND: Classe "'A'" then CodGrupo "3"
        /// give " WHERE Classe IN( 'A')  AND CodGrupo IN( 3) ". With no counted rows the result is
        /// empty, which cmdOk treats as no filter.
        /// </summary>
        private string MontaSql()
        {
            var Filtro = 0;
            var sbfiltro = new StringBuilder();
            for (int i = 0; i < dgResultado.RowCount; i++)
            {
                dgResultado.Row = i;
                if (Convert.ToString(dgResultado.CurrentRow.Cells[1].Value) != "" && Convert.ToString(dgResultado.CurrentRow.Cells[1].Value) != "%")
                {
                    Filtro++;
                    sbfiltro.Append((Filtro <= 1 ? " WHERE " : " AND ") + Convert.ToString(dgResultado.CurrentRow.Cells[0].Value) + " IN( " + MontaLista(Convert.ToString(dgResultado.CurrentRow.Cells[1].Value)) + ") ");
                }
            }
            return (Filtro > 0 ? "select Distinct Produto.CodProduto from DETNEW..Produto INNER JOIN DETNEW..ProdLoja ON Produto.CodProduto = ProdLoja.CodProduto " + sbfiltro?.ToString() : "");
        }

        /// <summary>
        /// Each comma-separated part is trimmed and becomes one item. A part wrapped in single
        /// quotes is unwrapped, its doubled quotes are collapsed, and it is requoted as text even
        /// if it looks numeric. An unquoted part that parses as an invariant-culture decimal is
        /// emitted bare, and anything else is quoted with its quotes doubled. Example: "7, '08',
        /// a'b" gives "7,'08','a''b'".
        /// </summary>
        private static string MontaLista(string valores)
        {
            var itens = new List<string>();
            foreach (var parte in valores.Split(','))
            {
                var item = parte.Trim();
                decimal numero;
                if (item.Length >= 2 && item.StartsWith("'") && item.EndsWith("'"))
                    item = item.Substring(1, item.Length - 2).Replace("''", "'");
                else if (decimal.TryParse(item, NumberStyles.Number, CultureInfo.InvariantCulture, out numero))
                {
                    itens.Add(numero.ToString(CultureInfo.InvariantCulture));
                    continue;
                }
                itens.Add("'" + item.Replace("'", "''") + "'");
            }
            return string.Join(",", itens);
        }

        /// <summary>
        /// Shows the lookup modally, then joins the second cell of each selected lookup row with
        /// commas, stripping the leading one. The list is written into the clicked column of the
        /// current row. If nothing is selected, the row keeps its old value.
        /// </summary>
        private void dgResultado_ColumnButtonClick(object sender, Janus.Windows.GridEX.ColumnActionEventArgs e)
        {


            var frmCons = new FrmCons();
            var sql = RetornaSQL(Convert.ToString(dgResultado.CurrentRow.Cells[0].Value));
            if (string.IsNullOrEmpty(sql))
                return;
            frmCons.DataSource = DAL.GetDataTable(CommandSql.Select(sql));
            frmCons.ShowDialog();
            var codigos = new StringBuilder();
            if (frmCons.RowsSelecionadas != null)
                foreach (Janus.Windows.GridEX.GridEXRow row in frmCons.RowsSelecionadas)
                {
                    codigos.Append("," + Convert.ToString(row.Cells[1].Value));
                }
            if (!(codigos.Length > 0))
                return;
            codigos.Remove(0, 1);
            var coluna = dgResultado.CurrentColumn.Key;
            dgResultado.CurrentRow.BeginEdit();
            dgResultado.CurrentRow.Cells[coluna].Value = codigos.ToString();
            dgResultado.CurrentRow.EndEdit();
            dgResultado.UpdateData();
        }

        private void cmdOk_Click(object sender, EventArgs e)
        {
            var frmWait = new Classes.Config.WaitForm();
            try
            {
                var sql = MontaSql();
                var sbcod = new StringBuilder();
                frmWait.WaitStart();
                frmWait.Title = "Aguarde...\r\nFiltrando...";
                if (!string.IsNullOrEmpty(sql))
                {
                    var wdr = DAL.GetDataReader(CommandSql.Select(sql));
                    while (wdr.Read())
                    {
                        sbcod.Append("," + wdr.GetValue(0));
                    }

                    // When the query returns no products, Grid is left as it was.
                    if (sbcod.Length > 0)
                    {
                        sbcod.Remove(0, 1);
                        if (Grid.DataSource is DataTable)
                        {
                            // Wrapping the list in commas and searching for ",code," matches whole
                            // codes only: with ",5,12," the code 12 matches but 112 and 1 do not.
                            // CodProduto must be an int column for Field<int>. If no row matches,
                            // CopyToDataTable throws, and the catch closes the form with Grid
                            // unchanged.
                            var codigos = "," + sbcod + ",";

                            Grid.DataSource = ((DataTable)Grid.DataSource).AsEnumerable()
                                .Where(row => codigos.Contains("," + row.Field<int>("CodProduto") + ",")).CopyToDataTable();

                        }
                    }
                }


                frmWait.WaitStop();
                Close();
            }
            catch (Exception)
            {
                // Any failure only stops the wait form and closes, without telling the user.
                frmWait.WaitStop();
                Close();
            }
        }
    }
}
