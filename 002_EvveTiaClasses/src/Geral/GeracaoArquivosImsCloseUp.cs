/*
 * Builds fixed-width text files for a pharmaceutical audit export, writing one file per day in the
 * requested date range under a folder chosen by the audit company and file type in the parameters.
 * The constructor stores the cleaned parameters, expands the inclusive date range into
 * _listaDeDatas and empties the output folder. CadastroEmpresas, CadastroProdutos and
 * VendaResumoItens then each query the database and, for every date, format a header, a body and a
 * footer, join them in EstruturarArquivoFinal and write them with SalvarArquivo.
 * CriarArquivoZipIms can later pack the identification subfolder into one zip and delete it.
 * ListaDeExportacaoIMS returns prescription rows for the whole range instead of per day.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.IO;
using System.IO.Compression;
using DalviZa;
using EvveTia.Classes.Config;
using EvveTia.Classes.AcessoDados;
using DalviZa.Util;
using DalviZa.Db;
namespace EvveTia.Classes.Geral
{
    public class GeracaoArquivosImsCloseUp
    {
        /// <summary>
        /// One entry per calendar day from DataInicial to DataFinal inclusive. Every file-writing
        /// method loops over it, so an empty list produces no files.
        /// </summary>
        protected List<DateTime> _listaDeDatas;
        /// <summary>
        /// Prefix of the name built by DefinirDiretorioArquivosIms. That name is used both for the
        /// identification subfolder and for the zip file name.
        /// </summary>
        protected string _numeroCadastro;
        protected ParametrosGeracaoArquivosAuditoriaFarmaceutica _parametrosGeracaoArquivos;
        /// <summary>
        /// When true, IdentificacaoArquivo returns an empty string, so files go straight into
        /// DiretorioArquivos and not into the identification subfolder.
        /// </summary>
        protected bool _ehArquivoDeEstoqueIMS  = false;


        /// <summary>
        /// DefinirParametros must run first, because DiretorioArquivos reads
        /// _parametrosGeracaoArquivos. The delete that follows removes the output folder
        /// recursively, including any files left from an earlier run; DiretorioArquivos has just
        /// created it if it was missing. Later calls to DiretorioArquivos create it again when
        /// needed.
        /// </summary>
        public GeracaoArquivosImsCloseUp(ParametrosGeracaoArquivosAuditoriaFarmaceutica parametros)
        {
            DefinirParametros(parametros);
            Directory.Delete(DiretorioArquivos(), true);
        }

        /// <summary>
        /// Combines the configured root with the descriptions of the company and file-type enums
        /// and with NomePadraoDiretorio. It creates the folder on every call in which it is
        /// missing, so callers never need to create it themselves.
        /// </summary>
        public string DiretorioArquivos()
        {
            string diretorio = Path.Combine(DefinirDiretorioParaSalvarArquivos(),
                                Extension.GetEnumDescription(_parametrosGeracaoArquivos.EmpresaAuditoriaFarmaceutica),
                                Extension.GetEnumDescription(_parametrosGeracaoArquivos.TipoArquivosAuditoriaFinanceira),
                                NomePadraoDiretorio());
            if (!Directory.Exists(diretorio)) {
                Directory.CreateDirectory(diretorio);
            }
            return diretorio;
        }   

        /// <summary>
        /// Writes one company-registration file per date. The same company rows are repeated in
        /// each file, because the query does not depend on the date. When no rows are found, the
        /// method returns before writing anything.
        /// </summary>
        protected internal void CadastroEmpresas(string numeroCadIms, string controleInternoCab, string controleInternoRod)
        {
            var sqlEmprFornecedora = new StringBuilder();
            sqlEmprFornecedora.Append("Select ");
            sqlEmprFornecedora.Append("EM.CodEmpresa,Isnull(EM.NomeFant,'') as NomeFantasia,Isnull(EM.RazaoSocial,'') as RazaoSocial,");
            sqlEmprFornecedora.Append("Isnull(EM.Endereco,'') as Endereco,Isnull(EM.Bairro,'') as Bairro, ");
            sqlEmprFornecedora.Append("EM.CodCidade,EM.CEP,Isnull(EM.Cnpj,'')Cnpj, ");
            sqlEmprFornecedora.Append("Isnull(EM.Telefone,'') as TelFixo,'' as DataCadastro,");
            sqlEmprFornecedora.Append("CI.UF,'' as Observacao,");
            sqlEmprFornecedora.Append("Isnull(mail.Endereco,'') as Email, ");
            sqlEmprFornecedora.Append("Isnull(CI.Nome,'') as NomeCidade, ");
            // TipoDoc is '1' when the stored Cnpj has exactly 14 characters and '2' otherwise,
            // including empty values.
            sqlEmprFornecedora.Append("Case When Isnull(Len(EM.Cnpj),'') = 14 Then '1' Else '2' End TipoDoc ");
            sqlEmprFornecedora.Append("From EmpresaNf EM ");
            // The inner join with Cidades leaves out companies whose CodCidade has no matching
            // CodMunicipio. The left join keeps companies that have no email.
            sqlEmprFornecedora.Append("Inner Join Cidades CI ");
            sqlEmprFornecedora.Append("On EM.CodCidade = CI.CodMunicipio ");
            sqlEmprFornecedora.Append("Left Join Email mail ");
            sqlEmprFornecedora.Append("On EM.IdEmail = mail.Id ");
            // Without the all-stores option, the query is limited to the current store in
            // Geral.NumeroLoja. The parameter is added only in that case, so the SQL text and the
            // parameter list always agree.
            if (!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                sqlEmprFornecedora.Append(" WHERE EM.CodEmpresa = @numeroLoja ");
                var objEmprFor = DAL.ObjectCommand(sqlEmprFornecedora.ToString());
                if (!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                    objEmprFor.Parameters.Add(DAL.ObjectParameter("@numeroLoja", Geral.NumeroLoja));
                DataTable dtEmprFornecedora = DAL.GetDataTable(objEmprFor);
                if (dtEmprFornecedora.Rows.Count == 0)
                    return;

            foreach (DateTime data in _listaDeDatas)
            {
                var sbCabecalho = new StringBuilder();
                var sbCorpo = new StringBuilder();
                var sbRodap = new StringBuilder();
                // Header record type '1' followed by '0'. The company name and CNPJ are cut or
                // padded to 30 and 14 characters, and the period start and end are both the
                // current day in ddMMyyyy, followed by today's generation date.
                sbCabecalho.Append("1");
                sbCabecalho.Append("0");
                sbCabecalho.Append(numeroCadIms);
                sbCabecalho.Append(_parametrosGeracaoArquivos.Empresa.RazaoSocial.ToUpper().Left(30).PadRightT(30, ' '));
                sbCabecalho.Append(_parametrosGeracaoArquivos.Empresa.Cnpj.Left(14).PadRightT(14, ' '));
                sbCabecalho.Append(data.ToString("ddMMyyyy"));
                sbCabecalho.Append(data.ToString("ddMMyyyy"));
                sbCabecalho.Append(DateTime.Now.ToString("ddMMyyyy"));
                sbCabecalho.Append("1");
                sbCabecalho.Append(new string(' ', 271));
                sbCabecalho.Append(controleInternoCab);

                var qtdTotalRegistros = dtEmprFornecedora.Rows.Count;
                // Counts records written so far, so that a line break is added after every record
                // except the last. This keeps the body from ending with an empty line.
                var qtdRegistroCorpo = 0;
                foreach (DataRow item in dtEmprFornecedora.Rows)
                {
                    qtdRegistroCorpo++;
                    sbCorpo.Append("2");
                    // The company code is written as digits, left-padded with zeros to 14
                    // characters. For example, code 7 becomes thirteen zeros followed by 7.
                    sbCorpo.Append(item.Field<int>("CodEmpresa").ToString().ApenasNumeros().LimparTexto().PadLeftT(14, '0'));
                    sbCorpo.Append(item["Cnpj"] == DBNull.Value ? "0".PadLeftT(14, '0') : item.Field<string>("Cnpj").ApenasNumeros().LimparTexto().PadLeftT(14, '0'));
                    sbCorpo.Append(item.Field<string>("TipoDoc"));
                    // Text fields are uppercased and reduced to letters and digits, then cut to
                    // their width and right-padded with spaces. Null values become all spaces of
                    // the same width, so every record keeps a fixed length.
                    sbCorpo.Append(item["NomeFantasia"] == DBNull.Value ? "".PadRightT(40, ' ') : item.Field<string>("NomeFantasia").ToUpper().ApenasLetrasNumeros().LimparTexto().Left(40).PadRightT(40, ' '));
                    sbCorpo.Append(item["RazaoSocial"] == DBNull.Value ? "".PadRightT(40, ' ') : item.Field<string>("RazaoSocial").ToUpper().ApenasLetrasNumeros().LimparTexto().Left(40).PadRightT(40, ' '));
                    sbCorpo.Append("1");
                    sbCorpo.Append(item["Endereco"] == DBNull.Value ? "".PadRightT(70, ' ') : item.Field<string>("Endereco").ToUpper().ApenasLetrasNumeros().LimparTexto().Left(70).PadRightT(70, ' '));
                    sbCorpo.Append(new string(' ', 20));
                    // The CEP is left-padded with zeros to 8 digits. A missing value becomes 8
                    // spaces.
                    sbCorpo.Append(item["Cep"] == DBNull.Value ? "".PadRightT(8, ' ') : item.Field<string>("Cep").ApenasNumeros().Left(8).PadLeftT(8, '0'));
                    sbCorpo.Append(item["NomeCidade"] == DBNull.Value ? "".PadRightT(30, ' ') : item.Field<string>("NomeCidade").ToUpper().ApenasLetrasNumeros().LimparTexto().Left(30).PadRightT(30, ' '));
                    sbCorpo.Append(item["UF"] == DBNull.Value ? "".PadRightT(2, ' ') : item.Field<string>("UF"));
                    sbCorpo.Append(item["TelFixo"] == DBNull.Value ? "".PadRightT(20, ' ') : item.Field<string>("TelFixo").ToUpper().ApenasNumeros().Left(20).PadRightT(20, ' '));
                    sbCorpo.Append(new string(' ', 20));
                    sbCorpo.Append(item["DataCadastro"].ToString().PadRightT(8, ' '));
                    sbCorpo.Append(item["Email"] == DBNull.Value ? "".PadRightT(35, ' ') : item.Field<string>("Email").ToUpper().ApenasLetrasNumeros().Left(35).PadRightT(35, ' '));


                    sbCorpo.Append(new string(' ', 25));
                    sbCorpo.Append(new string(' ', 5));
                    // 'C' closes each company body record.
                    sbCorpo.Append("C");
                    sbCorpo.Append(qtdRegistroCorpo.ToString() != qtdTotalRegistros.ToString() ? Environment.NewLine : "");
                }

                sbRodap.Append("3");
                sbRodap.Append("0");
                sbRodap.Append(numeroCadIms);
                // The footer count includes the header and the footer. With 3 companies it reads
                // 00000005.
                sbRodap.Append((dtEmprFornecedora.Rows.Count + 2).ToString().PadLeftT(8, '0'));
                sbRodap.Append(new string(' ', 332));
                sbRodap.Append(controleInternoRod);


                var sbFile = EstruturarArquivoFinal(sbCabecalho, sbCorpo, sbRodap);
                // File names follow a letter, the registration number, 'M' plus the two-digit
                // month, and '.D' plus the two-digit day. Number 123 with month 3 and day 5 gives
                // C123M03.D05.
                var nomeArquivo = "C" + numeroCadIms + "M" + data.Month.ToString("00") + ".D" + data.Day.ToString("00");
                SalvarArquivo(sbFile, nomeArquivo);
            }
        }

        /// <summary>
        /// Writes one product-registration file per date, covering every product with no store
        /// filter. The same product rows are repeated in each daily file.
        /// </summary>
        protected internal void CadastroProdutos(string numeroCadastro, string controleInternoCab, string controleInternoRod)
        {
            var sqlCadProdutos = new StringBuilder();
            sqlCadProdutos.Append("Select Distinct ");
            sqlCadProdutos.Append("CP.CodProduto, ");
            sqlCadProdutos.Append("CP.CodBarra, ");
            sqlCadProdutos.Append("CP.DescricaoProduto, ");
            sqlCadProdutos.Append("CP.CodNcm, ");
            sqlCadProdutos.Append("Isnull(CF.RazaoSocial,'') NomeFabricante, ");
            sqlCadProdutos.Append("CP.DataCadastro, ");
            // The factory price is the highest PrecoFabrica recorded for the product, or 0 when
            // there is no price row.
            sqlCadProdutos.Append("Isnull((Select Max(PrecoFabrica) From SoldarenNew..ProdPreco PP Where PP.CodProduto = CP.CodProduto), 0)  PrecoFabrica ");
            sqlCadProdutos.Append("From SoldarenNew..Produto CP ");
            sqlCadProdutos.Append("Left Join SoldarenNew..ProdFabricante CF ");
            sqlCadProdutos.Append("ON CP.CodFabricante = CF.CodFabricante ");
            var objCadProd = DAL.ObjectCommand(sqlCadProdutos.ToString());
            DataTable dtCadProdutos = DAL.GetDataTable(objCadProd);

            if (dtCadProdutos.Rows.Count == 0)
                return;



            foreach (DateTime data in _listaDeDatas)
            {
                var sbCabecalho = new StringBuilder();
                sbCabecalho.Append("7");
                sbCabecalho.Append("0");
                sbCabecalho.Append(numeroCadastro);
                sbCabecalho.Append(_parametrosGeracaoArquivos.Empresa.RazaoSocial.ToUpper().Left(30).PadRightT(30, ' '));
                sbCabecalho.Append(_parametrosGeracaoArquivos.Empresa.Cnpj.Left(14).PadRightT(14, ' '));
                sbCabecalho.Append(data.ToString("ddMMyyyy"));
                sbCabecalho.Append(data.ToString("ddMMyyyy"));
                sbCabecalho.Append(DateTime.Now.ToString("ddMMyyyy"));
                sbCabecalho.Append("1");
                // This header pads with 118 spaces, where the company header uses 271. The footer
                // below likewise uses 179 spaces instead of 332.
                sbCabecalho.Append(new string(' ', 118));
                sbCabecalho.Append(controleInternoCab);

                var qtdTotalRegistros = dtCadProdutos.Rows.Count;
                var qtdRegistroCorpo = 0;

                var sbCorpo = new StringBuilder();
                foreach (DataRow item in dtCadProdutos.Rows)
                {
                    qtdRegistroCorpo++;
                    // Products with no registration date get today's date in the record.
                    DateTime dtCadFabrica = item["DataCadastro"] == DBNull.Value ? DateTime.Now : Convert.ToDateTime(item["DataCadastro"]);
                    sbCorpo.Append("8");
                    sbCorpo.Append(" ");
                    sbCorpo.Append("0");
                    // The product code is left-padded with zeros to 13 digits. The barcode after
                    // it is cut to 13 digits and padded the same way.
                    sbCorpo.Append(item.Field<int>("CodProduto").ToString().ApenasNumeros().LimparTexto().PadLeftT(13, '0'));
                    sbCorpo.Append("0");
                    sbCorpo.Append(item.Field<string>("CodBarra").Trim().ApenasNumeros().LimparTexto().Left(13).Left(13).PadLeftT(13, '0'));
                    sbCorpo.Append("1");
                    sbCorpo.Append(item.Field<string>("DescricaoProduto").ToUpper().Trim().ApenasLetrasNumeros().LimparTexto().Left(70).PadRightT(70, ' '));
                    sbCorpo.Append(new string(' ', 8));
                    sbCorpo.Append(item.Field<string>("NomeFabricante").ToUpper().ApenasLetrasNumeros().LimparTexto().Left(40).PadRightT(40, ' '));
                    // ToString uses the current culture, so under a comma-separator culture 12.5
                    // becomes 12,50, then 1250, then 000001250 after padding to 9.
                    sbCorpo.Append(item.Field<decimal>("PrecoFabrica").ToString("0.00").Replace(",", "").PadLeftT(9, '0'));
                    sbCorpo.Append(new string(' ', 20));
                    // The NCM code is cut to 15 characters and left-padded with zeros.
                    sbCorpo.Append(item.Field<string>("CodNcm").Left(15).PadLeftT(15, '0'));
                    sbCorpo.Append(dtCadFabrica.ToString("ddMMyyyy"));
                    // 'P' closes each product body record.
                    sbCorpo.Append("P");
                    sbCorpo.Append(qtdRegistroCorpo.ToString() != qtdTotalRegistros.ToString() ? Environment.NewLine : string.Empty);
                }

                var sbRodap = new StringBuilder();
                sbRodap.Append("9");
                sbRodap.Append("0");
                sbRodap.Append(numeroCadastro);
                // As in the other files, the count adds 2 for the header and footer lines.
                sbRodap.Append((dtCadProdutos.Rows.Count + 2).ToString().PadLeftT(8, '0'));
                sbRodap.Append(new string(' ', 179));
                sbRodap.Append(controleInternoRod);
                var sbFile = EstruturarArquivoFinal(sbCabecalho, sbCorpo, sbRodap);
                var nomeArquivo = "P" + numeroCadastro + "M" + data.Month.ToString("00") + ".D" + data.Day.ToString("00");
                SalvarArquivo(sbFile, nomeArquivo);
            }
        }

        /// <summary>
        /// Writes one sales-summary file per date, running the grouped sales query once for each
        /// day. Days with no sales produce no file.
        /// </summary>
        protected internal void VendaResumoItens(string numeroCadastroEmpresa, string controleInternoCab, string controleInternoRod)
        {
            foreach (DateTime data in _listaDeDatas)
            {
                var sbCabecalho = new StringBuilder();
                var sbCorpo = new StringBuilder();
                var sbRodap = new StringBuilder();

                var sbVendaResumo = new StringBuilder();
                sbVendaResumo.Append("Select Tmp.* ");
                sbVendaResumo.Append("From ( ");
                sbVendaResumo.Append(SqlVendaResumoItens());
                sbVendaResumo.Append(")Tmp ");

                var objVendaRes = DAL.ObjectCommand(sbVendaResumo.ToString());
                // Both bounds are the same date, so each query covers exactly one day.
                objVendaRes.Parameters.Add(DAL.ObjectParameter("@dataInicial", data.Date));
                objVendaRes.Parameters.Add(DAL.ObjectParameter("@dataFinal", data.Date));
                // The @numeroLoja parameter is added only when SqlBaseConsulta has placed the
                // store filter in the SQL.
                if (!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                    objVendaRes.Parameters.Add(DAL.ObjectParameter("@numeroLoja", Geral.NumeroLoja));
                DataTable dtVendaResumo = DAL.GetDataTable(objVendaRes);
                if (dtVendaResumo.Rows.Count == 0)
                    continue;

                sbCabecalho.Append("4");
                sbCabecalho.Append("0");
                sbCabecalho.Append(numeroCadastroEmpresa);
                sbCabecalho.Append(data.ToString("ddMMyyyy"));
                sbCabecalho.Append(data.ToString("ddMMyyyy"));
                sbCabecalho.Append(DateTime.Now.ToString("ddMMyyyy"));
                // Unlike the registration headers, this header has no company name or CNPJ, and it
                // ends with 'D' and 3 spaces before the control field.
                sbCabecalho.Append("D");
                sbCabecalho.Append(new string(' ', 3));
                sbCabecalho.Append(controleInternoCab);

                var qtdTotalRegistros = dtVendaResumo.Rows.Count;
                var qtdRegistroCorpo = 0;
                foreach (DataRow item in dtVendaResumo.Rows)
                {
                    qtdRegistroCorpo++;
                    sbCorpo.Append("5");
                    // The day of the sale is written as two digits, taken from the DiaVenda column
                    // of the grouped query.
                    sbCorpo.Append(item.Field<int>("DiaVenda").ToString("00"));
                    sbCorpo.Append(item.Field<int>("CodEmpresa").ToString().ApenasNumeros().LimparTexto().Left(14).PadLeftT(14, '0'));
                    sbCorpo.Append("1");
                    sbCorpo.Append("0");
                    sbCorpo.Append(item.Field<int>("CodProduto").ToString().ApenasNumeros().LimparTexto().Left(13).PadLeftT(13, '0'));
                    sbCorpo.Append("1");
                    // TipoMov is 'N' or 'D' as set in SqlBaseConsulta.
                    sbCorpo.Append(item.Field<string>("TipoMov"));
                    // The summed quantity is converted to an integer and written as 8 zero-padded
                    // digits. For example, 25 becomes 00000025.
                    sbCorpo.Append(Convert.ToInt32(item["Quantidade"]).ToString("00000000").ApenasNumeros().PadLeftT(8, '0'));
                    sbCorpo.Append("V");
                    sbCorpo.Append(qtdRegistroCorpo.ToString() != qtdTotalRegistros.ToString() ? Environment.NewLine : "");
                }

                // Totals the quantities of 'D' rows into somaNormal and of 'N' rows into
                // somaDevolucao.
                var somaNormal = Convert.ToInt32(dtVendaResumo.AsEnumerable().Where(row => row.Field<string>("TipoMov") == "D").Sum(row => row.Field<decimal>("Quantidade")));
                var somaDevolucao = Convert.ToInt32(dtVendaResumo.AsEnumerable().Where(row => row.Field<string>("TipoMov") == "N")
                  .Sum(row => row.Field<decimal>("Quantidade")));

                sbRodap.Append("6");
                sbRodap.Append("0");
                sbRodap.Append(numeroCadastroEmpresa);
                sbRodap.Append((dtVendaResumo.Rows.Count + 2).ToString().PadLeftT(8, '0'));
                // The footer writes somaDevolucao before somaNormal, each zero-padded to 10
                // digits.
                sbRodap.Append(somaDevolucao.ToString().PadLeftT(10, '0'));
                sbRodap.Append(somaNormal.ToString().PadLeftT(10, '0'));
                sbRodap.Append(controleInternoRod);

                var sbFile = EstruturarArquivoFinal(sbCabecalho, sbCorpo, sbRodap);
                var nomeArquivo = "V" + numeroCadastroEmpresa + "M" + data.Month.ToString("00") + ".D" + data.Day.ToString("00");
                SalvarArquivo(sbFile, nomeArquivo);
            }
        }

        /// <summary>
        /// Returns, in one table, prescription items from two sources for the whole parameter
        /// range, not per day. Prescriber councils are mapped to letters: CRM to M, CRMV to V, CRO
        /// to D, and anything else to M.
        /// </summary>
        protected DataTable ListaDeExportacaoIMS()
        {
            var sql = new StringBuilder();
            // Sets day-month-year date parsing for the session before the query runs.
            sql.Append("Set DateFormat dmy ");
            sql.Append("Select RI.CodEmpresa,EP.Cnpj CnpjCliente,RC.RegistroPresc, ");
            sql.Append("case ");
            sql.Append("  when RC.ConselhoPresc = 'CRM' then 'M' ");
            sql.Append("  when RC.ConselhoPresc = 'CRMV' then 'V' ");
            sql.Append("  when RC.ConselhoPresc = 'CRO' then 'D' ");
            sql.Append("  else 'M' ");
            sql.Append("End TipoPrescritor, ");
            sql.Append("RC.UfPresc, ");
            sql.Append("EP.Cnpj CnpjProv,CP.CodBarra, ");
            sql.Append("Cast(RI.Quantidade as Int)Quantidade, ");
            sql.Append("RC.DataPresc,RC.NumLanc,RC.DATALANC,substring(CP.descricaoProduto,0,50) as DescricaoProduto,substring(PF.NomeFantasia,0,50) as NomeLab,RC.CodVendedor ");
            sql.Append(",RI.TipoProd ");
            sql.Append("From SNGPC..RecImsCab RC ");
            sql.Append("Inner Join SNGPC..RecImsItens RI ");
            sql.Append("On RC.NumLanc = RI.NumLanc ");
            sql.Append("And RC.CodEmpresa = RI.CodEmpresa ");
            sql.Append("Inner Join SoldarenNew..EmpresaNf EP ");
            sql.Append("On RC.CodEmpresa = EP.CodEmpresa ");
            sql.Append("Inner Join SoldarenNew..Produto CP ");
            sql.Append("On RI.CodProduto = CP.CodProduto ");
            sql.Append("left Join SoldarenNew..ProdFabricante PF ");
            sql.Append("On PF.CodFabricante = CP.CodFabricante ");
            sql.Append("Where RC.DATALANC Between @dataInicial And @dataFinal ");
            // With the CRM-only option, each branch of the union gets its own filter. Both
            // branches therefore keep only CRM prescribers.
            sql.Append(_parametrosGeracaoArquivos.ApenasPrescritoresComCRM ? " AND RC.ConselhoPresc LIKE 'CRM'" : string.Empty);
            sql.Append("Union All ");
            // The second source reads SNGPC prescriptions joined to movements with Tipo_Mov 2. Its
            // column names are aliased to match the first branch, as UNION ALL requires matching
            // column positions.
            sql.Append("Select RC.LOJA_REC, ");
            sql.Append("EP.Cnpj CnpjCliente, ");
            sql.Append("PR.Registro_Presc RegistroPresc,  ");
            sql.Append("case ");
            sql.Append("  when PR.Conselho_Presc = 'CRM' then 'M' ");
            sql.Append("  when PR.Conselho_Presc = 'CRMV' then 'V' ");
            sql.Append("  when PR.Conselho_Presc = 'CRO' then 'D' ");
            sql.Append("  else 'M' ");
            sql.Append("End TipoPrescritor, ");
            sql.Append("PR.Uf_Presc UfPresc, ");
            sql.Append("EP.Cnpj CnpjProv, ");
            sql.Append("PD.CodBarra, ");
            sql.Append("Cast(RI.Quantidade_Mov as Int)Quantidade, ");
            sql.Append("cast(RC.Data_Rec as Date) DataPresc, ");
            sql.Append("RC.ID_Rec NumLanc,cast(RI.Data_Mov as Date) DataLanc,substring(PD.descricaoProduto,0,50) as DescricaoProduto,substring(PF.NomeFantasia,0,50) as NomeLab, ");
            sql.Append("RC.CodVendedor_rec as CodVendedor ");
            // Rows from this source are always marked with TipoProd 'M'.
            sql.Append(",'M' as TipoProd ");
            sql.Append("From SNGPC..Receitas RC ");
            sql.Append("Inner Join SNGPC..Prescritores PR ");
            sql.Append("On RC.Prescritor_Rec = PR.Id_Presc ");
            sql.Append("Inner Join SNGPC..Movimentacoes RI ");
            sql.Append("On RC.Id_Rec = RI.NumDocumento_Mov ");
            sql.Append("And RC.Loja_Rec = RI.Loja_Mov ");
            sql.Append("And RI.Tipo_Mov = 2 ");
            sql.Append("Inner Join SoldarenNew..Produto PD ");
            sql.Append("On RI.CodProd_Mov = PD.CodProduto ");
            sql.Append("Inner Join SoldarenNew..EmpresaNf EP ");
            sql.Append("On RC.Loja_Rec = EP.CodEmpresa ");
            sql.Append("left Join SoldarenNew..ProdFabricante PF ");
            sql.Append("On PF.CodFabricante = PD.CodFabricante ");
            sql.Append("Where cast(RI.Data_Mov as Date) Between @dataInicial And @dataFinal ");
            sql.Append(_parametrosGeracaoArquivos.ApenasPrescritoresComCRM ? " AND PR.Conselho_Presc LIKE 'CRM'" : string.Empty);

            var objLista = DAL.ObjectCommand(sql.ToString());
            objLista.Parameters.Add(DAL.ObjectParameter("@dataInicial", _parametrosGeracaoArquivos.DataInicial.Date));
            objLista.Parameters.Add(DAL.ObjectParameter("@dataFinal", _parametrosGeracaoArquivos.DataFinal.Date));
            return DAL.GetDataTable(objLista);
        }

        /// <summary>
        /// Joins header, body and footer with a line break between each part. The body already has
        /// line breaks between its records and none at the end, so no blank lines appear.
        /// </summary>
        protected StringBuilder EstruturarArquivoFinal(StringBuilder cabecalho, StringBuilder corpo, StringBuilder Rodape)
        {
            StringBuilder sbArquivo = new StringBuilder();
            sbArquivo.Append(cabecalho);
            sbArquivo.Append(Environment.NewLine);
            sbArquivo.Append(corpo);
            sbArquivo.Append(Environment.NewLine);
            sbArquivo.Append(Rodape);
            return sbArquivo;
        }

        /// <summary>
        /// Zips the identification subfolder into its parent folder, naming the zip from
        /// DefinirDiretorioArquivosIms, then deletes the subfolder. The zip must be created before
        /// the delete, or there is nothing left to pack. When IdentificacaoArquivo is empty, the
        /// whole DiretorioArquivos folder is zipped and then removed.
        /// </summary>
        protected void CriarArquivoZipIms()
        {
            ZipFile.CreateFromDirectory(Path.Combine(DiretorioArquivos(), IdentificacaoArquivo()), DefinirDiretorioArquivoZip() + "\\" + DefinirDiretorioArquivosIms() + ".zip");
            System.IO.Directory.Delete(Path.Combine(DiretorioArquivos(), IdentificacaoArquivo()), true);
        }

        protected void SalvarArquivo(StringBuilder sbFile, string nomeArquivo)
        {
            // Writes the text as UTF-8 and overwrites any file with the same name.
            File.WriteAllText(DiretorioParaSalvarArquivos(nomeArquivo), sbFile.ToString(), Encoding.UTF8);
        }

        /// <summary>
        /// Ensures the identification subfolder exists and returns the full path for the file
        /// inside it. When IdentificacaoArquivo is empty, this is DiretorioArquivos itself.
        /// </summary>
        private string DiretorioParaSalvarArquivos(string nomeArquivo)
        {
            string diretorioIdentificacao = Path.Combine(DiretorioArquivos(), IdentificacaoArquivo());
            if (Directory.Exists(diretorioIdentificacao))
            {
                return Path.Combine(diretorioIdentificacao, nomeArquivo);
            }
            else
            {
                Directory.CreateDirectory(diretorioIdentificacao);
                return Path.Combine(diretorioIdentificacao, nomeArquivo);
            }

        }

        /// <summary>
        /// Order matters here. The dates come from the raw parameters, and the name and CNPJ are
        /// cleaned before the object is stored.
        /// </summary>
        private void DefinirParametros(ParametrosGeracaoArquivosAuditoriaFarmaceutica parametros)
        {
            _listaDeDatas = GerarListaDeDatas(parametros.DataInicial, parametros.DataFinal);
            LimparDadosRazaoSocialECnpjEmpresa(parametros);
            _parametrosGeracaoArquivos = parametros;
        }

        /// <summary>
        /// Changes the caller's Empresa object in place, keeping only letters and digits in the
        /// name and only digits in the CNPJ.
        /// </summary>
        private void LimparDadosRazaoSocialECnpjEmpresa(ParametrosGeracaoArquivosAuditoriaFarmaceutica parametros)
        {
            parametros.Empresa.RazaoSocial = parametros.Empresa.RazaoSocial.ApenasLetrasNumeros().LimparTexto();
            parametros.Empresa.Cnpj = parametros.Empresa.Cnpj.ApenasNumeros().LimparTexto();
        }

        /// <summary>
        /// One company value selects its own root folder, and every other value uses the
        /// DiretorioArquivosCloseUp settings.
        /// </summary>
        private string DefinirDiretorioParaSalvarArquivos()
        {
            if (_parametrosGeracaoArquivos.EmpresaAuditoriaFarmaceutica == EnumEmpresasAuditoriaFarmaceutica.IMS)
            {
                return DiretorioArquivosIms();
            }
            return DiretorioArquivosCloseUp();
        }

        private string DiretorioArquivosCloseUp()
        {
            if (_parametrosGeracaoArquivos.TipoArquivosAuditoriaFinanceira == EnumTipoDeArquivosAuditoriaFinanceira.MOVIMENTACAO)
            {
                // An empty configuration value falls back to the process's current working
                // directory.
                return string.IsNullOrEmpty(ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_CLOSEUP) ? Directory.GetCurrentDirectory() : ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_CLOSEUP;
            }
            return string.IsNullOrEmpty(ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_RECEITAS_CLOSEUP) ? Directory.GetCurrentDirectory() : ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_RECEITAS_CLOSEUP;
        }

        private string DiretorioArquivosIms()
        {
            if (_parametrosGeracaoArquivos.TipoArquivosAuditoriaFinanceira == EnumTipoDeArquivosAuditoriaFinanceira.MOVIMENTACAO)
            {
                return string.IsNullOrEmpty(ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_IMS) ? Directory.GetCurrentDirectory() : ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_MOVIMENTACOES_IMS;
            }
            return string.IsNullOrEmpty(ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_RECEITAS_IMS) ? Directory.GetCurrentDirectory() : ConfiguracaoGeral.W_DIRETORIO_ARQUIVOS_RECEITAS_IMS;
        }

        /// <summary>
        /// Sums quantities per day, product, company and movement type over the union built by
        /// SqlBaseConsulta. CodEmpresa is cast to int because the callers read it with
        /// Field&lt;int&gt;.
        /// </summary>
        private StringBuilder SqlVendaResumoItens()
        {
            var sbResumoItens = new StringBuilder();
            sbResumoItens.Append("Select ");
            sbResumoItens.Append("DiaVenda,");
            sbResumoItens.Append("CodProduto,");
            sbResumoItens.Append("cast(CodEmpresa as int) CodEmpresa,");
            sbResumoItens.Append("Sum(Quantidade) Quantidade, ");
            sbResumoItens.Append("TipoMov ");
            sbResumoItens.Append("From ");
            sbResumoItens.Append("( ");
            sbResumoItens.Append(SqlBaseConsulta());
            sbResumoItens.Append(")Venda ");
            sbResumoItens.Append("Group By ");
            sbResumoItens.Append("CodProduto,");
            sbResumoItens.Append("DiaVenda,");
            sbResumoItens.Append("CodProduto,");
            sbResumoItens.Append("CodEmpresa, ");
            sbResumoItens.Append("TipoMov ");
            return sbResumoItens;
        }

        /// <summary>
        /// Combines finished fiscal coupons, always typed 'N', with finished outgoing invoices of
        /// operation natures 1, 5 and 3. Natures 1 and 5 become 'N', and 3 becomes 'D'.
        /// </summary>
        private StringBuilder SqlBaseConsulta()
        {
            var sql = new StringBuilder();
            sql.Append("  Select ");
            sql.Append("  Day(NI.DataHora_Cf) DiaVenda,");
            sql.Append("  NI.CodProduto_Cf CodProduto,");
            sql.Append("  CodEmpresa_cf CodEmpresa,");
            sql.Append("  NI.Quantidade_Cf Quantidade, ");
            sql.Append("  'N' TipoMov ");
            sql.Append("  From Caixa..Cupomfiscal NI ");
            sql.Append("  Where Cast(DataHora_Cf as Date) Between @dataInicial And @dataFinal ");
            // The store filter is added to both branches only when not generating for all stores,
            // matching the parameter added in VendaResumoItens.
            if(!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                sql.Append(" And CodEmpresa_cf = @numeroLoja ");
            sql.Append("  And NI.Status_Cf = 'F' ");
            sql.Append("  UNION ALL ");
            sql.Append("  Select ");
            sql.Append("  Day(NC.DataEmissao) DiaVenda,");
            sql.Append("  NI.CodProduto,");
            sql.Append("  NC.CodEmpresa,");
            sql.Append("  NI.Quantidade, ");
            sql.Append("  Case When NC.CodNatOper in(1,5) then 'N' else 'D' End TipoMov ");
            sql.Append("  From SoldarenNew..NfSaidaCab NC ");
            sql.Append("  Inner Join SoldarenNew..NfSaidaItens NI ");
            sql.Append("  On NC.NumLanc = NI.NumLanc ");
            sql.Append("  And NC.NumNF = NI.NumNF ");
            sql.Append("  And NC.CodEmpresa = NI.CodEmpresa ");
            sql.Append("  Where NC.DataEmissao Between @dataInicial And @dataFinal ");
            if (!_parametrosGeracaoArquivos.GerarArquivosDeTodasLojas)
                sql.Append(" And NC.CodEmpresa = @numeroLoja ");
            sql.Append("  And NC.Status = 'F' ");
            sql.Append("  And NC.CodNatOper IN(1,5,3) ");
            return sql;
        }

        /// <summary>
        /// Builds an inclusive list, stepping one day at a time from dataInicial and keeping its
        /// time of day. A range from day 1 to day 3 gives three entries, and a start after the end
        /// gives an empty list.
        /// </summary>
        private List<DateTime> GerarListaDeDatas(DateTime dataInicial, DateTime dataFinal)
        {
            var listaDatas = new List<DateTime>();
            for (DateTime dt = dataInicial; dt <= dataFinal; dt = dt.AddDays(1))
            {
                listaDatas.Add(dt);
            }
            return listaDatas;
        }

        /// <summary>
        /// Returns the subfolder name that groups the files. It is empty for the CLOSE_UP company
        /// or when _ehArquivoDeEstoqueIMS is set.
        /// </summary>
        protected string IdentificacaoArquivo()
        {
            if (_parametrosGeracaoArquivos.EmpresaAuditoriaFarmaceutica == EnumEmpresasAuditoriaFarmaceutica.CLOSE_UP || _ehArquivoDeEstoqueIMS)
            {
                return string.Empty;
            }
            return DefinirDiretorioArquivosIms();
        }

        /// <summary>
        /// Returns the parent of the folder that holds the files, which is where CriarArquivoZipIms
        /// writes the zip.
        /// </summary>
        private string DefinirDiretorioArquivoZip()
        {
            DirectoryInfo directory = Directory.GetParent(Path.Combine(DiretorioArquivos(), IdentificacaoArquivo()));
            return directory.FullName;
        }

        /// <summary>
        /// Concatenates _numeroCadastro, the two-digit day of DataInicial and the two-digit month
        /// of DataFinal. With prefix 123, start day 1 and end month 3, the result is 1230103.
        /// </summary>
        protected string DefinirDiretorioArquivosIms()
        {
            return _numeroCadastro + _parametrosGeracaoArquivos.DataInicial.Day.ToString("00") + _parametrosGeracaoArquivos.DataFinal.Month.ToString("00");
        }

        /// <summary>
        /// Joins the store number and both range dates in dd_MM_yyyy form into a single folder name
        /// of the form Resultado_Loja{loja}_{inicio}_a_{fim}.
        /// </summary>
        protected string NomePadraoDiretorio()
        {
            return string.Format("Resultado_Loja{0}_{1}_a_{2}", Geral.NumeroLoja, _parametrosGeracaoArquivos.DataInicial.ToString("dd_MM_yyyy") , _parametrosGeracaoArquivos.DataFinal.ToString("dd_MM_yyyy"));
        }
    }
}
