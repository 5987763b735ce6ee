/*
 * Holds one line of an outgoing note and, as static methods, the SQL that reads, writes and
 * deletes such lines, plus item lists, seller summaries and coupon strings built from other sales
 * tables. Each method builds its SQL text in a StringBuilder and binds values through
 * DAL.ObjectParameter, or through DbHelper in ConsultaNFCe. It then either hands the command to
 * Gerenciador.ListT or reads an IDataReader by column position into new NFSaidaItens objects. No
 * state is shared between calls, since every method is static and creates its own command. Buscar
 * and Excluir key on the NumLanc and CodEmpresa of an NFSaidaCab, while the convenio item queries
 * stamp a caller-given NumLanc and NumNF on every row they return.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.DML.Produto;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// The DataBase attribute names DETNEW..; tables in other databases are reached by writing
    /// their prefix (SisPlus.., historico.., caixa..) straight into the SQL text of the methods
    /// below.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NFSaidaItens : NFBaseItens
    {
        /// <summary>
        /// GetDetalhesNota fills it from reader column 7 and GetResumoVendedor from column 1.
        /// </summary>
        public int CodVendedor { get; set; }
        /// <summary>
        /// A Coluna attribute applies only to the property right after it, so NomeVendedor is
        /// marked NAO_MAPEADA while CodVendedor above carries no mark.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomeVendedor { get; set; }

        /// <summary>
        /// ConsultaItensNFPeriodo and ConsultaItensNfPeriodo select the header's NC.DataEmissao
        /// under this name, so every item row of one note carries the same value.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public DateTime DataEmissao { get; set; }

        /// <summary>
        /// GetImportarDevolucaoVendedores sets it to a counter that starts at 1 and follows the
        /// order in which the reader returns rows.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public long IdItem { get; set; }


        /// <summary>
        /// The mark covers PisCofins alone; the PIS and COFINS CST, base, rate and value overrides
        /// that follow, and ValorFrete, have no attribute. The two period queries select
        /// PR.PisCofins from Produto under this name.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public override string PisCofins { get; set; }
        public override string PisCST { get; set; }
        public override float PisBaseCalculo { get; set; }
        public override float PisAliquota { get; set; }
        public override float PisValor { get; set; }
        public override string CofinsCST { get; set; }
        public override float CofinsBaseCalculo { get; set; }
        public override float CofinsAliquota { get; set; }
        public override float CofinsValor { get; set; }
        public override float ValorFrete { get; set; }
        public int TipoNota { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public List<NfSaidaProdLotes> ProdLotes { get; set; }

        /// <summary>
        /// Buscar and ConsultaNFCe select AliquotaFCP and ValorFCP under these same names.
        /// </summary>
        public override float AliquotaFCP { get; set; }
        public override float ValorFCP { get; set; }

        /// <summary>
        /// Builds the commands for the whole list through Gerenciador.ListObjectCommand and runs
        /// them with one DAL.ExecuteListCommand call, so the caller passes all items of the note at
        /// once.
        /// </summary>
        public static void Gravar(List<NFSaidaItens> LstItensNota)
        {
            DAL.ExecuteListCommand(Gerenciador.ListObjectCommand(LstItensNota, 1), false);
        }


        /// <summary>
        /// Loads the items of one note, matched on both NumLanc and CodEmpresa of NotaCab, each
        /// with DescricaoProduto and MedControlado taken from Produto. A null NotaCab throws
        /// NullReferenceException when the parameter values are read.
        /// </summary>
        public static List<NFSaidaItens> Buscar(NFSaidaCab NotaCab)
        {
            StringBuilder vSql = new StringBuilder();
            // Every selected column carries the name of a property of the item. The other queries
            // that go through ListT give their computed columns aliases in the same way.
            vSql.Append("Select NI.SeqItem,NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF, ");
            vSql.Append("NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,NI.CFOP,NI.Quantidade, ");
            vSql.Append("NI.ValorUnitComer,NI.ValorUnitario,NI.ValorDesconto,NI.ValorAcrescimo,  ");
            vSql.Append("NI.ValorProd,NI.TotalItem,NI.CST,NI.ValorBCIcms, ");
            vSql.Append("NI.PercRedBCIcms,NI.AliquotaIcms,NI.ValorIcms, ");
            vSql.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,  ");
            vSql.Append("NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota, ");
            vSql.Append("NI.IpiValor,PR.DescricaoProduto, ");
            vSql.Append("NI.PisCST,NI.PisBaseCalculo,NI.PisAliquota,NI.PisValor, ");
            vSql.Append("NI.CofinsCST,NI.CofinsBaseCalculo,NI.CofinsAliquota, ");
            vSql.Append("NI.CofinsValor,PR.MedControlado,NI.PrecoMaximo,");
            vSql.Append("NI.CEST,NI.UniComer,NI.ModBCIcms,NI.ModBCST,NI.PercMvaSubstTrib, ");
            vSql.Append("NI.ValorFrete,NI.ValorFCP, NI.AliquotaFCP,NI.ValorBCSubstTribFCP,NI.ValorSubstTribFCP,NI.AliquotaSubstTribFCP, ");
            vSql.Append("NI.vICMSSTRet,NI.pST, NI.vICMSSubstituto,NI.vBCSTRet ");
            // The inner join drops any item whose CodProduto has no row in Produto, so such lines
            // don't come back even though they exist in NfSaidaItens.
            vSql.Append("From NfSaidaItens NI ");
            vSql.Append("Inner join Produto PR ");
            vSql.Append("On NI.CodProduto = PR.CodProduto ");
            vSql.Append("Where NI.NumLanc = @NumLanc ");
            vSql.Append("And NI.CodEmpresa = @CodEmpresa  ");
            vSql.Append("Order by NI.SeqItem ");

            IDbCommand _Select = DAL.ObjectCommand();
            _Select.CommandText = vSql.ToString();
            _Select.Parameters.Add(DAL.ObjectParameter("@NumLanc", NotaCab.NumLanc));
            _Select.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", NotaCab.CodEmpresa));

            return Gerenciador.ListT<NFSaidaItens>(_Select);
        }

        /// <summary>
        /// Deletes every NFSaidaItens row of the note, matched on NumLanc and CodEmpresa. Both
        /// numbers are written into the statement text with ToString.
        /// </summary>
        public static void Excluir(NFSaidaCab NotaCab)
        {
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM NFSaidaItens Where NumLanc = " + NotaCab.NumLanc.ToString() + " AND CodEmpresa = " + NotaCab.CodEmpresa.ToString()));
        }

        /// <summary>
        /// Turns the entries of one SisPlus BalcaoEntradas note at one store into note items,
        /// finding the product in ProdutoPrincipal and the store's tax data in ProdutoLojas. Rows
        /// are read by position, so the select order must match the reader indexes in the
        /// initializer below.
        /// </summary>
        public static List<NFSaidaItens> GetImportarDevolucaoVendedores(long numeroNota, int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select CP.CodigoProduto,CP.CodigoBarra,CP.DescricaoProduto, ");
            // The quantity is cast to Decimal(18,2) with two decimal places so GetDecimal(3) can
            // read it. Columns 4, 5 and 7 are also read with GetDecimal, and 1, 2, 6 and 8 with
            // GetString.
            sql.Append("Cast(BE.Quantidade as Decimal(18,2)),BE.PVenda,BE.TotalPrecoVenda, ");
            sql.Append("CL.Tributacao,CL.AliquotaIcms,CP.CodigoNCM ");
            sql.Append("From SisPlus..BalcaoEntradas BE ");
            sql.Append("Inner Join ProdutoPrincipal CP ");
            // Dashes are stripped from the SisPlus code before matching, so a BalcaoEntradas code
            // "123-4" finds product "1234".
            sql.Append("On Replace(BE.CodigoProduto,'-','') = CP.CodigoProduto ");
            sql.Append("Inner Join ProdutoLojas CL ");
            sql.Append("On CP.CodigoProduto = CL.CodigoProduto ");
            // The single parameter @1 serves both the ProdutoLojas company and the BalcaoEntradas
            // store. The store is cast to Int, so a Loja of "007" matches company 7.
            sql.Append("And CL.CodigoEmpresa = @1 ");
            sql.Append("And Cast(BE.Loja as Int) = @1 ");
            sql.Append("And BE.NumeroNota = @2  ");

            IDbCommand comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@2", numeroNota));

            List<NFSaidaItens> listaItens = new List<NFSaidaItens>();

            using (IDataReader _reader = DAL.GetDataReader(comando))
            {
                // Counter for IdItem; it starts at 0 and is incremented before each item is built,
                // so the first item gets 1.
                int _seq = 0;

                while (_reader.Read())
                {
                    _seq++;

                    // Tributacao "T" decides the tax fields. It gives CST "00", an ICMS base equal
                    // to the line total, and an ICMS value of rate / 100 × total, so rate 18 and
                    // total 100.00 give base 100 and ICMS 18. Any other code gives CST "60" with
                    // base and ICMS 0. CFOP is fixed at "1202" for every item, and each decimal is
                    // turned to float with ToFloat.
                    NFSaidaItens item = new NFSaidaItens
                    {
                        IdItem = _seq,
                        CodProduto = _reader.GetInt64(0),
                        CodBarra = _reader.GetString(1),
                        DescricaoProduto = _reader.GetString(2),
                        Quantidade = _reader.GetDecimal(3).ToFloat(),
                        ValorUnitario = _reader.GetDecimal(4).ToFloat(),
                        TotalItem = _reader.GetDecimal(5).ToFloat(),
                        CST = _reader.GetString(6) == "T" ? "00" : "60",
                        AliquotaIcms = _reader.GetDecimal(7).ToFloat(),
                        ValorIcms = _reader.GetString(6) == "T" ? (_reader.GetDecimal(7) / 100 * _reader.GetDecimal(5)).ToFloat() : 0,
                        CFOP = "1202",
                        ValorBCIcms = _reader.GetString(6) == "T" ? _reader.GetDecimal(5).ToFloat() : 0,
                        CodNCM = _reader.GetString(8),
                    };

                    listaItens.Add(item);
                }
            }

            // The using block closes only the reader, so the command is disposed separately here.
            comando.Dispose();

            return listaItens;
        }

        /// <summary>
        /// Lists the item lines of every note of one company whose DataLancamento falls in the
        /// range, each with the seller's name. Rows come ordered by note number and then seller
        /// code.
        /// </summary>
        public static List<NFSaidaItens> GetDetalhesNota(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select NC.NumeroNota,CV.NomeVendedor, ");
            sql.Append("NC.DataLancamento,NI.CodigoProduto, ");
            sql.Append("CP.DescricaoProduto,NI.ValorUnitario,");
            sql.Append("NI.Quantidade,NI.CodigoVendedor,NI.TotalItem ,NI.ValorFCP,NI.AliquotaFCP ");
            sql.Append("From NFSaidaCab NC ");
            sql.Append("Inner Join NFSaidaItens NI ");
            sql.Append("On NC.NumeroLancamento = NI.NumeroLancamento ");
            sql.Append("Inner Join ProdutoPrincipal CP ");
            sql.Append("On NI.CodigoProduto = CP.CodigoProduto ");
            // Sellers are matched on both code and company, so a seller code reused by another
            // company doesn't pull that company's name. Items without a matching seller are
            // dropped by the inner join.
            sql.Append("Inner Join Vendedor CV ");
            sql.Append("On NI.CodigoVendedor = CV.CodigoVendedor ");
            sql.Append("And NI.CodigoEmpresa = CV.CodigoEmpresa ");
            sql.Append("Where NC.CodigoEmpresa = @1 ");
            // BETWEEN includes both ends. If DataLancamento holds times, a row later than the
            // exact time of dataFinal on the last day falls outside.
            sql.Append("And NC.DataLancamento between @2 And @3 ");
            sql.Append("Order By NC.NumeroNota,NI.CodigoVendedor ");

            IDbCommand comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@2", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@3", dataFinal));

            List<NFSaidaItens> listaItens = new List<NFSaidaItens>();

            using (IDataReader _reader = DAL.GetDataReader(comando))
            {
                // If DAL.GetDataReader returns null, the using block accepts it and the method
                // returns an empty list.
                if (_reader != null)
                {
                    while (_reader.Read())
                    {
                        // Reads by position: name from column 1, product from 3, description from
                        // 4, unit price from 5, quantity from 6, seller code from 7 and total from
                        // 8. Reordering the select list shifts these values.
                        listaItens.Add(new NFSaidaItens
                        {
                            NomeVendedor = _reader.GetString(1),
                            CodProduto = _reader.GetInt64(3),
                            DescricaoProduto = _reader.GetString(4),
                            ValorUnitario = _reader.GetDecimal(5).ToFloat(),
                            Quantidade = _reader.GetDecimal(6).ToFloat(),
                            CodVendedor = _reader.GetInt32(7),
                            TotalItem = _reader.GetDecimal(8).ToFloat()
                        });
                    }
                }
            }

            return listaItens;
        }
        #region Convenio e Conveniados

        /// <summary>
        /// Builds note items from the convenio purchases of every person listed in conveniados
        /// under the convenio whose codpessoa equals CodConvenio, for one company and date range.
        /// Each row carries the caller's NumLanc and NumNF, an empty ChaveNfe, CFOP "5929", and CST
        /// "40" with zero ICMS and substitution values. IPI CST and rate come from the company's
        /// ProdTributacao row, while the IPI base and value are zero.
        /// </summary>
        public static List<NFSaidaItens> GetItensVendaConvenio(int CodEmpresa, DateTime dataInicial, DateTime dataFinal, int NumNF, int NumLanc, long CodConvenio)
        {

            StringBuilder vSql = new StringBuilder();

            vSql.Append("select @5 as NumLanc, ");
            vSql.Append("       @1 as codempresa, ");
            vSql.Append("       '' as ChaveNfe, ");
            vSql.Append("       @6 as NumNf, ");
            vSql.Append("       res.CodProduto, ");
            vSql.Append("       Produto.CodBarra, ");
            // An NCM equal to '' is replaced by '30049090', but a NULL NCM fails the equality and
            // passes through as NULL. The CEST case below uses COALESCE, so both NULL and ''
            // become '1300100'.
            vSql.Append("       case when Produto.CodNCM = '' THEN '30049090' ELSE Produto.CodNCM END as CodNCM, '5929' as CFOP, ");
            vSql.Append("       Quant as Quantidade, ");
            vSql.Append("       ValorUnitario as ValorUnitComer, ");
            vSql.Append("       ValorUnitario as ValorUnitario, ");
            vSql.Append("       0 as ValorDesconto, ");
            vSql.Append("       0 as ValorAcrescimo, ");
            vSql.Append("       PrecoTotal as ValorProd, ");
            vSql.Append("       PrecoTotal as TotalItem, ");
            vSql.Append("       '40' as CST, ");
            vSql.Append("       0 as ValorBCIcms, ");
            vSql.Append("       0 as AliquotaIcms, ");
            vSql.Append("       0 as ValorIcms, ");
            vSql.Append("       0 as ValorBCSubstTrib, 0 as AliquotaIcmsSubstTrib, 0 as ValorIcmsSubstTrib, ");
            vSql.Append("       0 as ValorOutro, ");
            vSql.Append("       ProdTributacao.CstIPI as IpiCST, ");
            vSql.Append("       0 as IpiBaseCalculo, ");
            vSql.Append("       ProdTributacao.AliquotaIPI as IpiAliquota, ");
            vSql.Append("       0 as IpiValor, ");
            vSql.Append("       Produto.DescricaoProduto, ");
            vSql.Append("       'UN' as UniComer, ");
            vSql.Append("       case when COALESCE(Produto.CodCEST, '') = '' THEN '1300100' ELSE Produto.CodCEST END as CEST, ");
            // ROW_NUMBER over the description numbers the rows 1, 2, 3 in alphabetical order of
            // product name, so SeqItem follows the description rather than the purchase order.
            vSql.Append("       cast(ROW_NUMBER() OVER(order by produto.descricaoProduto) as int) as SeqItem ");
            vSql.Append("       from( ");
            vSql.Append("          select cc.codempresa, ");
            vSql.Append("                 cc.autorizacao, ");
            vSql.Append("                 pcc.codproduto, ");
            vSql.Append("                 sum(pcc.Quant) as Quant, ");
            vSql.Append("                 sum(pcc.PrecoTotal) as PrecoTotal, ");
            // The unit price is the group's total divided by its quantity, rounded to 2 places;
            // two rows of 10.00 for 3 units give 20.00 / 6 = 3.33, with Quant 6 and PrecoTotal
            // 20.00.
            vSql.Append("                 cast(sum(pcc.PrecoTotal) / sum(pcc.Quant) as numeric(18, 2)) as ValorUnitario ");
            vSql.Append("          from historico..comprasconvenio as cc ");
            vSql.Append("          inner join historico..prodcomprasconv as pcc on pcc.autorizacao = cc.autorizacao ");
            vSql.Append("          and pcc.codempresa = cc.codempresa ");
            vSql.Append("          and pcc.codpessoa = cc.codpessoa ");
            // The payment line is found by company and by nsu_cfp, compared with the authorization
            // cast to varchar.
            vSql.Append("          inner join caixa..cupomformapagto as cfp on cfp.codempresa_cfp = cc.codempresa ");
            vSql.Append("          and cfp.nsu_cfp = cast(cc.autorizacao as varchar) ");
            // The NFC-e item and header are tied to the payment through its coupon number
            // (nrocupom_cfp = numlanc) and the company, and the NFC-e item must hold the same
            // product as the purchase line.
            vSql.Append("          inner join caixa..nfceitens on nfceitens.codproduto = pcc.codproduto ");
            vSql.Append("          and nfceitens.codempresa = cc.codempresa ");
            vSql.Append("          and cfp.nrocupom_cfp = nfceitens.numlanc ");
            vSql.Append("          inner join caixa..nfcecab on nfcecab.codempresa = pcc.codempresa ");
            vSql.Append("          and nfcecab.numlanc = cfp.nrocupom_cfp ");
            vSql.Append("          where cc.codpessoa in ( ");
            vSql.Append("              select conveniados.codpessoa from detnew..conveniados ");
            vSql.Append("              inner join detnew..convenio on convenio.codconvenio = conveniados.CodConvenio ");
            vSql.Append("              where convenio.codpessoa = @4 ");
            vSql.Append("          ) ");
            // COALESCE turns a NULL status into '', so lines with no status are kept and only
            // status 'D' is excluded.
            vSql.Append("          and coalesce(pcc.status, '') <> 'D' ");
            // Casting cc.data to date drops the time, so a purchase at any hour of dataFinal's day
            // is included.
            vSql.Append("          and cast(cc.data as date) between @2 and @3");
            vSql.Append("          and cc.codempresa = @1 ");
            // Only payment lines with CodFPagto_Cfp 4 qualify, the same code GetCuponsConvenio
            // filters on.
            vSql.Append("          and CodFPagto_Cfp = 4 ");
            // A NULL chavenfe becomes '' and is kept, so only the value '0' is excluded. The
            // header must also have status 'F'.
            vSql.Append("          and coalesce(chavenfe, '') <> '0'");
            vSql.Append("          and nfcecab.status = 'F' ");
            // Grouping by company, authorization, product and coupon sums quantity and total per
            // product within each coupon, so the same product bought on two coupons yields two
            // item rows.
            vSql.Append("          group by cc.codempresa, cc.autorizacao, pcc.codproduto, nrocupom_cfp ");
            vSql.Append(") as res ");
            vSql.Append("inner join detnew..Produto on produto.codproduto = res.codproduto ");
            vSql.Append("inner join detnew..ProdTributacao on ProdTributacao.codproduto = res.codproduto ");
            vSql.Append("and ProdTributacao.codempresa = res.codempresa ");

            IDbCommand _command = DAL.ObjectCommand();

            _command.CommandText = vSql.ToString();

            _command.Parameters.Add(DAL.ObjectParameter("@1", CodEmpresa));
            _command.Parameters.Add(DAL.ObjectParameter("@2", dataInicial));
            _command.Parameters.Add(DAL.ObjectParameter("@3", dataFinal));
            // The value passed as CodConvenio is the one compared with convenio.codpessoa in the
            // subquery.
            _command.Parameters.Add(DAL.ObjectParameter("@4", CodConvenio));
            _command.Parameters.Add(DAL.ObjectParameter("@5", NumLanc));
            _command.Parameters.Add(DAL.ObjectParameter("@6", NumNF));

            return Gerenciador.ListT<NFSaidaItens>(_command);
        }

        /// <summary>
        /// Same query as GetItensVendaConvenio, with the same constants, defaults and numbering. It
        /// differs only in the person filter, which takes one person's purchases instead of those
        /// of every conveniado of a convenio.
        /// </summary>
        public static List<NFSaidaItens> GetItensVendaConveniado(int CodEmpresa, DateTime dataInicial, DateTime dataFinal, int NumNF, int NumLanc, long CodConveniado)
        {

            StringBuilder vSql = new StringBuilder();

            vSql.Append("select @5 as NumLanc, ");
            vSql.Append("       @1 as codempresa, ");
            vSql.Append("       '' as ChaveNfe, ");
            vSql.Append("       @6 as NumNf, ");
            vSql.Append("       res.CodProduto, ");
            vSql.Append("       Produto.CodBarra, ");
            vSql.Append("       case when Produto.CodNCM = '' THEN '30049090' ELSE Produto.CodNCM END as CodNCM, '5929' as CFOP, ");
            vSql.Append("       Quant as Quantidade, ");
            vSql.Append("       ValorUnitario as ValorUnitComer, ");
            vSql.Append("       ValorUnitario as ValorUnitario, ");
            vSql.Append("       0 as ValorDesconto, ");
            vSql.Append("       0 as ValorAcrescimo, ");
            vSql.Append("       PrecoTotal as ValorProd, ");
            vSql.Append("       PrecoTotal as TotalItem, ");
            vSql.Append("       '40' as CST, ");
            vSql.Append("       0 as ValorBCIcms, ");
            vSql.Append("       0 as AliquotaIcms, ");
            vSql.Append("       0 as ValorIcms, ");
            vSql.Append("       0 as ValorBCSubstTrib, 0 as AliquotaIcmsSubstTrib, 0 as ValorIcmsSubstTrib, ");
            vSql.Append("       0 as ValorOutro, ");
            vSql.Append("       ProdTributacao.CstIPI as IpiCST, ");
            vSql.Append("       0 as IpiBaseCalculo, ");
            vSql.Append("       ProdTributacao.AliquotaIPI as IpiAliquota, ");
            vSql.Append("       0 as IpiValor, ");
            vSql.Append("       Produto.DescricaoProduto, ");
            vSql.Append("       'UN' as UniComer, ");
            vSql.Append("       case when COALESCE(Produto.CodCEST, '') = '' THEN '1300100' ELSE Produto.CodCEST END as CEST, ");
            vSql.Append("       cast(ROW_NUMBER() OVER(order by produto.descricaoProduto) as int) as SeqItem ");
            vSql.Append("       from( ");
            vSql.Append("          select cc.codempresa, ");
            vSql.Append("                 cc.autorizacao, ");
            vSql.Append("                 pcc.codproduto, ");
            vSql.Append("                 sum(pcc.Quant) as Quant, ");
            vSql.Append("                 sum(pcc.PrecoTotal) as PrecoTotal, ");
            vSql.Append("                 cast(sum(pcc.PrecoTotal) / sum(pcc.Quant) as numeric(18, 2)) as ValorUnitario ");
            vSql.Append("          from historico..comprasconvenio as cc ");
            vSql.Append("          inner join historico..prodcomprasconv as pcc on pcc.autorizacao = cc.autorizacao ");
            vSql.Append("          and pcc.codempresa = cc.codempresa ");
            vSql.Append("          and pcc.codpessoa = cc.codpessoa ");
            vSql.Append("          inner join caixa..cupomformapagto as cfp on cfp.codempresa_cfp = cc.codempresa ");
            vSql.Append("          and cfp.nsu_cfp = cast(cc.autorizacao as varchar) ");
            vSql.Append("          inner join caixa..nfceitens on nfceitens.codproduto = pcc.codproduto ");
            vSql.Append("          and nfceitens.codempresa = cc.codempresa ");
            vSql.Append("          and cfp.nrocupom_cfp = nfceitens.numlanc ");
            vSql.Append("          inner join caixa..nfcecab on nfcecab.codempresa = pcc.codempresa ");
            vSql.Append("          and nfcecab.numlanc = cfp.nrocupom_cfp ");
            // @4 is matched directly against cc.codpessoa, so CodConveniado must be that person's
            // codpessoa. Conveniados is not consulted here.
            vSql.Append("          where cc.codpessoa = @4 ");
            vSql.Append("          and coalesce(pcc.status, '') <> 'D' ");
            vSql.Append("          and cast(cc.data as date) between @2 and @3 ");
            vSql.Append("          and cc.codempresa = @1 ");
            vSql.Append("          and CodFPagto_Cfp = 4 ");
            vSql.Append("          and coalesce(chavenfe, '') <> '0'");
            vSql.Append("          and nfcecab.status = 'F' ");
            vSql.Append("          group by cc.codempresa, cc.autorizacao, pcc.codproduto, nrocupom_cfp ");
            vSql.Append(") as res ");
            vSql.Append("inner join detnew..Produto on produto.codproduto = res.codproduto ");
            vSql.Append("inner join detnew..ProdTributacao on ProdTributacao.codproduto = res.codproduto ");
            vSql.Append("and ProdTributacao.codempresa = res.codempresa ");

            IDbCommand _command = DAL.ObjectCommand();

            _command.CommandText = vSql.ToString();

            _command.Parameters.Add(DAL.ObjectParameter("@1", CodEmpresa));
            _command.Parameters.Add(DAL.ObjectParameter("@2", dataInicial));
            _command.Parameters.Add(DAL.ObjectParameter("@3", dataFinal));
            _command.Parameters.Add(DAL.ObjectParameter("@4", CodConveniado));
            _command.Parameters.Add(DAL.ObjectParameter("@5", NumLanc));
            _command.Parameters.Add(DAL.ObjectParameter("@6", NumNF));

            return Gerenciador.ListT<NFSaidaItens>(_command);
        }

        /// <summary>
        /// Returns one line naming the coupons behind a convenio's purchases in the range: the
        /// label "CUPONS FISCAIS: " or "NFC-e: ", followed by each value and a space.
        /// </summary>
        public static string GetCuponsConvenio(int CodEmpresa, DateTime dataInicial, DateTime dataFinal, long CodConvenio)
        {
            StringBuilder retorno = new StringBuilder();

            StringBuilder sql = new StringBuilder();

            // DISTINCT removes repeated coupon, ECF and key triples when one coupon paid for
            // several purchases.
            sql.Append("select distinct NroCupom_Cfp,NRoECF_Cfp,NF.ChaveNFE  from Historico..ComprasConvenio  ");
            sql.Append("inner join caixa..cupomformapagto  ");
            sql.Append("on cupomformapagto.CodEmpresa_cfp = ComprasConvenio.CodEmpresa ");
            sql.Append("and cupomformapagto.nsu_cfp = cast(ComprasConvenio.Autorizacao as varchar) ");
            sql.Append("and cupomformapagto.CodFPagto_Cfp =4 ");
            sql.Append("inner join DETNEW..Conveniados on Conveniados.CodPessoa = ComprasConvenio.CodPessoa ");
            sql.Append("inner join DETNEW..Convenio on Convenio.CodConvenio = Conveniados.CodConvenio ");
            // The left join keeps coupons without an NFCeCab row, with ChaveNFE NULL;
            // Convert.ToString turns that DBNull into "".
            sql.Append("Left Join Caixa..NFCeCab NF ");
            sql.Append("On cupomformapagto.NroCupom_cfp = NF.NumLanc ");
            sql.Append("And cupomformapagto.CodEmpresa_cfp = NF.CodEmpresa ");
            // The = comparison needs the subquery to find one CodConvenio for the person in @4. If
            // it finds none, no rows come back, and if it finds more than one, SQL Server rejects
            // the query.
            sql.Append("where ComprasConvenio.CodEmpresa = @1 AND Conveniados.CodConvenio = (select CodConvenio from DETNEW..Convenio where CodPessoa in (@4))");
            // A coupon is dropped when it has any form-4 payment with a negative value dated in
            // the range.
            sql.Append(" and CAST(ComprasConvenio.Data as date) between @2 and @3 AND NroCupom_cfp NOT IN ( SELECT NroCupom_cfp from CAIXA..CupomFormaPagto where CodFPagto_cfp = 4 and Valor_cfp < 0 AND CAST(DataHora_cfp as date) between @2 and @3 )  ");
            // With no COALESCE here, a NULL Status makes the comparison unknown, so those
            // purchases are left out; the item queries above keep them.
            sql.Append(" and ComprasConvenio.Status <>'D' ");

            IDbCommand comando = DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            comando.Parameters.Add(DAL.ObjectParameter("@1", CodEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@2", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@3", dataFinal));
            comando.Parameters.Add(DAL.ObjectParameter("@4", CodConvenio));

            // The first row whose ECF column contains "NFCE" sets TipoCupom to 1, and nothing
            // resets it. From then on, that row and all later ones append ChaveNFE (column 2),
            // while earlier rows appended the coupon number (column 0).
            int TipoCupom = 0;

            using (IDataReader leitor = DAL.GetDataReader(comando))
            {
                while (leitor.Read())
                {
                    if (Convert.ToString(leitor.GetValue(1)).Contains("NFCE"))
                        TipoCupom = 1;

                    // Rows (15, 'ECF01', null) then (16, 'NFCE', 'K16') give "NFC-e: 15 K16 ".
                    retorno.Append(Convert.ToString(leitor.GetValue(TipoCupom == 1 ? 2 : 0)) + " ");
                }
            }

            // The label depends only on the flag after the last row, so an empty result, or one
            // where no ECF value contains "NFCE", gets "CUPONS FISCAIS: ".
            string texto = TipoCupom == 0 ? "CUPONS FISCAIS: " : "NFC-e: ";

            return texto + retorno;
        }

        /// <summary>
        /// Builds the same kind of string as GetCuponsConvenio for one person's purchases, but
        /// column 0 here is NFCeCab's NumNF rather than the coupon number. Only positive form-4
        /// payments whose header has status 'F' and a chavenfe other than '0' count.
        /// </summary>
        public static string GetCuponsConveniado(int CodEmpresa, DateTime dataInicial, DateTime dataFinal, long CodConveniado)
        {
            StringBuilder retorno = new StringBuilder();

            StringBuilder sql = new StringBuilder();

            sql.Append("select DISTINCT NumNF, ");
            sql.Append("       NRoECF_CFp, ");
            sql.Append("       chaveNFE ");
            sql.Append("from caixa..cupomformapagto ");
            sql.Append("inner join Historico..ComprasConvenio as cc on cast(cc.Autorizacao as varchar) = nsu_cfp ");
            sql.Append("and CodEmpresa_cfp = cc.CodEmpresa ");
            // The inner join with Conveniados keeps only purchases of persons listed there. The
            // date, form, value, person, company and status conditions sit in the ON clause, which
            // for inner joins filters the same way a WHERE would.
            sql.Append("inner join detnew..Conveniados on Conveniados.CodPessoa = cc.CodPessoa ");
            sql.Append("inner join caixa..NFCeCab on NFCeCab.CodEmpresa = CodEmpresa_cfp ");
            sql.Append("and NumLanc = NroCupom_Cfp ");
            // Casting data to date drops the time, so the whole of dataFinal's day is included.
            sql.Append("and cast(data as date) between @2 and @3 ");
            sql.Append("and CodFPagto_Cfp = 4 ");
            sql.Append("and Valor_Cfp > 0 ");
            sql.Append("and cc.CodPessoa = @4 ");
            sql.Append("and codempresa_cfp = @1 ");
            sql.Append("and nfcecab.status = 'F' ");
            sql.Append("and coalesce(chavenfe, '') <> '0' ");

            IDbCommand comando = DAL.ObjectCommand();

            comando.CommandText = sql.ToString();

            comando.Parameters.Add(DAL.ObjectParameter("@1", CodEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@2", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@3", dataFinal));
            comando.Parameters.Add(DAL.ObjectParameter("@4", CodConveniado));

            int TipoCupom = 0;

            using (IDataReader leitor = DAL.GetDataReader(comando))
            {
                while (leitor.Read())
                {
                    if (Convert.ToString(leitor.GetValue(1)).Contains("NFCE"))
                        TipoCupom = 1;

                    retorno.Append(Convert.ToString(leitor.GetValue(TipoCupom == 1 ? 2 : 0)) + " ");
                }
            }

            string texto = TipoCupom == 0 ? "CUPONS FISCAIS: " : "NFC-e: ";

            return texto + retorno;
        }

        #endregion

        /// <summary>
        /// Summarizes sales per seller for one company and period, reusing the item fields.
        /// Quantidade holds the count of distinct notes, ValorUnitario the summed quantity and
        /// TotalItem the summed total. A seller with two notes whose items have quantities 3 and 5
        /// and totals 30 and 50 gets 2, 8 and 80.
        /// </summary>
        public static List<NFSaidaItens> GetResumoVendedor(DateTime dataInicial, DateTime dataFinal, int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CV.NomeVendedor, NI.CodigoVendedor,");
            // COUNT yields an integer; the cast to decimal lets the reader use GetDecimal(2), as
            // it does for the two sums.
            sql.Append("Cast(COUNT(Distinct(NC.NumeroNota)) as decimal(18,2)), ");
            sql.Append("Sum(NI.Quantidade),Sum(NI.TotalItem) ");
            sql.Append("From NFSaidaCab NC ");
            sql.Append("Inner Join NFSaidaItens NI ");
            sql.Append("On NC.NumeroLancamento = NI.NumeroLancamento ");
            sql.Append("Inner Join Vendedor CV ");
            sql.Append("On NI.CodigoVendedor = CV.CodigoVendedor ");
            sql.Append("And NI.CodigoEmpresa = CV.CodigoEmpresa ");
            sql.Append("Where NC.CodigoEmpresa = @1 ");
            sql.Append("And NC.DataLancamento between @2 And @3 ");
            sql.Append("Group by NI.CodigoVendedor,CV.NomeVendedor ");
            sql.Append("Order By NI.CodigoVendedor ");

            IDbCommand comando = DAL.ObjectCommand();
            comando.CommandText = sql.ToString();
            comando.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@2", dataInicial));
            comando.Parameters.Add(DAL.ObjectParameter("@3", dataFinal));

            List<NFSaidaItens> listaItens = new List<NFSaidaItens>();

            using (IDataReader _reader = DAL.GetDataReader(comando))
            {
                if (_reader != null)
                {
                    while (_reader.Read())
                    {
                        listaItens.Add(new NFSaidaItens
                        {
                            NomeVendedor = _reader.GetString(0),
                            CodVendedor = _reader.GetInt32(1),
                            Quantidade = _reader.GetDecimal(2).ToFloat(),
                            ValorUnitario = _reader.GetDecimal(3).ToFloat(),
                            TotalItem = _reader.GetDecimal(4).ToFloat()
                        });
                    }
                }
            }

            return listaItens;
        }



        /// <summary>
        /// Reads the items of one NFC-e from CAIXA's NFCeItens by company, NumLanc and the NumNF
        /// given as text. It goes through DbHelper and GetListaObjetos instead of DAL and
        /// Gerenciador.
        /// </summary>
        public static List<NFSaidaItens> ConsultaNFCe(int codEmpresa, long numLanc, string numNF)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT [CodEmpresa],[NumLanc],[NumNF],[SeqItem],[CodProduto],[CodBarra],[DescricaoProduto],[CodNCM],[CFOP],[Quantidade],[ValorUnitario],[ValorDesconto],[ValorProd],[TotalItem],[Origem],[CST],[ModBCIcms],[PercRedBCIcms],[ValorBCIcms],[AliquotaIcms],[ValorIcms],[ModBCST],[ValorBCSubstTrib],[AliquotaIcmsSubstTrib],[ValorIcmsSubstTrib],[ValorOutro],[IpiCST],[IpiBaseCalculo],[IpiAliquota],[IpiValor],[PisCST],[PisBaseCalculo],[PisAliquota],[PisValor],[CofinsCST],[CofinsBaseCalculo],[CofinsAliquota],[CofinsValor],[CodVendedor],[ValorFrete],[ValorSeguro],[ValorTotTributo],[UniComer],[CEST],[SerieNF],[AliquotaFCP],[ValorFCP] FROM [CAIXA].[dbo].[NFCeItens] Where CodEmpresa = @codEmpresa And NumLanc = @numLanc  And numNF = @numNF ");

            var comando = DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text);
            comando.AddParametros("@CodEmpresa", codEmpresa);
            comando.AddParametros("@numLanc", numLanc);
            comando.AddParametros("@numNF", numNF);

            return new DbHelper().GetListaObjetos<NFSaidaItens>(comando);
        }

        /// <summary>
        /// Returns the payment lines of the same NFC-e as a DataTable. The constant '' CNPJAdm
        /// column gives the table that column, with an empty value in every row.
        /// </summary>
        public static System.Data.DataTable ConsultaPagtoNFCe(int codEmpresa, long numLanc, string numNF)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("CodEmpresa,NumLanc,NumNF, ");
            sql.Append("TipoPagto,ValorPagto,TipoIntegra, ");
            sql.Append("TipoBandeira,NSU,'' CNPJAdm ");
            sql.Append("From Caixa..NFCeFormaPagto ");
            sql.Append("Where CodEmpresa = @codEmpresa ");
            sql.Append("And NumLanc = @numLanc ");
            sql.Append("And numNF = @numNF ");

            IDbCommand comando = DAL.ObjectCommand(sql.ToString());
            comando.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            comando.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));
            comando.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));

            return DAL.GetDataTable(comando);
        }

        /// <summary>
        /// Lists the items of outgoing notes emitted in the range for one company, filtering NumNF
        /// and ChaveNFe with LIKE. A caller passes "%" to skip a filter, and a value without
        /// wildcards to match exactly. Rows come ordered by note number, then product description.
        /// </summary>
        public static List<NFSaidaItens> ConsultaItensNFPeriodo(DateTime dataInicial, DateTime dataFinal, string numNF, string chaveNFe, int codEmpresa)
        {
            StringBuilder vSql = new StringBuilder();
            vSql.Append("Select NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF, ");
            vSql.Append("NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,NI.CFOP,NI.Quantidade, ");
            vSql.Append("NI.ValorUnitComer,NI.ValorDesconto,NI.ValorAcrescimo,  ");
            // The unit price is recomputed as TotalItem / Quantidade rounded to 2 places, and
            // TotalItem as that price times the quantity, so a total of 10.00 over 3 units gives
            // 3.33 and a new total of 9.99. Every matched item needs a nonzero Quantidade, since
            // the division uses it.
            vSql.Append("Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2))ValorUnitario, ");
            vSql.Append("(Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2)) * NI.Quantidade)TotalItem, ");
            vSql.Append("NI.ValorProd,NI.CST,NI.ValorBCIcms,NI.AliquotaIcms,NI.ValorIcms, ");
            vSql.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,  ");
            vSql.Append("NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota, ");
            vSql.Append("NI.IpiValor,PR.DescricaoProduto, ");
            vSql.Append("NC.DataEmissao,PR.PisCofins,NI.CEST,NI.UniComer, ");
            vSql.Append("NC.CodPessoa, PE.Nome NomePessoa ");
            vSql.Append("From NfSaidaItens NI ");
            vSql.Append("Inner Join NfSaidaCab NC ");
            vSql.Append("ON  NI.NumLanc = NC.NumLanc ");
            vSql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            // The inner joins with Produto and Pessoa drop items whose product, or whose note's
            // person, has no row.
            vSql.Append("Inner join Produto PR ");
            vSql.Append("On NI.CodProduto = PR.CodProduto ");
            vSql.Append("Inner Join Pessoa PE ");
            vSql.Append("On NC.CodPessoa = PE.CodPessoa ");
            vSql.Append("Where NC.DataEmissao between @dataInicial And @dataFinal ");
            vSql.Append("And NC.CodEmpresa = @CodEmpresa  ");
            vSql.Append("And NC.NumNF Like @numNF ");
            vSql.Append("And NC.ChaveNFe Like @chaveNFe ");
            vSql.Append("Order by NC.NumNF,PR.DescricaoProduto ");

            IDbCommand _command = DAL.ObjectCommand();

            _command.CommandText = vSql.ToString();

            _command.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            _command.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            _command.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            _command.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));
            _command.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));

            return Gerenciador.ListT<NFSaidaItens>(_command);
        }

        /// <summary>
        /// Same query as ConsultaItensNFPeriodo without the ChaveNFe filter. Its name differs from
        /// that method only in the case of "Nf", and the two are told apart by their parameter
        /// lists.
        /// </summary>
        public static List<NFSaidaItens> ConsultaItensNfPeriodo(DateTime dataInicial, DateTime dataFinal, string numNF, int codEmpresa)
        {
            StringBuilder vSql = new StringBuilder();
            vSql.Append("Select NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF, ");
            vSql.Append("NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,");
            // The quantity is returned a second time under the name QtdComer.
            vSql.Append("NI.CFOP,NI.Quantidade,NI.Quantidade QtdComer, ");
            vSql.Append("NI.ValorUnitComer,NI.ValorDesconto,NI.ValorAcrescimo,  ");
            vSql.Append("Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2))ValorUnitario, ");
            vSql.Append("(Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2)) * NI.Quantidade)TotalItem, ");
            vSql.Append("NI.ValorProd,NI.CST,NI.ValorBCIcms,NI.AliquotaIcms,NI.ValorIcms, ");
            vSql.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,  ");
            vSql.Append("NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota, ");
            vSql.Append("NI.IpiValor,PR.DescricaoProduto, ");
            vSql.Append("NC.DataEmissao,PR.PisCofins,NI.CEST,NI.UniComer, ");
            vSql.Append("NC.CodPessoa, PE.Nome NomePessoa ");
            vSql.Append("From NfSaidaItens NI ");
            vSql.Append("Inner Join NfSaidaCab NC ");
            vSql.Append("ON  NI.NumLanc = NC.NumLanc ");
            vSql.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            vSql.Append("Inner join Produto PR ");
            vSql.Append("On NI.CodProduto = PR.CodProduto ");
            vSql.Append("Inner Join Pessoa PE ");
            vSql.Append("On NC.CodPessoa = PE.CodPessoa ");
            vSql.Append("Where NC.DataEmissao between @dataInicial And @dataFinal ");
            vSql.Append("And NC.CodEmpresa = @CodEmpresa  ");
            vSql.Append("And NC.NumNF Like @numNF ");
            vSql.Append("Order by NC.NumNF,PR.DescricaoProduto ");

            IDbCommand _command = DAL.ObjectCommand();

            _command.CommandText = vSql.ToString();

            _command.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            _command.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            _command.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            _command.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));

            return Gerenciador.ListT<NFSaidaItens>(_command);
        }
    }
}
