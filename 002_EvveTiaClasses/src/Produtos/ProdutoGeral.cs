/*
 * Builds ProdutoGeral records for one company. Each record bundles a product's catalogue, store,
 * price, manufacturer, active ingredient and tax data, taken from one joined SQL query that is
 * read by column position. Listar and ListarComplta load every product of a company and store the
 * result in the static lstGeral cache; Buscar searches that cache by product code and fills it on
 * first use. BuscarProdutoComDadosProxAoVencimento reads a single product with the pricing code
 * COD_PADRAO_PRECIF_PROX_VENC and leaves the cache alone. After reading, every path flags
 * near-expiry products, makes sure the ProdCodBarra list and the ProdPromocaoMult table are
 * loaded, and copies the first multi-unit promotion entry onto the price; when
 * Geral.Geral.ContEstoqLote is on, stock comes from ProdEstoque.BuscarDic instead of the query.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using DalviZa.Db;
using MaximusModel.Cte.Enum;
using DalviZa.Util;
using System.Data;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Gestao;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "CYRARIX..")]
    public class ProdutoGeral
    {
        private const int COD_PADRAO_PRECIF_PROX_VENC = -1;
        /// <summary>
        /// Process-wide cache shared by all callers. Listar and ListarComplta replace it wholesale
        /// and Buscar reads it, so it holds the products of whichever company was listed last.
        /// </summary>
        private static List<ProdutoGeral> lstGeral = new List<ProdutoGeral>();

        public List<ProdCodBarra> BProdCodBarra { get; set; }
        public ProdEstoque BProdEstoque { get; set; }
        public Produto BProduto { get; set; }
        /// <summary>
        /// Filled from column 1, the same text that is also stored in BProduto.DescricaoProduto.
        /// </summary>
        public string DescricaoProduto { get; set; }
        public List<ProdPedido> BPedidos { get; set; }

        public ProdFabricante BProdFabricante { get; set; }
        public ProdPreco BProdPreco { get; set; }
        public ProdPrincipioAtivo BProdPrincipioAtivo { get; set; }
        public ProdLoja BProdLoja { get; set; }
        public ProdTributacao BProdTributacao { get; set; }
        public float PrecoExib{ get; set; }
        /// <summary>
        /// Taken from PPDET.Desconto (column 30) of the pricing row joined for the product; it
        /// becomes 0 when no such row exists.
        /// </summary>
        public float MaxDesconto{ get; set; }
        /// <summary>
        /// Taken from PPDET.DescAdic (column 35); 0 when that column is null.
        /// </summary>
        public float DescExtra { get; set; }
        /// <summary>
        /// Unit from the prodfpopular join (column 31). QuantEmbFP and PrecoFP come from the same
        /// join's QuantEmb and Preco columns; all three are empty or 0 when the product has no row
        /// there for the company.
        /// </summary>
        public string UNFP { get; set; }
        public int QuantEmbFP { get; set; }
        public float PrecoFP { get; set; }
        /// <summary>
        /// Taken from PPDET.DescMax (column 41); 0 when null.
        /// </summary>
        public float DescMax { get; set; }
        /// <summary>
        /// Stock quantity. It is column 44 of the query, but in ContEstoqLote mode that column is
        /// the constant 0 and the value is then replaced from ProdEstoque.BuscarDic.
        /// </summary>
        public int? EstAnt { get; set; }
        /// <summary>
        /// Set to true only after reading, for products that ProdProxVencimento reports for the
        /// company; it stays false otherwise.
        /// </summary>
        public bool EstProxVenc { get; set; }

        /// <summary>
        /// Looks a product up in the cached list, calling Listar(CodEmpresa) only when the list is
        /// empty. The cache is not keyed by company: once filled, a call with any CodEmpresa
        /// searches the list of the company listed last. The found instance is the cached object
        /// itself, so a caller's changes to it show up in later lookups.
        /// </summary>
        public static ProdutoGeral Buscar(Int32 CodEmpresa,Int64 CodProduto)
        {
            // An empty cache triggers a full load. If the company's query yields no rows, Listar
            // stores an empty list, so every later call runs the query again.
            if (ProdutoGeral.lstGeral.Count == 0) Listar(CodEmpresa);
            // FindIndex reads BProduto on every cached item; each item built by Listar or
            // ListarComplta has it set.
            int ind = ProdutoGeral.lstGeral.FindIndex(i => i.BProduto.CodProduto == CodProduto);
            // A miss returns a fresh object whose BProduto and other parts are null, not null
            // itself. This is the same empty shape BuscarProdutoComDadosProxAoVencimento returns
            // when it reads no row.
            if (ind < 0) return new ProdutoGeral();
            else
            {
                ProdutoGeral ret = ProdutoGeral.lstGeral[ind];
                return ret;
            }
        }

        /// <summary>
        /// Loads every product the company sells and builds one ProdutoGeral per row, then stores
        /// the list as the cache and returns it. A product is included only if it has a ProdLoja
        /// and a ProdPreco row for the company, and, outside lot mode, a ProdEstoque row too.
        /// Products not in status 'A' are dropped only when W_FILTRARCANCELADOS is "1".
        /// </summary>
        public static List<ProdutoGeral> Listar(Int32 codigoEmpresa)
        {
            // Any other value, including null, keeps products of every status.
            bool bFiltrarCancelados = ConfiguracaoGeral.W_FILTRARCANCELADOS == "1";

            // The readers below pick columns by position, 0 to 47. Adding, removing or reordering
            // a selected column shifts every later index, and the change must be matched in all
            // three readers that share this column list.
            StringBuilder query = new StringBuilder();
            Dictionary<Int64, ProdEstoque> dicEstoq = new Dictionary<Int64, ProdEstoque>();

            // In lot mode the stock dictionary is read before the query and applied after it,
            // because the query then returns 0 in the stock column.
            if (Geral.Geral.ContEstoqLote)
            {
                dicEstoq = ProdEstoque.BuscarDic(codigoEmpresa);
            }

            //OBS
            //EstAnt e UNFP e QuantEmbFP e PrecoFP - contáiner generico para armazenar dados adicionais em consultas
            query.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            query.Append("PP.CodFabricante,PP.CodGrupo, ");
            query.Append("PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, ");
            query.Append("PL.Classe,PG.Descricao, ");
            // The literal 0 holds position 11, so NomeFantasia lands at 12. Tributacao and the
            // ICMS and IPI columns carry no table alias and are read at positions 20 to 25.
            query.Append("PL.CodPrecificacao,PL.Demanda,0,PF.NomeFantasia, ");
            query.Append("PRe.PrecoFabrica,PRe.PrecoCusto,PRe.PrecoVenda,PRe.PrecoMaximo,PPA.CodPrincipioAtivo,PPA.Descricao, ");
            query.Append("PP.CodBarra, Tributacao, ");
            query.Append("AliquotaIcms,CstIcms,PercRedBaseIcms, ");
            query.Append("CstIPI,AliquotaIPI,PRe.PrecoVenda2,PRe.PrecoVenda3, ");
            query.Append("PRe.PrecoPromocao,PPBM.NomePBM,PPDET.Desconto,PFP.Un,PFP.QuantEmb, ");
            // Position 44 is stock. It is 0 in lot mode. Otherwise, for a product with
            // MEDCONTROLADO = 'S', it is the sum of Quantidade_est in SNGPC..Prod_Estoque for this
            // product and store @1, or 0 when no rows match; for every other product it is
            // ProdEstoque's Quantidade.
            query.Append("PFP.Preco,PP.MedControlado,PPDET.DescAdic, PP.Status,PP.CODNCM,PP.Texto,PP.NumRegistroMs,Pre.PPromMultiplo,PPDET.DescMax,PP.MedPBM,PRe.PrecoVenda4, "
                + (Geral.Geral.ContEstoqLote ? "0 " :
                               "CASE WHEN MEDCONTROLADO = 'S' THEN (select coalesce(SUM(Quantidade_est),0) from SNGPC..Prod_Estoque WHERE Codprod_est = PP.CodProduto and Loja_est = @1 ) ELSE PEST.Quantidade END AS Quantidade "
                ));
            // Position 45 is the promotion end date cast to a date. A null date, or any date up to
            // 2000-01-01, is replaced by tomorrow, so the reader's "date >= today" test keeps
            // PPromMultiplo for promotions without a real end date. Examples: a null date becomes
            // tomorrow and the multiple is kept; an end date of yesterday makes PPromMultiplo 0.
            query.Append(",CAST(CASE WHEN COALESCE(PRe.datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE PRe.DataValPromocao END as Date),PL.CodSecao, PRe.PrecoDelimitador ");
            query.Append("From Produto PP ");
            query.Append("Inner Join ProdLoja PL ");
            query.Append("ON PP.CodProduto = PL.CodProduto ");
            query.Append("Inner Join ProdPreco PRe ");
            query.Append("ON PL.CodProduto = PRe.CodProduto ");
            query.Append("And PL.CodEmpresa = PRe.CodEmpresa ");
            // Outside lot mode this inner join drops products that have no ProdEstoque row for the
            // company; lot mode applies no such filter.
            if (!Geral.Geral.ContEstoqLote)
            {
                query.Append("INNER Join ProdEstoque as PEST ");
                query.Append("ON PL.CodProduto = PEST.CodProduto ");
                query.Append("And PL.CodEmpresa = PEST.CodEmpresa ");
            }
            // The remaining joins are LEFT joins. A missing manufacturer, ingredient, tax, group,
            // PBM, pricing or prodfpopular row yields nulls that the reader turns into defaults,
            // and the product is kept. A product with several matching rows in one of these tables
            // appears once per match.
            query.Append("LEFT Join ProdFabricante PF ");
            query.Append("ON PP.CodFabricante = PF.CodFabricante ");
            query.Append("LEFT Join ProdPrincipioAtivo PPA ");
            query.Append("ON PPA.CodPrincipioAtivo = PP.CodPrincipioAtivo ");
            query.Append("LEFT JOIN ProdTributacao PT ");
            query.Append("ON PT.CodEmpresa = PL.CodEmpresa ");
            query.Append("AND PT.CodProduto = PP.CodProduto ");
            query.Append("LEFT JOIN ProdGrupo PG ");
            query.Append("ON PG.CodGrupo = PP.CodGrupo ");
            query.Append("LEFT JOIN ProdPBM PPBM ");
            query.Append("ON PPBM.CodProduto = PP.CodProduto ");
            // Pricing details are matched by the product's own CodPrecificacao within the same
            // company.
            query.Append("LEFT JOIN ProdPrecificacaoSoldaren PPDET ");
            query.Append("ON PPDET.CodEmpresa = PL.CodEmpresa ");
            query.Append("AND PPDET.Codprecificacao = PL.CodPrecificacao ");
            query.Append("LEFT JOIN prodfpopular PFP ");
            // Uses the same @1 as the store filter, so prodfpopular data is taken for the listed
            // company only.
            query.Append("ON PFP.codproduto = PP.CodProduto And PFP.CodEmpresa = @1 ");
            query.Append("Where PL.CodEmpresa = @1");
            // The leading space keeps the appended condition apart from the "@1" that ends the
            // text.
            if(bFiltrarCancelados)
                query.Append(" AND PP.Status ='A' ");

            DataBaseHelper helper = new DataBaseHelper();
            // The parameter list is cleared before @1 is added. Every place @1 appears (the stock
            // subquery, the prodfpopular join and the WHERE clause) shares this one value.
            helper.LimparParametros();
            helper.AddParametros("@1", codigoEmpresa);

            List<ProdutoGeral> lstProdBase= new List<ProdutoGeral>();

            using (IDataReader dr = helper.GetDataReader(query.ToString(), false, CommandType.Text))
            {
                // Each row becomes one ProdutoGeral. CodSecao joins the section code and the group
                // description as "code   Grupo.: description". PrecoVenda2, 3 and 4 fall back to
                // PrecoVenda (column 15) when they are 0 or negative: with PrecoVenda 12 and
                // PrecoVenda2 0, PrecoVenda2 becomes 12.
                while (dr.Read())
                {
                    // A row that fails any conversion throws, and the catch skips only that row;
                    // reading goes on with the next one. For example, a null PrecoFabrica at
                    // position 13 makes Convert.ToSingle(DBNull.Value) throw, so that product is
                    // left out of the list.
                    try
                    {
                      // Prefixing "0" turns a null column, which converts to an empty string, into
                      // "0", and a value such as 5 into "05". Both parse as numbers, so null
                      // discount and prodfpopular fields become 0 instead of throwing.
                      lstProdBase.Add(new ProdutoGeral()
                      {
                          DescricaoProduto = dr.GetString(1),
                          MaxDesconto = Convert.ToSingle("0" + dr[30]),
                          
                          UNFP = Convert.ToString(dr[31]),
                          QuantEmbFP = Convert.ToInt32("0" + dr[32]),
                          PrecoFP = Convert.ToSingle("0" + dr[33]),
                          DescExtra = Convert.ToSingle("0" + dr[35]),
                          DescMax = Convert.ToSingle("0" + dr[41]),
                          EstAnt = Convert.ToInt32(dr[44]),
                          BProduto = new Produto()
                            {
                                CodProduto = dr.GetInt32(0),
                                DescricaoProduto = Convert.ToString(dr[1]),
                                CodFabricante = Convert.ToInt32(dr[2]),
                                CodGrupo = Convert.ToInt32(dr[3]),
                                CodLinha = Convert.ToInt32(dr[4]),
                                CodTipoProduto = Convert.ToInt32(dr[5]),
                                CodBarra =  Convert.ToString(dr[19]),
                                MedControlado = Convert.ToString(dr[34]),
                                Status = Convert.ToString(dr[36]),
                                CodNCM = Convert.ToString(dr[37]),
                                Texto = Convert.ToString(dr[38] ?? ""),
                                NumRegistroMS = Convert.ToString(dr[39] ?? ""),
                                MedPBM = Convert.ToString(dr[42])
                            },

                            BProdLoja = new ProdLoja()
                            {
                                CodComissao = Convert.ToInt32(dr[6]),
                                Classe = Convert.ToString(dr[7]),
                                CodSecao = Convert.ToString(dr[46]) + "   Grupo.: " + Convert.ToString(dr[8]),
                                CodPrecificacao = dr.GetInt32(9),
                                Demanda = dr[10] != DBNull.Value ? Convert.ToSingle(dr[10]) : 0,
                                Texto = Convert.ToString(dr[29])
                            },
                            BProdPreco = new ProdPreco()
                            {
                                PrecoFabrica = Convert.ToSingle(dr[13]),
                                PrecoCusto = Convert.ToSingle(dr[14]),
                                PrecoVenda = Convert.ToSingle(dr[15]),
                                PrecoMaximo = Convert.ToSingle(dr[16]),
                                PrecoVenda2 = Convert.ToSingle(dr[26]) > 0 ? Convert.ToSingle(dr[26]) : Convert.ToSingle(dr[15]),
                                PrecoVenda3 = Convert.ToSingle(dr[27]) > 0 ? Convert.ToSingle(dr[27]) : Convert.ToSingle(dr[15]),
                                PrecoVenda4 = Convert.ToSingle(dr[43]) > 0 ? Convert.ToSingle(dr[43]) : Convert.ToSingle(dr[15]),
                                PrecoDelimitador = dr[47] != DBNull.Value ? Convert.ToSingle(dr[47]) : 0,

                                PrecoPromocao = 0,
                                PercDesconto = Convert.ToSingle(Convert.ToDouble(
                                ((dr[28] != DBNull.Value ? Convert.ToSingle(dr[28]) : 0) > 0 ? (Convert.ToSingle(dr[28]) / Convert.ToSingle(dr[16])) : (Convert.ToSingle(dr[15]) / Convert.ToSingle(dr[16]))) * 100 - 100).ToString("F")) * -1,
                                PPromMultiplo = Convert.ToDateTime(dr[45]).Date >= DateTime.Now.Date ?  Convert.ToInt32("0" + dr[40]) : 0
                            },
                            BProdFabricante = new ProdFabricante()
                            {
                                CodFabricante = Convert.ToInt32(dr[2]),
                                NomeFantasia = Convert.ToString(dr[12])
                            },
                            BProdPrincipioAtivo = new ProdPrincipioAtivo()
                                                  {
                                                      CodPrincipioAtivo = dr[17] != DBNull.Value ? Convert.ToInt64(dr[17]) : 0,
                                                      Descricao = Convert.ToString(dr[18])
                                                  },
                            BProdTributacao = new ProdTributacao()
                            {
                                Tributacao = Convert.ToString((!(dr[20] == DBNull.Value || dr[20] == null)) ? dr[20] : "I"),
                                AliquotaIcms = Convert.ToSingle((!(dr[21] == DBNull.Value || dr[21] == null)) ? dr[21] : 0),
                                CstIcms = Convert.ToString((!(dr[22] == DBNull.Value || dr[22] == null)) ? dr[22] : "60"),
                                PercRedBaseIcms = Convert.ToSingle((!(dr[23] == DBNull.Value || dr[23] == null)) ? dr[23] : 0),
                                CstIPI = Convert.ToString((!(dr[24] == DBNull.Value || dr[24] == null)) ? dr[24] : "52"),
                                AliquotaIPI = Convert.ToSingle((!(dr[25] == DBNull.Value || dr[25] == null)) ? dr[25] : 0)
                            }
                      });
                    }
                    catch (Exception e)
                    { 
                    }
                }
            }

            // Near-expiry entries are matched to the list by product code. Each found index gets
            // EstProxVenc set to true, and entries for products missing from the list (index -1)
            // are skipped by the Where.
            var pasSouPVProx = ProdProxVencimento.Buscar(codigoEmpresa, false);

            // FindIndex scans the whole list once per near-expiry entry, so the work grows with
            // entries times products.
            foreach (var Id in pasSouPVProx.Select(ppv => lstProdBase.FindIndex(b=>b.BProduto.CodProduto == ppv.CodProduto)).Where(Id=>Id >= 0))
            {
                lstProdBase[Id].EstProxVenc = true;
            }

            // The barcode list is loaded only while it is empty, so once per process. The
            // promotion table is loaded again for the company on every call.
            if (!(ProdCodBarra.ListaGeral.Count > 0)) ProdCodBarra.Carregar();
            ProdPromocaoMult.Carregar(codigoEmpresa);
            List<ProdPromocaoMult> lstPromMult = new List<ProdPromocaoMult>();
            // PrecoPromocao was set to 0 while reading, so it becomes non-zero only for products
            // found in ProdPromocaoMult.ListaGeral. For those, the first list entry also replaces
            // the PPromMultiplo computed from the query.
            if (Geral.Geral.ContEstoqLote)
            {
                foreach (var item in lstProdBase)
                {
                    // The dictionary indexer is used here, so every listed product must have a key
                    // in dicEstoq. A missing key throws outside the per-row catch, and Listar then
                    // ends without updating the cache.
                    item.EstAnt = dicEstoq[item.BProduto.CodProduto].Quantidade;
                    if (ProdPromocaoMult.ListaGeral.TryGetValue(item.BProduto.CodProduto, out lstPromMult))
                    {
                        // Only entry 0 is read, so a list stored under a product code must not be
                        // empty.
                        item.BProdPreco.PrecoPromocao = lstPromMult[0].PrecoPromocao;
                        item.BProdPreco.PPromMultiplo = lstPromMult[0].PPromMultiplo;
                    }
                }
            }
            else
            {
                // Outside lot mode EstAnt keeps the stock read from the query, and only promotions
                // are applied.
                foreach (var item in lstProdBase)
                {
                    lstPromMult = new List<ProdPromocaoMult>();
                    if (ProdPromocaoMult.ListaGeral.TryGetValue(item.BProduto.CodProduto, out lstPromMult))
                    {
                        item.BProdPreco.PrecoPromocao = lstPromMult[0].PrecoPromocao;
                        item.BProdPreco.PPromMultiplo = lstPromMult[0].PPromMultiplo;
                    }
                }
            }
           


            // Replacing the cache here makes later Buscar calls search this company's list.
            lstGeral = lstProdBase;

            // Forces a full garbage collection after the large read, before returning.
            GC.Collect();

            return lstProdBase;
        }

        /// <summary>
        /// Reads one product of one company with the same columns as Listar, but joins the pricing
        /// details of the fixed code COD_PADRAO_PRECIF_PROX_VENC and takes PP.Texto where no PBM
        /// name exists. It does not read or change the cache. When no row is read, the result is an
        /// object with null parts; the near-expiry check and the barcode and promotion loads have
        /// already run by then.
        /// </summary>
        public static ProdutoGeral BuscarProdutoComDadosProxAoVencimento(Int32 codEmpresa , Int64 codProduto)
        {
            bool bFiltrarCancelados = ConfiguracaoGeral.W_FILTRARCANCELADOS == "1";

            StringBuilder query = new StringBuilder();

            Dictionary<Int64, ProdEstoque> dicEstoq = new Dictionary<Int64, ProdEstoque>();

            // Starting from an empty object means every exit returns a non-null value.
            ProdutoGeral retorno = new ProdutoGeral();

            if (Geral.Geral.ContEstoqLote)
            {
                // In lot mode the whole company's stock dictionary is read, even though only this
                // product's entry is used.
                dicEstoq = ProdEstoque.BuscarDic(codEmpresa);
            }

            //OBS
            //EstAnt e UNFP e QuantEmbFP e PrecoFP - contáiner generico para armazenar dados adicionais em consultas
            query.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            query.Append("PP.CodFabricante,PP.CodGrupo, ");
            query.Append("PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, ");
            query.Append("PL.Classe,PG.Descricao, ");
            query.Append("PL.CodPrecificacao,PL.Demanda,0,PF.NomeFantasia, ");
            query.Append("PRe.PrecoFabrica,PRe.PrecoCusto,PRe.PrecoVenda,PRe.PrecoMaximo,PPA.CodPrincipioAtivo,PPA.Descricao, ");
            query.Append("PP.CodBarra, Tributacao, ");
            query.Append("AliquotaIcms,CstIcms,PercRedBaseIcms, ");
            query.Append("CstIPI,AliquotaIPI,PRe.PrecoVenda2,PRe.PrecoVenda3, ");
            // Position 29 differs from the list queries: when the product has no PBM name,
            // PP.Texto is used instead, and the result goes to BProdLoja.Texto.
            query.Append("PRe.PrecoPromocao,COALESCE(PPBM.NomePBM, PP.Texto),PPDET.Desconto,PFP.Un,PFP.QuantEmb, ");
            query.Append("PFP.Preco,PP.MedControlado,PPDET.DescAdic, PP.Status,PP.CODNCM,PP.Texto,PP.NumRegistroMs,Pre.PPromMultiplo,PPDET.DescMax,PP.MedPBM,PRe.PrecoVenda4," + (Geral.Geral.ContEstoqLote ? "0 " : " CASE WHEN MEDCONTROLADO = 'S' THEN (select coalesce(SUM(Quantidade_est),0) from SNGPC..Prod_Estoque WHERE Codprod_est = PP.CodProduto and Loja_est = @1 ) ELSE PEST.Quantidade END AS Quantidade  "));
            query.Append(",CAST(CASE WHEN COALESCE(PRe.datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE PRe.DataValPromocao END as Date),PL.CodSecao, PRe.PrecoDelimitador ");
            query.Append("From Produto PP ");
            query.Append("Inner Join ProdLoja PL ");
            query.Append("ON PP.CodProduto = PL.CodProduto ");
            query.Append("Inner Join ProdPreco PRe ");
            query.Append("ON PL.CodProduto = PRe.CodProduto ");
            query.Append("And PL.CodEmpresa = PRe.CodEmpresa ");
            // Lot mode adds no stock join, so a product without a ProdEstoque row can still be
            // found.
            if (Geral.Geral.ContEstoqLote)
            {
                
            }
            else
            {
                query.Append("INNER Join ProdEstoque as PEST ");
                query.Append("ON PL.CodProduto = PEST.CodProduto ");
                query.Append("And PL.CodEmpresa = PEST.CodEmpresa ");

            }

            query.Append("LEFT Join ProdFabricante PF ");
            query.Append("ON PP.CodFabricante = PF.CodFabricante ");
            query.Append("LEFT Join ProdPrincipioAtivo PPA ");
            query.Append("ON PPA.CodPrincipioAtivo = PP.CodPrincipioAtivo ");
            query.Append("LEFT JOIN ProdTributacao PT ");
            query.Append("ON PT.CodEmpresa = PL.CodEmpresa ");
            query.Append("AND PT.CodProduto = PP.CodProduto ");
            query.Append("LEFT JOIN ProdGrupo PG ");
            query.Append("ON PG.CodGrupo = PP.CodGrupo ");
            query.Append("LEFT JOIN ProdPBM PPBM ");
            query.Append("ON PPBM.CodProduto = PP.CodProduto ");
            query.Append("LEFT JOIN ProdPrecificacaoSoldaren PPDET ");
            query.Append("ON PPDET.CodEmpresa = PL.CodEmpresa ");
            // Matches pricing details by the fixed code in @2, not by the product's
            // PL.CodPrecificacao.
            query.Append("AND PPDET.Codprecificacao = @2 ");
            query.Append("LEFT JOIN prodfpopular PFP ");
            query.Append("ON PFP.codproduto = PP.CodProduto And PFP.CodEmpresa = @1 ");
            query.Append("Where PL.CodEmpresa = @1 ");
            // Limits the result to the single product code passed as @3.
            query.Append("AND PP.CodProduto = @3");

            if(bFiltrarCancelados)
                query.Append(" AND PP.Status ='A' ");

            // The command carries three parameters: @1 (used in the stock subquery, the
            // prodfpopular join and the WHERE clause), @2 and @3.
            var cmd = DAL.ObjectCommand();
            cmd.CommandText = query.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", COD_PADRAO_PRECIF_PROX_VENC));
            cmd.Parameters.Add(DAL.ObjectParameter("@3", codProduto));

            using (var dr = DAL.GetDataReader(cmd))
            {
                // A null reader leaves retorno empty, the same as finding no matching row.
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        try
                        {
                            // Each row replaces retorno, so when left joins yield several rows,
                            // the last one read wins. PercDesconto is (1 − promotion /
                            // PrecoMaximo) × 100 when the promotion price is above 0, and (1 −
                            // PrecoVenda / PrecoMaximo) × 100 otherwise, rounded through the "F"
                            // text. Example: promotion 8 and maximum 10 give 0.8 × 100 − 100 =
                            // −20, which becomes "-20.00" and is negated to 20; with no promotion
                            // and a sale price of 9, the result is 10.
                            retorno = new ProdutoGeral()
                            {
                                DescricaoProduto = dr.GetString(1),
                                MaxDesconto = Convert.ToSingle("0" + dr[30]),

                                UNFP = Convert.ToString(dr[31]),
                                QuantEmbFP = Convert.ToInt32("0" + dr[32]),
                                PrecoFP = Convert.ToSingle("0" + dr[33]),
                                DescExtra = Convert.ToSingle("0" + dr[35]),
                                DescMax = Convert.ToSingle("0" + dr[41]),
                                EstAnt = Convert.ToInt32(dr[44]),
                                BProduto = new Produto()
                                {
                                    CodProduto = dr.GetInt32(0),
                                    DescricaoProduto = Convert.ToString(dr[1]),
                                    CodFabricante = Convert.ToInt32(dr[2]),
                                    CodGrupo = Convert.ToInt32(dr[3]),
                                    CodLinha = Convert.ToInt32(dr[4]),
                                    CodTipoProduto = Convert.ToInt32(dr[5]),
                                    CodBarra = Convert.ToString(dr[19]),
                                    MedControlado = Convert.ToString(dr[34]),
                                    Status = Convert.ToString(dr[36]),
                                    CodNCM = Convert.ToString(dr[37]),
                                    Texto = Convert.ToString(dr[38] ?? ""),
                                    NumRegistroMS = Convert.ToString(dr[39] ?? ""),
                                    MedPBM = Convert.ToString(dr[42])
                                },

                                BProdLoja = new ProdLoja()
                                {
                                    CodComissao = Convert.ToInt32(dr[6]),
                                    Classe = Convert.ToString(dr[7]),
                                    CodSecao = Convert.ToString(dr[46]) + "   Grupo.: " + Convert.ToString(dr[8]),
                                    CodPrecificacao = COD_PADRAO_PRECIF_PROX_VENC,
                                    Demanda = dr[10] != DBNull.Value ? Convert.ToSingle(dr[10]) : 0,
                                    Texto = Convert.ToString(dr[29])
                                },
                                BProdPreco = new ProdPreco()
                                {
                                    PrecoFabrica = Convert.ToSingle(dr[13]),
                                    PrecoCusto = Convert.ToSingle(dr[14]),
                                    PrecoVenda = Convert.ToSingle(dr[15]),
                                    PrecoMaximo = Convert.ToSingle(dr[16]),
                                    PrecoVenda2 = Convert.ToSingle(dr[26]) > 0 ? Convert.ToSingle(dr[26]) : Convert.ToSingle(dr[15]),
                                    PrecoVenda3 = Convert.ToSingle(dr[27]) > 0 ? Convert.ToSingle(dr[27]) : Convert.ToSingle(dr[15]),
                                    PrecoVenda4 = Convert.ToSingle(dr[43]) > 0 ? Convert.ToSingle(dr[43]) : Convert.ToSingle(dr[15]),
                                    PrecoDelimitador = dr[47] != DBNull.Value ? Convert.ToSingle(dr[47]) : 0,
                                    PrecoPromocao = 0,
                                    PercDesconto = Convert.ToSingle(Convert.ToDouble(
                                    ((dr[28] != DBNull.Value ? Convert.ToSingle(dr[28]) : 0) > 0 ? (Convert.ToSingle(dr[28]) / Convert.ToSingle(dr[16])) : (Convert.ToSingle(dr[15]) / Convert.ToSingle(dr[16]))) * 100 - 100).ToString("F")) * -1,
                                    PPromMultiplo = Convert.ToDateTime(dr[45]).Date >= DateTime.Now.Date ? Convert.ToInt32("0" +
                                        dr[40]) : 0
                                },
                                BProdFabricante = new ProdFabricante()
                                {
                                    CodFabricante = Convert.ToInt32(dr[2]),
                                    NomeFantasia = Convert.ToString(dr[12])
                                },
                                BProdPrincipioAtivo = new ProdPrincipioAtivo()
                                {
                                    CodPrincipioAtivo = dr[17] != DBNull.Value ? Convert.ToInt64(dr[17]) : 0,
                                    Descricao = Convert.ToString(dr[18])
                                },
                                BProdTributacao = new ProdTributacao()
                                {
                                    Tributacao = Convert.ToString((!(dr[20] == DBNull.Value || dr[20] == null)) ? dr[20] : "I"),
                                    AliquotaIcms = Convert.ToSingle((!(dr[21] == DBNull.Value || dr[21] == null)) ? dr[21] : 0),
                                    CstIcms = Convert.ToString((!(dr[22] == DBNull.Value || dr[22] == null)) ? dr[22] : "60"),
                                    PercRedBaseIcms = Convert.ToSingle((!(dr[23] == DBNull.Value || dr[23] == null)) ? dr[23] : 0),
                                    CstIPI = Convert.ToString((!(dr[24] == DBNull.Value || dr[24] == null)) ? dr[24] : "52"),
                                    AliquotaIPI = Convert.ToSingle((!(dr[25] == DBNull.Value || dr[25] == null)) ? dr[25] : 0),
                                }
                            };
                        }
                        catch
                        {
                        }
                    }
                }
            }
            // This runs before the empty-result return below, so EstProxVenc can be true even on
            // an object with null parts.
            if(ProdProxVencimento.VerificarSeTemDadosDeProxVencimento(codEmpresa, codProduto))
                retorno.EstProxVenc = true;

            // Loads the barcode list only when it is empty, and loads this company's promotion
            // table, so VerificarPromocaoMult below sees current data.
            if (!(ProdCodBarra.ListaGeral.Count > 0)) ProdCodBarra.Carregar();
            ProdPromocaoMult.Carregar(codEmpresa);
            // With no product read, the empty result is returned as it is, as Buscar does.
            if (retorno.BProduto == null) return retorno;

           

            if (Geral.Geral.ContEstoqLote)
            {
                // In lot mode the product must have a key in dicEstoq, because the indexer throws
                // on a missing one.
                retorno.EstAnt = dicEstoq[retorno.BProduto.CodProduto].Quantidade;
               
            }

            // Overrides PrecoPromocao (read as 0) and PPromMultiplo when the promotion table lists
            // this product.
            retorno = VerificarPromocaoMult(retorno);
            
            // Forces a full garbage collection before returning.
            GC.Collect();

            return retorno;
        }

        /// <summary>
        /// Works like Listar but never filters by status and reads through DbHelper with a command
        /// built by CriarComando. Its result also replaces the cache used by Buscar.
        /// </summary>
        public static List<ProdutoGeral> ListarComplta(Int32 codigoEmpresa)
        {
            StringBuilder query = new StringBuilder();
            Dictionary<Int64, ProdEstoque> dicEstoq = new Dictionary<Int64, ProdEstoque>();

            // As in Listar, in lot mode stock is read up front and copied into EstAnt after the
            // query.
            if (Geral.Geral.ContEstoqLote)
                dicEstoq = ProdEstoque.BuscarDic(codigoEmpresa);

            //OBS
            //EstAnt e UNFP e QuantEmbFP e PrecoFP - contáiner generico para armazenar dados adicionais em consultas
            query.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            query.Append("PP.CodFabricante,PP.CodGrupo, ");
            query.Append("PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, ");
            query.Append("PL.Classe,PG.Descricao, ");
            query.Append("PL.CodPrecificacao,PL.Demanda,0,PF.NomeFantasia, ");
            query.Append("PRe.PrecoFabrica,PRe.PrecoCusto,PRe.PrecoVenda,PRe.PrecoMaximo,PPA.CodPrincipioAtivo,PPA.Descricao, ");
            query.Append("PP.CodBarra, Tributacao, ");
            query.Append("AliquotaIcms,CstIcms,PercRedBaseIcms, ");
            query.Append("CstIPI,AliquotaIPI,PRe.PrecoVenda2,PRe.PrecoVenda3, ");
            query.Append("PRe.PrecoPromocao,PPBM.NomePBM,PPDET.Desconto,PFP.Un,PFP.QuantEmb, ");
            query.Append("PFP.Preco,PP.MedControlado,PPDET.DescAdic, PP.Status,PP.CODNCM,PP.Texto,PP.NumRegistroMs,Pre.PPromMultiplo,PPDET.DescMax,PP.MedPBM,PRe.PrecoVenda4," + (Geral.Geral.ContEstoqLote ? "0 " : "CASE WHEN MEDCONTROLADO = 'S' THEN (select coalesce(SUM(Quantidade_est),0) from SNGPC..Prod_Estoque WHERE Codprod_est = PP.CodProduto and Loja_est = @1 ) ELSE PEST.Quantidade END AS Quantidade "));
            query.Append(",CAST(CASE WHEN COALESCE(PRe.datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE PRe.DataValPromocao END as Date),PL.CodSecao, PRe.PrecoDelimitador ");
            query.Append("From Produto PP ");
            query.Append("Inner Join ProdLoja PL ");
            query.Append("ON PP.CodProduto = PL.CodProduto ");
            query.Append("Inner Join ProdPreco PRe ");
            query.Append("ON PL.CodProduto = PRe.CodProduto ");
            query.Append("And PL.CodEmpresa = PRe.CodEmpresa ");
            if (!Geral.Geral.ContEstoqLote)
            {
                query.Append("INNER Join ProdEstoque as PEST ");
                query.Append("ON PL.CodProduto = PEST.CodProduto ");
                query.Append("And PL.CodEmpresa = PEST.CodEmpresa ");
            }
            query.Append("LEFT Join ProdFabricante PF ");
            query.Append("ON PP.CodFabricante = PF.CodFabricante ");
            query.Append("LEFT Join ProdPrincipioAtivo PPA ");
            query.Append("ON PPA.CodPrincipioAtivo = PP.CodPrincipioAtivo ");
            query.Append("LEFT JOIN ProdTributacao PT ");
            query.Append("ON PT.CodEmpresa = PL.CodEmpresa ");
            query.Append("AND PT.CodProduto = PP.CodProduto ");
            query.Append("LEFT JOIN ProdGrupo PG ");
            query.Append("ON PG.CodGrupo = PP.CodGrupo ");
            query.Append("LEFT JOIN ProdPBM PPBM ");
            query.Append("ON PPBM.CodProduto = PP.CodProduto ");
            query.Append("LEFT JOIN ProdPrecificacaoSoldaren PPDET ");
            query.Append("ON PPDET.CodEmpresa = PL.CodEmpresa ");
            query.Append("AND PPDET.Codprecificacao = PL.CodPrecificacao ");
            query.Append("LEFT JOIN prodfpopular PFP ");
            query.Append("ON PFP.codproduto = PP.CodProduto And PFP.CodEmpresa = @1 ");
            // No Status condition follows here, so products of every status are listed.
            query.Append("Where PL.CodEmpresa = @1");

            // @1 is added to the command object itself, not to a helper's shared parameter list.
            DbHelper helper = new DbHelper();
            var cmd = DbHelper.CriarComando(query.ToString(), 120, System.Data.CommandType.Text);
            cmd.AddParametros("@1", codigoEmpresa);

            List<ProdutoGeral> lstProdBase = new List<ProdutoGeral>();

            using (IDataReader dr = helper.GetDataReader(cmd, false))
            {
                while (dr.Read())
                {
                    try
                    {
                        // Null tax columns take defaults: "I" for Tributacao, "60" for CstIcms,
                        // "52" for CstIPI, and 0 for the rates and the base reduction; both DBNull
                        // and null are tested. A null CodPrincipioAtivo, Demanda or
                        // PrecoDelimitador also becomes 0.
                        lstProdBase.Add(new ProdutoGeral()
                        {
                            DescricaoProduto = dr.GetString(1),
                            MaxDesconto = Convert.ToSingle("0" + dr[30]),

                            UNFP = Convert.ToString(dr[31]),
                            QuantEmbFP = Convert.ToInt32("0" + dr[32]),
                            PrecoFP = Convert.ToSingle("0" + dr[33]),
                            DescExtra = Convert.ToSingle("0" + dr[35]),
                            DescMax = Convert.ToSingle("0" + dr[41]),
                            EstAnt = Convert.ToInt32(dr[44]),
                            BProduto = new Produto()
                            {
                                CodProduto = dr.GetInt32(0),
                                DescricaoProduto = Convert.ToString(dr[1]),
                                CodFabricante = Convert.ToInt32(dr[2]),
                                CodGrupo = Convert.ToInt32(dr[3]),
                                CodLinha = Convert.ToInt32(dr[4]),
                                CodTipoProduto = Convert.ToInt32(dr[5]),
                                CodBarra = Convert.ToString(dr[19]),
                                MedControlado = Convert.ToString(dr[34]),
                                Status = Convert.ToString(dr[36]),
                                CodNCM = Convert.ToString(dr[37]),
                                Texto = Convert.ToString(dr[38] ?? ""),
                                NumRegistroMS = Convert.ToString(dr[39] ?? ""),
                                MedPBM = Convert.ToString(dr[42])
                            },

                            BProdLoja = new ProdLoja()
                            {
                                CodComissao = Convert.ToInt32(dr[6]),
                                Classe = Convert.ToString(dr[7]),
                                CodSecao = Convert.ToString(dr[46]) + "   Grupo.: " + Convert.ToString(dr[8]),
                                CodPrecificacao = dr.GetInt32(9),
                                Demanda = dr[10] != DBNull.Value ? Convert.ToSingle(dr[10]) : 0,
                                Texto = Convert.ToString(dr[29])
                            },
                            BProdPreco = new ProdPreco()
                            {
                                PrecoFabrica = Convert.ToSingle(dr[13]),
                                PrecoCusto = Convert.ToSingle(dr[14]),
                                PrecoVenda = Convert.ToSingle(dr[15]),
                                PrecoMaximo = Convert.ToSingle(dr[16]),
                                PrecoVenda2 = Convert.ToSingle(dr[26]) > 0 ? Convert.ToSingle(dr[26]) : Convert.ToSingle(dr[15]),
                                PrecoVenda3 = Convert.ToSingle(dr[27]) > 0 ? Convert.ToSingle(dr[27]) : Convert.ToSingle(dr[15]),
                                PrecoVenda4 = Convert.ToSingle(dr[43]) > 0 ? Convert.ToSingle(dr[43]) : Convert.ToSingle(dr[15]),
                                PrecoDelimitador = dr[47] != DBNull.Value ? Convert.ToSingle(dr[47]) : 0,
                                PrecoPromocao = 0,
                                PercDesconto = Convert.ToSingle(Convert.ToDouble(
                                ((dr[28] != DBNull.Value ? Convert.ToSingle(dr[28]) : 0) > 0 ? (Convert.ToSingle(dr[28]) / Convert.ToSingle(dr[16])) : (Convert.ToSingle(dr[15]) / Convert.ToSingle(dr[16]))) * 100 - 100).ToString("F")) * -1,
                                PPromMultiplo = Convert.ToDateTime(dr[45]).Date >= DateTime.Now.Date ? Convert.ToInt32("0" +
                                    dr[40]) : 0
                            },
                            BProdFabricante = new ProdFabricante()
                            {
                                CodFabricante = Convert.ToInt32(dr[2]),
                                NomeFantasia = Convert.ToString(dr[12])
                            },
                            BProdPrincipioAtivo = new ProdPrincipioAtivo()
                            {
                                CodPrincipioAtivo = dr[17] != DBNull.Value ? Convert.ToInt64(dr[17]) : 0,
                                Descricao = Convert.ToString(dr[18])
                            },
                            BProdTributacao = new ProdTributacao()
                            {
                                Tributacao = Convert.ToString((!(dr[20] == DBNull.Value || dr[20] == null)) ? dr[20] : "I"),
                                AliquotaIcms = Convert.ToSingle((!(dr[21] == DBNull.Value || dr[21] == null)) ? dr[21] : 0),
                                CstIcms = Convert.ToString((!(dr[22] == DBNull.Value || dr[22] == null)) ? dr[22] : "60"),
                                PercRedBaseIcms = Convert.ToSingle((!(dr[23] == DBNull.Value || dr[23] == null)) ? dr[23] : 0),
                                CstIPI = Convert.ToString((!(dr[24] == DBNull.Value || dr[24] == null)) ? dr[24] : "52"),
                                AliquotaIPI = Convert.ToSingle((!(dr[25] == DBNull.Value || dr[25] == null)) ? dr[25] : 0)
                            }
                        });
                    }
                    catch
                    {
                    }
                }
            }

            // Flags near-expiry products exactly as Listar does; products missing from the list
            // are skipped.
            var pasSouPVProx = ProdProxVencimento.Buscar(codigoEmpresa, false);

            foreach (var Id in pasSouPVProx.Select(ppv => lstProdBase.FindIndex(b => b.BProduto.CodProduto == ppv.CodProduto)).Where(Id => Id >= 0))
            {
                lstProdBase[Id].EstProxVenc = true;
            }

            // The barcode list is loaded only when empty; the promotion table is reloaded for this
            // company.
            if (!(ProdCodBarra.ListaGeral.Count > 0)) ProdCodBarra.Carregar();
            ProdPromocaoMult.Carregar(codigoEmpresa);
            if (Geral.Geral.ContEstoqLote)
            {
                foreach (var item in lstProdBase)
                {
                    // The indexer requires a dicEstoq key for every listed product.
                    item.EstAnt = dicEstoq[item.BProduto.CodProduto].Quantidade;
                    // Only the first promotion entry is used, and it replaces the PrecoPromocao
                    // and PPromMultiplo set while reading.
                    if (ProdPromocaoMult.ListaGeral.TryGetValue(item.BProduto.CodProduto, out var lstPromMult))
                    {
                        item.BProdPreco.PrecoPromocao = lstPromMult[0].PrecoPromocao;
                        item.BProdPreco.PPromMultiplo = lstPromMult[0].PPromMultiplo;
                    }
                }
            }
            else
            {
                foreach (var item in lstProdBase)
                {
                   
                    // Outside lot mode EstAnt keeps the query's stock, and only promotions are
                    // applied.
                    if (ProdPromocaoMult.ListaGeral.TryGetValue(item.BProduto.CodProduto, out var lstPromMult))
                    {
                        item.BProdPreco.PrecoPromocao = lstPromMult[0].PrecoPromocao;
                        item.BProdPreco.PPromMultiplo = lstPromMult[0].PPromMultiplo;
                    }
                }
            }



            // Replaces the shared cache, so Buscar now searches this full list.
            lstGeral = lstProdBase;

            GC.Collect();

            return lstProdBase;
        }

        /// <summary>
        /// When the promotion table has the product's code, copies the first entry's PrecoPromocao
        /// and PPromMultiplo onto the product's price; otherwise the values read from the query
        /// stay. It changes and returns the same instance. BProduto and BProdPreco must be set, and
        /// it reads whatever ProdPromocaoMult.ListaGeral holds, so the caller loads that first, as
        /// BuscarProdutoComDadosProxAoVencimento does.
        /// </summary>
        private static ProdutoGeral VerificarPromocaoMult(ProdutoGeral produto)
        {
            // Only entry 0 is read, so a list stored under a code must not be empty.
            if (ProdPromocaoMult.ListaGeral.TryGetValue(produto.BProduto.CodProduto, out var lstPromMult))
            {
                produto.BProdPreco.PrecoPromocao = lstPromMult[0].PrecoPromocao;
                produto.BProdPreco.PPromMultiplo = lstPromMult[0].PPromMultiplo;
            }

            return produto;
        }

    }
}
