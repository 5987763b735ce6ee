/*
 * Reads the data for the block 0 registers (0100, 0150, 0200, 0400, 0500) for one company and one
 * date range. Each query is built as text from one branch per source: entry notes, exit notes,
 * payables, fiscal coupons and NFC-e. The branches are joined with UNION ALL and run through DAL
 * commands with date and company parameters. Rows come back through Gerenciador, and most are
 * copied into new objects and passed through LINQ Distinct. SpedReg0500 first calls
 * SpedReg0500Dados, then the C500 and F100 readers of other blocks to decide which extra accounts
 * to add.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Financeiro;
using EvveTia.Classes.Produtos;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// Every member is static and each query method creates its own command, so the methods keep no
    /// shared state between calls.
    /// </summary>
    public class Bloco0DadosBd
    {
        #region SPED REGISTRO 100 - DADOS CONTADOR

        /// <summary>
        /// Register 0100 is taken unchanged from the SpedFiscal block 0 reader, so the accountant
        /// data matches what that reader returns for the same company.
        /// </summary>
        public static ContabilContador SpedReg0100(int codEmpresa)
        {            
            return Classes.SpedFiscal.Blocos.Bloco0DadosBd.SpedReg0100(codEmpresa);
        }
        #endregion
        #region SPED REGISTRO 150 - PESSOAS

        //Alterado a rotina para usar o Distinct do LINQ
        public static List<Pessoa> SpedReg0150(DateTime dataInicial, DateTime dataFinal, int codEmpresa)
        {
            // sql0 accumulates the full three-branch query that is actually run.
            StringBuilder sql0 = new StringBuilder();

            // strSql holds only the shared select and the city join; it is appended three times
            // into sql0, each time followed by its own join and filters.
            StringBuilder strSql = new StringBuilder();

            string centrosCusto = string.Empty;
            // The rent and energy cost centres come from configuration; an empty value becomes 0,
            // and a non-numeric one makes Convert.ToInt32 throw. With rent '12' and energy empty,
            // centrosCusto ends as '12,0'.
            string valorConfig = DalviZa.Util.ConfiguracaoGeral.CENTROCUSTOALUGUEL;
            int codCentroCustoAluguel = valorConfig != string.Empty ? Convert.ToInt32(valorConfig) : 0;
            centrosCusto = centrosCusto + codCentroCustoAluguel.ToString() + ",";
            valorConfig = DalviZa.Util.ConfiguracaoGeral.CENTROCUSTOENERGIA;
            int codCentroCustoEnergia = valorConfig != string.Empty ? Convert.ToInt32(valorConfig) : 0;
            centrosCusto += codCentroCustoEnergia.ToString();

            strSql.Append("Select Distinct ");
            strSql.Append("CP.CodPessoa, ");
            strSql.Append("CP.Cpf,Isnull(CP.IE,'')IE,  ");
            strSql.Append("Left(CP.Nome,100)Nome,  ");
            strSql.Append("Left(CP.Endereco,60)Endereco, ");
            strSql.Append("Left(CP.NumCasa,10)NumCasa, ");
            strSql.Append("Left(CP.Bairro,60)Bairro, ");
            strSql.Append("CP.TelFixo,  ");
            strSql.Append("CI.Nome NomeCidade,CI.UF, ");
            strSql.Append("CP.CEP,CP.CodCidade, ");
            // Country code 1058 and name BRASIL are constant columns, so every person is reported
            // with the same country.
            strSql.Append("1058 CodPais,CP.Tipo,'BRASIL' NomePais  ");
            strSql.Append("From Pessoa CP  ");
            strSql.Append("Inner join Cidades CI  ");
            strSql.Append("On CP.CodCidade = CI.CodMunicipio ");

            // First branch: people on finalized ('F') entry notes whose DataLanc falls in the
            // period.
            sql0.Append(strSql);
            sql0.Append("Inner Join NFEntradaCab NC  ");
            sql0.Append("On CP.CodPessoa = NC.CodPessoa  ");
            sql0.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sql0.Append("And NC.Status = 'F'  ");
            sql0.Append("And NC.CodEmpresa = @codEmpresa ");

            // UNION ALL keeps duplicates between branches; each branch's Distinct only removes
            // repeats inside that branch, so a person on both an entry and an exit note comes back
            // twice here.
            sql0.Append(" Union All ");

            sql0.Append(strSql);
            sql0.Append("Inner Join NFSaidaCab NC  ");
            sql0.Append("On CP.CodPessoa = NC.CodPessoa  ");
            sql0.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sql0.Append("And NC.Status = 'F'  ");
            sql0.Append("And NC.CodEmpresa = @codEmpresa ");

            sql0.Append(" Union All ");

            // Third branch: suppliers of payables in the rent or energy cost centres, filtered by
            // DataLancamento rather than by a note date.
            sql0.Append(strSql);
            sql0.Append("Inner Join ContasAPagar PG ");
            sql0.Append("On CP.CodPessoa = PG.CodFornecedor ");
            // The cost-centre list is pasted into the SQL as text; it holds only the two integers
            // built above.
            sql0.Append("Where PG.CentroCusto In(" + centrosCusto + ")");
            sql0.Append("And PG.CodEmpresa = @codEmpresa ");
            sql0.Append("And PG.DataLancamento between @dataInicial And @dataFinal ");

            List<Pessoa> lstPessoa = new List<Pessoa>();
            List<Pessoa> lstTmpPessoa = new List<Pessoa>();

            using (IDbCommand dbCommand = DAL.ObjectCommand())
            {
                dbCommand.CommandText = sql0.ToString();
                dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
                // Gerenciador.ListT maps the rows to Pessoa; the command is disposed when the
                // using block ends.
                lstTmpPessoa = Gerenciador.ListT<Pessoa>(dbCommand);
            }

            // Each row is copied into a new Pessoa that carries only the listed fields; CEP and
            // NomeCidade are selected but not copied. Distinct then compares with Pessoa's own
            // equality, which decides whether the repeats from UNION ALL collapse.
            lstPessoa = lstTmpPessoa.Select(pe => new Pessoa()
            {
                CodPessoa = pe.CodPessoa,
                Cpf = pe.Cpf,
                IE = pe.IE,
                Nome = pe.Nome,
                Endereco = pe.Endereco,
                NumCasa = pe.NumCasa,
                Bairro = pe.Bairro,
                TelFixo = pe.TelFixo,
                UF = pe.UF,
                CodCidade = pe.CodCidade,
                CodPais = pe.CodPais,
                Tipo = pe.Tipo,
                NomePais = pe.NomePais

            })
            .ToList()
            .Distinct()
            .ToList();

            return lstPessoa;
        }
        #endregion
        #region SPED REGISTRO 200 - PRODUTOS

        /// <summary>
        /// Gathers the products moved in the period from three sources: entry note items, exit note
        /// items and fiscal coupon lines in the Caixa database. Each source is joined to
        /// ProdTributacao for the ICMS rate.
        /// </summary>
        public static List<ProdutoGeral2> SpedReg0200(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            StringBuilder sqlTmp = new StringBuilder();

            sqlTmp.Append("Select Distinct ");
            sqlTmp.Append("NI.CodProduto,CP.CodBarra,  ");
            sqlTmp.Append("CP.DescricaoProduto,CP.CodNCM,  ");
            sqlTmp.Append("CP.EmbVendaTipo,PT.AliquotaIcms  ");
            sqlTmp.Append("From Produto CP  ");

            sql.Append(sqlTmp);
            sql.Append("Inner Join NFEntradaItens NI  ");
            sql.Append("On NI.CodProduto = CP.CodProduto  ");
            sql.Append("Inner Join NFEntradaCab NC  ");
            sql.Append("On NI.NumLanc = NC.NumLanc  ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa  ");

            // Usa tabela de tributacao com CodEmpresa igual a da Nota para ser mais preciso na busca

            sql.Append("Inner Join ProdTributacao PT  ");
            // Tax data is matched on the product and on the note's own company, so the inner join
            // drops any product without a ProdTributacao row for that company.
            sql.Append("ON PT.CodProduto =  NI.CodProduto ");
            sql.Append("And PT.CodEmpresa = NI.CodEmpresa ");

            sql.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sql.Append("And NC.Status = 'F'  ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");

            sql.Append(" Union All ");

            sql.Append(sqlTmp);
            sql.Append("Inner Join NFSaidaItens NI  ");
            sql.Append("On NI.CodProduto = CP.CodProduto  ");
            sql.Append("Inner Join NFSaidaCab NC  ");
            sql.Append("On NI.NumLanc = NC.NumLanc  ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa  ");
            // Usa tabela de tributacao com CodEmpresa igual a da Nota para ser mais preciso na busca
            sql.Append("Inner Join ProdTributacao PT  ");
            sql.Append("ON PT.CodProduto =  NI.CodProduto ");
            sql.Append("And PT.CodEmpresa = NI.CodEmpresa ");
            sql.Append("Where NC.DataLanc Between @dataInicial And  @dataFinal ");
            sql.Append("And NC.Status = 'F'  ");
            sql.Append("And NC.CodEmpresa = @codigoEmpresa ");

            sql.Append(" Union All ");

            // The coupon branch reads CodProduto_Cf under the alias CodProduto, so its columns
            // line up with the note branches for the union and for the mapping.
            sql.Append("Select Distinct ");
            sql.Append("NI.CodProduto_Cf CodProduto,CP.CodBarra,  ");
            sql.Append("CP.DescricaoProduto,CP.CodNCM,  ");
            sql.Append("CP.EmbVendaTipo,PT.AliquotaIcms  ");
            sql.Append("From Produto CP ");
            sql.Append("Inner Join Caixa..CupomFiscal NI  ");
            sql.Append("On NI.CodProduto_Cf = CP.CodProduto  ");
            // Usa tabela de tributacao com CodEmpresa igual a do Cupom para ser mais preciso na busca
            sql.Append("Inner Join ProdTributacao PT  ");
            sql.Append("ON PT.CodProduto = NI.CodProduto_Cf ");
            sql.Append("And PT.CodEmpresa = NI.CodEmpresa_cf ");
            // Coupons are filtered by status 'F' and by DataHora_Cf, a date-time, against the same
            // period parameters.
            sql.Append("Where NI.Status_Cf = 'F'  ");
            sql.Append("And NI.DataHora_Cf Between @dataInicial And  @dataFinal ");
            sql.Append("And NI.CodEmpresa_cf =  @codigoEmpresa ");            
            // Coupon lines whose NroECF_cf starts with NFCE are skipped.
            sql.Append("And NI.NroECF_cf NOT LIKE 'NFCE%' ");
            // This also skips lines whose first seven NroECF_cf characters equal the company code
            // padded on the right with zeros: company 3 gives '3000000'. PadRight never truncates,
            // so a code of eight or more digits can never match the seven-character prefix.
            sql.Append("And Left(NI.NroECF_cf,7) <> '" + codigoEmpresa.ToString().PadRight(7, '0') + "' ");
            
            List<ProdutoGeral2> lstProduto = new List<ProdutoGeral2>();
            List<ProdutoGeral2> lstTmpProduto = new List<ProdutoGeral2>();

            using (IDbCommand dbCommand = DAL.ObjectCommand())
            {
                dbCommand.CommandText = sql.ToString();
                dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));
                lstTmpProduto = Gerenciador.ListT<ProdutoGeral2>(dbCommand);
            }

            // Rows are copied into new ProdutoGeral2 objects with the six selected fields and
            // passed through Distinct, which uses ProdutoGeral2's equality to drop repeats across
            // the three branches.
            lstProduto = lstTmpProduto.Select(pr => new ProdutoGeral2()
            {
                CodProduto = pr.CodProduto,
                CodBarra = pr.CodBarra,
                DescricaoProduto = pr.DescricaoProduto,
                CodNCM = pr.CodNCM,
                EmbVendaTipo = pr.EmbVendaTipo,
                AliquotaIcms = pr.AliquotaIcms
            })
            .Distinct()
            .ToList();

            return lstProduto;
        }
        #endregion
        #region SPED REGISTRO 400 - CFOP
        
        public static List<CFOPCad> SpedReg0400(DateTime dataInicial, DateTime dataFinal, int codEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Distinct ");
            sql.Append("NI.CFOP,CC.DescricaoCFOP  ");
            sql.Append("From NFEntradaItens NI  ");
            sql.Append("Inner Join NFEntradaCab NC  ");
            sql.Append("On NI.NumLanc = NC.NumLanc ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sql.Append("Inner join CFOPCad CC  ");
            sql.Append("On NI.CFOP = CC.CFOP  ");
            sql.Append("Where NC.DataLanc Between @1 And  @2 ");
            sql.Append("And NC.Status = 'F'  ");
            sql.Append("And NC.CodEmpresa = @3 ");

            // Because of UNION ALL, a CFOP that appears on both entry and exit items comes back
            // twice; no later Distinct is applied.
            sql.Append("Union All ");

            sql.Append("Select Distinct ");
            sql.Append("NI.CFOP,CC.DescricaoCFOP  ");
            sql.Append("From NFSaidaItens NI  ");
            sql.Append("Inner Join NFSaidaCab NC  ");
            sql.Append("On NI.NumLanc = NC.NumLanc ");
            sql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            sql.Append("Inner join CFOPCad CC  ");
            sql.Append("On NI.CFOP = CC.CFOP  ");
            sql.Append("Where NC.DataLanc Between @1 And  @2 ");
            sql.Append("And NC.Status = 'F'  ");
            sql.Append("And NC.CodEmpresa = @3 ");

            using (IDbCommand dbCommand = DAL.ObjectCommand())
            {
                dbCommand.CommandText = sql.ToString();
                dbCommand.Parameters.Add(DAL.ObjectParameter("@1", dataInicial));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@2", dataFinal));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@3", codEmpresa));
                // Returning inside the using block still disposes the command after ListT
                // finishes.
                return Gerenciador.ListT<CFOPCad>(dbCommand);
            }
        }
        #endregion
        #region SPED REGISTRO 0500 - PLANO DE CONTAS CONTABEIS

        /// <summary>
        /// Pairs each CFOP used in the period with the CodigoPlanoConta from CfopCad. Keys have the
        /// form 'row|CFOP', so the same CFOP can appear once per source.
        /// </summary>
        public static Dictionary<string, string> SpedReg0500Dados(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.AppendLine("Select ");
            sql.AppendLine("Tmp.CFOP, ");
            sql.AppendLine("cfopCad.CodigoPlanoConta ");
            sql.AppendLine("From ");
            sql.AppendLine("( ");
         
            // Entry notes are filtered on DataLanc, while exit notes and NFC-e use DataEmissao.
            // The table names carry a database prefix, so one query spans SoldarenNew and Caixa.
            sql.AppendLine(StringSqlSpedReg0500("SoldarenNew..NFEntradaCab", "SoldarenNew..NFEntradaItens", "DataLanc"));
            sql.AppendLine("UNION ALL ");
            sql.AppendLine(StringSqlSpedReg0500("SoldarenNew..NfSaidaCab", "SoldarenNew..NfSaidaItens", "DataEmissao"));
            sql.AppendLine("UNION ALL ");
            sql.AppendLine(StringSqlSpedReg0500("Caixa..NFCeCab", "Caixa..NFCeItens", "DataEmissao"));
            
            sql.AppendLine(")Tmp ");
            sql.AppendLine("Inner Join SoldarenNew..CfopCad as cfopCad ");
            sql.AppendLine("On Tmp.CFOP = cfopCad.CFOP ");

            // The command is not in a using block; it is disposed after the reader's using block
            // has closed the reader.
            IDbCommand dbCommand = DAL.ObjectCommand(sql.ToString());
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@codigoEmpresa", codigoEmpresa));

            Dictionary<string,string> dcrRetorno = new Dictionary<String, String>();
            int count = 0;
            using (IDataReader dr = DAL.GetDataReader(dbCommand))
            {
                while (dr.Read())
                {
                    // The row counter keeps the keys unique: if rows 2 and 3 both carry CFOP 5102,
                    // the keys are '2|5102' and '3|5102'. A bare CFOP key would make
                    // Dictionary.Add throw on the repeat.
                    count++;
                    // key armazenado é linhapor causa do cfop duplicado entrada e saída, vale tb o cfopCad.CfopConsultaContabil pois vai concatenar logo em seguida
                    dcrRetorno.Add(count.ToString() + "|" + dr.GetString(0), dr.GetString(1));
                }
            }

            dbCommand.Dispose();

            return dcrRetorno;
        }
        
        
        /// <summary>
        /// Builds the register 0500 account list from three parts. First, the accounts linked to
        /// the CFOPs in the period. Then the energy and rent accounts when those expenses exist.
        /// Last, the exempt-revenue account on every call.
        /// </summary>
        public static List<SpedPlanoContasContabeis> SpedReg0500(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa)
        {
            List<SpedPlanoContasContabeis> lstPlanoContaContabeis = new List<SpedPlanoContasContabeis>();

            // Splitting the key on '|' and taking index 1 drops the row counter and restores the
            // CFOP; duplicates remain, but they serve only as lookup targets below.
            var lstTmpCfopCodigoPlanoConta = SpedReg0500Dados(dataInicial, dataFinal, codigoEmpresa).Select(x => new { Cfop = x.Key.Split('|')[1].ToString(), CodigoPlanoConta = x.Value }).ToList();

            // Buscar Todos Plano de Contas para aaproveitar pois usei SelectTable
            List<SpedPlanoContasContabeis> lstPlanoCAux = Gerenciador.SelectTable<SpedPlanoContasContabeis>().ToList();

            // The filter runs over the full account table rather than over the CFOP list, so each
            // matching account appears once however many CFOPs map to it.
            lstPlanoContaContabeis = lstPlanoCAux.Where(x => lstTmpCfopCodigoPlanoConta.Exists(y => y.CodigoPlanoConta == x.CodigoConta)).ToList();
        
            // Procurar Conta de Energia
            List<ContasAPagar> lstEnergia = Classes.SpedContrib.Blocos.BlocoCDadosBd.SpedRegC500(codigoEmpresa, dataInicial, dataFinal, Convert.ToDecimal(1.65), Convert.ToDecimal(7.65));
            
            // When the C500 reader returns any energy payables, the account whose GrupoConta is
            // 'Energia' is added without checking whether it is already listed. List.Find gives
            // null when no account has that group, and that null is added as it is.
            if (lstEnergia != null && lstEnergia.Count > 0)
                lstPlanoContaContabeis.Add(lstPlanoCAux.Find(x => x.GrupoConta == "Energia"));

            // Procurar Conta de Aluguel
            List<ContasAPagar> lstAluguel = Classes.SpedContrib.Blocos.BlocoFDadosBb.SpedRegF100(codigoEmpresa, dataInicial, dataFinal, Convert.ToDecimal(1.65), Convert.ToDecimal(7.65));
            if (lstAluguel != null && lstAluguel.Count > 0)
            {
                SpedPlanoContasContabeis planoContaAluguel = lstPlanoCAux.Find(x => x.GrupoConta == "Aluguel");
                // The rent account is added only if no listed account has its CodigoConta; when no
                // 'Aluguel' account exists, the check finds nothing and a null is added.
                if (lstPlanoContaContabeis.Where(x => x != null && planoContaAluguel != null && x.CodigoConta == planoContaAluguel.CodigoConta).ToList().Count == 0)
                    lstPlanoContaContabeis.Add(planoContaAluguel);
            }

            // Forçar inclusão de conta Vendas Isentas
            lstPlanoContaContabeis.Add(lstPlanoCAux.Find(x => x.GrupoConta == "ReceitasIsentasPisCofins".ToUpper()));

            // Because of ToUpper, the exempt-revenue entry added just above is looked up as
            // 'RECEITASISENTASPISCOFINS'. The == match is case-sensitive, so only a GrupoConta
            // stored in upper case is found, and the entry is added without a duplicate check.
            return lstPlanoContaContabeis;
        }

        /// <summary>
        /// Builds one branch of the 0500 CFOP query; the item and header table names and the date
        /// column are inserted as text. Items are joined to headers on company, NumLanc and NumNF,
        /// and Group By gives one row per CFOP for that source.
        /// </summary>
        private static String StringSqlSpedReg0500(String nomeTabNfCab, String nomeTabNfItens, String campoDataPesquisa)
        {
            StringBuilder sqlSEntrada = new StringBuilder();
            sqlSEntrada.AppendLine("Select NI.CFOP ");
            sqlSEntrada.AppendLine("From " + nomeTabNfItens + " as NI ");
            sqlSEntrada.AppendLine("Inner Join " + nomeTabNfCab + " as NC ");
            sqlSEntrada.AppendLine("On NI.CodEmpresa = NC.CodEmpresa ");
            sqlSEntrada.AppendLine("And NI.NumLanc = NC.NumLanc ");
            sqlSEntrada.AppendLine("And NI.NumNF = NC.NumNF ");
            sqlSEntrada.AppendLine("Where NC.Status = 'F' ");
            sqlSEntrada.AppendLine("And NC." + campoDataPesquisa + " Between @dataInicial And @dataFinal ");
            sqlSEntrada.AppendLine("And NC.CodEmpresa = @codigoEmpresa ");
            sqlSEntrada.AppendLine("Group By NI.CFOP ");
            return sqlSEntrada.ToString();
        }        
        #endregion
    }
}
