/*
 * Produces the IMS audit export files, reusing routines and state inherited from
 * GeracaoArquivosImsCloseUp. The constructor sets _numeroCadastro from configuration, and
 * GerarArquivosDeMovimentacao then writes the purchase, stock and sales files in that order. The
 * purchase and stock passes write one file per date in _listaDeDatas. Each of those files is named
 * from a prefix letter, the register number, the month and the day, and its text goes to
 * SalvarArquivo. The sales pass delegates the client, product and item files to the base class and
 * then calls CriarArquivoZipIms. GerarArquivosImsReceitas runs separately and writes a CSV
 * prescription file from ListaDeExportacaoIMS.
 */
using System;
using System.Text;
using System.Data;
using DalviZa.Db;
using System.Linq;

using EvveTia.Classes.Config;

using DalviZa.Util;

using System.Windows.Forms;
using System.Transactions;
using EvveTia.Classes.AcessoDados;

using DAL = EvveTia.Classes.AcessoDados.DAL;
using Geral=DalviZa.Core.Geral;
namespace EvveTia.Classes.Geral
{
    public class GeracaoDeArquivosIms : GeracaoArquivosImsCloseUp, Interfaces.IGeracaoDeArquivosAuditoriaFarmaceutica
    {
        #region Construtor & Membros
        /// <summary>
        /// As in the CloseUp generator, _numeroCadastro is set after the base constructor and
        /// before any export method can run.
        /// </summary>
        public GeracaoDeArquivosIms(ParametrosGeracaoArquivosAuditoriaFarmaceutica parametros) : base(parametros)
        {
            DefinirNumeroCadastroIms();
        }
        #endregion  
        #region Metodos Publicos

        #region GerarArquivosDeMovimentacao
        /// <summary>
        /// Metodo responsável por gerar arquivos de movimentação
        /// </summary>
        public void GerarArquivosDeMovimentacao()
        {
            // Purchases, stock and sales run in this order; the stock step raises the shared
            // _ehArquivoDeEstoqueIMS flag only while its own files are written.
            ArquivoImsCompras();
            ArquivoImsEstoqueDiario();
            ArquivoImsVendas();
        }
        #endregion
        #endregion
        #region Metodos Privados



        #region Arquivo Receitas
        /// <summary>
        /// Returns true only when at least one row was written to the CSV file.
        /// </summary>
        public bool GerarArquivosImsReceitas()
        {
            var flagSucesso = false;
            DataTable dtvenda = null;

            // A null result means nothing is written and false is returned; an empty table also
            // returns false without touching the export status.
            dtvenda = ListaDeExportacaoIMS();

            if (dtvenda != null)
            {
                var sbconteudoarquivo = new StringBuilder();

                if (dtvenda.Rows.Count > 0)
                {
                    int totalregistro = dtvenda.Rows.Count;
                    int rg = 0;

                    #region Cabeçalho
                    // The header names nine columns, matching the nine fields written for each row
                    // below.
                    sbconteudoarquivo.Append("Dispensing Store CNPJ,");
                    sbconteudoarquivo.Append("Prescriber National ID,");
                    sbconteudoarquivo.Append("Prescriber Type Code,");
                    sbconteudoarquivo.Append("Prescriber State Code,");
                    sbconteudoarquivo.Append("Data Supplier Organization Identifier,");
                    sbconteudoarquivo.Append("Prescribed Fixed Pack Code,");
                    sbconteudoarquivo.Append("Prescribed Quantity,");
                    sbconteudoarquivo.Append("Prescribed Drug Name,");
                    sbconteudoarquivo.Append("Prescribed Date" + Environment.NewLine);
                    #endregion

                    foreach (DataRow row in dtvenda.Rows)
                    {
                        rg++;

                        // Numeric-looking fields are written unquoted, while the prescriber type,
                        // the state and the drug name are wrapped in double quotes.
                        sbconteudoarquivo.Append(row["CnpjCliente"].ToString().ApenasNumeros().LimparTexto() + ",");
                        sbconteudoarquivo.Append(row["RegistroPresc"].ToString().ApenasLetrasNumeros() + ",");
                        sbconteudoarquivo.Append("\"" + row["TipoPrescritor"].ToString().ApenasLetrasNumeros() + "\",");
                        sbconteudoarquivo.Append("\"" + row["UfPresc"].ToString().ApenasLetrasNumeros() + "\",");
                        sbconteudoarquivo.Append(row["CnpjProv"].ToString().ApenasLetrasNumeros() + ",");
                        sbconteudoarquivo.Append(row["CodBarra"].ToString().ApenasLetrasNumeros() + ",");
                        sbconteudoarquivo.Append(row["Quantidade"].ToString().ApenasLetrasNumeros() + ",");
                        // Commas and periods are removed from the drug name before quoting, so the
                        // quoted text holds no comma.
                        sbconteudoarquivo.Append("\"" + row["DescricaoProduto"].ToString().ApenasLetrasNumeros().LimparTexto().Replace(",", "").Replace(".", "") + "\",");
                        // The prescription date uses a two-digit day, month and year separated by
                        // slashes.
                        sbconteudoarquivo.Append(Convert.ToDateTime(row["DataPresc"]).ToString("dd/MM/yy"));
                        // The row counter and the total are compared as text, and only the last
                        // row skips the newline; with three rows, newlines follow rows 1 and 2 and
                        // the file ends without one.
                        sbconteudoarquivo.Append(rg.ToString() != totalregistro.ToString() ? Environment.NewLine : "");
                    }

                    var ftp = DalviZa.Util.ConfiguracaoGeral.IMSFTP;
                    var usuario = DalviZa.Util.ConfiguracaoGeral.IMSUSUARIO;
                    var senha = DalviZa.Util.ConfiguracaoGeral.IMSSENHA;
                    var numcad = DalviZa.Util.ConfiguracaoGeral.IMSNumCad;

                    // Formato: BR[ano completo][mês]D[dia][número Cadastro]-RX-001.csv

                    var nomearquivo = new StringBuilder();
                    nomearquivo.Append("BR");
                    nomearquivo.Append(DateTime.Now.ToString("yyyy"));
                    nomearquivo.Append(DateTime.Now.ToString("MM"));
                    nomearquivo.Append("D");
                    nomearquivo.Append(DateTime.Now.ToString("dd"));
                    // numcad is the configured IMSNumCad as it stands, not the padded
                    // _numeroCadastro used by the other IMS files.
                    nomearquivo.Append(numcad);
                    nomearquivo.Append("-");
                    nomearquivo.Append("RX");
                    nomearquivo.Append("-");
                    nomearquivo.Append("001");

                    var pasta = "IMS\\" + nomearquivo;

                    SalvarArquivo(sbconteudoarquivo, nomearquivo.ToString() + ".csv");

                    // The status is updated with 0 only after the file is saved; the CloseUp
                    // prescription export passes 1.
                    RecImsCab.AtualizarStatusExportacao(0);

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

        #region ArquivoImsCompras
        private void ArquivoImsCompras()
        {
            // Each date in _listaDeDatas gets its own query and its own purchase file.
            foreach (var data in _listaDeDatas)
            {
                var sql1 = new StringBuilder();
                var sql2 = new StringBuilder();
                var sql3 = new StringBuilder();

                #region SQL3 - ArquivoImsCompras

                // Entry invoice headers are joined to the supplier person and to the items on
                // company, entry number and invoice number. Unit price is the item total divided
                // by the quantity, cast to two decimals, and both discount columns are the
                // constant 0.00.
                sql3 = new StringBuilder();
                sql3.Append("Select ");
                sql3.Append("NC.DataLanc as DataCompra, ");
                sql3.Append("PE.Cpf CnpjFornec, ");
                sql3.Append("Case ");
                sql3.Append("\tWhen NI.ValorIcms > 0 And NI.ValorIcmsSubstTrib  = 0 then ");
                sql3.Append("\t\t'1' ");
                sql3.Append("\tWhen NI.ValorIcms > 0 And NI.ValorIcmsSubstTrib  = 0 then ");
                sql3.Append("\t\t'3' ");
                sql3.Append("\telse ");
                sql3.Append("\t\t'2' ");
                sql3.Append("End FlagImposto, ");
                sql3.Append("NC.NumNF, ");
                sql3.Append("NI.CodProduto, ");
                sql3.Append("ABS(NI.Quantidade) Quantidade, ");
                sql3.Append("cast(((NI.TotalItem) / NI.Quantidade)as Decimal(18,2)) PrecoUnitario, ");
                sql3.Append("NI.AliquotaIcms, ");
                sql3.Append("ABS(Cast(NI.ValorIcms as decimal(18,2))) as ValorIcms, ");
                sql3.Append("0.00 as PercDesconto, ");
                sql3.Append("0.00 as ValorDesconto ");
                sql3.Append("From NfEntradaCab NC ");
                sql3.Append("Inner Join Pessoa PE ");
                sql3.Append("On NC.CodPessoa = PE.CodPessoa ");
                sql3.Append("Inner Join NfEntradaItens NI ");
                sql3.Append("On NC.CodEmpresa = NI.CodEmpresa ");
                sql3.Append("And NC.NumLanc = NI.NumLanc ");
                sql3.Append("And NC.NumNF = NI.NumNF ");
                sql3.Append("Where NC.DataLanc Between @dataInicial And @dataFinal  ");

                if (!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                    sql3.Append("And NC.CodEmpresa = @codEmpresa ");

                var dbc = DAL.ObjectCommand(sql3.ToString());
                // Both range bounds take the same date, so each pass asks for the entries dated
                // that day.
                dbc.Parameters.Add(DAL.ObjectParameter("@dataInicial", data));
                dbc.Parameters.Add(DAL.ObjectParameter("@dataFinal", data));

                // The store filter text and its parameter are added under the same condition, and
                // changing one without the other leaves the query and its parameters out of step.
                if (!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                    dbc.Parameters.Add(DAL.ObjectParameter("@codEmpresa", Geral.NumeroLoja));

                var dt = DAL.GetDataTable(dbc);

                if (dt.Rows.Count == 0) return;

                #endregion
                #region SQL1 - ArquivoImsCompras

                // Header record: type "1", then "C", the register number, the company name and
                // CNPJ, the movement date twice, the generation date from the clock, the layout
                // version, filler and a closing label.
                sql1 = new StringBuilder();
                sql1.Append("1");
                sql1.Append("C");

                sql1.Append(_numeroCadastro);

                sql1.Append(_parametrosGeracaoArquivos.Empresa.RazaoSocial.ToUpper().Left(30).PadRightT(30, ' '));
                sql1.Append(_parametrosGeracaoArquivos.Empresa.Cnpj.Left(14).PadRightT(14, ' '));
                sql1.Append(data.ToString("ddMMyyyy"));
                sql1.Append(data.ToString("ddMMyyyy"));
                sql1.Append(DateTime.Now.ToString("ddMMyyyy"));
                sql1.Append("1"); //Versao do Leiaute                
                sql1.Append("".PadRightT(17, ' '));
                sql1.Append("imsbrcmp1");

                #endregion
                #region SQL2 - ArquivoImsCompras

                sql2 = new StringBuilder();
                int totalregistro = dt.Rows.Count;
                int contador = 0;

                // Each detail record starts with "2" and builds fixed-width fields from the query
                // row; the literal organization, store and operation codes are the same for every
                // row.
                foreach (DataRow row in dt.Rows)
                {
                    contador++;
                    var aux = new StringBuilder();
                    aux.Append("2");
                    aux.Append("00"); //Organização dispensadora
                    aux.Append("001"); //Identificador da Loja
                    aux.Append("1");// Notas Normal - Conteúdo '1'
                    aux.Append("0"); //Tipo da Operação - Entrada '0'
                    aux.Append(row.Field<DateTime>("DataCompra").ToString("ddMMyyyy"));
                    aux.Append(row.Field<string>("CnpjFornec").ApenasNumeros().Left(14).PadRightT(14, ' '));
                    aux.Append(row.Field<string>("FlagImposto"));
                    aux.Append(row.Field<string>("NumNF").ApenasNumeros().Left(9).PadLeftT(9, '0'));
                    aux.Append(row.Field<int>("CodProduto").ToString().ApenasNumeros().Left(13).PadLeftT(13, '0'));
                    aux.Append("1"); // Apresentação padrão
                    aux.Append(Convert.ToInt32(row["Quantidade"]).ToString().Left(8).PadLeftT(8, '0'));
                    // Money values are formatted with two decimals in the current culture and then
                    // have their commas removed. Under a comma-decimal culture, 12.5 becomes
                    // "12,50", then "1250", and is then zero-padded to ten characters.
                    aux.Append(row.Field<decimal>("PrecoUnitario").ToString("0.00").Replace(",", "").PadLeftT(10, '0'));
                    aux.Append(row.Field<decimal>("AliquotaIcms").ToString("0.00").Replace(",", "").PadLeftT(4, '0'));
                    aux.Append(row.Field<decimal>("ValorIcms").ToString("0.00").Replace(",", "").PadLeftT(10, '0'));
                    aux.Append(row.Field<decimal>("PercDesconto").ToString("0.00").Replace(",", "").PadLeftT(4, '0'));
                    aux.Append(row.Field<decimal>("ValorDesconto").ToString("0.00").Replace(",", "").PadLeftT(10, '0'));
                    aux.Append("C"); //Crítica
                    sql2.Append(aux);
                    // As in the prescription file, only the last detail line has no trailing
                    // newline.
                    sql2.Append(contador.ToString() != totalregistro.ToString() ? Environment.NewLine : "");
                }
                #endregion
                #region Calculos Gerais e SQL4 - ArquivoImsCompras

                //Aqui será feito os calculos gerais e da o append no sql4  
                var totalIcms = dt.AsEnumerable().Sum(row => row.Field<decimal>("ValorIcms"));
                // Both sums are decimal, and because the query fixes ValorDesconto at 0.00,
                // totalDesconto is always zero.
                var totalDesconto = dt.AsEnumerable().Sum(row => row.Field<decimal>("ValorDesconto"));

                // Trailer record: "3", then "0", the register number, the line count, the detail
                // count, the ICMS total, the discount total, filler and a closing label.
                var sql4 = new StringBuilder();
                sql4.Append("3");
                sql4.Append("0");
                sql4.Append(_numeroCadastro);
                // The line count adds the header and the trailer to the details, so 5 detail rows
                // give 7.
                sql4.Append((dt.Rows.Count + 2).ToString().PadLeftT(8, '0'));
                sql4.Append(dt.Rows.Count.ToString().PadLeftT(10,'0'));
                sql4.Append(totalIcms.ToString("0.00").Replace(",","").PadLeftT(12,'0'));
                sql4.Append(totalDesconto.ToString("0.00").Replace(",","").PadLeftT(12,'0'));
                sql4.Append("".PadRightT(44, ' '));
                sql4.Append("imsbrcmp3");

                #endregion
                #region Append SQLs(1,2,4)

                // For register "0001" and a date in month 3, day 7, the name is "B0001M03.D07";
                // the header, details and trailer are passed in that order to
                // EstruturarArquivoFinal before saving.
                var nomeArquivo = "B" + _numeroCadastro + "M" + data.Month.ToString("00") + ".D" + data.Day.ToString("00");
                var conteudoArquivo = EstruturarArquivoFinal(sql1, sql2, sql4);

                SalvarArquivo(conteudoArquivo, nomeArquivo);

                #endregion
            }            
        }
        #endregion
        #region ArquivoImsEstoqueDiario
        private void ArquivoImsEstoqueDiario()
        {
            // The inherited flag is raised before any stock file is saved and lowered after the
            // date loop.
            _ehArquivoDeEstoqueIMS=true;
            #region SQL - ArquivoImsEstoqueDiario
            // Stock is summed per barcode and description across all ProdEstoque rows, with no
            // date or store condition.
            var sql1 = new StringBuilder();
            sql1.Append("SELECT ");
            sql1.Append("CP.CodBarra, ");
            sql1.Append("CP.DescricaoProduto, ");
            sql1.Append("Sum(PE.Quantidade) Quantidade ");
            sql1.Append("FROM ProdEstoque PE ");
            sql1.Append("INNER JOIN Produto CP ");
            sql1.Append("ON PE.CodProduto = CP.CodProduto ");
            sql1.Append("GROUP BY ");
            sql1.Append("CP.CodBarra, ");
            sql1.Append("CP.DescricaoProduto ");
            #endregion

            // The query runs once and the same rows are written for every date, so stock files for
            // different dates differ only by name.
            var dbc = DAL.ObjectCommand(sql1.ToString());
            var dt = DAL.GetDataTable(dbc);

            if (dt.Rows.Count == 0) return;

            foreach (var data in _listaDeDatas)
            {

                #region SQL1 -
                var str = new StringBuilder();
                int totalregistro = dt.Rows.Count;
                int contador = 0;

                foreach (DataRow row in dt.Rows)
                {
                    contador++;
                    // Each line starts with the current clock date as yyyyMMdd, not with the loop
                    // date.
                    str.Append(DateTime.Now.ToString("yyyyMMdd"));
                    // Here the company CNPJ is left-padded with '0', while the purchase header
                    // pads it on the right with spaces.
                    str.Append(_parametrosGeracaoArquivos.Empresa.Cnpj.PadLeftT(14, '0'));
                    str.Append(_numeroCadastro);
                    str.Append(row.Field<string>("CodBarra").ApenasLetrasNumeros().Left(13).PadLeftT(13, '0'));
                    str.Append(row.Field<string>("DescricaoProduto").ToUpper().ApenasLetrasNumeros().LimparTexto().Left(50).PadRightT(50, ' '));
                    str.Append("02");
                    // The quantity is made non-negative before padding, so a summed stock of -4 is
                    // written as "000000000000000004".
                    str.Append(Math.Abs(Convert.ToInt32(row["Quantidade"])).ToString().ApenasLetrasNumeros().PadLeftT(18, '0'));
                    str.Append(contador.ToString() != totalregistro.ToString() ? Environment.NewLine : ""); 
                } 
                #endregion

                #region Append SQLs(1)

                // The name follows the purchase pattern with the prefix "S", for example
                // "S0001M03.D07".
                var nomeArquivo = "S" + _numeroCadastro + "M" + data.Month.ToString("00") + ".D" + data.Day.ToString("00");
                var conteudoArquivo = new StringBuilder();
                conteudoArquivo.Append(str);

                SalvarArquivo(conteudoArquivo, nomeArquivo);

                #endregion
            }

            _ehArquivoDeEstoqueIMS = false;
        }
        #endregion
        #region ArquivoImsVendas
        private void ArquivoImsVendas()
        {
            ArquivoImsVendaClientes();
            ArquivoImsVendaCadProdutos();
            ArquivoImsVendaItens();
            // The zip step is called only after the client, product and item files have been
            // generated.
            CriarArquivoZipIms();
        }
        #endregion
        #region ArquivoImsVendaClientes
        private void ArquivoImsVendaClientes()
        {
            // These names go with _numeroCadastro to the inherited CadastroEmpresas, which the
            // CloseUp generator also calls with its own names.
            var nomeArquivo1 = "imsbrcli1";
            var nomeArquivo2 = "imsbrcli3";

            (this as GeracaoArquivosImsCloseUp).CadastroEmpresas(_numeroCadastro, nomeArquivo1, nomeArquivo2);
        }
        #endregion
        #region ArquivoImsVendaCadProdutos
        private void ArquivoImsVendaCadProdutos()
        {
            // The inherited CadastroProdutos receives these names together with the register
            // number.
            var nomeArquivo1 = "imsbrpro7";
            var nomeArquivo2 = "imsbrpro9";

            (this as GeracaoArquivosImsCloseUp).CadastroProdutos(_numeroCadastro, nomeArquivo1, nomeArquivo2);
        }
        #endregion
        #region ArquivoImsVendaItens
        private void ArquivoImsVendaItens()
        {
            // The inherited VendaResumoItens receives these names together with the register
            // number.
            var nomeArquivo1 = "imsbrven4";
            var nomeArquivo2 = "imsbrven6";

            (this as GeracaoArquivosImsCloseUp).VendaResumoItens(_numeroCadastro, nomeArquivo1, nomeArquivo2);
        }
        #endregion
        #region DefinirNumeroCadastroIms
        /// <summary>
        /// Métodos responsável por definir o número do cadastro 
        /// informado pelo usuário.
        /// </summary>
        private void DefinirNumeroCadastroIms()
        {
            // Follows the same rule as the CloseUp generator but reads IMSNumCad: an empty value
            // gives "0001", and "7" gives "0007".
            _numeroCadastro = DalviZa.Util.ConfiguracaoGeral.IMSNumCad.Length == 0 ? "0001" : DalviZa.Util.ConfiguracaoGeral.IMSNumCad.PadLeftT(4, '0');
        }
        #endregion
        #endregion
    }

}
