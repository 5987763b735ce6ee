/*
 * Produces the CloseUp export files using shared routines and state inherited from
 * GeracaoArquivosImsCloseUp. The constructor fixes _numeroCadastro from configuration.
 * GerarArquivosDeMovimentacao then runs the client, product and sales-item exports in that order,
 * each handing the register number and two CUP-prefixed names to an inherited routine.
 * GerarArquivosCloseUpReceitas runs separately: it reads ListaDeExportacaoIMS, writes one
 * fixed-width line per row to a .txt file through SalvarArquivo, and then updates the export
 * status through RecImsCab.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;

namespace EvveTia.Classes.Geral
{
    public class GeracaoDeArquivosCloseup : GeracaoArquivosImsCloseUp, Interfaces.IGeracaoDeArquivosAuditoriaFarmaceutica
    {
        #region Construtor & Membros
        /// <summary>
        /// The base constructor runs first with the parameters and _numeroCadastro is set
        /// afterwards, so every export called on this object already has its register number.
        /// </summary>
        public GeracaoDeArquivosCloseup(ParametrosGeracaoArquivosAuditoriaFarmaceutica parametros) : base(parametros)
        {
            DefinirNumeroCadastroCloseUp();
        }
        #endregion  
        #region Metodos Publicos

        #region GerarArquivosDeMovimentacao
        /// <summary>
        /// Metodo responsável por gerar arquivos de movimentação
        /// </summary>
        public void GerarArquivosDeMovimentacao()
        {
            // Client, product and item files are written in this order, each by a base-class
            // routine that receives _numeroCadastro and two CUP-prefixed names.
            ArquivoCloseUpVendaClientes();
            ArquivoCloseUpVendaCadProdutos();
            ArquivoCloseUpVendaItens();
        }
        #endregion
        #endregion
        #region Metodos Privados

        #region ArquivoImsVendaClientes
        private void ArquivoCloseUpVendaClientes()
        {
            var nomeArquivo1 = "CUPbrcli1";
            var nomeArquivo2 = "CUPbrcli3";

            (this as GeracaoArquivosImsCloseUp).CadastroEmpresas(_numeroCadastro, nomeArquivo1, nomeArquivo2);
        }
        #endregion
        #region ArquivoCloseUpVendaCadProdutos
        private void ArquivoCloseUpVendaCadProdutos()
        {
            var nomeArquivo1 = "CUPbrpro7";
            var nomeArquivo2 = "CUPbrpro9";

            (this as GeracaoArquivosImsCloseUp).CadastroProdutos(_numeroCadastro, nomeArquivo1, nomeArquivo2);
        }
        #endregion
        #region ArquivoImsVendaItens
        private void ArquivoCloseUpVendaItens()
        {
            var nomeArquivo1 = "CUPbrven4";
            var nomeArquivo2 = "CUPbrven6";

            (this as GeracaoArquivosImsCloseUp).VendaResumoItens(_numeroCadastro, nomeArquivo1, nomeArquivo2);
        }
        #endregion
        
        #region DefinirNumeroCadastroIms
        /// <summary>
        /// Métodos responsável por definir o número do cadastro 
        /// informado pelo usuário.
        /// </summary>
        private void DefinirNumeroCadastroCloseUp()
        {
            // An empty F_CLOSEUPNUMCAD falls back to "0001"; any other value is left-padded with
            // '0' to four places, so "25" becomes "0025".
            _numeroCadastro = DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPNUMCAD.Length == 0 ? "0001" : DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPNUMCAD.PadLeftT(4, '0');
        }
        #endregion
              

        #region Arquivo Receitas
        public bool GerarArquivosCloseUpReceitas()
        {
            var flagSucesso = false;
            DataTable dtvenda = null;

            // A null table from ListaDeExportacaoIMS skips all writing, and the method returns
            // false.
            dtvenda = ListaDeExportacaoIMS();

            var ftp = DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPFTP;
            var usuario = DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPUSUARIO;
            var senha = DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPSENHA;
            var numcad = DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPNUMCADRECEITAS;


            if (dtvenda != null)
            {
                var sbconteudoarquivo = new StringBuilder();

                // An empty table writes nothing, leaves the export status untouched and returns
                // false.
                if (dtvenda.Rows.Count > 0)
                {
                    int totalregistro = dtvenda.Rows.Count;
                    int rg = 0;

                    foreach (DataRow row in dtvenda.Rows)
                    {
                        rg++;

                        // Each row becomes one line of concatenated fields with no separators, so
                        // field order and width define the layout; every line, including the last,
                        // ends with a newline.
                        sbconteudoarquivo.Append(DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPNUMCADRECEITAS.FormatNumeric(4));
                        sbconteudoarquivo.Append(row["CodEmpresa"].ToString().ApenasNumeros().FormatNumeric(4));
                        sbconteudoarquivo.Append(row["CnpjCliente"].ToString().ApenasNumeros().FormatNumeric(14));
                        sbconteudoarquivo.Append(row["CodBarra"].ToString().ApenasNumeros().FormatNumeric(20));
                        sbconteudoarquivo.Append(row["UfPresc"].ToString().ApenasLetrasNumeros());
                        // The three-character code depends on the raw UfPresc being exactly "RJ";
                        // any other value, including lower case or padded text, yields "000".
                        sbconteudoarquivo.Append(row["UfPresc"].ToString() == "RJ" ? "052" : "000");
                        sbconteudoarquivo.Append(row["RegistroPresc"].ToString().ApenasLetrasNumeros().FormatNumeric(7));
                        sbconteudoarquivo.Append(row["TipoPrescritor"].ToString().ApenasLetrasNumeros());
                        sbconteudoarquivo.Append(row["NumLanc"].ToString().ApenasLetrasNumeros().FormatNumeric(10));
                        // DataLanc is written as eight digits, day first, with no separators.
                        sbconteudoarquivo.Append(Convert.ToDateTime(row["DataLanc"]).ToString("ddMMyyyy"));
                        sbconteudoarquivo.Append(row["Quantidade"].ToString().FormatNumeric(6));
                        sbconteudoarquivo.Append(row["DescricaoProduto"].ToString().ApenasLetrasNumeros().LimparTexto().FormatString(50,0));
                        sbconteudoarquivo.Append(row["NomeLab"].ToString().ApenasLetrasNumeros().LimparTexto().FormatString(50,0));
                        // TipoProd is appended as the raw column value, with no width or character
                        // filtering.
                        sbconteudoarquivo.Append(row["TipoProd"]);
                        sbconteudoarquivo.Append(row["CodVendedor"].ToString().ApenasNumeros().FormatNumeric(10));

                        sbconteudoarquivo.Append(Environment.NewLine);
                    }

                    // The file name is the formatted F_CLOSEUPNUMCADRECEITAS followed by the month
                    // and day from the clock, so a run on month 3, day 7 gives that prefix plus
                    // "0307.txt"; a second run on the same day produces the same name.
                    var nomearquivo = new StringBuilder();
                    nomearquivo.Append(DalviZa.Util.ConfiguracaoGeral.F_CLOSEUPNUMCADRECEITAS.FormatNumeric(4));
                    nomearquivo.Append(DateTime.Now.ToString("MM"));
                    nomearquivo.Append(DateTime.Now.ToString("dd"));


                    var pasta = "CloseUp\\" + nomearquivo;


                    SalvarArquivo(sbconteudoarquivo, nomearquivo.ToString() + ".txt");

                    // The status update is reached only after SalvarArquivo returns; this export
                    // passes 1, while the IMS prescription export passes 0.
                    RecImsCab.AtualizarStatusExportacao(1);

                    flagSucesso = true;
                }
                else
                {
                    flagSucesso = false;
                }
            }

            return flagSucesso;
        }
        #endregion
        #endregion
    }
}
