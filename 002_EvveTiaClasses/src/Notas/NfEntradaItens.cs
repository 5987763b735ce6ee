/*
 * Reads, matches, prices and books the item lines of incoming invoices stored in NfEntradaItens,
 * and the class carries those lines' mapped properties. UpdateCorrelacaoNfItens links lines whose
 * CodProduto is still 0 to catalog products by barcode, and GetProdutosSemCorrelacao then lists
 * the lines still at 0. The pricing methods load item rows joined with product, price and
 * pricing-rule tables into a DataTable, add computed columns and fill in suggested cost, sale,
 * tier, promotion and maximum prices for each row. The two date-range methods run their own query,
 * hand the result to a per-invoice overload through its Dt parameter, and then keep one row per
 * product. The stock and last-entry methods build IDbCommand lists from the item rows, and the
 * Consulta methods list items by launch date.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Produtos;
using EvveTia.Classes.Relatorios;
using DevComponents.DotNetBar;
using DalviZa;
using DalviZa.Db;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// Binds the class to the NfEntradaItens rows under the DETNEW.. prefix; the generic helpers
    /// used by GetProdutosSemCorrelacao and UpdateItemNfe receive this type. Properties marked
    /// Coluna(NAO_MAPEADA = true) are kept out of the column mapping and get values only from query
    /// aliases, such as PercDesc and StatusProd in GetItensNfe or DataEmissao in the Consulta
    /// methods.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NfEntradaItens : NFBaseItens
    {

        /// <summary>
        /// ConfDivergencia starts as "N" and the other Conf fields start empty or at zero, as the
        /// constructor sets them. GetItensNfe reads all five back from the table.
        /// </summary>
        public string ConfDivergencia { get; set; }
        public string ConfObservacao { get; set; }
        public int ConfTipoOperacao { get; set; }
        public float ConfQtdDivergencia { get; set; }
        public float ConfQuantidade { get; set; }
        /// <summary>
        /// Kept apart from CFOP. The constructor leaves CFOPNF empty while CFOP starts as "0", and
        /// GetItensNfe and the Consulta methods select both.
        /// </summary>
        public string CFOPNF { get; set; }

        /// <summary>
        /// Not mapped, so it is never saved. It stays 0 unless a caller or a query alias fills it.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float QuantPedido { get; set; }

        /// <summary>
        /// Overrides the base property and stays mapped. UpdateCorrelacaoNfItens writes it from
        /// Produto.EmbCompraQtd, and the Consulta methods fill it from that product column instead
        /// of from the item row.
        /// </summary>
        public override int QtdEmbCompra { get; set; }

        /// <summary>
        /// Filled from Produto.MedAntibiotico by the GetItensNfe join.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string MedAntibiotico { get; set; }

        public string StatusDiverg { get; set; }

        /// <summary>
        /// Comes from NfEntradaCab.DataEmissao in the Consulta methods.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public DateTime DataEmissao { get; set; }

        /// <summary>
        /// Filled only by the PercDesc alias that GetItensNfe computes.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float PercDesc { get; set; }

        /// <summary>
        /// Product status, read from Produto.Status through the StatusProd alias in GetItensNfe.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string StatusProd { get; set; }
        /// <summary>
        /// Gives every mapped field a non-null starting value, so a new item can be saved as it is.
        /// CodProduto 0 is the value that GetProdutosSemCorrelacao and UpdateCorrelacaoNfItens
        /// search for. Quantidade and QtdComer start at 1; the SQL in this class divides TotalItem
        /// by Quantidade and multiplies EmbCompraQtd by QtdComer, so neither value starts at 0.
        /// </summary>
        public NfEntradaItens()
        {
            this.NumLanc = 0;
            this.CodEmpresa = 0;
            this.SeqItem = 0;
            this.ChaveNFE = string.Empty;
            this.NumNF = string.Empty;
            this.CodProduto = 0;
            // The "0" barcode can never match a product, because UpdateCorrelacaoNfItens only
            // compares barcodes longer than five characters.
            this.CodProdFornec = "0";
            this.CodBarra = "0";
            this.DescrProdFornec = string.Empty;
            this.CodNCM = string.Empty;
            this.Genero = string.Empty;
            this.CFOP = "0";
            this.UniComer = "UN";
            this.QtdComer = 1;
            this.Quantidade = 1;
            this.ValorUnitComer = 0;
            this.ValorUnitario = 0;
            this.ValorDesconto = 0;
            this.ValorAcrescimo = 0;
            this.ValorProd = 0;
            this.TotalItem = 0;
            this.Origem = string.Empty;
            this.CST = "00";
            this.ModBCIcms = string.Empty;
            this.PercRedBCIcms = 0;
            this.ValorBCIcms = 0;
            this.AliquotaIcms = 0;
            this.ValorIcms = 0;
            this.ModBCST = string.Empty;
            this.ValorBCSubstTrib = 0;
            this.AliquotaIcmsSubstTrib = 0;
            this.ValorIcmsSubstTrib = 0;
            this.ValorOutro = 0;
            this.IpiCST = "0";
            this.IpiBaseCalculo = 0;
            this.IpiAliquota = 0;
            this.IpiValor = 0;
            this.CFOPNF = string.Empty;
            this.ConfDivergencia = "N";
            this.ConfObservacao = string.Empty;
            this.ConfTipoOperacao = 0;
            this.ConfQtdDivergencia = 0;
            this.ConfQuantidade = 0;
            this.PrecoMaximo = 0;
            this.InfAdicionais = string.Empty;
            this.DescricaoProduto = string.Empty;
            this.InfAdicionais = string.Empty;
            this.QuantPedido = 0;
            // Left null, not empty. The Consulta queries use COALESCE(NI.CEST, PR.CodCEST), so a
            // NULL CEST in the table falls back to the product's code.
            this.CEST = null;
        }

        /// <summary>
        /// After UpdateCorrelacaoNfItens has run, this returns the lines of one invoice that
        /// barcode matching could not link. The SELECT is built from the mapped properties of a
        /// fresh instance, and ListT adds the key filter.
        /// </summary>
        public static List<NfEntradaItens> GetProdutosSemCorrelacao(string chaveNfe)
        {
            StringBuilder SqlCmd = CommandSql.SelectObjectToFieldsSql<NfEntradaItens>(new NfEntradaItens());
            
            IDbCommand oDBcommand = DAL.ObjectCommand();
            
            // The names ChaveNfe and CodProduto pair in order with chaveNfe and the string "0".
            return Gerenciador.ListT<NfEntradaItens>(SqlCmd, new StringBuilder("ChaveNfe,CodProduto"), new List<object> { chaveNfe, "0" });
        }

        /// <summary>
        /// Links the unmatched items of one invoice, and its lot rows, to catalog products in one
        /// batch of three statements. Each statement finds products by barcode in the union of
        /// Produto.CodBarra and ProdCodBarra.CodBarra, both limited to barcodes longer than five
        /// characters, so defaults such as "0" never match. All three statements only touch rows
        /// whose CodProduto is still 0, so running the method again leaves already linked rows
        /// alone.
        /// </summary>
        public static void UpdateCorrelacaoNfItens(string chaveNfe)
        {
            // The first UPDATE copies PrecoMaximo from the invoice's lot rows onto unmatched items
            // whose own PrecoMaximo is 0, matching lots by ChaveNFE, NumLanc, CodEmpresa and
            // CodProdFornec. It has to run before the second statement, which sets CodProduto and
            // would remove those items from its CodProduto = 0 filter. The second sets product,
            // pack size and unit figures: QtdComer 2 with EmbCompraQtd 12 and TotalItem 48.00
            // gives Quantidade 24 and ValorUnitario 2.00. The third links the lot rows by their
            // own barcode.
            StringBuilder cmd = new StringBuilder(@"UPDATE
	                                            NI
                                            set PrecoMaximo = PL.PrecoMaximo
                                            From
	                                            DETNEW..NfEntradaItens NI
	                                            INNER JOIN
		                                            (
			                                            Select
				                                            CodProduto
			                                              , CodBarra
			                                            FROM
				                                            DETNEW..Produto
			                                            WHERE
				                                            Len(CodBarra) > 5
			                                            UNION ALL
			                                            Select
				                                            CodProduto
			                                              , CodBarra
			                                            FROM
				                                            DETNEW..ProdCodBarra
			                                            Where
				                                            Len(CodBarra) > 5
		                                            )
		                                            as CB
		                                            on
			                                            NI.CodBarra = CB.CodBarra
	                                            Inner join
		                                            DETNEW..Produto PR
		                                            On
			                                            CB.CodProduto = PR.CodProduto
	                                            LEFT JOIN
		                                            DETNEW..NfEntradaProdLotes PL
		                                            on
			                                            PL.ChaveNfe          = NI.ChaveNFE
			                                            and PL.NumLanc       = NI.NumLanc
			                                            AND PL.CodEmpresa    = NI.CodEmpresa
			                                            AND PL.CodProdFornec = NI.CodProdFornec
                                            Where
	                                            NI.ChaveNfe                     = @ChaveNfe
	                                            AND NI.CodProduto               = 0
	                                            and NI.PrecoMaximo              = 0
	                                            and COALESCE(PL.PrecoMaximo, 0) > 0
                                            ;

                                            Update
	                                            NI
                                            Set NI.CodProduto    = PR.CodProduto
                                              , NI.qtdembCompra  = PR.EmbCompraQtd
                                              , NI.Quantidade    = (PR.EmbCompraQtd * NI.QtdComer)
                                              , NI.ValorUnitario = (NI.TotalItem    / (PR.EmbCompraQtd * NI.QtdComer))
                                            From
	                                            DETNEW..NfEntradaItens NI
	                                            INNER JOIN
		                                            (
			                                            Select
				                                            CodProduto
			                                              , CodBarra
			                                            FROM
				                                            DETNEW..Produto
			                                            WHERE
				                                            Len(CodBarra) > 5
			                                            UNION ALL
			                                            Select
				                                            CodProduto
			                                              , CodBarra
			                                            FROM
				                                            DETNEW..ProdCodBarra
			                                            Where
				                                            Len(CodBarra) > 5
		                                            )
		                                            as CB
		                                            on
			                                            NI.CodBarra = CB.CodBarra
	                                            Inner join
		                                            DETNEW..Produto PR
		                                            On
			                                            CB.CodProduto = PR.CodProduto
                                            Where
	                                            NI.ChaveNfe       = @ChaveNfe
	                                            And NI.CodProduto = 0
                                            ;

                                            Update
	                                            NB
                                            Set NB.CodProduto = PR.CodProduto
                                            From
	                                            DETNEW..nfentradaprodlotes NB
	                                            INNER JOIN
		                                            (
			                                            Select
				                                            CodProduto
			                                              , CodBarra
			                                            FROM
				                                            DETNEW..Produto
			                                            WHERE
				                                            Len(CodBarra) > 5
			                                            UNION ALL
			                                            Select
				                                            CodProduto
			                                              , CodBarra
			                                            FROM
				                                            DETNEW..ProdCodBarra
			                                            Where
				                                            Len(CodBarra) > 5
		                                            )
		                                            as CB
		                                            on
			                                            NB.CodBarra = CB.CodBarra
	                                            Inner join
		                                            DETNEW..Produto PR
		                                            On
			                                            CB.CodProduto = PR.CodProduto
                                            Where
	                                            NB.ChaveNfe       = @ChaveNfe
	                                            And NB.CodProduto = 0");

            // One command carries the whole batch, and the single @ChaveNfe parameter is shared by
            // all three statements.
            IDbCommand oDBcommand = DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text);
            oDBcommand.AddParametros("@ChaveNfe", chaveNfe);
            // Runs with replication mode FILIAIS passed to DbHelper.
            new DbHelper().ExecuteNonQuery(oDBcommand, eTipoReplicacao.FILIAIS);
        }

        /// <summary>
        /// Loads the lines of one invoice launch in SeqItem order, with product and price data. The
        /// inner joins to Produto and to ProdPreco for the same company drop lines whose CodProduto
        /// is 0 or that have no price row for that company, so the list can be shorter than the
        /// invoice.
        /// </summary>
        public static List<NfEntradaItens> GetItensNfe(long numLanc, int codEmpresa)
        {
            var cmd = new StringBuilder();
            cmd.Append("Select NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF, ");
            cmd.Append("NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,NI.CFOP,NI.Quantidade, ");
            cmd.Append("NI.ValorUnitComer,NI.ValorUnitario,NI.ValorDesconto,NI.ValorAcrescimo,  ");
            cmd.Append("NI.ValorProd,NI.TotalItem,NI.CST,NI.ValorBCIcms,NI.AliquotaIcms,NI.ValorIcms, ");
            cmd.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,  ");
            cmd.Append("NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota, ");
            cmd.Append("NI.IpiValor,PR.DescricaoProduto,PR.MedControlado, ");
            cmd.Append("NI.ConfDivergencia,NI.ConfObservacao,NI.ConfTipoOperacao, ");
            cmd.Append("NI.ConfQtdDivergencia,NI.ConfQuantidade, ");
            cmd.Append("NI.QtdComer,NI.QtdEmbCompra, ");
            cmd.Append("PP.PrecoVenda,NI.PrecoMaximo,PP.PrecoPromocao, ");
            cmd.Append("NI.CFOPNF,NI.DescrProdFornec,NI.ModBCIcms, ");
            cmd.Append("PR.MedAntibiotico, PR.MedControlado, ");
            // Discount as a percentage of the product value: ValorDesconto 5.00 on ValorProd 50.00
            // gives 10.
            cmd.Append("((NI.ValorDesconto / NI.ValorProd)*100) as PercDesc,");
            cmd.Append("PR.Status as StatusProd,NI.PercRedBCIcms, PR.Fracionado ");
            cmd.Append("From NfEntradaItens NI ");
            cmd.Append("Inner join Produto PR ");
            cmd.Append("On NI.CodProduto = PR.CodProduto ");
            cmd.Append("Inner Join ProdPreco PP ");
            cmd.Append("On NI.CodProduto = PP.CodProduto ");
            cmd.Append("And NI.CodEmpresa = PP.CodEmpresa ");
            cmd.Append("Where NI.NumLanc = @NumLanc ");
            cmd.Append("And NI.CodEmpresa = @CodEmpresa  ");
            cmd.Append("Order by NI.SeqItem ");

            var oDBcommand = DAL.ObjectCommand();
            oDBcommand.CommandText = cmd.ToString();
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@NumLanc", numLanc));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));

            // The aliases StatusProd and PercDesc carry the names of this class's properties.
            return Gerenciador.ListT<NfEntradaItens>(oDBcommand);
        }

        /// <summary>
        /// Returns price data for every product in the price groups involved, for the invoice's
        /// company. The groups come from gruposPrecos when it is given, otherwise from the distinct
        /// CodGrupoPreco of the invoice's linked products; group 1, and any value that is not above
        /// 1, are left out. Each ProdPreco carries the price group in its CodEmpresa property, not
        /// a company code. Any exception yields an empty list.
        /// </summary>
        public static List<ProdPreco> GetGrupoPrecoItensNfe(NfEntradaCab nfCab, List<string> gruposPrecos = null)
        {
            try
            {
                List<Int32> codigos = new List<Int32>();

                StringBuilder cmd = new StringBuilder();
                IDbCommand oDBcommand = DAL.ObjectCommand();
                List<ProdPreco> retLeitor = new List<ProdPreco>();

                // Each string goes through Convert.ToInt32. A non-numeric entry throws, and the
                // method then returns the empty list from the catch.
                if (gruposPrecos != null) { gruposPrecos.ForEach(i => codigos.Add(Convert.ToInt32(i))); }
                else
                {
                    cmd.Append("Select DISTINCT PP.CodGrupoPreco ");
                    cmd.Append("From Produto PP ");
                    cmd.Append("Inner Join NfEntradaItens NI ");
                    cmd.Append("On NI.CodProduto = PP.CodProduto ");
                    // NumLanc and CodEmpresa are written into the SQL text, while the invoice key
                    // is passed through @ChaveNFE.
                    cmd.Append("Where NI.NumLanc = " + nfCab.NumLanc + " ");
                    cmd.Append("And NI.ChaveNFE = @ChaveNFE ");
                    cmd.Append("And NI.CodEmpresa = " + nfCab.CodEmpresa + " ");
                    cmd.Append("AND COALESCE(PP.CodGrupoPreco,0) > 1 ");

                    oDBcommand.CommandText = cmd.ToString();
                    oDBcommand.Parameters.Add(DAL.ObjectParameter("@ChaveNFE", nfCab.ChaveNFE));

                    var leitor = DAL.GetDataReader(oDBcommand);
                    while (leitor.Read())
                    {
                        codigos.Add(Convert.ToInt32(leitor.GetValue(0)));
                    }
                }
                // Removes only the first 1 in the list. The second query's
                // COALESCE(PP.CodGrupoPreco,0) > 1 filter still keeps group 1 and NULL out of the
                // result if more copies remain.
                codigos.Remove(1);

                // When no group is left, no query runs and an empty list comes back.
                if (codigos.Count > 0)
                {
                    cmd = new StringBuilder();
                    cmd.Append("Select DISTINCT PP.CodProduto, PP.CodGrupoPreco, PPR.PrecoVenda, PPR.PrecoCusto, PPR.PrecoFabrica ");
                    // Reads from a different database prefix than the DETNEW.. used by the rest of
                    // this class.
                    cmd.Append("From soldarenNEW..Produto PP ");
                    cmd.Append("INNER JOIN soldarenNEW..ProdPreco PPR");
                    cmd.Append(" ON PPR.CodProduto = PP.CodProduto");

                    // Company 0 reads the prices of company 1.
                    if (nfCab.CodEmpresa == 0)
                    {
                        cmd.Append(" AND PPR.CodEmpresa = 1 ");
                    }
                    else
                    {
                        cmd.Append(" AND PPR.CodEmpresa =" + nfCab.CodEmpresa + " ");
                    }

                    // The codes go into an IN list through ToStringIn. Every product in those
                    // groups comes back, not only the products on the invoice.
                    cmd.Append("WHERE PP.CodGrupoPreco IN (" + codigos.ToStringIn() + ") AND COALESCE(PP.CodGrupoPreco,0) > 1 ");

                    oDBcommand = DAL.ObjectCommand();

                    oDBcommand.CommandText = cmd.ToString();
                    var leitor = DAL.GetDataReader(oDBcommand);
                    while (leitor.Read())
                    {
                        // Column 1 is CodGrupoPreco and is stored in CodEmpresa. Prices are
                        // converted to float with Convert.ToSingle.
                        retLeitor.Add(new ProdPreco
                        {
                            CodProduto = Convert.ToInt32(leitor.GetValue(0)),
                            CodEmpresa = Convert.ToInt32(leitor.GetValue(1)),
                            PrecoVenda = Convert.ToSingle(leitor.GetValue(2)),
                            PrecoCusto = Convert.ToSingle(leitor.GetValue(3)),
                            PrecoFabrica = Convert.ToSingle(leitor.GetValue(4))
                        });
                    }
                    return retLeitor;
                }
                else
                {
                    return new List<ProdPreco>();
                }
            }
            catch (Exception)
            {
                // Catches every database or conversion error, so a caller cannot tell a failure
                // apart from an invoice with no groups.
                return new List<ProdPreco>();
            }

        }

        /// <summary>
        /// Builds price suggestions for products received on invoices accepted between two dates,
        /// one row per product. For each product the query keeps the item rows of its latest
        /// accepted invoice. Those rows go through the per-invoice overload via its Dt parameter,
        /// and the result is then cut to one row per product holding the highest suggested sale and
        /// cost. CodZona -1 turns the company filter off; any other value limits rows to the
        /// companies that ZonaPreco.BuscaEmpZona returns, provided ZonaPreco.TemZonas reports
        /// zones.
        /// </summary>
        public static DataTable GetAltPrecosItensNfe2(DateTime DataIni, DateTime DataFim, bool incluiUltCusto = false, int CodZona = -1)
        {
            bool temZona = ZonaPreco.TemZonas();
            List<Int32> empZonas = new List<Int32>();

            // A value of -1 forces the zone filter off regardless of TemZonas. Any other value
            // leaves temZona with TemZonas' answer and loads empZonas.
            if(CodZona == -1)
            {
                temZona = false;
            }
            else
            {
                empZonas = ZonaPreco.BuscaEmpZona(CodZona);
            }

            // When W_NAOEXIBCANCALL is "1", products with Status 'C' are excluded.
            bool exibArqCanc = ConfiguracaoGeral.W_NAOEXIBCANCALL == "1";
            bool tabelaAtualizacao = ConfiguracaoGeral.W_ALTERAPRECOSBASE == "1";
            string codigo = "";
            StringBuilder cmd = new StringBuilder();

            // When incluiUltCusto is set, the batch first fills #Virtual with the old cost values
            // logged in Historico..AlteracoesProd, building DataHora from the DataAlt and HoraAlt
            // text columns. Any earlier #Virtual in the same session is dropped first.
            if (incluiUltCusto)
            {
                cmd.Append("IF OBJECT_ID('tempdb..#Virtual') IS NOT NULL DROP TABLE #Virtual;");
                cmd.Append("CREATE TABLE #Virtual (CodProduto int, ValorAntigo varchar(10), DataHora datetime);");
                cmd.Append("CREATE CLUSTERED INDEX IDX_CodProduto ON #Virtual(CodProduto);");
                cmd.Append("INSERT INTO #Virtual ");
                cmd.Append("SELECT CodProduto, ValorAntigo, CAST(DataAlt + ' ' + HoraAlt AS DATETIME) AS DataHora ");
                cmd.Append("FROM Historico..AlteracoesProd WHERE DescCampo = 'PrecoCusto';");
            }
            cmd.Append("select * from( ");
            cmd.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            cmd.Append("PP.CodFabricante, ");
            cmd.Append("PF.NomeFantasia,PE.PrecoCusto,PE.PrecoVenda,PE.PrecoFabrica, ");
            cmd.Append("PE.PrecoMaximo,PE.PrecoVenda2, ");
            // Invoice maximum divided by the pack size: PrecoMaximo 120.00 with QtdEmbCompra 12
            // gives 10.00. A pack size of 0 gives 1 instead of a division error.
            cmd.Append("CASE WHEN  NI.QtdEmbCompra = 0 THEN  1 ELSE CAST(NI.PrecoMaximo / NI.QtdEmbCompra AS NUMERIC(18,2)) END as PMCNF, ");
            cmd.Append("PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, ");
            cmd.Append("PE.PrecoVenda2 as PrecoVenda2Antigo,PE.PrecoVenda3 as PrecoVenda3Antigo,PE.PrecoVenda4 as PrecoVenda4Antigo,");
            cmd.Append("PPR.DescricaoPrecificacao,PPR.Arredondamento,PPR.RefCalcPmaximo,PPR.PrecCalcPmaximo,PPR.MargemLucro2,PPR.MargemLucro3,PPR.MargemLucro4, ");
            cmd.Append(" PPR.ValorArredondamento,PPR.PrecoReferencia,");
            cmd.Append(" PPR.AlteraPreco,PPR.TipoMargem,PPR.AbaixarPreco,PPR.MargemLucro,");
            cmd.Append("NI.TotalItem,NI.Quantidade,NI.ValorProd,PL.Status, ");
            cmd.Append("PE.PrecoVenda as PrecoVendaAntigo,PE.PrecoCusto as PrecoCustoAntigo,PE.PrecoFabrica as PrecoFabricaAntigo,PE.PrecoPromocao as PrecoPromocaoAntigo, ");
            cmd.Append("cast((NI.TotalItem / NI.Quantidade) as decimal(18, 2)) as CustoNF,PP.CodGrupoPreco,PPR.UtilizaDF,PPR.DigitoFinal,NI.ValorDesconto,PE.PerCom, PE.PrecoDelimitador, PE.PrecoDelimitador as PrecoDelimitadorAntigo, PE.PrecoMaximo as PrecoMaximoAntigo, PE.PrecoMaximo as MaximoSugerido ");
            if (incluiUltCusto)
            {
                // The latest logged old cost for each product, ordered by DataHora.
                cmd.Append(",(SELECT TOP 1 AP.ValorAntigo FROM #Virtual AP WHERE AP.CodProduto = PP.CodProduto ORDER BY AP.DataHora desc) AS UltPrecoCusto ");
            }
            // rank numbers each product's rows starting from the most recent acceptance. The outer
            // filter rank = 1 keeps every item row of that latest invoice, so a product can keep
            // more than one row if it appears twice on the invoice or if two invoices share the
            // timestamp.
            cmd.Append(",DataHoraAceiteNF,rank() OVER(PARTITION BY PP.CodProduto ORDER BY DataHoraAceiteNF desc) as rank, NI.SeqItem");
            cmd.Append(" From Produto PP ");
            cmd.Append(" Inner Join ProdLoja PL ON PP.CodProduto = PL.CodProduto");
            cmd.Append(" Inner Join ProdFabricante PF ON PP.CodFabricante = PF.CodFabricante ");
            cmd.Append(" Inner Join ProdPreco PE ON PL.CodProduto = PE.CodProduto And PL.CodEmpresa = PE.CodEmpresa ");
            cmd.Append(" Inner Join ProdPrecificacao PPR On PPR.CodPrecificacao = PL.CodPrecificacao ");
            // These are left joins, but the WHERE on DataHoraAceiteNF is not true for NULL.
            // Products with no invoice in the range therefore drop out, just as they would with
            // inner joins.
            cmd.Append(" left Join NfEntradaItens NI On NI.CodProduto = PL.CodProduto And NI.CodEmpresa = PL.CodEmpresa ");
            cmd.Append(" left Join NfEntradaCAB NC On NC.CodEmpresa = NI.CodEmpresa And NC.ChaveNfe = NI.ChaveNFE ");

            // The dates are written in as dd/MM/yyyy text, so the comparison depends on the server
            // reading that day-first format. The double cast drops the time of day, so DataFim
            // includes the whole day.
            cmd.Append("Where CAST(CAST(DataHoraAceiteNF as datetime) as date) BETWEEN '" + DataIni.ToString("dd/MM/yyyy") + "' AND '" + DataFim.ToString("dd/MM/yyyy") + "'");
            if (exibArqCanc)
                cmd.Append(" AND PP.Status <>'C'  ");
            // The company codes come from BuscaEmpZona, joined by ToStringIn.
            if (temZona)
                cmd.Append(" AND NC.CodEmpresa in(" + empZonas.ToStringIn() + ") ");
            // The outer query applies rank = 1 and orders by SeqItem, so item sequence numbers
            // from different invoices are interleaved.
            cmd.Append(") as result ");
            cmd.Append("  where rank = 1 ");
            cmd.Append("Order by SeqItem ");

            IDbCommand oDBcommand = DAL.ObjectCommand();

            oDBcommand.CommandText = cmd.ToString();
            var Dt = DAL.GetDataTable(oDBcommand);

            // Because Dt is set, that overload runs no query, so NumeroLoja, 0, "" and 0 have no
            // effect on it. It adds its computed columns to Dt itself and fills them row by row,
            // with ValorFrete at 0.
            DataTable C = EvveTia.Classes.Notas.NfEntradaItens.GetAltPrecosItensNfe2(Geral.Geral.NumeroLoja, 0, "", 0, Dt, false);

            // Sorting by CodProduto puts each product's rows next to each other, and both loops
            // below depend on that.
            DataView dv = C.DefaultView;
            dv.Sort = "CodProduto asc";
            DataTable sortedDT = dv.ToTable();

            Dictionary<string, double> val = new Dictionary<string, double>();
            Dictionary<string, double> val2 = new Dictionary<string, double>();


            // First pass: val and val2 collect, for each product code, the highest VendaSugerido
            // and CustoSugerido. A product's first row adds the key, and later rows can only raise
            // it. r[0] is CodProduto because the query selects it first. A code that reappeared
            // after another product would make Add throw, which the sort prevents.
            foreach (DataRow r in sortedDT.Rows)
            {
                if (codigo != Convert.ToString(r[0]))
                {
                    codigo = Convert.ToString(r[0]);
                    val.Add(codigo, Convert.ToDouble(r["VendaSugerido"]));
                    val2.Add(codigo, Convert.ToDouble(r["CustoSugerido"]));
                }
                else
                {
                    if (Convert.ToDouble(r["VendaSugerido"]) > val[codigo])
                    {
                        val[codigo] = Convert.ToDouble(r["VendaSugerido"]);
                    }

                    if (Convert.ToDouble(r["CustoSugerido"]) > val2[codigo])
                    {
                        val2[codigo] = Convert.ToDouble(r["CustoSugerido"]);
                    }
                }
            }



            // data is a copy of sortedDT in the same row order, so index row in sortedDT points to
            // the matching row in data.
            var data = new DataTable();
            data.Load(sortedDT.CreateDataReader());


            codigo = "";
            // Second pass: a row survives only if its sale and its cost, both formatted with two
            // decimals, equal the product's maxima, and no earlier row of the same product has
            // survived. With rows 9.90/5.00 and 10.50/5.20, the second is kept. If one row holds
            // the top sale and another the top cost, as with 10.50/5.00 and 9.90/5.20, both fail
            // and the product leaves the result.
            for (int row = 0; row < sortedDT.Rows.Count; row++)
            {
                if (Convert.ToDouble(sortedDT.Rows[row]["VendaSugerido"]).ToString("F") != val[Convert.ToString(sortedDT.Rows[row]["CodProduto"])].ToString("F"))
                {
                    // Delete only marks the loaded row as Deleted, so the indexes stay aligned
                    // while the loop runs. Those rows stay in the returned table in that state,
                    // and a default DataView hides them.
                    data.Rows[row].Delete();
                }
                else if (Convert.ToDouble(sortedDT.Rows[row]["CustoSugerido"]).ToString("F") != val2[Convert.ToString(sortedDT.Rows[row]["CodProduto"])].ToString("F"))
                {
                    data.Rows[row].Delete();
                }
                else if (codigo == Convert.ToString(sortedDT.Rows[row]["CodProduto"]))
                {
                    data.Rows[row].Delete();
                }
                else
                    codigo = Convert.ToString(sortedDT.Rows[row]["CodProduto"]);
            }
            return data;
        }
        /// <summary>
        /// Retorna um DataTable com as alterações de preço de venda, promoção e máximo caso exista e caso não exista 
        /// retorna a precificação cadastrada nos itens da nota
        /// </summary>
        /// <param name="codEmpresa"></param>
        /// <param name="numLanc"></param>
        /// <returns></returns>
        public static DataTable GetAltPrecosItensNfe2(int codEmpresa, long numLanc, string chaveNFe, decimal totalNf, DataTable Dt = null, bool incluiUltCusto = false)
        {
            bool exibArqCanc = ConfiguracaoGeral.W_NAOEXIBCANCALL == "1";
            bool tabelaAtualizacao = ConfiguracaoGeral.W_ALTERAPRECOSBASE == "1";
            DataTable data = new DataTable();
            decimal frete, totalFrete;
            string diferecaPromocao;
            if (Dt == null)
            {
                StringBuilder cmd = new StringBuilder();
                // #Virtual and UltPrecoCusto work as in the date-range overload, and are only
                // built when this method runs its own query.
                if (incluiUltCusto)
                {
                    cmd.Append("IF OBJECT_ID('tempdb..#Virtual') IS NOT NULL DROP TABLE #Virtual;");
                    cmd.Append("CREATE TABLE #Virtual (CodProduto int, ValorAntigo varchar(10), DataHora datetime);");
                    cmd.Append("CREATE CLUSTERED INDEX IDX_CodProduto ON #Virtual(CodProduto);");
                    cmd.Append("INSERT INTO #Virtual ");
                    cmd.Append("SELECT CodProduto, ValorAntigo, CAST(DataAlt + ' ' + HoraAlt AS DATETIME) AS DataHora ");
                    cmd.Append("FROM Historico..AlteracoesProd WHERE DescCampo = 'PrecoCusto';");
                }
                cmd.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
                cmd.Append("PP.CodFabricante, ");
                cmd.Append("PF.NomeFantasia,PE.PrecoCusto,PE.PrecoVenda,PE.PrecoFabrica, ");
                cmd.Append("PE.PrecoMaximo,PE.PrecoVenda2, ");
                cmd.Append("NI.PrecoMaximo as PMCNF, ");
                cmd.Append("PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, ");
                cmd.Append("PE.PrecoVenda2 as PrecoVenda2Antigo,PE.PrecoVenda3 as PrecoVenda3Antigo,PE.PrecoVenda4 as PrecoVenda4Antigo,");
                cmd.Append("PPR.DescricaoPrecificacao,PPR.Arredondamento,PPR.RefCalcPmaximo,PPR.PrecCalcPmaximo,PPR.MargemLucro2,PPR.MargemLucro3,PPR.MargemLucro4, ");
                cmd.Append("PPR.ValorArredondamento,PPR.PrecoReferencia,");
                cmd.Append("PPR.AlteraPreco,PPR.TipoMargem,PPR.AbaixarPreco,PPR.MargemLucro,");
                cmd.Append("NI.TotalItem,NI.Quantidade,NI.ValorProd,PL.Status, ");
                cmd.Append("PE.PrecoVenda as PrecoVendaAntigo,PE.PrecoCusto as PrecoCustoAntigo,PE.PrecoFabrica as PrecoFabricaAntigo,PE.PrecoPromocao as PrecoPromocaoAntigo, ");
                cmd.Append("cast((NI.TotalItem / NI.Quantidade)as decimal(18,2)) as CustoNF,PP.CodGrupoPreco,PPR.UtilizaDF,PPR.DigitoFinal,NI.ValorDesconto,PE.PerCom, PE.PrecoDelimitador, PE.PrecoDelimitador as PrecoDelimitadorAntigo, PE.PrecoMaximo as MaximoSugerido ");
                if (incluiUltCusto)
                {
                    cmd.Append(",(SELECT TOP 1 AP.ValorAntigo FROM #Virtual AP WHERE AP.CodProduto = PP.CodProduto ORDER BY AP.DataHora desc) AS UltPrecoCusto ");
                }
                cmd.Append("From Produto PP ");
                cmd.Append("Inner Join ProdLoja PL ");
                cmd.Append("ON PP.CodProduto = PL.CodProduto ");
                cmd.Append("Inner Join ProdFabricante PF ");
                cmd.Append("ON PP.CodFabricante = PF.CodFabricante ");
                cmd.Append("Inner Join ProdPreco PE ");
                cmd.Append("ON PL.CodProduto = PE.CodProduto ");
                cmd.Append("And PL.CodEmpresa = PE.CodEmpresa ");
                cmd.Append("Inner Join ProdPrecificacao PPR ");
                cmd.Append("On PPR.CodPrecificacao = PL.CodPrecificacao ");
                cmd.Append("Inner Join NfEntradaItens NI ");
                cmd.Append("On NI.CodProduto = PL.CodProduto ");
                cmd.Append("And NI.CodEmpresa = PL.CodEmpresa ");
                // Inner join to the items of the launch. Items with CodProduto 0, or without
                // ProdLoja, ProdPreco, ProdPrecificacao or ProdFabricante rows, drop out.
                cmd.Append("Where NI.NumLanc = @NumLanc ");
                cmd.Append("And NI.CodEmpresa = @CodEmpresa  ");
                if (exibArqCanc)
                    cmd.Append(" AND PP.Status <>'C' ");
                cmd.Append("Order by NI.SeqItem ");

                IDbCommand oDBcommand = DAL.ObjectCommand();

                oDBcommand.CommandText = cmd.ToString();
                oDBcommand.Parameters.Add(DAL.ObjectParameter("@NumLanc", numLanc));
                oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
                data = DAL.GetDataTable(oDBcommand);
            }
            else
            {
                data = Dt;
            }

            // Columns with an expression are recomputed by the DataTable from the row.
            // FabricaSugerido is the invoice's unit product value, so ValorProd 50.00 over
            // Quantidade 10 gives 5.00. The columns without an expression start as DBNull and are
            // set in the loop.
            data.Columns.Add("Alterado", typeof(bool));
            data.Columns.Add("MargemVendaPerc", typeof(decimal));
            data.Columns.Add("ValorFrete", typeof(decimal));
            data.Columns.Add("FabricaSugerido", typeof(decimal), "(ValorProd / Quantidade)");
            data.Columns.Add("MargemVendaValor", typeof(decimal));
            data.Columns.Add("MargemPromocaoPerc", typeof(decimal));
            data.Columns.Add("MargemPromocaoValor", typeof(decimal), "(PrecoVenda - PrecoPromocao)");
            // ValorFrete is set to frete, which stays 0 in this method, so CustoSugerido here is
            // TotalItem / Quantidade: 100.00 over 10 gives 10.00.
            data.Columns.Add("CustoSugerido", typeof(decimal), "(TotalItem + ValorFrete) / (Quantidade)");
            data.Columns.Add("VendaSugerido", typeof(decimal));
            data.Columns.Add("PromocaoSugerido", typeof(decimal));
            data.Columns.Add("MargemVenda2Perc", typeof(decimal));
            data.Columns.Add("MargemVenda3Perc", typeof(decimal));
            data.Columns.Add("MargemVenda4Perc", typeof(decimal));
            data.Columns.Add("Venda2Sugerido", typeof(decimal));
            data.Columns.Add("Venda3Sugerido", typeof(decimal));
            data.Columns.Add("Venda4Sugerido", typeof(decimal));
            data.Columns.Add("PercDesconto", typeof(decimal), "((ValorDesconto / ValorProd)*100)");
            data.Columns.Add("MargemFabricaPerc", typeof(decimal));
            data.Columns.Add("FabricaDifValor", typeof(decimal));
            data.Columns.Add("PercPrecoDelimitador", typeof(decimal));
            data.Columns.Add("CustoDifValor", typeof(decimal));
            data.Columns.Add("MargemCustoPerc", typeof(decimal));

            frete = 0;
            totalFrete = 0;
            diferecaPromocao = "";



            foreach (DataRow row in data.Rows)
            {
                decimal PrecoReferencia = 0;
                decimal PrecoVenda = row["PrecoVenda"].ToDecimal();
                decimal PrecoPromocao = Convert.ToDecimal(row["PrecoPromocao"]);
                int CodProduto = row["CodProduto"].ToInt32();

                row["MargemVenda2Perc"] = 0;
                row["MargemVenda3Perc"] = 0;
                row["MargemVenda4Perc"] = 0;
                row["Venda2Sugerido"] = 0;
                row["Venda3Sugerido"] = 0;
                row["Venda4Sugerido"] = 0;
                row["ValorFrete"] = frete;
                // Alterado starts false for each row, and nothing in this method sets it to true.
                row["Alterado"] = false;
                string RefPrecoCalculo = string.Empty;

                // Maps the rule's PrecoReferencia to the column the suggestion starts from:
                // PrecoFabrica to the invoice's FabricaSugerido, PrecoCusto to the invoice's
                // CustoSugerido, and PrecoMaximo to the stored maximum. Any other value leaves
                // RefPrecoCalculo empty, and row[""] then throws.
                if (row["PrecoReferencia"].ToString() == "PrecoFabrica")
                {
                    RefPrecoCalculo = "FabricaSugerido";
                }
                else if (row["PrecoReferencia"].ToString() == "PrecoCusto")
                {
                    RefPrecoCalculo = "CustoSugerido";
                }
                else if (row["PrecoReferencia"].ToString() == "PrecoMaximo")
                {
                    RefPrecoCalculo = "PrecoMaximo";
                }
                PrecoReferencia = row[RefPrecoCalculo].ToDecimal();

                // TipoMargem "V" derives the margins from the current prices, and "F" takes the
                // rule's fixed MargemLucro percentages. Any other value copies those percentages
                // as well, without setting MargemVendaValor.
                switch (row["TipoMargem"].ToString())
                {
                    case "V":

                        // The V margin compares the current PrecoVenda with the stored reference
                        // column named by PrecoReferencia, not with the invoice value: PrecoVenda
                        // 15.00 over PrecoCusto 10.00 gives a value of 5.00 and 50 percent. With a
                        // PrecoMaximo reference the sign flips, so the margin is the discount
                        // below the maximum: PrecoMaximo 20.00 and PrecoVenda 15.00 give 5.00 and
                        // 25 percent.
                        row["MargemVendaValor"] = ((row["PrecoVenda"].ToDecimal() - row[row["PrecoReferencia"].ToString()].ToDecimal()) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)).RoundDecimal();
                        // This test uses the invoice-based reference, while the division uses the
                        // stored reference, which is checked against 0 separately.
                        if (PrecoReferencia > 0)
                        {
                            decimal ContExpre = row[row["PrecoReferencia"].ToString()].ToDecimal();
                            decimal DecExpre = row["MargemVendaValor"].ToDecimal();
                            row["MargemVendaPerc"] = ContExpre == 0 ? 0 : ((DecExpre / ContExpre) * 100).RoundDecimal();

                            // Tiers 2 to 4 get the same margin formula, but only when that tier's
                            // current price is above 0.
                            if (Convert.ToDouble(row["PrecoVenda2"]) > 0 && ContExpre != 0)
                            {
                                row["MargemVenda2Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda2"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                            if (Convert.ToDouble(row["PrecoVenda3"]) > 0 && ContExpre != 0)
                            {
                                row["MargemVenda3Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda3"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                            if (Convert.ToDouble(row["PrecoVenda4"]) > 0 && ContExpre != 0)
                            {
                                row["MargemVenda4Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda4"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                        }
                        else
                        {
                            row["MargemVendaPerc"] = 0;
                            row["MargemVenda2Perc"] = 0;
                            row["MargemVenda3Perc"] = 0;
                            row["MargemVenda4Perc"] = 0;
                        }

                        break;
                    // Fixed margins from the rule. With a PrecoMaximo reference MargemVendaValor
                    // stays empty. Otherwise it is that percentage of the stored reference, so 30
                    // percent of PrecoCusto 10.00 gives 3.00.
                    case "F":
                        decimal DecExpre2 = row["MargemLucro"].ToDecimal();
                        row["MargemVendaPerc"] = DecExpre2;
                        row["MargemVenda2Perc"] = row["MargemLucro2"].ToDecimal();
                        row["MargemVenda3Perc"] = row["MargemLucro3"].ToDecimal();
                        row["MargemVenda4Perc"] = row["MargemLucro4"].ToDecimal();

                        if (RefPrecoCalculo == "PrecoMaximo")
                        {
                            break;
                        }

                        if (DecExpre2 > 0)
                        {
                            row["MargemVendaValor"] = ((DecExpre2) / 100m * row[row["PrecoReferencia"].ToString()].ToDecimal().RoundDecimal()).RoundDecimal();
                        }
                        else
                        {
                            row["MargemVendaValor"] = 0;
                        }
                        break;
                    default:
                        row["MargemVendaPerc"] = row["MargemLucro"];
                        row["MargemVenda2Perc"] = row["MargemLucro2"].ToDecimal();
                        row["MargemVenda3Perc"] = row["MargemLucro3"].ToDecimal();
                        row["MargemVenda4Perc"] = row["MargemLucro4"].ToDecimal();
                        break;
                }

                // Maximum price suggestion. An invoice PMCNF above 0 is taken as it is. Otherwise,
                // when RefCalcPmaximo names a base, the maximum is rebuilt from that base. If
                // neither rule applies, MaximoSugerido keeps the stored PrecoMaximo that the query
                // placed there.
                if (Convert.ToDouble(row["PMCNF"].ToDecimal()) <= 0)
                {
                    if (!string.IsNullOrEmpty(row["RefCalcPmaximo"].ToString()))
                    {
                        string RefPrecoMaximo = string.Empty;
                        if (row["RefCalcPmaximo"].ToString() == "PrecoFabrica")
                        {
                            RefPrecoMaximo = "FabricaSugerido";
                        }
                        else if (row["RefCalcPmaximo"].ToString() == "PrecoCusto")
                        {
                            RefPrecoMaximo = "CustoSugerido";
                        }
                        else if (row["RefCalcPmaximo"].ToString() == "PrecoMaximo")
                        {
                            RefPrecoMaximo = "PrecoMaximo";
                        }

                        if (row["PrecCalcPmaximo"].ToDecimal() > 0)
                        {
                            // Fixed markup over the chosen base: FabricaSugerido 8.00 with
                            // PrecCalcPmaximo 25 gives 10.00.
                            row["MaximoSugerido"] = (row[RefPrecoMaximo].ToDecimal() * (1 + (row["PrecCalcPmaximo"].ToDecimal() / 100))).RoundDecimal();
                        }
                        else if (row["TipoMargem"].ToString() == "V")
                        {
                            // Takes the current markup of the stored maximum over the stored base
                            // and applies it to the new base. PrecoMaximo 12.00 over PrecoFabrica
                            // 10.00 is 20 percent, so a FabricaSugerido of 11.00 gives 13.20.
                            decimal Margem = (Convert.ToDecimal(Convert.ToDouble(row["PrecoMaximo"]) - Convert.ToDouble(row[row["RefCalcPmaximo"].ToString()])) / row[row["RefCalcPmaximo"].ToString()].ToDecimal() * 100).RoundDecimal();
                            row["MaximoSugerido"] = (row[RefPrecoMaximo].ToDecimal() * (1 + (Margem / 100))).RoundDecimal();
                        }
                    }
                }
                else
                {
                    row["MaximoSugerido"] = row["PMCNF"].ToDecimal();
                }

                // VendaSugerido adds the margin to the reference, or subtracts it for a
                // PrecoMaximo reference: cost 10.00 at 50 percent gives 15.00, and a maximum of
                // 20.00 at 25 percent also gives 15.00. Tiers are only computed when their margin
                // is above 0, and a reference of 0 sets every suggestion to zero.
                decimal RefPrecoValor = row[RefPrecoCalculo].ToDecimal();
                if (RefPrecoValor > 0)
                {
                    row["VendaSugerido"] = (RefPrecoValor + ((row["MargemVendaPerc"].ToDecimal() / 100) * RefPrecoValor * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda2Perc"]) > 0)
                        row["Venda2Sugerido"] = (RefPrecoValor + ((row["MargemVenda2Perc"].ToDecimal() / 100) * RefPrecoValor * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda3Perc"]) > 0)
                        row["Venda3Sugerido"] = (RefPrecoValor + ((row["MargemVenda3Perc"].ToDecimal() / 100) * RefPrecoValor * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda4Perc"]) > 0)
                        row["Venda4Sugerido"] = (RefPrecoValor + ((row["MargemVenda4Perc"].ToDecimal() / 100) * RefPrecoValor * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                }
                else
                {
                    row["MargemVendaPerc"] = 0;
                    row["VendaSugerido"] = 0;
                    row["Venda2Sugerido"] = 0;
                    row["Venda3Sugerido"] = 0;
                    row["Venda4Sugerido"] = 0;
                }

                // Captured before the final-digit step, so PromocaoSugerido and the zero checks
                // use the unadjusted values.
                decimal VendaInicial = row["VendaSugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["VendaSugerido"]).RoundDecimal();
                decimal Venda2Inicial = row["Venda2Sugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["Venda2Sugerido"]).RoundDecimal();
                decimal Venda3Inicial = row["Venda3Sugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["Venda3Sugerido"]).RoundDecimal();
                decimal Venda4Inicial = row["Venda4Sugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["Venda4Sugerido"]).RoundDecimal();

                // The promotion keeps the same percentage below the sale price. A current sale of
                // 20.00 with a promotion of 18.00 is 10 percent, so a suggested sale of 22.00
                // gives a promotion of 19.80. Without a current promotion or sale price, both
                // values are 0.
                row["MargemPromocaoPerc"] = ((PrecoPromocao > 0 && PrecoVenda > 0) ? ((Convert.ToDecimal(row["MargemPromocaoValor"]) / PrecoVenda) * 100).RoundDecimal() : 0);
                row["PromocaoSugerido"] = ((PrecoPromocao > 0 && PrecoVenda > 0) ? (VendaInicial - ((Convert.ToDecimal(row["MargemPromocaoPerc"]) / 100) * VendaInicial)).RoundDecimal() : 0);
                // A tier with no suggestion shows its current price instead, which means the
                // final-digit step below also rewrites current tier prices.
                if (Venda2Inicial <= 0)
                {
                    row["Venda2Sugerido"] = Convert.ToDouble(row["PrecoVenda2"]);
                }
                if (Venda3Inicial <= 0)
                {
                    row["Venda3Sugerido"] = Convert.ToDouble(row["PrecoVenda3"]);
                }
                if (Venda4Inicial <= 0)
                {
                    row["Venda4Sugerido"] = Convert.ToDouble(row["PrecoVenda4"]);
                }
                // When UtilizaDF is 1, the last digit of the two-decimal text is replaced with
                // DigitoFinal, so 15.43 with digit 9 becomes 15.49. ToString and Convert.ToDecimal
                // use the same culture, so the decimal separator survives the round trip.
                if (Convert.ToInt32(row["UtilizaDF"]) == 1)
                {
                    if (VendaInicial > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["VendaSugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["VendaSugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda2Sugerido"]) > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["Venda2Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda2Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda3Sugerido"]) > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["Venda3Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda3Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda4Sugerido"]) > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["Venda4Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda4Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                }



                // Distance of the delimiter price from the reference, as a fraction and with the
                // sign flipped for PrecoMaximo. A delimiter of 12.00 over a reference of 10.00
                // gives 0.20, unlike the per-invoice GetAltPrecosItensNfe, which multiplies by
                // 100.
                if (row["PrecoDelimitador"].ToDouble() > 0 && PrecoReferencia > 0)
                {
                    row["PercPrecoDelimitador"] = ((row["PrecoDelimitador"].ToDecimal() - PrecoReferencia) / PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)).RoundDecimal();
                }
                else
                {
                    row["PercPrecoDelimitador"] = 0d;
                }
                // The margins and differences are produced as two-decimal strings, which the
                // DataRow converts into the decimal columns. A sale of 15.00 over FabricaSugerido
                // 10.00 gives 50.00. FabricaDifValor and CustoDifValor are the invoice unit values
                // minus the stored PrecoFabrica and PrecoCusto.
                row["MargemFabricaPerc"] = ((Convert.ToDouble(row["VendaSugerido"]) - Convert.ToDouble(row["FabricaSugerido"])) / Convert.ToDouble(row["FabricaSugerido"]) * 100).ToString("F");
                row["FabricaDifValor"] = (Convert.ToDouble(row["FabricaSugerido"]) - Convert.ToDouble(row["PrecoFabrica"])).ToString("F");
                row["MargemCustoPerc"] = ((Convert.ToDouble(row["VendaSugerido"]) - Convert.ToDouble(row["CustoSugerido"])) / Convert.ToDouble(row["CustoSugerido"]) * 100).ToString("F");
                row["CustoDifValor"] = (Convert.ToDouble(row["CustoSugerido"]) - Convert.ToDouble(row["PrecoCusto"])).ToString("F");

            }
            return data;
        }

        /// <summary>
        /// Retorna um DataTable com as alterações de preço de venda, promoção e máximo caso exista e caso não exista 
        /// retorna a precificação cadastrada nos itens da nota
        /// </summary>
        /// <param name="nfCab"></param>
        /// <param name="valorFrete"></param>
        /// <returns></returns>
        public static DataTable GetAltPrecosItensNfe(NfEntradaCab nfCab, decimal valorFrete, out List<ProdPreco> lstAltPrecosVenda
                                                    , out List<ProdPreco> lstAltPrecoMaximo, out List<ProdPreco> lstMaiorPrecoGrupo)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            cmd.Append("PP.CodFabricante, ");
            cmd.Append("PE.PrecoCusto,PE.PrecoVenda,PE.PrecoFabrica, ");
            // Invoice maximum per unit of the purchase pack: 120.00 with Quantidade 24 and
            // QtdComer 2 gives 12 units per pack and 10.00. When Quantidade is below QtdComer the
            // integer quotient is 0 and PMCNF is NULL, as for an invoice with no maximum.
            cmd.Append("cast(((NI.PrecoMaximo) / NULLIF(cast((ni.quantidade / cast(ni.QtdComer as int)) as int), 0)) as decimal(18, 2)) as PMCNF,PE.PrecoVenda2,PE.PrecoMaximo, ");
            cmd.Append("PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, PE.MarkupFixo, ");
            cmd.Append("PPR.ValorArredondamento, PPR.CodPrecificacao, PPR.PrecoReferencia,");
            // QuantidadeTratada is the item quantity in whole commercial units, the same integer
            // quotient that PMCNF divides by.
            cmd.Append("PPR.AlteraPreco,PPR.TipoMargem,PPR.AbaixarPreco,PPR.MargemLucro, cast((NI.Quantidade/cast(ni.QtdComer as int))as int) as QuantidadeTratada,");
            cmd.Append("NI.TotalItem,NI.ValorDesconto,NI.Quantidade,NI.ValorProd,PL.Status,PPR.RefCalcPmaximo,PPR.PrecCalcPmaximo,PPR.MargemLucro2,PPR.MargemLucro3,PPR.MargemLucro4,PP.CodGrupoPreco,PPR.UtilizaDF,PPR.DigitoFinal,NI.QtdEmbCompra ");
            cmd.Append("From Produto PP ");
            cmd.Append("Inner Join ProdLoja PL ");
            cmd.Append("ON PP.CodProduto = PL.CodProduto ");
            cmd.Append("Inner Join ProdPreco PE ");
            cmd.Append("ON PL.CodProduto = PE.CodProduto ");
            cmd.Append("And PL.CodEmpresa = PE.CodEmpresa ");
            cmd.Append("Inner Join ProdPrecificacao PPR ");
            cmd.Append("On PPR.CodPrecificacao = PL.CodPrecificacao ");
            cmd.Append("Inner Join NfEntradaItens NI ");
            cmd.Append("On NI.CodProduto = PL.CodProduto ");
            cmd.Append("And NI.CodEmpresa = PL.CodEmpresa ");
            cmd.Append("Where NI.NumLanc = @NumLanc ");
            cmd.Append("And NI.CodEmpresa = @CodEmpresa  ");
            cmd.Append("Order by NI.SeqItem ");

            IDbCommand oDBcommand = DAL.ObjectCommand();
            oDBcommand.CommandText = cmd.ToString();
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@NumLanc", nfCab.NumLanc));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", nfCab.CodEmpresa));
            DataTable data = new DbHelper().GetDataTable(oDBcommand, false);


            data.Columns.Add("Alterado", typeof(bool));
            data.Columns.Add("MargemVendaPerc", typeof(decimal));
            data.Columns.Add("ValorFrete", typeof(decimal));
            data.Columns.Add("FabricaSugerido", typeof(decimal), "(ValorProd / Quantidade)");
            data.Columns.Add("MargemVendaValor", typeof(decimal));
            data.Columns.Add("MargemPromocaoPerc", typeof(decimal));
            data.Columns.Add("MargemPromocaoValor", typeof(decimal), "(PrecoVenda - PrecoPromocao)");
            // No expression here; CustoSugerido is written for each row once its freight share is
            // known.
            data.Columns.Add("CustoSugerido", typeof(decimal));
            data.Columns.Add("VendaSugerido", typeof(decimal));
            data.Columns.Add("PromocaoSugerido", typeof(decimal));
            data.Columns.Add("MargemVenda2Perc", typeof(decimal));
            data.Columns.Add("MargemVenda3Perc", typeof(decimal));
            data.Columns.Add("MargemVenda4Perc", typeof(decimal));
            data.Columns.Add("Venda2Sugerido", typeof(decimal));
            data.Columns.Add("Venda3Sugerido", typeof(decimal));
            data.Columns.Add("Venda4Sugerido", typeof(decimal));
            data.Columns.Add("PercDesconto", typeof(decimal), "((ValorDesconto / ValorProd)*100)");
            // All three lists are created before any row is read, so they come back empty rather
            // than null when the launch has no priced items.
            lstAltPrecosVenda = new List<ProdPreco>();
            lstAltPrecoMaximo = new List<ProdPreco>();
            lstMaiorPrecoGrupo = new List<ProdPreco>();
            // frete is the freight as a share of the invoice total, and totalFrete turns it back
            // into an amount equal to valorFrete up to rounding. Each item's cost then adds its
            // share of that amount (frete times TotalItem) before dividing by its own quantity:
            // freight 50.00 on a total of 500.00, TotalItem 100.00 and 10 units give CustoSugerido
            // 11.00. TotalNF must be non-zero whenever valorFrete is positive.
            decimal frete = valorFrete > 0 ? (valorFrete / (decimal)nfCab.TotalNF) : 0;
            decimal totalFrete = ((frete * (decimal)nfCab.TotalNF)).RoundDecimal();

            foreach (DataRow row in data.Rows)
            {
                long codPrecificacao = Convert.ToInt64(row["CodPrecificacao"]);
                decimal PrecoReferencia = 0;
                decimal PrecoVenda = row["PrecoVenda"].ToDecimal();
                decimal PrecoPromocao = Convert.ToDecimal(row["PrecoPromocao"]);
                bool alterado = false;
                int CodProduto = row["CodProduto"].ToInt32();
                // The cost at which the current sale price gives exactly MarkupFixo percent:
                // PrecoVenda 13.00 with MarkupFixo 30 gives 10.00. The V rule further down
                // compares the new cost with this value.
                double MarkupFixo = (row["PrecoVenda"].ToDouble() / ((row["MarkupFixo"].ToDouble() + 100) / 100));
                row["MargemVenda2Perc"] = 0;
                row["MargemVenda3Perc"] = 0;
                row["MargemVenda4Perc"] = 0;
                row["Venda2Sugerido"] = 0;
                row["Venda3Sugerido"] = 0;
                row["Venda4Sugerido"] = 0;
                decimal freteItem = (frete * row["TotalItem"].ToDecimal()).RoundDecimal();
                row["ValorFrete"] = freteItem;
                // A Quantidade of 0 makes this decimal division throw.
                row["CustoSugerido"] = ((row["TotalItem"].ToDecimal() + freteItem) / row["Quantidade"].ToDecimal()).RoundDecimal();
                string RefPrecoCalculo = string.Empty;

                // Same mapping as in the other overloads. An unknown PrecoReferencia leaves the
                // name empty, and row[""] then throws.
                switch (row["PrecoReferencia"].ToString())
                {
                    case "PrecoFabrica":
                        RefPrecoCalculo = "FabricaSugerido";
                        break;
                    case "PrecoCusto":
                        RefPrecoCalculo = "CustoSugerido";
                        break;
                    case "PrecoMaximo":
                        RefPrecoCalculo = "PrecoMaximo";
                        break;
                }
                PrecoReferencia = row[RefPrecoCalculo].ToDecimal();
                // A zero reference becomes 1, so the V branch always runs. VendaSugerido is still
                // 0 in that case, because PrecoReferencia is read again from the row after the
                // maximum step.
                if (PrecoReferencia.ToDouble() == 0) PrecoReferencia = 1;
                switch (row["TipoMargem"].ToString())
                {
                    case "V":
                        // Dividing by -1 has the same effect as the multiplication used in the
                        // other overloads.
                        row["MargemVendaValor"] = ((row["PrecoVenda"].ToDecimal() - row[row["PrecoReferencia"].ToString()].ToDecimal()) / (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)).RoundDecimal();
                        if (PrecoReferencia > 0)
                        {
                            decimal ContExpre = row[row["PrecoReferencia"].ToString()].ToDecimal();
                            // A stored reference of 0 becomes 1 to avoid dividing by zero, so
                            // PrecoVenda 15.00 over a cost of 0 gives a margin of 1500 percent.
                            if (ContExpre.ToDouble() == 0) ContExpre = 1;
                            decimal DecExpre = row["MargemVendaValor"].ToDecimal();
                            row["MargemVendaPerc"] = (DecExpre / ContExpre * 100).RoundDecimal();

                            if (Convert.ToDouble(row["PrecoVenda2"]) > 0)
                            {
                                row["MargemVenda2Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda2"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                            if (Convert.ToDouble(row["PrecoVenda3"]) > 0)
                            {
                                row["MargemVenda3Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda3"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                            if (Convert.ToDouble(row["PrecoVenda4"]) > 0)
                            {
                                row["MargemVenda4Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda4"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                        }
                        else
                        {
                            row["MargemVendaPerc"] = 0;
                            row["MargemVenda2Perc"] = 0;
                            row["MargemVenda3Perc"] = 0;
                            row["MargemVenda4Perc"] = 0;
                        }
                        break;
                    // The when clause sends F with a PrecoMaximo reference to the default branch,
                    // which sets the same four percentages and leaves MargemVendaValor empty.
                    case "F" when RefPrecoCalculo != "PrecoMaximo":
                        decimal DecExpre2 = row["MargemLucro"].ToDecimal();
                        row["MargemVendaPerc"] = DecExpre2;
                        row["MargemVenda2Perc"] = row["MargemLucro2"].ToDecimal();
                        row["MargemVenda3Perc"] = row["MargemLucro3"].ToDecimal();
                        row["MargemVenda4Perc"] = row["MargemLucro4"].ToDecimal();

                        if (RefPrecoCalculo == "PrecoMaximo")
                        {
                            break;
                        }

                        if (DecExpre2 > 0)
                        {
                            row["MargemVendaValor"] = ((DecExpre2) / 100m * row[row["PrecoReferencia"].ToString()].ToDecimal().RoundDecimal()).RoundDecimal();
                        }
                        else
                        {
                            row["MargemVendaValor"] = 0;
                        }
                        break;
                    default:
                        row["MargemVendaPerc"] = row["MargemLucro"];
                        row["MargemVenda2Perc"] = row["MargemLucro2"].ToDecimal();
                        row["MargemVenda3Perc"] = row["MargemLucro3"].ToDecimal();
                        row["MargemVenda4Perc"] = row["MargemLucro4"].ToDecimal();
                        break;
                }
                // Here the rebuilt maximum replaces the PrecoMaximo column and is added to
                // lstAltPrecoMaximo. An invoice PMCNF also replaces the column but is not listed.
                if (Convert.ToDouble(row["PMCNF"].ToDecimal()) <= 0)
                {
                    if (!string.IsNullOrEmpty(row["RefCalcPmaximo"].ToString()))
                    {
                        string RefPrecoMaximo = string.Empty;
                        switch (row["RefCalcPmaximo"].ToString())
                        {
                            case "PrecoFabrica":
                                RefPrecoMaximo = "FabricaSugerido";
                                break;
                            case "PrecoCusto":
                                RefPrecoMaximo = "CustoSugerido";
                                break;
                            case "PrecoMaximo":
                                RefPrecoMaximo = "PrecoMaximo";
                                break;
                        }

                        if (row["PrecCalcPmaximo"].ToDecimal() > 0)
                        {
                            row["PrecoMaximo"] = (row[RefPrecoMaximo].ToDecimal() * (1 + (row["PrecCalcPmaximo"].ToDecimal() / 100))).RoundDecimal();
                            lstAltPrecoMaximo.Add(new ProdPreco { CodEmpresa = nfCab.CodEmpresa, CodProduto = row["CodProduto"].ToInt32(), PrecoMaximo = Convert.ToSingle(row["PrecoMaximo"]) });
                        }
                        else if (row["TipoMargem"].ToString() == "V")
                        {
                            // The stored maximum over the stored base, applied to the new base;
                            // PrecoMaximo is read here before it is overwritten. With
                            // RefCalcPmaximo set to PrecoMaximo the margin is 0 and the maximum
                            // stays as it was.
                            decimal Margem = (Convert.ToDecimal(Convert.ToDouble(row["PrecoMaximo"]) - Convert.ToDouble(row[row["RefCalcPmaximo"].ToString()])) / row[row["RefCalcPmaximo"].ToString()].ToDecimal() * 100).RoundDecimal();
                            row["PrecoMaximo"] = (row[RefPrecoMaximo].ToDecimal() * (1 + (Margem / 100))).RoundDecimal();
                            lstAltPrecoMaximo.Add(new ProdPreco { CodEmpresa = nfCab.CodEmpresa, CodProduto = row["CodProduto"].ToInt32(), PrecoMaximo = Convert.ToSingle(row["PrecoMaximo"]) });
                        }
                    }
                }
                else
                {
                    row["PrecoMaximo"] = row["PMCNF"].ToDecimal();
                }

                // Read again after the maximum step, so a PrecoMaximo reference uses the new
                // maximum, and a zero reference that was raised to 1 above is 0 again.
                PrecoReferencia = row[RefPrecoCalculo].ToDecimal();
                if (PrecoReferencia > 0)
                {
                    row["VendaSugerido"] = (PrecoReferencia + ((row["MargemVendaPerc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda2Perc"]) > 0)
                        row["Venda2Sugerido"] = (PrecoReferencia + ((row["MargemVenda2Perc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda3Perc"]) > 0)
                        row["Venda3Sugerido"] = (PrecoReferencia + ((row["MargemVenda3Perc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda4Perc"]) > 0)
                        row["Venda4Sugerido"] = (PrecoReferencia + ((row["MargemVenda4Perc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                }
                else
                {
                    row["MargemVendaPerc"] = 0;
                    row["VendaSugerido"] = 0;
                    row["Venda2Sugerido"] = 0;
                    row["Venda3Sugerido"] = 0;
                    row["Venda4Sugerido"] = 0;
                }

                // Read before the final-digit step and updated inside it, so the change test below
                // sees the adjusted price.
                decimal VendaInicial = row["VendaSugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["VendaSugerido"]).RoundDecimal();
                // Prefixing "0" turns a NULL group, which reads as empty text, into 0 and leaves
                // "5" as 5. For each group above 1, the entry keeps the product with the highest
                // CustoSugerido and stores the group code in PPromMultiplo. With costs 4.00, 6.00
                // and 6.00 the first 6.00 product is kept, because a tie does not replace it.
                if (Convert.ToInt32("0" + row["CodGrupoPreco"]) > 1)
                {
                    int Pos = lstMaiorPrecoGrupo.FindIndex(c => c.PPromMultiplo == Convert.ToInt32(row["CodGrupoPreco"]));
                    if (Pos >= 0)
                    {
                        if (Convert.ToSingle(row["CustoSugerido"]) > lstMaiorPrecoGrupo[Pos].PrecoCusto)
                        {
                            lstMaiorPrecoGrupo[Pos].CodProduto = Convert.ToInt32(row["CodProduto"]);
                            lstMaiorPrecoGrupo[Pos].PrecoCusto = Convert.ToSingle(row["CustoSugerido"]);
                        }
                    }
                    else
                    {
                        lstMaiorPrecoGrupo.Add(new ProdPreco
                        {
                            PPromMultiplo = Convert.ToInt32(row["CodGrupoPreco"]),
                            CodProduto = Convert.ToInt32(row["CodProduto"]),
                            PrecoCusto = Convert.ToSingle(row["CustoSugerido"])
                        });
                    }
                }
                // The same last-digit swap as elsewhere, but here tiers of 0 are not first
                // replaced by current prices, so they stay 0.
                if (Convert.ToInt32(row["UtilizaDF"]) == 1)
                {
                    if (VendaInicial > 0)
                    {
                        string diferecaPromocao = Convert.ToDouble(row["VendaSugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["VendaSugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                        VendaInicial = Convert.ToDecimal(row["VendaSugerido"]);
                    }
                    if (Convert.ToDouble(row["Venda2Sugerido"]) > 0)
                    {
                        string diferecaPromocao = Convert.ToDouble(row["Venda2Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda2Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda3Sugerido"]) > 0)
                    {
                        string diferecaPromocao = Convert.ToDouble(row["Venda3Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda3Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda4Sugerido"]) > 0)
                    {
                        string diferecaPromocao = Convert.ToDouble(row["Venda4Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda4Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                }

                // Only rules with AlteraPreco "S", in any letter case, can list a change. The new
                // price must be above 0 and differ from the current one. A drop is ignored when
                // AbaixarPreco is 0. A positive ValorArredondamento is the smallest difference
                // that counts: with a current price of 10.00 and a tolerance of 0.50, 10.60 is
                // listed but 10.30 is not.
                alterado = false;
                if (row["AlteraPreco"].ToString().ToUpper() == "S")
                {

                    if (VendaInicial > 0 && PrecoVenda != VendaInicial)
                    {
                        if (VendaInicial < PrecoVenda && row["AbaixarPreco"].ToInt32() == 0)
                        {
                            alterado = false;
                        }
                        else
                        {
                            decimal ValorArredondamento = row["ValorArredondamento"].ToDecimal();
                            if (ValorArredondamento <= 0)
                                alterado = true;
                            else
                            {
                                decimal Porc = Math.Abs(VendaInicial - PrecoVenda);
                                alterado = Porc > ValorArredondamento;
                            }
                        }
                    }
                    double CustoSugerido = row["CustoSugerido"].ToDouble();
                    // For V rules with MarkupFixo above 0, this replaces the earlier decision: the
                    // product is listed only when the new cost exceeds the markup cost. PrecoVenda
                    // 13.00 at 30 percent with a cost of 10.50 is listed even if the suggested
                    // price did not change, or dropped while AbaixarPreco is 0.
                    if (row["TipoMargem"].ToString() == "V" && row["MarkupFixo"].ToDouble() > 0)
                    {
                        if (row["CustoSugerido"].ToDouble() > MarkupFixo)
                            alterado = true;
                        else
                            alterado = false;
                    }
                    if (alterado)
                    {
                        // Each entry carries the adjusted suggested price. For the tiers it
                        // carries the suggestion when above 0, otherwise the current tier price,
                        // passed through two-decimal text and RoundDecimal before the float cast.
                        // PPromMultiplo holds the price group code.
                        lstAltPrecosVenda.Add(new ProdPreco
                        {
                            CodEmpresa = nfCab.CodEmpresa,
                            CodProduto = row["CodProduto"].ToInt32(),
                            PrecoVenda = (float)VendaInicial,
                            DescricaoProduto = row["DescricaoProduto"].ToString(),
                            PrecoVenda2 = (float)Convert.ToDecimal((Convert.ToDouble(row["Venda2Sugerido"]) > 0 ? Convert.ToDouble(row["Venda2Sugerido"]) : Convert.ToDouble(row["PrecoVenda2"])).ToString("F")).RoundDecimal(),
                            PrecoVenda3 = (float)Convert.ToDecimal((Convert.ToDouble(row["Venda3Sugerido"]) > 0 ? Convert.ToDouble(row["Venda3Sugerido"]) : Convert.ToDouble(row["PrecoVenda3"])).ToString("F")).RoundDecimal(),
                            PrecoVenda4 = (float)Convert.ToDecimal((Convert.ToDouble(row["Venda4Sugerido"]) > 0 ? Convert.ToDouble(row["Venda4Sugerido"]) : Convert.ToDouble(row["PrecoVenda4"])).ToString("F")).RoundDecimal(),
                            PPromMultiplo = Convert.ToInt32("0" + row["CodGrupoPreco"]),
                        });
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Retorna um DataTable com as alterações de preço de venda, promoção e máximo caso exista e caso não exista 
        /// retorna a precificação cadastrada nos itens da nota
        /// </summary>
        /// <returns></returns>
        public static DataTable GetAltPrecosItensNfe(DateTime DataIni, DateTime DataFim, bool incluiUltCusto = false, int codZona = -1)
        {
            bool temZona = ZonaPreco.TemZonas();
            // The company list is looked up before codZona is normalised, so it is fetched even
            // when the filter ends up off.
            string empZonas = ZonaPreco.BuscaEmpZona(codZona).ToStringIn();
            // Zone codes of zero or below count as no zone and turn the company filter off.
            if (codZona <= 0) codZona = -1;
            if (codZona == -1)
                temZona = false;
            string codigo = "";
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            cmd.Append("PP.CodFabricante, ");
            cmd.Append("PF.NomeFantasia,PE.PrecoCusto,PE.PrecoVenda,PE.PrecoFabrica, ");
            cmd.Append("PE.PrecoMaximo,PE.PrecoVenda2, ");
            cmd.Append("NI.PrecoMaximo as PMCNF, ");
            cmd.Append("PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, ");
            cmd.Append("PPR.DescricaoPrecificacao,PPR.Arredondamento,PPR.RefCalcPmaximo,PPR.PrecCalcPmaximo,PPR.MargemLucro2,PPR.MargemLucro3,PPR.MargemLucro4, ");
            cmd.Append("PPR.ValorArredondamento,PPR.PrecoReferencia,");
            cmd.Append("PPR.AlteraPreco,PPR.TipoMargem,PPR.AbaixarPreco,PPR.MargemLucro,");
            cmd.Append("NI.TotalItem,NI.Quantidade,NI.ValorProd,PL.Status, ");
            cmd.Append("PE.PrecoVenda as PrecoVendaAntigo,PE.PrecoCusto as PrecoCustoAntigo,PE.PrecoFabrica as PrecoFabricaAntigo,PE.PrecoPromocao as PrecoPromocaoAntigo, ");
            cmd.Append("cast((NI.TotalItem / NI.Quantidade)as decimal(18,2)) as CustoNF,PP.CodGrupoPreco,PPR.UtilizaDF,PPR.DigitoFinal,NI.ValorDesconto,PE.PerCom, PE.PrecoVenda2 as PrecoVenda2Antigo, PE.PrecoVenda3 as PrecoVenda3Antigo, PE.PrecoVenda4 as PrecoVenda4Antigo, PE.PrecoDelimitador, PE.PrecoDelimitador as PrecoDelimitadorAntigo, PE.PrecoMaximo as PrecoMaximoAntigo, PE.PrecoMaximo as MaximoSugerido ");
            cmd.Append("From Produto PP ");
            cmd.Append("Inner Join ProdLoja PL ");
            cmd.Append("ON PP.CodProduto = PL.CodProduto ");
            cmd.Append("Inner Join ProdFabricante PF ");
            cmd.Append("ON PP.CodFabricante = PF.CodFabricante ");
            cmd.Append("Inner Join ProdPreco PE ");
            cmd.Append("ON PL.CodProduto = PE.CodProduto ");
            cmd.Append("And PL.CodEmpresa = PE.CodEmpresa ");
            cmd.Append("Inner Join ProdPrecificacao PPR ");
            cmd.Append("On PPR.CodPrecificacao = PL.CodPrecificacao ");
            cmd.Append("Inner Join NfEntradaItens NI ");
            cmd.Append("On NI.CodProduto = PL.CodProduto ");
            cmd.Append("And NI.CodEmpresa = PL.CodEmpresa ");
            cmd.Append("Inner Join NfEntradaCAB NC ");
            cmd.Append("On NC.CodEmpresa = NI.CodEmpresa ");
            cmd.Append("And NC.ChaveNfe = NI.ChaveNFE ");

            // Same day-first date literals as the other range method, and the double cast makes
            // DataFim cover the whole day.
            cmd.Append("Where CAST(CAST(DataHoraAceiteNF as datetime) as date) BETWEEN '" + DataIni.ToString("dd/MM/yyyy") + "' AND '" + DataFim.ToString("dd/MM/yyyy") + "' ");
            if (temZona)
                cmd.Append(" AND NC.CodEmpresa in(" + empZonas + ") ");
            cmd.Append("Order by NI.SeqItem ");

            IDbCommand oDBcommand = DAL.ObjectCommand();

            oDBcommand.CommandText = cmd.ToString();
            var Dt = DAL.GetDataTable(oDBcommand);

            // Because Dt is set, that overload skips its query and adds its columns to Dt.
            // ValorFrete stays 0 and PercPrecoDelimitador comes back as a percentage.
            DataTable C = EvveTia.Classes.Notas.NfEntradaItens.GetAltPrecosItensNfe(Geral.Geral.NumeroLoja, 0, "", 0, Dt);

            // Sorting by CodProduto puts each product's rows next to each other, which the
            // dictionary pass relies on to add each key only once.
            DataView dv = C.DefaultView;
            dv.Sort = "CodProduto asc";
            DataTable sortedDT = dv.ToTable();

            Dictionary<string, double> val = new Dictionary<string, double>();
            Dictionary<string, double> val2 = new Dictionary<string, double>();


            // First pass: for each product, the highest VendaSugerido and CustoSugerido across its
            // rows; r[0] is CodProduto because the query selects it first.
            foreach (DataRow r in sortedDT.Rows)
            {
                if (codigo != Convert.ToString(r[0]))
                {
                    codigo = Convert.ToString(r[0]);
                    val.Add(codigo, Convert.ToDouble(r["VendaSugerido"]));
                    val2.Add(codigo, Convert.ToDouble(r["CustoSugerido"]));
                }
                else
                {
                    if (Convert.ToDouble(r["VendaSugerido"]) > val[codigo])
                    {
                        val[codigo] = Convert.ToDouble(r["VendaSugerido"]);
                    }

                    if (Convert.ToDouble(r["CustoSugerido"]) > val2[codigo])
                    {
                        val2[codigo] = Convert.ToDouble(r["CustoSugerido"]);
                    }
                }
            }



            // A copy in the same row order, so the indexes in the loop below address matching rows
            // in both tables.
            var data = new DataTable();
            data.Load(sortedDT.CreateDataReader());


            codigo = "";
            for (int row = 0; row < sortedDT.Rows.Count; row++)
            {
                // A row is kept only when both its two-decimal sale and cost equal the product's
                // maxima and it is the first such row. A product whose top sale and top cost sit
                // on different rows loses all its rows.
                if (Convert.ToDouble(sortedDT.Rows[row]["VendaSugerido"]).ToString("F") != val[Convert.ToString(sortedDT.Rows[row]["CodProduto"])].ToString("F"))
                {
                    // Marks the row Deleted without removing it, so indexes stay aligned; the
                    // returned table still holds these rows in that state.
                    data.Rows[row].Delete();
                }
                else if (Convert.ToDouble(sortedDT.Rows[row]["CustoSugerido"]).ToString("F") != val2[Convert.ToString(sortedDT.Rows[row]["CodProduto"])].ToString("F"))
                {
                    data.Rows[row].Delete();
                }
                else if (codigo == Convert.ToString(sortedDT.Rows[row]["CodProduto"]))
                {
                    data.Rows[row].Delete();
                }
                else
                    codigo = Convert.ToString(sortedDT.Rows[row]["CodProduto"]);
            }

            return data;
        }

        /// <summary>
        /// Computes suggested prices for item rows, either from its own query or from Dt, as
        /// GetAltPrecosItensNfe2 with the same parameters does. It leaves out the factory and cost
        /// difference columns and gives the delimiter distance in percent. Dt is changed in place
        /// and returned, so passing the same table twice makes Columns.Add throw.
        /// </summary>
        public static DataTable GetAltPrecosItensNfe(int codEmpresa, long numLanc, string chaveNFe, decimal totalNf, DataTable Dt = null)
        {
            DataTable data = new DataTable();
            decimal frete;
            string diferecaPromocao;
            if (Dt == null)
            {
                StringBuilder cmd = new StringBuilder();
                cmd.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
                cmd.Append("PP.CodFabricante, ");
                cmd.Append("PF.NomeFantasia,PE.PrecoCusto,PE.PrecoVenda,PE.PrecoFabrica, ");
                cmd.Append("PE.PrecoMaximo,PE.PrecoVenda2, ");
                cmd.Append("NI.PrecoMaximo as PMCNF, ");
                cmd.Append("PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, ");
                cmd.Append("PPR.DescricaoPrecificacao,PPR.Arredondamento,PPR.RefCalcPmaximo,PPR.PrecCalcPmaximo,PPR.MargemLucro2,PPR.MargemLucro3,PPR.MargemLucro4, ");
                cmd.Append("PPR.ValorArredondamento,PPR.PrecoReferencia,");
                cmd.Append("PPR.AlteraPreco,PPR.TipoMargem,PPR.AbaixarPreco,PPR.MargemLucro,");
                cmd.Append("NI.TotalItem,NI.Quantidade,NI.ValorProd,PL.Status, ");
                cmd.Append("PE.PrecoVenda as PrecoVendaAntigo,PE.PrecoCusto as PrecoCustoAntigo,PE.PrecoFabrica as PrecoFabricaAntigo,PE.PrecoPromocao as PrecoPromocaoAntigo, ");
                cmd.Append("cast((NI.TotalItem / NI.Quantidade)as decimal(18,2)) as CustoNF,PP.CodGrupoPreco,PPR.UtilizaDF,PPR.DigitoFinal,NI.ValorDesconto,PE.PerCom,  ");
                cmd.Append("PPR.DescricaoPrecificacao, PE.PrecoVenda2 as PrecoVenda2Antigo, PE.PrecoVenda3 as PrecoVenda3Antigo, PE.PrecoVenda4 as PrecoVenda4Antigo, PE.PrecoDelimitador, PE.PrecoDelimitador as PrecoDelimitadorAntigo, PE.PrecoMaximo as PrecoMaximoAntigo, PE.PrecoMaximo as MaximoSugerido  ");
                cmd.Append("From Produto PP ");
                cmd.Append("Inner Join ProdLoja PL ");
                cmd.Append("ON PP.CodProduto = PL.CodProduto ");
                cmd.Append("Inner Join ProdFabricante PF ");
                cmd.Append("ON PP.CodFabricante = PF.CodFabricante ");
                cmd.Append("Inner Join ProdPreco PE ");
                cmd.Append("ON PL.CodProduto = PE.CodProduto ");
                cmd.Append("And PL.CodEmpresa = PE.CodEmpresa ");
                cmd.Append("Inner Join ProdPrecificacao PPR ");
                cmd.Append("On PPR.CodPrecificacao = PL.CodPrecificacao ");
                cmd.Append("Inner Join NfEntradaItens NI ");
                cmd.Append("On NI.CodProduto = PL.CodProduto ");
                cmd.Append("And NI.CodEmpresa = PL.CodEmpresa ");
                cmd.Append("Where NI.NumLanc = @NumLanc ");
                cmd.Append("And NI.CodEmpresa = @CodEmpresa  ");
                cmd.Append("Order by NI.SeqItem ");

                IDbCommand oDBcommand = DAL.ObjectCommand();

                oDBcommand.CommandText = cmd.ToString();
                oDBcommand.Parameters.Add(DAL.ObjectParameter("@NumLanc", numLanc));
                oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
                data = DAL.GetDataTable(oDBcommand);
            }
            else
            {
                data = Dt;
            }

            data.Columns.Add("Alterado", typeof(bool));
            data.Columns.Add("MargemVendaPerc", typeof(decimal));
            data.Columns.Add("ValorFrete", typeof(decimal));
            data.Columns.Add("FabricaSugerido", typeof(decimal), "(ValorProd / Quantidade)");
            data.Columns.Add("MargemVendaValor", typeof(decimal));
            data.Columns.Add("MargemPromocaoPerc", typeof(decimal));
            data.Columns.Add("MargemPromocaoValor", typeof(decimal), "(PrecoVenda - PrecoPromocao)");
            // ValorFrete is always 0 here, so CustoSugerido is TotalItem / Quantidade.
            data.Columns.Add("CustoSugerido", typeof(decimal), "(TotalItem + ValorFrete) / (Quantidade)");
            data.Columns.Add("VendaSugerido", typeof(decimal));
            data.Columns.Add("PromocaoSugerido", typeof(decimal));
            data.Columns.Add("MargemVenda2Perc", typeof(decimal));
            data.Columns.Add("MargemVenda3Perc", typeof(decimal));
            data.Columns.Add("MargemVenda4Perc", typeof(decimal));
            data.Columns.Add("Venda2Sugerido", typeof(decimal));
            data.Columns.Add("Venda3Sugerido", typeof(decimal));
            data.Columns.Add("Venda4Sugerido", typeof(decimal));
            data.Columns.Add("PercDesconto", typeof(decimal), "((ValorDesconto / ValorProd)*100)");
            data.Columns.Add("PercPrecoDelimitador", typeof(decimal));

            frete = 0;
            diferecaPromocao = "";

            foreach (DataRow row in data.Rows)
            {
                decimal PrecoReferencia = 0;
                decimal PrecoVenda = row["PrecoVenda"].ToDecimal();
                decimal PrecoPromocao = Convert.ToDecimal(row["PrecoPromocao"]);
                int CodProduto = row["CodProduto"].ToInt32();

                row["MargemVenda2Perc"] = 0;
                row["MargemVenda3Perc"] = 0;
                row["MargemVenda4Perc"] = 0;
                row["Venda2Sugerido"] = 0;
                row["Venda3Sugerido"] = 0;
                row["Venda4Sugerido"] = 0;
                row["ValorFrete"] = frete;
                row["Alterado"] = false;
                string RefPrecoCalculo = string.Empty;

                // Maps the rule's reference to the suggestion column. An unknown PrecoReferencia
                // leaves the name empty, and row[""] then throws.
                if (row["PrecoReferencia"].ToString() == "PrecoFabrica")
                {
                    RefPrecoCalculo = "FabricaSugerido";
                }
                else if (row["PrecoReferencia"].ToString() == "PrecoCusto")
                {
                    RefPrecoCalculo = "CustoSugerido";
                }
                else if (row["PrecoReferencia"].ToString() == "PrecoMaximo")
                {
                    RefPrecoCalculo = "PrecoMaximo";
                }
                PrecoReferencia = row[RefPrecoCalculo].ToDecimal();

                switch (row["TipoMargem"].ToString())
                {
                    case "V":
                        // Margin of the current sale price over the stored reference, with the
                        // sign flipped for PrecoMaximo: 15.00 over a cost of 10.00 gives 5.00 and
                        // 50 percent.
                        row["MargemVendaValor"] = ((row["PrecoVenda"].ToDecimal() - row[row["PrecoReferencia"].ToString()].ToDecimal()) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)).RoundDecimal();
                        if (PrecoReferencia > 0)
                        {
                            decimal ContExpre = row[row["PrecoReferencia"].ToString()].ToDecimal();
                            decimal DecExpre = row["MargemVendaValor"].ToDecimal();
                            row["MargemVendaPerc"] = ContExpre == 0 ? 0 : (DecExpre / ContExpre * 100).RoundDecimal();

                            if (Convert.ToDouble(row["PrecoVenda2"]) > 0 && ContExpre != 0)
                            {
                                row["MargemVenda2Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda2"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                            if (Convert.ToDouble(row["PrecoVenda3"]) > 0 && ContExpre != 0)
                            {
                                row["MargemVenda3Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda3"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                            if (Convert.ToDouble(row["PrecoVenda4"]) > 0 && ContExpre != 0)
                            {
                                row["MargemVenda4Perc"] = (Convert.ToDecimal((Convert.ToDouble(row["PrecoVenda4"]) - Convert.ToDouble(ContExpre)) * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)) / ContExpre * 100).RoundDecimal();
                            }
                        }
                        else
                        {
                            row["MargemVendaPerc"] = 0;
                            row["MargemVenda2Perc"] = 0;
                            row["MargemVenda3Perc"] = 0;
                            row["MargemVenda4Perc"] = 0;
                        }
                        break;
                    case "F":
                        decimal DecExpre2 = row["MargemLucro"].ToDecimal();
                        row["MargemVendaPerc"] = DecExpre2;
                        row["MargemVenda2Perc"] = row["MargemLucro2"].ToDecimal();
                        row["MargemVenda3Perc"] = row["MargemLucro3"].ToDecimal();
                        row["MargemVenda4Perc"] = row["MargemLucro4"].ToDecimal();

                        // With a PrecoMaximo reference MargemVendaValor stays empty. Otherwise it
                        // is that percentage of the stored reference.
                        if (RefPrecoCalculo != "PrecoMaximo")
                        {
                            if (DecExpre2 > 0)
                            {
                                row["MargemVendaValor"] = ((DecExpre2) / 100m * row[row["PrecoReferencia"].ToString()].ToDecimal().RoundDecimal()).RoundDecimal();
                            }
                            else
                            {
                                row["MargemVendaValor"] = 0;
                            }
                        }
                        break;
                    default:
                        row["MargemVendaPerc"] = row["MargemLucro"];
                        row["MargemVenda2Perc"] = row["MargemLucro2"].ToDecimal();
                        row["MargemVenda3Perc"] = row["MargemLucro3"].ToDecimal();
                        row["MargemVenda4Perc"] = row["MargemLucro4"].ToDecimal();
                        break;
                }

                // An invoice PMCNF above 0 becomes MaximoSugerido directly. Otherwise a
                // RefCalcPmaximo rule rebuilds it, and without such a rule the stored PrecoMaximo
                // from the query remains.
                if (Convert.ToDouble(row["PMCNF"].ToDecimal()) <= 0)
                {
                    if (!string.IsNullOrEmpty(row["RefCalcPmaximo"].ToString()))
                    {
                        string RefPrecoMaximo = string.Empty;
                        switch (row["RefCalcPmaximo"].ToString())
                        {
                            case "PrecoFabrica":
                                RefPrecoMaximo = "FabricaSugerido";
                                break;
                            case "PrecoCusto":
                                RefPrecoMaximo = "CustoSugerido";
                                break;
                            case "PrecoMaximo":
                                RefPrecoMaximo = "PrecoMaximo";
                                break;
                        }

                        if (row["PrecCalcPmaximo"].ToDecimal() > 0)
                        {
                            row["MaximoSugerido"] = (row[RefPrecoMaximo].ToDecimal() * (1 + (row["PrecCalcPmaximo"].ToDecimal() / 100))).RoundDecimal();
                        }
                        else if (row["TipoMargem"].ToString() == "V")
                        {
                            // The current markup of the stored maximum over the stored base,
                            // applied to the new base: 12.00 over 10.00 is 20 percent, so a base
                            // of 11.00 gives 13.20.
                            decimal Margem = (Convert.ToDecimal(Convert.ToDouble(row["PrecoMaximo"]) - Convert.ToDouble(row[row["RefCalcPmaximo"].ToString()])) / row[row["RefCalcPmaximo"].ToString()].ToDecimal() * 100).RoundDecimal();
                            row["MaximoSugerido"] = (row[RefPrecoMaximo].ToDecimal() * (1 + (Margem / 100))).RoundDecimal();
                        }
                    }
                }
                else
                {
                    row["MaximoSugerido"] = row["PMCNF"].ToDecimal();
                }

                // VendaSugerido from reference and margin: a cost of 10.00 at 50 percent gives
                // 15.00, and a maximum of 20.00 at 25 percent also gives 15.00.
                PrecoReferencia = row[RefPrecoCalculo].ToDecimal();
                if (PrecoReferencia > 0)
                {
                    row["VendaSugerido"] = (PrecoReferencia + ((row["MargemVendaPerc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda2Perc"]) > 0)
                        row["Venda2Sugerido"] = (PrecoReferencia + ((row["MargemVenda2Perc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda3Perc"]) > 0)
                        row["Venda3Sugerido"] = (PrecoReferencia + ((row["MargemVenda3Perc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                    if (Convert.ToDecimal(row["MargemVenda4Perc"]) > 0)
                        row["Venda4Sugerido"] = (PrecoReferencia + ((row["MargemVenda4Perc"].ToDecimal() / 100) * PrecoReferencia * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1))).RoundDecimal();
                }
                else
                {
                    row["MargemVendaPerc"] = 0;
                    row["VendaSugerido"] = 0;
                    row["Venda2Sugerido"] = 0;
                    row["Venda3Sugerido"] = 0;
                    row["Venda4Sugerido"] = 0;
                }

                decimal VendaInicial = row["VendaSugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["VendaSugerido"]).RoundDecimal();
                decimal Venda2Inicial = row["Venda2Sugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["Venda2Sugerido"]).RoundDecimal();
                decimal Venda3Inicial = row["Venda3Sugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["Venda3Sugerido"]).RoundDecimal();
                decimal Venda4Inicial = row["Venda4Sugerido"] == DBNull.Value ? 0 : Convert.ToDecimal(row["Venda4Sugerido"]).RoundDecimal();

                // The promotion keeps the current percentage below the sale price: 20.00 and 18.00
                // give 10 percent, so 22.00 gives 19.80.
                row["MargemPromocaoPerc"] = ((PrecoPromocao > 0 && PrecoVenda > 0) ? ((Convert.ToDecimal(row["MargemPromocaoValor"]) / PrecoVenda) * 100).RoundDecimal() : 0);
                row["PromocaoSugerido"] = ((PrecoPromocao > 0 && PrecoVenda > 0) ? (VendaInicial - ((Convert.ToDecimal(row["MargemPromocaoPerc"]) / 100) * VendaInicial)).RoundDecimal() : 0);
                if (Venda2Inicial <= 0)
                {
                    row["Venda2Sugerido"] = Convert.ToDouble(row["PrecoVenda2"]);
                }
                if (Venda3Inicial <= 0)
                {
                    row["Venda3Sugerido"] = Convert.ToDouble(row["PrecoVenda3"]);
                }
                if (Venda4Inicial <= 0)
                {
                    row["Venda4Sugerido"] = Convert.ToDouble(row["PrecoVenda4"]);
                }
                // Last-digit swap on the two-decimal text. Tiers without a suggestion already hold
                // their current price and are rewritten too.
                if (Convert.ToInt32(row["UtilizaDF"]) == 1)
                {
                    if (VendaInicial > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["VendaSugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["VendaSugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda2Sugerido"]) > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["Venda2Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda2Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda3Sugerido"]) > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["Venda3Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda3Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                    if (Convert.ToDouble(row["Venda4Sugerido"]) > 0)
                    {
                        diferecaPromocao = Convert.ToDouble(row["Venda4Sugerido"]).ToString("F");
                        diferecaPromocao = diferecaPromocao.Substring(0, diferecaPromocao.Length - 1) + row["DigitoFinal"];
                        row["Venda4Sugerido"] = Convert.ToDecimal(diferecaPromocao).RoundDecimal();
                    }
                }

                // Delimiter distance in percent: 12.00 over a reference of 10.00 gives 20.00,
                // negated for a PrecoMaximo reference.
                if (row["PrecoDelimitador"].ToDouble() > 0 && PrecoReferencia > 0)
                {
                    row["PercPrecoDelimitador"] = ((row["PrecoDelimitador"].ToDecimal() - PrecoReferencia) / PrecoReferencia * 100 * (RefPrecoCalculo == "PrecoMaximo" ? -1 : 1)).RoundDecimal();
                }
                else
                {
                    row["PercPrecoDelimitador"] = 0d;
                }
            }
            return data;
        }

        /// <summary>
        /// Writes the item's mapped properties back through DbHelper's generic UPDATE, with
        /// replication mode MATRIZ targeted at the item's own company.
        /// </summary>
        public static void UpdateItemNfe(NfEntradaItens itemNF)
        {
            new DbHelper().ExecuteNonQueryObjeto<NfEntradaItens>(itemNF, eTipoPersistencia.UPDATE, eTipoReplicacao.MATRIZ, new int[] { itemNF.CodEmpresa });
        }

        /// <summary>
        /// Deletes the invoice's lines under a different database prefix than the DETNEW.. used
        /// elsewhere. A row must match NumLanc, CodEmpresa, ChaveNFE and NumNF together, so a
        /// header with a different NumNF deletes nothing. Replication is targeted at
        /// GerenciadorStatico.NumeroLoja, not at the header's company.
        /// </summary>
        public static void DeleteItensNF(NfEntradaCab nfCab)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Delete From SoldarenNEW..NfEntradaItens ");
            cmd.Append("Where NumLanc = @1 ");
            cmd.Append("And CodEmpresa = @2 ");
            cmd.Append("And ChaveNFE = @3 ");
            cmd.Append("And NumNF = @4 ");

            IDbCommand oDBcommand = DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text);
            oDBcommand.AddParametros("@1", nfCab.NumLanc);
            oDBcommand.AddParametros("@2", nfCab.CodEmpresa);
            oDBcommand.AddParametros("@3", nfCab.ChaveNFE);
            oDBcommand.AddParametros("@4", nfCab.NumNF);

            new DbHelper().ExecuteNonQuery(oDBcommand, eTipoReplicacao.MATRIZ, new int[] { GerenciadorStatico.NumeroLoja });
        }


        /// <summary>
        /// Builds one stock upsert per lot or per item and, by default, runs them. The invoice is
        /// taken from the first item, so the list must not be empty, and all items are treated as
        /// sharing its NumLanc and CodEmpresa. With executeCommand false the commands are only
        /// returned for the caller to run. When it is true they are run and also returned, so
        /// running the returned list again would add the quantities twice.
        /// </summary>
        public static List<IDbCommand> SetAtualizarEstoque(List<NfEntradaItens> lstItensNF, bool executeCommand = true)
        {
            List<IDbCommand> lstComandos = new List<IDbCommand>();
            StringBuilder cmd;
            bool contRestLote = ConfiguracaoGeral.W_CONTRESTLOTE == "1";
            var lstLotes = NfEntradaProdLotes.GetLotesProdutoNF(lstItensNF[0].NumLanc, lstItensNF[0].CodEmpresa);

            // When W_CONTRESTLOTE is "1" and the invoice has lots, stock moves by lot. Each lot
            // adds QuantLote to the row for its company, product and lot, or inserts a new row
            // with its dates and QuantLocFisica 0.
            if (contRestLote && lstLotes.Count > 0)
            {
                cmd = new StringBuilder();
                cmd.Append("if(Select Isnull(Count(*),0) From DETNEW..ProdEstoque  Where CodEmpresa = @CodEmpresa And CodProduto = @CodProduto And Lote = @Lote ) > 0 ");
                cmd.Append("Begin ");
                cmd.Append("  Update DETNEW..ProdEstoque Set  ");
                cmd.Append("  Quantidade = (Quantidade + @Quantidade )   ");
                cmd.Append("  Where CodEmpresa = @CodEmpresa ");
                cmd.Append("  And CodProduto = @CodProduto  ");
                cmd.Append("  And Lote = @Lote  ");
                cmd.Append("End ");
                cmd.Append("Else ");
                cmd.Append("Begin ");
                cmd.Append("  Insert Into DETNEW..ProdEstoque  ");
                cmd.Append("  (CodEmpresa,CodProduto,Lote,Quantidade,QuantLocFisica,DataFabricacao,DataValidade) ");
                cmd.Append("  Values(@CodEmpresa,@CodProduto,@Lote,@Quantidade,0,@DataFabricacao,@DataValidade) ");
                cmd.Append("End ");

                foreach (var item in lstLotes)
                {
                    IDbCommand oDB = DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text);
                    // A fractional quantity is rounded by Convert.ToInt32 to the nearest integer,
                    // with halves going to the even neighbour: 2.5 becomes 2 and 3.5 becomes 4.
                    oDB.Parameters.Add(DAL.ObjectParameter("@Quantidade", Convert.ToInt32(item.QuantLote)));
                    oDB.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", item.CodEmpresa));
                    oDB.Parameters.Add(DAL.ObjectParameter("@CodProduto", item.CodProduto));
                    oDB.Parameters.Add(DAL.ObjectParameter("@Lote", item.NumLote));
                    oDB.Parameters.Add(DAL.ObjectParameter("@DataFabricacao", item.DataFabr));
                    oDB.Parameters.Add(DAL.ObjectParameter("@DataValidade", item.DataValidade));
                    lstComandos.Add(oDB);
                }
            }
            else
            {
                // Otherwise stock moves by product. The update adds the item's Quantidade to every
                // ProdEstoque row of that company and product, whatever its lot, and the insert
                // creates a row with Lote 0.
                cmd = new StringBuilder();
                cmd.Append("if(Select Isnull(Count(*),0) From DETNEW..ProdEstoque  Where CodEmpresa = @CodEmpresa And CodProduto = @CodProduto) > 0 ");
                cmd.Append("Begin ");
                cmd.Append("  Update DETNEW..ProdEstoque Set  ");
                cmd.Append("  Quantidade = (Quantidade + @Quantidade )   ");
                cmd.Append("  Where CodEmpresa = @CodEmpresa ");
                cmd.Append("  And CodProduto = @CodProduto  ");
                cmd.Append("End ");
                cmd.Append("Else ");
                cmd.Append("Begin ");
                cmd.Append("  Insert Into DETNEW..ProdEstoque  ");
                cmd.Append("  (CodEmpresa,CodProduto,Lote,Quantidade,QuantLocFisica) ");
                cmd.Append("  Values(@CodEmpresa,@CodProduto,0,@Quantidade,0) ");
                cmd.Append("End ");

                foreach (var item in lstItensNF)
                {
                    IDbCommand oDB = DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text);
                    // Quantidade is rounded to an integer in the same way, with halves to even.
                    oDB.Parameters.Add(DAL.ObjectParameter("@Quantidade", Convert.ToInt32(item.Quantidade)));
                    oDB.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", item.CodEmpresa));
                    oDB.Parameters.Add(DAL.ObjectParameter("@CodProduto", item.CodProduto));
                    lstComandos.Add(oDB);
                }
            }
            if (executeCommand)
            {
                // The whole list goes to ExecuteNonQueryListaComandos with replication NENHUMA.
                new DbHelper().ExecuteNonQueryListaComandos(lstComandos, eTipoReplicacao.NENHUMA, null);
            }
            return lstComandos;
        }

        /// <summary>
        /// Builds, without running them, plain stock updates that add each item's rounded
        /// Quantidade to ProdEstoque for its company and product. Unlike SetAtualizarEstoque there
        /// is no insert, so a product with no stock row stays unchanged, and lots are not taken
        /// into account.
        /// </summary>
        public static List<IDbCommand> GetAtualizarEstoque(List<NfEntradaItens> lstItensNF)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Update DETNEW..ProdEstoque Set ");
            cmd.Append("Quantidade = (Quantidade + @1 ) ");
            cmd.Append("Where CodEmpresa = @2 ");
            cmd.Append("And CodProduto = @3 ");
            List<IDbCommand> ComandosCusto = new List<IDbCommand>();
            foreach (var item in lstItensNF)
            {
                IDbCommand oDB = DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text);
                oDB.CommandText = cmd.ToString();
                oDB.AddParametros("@1", Convert.ToInt32(item.Quantidade));
                oDB.AddParametros("@2", item.CodEmpresa);
                oDB.AddParametros("@3", item.CodProduto);
                ComandosCusto.Add(oDB);
            }
            return ComandosCusto;
        }

        /// <summary>
        /// Builds one command, not run here, that sets DataUltEntrada to the server's GETDATE() on
        /// ProdLoja for every product found in NfEntradaItens under the first item's ChaveNFE,
        /// CodEmpresa and NumLanc. The other items in the list are not read, so the stored rows
        /// decide which products are stamped, and an empty list throws.
        /// </summary>
        public static List<IDbCommand> SetAtualizarDtUltEntrada(List<NfEntradaItens> lstItensNF)
        {
            StringBuilder cmd = new StringBuilder();
            cmd.Append("Update DETNEW..Prodloja Set ");
            cmd.Append(" DataUltEntrada = GETDATE() ");
            cmd.Append(" Where CodEmpresa = " + lstItensNF[0].CodEmpresa.ToString());
            cmd.Append(" And CodProduto IN( SELECT CODPRODUTO FROM DETNEW..NfentradaItens where ChaveNfe = @ChaveNfe AND CODEMPRESA =" + lstItensNF[0].CodEmpresa.ToString() + " AND NumLanc =" + lstItensNF[0].NumLanc.ToString() + ")");
            List<IDbCommand> Comandos = new List<IDbCommand>();
            IDbCommand oDB = DbHelper.CriarComando(cmd.ToString(), 120, CommandType.Text);
            oDB.AddParametros("@ChaveNfe", lstItensNF[0].ChaveNFE);
            Comandos.Add(oDB);
            return Comandos;
        }

        /// <summary>
        /// Lists the items of invoices launched between two dates for one company and one supplier,
        /// ordered by invoice number and product description. numNF and chaveNFe go to LIKE, so
        /// callers pass whatever wildcards they want; text without wildcards must match exactly.
        /// The inner join to Produto leaves out items with no linked product.
        /// </summary>
        public static List<NfEntradaItens> ConsultaItensNFPeriodo(DateTime dataInicial, DateTime dataFinal, string numNF, string chaveNFe, int codEmpresa, int codPessoa)
        {
            var cmd = new StringBuilder();
            cmd.Append("Select NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF, ");
            cmd.Append("NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,NI.CFOP,NI.Quantidade, ");
            cmd.Append("NI.ValorUnitComer,NI.ValorDesconto,NI.ValorAcrescimo,  ");
            // ValorUnitario is recomputed as TotalItem / Quantidade, QtdComer is filled from
            // Quantidade, and QtdEmbCompra comes from the product. These three values can
            // therefore differ from the stored item values.
            cmd.Append("Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2))ValorUnitario, ");
            cmd.Append("TotalItem, ");
            cmd.Append("NI.ValorProd,NI.CST,NI.ValorBCIcms,NI.AliquotaIcms,NI.ValorIcms, ");
            cmd.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,  ");
            cmd.Append("NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota, ");
            cmd.Append("NI.IpiValor,PR.DescricaoProduto,PR.MedControlado, ");

            cmd.Append("NI.Quantidade as QtdComer,PR.EmbCompraQtd QtdEmbCompra,  ");
            cmd.Append("NI.CFOPNF,NI.DescrProdFornec,NI.ModBCIcms,NI.PercRedBCIcms, ");
            cmd.Append("PR.DescricaoProduto,NC.DataEmissao,PR.PisCofins,COALESCE(NI.CEST,PR.CodCEST) as CEST,NI.UniComer   ");
            cmd.Append("From NfEntradaItens NI ");
            cmd.Append("Inner Join NfEntradaCab NC ");
            cmd.Append("ON  NI.NumLanc = NC.NumLanc ");
            cmd.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            cmd.Append("Inner join Produto PR ");
            cmd.Append("On NI.CodProduto = PR.CodProduto ");
            // BETWEEN includes both dates.
            cmd.Append("Where NC.DataLanc between @dataInicial And @dataFinal ");
            cmd.Append("And NC.CodEmpresa = @CodEmpresa  ");
            cmd.Append("And NC.NumNF Like @numNF ");
            cmd.Append("And NC.ChaveNFe Like @chaveNFe ");
            cmd.Append("And NC.CodPessoa =  @codPessoa ");
            cmd.Append("Order by NC.NumNF,PR.DescricaoProduto ");

            var oDBcommand = DAL.ObjectCommand();
            oDBcommand.CommandText = cmd.ToString();
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@codPessoa", codPessoa));
            return Gerenciador.ListT<NfEntradaItens>(oDBcommand);
        }

        /// <summary>
        /// The same listing without the supplier filter, adding CodPessoa and the supplier's name.
        /// The inner join to Pessoa drops invoices whose CodPessoa has no Pessoa row.
        /// </summary>
        public static List<NfEntradaItens> ConsultaItensNFPeriodo(DateTime dataInicial, DateTime dataFinal, string numNF, string chaveNFe, int codEmpresa)
        {
            var cmd = new StringBuilder();
            cmd.Append("Select NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF, ");
            cmd.Append("NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,NI.CFOP,NI.Quantidade, ");
            cmd.Append("NI.ValorUnitComer,NI.ValorDesconto,NI.ValorAcrescimo,  ");
            cmd.Append("Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2))ValorUnitario, ");
            cmd.Append("NI.TotalItem, ");
            cmd.Append("NI.ValorProd,NI.CST,NI.ValorBCIcms,NI.AliquotaIcms,NI.ValorIcms, ");
            cmd.Append("NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,  ");
            cmd.Append("NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota, ");
            cmd.Append("NI.IpiValor,PR.DescricaoProduto,PR.MedControlado, ");
            cmd.Append("NI.Quantidade as QtdComer,PR.EmbCompraQtd QtdEmbCompra,  ");
            cmd.Append("NI.CFOPNF,NI.DescrProdFornec,NI.ModBCIcms,NI.PercRedBCIcms, ");
            cmd.Append("PR.DescricaoProduto,NC.DataEmissao,PR.PisCofins,COALESCE(NI.CEST,PR.CodCEST) as CEST,");
            cmd.Append("NI.UniComer,NC.CodPessoa,PE.Nome NomePessoa   ");
            cmd.Append("From NfEntradaItens NI ");
            cmd.Append("Inner Join NfEntradaCab NC ");
            cmd.Append("ON  NI.NumLanc = NC.NumLanc ");
            cmd.Append("And NI.CodEmpresa = NC.CodEmpresa ");
            cmd.Append("Inner join Produto PR ");
            cmd.Append("On NI.CodProduto = PR.CodProduto ");
            cmd.Append("Inner Join Pessoa PE ");
            cmd.Append("On NC.CodPessoa = PE.CodPessoa ");
            cmd.Append("Where NC.DataLanc between @dataInicial And @dataFinal ");
            cmd.Append("And NC.CodEmpresa = @CodEmpresa  ");
            cmd.Append("And NC.NumNF Like @numNF ");
            cmd.Append("And NC.ChaveNFe Like @chaveNFe ");
            cmd.Append("Order by NC.NumNF,PR.DescricaoProduto ");

            var oDBcommand = DAL.ObjectCommand();
            oDBcommand.CommandText = cmd.ToString();
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));
            return Gerenciador.ListT<NfEntradaItens>(oDBcommand);
        }

        /// <summary>
        /// Wider listing for a period and invoice number across all suppliers and invoice keys,
        /// adding the ICMS ST, FCP and retained ST columns. The same LIKE, BETWEEN, alias and CEST
        /// fallback rules as the other Consulta methods apply.
        /// </summary>
        public static List<NfEntradaItens> ConsultaItensNfPeriodo(DateTime dataInicial, DateTime dataFinal, string numNF, int codEmpresa)
        {
            var cmd = @" Select NI.NumLanc,NI.CodEmpresa,NI.SeqItem,NI.ChaveNFE,NI.NumNF,NI.CodProduto,NI.CodProdFornec,NI.CodBarra,NI.CodNCM,NI.CFOP,NI.Quantidade,NI.Quantidade QtdComer,NI.ValorUnitComer,NI.ValorDesconto,NI.ValorAcrescimo, Cast((NI.TotalItem / NI.Quantidade) as Decimal(18,2)) ValorUnitario,NI.ValorProd,NI.TotalItem,NI.CST,NI.ValorBCIcms,NI.AliquotaIcms,NI.ValorIcms,NI.ValorBCSubstTrib,NI.AliquotaIcmsSubstTrib,NI.ValorIcmsSubstTrib,NI.ValorOutro,NI.IpiCST,NI.IpiBaseCalculo,NI.IpiAliquota,NI.IpiValor,PR.DescricaoProduto,PR.MedControlado,NI.Quantidade as QtdComer,PR.EmbCompraQtd QtdEmbCompra,NI.CFOPNF,NI.DescrProdFornec,NI.ModBCIcms,NI.PercRedBCIcms,PR.DescricaoProduto,NC.DataEmissao,PR.PisCofins,COALESCE(NI.CEST,PR.CodCEST) as CEST,NI.UniComer,NC.CodPessoa,PE.Nome NomePessoa,NI.ModBCIcms,NI.ModBCST,NI.PercMvaSubstTrib,NI.PercRedBCIcms,NI.ValorFCP,NI.AliquotaFCP,NI.ValorBCSubstTribFCP,NI.ValorSubstTribFCP,NI.AliquotaSubstTribFCP, NI.vICMSSTRet, NI.vBCSTRet, NI.vICMSSubstituto, NI.pST From NfEntradaItens NI Inner Join NfEntradaCab NC ON  NI.NumLanc = NC.NumLanc And NI.CodEmpresa = NC.CodEmpresa Inner join Produto PR On NI.CodProduto = PR.CodProduto Inner Join Pessoa PE On NC.CodPessoa = PE.CodPessoa Where NC.DataLanc between @dataInicial And @dataFinal And NC.CodEmpresa = @CodEmpresa  And NC.NumNF Like @numNF Order by NC.NumNF,PR.DescricaoProduto ";
            var oDBcommand = DAL.ObjectCommand();
            oDBcommand.CommandText = cmd;
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            oDBcommand.Parameters.Add(DAL.ObjectParameter("@numNF", numNF));
            return Gerenciador.ListT<NfEntradaItens>(oDBcommand);
        }
    }
}
