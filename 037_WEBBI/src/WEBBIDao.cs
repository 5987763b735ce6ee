/*
 * Reads per-store sales, cash movements, payables, margins and purchase discounts from SQL Server.
 * The constructor loads an encrypted connection string from a config file, forces its catalog and
 * stores it in static DAL and DataBaseHelper fields, so an instance must be built before any query
 * runs, and every instance shares that one connection. Each query method fills bracketed tokens in
 * T-SQL text with dates, store codes and a passphrase by string replacement, then runs the text
 * through DAL. Results come back as a DataTable, as a double with DBNull read as 0, or as an
 * object[] of [value, label] arrays for charts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using EvveTia.Classes;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Financeiro;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Produtos;
using DalviZa.Db;
using Atualizador = EvveTia.Atualizador;
using Geral = EvveTia.Classes.Config.Geral;

namespace WEBBI
{
    /// <summary>
    /// Has no instance fields. Everything the constructor sets is static, so a second instance
    /// re-applies the same settings, and an instance built while the config file is missing leaves
    /// the earlier settings as they were. A few methods build no SQL of their own: they call
    /// Vendedor, ProdPrecificacao or Contas and add up one column of the table they get back.
    /// </summary>
    public class WEBBIDao
    {
        /// <summary>
        /// Config file name. It is looked up only under the fixed folder in the constructor, and if
        /// the file is absent the constructor returns without touching any connection setting.
        /// </summary>
        private const string NOME_SITEPBM = "SitePBM.xml";

        /// <summary>
        /// Create an instance before calling any query method, because the connection settings
        /// below are assigned only here in this class. A missing file throws nothing; the early
        /// return just skips every assignment. There is no try/catch, so an exception from loading
        /// or decrypting the file leaves the constructor.
        /// </summary>
        public WEBBIDao()
        {
            string pathSoldaren = @"C:\SOLDAREN";

            if (!File.Exists(Path.Combine(pathSoldaren, NOME_SITEPBM))) return;
            Atualizador conf = Atualizador.LoadFromFile(Path.Combine(pathSoldaren, NOME_SITEPBM));
            // Replace is ordinal and case-sensitive, so it removes only the exact text
            // 'Provider=SQLOLEDB.1;' together with its semicolon. For example,
            // 'Provider=SQLOLEDB.1;Data Source=x' becomes 'Data Source=x'. A provider entry
            // written in any other case or form stays in the string.
            string conexao = Criptografia.DecryptPassword(conf.Conexao).Replace("Provider=SQLOLEDB.1;", string.Empty);
            // The catalog from the config is removed here and a fixed one is appended below, so
            // every query runs against soldarenNEW whatever catalog the file names. The search is on an
            // upper-cased copy, and the index is then used on the original string, which has the
            // same length.
            var indiceIni = conexao.ToUpper().IndexOf("INITIAL CATALOG=");
            // When the string has no catalog entry it is left as it is, and the fixed catalog is
            // still appended below.
            if (indiceIni > -1)
            {
                // The loop copies from the 'I' of "Initial Catalog=" up to and including the next
                // ';', so Replace removes the whole segment. For example, "Data Source=x;Initial
                // Catalog=abc;User Id=u" becomes "Data Source=x;User Id=u", and the line below
                // turns it into "Data Source=x;User Id=u;Initial Catalog=soldarenNEW".
                string strApaga = conexao[indiceIni].ToString();
                // The loop stops at the last character. So when the catalog is the final entry and
                // has no ';' after it, everything from 'Initial Catalog=' to the end is copied and
                // removed: 'Data Source=x;Initial Catalog=abc' leaves 'Data Source=x;'.
                while (indiceIni < conexao.Length - 1)
                {
                    indiceIni++;
                    strApaga += conexao[indiceIni].ToString();
                    if (conexao[indiceIni] == ';')
                    {
                        break;
                    }
                }
                // Replace removes every occurrence of the copied segment, not only the one found
                // at indiceIni, so a repeated identical catalog entry is removed too.
                conexao = conexao.Replace(strApaga, string.Empty);
            }

            // DAL.StringConnection and DataBaseHelper.UrlBanco get the identical text, so both
            // static settings always point at the same server and catalog after construction.
            DAL.StringConnection = conexao + ";Initial Catalog=soldarenNEW";
            DataBaseHelper.UrlBanco = conexao + ";Initial Catalog=soldarenNEW";
            // This static list is assigned after both connection strings, and it is reloaded every
            // time an instance is built while the config file is present.
            DataBaseHelper._conexoesReplicacoes = ConexaoReplicacao.GetListConexaoReplic();
            // The store code from the config file becomes the static store number. The SQL built
            // in this class takes its store codes from method arguments instead.
            DalviZa.GerenciadorStatico.NumeroLoja = conf.CodEmpresa;
        }

        /// <summary>
        /// Returns one row per store code that has at least one coupon, returned pre-sale or
        /// LogCaixa row in the range, with CoEmpresa, RazaoSocial, Depositos, Boletos and
        /// ValorTotal, ordered by store code. The grouping runs over the Vendas union, so a store
        /// with movements or payables but no sales rows does not appear. RazaoSocial comes from a
        /// LEFT JOIN and is null for a store code missing from EmpresaNf.
        /// </summary>
        public DataTable BuscarVendasLojas(DateTime DataIni, DateTime DataFim)
        {
            // Depositos sums the movement rows with CodMov_mov = 1 in the range and is 0 when
            // there are none. Boletos adds ContasAPagar rows and non-'B' nfentradaboletoitens rows
            // due on the single day after DataFim; it has no COALESCE, so it is null when nothing
            // is due. UNION collapses identical rows within each source, and the constant Tipo 0
            // or 1 keeps a payable from merging with a boleto that has the same values.
            string sql = "select CodEmpresa_cf as CoEmpresa,RazaoSocial,"+
                         "COALESCE((select SUM(Valor_mov) from caixa..movimentacoes where CodEmpresa_mov = CodEmpresa_cf and Data_mov between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' and CodMov_mov =1),0.00) as Depositos, "+

                         "(SELECT SUM(ValorLiquido)  FROM "+
                         "(select ChaveNFE,NumeroDuplicata,DataVencimento,ValorLiquido,0 as Tipo,NumParc from ContasAPagar  Where CodEmpresa = CodEmpresa_cf AND DataVencimento between '[DATAF1] 00:00:00' AND  '[DATAF1] 23:59:59'   "+
                         "UNION select MAX(ChaveNFE) as ChaveNfe,CodBarra,Vencimento,(valor -Desconto + multa) as ValorLiq,1 as Tipo,NumParcela from nfentradaboletoitens   Where CodEmpresa = "+ 
                         "CodEmpresa_cf AND Vencimento between '[DATAF1] 00:00:00' AND  '[DATAF1] 23:59:59'  AND Status <>'B'   group by CodEmpresa,CodBarra,Vencimento,Valor,Desconto,Multa,NUmParcela " +
                         "   ) AS Result ) as Boletos ," +

                         "SUM(PrecoTotal_cf) as ValorTotal   " +
                         "from("+
	                        "select codempresa_cf,Prevenda_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,"+
                            "(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,"+
                            "DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal  where Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' "+
                            " UNION ALL "+                                                                                                                                
                            "select Prevenda.CodEmpresa,PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,(QuantSol * pliquido)*-1,Data,'F',2 "+
                            " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and prevendaprod.codempresa = prevenda.codempresa "+
                            " where  Status ='D'  "+
                            " and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' "+
                           " UNION ALL "+
                            "select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) as Numeric(18,0)) as prevenda_cf, "+
                            "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int), cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar), "+
                            "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int), cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,'N',1 as Tipo "+
                            "from caixa..LogCaixa  where DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                          	" ) as Vendas"+
                            " LEFT JOIN EmpresaNf on EmpresaNf.CodEmpresa = CodEmpresa_cf group by CodEmpresa_cf,RazaoSocial order by CodEmpresa_cf ";


             // Dates are put in as dd/MM/yyyy literals, so SQL Server must read them day-first;
             // this query does not set the date format itself. [DATAF1] is DataFim plus one day,
             // so an end date of 10/03 checks payables due 11/03. "[DATAF]" and "[DATAF1]" are
             // distinct tokens, so the replacement order does not matter. The @senhaSoldaren token is
             // replaced as text, so GetSenha's result appears inline in every DECRYPTBYPASSPHRASE
             // call.
             sql = sql.Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("[DATAF1]", DataFim.AddDays(1).ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            // ValorTotal adds three sources, matched by column position to the cupomfiscal column
            // list. These are finalized coupon items ('F' or 'N'), pre-sale items with status 'D'
            // as negative amounts, and LogCaixa rows whose decrypted Col4 fills the PrecoTotal_cf
            // position. A coupon item whose total equals quantity times 0.01 is revalued at
            // quantity times unit price: 3 units stored at 0.03 with a unit price of 5.00 count as
            // 15.00. A returned pre-sale of 2 units at 4.50 subtracts 9.00.
            return DAL.GetDataTable(CommandSql.Select(sql));
        }

        /// <summary>
        /// Same shape and columns as BuscarVendasLojas, with identical Depositos and Boletos, but
        /// ValorTotal adds payment amounts rather than item totals. Each payment row enters with
        /// quantity 1 and its value as unit price, so SUM(Quantidade_Cf * PrecoUnitario_Cf) is the
        /// sum of those payments. Pre-sale returns subtract QuantSol times pliquido.
        /// </summary>
        public DataTable BuscarVendasLojasDINHEIRO(DateTime DataIni, DateTime DataFim)
        {
            // Only payment rows with a form code of at most 1 count: from cupomformapagto
            // directly, and from LogCaixaSoldaren after decrypting Col1_Lcf. Each is inner-joined
            // to a DISTINCT list of coupon or log numbers found in the range. So a coupon with
            // three item rows and one payment of 50.00 adds 50.00 once, not 150.00. The join also
            // drops payments whose coupon is not finalized as 'F' or 'N' within the range.
            string sql = "select CodEmpresa_cf as CoEmpresa,RazaoSocial,"+
                        "COALESCE((select SUM(Valor_mov) from caixa..movimentacoes where CodEmpresa_mov = CodEmpresa_cf and Data_mov between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' and CodMov_mov =1),0.00) as Depositos,"+

                        "(SELECT SUM(ValorLiquido)  FROM (select ChaveNFE,NumeroDuplicata,DataVencimento,ValorLiquido,0 as Tipo,NumParc from ContasAPagar  Where CodEmpresa = CodEmpresa_cf AND DataVencimento between "+
                        "'[DATAF1] 00:00:00' AND  '[DATAF1] 23:59:59'   UNION select MAX(ChaveNFE) as ChaveNfe,CodBarra,Vencimento,(valor -Desconto + multa) as ValorLiq,1 as Tipo,"+
                        "NumParcela from nfentradaboletoitens   Where CodEmpresa =CodEmpresa_cf AND Vencimento between '[DATAF1] 00:00:00' AND  '[DATAF1] 23:59:59' "+
                        " AND Status <>'B'   group by CodEmpresa,CodBarra,Vencimento,Valor,Desconto,Multa,NUmParcela    ) AS Result ) as Boletos ,"+

                        "SUM(Quantidade_Cf * PrecoUnitario_Cf) as ValorTotal   from("+
                        "select codempresa_cfp as codempresa_cf ,NroCupom_cfp,0 as nrovendedor_cf,0 as codproduto_cf,1 as Quantidade_Cf,Valor_cfp as PrecoUnitario_Cf,DataHora_Cfp,'A' as Status_cf,1 as Tipo "+
                        "from caixa..cupomformapagto " +
                        "  INNER JOIN (SELECT DISTINCT CodEmpresa_cf,NroCupom_cf from CAIXA..CupomFiscal Where Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59') as CF  " +
	                    "ON CF.CodEmpresa_cf = CodEmpresa_cfp AND CF.NroCupom_cf = NroCupom_cfp " +
                        "where CodFPagto_cfp<=1 AND  DataHora_Cfp between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'  UNION ALL  select Prevenda.CodEmpresa,PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,"+
                        "pliquido*-1,Data,'F',2  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and prevendaprod.codempresa = prevenda.codempresa "+
                        "where  Status ='D'   and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'  UNION ALL  select codempresa_lcf ,Numero_lcf,0 as nrovendedor_cf,"+
                        "0 as codproduto_cf,1 as Quantidade_Cf,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2))  as PrecoUnitario_Cf,DataHora_Lcf,'A' as Status_cf,1 as Tipo from caixa..LogCaixaSoldaren   "+
	                    " INNER JOIN (SELECT DISTINCT CodEmpresa_Lc,Numero_Lc from CAIXA..LogCaixa Where  DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59') as CF  " +
	                    "ON CF.CodEmpresa_Lc = CodEmpresa_Lcf AND CF.Numero_Lc = Numero_Lcf "+
                        "where cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int) <=1 AND  DataHora_Lcf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' "+
	                    " ) as Vendas" +
                        " LEFT JOIN EmpresaNf on EmpresaNf.CodEmpresa = CodEmpresa_cf group by CodEmpresa_cf,RazaoSocial order by CodEmpresa_cf ";


             // Geral.GetSenha is called on each run of this method. Its result is substituted into
             // every DECRYPTBYPASSPHRASE call, including the one inside the Col1_Lcf filter.
             sql = sql.Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("[DATAF1]", DataFim.AddDays(1).ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            return DAL.GetDataTable(CommandSql.Select(sql));
        }
        
        /// <summary>
        /// Lists the individual movement rows behind the Depositos column of BuscarVendasLojas for
        /// one store. It uses the same CodMov_mov = 1 filter and the same date bounds, so Valor_mov
        /// summed over this table equals that column for the store when the dates match. Rows come
        /// back in Data_mov order, and an empty table corresponds to a Depositos of 0.
        /// </summary>
        public DataTable Sangriaslojas(int codloj, DateTime dataini, DateTime dataFim)
        {
            string sql = "select NroOperador_mov,Data_mov,Descricao_mov,Valor_mov from Caixa..movimentacoes "+
                         "where CodMov_mov = 1 and CodEmpresa_mov =[EMP] and Data_mov between "+
                         "'[DATAI] 00:00:00' and '[DATAF] 23:59:59' "+
                         "order by Data_mov";
             // codloj is inserted without quotes, so a negative code such as -3 becomes
             // 'CodEmpresa_mov =-3'. In .NET the '/' in the dd/MM/yyyy pattern is the current
             // culture's date separator, so every date literal built this way in the class takes
             // that culture's separator.
             sql = sql.Replace("[EMP]", codloj.ToString()).Replace("[DATAI]", dataini.ToString("dd/MM/yyyy")).Replace("[DATAF]", dataFim.ToString("dd/MM/yyyy"));
            return DAL.GetDataTable(CommandSql.Select(sql));
        }

        /// <summary>
        /// Returns the sales total for one store: finalized coupon items, negated pre-sale returns
        /// and decrypted LogCaixa totals. Unlike BuscarVendasLojas, coupon totals are taken as
        /// stored, with no revaluation when the total equals quantity times 0.01. LogCaixa rows are
        /// filtered on their calendar date rather than on time bounds.
        /// </summary>
        public double totalVendas(int codLoja, DateTime dataIni, DateTime dataFim)
        {
            // The outer query returns a single SUM, so the result is one row and one column even
            // when the store has no sales; SUM over no rows is NULL.
            string sql = "select SUM(PrecoTotal_cf) as ValorTotal   from( " +
                            "select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf," +
                            "PrecoTotal_cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal  where  CodEmpresa_cf = [EMP] and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                             " UNION ALL " +
                            "select Prevenda.CodEmpresa,PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,(QuantSol * pliquido)*-1,Data,'F',2 " +
                             " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and prevendaprod.codempresa = prevenda.codempresa " +
                             " where  prevenda.CodEmpresa = [EMP] and  Status ='D' " +
                             "  and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                            "  UNION ALL " +
                            "            select codempresa_Lc,Numero_lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int), cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                            "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as Numeric(18,2)) as Total  " +
                             " ,DataHora_Lc,'N',1 from caixa..LogCaixa " +
                             "  where CAST(DataHora_Lc as date)    between '[DATAI]' and '[DATAF]' " +
                             " and CodEmpresa_Lc  = [EMP] " +
                            " ) as Vendas " +
                            "LEFT JOIN EmpresaNf on EmpresaNf.CodEmpresa = CodEmpresa_cf ";

            // [EMP] appears in all three branches, so the same store code filters coupons,
            // pre-sales and LogCaixa rows.
            sql = sql.Replace("[EMP]", codLoja.ToString()).Replace("[DATAI]", dataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", dataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            object valor = DAL.ExecuteScalar(CommandSql.Select(sql));
            return valor is DBNull ? 0 : Convert.ToDouble(valor);
        }

        /// <summary>
        /// Looks up a store's company name by its code. When the scalar is null or DBNull,
        /// Convert.ToString turns it into an empty string, so a store that does not exist yields ""
        /// rather than null.
        /// </summary>
        public string buscarRasaoSocial(int codigoEmpresa)
        {
            string sql = "select RazaoSocial from EmpresaNf where CodEmpresa = "+codigoEmpresa;
            return Convert.ToString(DAL.ExecuteScalar(CommandSql.Select(sql)));
        }

        /// <summary>
        /// Returns one store's closing total: coupon payments plus decrypted LogCaixaSoldaren
        /// values. A payment counts only when its coupon number and ECF, joined as 'number;ECF',
        /// appear among the finalized coupons in the range. Log values likewise need a matching
        /// 'number;terminal' in LogCaixa. The separator keeps the keys apart: coupon 12 on ECF '3'
        /// gives '12;3', while coupon 1 on ECF '23' gives '1;23'.
        /// </summary>
        public double fechacaixa(int codloj, DateTime dataini, DateTime dataFim)
        {
            // Each branch returns one summed row, and the outer SUM adds them while ignoring a
            // NULL branch. Payments of 300.00 with no log rows give 300.00, and no rows on either
            // side give NULL. Unlike BuscarVendasLojasDINHEIRO, no payment form code is filtered,
            // so every form of payment counts.
            string sql = "SELECT SUM(VALOR) as Valor FROM(" +
                            "Select sum(valor_cfp) as Valor " +
                            "from CAIXA..cupomformapagto " +
                            "where DataHora_Cfp between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                            "and CodEmpresa_cfp = [EMP] " +
                            "and cast( NroCupom_cfp as varchar)+';'+nroecf_cfp in (select cast( NroCupom_cf as varchar)+';'+nroecf_cf from CAIXA..cupomfiscal " +
                            "where DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                            "and CodEmpresa_cf = [EMP] " +
                            "and Status_Cf in( 'F','N')) " +
                            " UNION ALL " +

                            "Select sum(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2))) as Valor " +
                            "from CAIXA..LogCaixaSoldaren " +
                            "where DataHora_lcf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                            "and CodEmpresa_lcf = [EMP] " +
                            "and CAST(Numero_lcf as varchar) +';'+ NroTerminal_lcf  "+
                            "in (select CAST(Numero_lc as varchar) +';'+ NroTerminal_lc from CAIXA..logCaixa " +
                            "where DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                            "and CodEmpresa_Lc = [EMP] " +
                            ") ) as Res";

            sql = sql.Replace("[EMP]", codloj.ToString()).Replace("[DATAI]", dataini.ToString("dd/MM/yyyy")).Replace("[DATAF]", dataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            object valor = DAL.ExecuteScalar(CommandSql.Select(sql));
            return valor is DBNull ? 0 : Convert.ToDouble(valor);
        }

        /// <summary>
        /// Adds the ValorTotal column over every row that Vendedor.BuscarRentabilidade returns for
        /// the store and dates; an empty table gives 0. The store code goes through
        /// Convert.ToInt16, which throws OverflowException for codes outside -32768 to 32767.
        /// </summary>
        public double totalRentabilidade(int numLoja, DateTime dataInicio, DateTime dataFinal)
        {
            double somaFinal = 0;
            DataTable rentabilidade = Vendedor.BuscarRentabilidade(Convert.ToInt16(numLoja), Convert.ToDateTime(dataInicio), Convert.ToDateTime(dataFinal), false);

            for (int i = 0; i < rentabilidade.Rows.Count; i++)
            {
                somaFinal = somaFinal + Extension.ToDouble(rentabilidade.Rows[i]["ValorTotal"]);
            }

            return somaFinal;
        }

        /// <summary>
        /// Adds the ComissaoGeral column over every row of the table from
        /// ProdPrecificacao.MontaComissaoSint. The store code has the same Int16 range limit as in
        /// totalRentabilidade.
        /// </summary>
        public double totalComicao(int numLoja, DateTime dataInicio, DateTime dataFinal)
        {
            double somaFinal = 0;
            DataTable comissao = ProdPrecificacao.MontaComissaoSint(Convert.ToInt16(numLoja), Convert.ToDateTime(dataInicio), Convert.ToDateTime(dataFinal));

            for (int i = 0; i < comissao.Rows.Count; i++)
            {
                somaFinal = somaFinal + Extension.ToDouble(comissao.Rows[i]["ComissaoGeral"]);
            }
            return somaFinal;
        }

        /// <summary>
        /// Passes the period twice: as DateTime values and as two 'dd-MM-yyyy' strings, start date
        /// first. In a .NET custom format '-' is a literal, so these strings keep hyphens whatever
        /// the culture. Contas.BuscaMovimentacaoPeriodo fills both tables through ref, and the
        /// total here comes only from the TOTALGERAL column of dtresumido.
        /// </summary>
        public double totalContasAReceber(int numLoja, DateTime dataInicio, DateTime dataFinal)
        {
            double somaFinal = 0;
            DataTable dtcompleto = new DataTable();
            DataTable dtresumido = new DataTable();
            List<string> dados = new List<string>();

            dados.Add(Convert.ToDateTime(dataInicio).ToString("dd-MM-yyyy"));
            dados.Add(Convert.ToDateTime(dataFinal).ToString("dd-MM-yyyy"));

            Contas.BuscaMovimentacaoPeriodo(Convert.ToInt16(numLoja), dados, 0,
            Convert.ToDateTime(dataInicio), Convert.ToDateTime(dataFinal), ref dtcompleto, ref dtresumido);

            for (int i = 0; i < dtresumido.Rows.Count; i++)
            {
                somaFinal = somaFinal + Extension.ToDouble(dtresumido.Rows[i]["TOTALGERAL"]);
            }

            return somaFinal;

        }

        /// <summary>
        /// Builds the same arguments as totalContasAReceber, including the flag 0. The one
        /// exception is numLoja, which is passed as an int instead of being converted to Int16. Any
        /// difference between the two totals therefore comes from the BuscaMovimentacaoPeriodo
        /// overload that the int argument binds to.
        /// </summary>
        public double totalContasAPagar(int numLoja, DateTime dataInicio, DateTime dataFinal)
        {
            double somaFinal = 0;
            DataTable dtcompleto = new DataTable();
            DataTable dtresumido = new DataTable();
            List<string> dados = new List<string>();

            dados.Add(Convert.ToDateTime(dataInicio).ToString("dd-MM-yyyy"));
            dados.Add(Convert.ToDateTime(dataFinal).ToString("dd-MM-yyyy"));
            
            Contas.BuscaMovimentacaoPeriodo(numLoja, dados, 0,
            Convert.ToDateTime(dataInicio), Convert.ToDateTime(dataFinal), ref dtcompleto, ref dtresumido);

            for (int i = 0; i < dtresumido.Rows.Count; i++)
            {
                somaFinal = somaFinal + Extension.ToDouble(dtresumido.Rows[i]["TOTALGERAL"]);
            }

            return somaFinal;
        }

        /// <summary>
        /// Returns one [PercDesc, Descricao] pair per product line. It covers entry invoices with
        /// status 'F' posted in the range and gives the average purchase discount after each
        /// invoice's boleto discount is spread across its units. codLoja is inserted without quotes
        /// into a LIKE, so the number is compared as text against CodEmpresa.
        /// </summary>
        public object[] graficoDescontoMedioCompra(int codLoja, DateTime DataIni, DateTime DataFim)
        {
            StringBuilder stb = new StringBuilder();
            string sql = "";
            // The first statement fills the table variable with one row per invoice and store: the
            // summed boleto discount and the invoice's total item quantity. The second statement
            // reads it through a LEFT JOIN, so both must run in the same batch. An invoice without
            // boletos gets no discount, because COALESCE turns the missing discount into 0 and the
            // quantity into 1.
            stb.Append("declare @TDescBol as table(chaveNfe varchar(50),CodEmpresa int,Desconto numeric(18,2),Qtd numeric(18,2)); ");
            stb.Append("insert into @TDescBol ");
            stb.Append("select NfEntradaBoletoItens.ChaveNfe,NfEntradaBoletoItens.CodEmpresa,SUM(Desconto) as Desconto,(select SUM(quantidade)  ");
            stb.Append("from NfEntradaItens where NfEntradaItens.ChaveNFE = NfEntradaBoletoItens.ChaveNfe and NfEntradaItens.CodEmpresa = NfEntradaBoletoItens.CodEmpresa) as qtd ");
            stb.Append("from NfEntradaBoletoItens ");
            stb.Append("inner join NfEntradaCab on NfEntradaCab.ChaveNFE = NfEntradaBoletoItens.ChaveNfe ");
            stb.Append("and NfEntradaCab.CodEmpresa =NfEntradaBoletoItens.CodEmpresa ");
            stb.Append("where  NfEntradaCab.DataLanc ");
            stb.Append("between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' and LEN(NfEntradaCab.ChaveNFE)>0 ");
            stb.Append("and NfEntradaCab.Status ='F' ");
            stb.Append("and NfEntradaCab.CodEmpresa like ([EMP]) ");
            stb.Append("group by NfEntradaBoletoItens.CodEmpresa,NfEntradaBoletoItens.ChaveNfe; ");
            // PercDesc is 100 minus the net total as a percentage of product value. TotalItem 180
            // against ValorProd 200 gives (90 - 100) * -1 = 10.
            stb.Append("select Descricao , (((TotalItem / ValorProd)*100 )-100)*-1 as PercDesc  ");
            // The invoice discount is spread evenly per unit. A discount of 30.00 over an invoice
            // quantity of 10 is 3.00 per unit, so an item with quantity 4 and TotalItem 100.00
            // counts as 88.00.
            stb.Append("from (select SUM(NfEntradaItens.TotalItem -((COALESCE(d.Desconto, 0) / COALESCE(d.qtd, 1))*NfEntradaItens.quantidade)) as TotalItem , ");
            stb.Append("SUM(NfEntradaItens.ValorProd) as ValorProd,SUM(NfEntradaItens.Quantidade) as Quantidade,ProdLinha.CodLinha,ProdLinha.Descricao ");
            stb.Append("from NfEntradaItens ");
            stb.Append("inner join DETNEW..NfEntradaCab on  NfEntradaCab.ChaveNFE = NfEntradaItens.ChaveNFE ");
            stb.Append("inner join DETNEW..Produto on Produto.CodProduto = NfEntradaItens.CodProduto ");
            stb.Append("inner join DETNEW..ProdLinha on Produto.CodLinha = ProdLinha.CodLinha ");
            stb.Append("left join @TDescBol as d ");
            stb.Append("on NfEntradaItens.ChaveNFE = d.ChaveNfe ");
            stb.Append("and NfEntradaItens.CodEmpresa = d.CodEmpresa ");
            stb.Append("where  NfEntradaCab.DataLanc ");
            stb.Append("between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' and LEN(NfEntradaItens.ChaveNFE)>0 ");
            stb.Append("and NfEntradaCab.Status ='F' ");
            stb.Append("and NfEntradaCab.CodEmpresa like ([EMP]) ");
            stb.Append("group by ProdLinha.CodLinha, ProdLinha.Descricao ");
            stb.Append(") as res ");


            sql = stb.ToString();
            sql = sql.Replace("[EMP]", codLoja.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy"));

            DataTable dt = DAL.GetDataTable(CommandSql.Select(sql));

            // Each element is itself a two-item object array, value first and label second, so
            // callers get a jagged array with one entry per result row. An empty result gives an
            // empty array.
            object[] retorno = new object[dt.Rows.Count];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                retorno[i] = new object[] { dt.Rows[i]["PercDesc"], dt.Rows[i]["Descricao"] };
            }
            return retorno;
        }

      
        /// <summary>
        /// Returns [ValorTotal, Hora] pairs of sales per store and hour of day (0 to 23), ordered
        /// by store and then hour. codLoja is quoted, with its single quotes doubled, and used in
        /// LIKE: '5' matches store 5 only and '%' matches every store. The pairs carry no store
        /// code, so with several stores the same hour can appear once per store.
        /// </summary>
        public object[] graficoVendasFaixaHoraria(string codLoja, DateTime DataIni, DateTime DataFim)
        {
            StringBuilder stb = new StringBuilder();
            string sql = "";
            stb.Append("select CodEmpresa_cf as CoEmpresa,datepart(Hour,DataHora_Cf) as Hora,SUM(Quantidade_Cf * PrecoUnitario_Cf) as ValorTotal ");
            stb.Append("from( ");
            // Each coupon row takes the latest payment time of its coupon, matched on ECF, store
            // and coupon number. Sales are therefore bucketed by when they were paid, while the
            // range filter still uses the coupon's own DataHora_Cf. A coupon with no payment row
            // gets a NULL time and falls into a NULL hour group. Unit price is total divided by
            // quantity, and the outer SUM multiplies it back.
            stb.Append(" select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,(PrecoTotal_cf / Quantidade_cf) as PrecoUnitario_Cf, ");
            stb.Append("(Select max(DataHora_cfp) ");
            stb.Append("from Caixa..CupomFormaPagto ");
            stb.Append("WHere NroEcf_cfp = NroEcf_cf And CodEmpresa_cfp = CodEmpresa_cf ANd NroCupom_cfp = NroCupom_cf) as DataHora_Cf,Status_Cf,1 as Tipo  ");
            stb.Append("from caixa..cupomfiscal ");
            stb.Append("where CodEmpresa_cf like ([EMP]) and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append("UNION ALL ");
            // Pre-sale returns use the negated Preco as unit price, so each returned unit
            // subtracts its Preco from the total of the hour its Data falls in.
            stb.Append("select PreVenda.CodEmpresa, PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,Preco*-1,Data,'F',2 ");
            stb.Append("from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PreVendaProd.CodEmpresa = PreVenda.CodEmpresa ");
            stb.Append("where Prevenda.CodEmpresa like ([EMP]) AND Status ='D'   and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append("UNION ALL ");
            // LogCaixa rows are priced as decrypted Col4 divided by decrypted Col3. They are timed
            // by the latest LogCaixaSoldaren entry for the same terminal, store and number, in the
            // same way as the coupon branch.
            stb.Append(" select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as PrecoUnitario_Cf, ");
            stb.Append("(Select max(DataHora_Lcf) ");
            stb.Append("from Caixa..LogCaixaSoldaren ");
            stb.Append("WHere NroTerminal_Lcf = NroTerminal_Lc And CodEmpresa_Lcf = CodEmpresa_Lc ANd Numero_Lcf = Numero_lc),'N',1 as Tipo  ");
            stb.Append("from caixa..LogCaixa ");
            stb.Append("where CodEmpresa_Lc like ([EMP]) and DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append(" ) as Vendas ");
            stb.Append("group by CodEmpresa_cf,datepart(Hour,DataHora_Cf) ORDER BY CodEmpresa_cf,datepart(Hour,DataHora_Cf)  ");

            sql = stb.ToString();
            sql = sql.Replace("[EMP]", "'" + (codLoja ?? string.Empty).Replace("'", "''") + "'").Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));

            DataTable dt = DAL.GetDataTable(CommandSql.Select(sql));

            object[] retorno = new object[dt.Rows.Count];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // Hora is DBNull for sales that have no payment time.
                retorno[i] = new object[] { dt.Rows[i]["ValorTotal"], dt.Rows[i]["Hora"] };
            }
            return retorno;
        }

        /// <summary>
        /// Returns [Perc, Descricao] pairs ordered by line description: each product line's share
        /// of the store's sales in the range, rounded to two decimals. Sales come from the same
        /// three sources as elsewhere: finalized coupons, negated pre-sale returns and decrypted
        /// LogCaixa rows. They are grouped by line and divided by the store total TotGeral, which
        /// comes from a second copy of that union.
        /// </summary>
        public object[] graficoVendasLinha(string codLoja, DateTime DataIni, DateTime DataFim)
        {
            StringBuilder stb = new StringBuilder();
            string sql = "";
            // Sets day-first date parsing for this batch, so the dd/MM/yyyy literals are read
            // correctly whatever the login's language. This is the only query in the class that
            // does so.
            stb.Append("set dateformat dmy; ");
            // Perc is Total / TotGeral * 100, so a line with 250.00 out of a store total of
            // 1000.00 gives 25.00.
            stb.Append("select Descricao,cast( ((Total/TotGeral)*100)as numeric(18,2)) as Perc from ( ");
            stb.Append("select ProdLinha.Descricao,Totais.TotGeral,SUM(PrecoTotal_Cf) as Total ");
            stb.Append("from ( ");
            stb.Append("select codempresa_cf, NroCupom_cf, nrovendedor_cf, codproduto_cf, Quantidade_Cf, PrecoTotal_cf, DataHora_Cf, Status_Cf, 1 as Tipo from caixa..cupomfiscal  ");
            stb.Append("where CodEmpresa_cf =[EMP] and Status_cf in('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'  ");
            stb.Append("UNION ALL  ");
            stb.Append("select Prevenda.CodEmpresa,PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,(QuantSol *Pliquido) *-1,Data,'F',2  "+
                        "from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa "+
                        " where Prevenda.CodEmpresa =[EMP] AND Status ='D'  and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append(" UNION ALL ");
            stb.Append("select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                            "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa  ");
            stb.Append("where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'  ");
            stb.Append(") as CupomFiscal ");
            // These inner joins drop sales of products that have no line, but the TotGeral union
            // below keeps them, so the percentages can add up to less than 100.
            stb.Append("inner join Produto on Produto.CodProduto = CodProduto_Cf ");
            stb.Append("inner join ProdLinha on ProdLinha.CodLinha = Produto.CodLinha ");
            stb.Append("inner join( ");
            stb.Append("select CodEmpresa_cf as CodEmpresa, SUM(PrecoTotal_Cf) as TotGeral ");
            stb.Append("from ( ");
            stb.Append("select codempresa_cf, NroCupom_cf, nrovendedor_cf, codproduto_cf, Quantidade_Cf, PrecoTotal_cf, DataHora_Cf, Status_Cf, 1 as Tipo from caixa..cupomfiscal  ");
            stb.Append("where CodEmpresa_cf =[EMP] and Status_cf in('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'  ");
            stb.Append("UNION ALL  ");
            stb.Append("select Prevenda.CodEmpresa,PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,(QuantSol *Pliquido) *-1,Data,'F',2  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa "+
                        " where Prevenda.CodEmpresa =[EMP] AND Status ='D'  and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append(" UNION ALL ");
            stb.Append("select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa  "+
                        "where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'  ");
            stb.Append(") as CupomFiscal ");
            // The 'F' and 'N' status test passes every row, because the union gives pre-sale rows
            // 'F' and LogCaixa rows 'N'.
            stb.Append("where  CodEmpresa_cf like ([EMP]) and Status_Cf  IN('F','N') ");
            stb.Append("and cast( DataHora_Cf as date) between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append("group by CodEmpresa_cf ");
            stb.Append(") as Totais on Totais.CodEmpresa = CodEmpresa_cf ");
            stb.Append("where  CodEmpresa_cf like ([EMP]) and Status_Cf IN('F','N') ");
            stb.Append("and cast( DataHora_Cf as date) between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ");
            stb.Append("group by ProdLinha.CodLinha,ProdLinha.Descricao,Totais.TotGeral ");
            stb.Append(") as res ");
            stb.Append("order by Descricao ");


            sql = stb.ToString();
            sql = sql.Replace("[EMP]", "'" + (codLoja ?? string.Empty).Replace("'", "''") + "'").Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));

            DataTable dt = DAL.GetDataTable(CommandSql.Select(sql));

            object[] retorno = new object[dt.Rows.Count];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                retorno[i] = new object[] { dt.Rows[i]["Perc"], dt.Rows[i]["Descricao"] };
            }
            return retorno;
        }

        /// <summary>
        /// Returns [Lucro, DescricaoPrecificacao] pairs, one per pricing group: sales minus tax
        /// minus merchandise cost for the store pattern and dates. Sales per store and product come
        /// from coupons, negated pre-sale returns and decrypted LogCaixa rows. Products missing
        /// from Produto, ProdLoja, ProdPreco, EmpresaNf or a pricing group drop out through the
        /// inner joins.
        /// </summary>
        public object[] RentaPreci(string numloja, DateTime dataInicio, DateTime dataFinal)
        {
            // Tax counts only coupon items with Tributacao_Cf 'T' and status 'F', as total times
            // rate / 100; pre-sale and LogCaixa rows carry 0 tax. Cost is quantity times
            // PrecoCusto, and VendaCadastro uses the promotional price when it is above 0,
            // otherwise the list price. Lucro uses the actual total, not VendaCadastro: sales
            // 1000.00, tax 150.00 and cost 600.00 give 250.00.
            string sql = "SELECT  Res.DescricaoPrecificacao as despre,Res.QuantVenda as qtdvenda,       Res.Imposto as imposto,Res.CustoMerc as CustoMerc,res.VendaCadastro as vendCad,(TotalVenda-Imposto-CustoMerc) as Lucro FROM(" +
                          "SELECT ProdPrecificacao.DescricaoPrecificacao,SUM(Quant) as QuantVenda,SUM(Total) as TotalVenda, " +
                           "SUM(Imposto) as Imposto," +
                           "SUM((Quant* PrecoCusto)) as CustoMerc,   " +
                           "SUM((Quant * (case when ProdPreco.PrecoPromocao >0 " +
                               "then ProdPreco.PrecoPromocao else prodpreco.PrecoVenda end)))as VendaCadastro FROM    (" +
                                "select codempresa_cf,codproduto_cf,SUM(Quantidade_Cf) as Quant,SUM(PrecoTotal_cf) as Total,SUM(case when Tributacao_Cf ='T'" +
                                "and Status_Cf ='F' THEN PrecoTotal_Cf * (Aliquota_Cf/100) ELSE 0 END ) as Imposto from caixa..cupomfiscal" +
                                 " where Status_cf IN('F','N') and CAST(DataHora_Cf as date) between '[DataIni]' and '[DataFim]'and CodEmpresa_cf  like ( '[CodEmpresa]' ) " +
                                 " group by CodEmpresa_cf,CodProduto_Cf" +
                                " UNION ALL" +
                               " select prevenda.codempresa,CodProduto,SUM(QuantSol*-1),SUM((QuantSol *Pliquido)*-1),0  from DETNEW..PreVenda " +
                                "inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = PreVenda.CodEmpresa" +
                                 " where Status ='D' and cast(Data as date) between '[DataIni]' and '[DataFim]' and Prevenda.CodEmpresa like ( '[CodEmpresa]' )" +
                               " group by PreVenda.CodEmpresa,CodProduto" +
                              "   UNION ALL" +
                                  "   select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as Quant,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as Numeric(18,2))) as Total  ,0 as Imposto from caixa..LogCaixa " +
                                "  where CAST(DataHora_Lc as date)    between '[DataIni]' and '[DataFim]'  and CodEmpresa_Lc  like ( '[CodEmpresa]' )  group by CodEmpresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)" +
                              "  )as Venda " +
                              "  inner join DETNEW..Produto " +
                              "  on Produto.CodProduto =Venda.CodProduto_Cf      " +
                              "  inner join DETNEW..ProdLoja" +
                              " on ProdLoja.CodProduto =Venda.CodProduto_Cf" +
                              " and ProdLoja.CodEmpresa = Venda.CodEmpresa_cf" +
                              " inner join DETNEW..ProdPreco  " +
                              "  on Venda.CodProduto_Cf  = ProdPreco.CodProduto " +
                              " and Venda.CodEmpresa_cf = ProdPreco.CodEmpresa" +
                              " inner join DETNEW..EmpresaNf on ProdPreco.CodEmpresa = EmpresaNf.CodEmpresa " +
                              " inner join DETNEW..ProdPrecificacao on ProdLoja.CodPrecificacao = ProdPrecificacao.CodPrecificacao" +
                              " group by ProdPrecificacao.DescricaoPrecificacao " +
                               " ) as Res ";

            // [CodEmpresa] already sits inside quotes in the SQL, so only the quote doubling is
            // applied here; '%' reports all stores and '5' reports store 5 only. The dates are
            // compared against CAST(... as date) values.
            sql = sql.Replace("[CodEmpresa]", (numloja ?? string.Empty).Replace("'", "''")).Replace("[DataIni]", dataInicio.ToString("dd/MM/yyyy")).Replace("[DataFim]", dataFinal.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            DataTable dt = DAL.GetDataTable(CommandSql.Select(sql));

            object[] retorno = new object[dt.Rows.Count];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // The alias in the SQL is Lucro. DataTable column lookup by name falls back to a
                // case-insensitive match, so "lucro" still finds it.
                retorno[i] = new object[] { dt.Rows[i]["lucro"], dt.Rows[i]["despre"] };
            }
            return retorno;
        }


        /// <summary>
        /// Returns the full per-line table behind graficoDescontoMedioCompra: CodLinha, Descricao,
        /// TotalItem, ValorProd and PercDesc, with the same discount spreading. It differs in
        /// filtering on the calendar date of DataLanc and in taking the store as a LIKE pattern
        /// string with quotes doubled, so '%' covers every store.
        /// </summary>
        public DataTable TotalPorcentagem (string numloja, DateTime dataInicio, DateTime dataFinal)
        {
            // Names without the DETNEW prefix, such as NfEntradaItens, resolve in the connection's
            // current database. Only the boleto, header, product and line tables name their
            // database explicitly.
            string sql = "   declare @TDescBol as table(chaveNfe varchar(50),CodEmpresa int,Desconto numeric(18,2),Qtd numeric(18,2));"+
                        "insert into @TDescBol "+
                        "select NfEntradaBoletoItens.ChaveNfe,NfEntradaBoletoItens.CodEmpresa,SUM(Desconto) as Desconto,(select SUM(quantidade) from NfEntradaItens where NfEntradaItens.ChaveNFE = NfEntradaBoletoItens.ChaveNfe and NfEntradaItens.CodEmpresa = NfEntradaBoletoItens.CodEmpresa) as qtd " +
                        "from DETNEW..NfEntradaBoletoItens " +
                        "inner join DETNEW..NfEntradaCab on NfEntradaCab.ChaveNFE = NfEntradaBoletoItens.ChaveNfe " +
                        "and NfEntradaCab.CodEmpresa =NfEntradaBoletoItens.CodEmpresa " +
                        "where CAST ( NfEntradaCab.DataLanc as DATE) " +
                        "between ' [DataIni] 'and ' [DataFim] ' and LEN(NfEntradaCab.ChaveNFE)>0 " +
                        "and NfEntradaCab.Status ='F' and NfEntradaCab.CodEmpresa like ('[CodEmpresa]') " +
                        "group by NfEntradaBoletoItens.CodEmpresa,NfEntradaBoletoItens.ChaveNfe;" +
                        "select CodLinha, Descricao,TotalItem,ValorProd" +
                        "  , (((TotalItem / ValorProd)*100 )-100)*-1 as PercDesc " +
                        "from (" +
                        "select SUM(NfEntradaItens.TotalItem -((COALESCE(d.Desconto, 0) / COALESCE(d.qtd, 1))*NfEntradaItens.quantidade)) as TotalItem ,SUM(NfEntradaItens.ValorProd) as ValorProd,SUM(NfEntradaItens.Quantidade) as Quantidade,ProdLinha.CodLinha,ProdLinha.Descricao " +
                        "from NfEntradaItens " +
                        "inner join DETNEW..NfEntradaCab on  NfEntradaCab.ChaveNFE = NfEntradaItens.ChaveNFE " +
                        "inner join DETNEW..Produto on Produto.CodProduto = NfEntradaItens.CodProduto " +
                        "inner join DETNEW..ProdLinha on Produto.CodLinha = ProdLinha.CodLinha " +
                        " left join @TDescBol as d " +
                        " on NfEntradaItens.ChaveNFE = d.ChaveNfe " +
                        " and NfEntradaItens.CodEmpresa = d.CodEmpresa " +
                        "where CAST ( NfEntradaCab.DataLanc as DATE) " +
                        "between ' [DataIni] 'and ' [DataFim] ' and LEN(NfEntradaItens.ChaveNFE)>0 " +
                        "and NfEntradaCab.Status ='F' and NfEntradaCab.CodEmpresa like ('[CodEmpresa]') " +
                        "group by ProdLinha.CodLinha, ProdLinha.Descricao" +
                        ") as res";

            // The date placeholders sit inside quotes padded with spaces (' [DataIni] '), so the
            // replaced values keep those spaces around them.
            sql = sql.Replace("[CodEmpresa]", (numloja ?? string.Empty).Replace("'", "''")).Replace("[DataIni]", dataInicio.ToString("dd/MM/yyyy")).Replace("[DataFim]", dataFinal.ToString("dd/MM/yyyy"));
            return DAL.GetDataTable(CommandSql.Select(sql));
        }

        /// <summary>
        /// Returns [value, label] pairs that summarize the selected stores' margin: PRECO
        /// CADASTRADO, DESCONTOMAXIMO, VENDAREAL, IMPOSTO VENDA, DESPESAS, and one LUCRO row per
        /// store. The union takes its column names from its first branch, which is why every row is
        /// read as VendaCadastro and descricao. Every row except LUCRO is a total across all stores
        /// the pattern matches.
        /// </summary>
        public object[] RentiLoja(string numloja, DateTime dataInicio, DateTime dataFinal)
        {
            // The first table variable holds, per store and product, the sales total, tax and
            // quantity. Sales by sellers whose name contains 'loja' are excluded, and the inner
            // join on Vendedor also drops coupon and LogCaixa rows whose seller code is not in
            // that table. Pre-sale returns have no seller filter and enter as negative quantity
            // and total. The second table holds per-store expenses: ContasAPagar rows plus non-'B'
            // boletos due within the range.
            string sql = " declare @Ttemp as table(codempresa  int,codproduto  int,total  numeric(18,2),imposto  numeric(18,2),quantidade  int) "+
                         "  insert into @Ttemp" +
                         "        SELECT CodEmpresa_cf,CodProduto_Cf,SUM(Total) as totalcf,SUM(Imposto) as imposto,SUM(Quant)"+
                         "   FROM("+
                         " select codempresa_cf,codproduto_cf,SUM(Quantidade_Cf) as Quant,SUM(PrecoTotal_cf) as Total " +
                         " ,SUM(case when Tributacao_Cf ='T'and Status_Cf ='F' THEN PrecoTotal_Cf * (Aliquota_Cf/100) ELSE 0 END ) as Imposto from caixa..cupomfiscal " +
                         "    inner join DETNEW..Vendedor on cupomfiscal.NroVendedor_Cf = Vendedor.CodVendedor " +
                         "  where Status_cf IN('F','N') and CAST(DataHora_Cf as date)" +
                         "   between '[DataIni]' and '[DataFim]'  and CodEmpresa_cf  like ( '[CodEmpresa]' ) and Vendedor.NomeVendedor not like ('%loja%') " +
                         "    group by CodEmpresa_cf,CodProduto_Cf" +
                         "   UNION ALL" +
                         "        select prevenda.codempresa,CodProduto,SUM(QuantSol*-1),SUM((QuantSol *Pliquido)*-1),0" +
                         "   from DETNEW..PreVenda" +
                         "  inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda" +
                         "   and PrevendaProd.CodEmpresa = PreVenda.CodEmpresa" +
                         "           where Status ='D' and cast(Data as date) " +
                         "  between '[DataIni]' and '[DataFim]'  and PRevenda.CodEmpresa like ( '[CodEmpresa]' )" +
                         "   group by PreVenda.CodEmpresa,CodProduto" +                         
                         "   UNION ALL" +
                         "        select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as Quant,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as Numeric(18,2))) as Total  ,0 as Imposto from caixa..LogCaixa" +
                         "    inner join DETNEW..Vendedor on cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int) = Vendedor.CodVendedor " +
                         "     where CAST(DataHora_Lc as date)" +
                         "   between '[DataIni]' and '[DataFim]'  and CodEmpresa_Lc  like ( '[CodEmpresa]' ) and Vendedor.NomeVendedor not like ('%loja%')" +
                         "    group by CodEmpresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) " +
                         " )as rec" +
                         "        group by rec.codempresa_cf,CodProduto_Cf " +
                         "   declare @Ttemp2 as table(codempresa int,total  numeric(18,2)) "+
                         "   insert into @Ttemp2" +
                         " SELECT CodEmpresa,SUM(ValorLiquido) as Total FROM (" +
                         "        select CodEmpresa,ValorLiquido,CentroCusto,1 as Tp from ContasAPagar " +
                         "  Where  CodEmpresa like ( '[CodEmpresa]' ) and CAST( DataVencimento as date)  between '[DataIni]' and '[DataFim]'" +
                         "       UNION ALL" +
                         "        select CodEmpresa,(valor -Desconto + multa) as ValorLiq,CentroCusto,1" +
                         "     from nfentradaboletoitens" +
                         "    Where CodEmpresa like ( '[CodEmpresa]' )  and CAST( Vencimento as Date)  between '[DataIni]' and '[DataFim]' AND Status <>'B'" +
                         "        group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela" +
                         "   ,Status" +
                         "        ) AS Debitos " +
                         " group by CodEmpresa" +
                         "       Select * from(" +
                         "           " +
                         "            select 'PRECO CADASTRADO' as descricao," +
                               "     SUM((t.quantidade * (case when ProdPreco.PrecoPromocao >0" +
                               "    then ProdPreco.PrecoPromocao else prodpreco.PrecoVenda end)))as VendaCadastro" +
                              "    From detnew..ProdPreco" +
                              "       inner join @Ttemp AS T ON T.codproduto = ProdPreco.CodProduto" +
                               "        and t.codempresa = ProdPreco.CodEmpresa" +
                                "  UNION ALL " +    
                         " select 'DESCONTOMAXIMO',SUM((t.quantidade * (" +       
                               "     case when ProdPreco.PrecoPromocao >0 then ProdPreco.PrecoPromocao" +
                                "   else " +
                                "   (prodpreco.PrecoVenda-(prodpreco.PrecoVenda * (ProdPrecificacaoSoldaren.descadic +ProdPrecificacaoSoldaren.Desconto )/100 )) end)))as descontocad" +
                                "      from DETNEW..ProdPrecificacaoSoldaren" +
                                "        inner join DETNEW..ProdLoja on ProdPrecificacaoSoldaren.CodPrecificacao  = ProdLoja.CodPrecificacao" +
                                " and  ProdPrecificacaoSoldaren.CodEmpresa = ProdLoja.CodEmpresa" +
                        "       inner join @Ttemp AS T ON T.codproduto = ProdLoja.CodProduto" +
                        "        and t.codempresa = ProdLoja.CodEmpresa" +
                        "        inner join DETNEW..ProdPreco on T.codproduto = ProdPreco.CodProduto" +
                         "        and t.codempresa = ProdPreco.CodEmpresa " +
                         "   UNION ALL " +
                         " select 'VENDAREAL', sum(t.total) from @Ttemp  as t          " +      
                         "         union all " +    
                         "   select 'IMPOSTO VENDA' ,sum(t.imposto) from @Ttemp as t          " +      
                         "         UNION ALL   " +  
                         "  SELECT 'DESPESAS' AS Descricao,coalesce (SUM(ValorLiquido),0 ) as Total FROM (" +
                         "        select CodEmpresa,ValorLiquido,CentroCusto,1 as Tp from ContasAPagar " +
                         "  Where  CodEmpresa like ( '[CodEmpresa]' ) and CAST( DataVencimento as date)  between '[DataIni]' and '[DataFim]' " +
                         "        UNION ALL" +
                         "        select CodEmpresa,(valor -Desconto + multa) as ValorLiq,CentroCusto,1" +
                         "     from nfentradaboletoitens" +
                         "    Where CodEmpresa like ( '[CodEmpresa]' )    and CAST( Vencimento as Date)  between '[DataIni]' and '[DataFim]' AND Status <>'B'  " +
                         "        group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela" +
                         "   ,Status" +
                         "        ) AS Debitos " +
                         "             UNION ALL " +
                         "  select 'LUCRO',(sum(t.total)-sum(t.imposto)-coalesce((select Sum(total) from @Ttemp2 where codempresa = t.codempresa),0))as lucro" +
                         "   from @Ttemp as t " +
                         "   group by t.codempresa " +
                         " ) as geral ";
            sql = sql.Replace("[CodEmpresa]", (numloja ?? string.Empty).Replace("'", "''")).Replace("[DataIni]", dataInicio.ToString("dd/MM/yyyy")).Replace("[DataFim]", dataFinal.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            // DESCONTOMAXIMO prices each unit at the promotional price when it is above 0.
            // Otherwise it uses the list price reduced by descadic plus Desconto percent, so a
            // list price of 100.00 with 5 and 10 gives 85.00. LUCRO is a store's sales total minus
            // tax minus its expenses, with 0 expenses when none are due: 1000.00 - 150.00 - 0 =
            // 850.00.
            DataTable dt = DAL.GetDataTable(CommandSql.Select(sql));

            // With no sales in the range, each ungrouped SUM row comes back with a null value.
            // LUCRO produces no row, because it is grouped by store over an empty table. DESPESAS
            // is the only row that COALESCE turns into 0.
            object[] retorno = new object[dt.Rows.Count];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                retorno[i] = new object[] { dt.Rows[i]["VendaCadastro"], dt.Rows[i]["descricao"]};
            }
            return retorno;
        }


        /// <summary>
        /// Returns [total, codempresa] pairs in store order for a single measure. tipo is matched
        /// with LIKE against the labels PRECO CADASTRADO, DESCONTOMAXIMO, VENDAREAL, IMPOSTO VENDA,
        /// DESPESAS and LUCRO. The figures are built as in RentiLoja, but for every store and
        /// grouped per store, so tipo 'LUCRO' gives each store's sales minus tax minus expenses.
        /// </summary>
        public object[] RentiLojaTotal(string tipo, DateTime dataInicio, DateTime dataFinal)
        {
            // The filters use the pattern '%' in place of a store code, so every store is
            // included. A store with expenses but no sales gets a DESPESAS row but no LUCRO row,
            // because LUCRO is driven by the sales table variable. Here DESPESAS is grouped per
            // store and has no COALESCE.
            string sql = " declare @Ttemp as table(codempresa  int,codproduto  int,total  numeric(18,2),imposto  numeric(18,2)   "+
                         " ,quantidade  int)" +
                         " insert into @Ttemp" +
                         "        SELECT CodEmpresa_cf,CodProduto_Cf,SUM(Total) as totalcf,SUM(Imposto) as imposto,SUM(Quant)" +
                         "   FROM(" +
                         " select codempresa_cf,codproduto_cf,SUM(Quantidade_Cf) as Quant,SUM(PrecoTotal_cf) as Total " +
                         "  ,SUM(case when Tributacao_Cf ='T'" +
                         "   and Status_Cf ='F' THEN PrecoTotal_Cf * (Aliquota_Cf/100) ELSE 0 END ) as Imposto from caixa..cupomfiscal" +
                         "    inner join DETNEW..Vendedor on cupomfiscal.NroVendedor_Cf = Vendedor.CodVendedor " +
                         "    where Status_cf IN('F','N') and CAST(DataHora_Cf as date)" +
                         "  between '[DataIni]' AND  '[DataFim]'  and Vendedor.NomeVendedor not like ('%loja%')" +
                         "   group by CodEmpresa_cf,CodProduto_Cf" +
                         "   UNION ALL" +
                         "        select prevenda.codempresa,CodProduto,SUM(QuantSol*-1),SUM((QuantSol *pliquido)*-1),0" +
                         "   from DETNEW..PreVenda " +
                         " inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda " +
                         "  and PrevendaProd.CodEmpresa = PreVenda.CodEmpresa" +
                         "            where Status ='D' and cast(Data as date)" +
                         "  between '[DataIni]' AND  '[DataFim]'   group by PreVenda.CodEmpresa,CodProduto" +                         
                         "   UNION ALL" +
                         "        select codempresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as Quant,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as Numeric(18,2))) as Total  ,0 as Imposto from caixa..LogCaixa" +
                         "    inner join DETNEW..Vendedor on cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int) = Vendedor.CodVendedor " +
                         "     where CAST(DataHora_Lc as date)" +
                         "   between '[DataIni]' and '[DataFim]'  and Vendedor.NomeVendedor not like ('%loja%')" +
                         "    group by CodEmpresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)" +
                         "  )as rec" +
                         "        group by rec.codempresa_cf,CodProduto_Cf " +
                         "   declare @Ttemp2 as table(codempresa int,total  numeric(18,2))" +
                         "   insert into @Ttemp2" +
                         " SELECT CodEmpresa,SUM(ValorLiquido) as Total FROM (" +
                         "        select CodEmpresa,ValorLiquido,CentroCusto,1 as Tp from ContasAPagar" +
                         "  Where  CodEmpresa like ('%') and CAST( DataVencimento as date)" +
                         " between '[DataIni]' AND  '[DataFim]'" +
                         "       UNION ALL" +
                         "        select CodEmpresa,(valor -Desconto + multa) as ValorLiq,CentroCusto,1" +
                         "    from nfentradaboletoitens" +
                         "    Where CodEmpresa like ('%') " +
                         " and CAST( Vencimento as Date) between '[DataIni]' AND  '[DataFim]' " +
                         " AND Status <>'B'" +
                         "        group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela" +
                         "   ,Status" +
                         "        ) AS Debitos " +
                         " group by CodEmpresa" +
                         "   Select codempresa,coalesce(sum(VendaCadastro) ,0)as total from(" +
                         "       " +
                         "        select t.codempresa ,'PRECO CADASTRADO' as descricao," +
                               "   SUM((t.quantidade * (case when ProdPreco.PrecoPromocao >0" +
                               "    then ProdPreco.PrecoPromocao else prodpreco.PrecoVenda end)))as VendaCadastro" +
                              "   From @Ttemp as t" +
                              "    inner join DETNEW..ProdPreco ON T.codproduto = ProdPreco.CodProduto" +
                               "    and t.codempresa = ProdPreco.CodEmpresa" +
                              " group by t.codempresa" +
                               " UNION ALL" +
                              " select t.codempresa,'DESCONTOMAXIMO',SUM((t.quantidade * ("       +
                               "     case when ProdPreco.PrecoPromocao >0 then ProdPreco.PrecoPromocao" +
                               "   else " +
                                "   (prodpreco.PrecoVenda-(prodpreco.PrecoVenda * (ProdPrecificacaoSoldaren.descadic +ProdPrecificacaoSoldaren.Desconto )/100 )) end)))as descontocad" +
                                " from @Ttemp as t" +
                                "   inner join DETNEW..ProdLoja  ON T.codproduto = ProdLoja.CodProduto" +
                                "    and t.codempresa = ProdLoja.CodEmpresa" +
                                "   inner join DETNEW..ProdPrecificacaoSoldaren on ProdPrecificacaoSoldaren.CodPrecificacao  = ProdLoja.CodPrecificacao" +
                               " and  ProdPrecificacaoSoldaren.CodEmpresa = ProdLoja.CodEmpresa   " +       
                        "        inner join DETNEW..ProdPreco on T.codproduto = ProdPreco.CodProduto" +
                         "        and t.codempresa = ProdPreco.CodEmpresa" +
                         " group by t.codempresa" +
                         "   UNION ALL" +
                        " select t.codempresa,'VENDAREAL', sum(t.total) from @Ttemp  as t  group by t.codempresa        " +      
                        " UNION ALL " +
                         " select  t.codempresa, 'IMPOSTO VENDA' ,sum(t.imposto) from @Ttemp as t  group by t.codempresa        " +       
                        " UNION ALL " +
                        "   SELECT CodEmpresa,'DESPESAS' AS Descricao,SUM(ValorLiquido) as Total FROM (" +
                        "        select CodEmpresa,ValorLiquido,CentroCusto,1 as Tp from ContasAPagar " +
                        "  Where  CodEmpresa like ('%') and CAST( DataVencimento as date)  between '[DataIni]' AND  '[DataFim]'" +
                        "       UNION ALL" +
                        "        select CodEmpresa,(valor -Desconto + multa) as ValorLiq,CentroCusto,1" +
                        "    from nfentradaboletoitens" +
                        "    Where CodEmpresa like ('%')  " +
                        " and CAST( Vencimento as Date) between '[DataIni]' AND  '[DataFim]'  AND Status <>'B'" +
                        "        group by CodEmpresa,CodPessoa,DataEmissao,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela" +
                        "   ,Status" +
                        "        ) AS Debitos " +
                        " group by CodEmpresa" +                      
                        "             UNION ALL " +
                        " select t.codempresa,'LUCRO',(sum(t.total)-sum(t.imposto)-coalesce((select Sum(total) from @Ttemp2 where codempresa = t.codempresa),0))as lucro" +
                        "    from @Ttemp as t" +
                        "      group by t.codempresa" +
                        " )as geral" +
                        "   where geral.descricao like ('[Tipo]') " +
                        " group by codempresa,VendaCadastro   order by geral.codempresa ";
            // tipo has its quotes doubled and may use wildcards; 'IMPOSTO%' selects the tax rows.
            // The final grouping is by store and by the value itself. So when the pattern matches
            // several labels, rows of one store with equal values are summed into a single row,
            // while unequal values stay separate. COALESCE turns a null value into 0.
            sql = sql.Replace("[Tipo]", (tipo ?? string.Empty).Replace("'", "''")).Replace("[DataIni]", dataInicio.ToString("dd/MM/yyyy")).Replace("[DataFim]", dataFinal.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_SOLDAREN_PLACEHOLDER"));
            DataTable dt = DAL.GetDataTable(CommandSql.Select(sql));

            object[] retorno = new object[dt.Rows.Count];

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // The value comes first and the store code second, in the same pair order as the
                // other chart methods.
                retorno[i] = new object[] { dt.Rows[i]["total"], dt.Rows[i]["codempresa"] };
            }
            return retorno;
        }
       
        
    }
}
