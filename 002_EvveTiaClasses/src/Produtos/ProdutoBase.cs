/*
 * Reads, saves and lists products whose data is split into a product row and per-store rows for
 * store settings, prices, taxes, stock and reviews. Buscar and the two Lista methods gather those
 * pieces into ProdutoBase objects. GravarCadastro turns an edited set back into one batch of
 * delete, insert and update commands, and writes stock changes and movement history around that
 * batch. The two GravarAlteracao entry points send field and value pairs through
 * RetornaListaDeComandos, which takes SQL templates from RetornaSelectAlteracao and NomeColuna and
 * runs them in pages of ten. The ListaTable and GetAltPrecos methods return DataTables, and the
 * GetAltPrecos family add margin, suggested-price and expression columns to them.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using DalviZa.Util;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System;


namespace EvveTia.Classes.Produtos
{

    /// <summary>
    /// Holds the parts of one product as seen by one store. Each method below fills only the parts
    /// it needs, so any other property may be null. Buscar sets the store, stock, price, tax,
    /// review and product parts. The Lista methods set the product, store, review and manufacturer
    /// parts.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdutoBase
    {
        public ProdCodBarra BProdCodBarra { get; set; }
        public ProdCstIcms BProdCstIcms { get; set; }
        public ProdFabricante BProdFabricante { get; set; }
        public ProdLinha BProdLinha { get; set; }
        public ProdLoja BProdLoja { get; set; }
        public ProdNCM BProdNCM { get; set; }
        public ProdPrecificacao BProdPrecificacao { get; set; }
        public ProdPrecificacaoExc BProdPrecificacaoExc { get; set; }
        public ProdPrecificacaoFaixas BProdPrecificacaoFaixas { get; set; }
        public ProdPreco BProdPreco { get; set; }
        public ProdPrincipioAtivo BProdPrincipioAtivo { get; set; }
        public ProdTipo BProdTipo { get; set; }
        public ProdTributacao BProdTributacao { get; set; }
        public ProdEstoque BProdEstoque { get; set; }
        public ProdRevisoes BProdRevisoes { get; set; }
        public Produto BProduto { get; set; }
        public List<HistoricoProduto.MovMensal> BMovimentacao { get; set; }
        public List<ProdPedido> BPedidos { get; set; }

        /// <summary>
        /// Returns one ProdutoBase per store row of the product and pairs each store row with the
        /// stock, price, tax and review rows of the same store. Each part list is loaded once and
        /// matched in memory on CodProduto and CodEmpresa. FirstOrDefault keeps the first match, so
        /// a second row for the same store is ignored. A store with no match gets null for that
        /// part, except for the tax part. A product with no store rows gives an empty list.
        /// </summary>
        public static List<ProdutoBase> Buscar(long codProd)
        {
            // Convert.ToInt32 throws OverflowException for a code outside the int range, so such a
            // code fails before any query runs. The store query receives the original long value,
            // and every other query receives this int.
            int codProduto = Convert.ToInt32(codProd);
            List<ProdLoja> b = ProdLoja.Buscar(codProd);
            List<ProdEstoque> lstProdEstoque = ProdEstoque.Buscar(codProduto);
            List<ProdPreco> lstProdPreco = ProdPreco.Buscar(codProduto);
            List<ProdTributacao> lstProdTrib = ProdTributacao.Buscar(codProduto);
            List<ProdRevisoes> lstProdRevisoes = ProdRevisoes.Buscar(codProduto);
            // Only one Produto is loaded, and that same instance goes on every returned entry. A
            // change made through one entry is therefore seen through all of them.
            Produto produtos = Produto.RetornaBuscaProduto(codProduto.ToString(), false);

            return b.Select(prodLoja => new ProdutoBase
            {
                BProdLoja = prodLoja,
                BProdEstoque = lstProdEstoque.FirstOrDefault(l => l.CodProduto == codProduto && l.CodEmpresa == prodLoja.CodEmpresa),
                BProdPreco = lstProdPreco.FirstOrDefault(l => l.CodProduto == codProduto && l.CodEmpresa == prodLoja.CodEmpresa),
                BProdTributacao = lstProdTrib.FirstOrDefault(l => l.CodProduto == codProduto && l.CodEmpresa == prodLoja.CodEmpresa) ?? new ProdTributacao(),
                BProdRevisoes = lstProdRevisoes.FirstOrDefault(l => l.CodProduto == codProduto && l.CodEmpresa == prodLoja.CodEmpresa),
                BProduto = produtos,
            }).ToList();
        }

        /// <summary>
        /// Applies a list of field changes. In each entry, Valor1 names the field, Valor2 carries
        /// the new value and Chave carries the product code for the Where clause. Entries are taken
        /// ten per page, and every page becomes one command that joins one templated statement per
        /// entry, each with its own value and key parameters. When codigoEmpresa is zero or more,
        /// the store-level templates that support it are limited to that store and the command goes
        /// out in store replication mode. A negative codigoEmpresa sends it with no store list.
        /// </summary>
        private static void RetornaListaDeComandos(int codigoEmpresa, List<String2D> dicAlteracao)
        {
            // Page numbers passed to PaginacaoLista start at 1 and run through the count returned
            // by NumeroPaginaLista. Both helpers receive the same size of ten.
            int totalPagina = dicAlteracao.NumeroPaginaLista(10);

            for (int i = 1; i <= totalPagina; i++)
            {
                List<String2D> lstTemp = dicAlteracao.PaginacaoLista(10, i);
                StringBuilder comandos = new StringBuilder();
                List<KeyValuePair<string, object>> parametros = new List<KeyValuePair<string, object>>();
                // seq restarts at zero on each page because every page is a separate command. The
                // third entry on a page uses @v2 and @k2, and the same names come back on the next
                // page without clashing.
                int seq = 0;

                foreach (var var in lstTemp)
                {
                    string campo = Convert.ToString(var.Valor1);
                    // The template uses @1 for the value and @2 for the product code. For Demanda
                    // and DemandaFixa with a store given, it also uses @3 for the store. Each
                    // placeholder is renamed before the statements are joined, since otherwise
                    // every statement in the page would share the same names.
                    string sql = RetornaSelectAlteracao(campo, codigoEmpresa);
                    string pValor = "@v" + seq;
                    string pChave = "@k" + seq;
                    object valor;
                    // Replace swaps every occurrence, which matters for the CodMolecula template.
                    // Its delete and its insert both use @2, and both end up bound to the same key
                    // parameter.
                    sql = sql.Replace("@2", pChave);
                    switch (campo)
                    {

                        case "PercRedBaseIcms":
                        case "AliquotaICMS":
                            // These tax rates are sent as text with the decimal comma turned into
                            // a point, so an input of "12,5" is passed as "12.5".
                            valor = Convert.ToString(var.Valor2).Replace(",", ".");
                            sql = sql.Replace("@3", "@CodEmpresa");
                            break;

                        case "CodFabricante":
                        case "CodGrupo":
                        case "CodTipoProduto":
                        case "CodLinha":
                        case "EmbCompraQtd":
                        case "CodGrupoPreco":
                        case "CodNCM":
                        case "CodPrincipioAtivo":
                            // Codes and quantities for product-level columns go through as text.
                            // Convert.ToString turns a null value into an empty string.
                            valor = Convert.ToString(var.Valor2);
                            break;

                        case "ImAv":
                            valor = Convert.ToString(var.Valor2);
                            break;

                        case "DescricaoProduto":
                        case "MedControlado":
                        case "Tributacao":
                        case "Texto":
                        case "PisCofins":
                        case "CstPis":
                        case "CstIPI":
                        case "ListNegPos":
                        case "CodBarra":
                        case "CodCEST":
                        case "StatusGeral":
                        case "CstIcms":
                            valor = Convert.ToString(var.Valor2);
                            sql = sql.Replace("@3", "@CodEmpresa");
                            break;

                        // Classe, CodSecao and Status have no case of their own in
                        // RetornaSelectAlteracao. They fall through to its default, which updates
                        // the ProdLoja column of the same name.
                        case "Classe":
                        case "CodSecao":
                        case "Status":
                        case "DemandaFixa":
                            valor = Convert.ToString(var.Valor2);
                            sql = sql.Replace("@3", "@CodEmpresa");
                            break;

                        // Like DemandaFixa, Demanda has a template that carries @3 when
                        // codigoEmpresa is zero or more. Renaming @3 to @CodEmpresa binds it to
                        // the single store parameter that is added to the command after the loop.
                        case "Demanda":
                            valor = Convert.ToString(var.Valor2);
                            sql = sql.Replace("@3", "@CodEmpresa");
                            break;

                        case "DataRecontagem":
                            // The date is formatted day first. This matches the SET DATEFORMAT DMY
                            // that RetornaSelectAlteracao puts in front of the ProdRevisoes
                            // update.
                            valor = Extension.ConvertTo<DateTime>(var.Valor2).ToString("dd/MM/yyyy");
                            sql = sql.Replace("@3", "@CodEmpresa");
                            break;

                        case "CodMolecula":
                            // Unlike the other branches, this calls ToString on the value itself.
                            // A null Valor2 therefore throws NullReferenceException instead of
                            // becoming an empty string.
                            valor = var.Valor2.ToString();
                            break;

                        default:
                            valor = Convert.ToString(var.Valor2);
                            break;
                    }

                    // The value parameter is queued before the key. Both are bound only after all
                    // statements of the page are joined, because the command is created from the
                    // finished text.
                    sql = sql.Replace("@1", pValor);
                    parametros.Add(new KeyValuePair<string, object>(pValor, valor));
                    parametros.Add(new KeyValuePair<string, object>(pChave, Convert.ToString(var.Chave)));
                    comandos.Append(sql);
                    seq++;
                }

                IDbCommand cmd = DbHelper.CriarComando(comandos.ToString());
                foreach (var p in parametros)
                {
                    cmd.Parameters.Add(DAL.ObjectParameter(p.Key, p.Value));
                }
                // @CodEmpresa is bound once for the whole page and serves every statement whose @3
                // was renamed to it.
                cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codigoEmpresa));

                // Each page is executed as its own call. With a store code of zero or more, the
                // call uses store replication mode and passes that one store. With a negative
                // code, it uses plain query mode and passes no store list.
                new DbHelper().ExecuteNonQuery(cmd, codigoEmpresa > -1 ? eTipoReplicacao.QUERY_EMPRESA : eTipoReplicacao.QUERY, codigoEmpresa > -1 ? new int[] { codigoEmpresa } : null);
            }
        }

        /// <summary>
        /// Runs the same code as GravarAlteracaoGlobal. The scope of each update comes from
        /// codigoEmpresa and the field's template, not from which of the two entry points is
        /// called.
        /// </summary>
        public static void GravarAlteracaoGlobalParaTodasAsLojas(int codigoEmpresa, List<String2D> dicAlteracao)
        {
            RetornaListaDeComandos(codigoEmpresa, dicAlteracao);
        }


        /// <summary>
        /// Saves a whole product. Barcode, multiple-promotion, correlation, PBM and molecule rows
        /// are deleted and rewritten. The product and its store, tax, price and review rows are
        /// inserted or updated depending on whether the product already exists. Most commands are
        /// queued in listaComandos and sent in one call at the end, but ProdSngpc.Delete and the
        /// stock adjustments for an existing product run at once, before that call. For a new
        /// product, stock rows are inserted in the batch and then set to zero with a CRIACAO
        /// history entry.
        /// </summary>
        public static void GravarCadastro(Produto produto, List<ProdutoBase> lstProdutos, ProdSngpc prodSngpc,
            ProdFpopular farmPop, ProdPbm pbm, List<ProdCodBarra> lstCodBarra,
            List<ProdCorrelCodBarra> lstProdCorrelacao, List<ProdPromocaoMult> lstPromoMult, string login = "Usuário sistema",
            bool alteraEstoque = false, bool replicaControlado = false)
        {
            // Each delete is queued ahead of the inserts that rebuild the same rows, and the list
            // is handed over in that order.
            var listaComandos = new List<IDbCommand>();

            // Only non-null parts are gathered, so an entry without, say, a price part adds
            // nothing to the price rows.
            List<ProdLoja> prodLoja = lstProdutos.Where(l => l.BProdLoja != null).Select(l => l.BProdLoja).ToList();
            List<ProdTributacao> prodTributacao = lstProdutos.Where(l => l.BProdTributacao != null).Select(l => l.BProdTributacao).ToList();
            List<ProdPreco> prodPreco = lstProdutos.Where(l => l.BProdPreco != null).Select(l => l.BProdPreco).ToList();
            List<ProdEstoque> prodEstoque = lstProdutos.Where(l => l.BProdEstoque != null).Select(l => l.BProdEstoque).ToList();
            var prodRevisoes = lstProdutos.Where(l => l.BProdRevisoes != null).ToList().Select(l => l.BProdRevisoes).ToList();

            // Every barcode of this product is dropped first, so a barcode that is missing from
            // lstCodBarra ends up removed from the product.
            listaComandos.Add(DbHelper.CriarComando($"Delete From DETNEW..ProdCodBarra Where CodProduto = {produto.CodProduto};"));
            if (lstCodBarra.Count > 0)
            {
                // Each given barcode is also deleted from whichever product holds it before it is
                // inserted here, which moves a shared barcode to this product. Single quotes are
                // doubled inside the literal. A null CodBarra becomes an empty quoted string.
                lstCodBarra.ForEach(l => listaComandos.Add(DbHelper.CriarComando($"Delete From DETNEW..ProdCodBarra Where CodBarra = '{l.CodBarra?.Replace("'", "''")}';")));
                lstCodBarra.ForEach(l => listaComandos.Add(DbHelper.CriarComando($"Insert Into DETNEW..ProdCodBarra(CodProduto,CodBarra) Values({produto.CodProduto}, '{l.CodBarra?.Replace("'", "''")}');")));
            }


            listaComandos.Add(DbHelper.CriarComando($"Delete From DETNEW..ProdPromocaoMult Where CodProduto = {produto.CodProduto};"));
            if (lstPromoMult.Count > 0)
            {
                // RemoveAll changes the caller's list. Entries with a multiplier of 1 or less are
                // dropped and never inserted, so a list holding only such entries leaves the
                // product with no multiple-promotion rows.
                lstPromoMult.RemoveAll(o => o.PPromMultiplo <= 1);
                if (lstPromoMult.Count > 0)
                    listaComandos.AddRange(lstPromoMult.GerarListaComandos(eTipoPersistencia.INSERT));
            }


            // Correlation rows are replaced exactly as given, without any filtering.
            listaComandos.Add(DbHelper.CriarComando($"Delete From DETNEW..ProdCorrelCodBarra Where CodProduto = {produto.CodProduto};"));
            if (lstProdCorrelacao.Count > 0)
            {
                listaComandos.AddRange(lstProdCorrelacao.GerarListaComandos(eTipoPersistencia.INSERT));
            }

            // A null pbm leaves the product with no PBM row after the delete.
            listaComandos.Add(DbHelper.CriarComando($"Delete From ProdPbm where CodProduto = {produto.CodProduto};"));
            if (pbm != null)
            {
                listaComandos.AddRange(new List<ProdPbm> { pbm }.GerarListaComandos(eTipoPersistencia.INSERT));
            }

            // The molecule link is always rewritten as one row carrying produto.CodMolecula,
            // whatever that value is.
            listaComandos.Add(DbHelper.CriarComando($"DELETE FROM SAGSYSTEM..[CadMoleculasProd] where CodProduto = {produto.CodProduto};"));
            listaComandos.Add(DbHelper.CriarComando($"INSERT INTO SAGSYSTEM..[CadMoleculasProd] (CodProduto,CodMolecula) VALUES ({produto.CodProduto},{produto.CodMolecula});"));

            // Existence is checked once, before any command runs. That single answer picks UPDATE
            // or INSERT for the product, store, tax, price and review rows. It also decides how
            // stock and SNGPC rows are handled.
            bool existe = Produto.Exists(produto.CodProduto);

            listaComandos.AddRange(new List<Produto> { produto }.GerarListaComandos(existe ? eTipoPersistencia.UPDATE : eTipoPersistencia.INSERT));

            if (prodLoja.Count > 0)
            {
                // An unset DataUltEntrada (DateTime.MinValue), or one earlier than the lower
                // bound, is replaced by the fixed default date. This runs before the commands are
                // generated from these same objects.
                prodLoja.ForEach(l =>
                {
                    if (DateTime.MinValue == l.DataUltEntrada)
                    {
                        l.DataUltEntrada = new DateTime(2010, 1, 1);
                    }
                    else if (l.DataUltEntrada < new DateTime(1900, 1, 1))
                    {
                        l.DataUltEntrada = new DateTime(2010, 1, 1);
                    }
                });
                listaComandos.AddRange(prodLoja.GerarListaComandos(existe ? eTipoPersistencia.UPDATE : eTipoPersistencia.INSERT));
            }

            if (prodTributacao.Count > 0)
            {
                listaComandos.AddRange(prodTributacao.GerarListaComandos(existe ? eTipoPersistencia.UPDATE : eTipoPersistencia.INSERT));
            }
            if (prodPreco.Count > 0)
            {
                listaComandos.AddRange(prodPreco.GerarListaComandos(existe ? eTipoPersistencia.UPDATE : eTipoPersistencia.INSERT));
            }

            // For an existing product, stock rows are never put in the batch. Their quantities
            // change only through AlterarEstoque below, and only when alteraEstoque is true.
            if (existe)
                if (prodEstoque.Count > 0)
                {
                    // DataFabricacao and DataValidade are nullable here. A null or too-early value
                    // is replaced by the fixed default date.
                    prodEstoque.ForEach(l =>
                    {
                        if (l.DataFabricacao == null)
                        {
                            l.DataFabricacao = new DateTime(2010, 1, 1);
                        }
                        else if (l.DataFabricacao < new DateTime(1900, 1, 1))
                        {
                            l.DataFabricacao = new DateTime(2010, 1, 1);
                        }
                        else if (l.DataValidade == null)
                        {
                            l.DataValidade = new DateTime(2010, 1, 1);
                        }
                        else if (l.DataValidade < new DateTime(1900, 1, 1))
                        {
                            l.DataValidade = new DateTime(2010, 1, 1);
                        }
                    });
                    // Each adjustment runs immediately, before the batch is sent, and writes its
                    // own AJUSTE history entry.
                    if (alteraEstoque)
                    {
                        foreach (ProdEstoque estoque in prodEstoque)
                        {
                            // The movement timestamp comes from Gerenciador.GetDataHoraSQL, while
                            // the creation entries at the end of the method use DateTime.Now.
                            HistoricoProduto.MovimentacoesProd nMov = new HistoricoProduto.MovimentacoesProd
                            {
                                CodEmpresa = estoque.CodEmpresa,
                                CodProduto = estoque.CodProduto,
                                DataHora = Gerenciador.GetDataHoraSQL(),
                                Tipo = "AJUSTE",
                                UsrMov = login,
                            };

                            // With lot control the old and new quantities are read for the lot.
                            // Without it, the reads are for the whole product in the store.
                            nMov.ValorAntigo = Geral.Geral.ContEstoqLote ? Convert.ToInt32(ProdEstoque.Buscar(nMov.CodProduto, estoque.CodEmpresa, true, estoque.Lote).Quantidade) : Convert.ToInt32(ProdEstoque.Buscar(nMov.CodProduto, estoque.CodEmpresa, true).Quantidade);
                            nMov.Obs = "";
                            // The stored quantity for the store and lot is replaced by
                            // estoque.Quantidade. The old value is read just before and the new
                            // value just after, so the history records what the database held on
                            // both sides of the change.
                            ProdEstoque.AlterarEstoque(estoque.CodEmpresa, produto.CodProduto, estoque.Quantidade, eTipoAlteracaoEstoque.SUBSTITUICAO, estoque.Lote);
                            nMov.NovoValor = Geral.Geral.ContEstoqLote ? Convert.ToInt32(ProdEstoque.Buscar(nMov.CodProduto, estoque.CodEmpresa, true, estoque.Lote).Quantidade) : Convert.ToInt32(ProdEstoque.Buscar(nMov.CodProduto, estoque.CodEmpresa, true).Quantidade);
                            HistoricoProduto.MovimentacoesProd.Gravar(nMov);
                        }
                    }
                }

            // For a new product, stock rows go into the batch as inserts, because existe is false
            // and the conditional picks INSERT. Any SNGPC row is deleted at once and rebuilt in
            // the batch when prodSngpc is given.
            if (!existe)
            {
                listaComandos.AddRange(prodEstoque.GerarListaComandos(existe ? eTipoPersistencia.UPDATE : eTipoPersistencia.INSERT));
                ProdSngpc.Delete(produto.CodProduto);
                if (prodSngpc != null)
                {
                    listaComandos.AddRange(new List<ProdSngpc> { prodSngpc }.GerarListaComandos(eTipoPersistencia.INSERT));
                }
            }

            // For an existing product, the SNGPC row is only touched when replicaControlado is
            // set; otherwise prodSngpc is ignored. The single & evaluates both booleans but gives
            // the same result as &&.
            if (existe & replicaControlado)
            {
                ProdSngpc.Delete(produto.CodProduto);
                if (prodSngpc != null)
                {
                    listaComandos.AddRange(new List<ProdSngpc> { prodSngpc }.GerarListaComandos(eTipoPersistencia.INSERT));
                }
            }

            if (prodRevisoes.Count > 0)
            {
                // Each of the three review dates is handled on its own. DateTime.MinValue, or a
                // date before the lower bound, becomes the fixed default date.
                prodRevisoes.ForEach(l =>
                {
                    if (DateTime.MinValue == l.DataCadProd)
                    {
                        l.DataCadProd = new DateTime(2010, 1, 1);
                    }
                    else if (l.DataCadProd < new DateTime(1900, 1, 1))
                    {
                        l.DataCadProd = new DateTime(2010, 1, 1);
                    }
                    if (DateTime.MinValue == l.DataRecontagem)
                    {
                        l.DataRecontagem = new DateTime(2010, 1, 1);
                    }
                    else if (l.DataRecontagem < new DateTime(1900, 1, 1))
                    {
                        l.DataRecontagem = new DateTime(2010, 1, 1);
                    }
                    if (DateTime.MinValue == l.DataRevisao)
                    {
                        l.DataRevisao = new DateTime(2010, 1, 1);
                    }
                    else if (l.DataRevisao < new DateTime(1900, 1, 1))
                    {
                        l.DataRevisao = new DateTime(2010, 1, 1);
                    }
                });
                listaComandos.AddRange(prodRevisoes.GerarListaComandos(existe ? eTipoPersistencia.UPDATE : eTipoPersistencia.INSERT));
            }
            // The whole batch is sent in one call in plain query mode, with no store list.
            new DbHelper().ExecuteNonQueryListaComandos(listaComandos, eTipoReplicacao.QUERY);


            // A new product's stock starts from zero. This step runs after the batch that inserts
            // the stock rows. Each store and lot is set to 0 through AlterarEstoque, and a CRIACAO
            // entry with old and new values of 0 is written.
            if (!existe)
            {
                foreach (ProdEstoque estoque in prodEstoque)
                {
                    HistoricoProduto.MovimentacoesProd nMov = new HistoricoProduto.MovimentacoesProd();
                    nMov.CodEmpresa = estoque.CodEmpresa;
                    nMov.CodProduto = estoque.CodProduto;
                    nMov.DataHora = DateTime.Now;
                    nMov.Tipo = "CRIACAO";
                    nMov.UsrMov = login;
                    nMov.ValorAntigo = 0;
                    nMov.Obs = "ESTOQUE INICIAL";
                    nMov.NovoValor = 0;
                    ProdEstoque.AlterarEstoque(estoque.CodEmpresa, produto.CodProduto, 0, eTipoAlteracaoEstoque.SUBSTITUICAO, estoque.Lote);
                    HistoricoProduto.MovimentacoesProd.Gravar(nMov);
                }
            }

        }

        /// <summary>
        /// Loads a light view of every product in one store. The inner joins keep only products
        /// that have both a store row and a review row for that store. The manufacturer is
        /// optional, and its name is null when missing. A NULL Demanda becomes 0, but a NULL in any
        /// other column read here makes the typed getter throw. The same CodFabricante value is
        /// copied into both the product and the manufacturer part.
        /// </summary>
        public static List<ProdutoBase> Lista(int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            sql.Append("PP.CodFabricante,PP.CodGrupo, ");
            sql.Append("PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, ");
            sql.Append("PL.Classe,PL.CodSecao, ");
            sql.Append("PL.CodPrecificacao,PL.Demanda,PR.DataRecontagem,PF.NomeFantasia ");
            sql.Append("From Produto PP ");
            sql.Append("Inner Join ProdLoja PL ");
            sql.Append("ON PP.CodProduto = PL.CodProduto ");
            sql.Append("LEFT Join ProdFabricante PF ");
            sql.Append("ON PP.CodFabricante = PF.CodFabricante ");
            sql.Append("Inner Join ProdRevisoes PR ");
            sql.Append("ON PL.CodProduto = PR.CodProduto ");
            sql.Append("And PL.CodEmpresa = PR.CodEmpresa ");
            sql.Append("Where PL.CodEmpresa = @1 ");

            // The reader ordinals below follow the select order above. Adding or moving a column
            // means renumbering the reads.
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));

            List<ProdutoBase> lstDados = new List<ProdutoBase>();
            using (IDataReader dr = new DbHelper().GetDataReader(cmd))
            {
                // A null reader is treated like an empty result and gives an empty list.
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        lstDados.Add(new ProdutoBase
                        {
                            BProduto = new Produto
                            {
                                CodProduto = dr.GetInt32(0),
                                DescricaoProduto = dr.GetString(1),
                                CodFabricante = dr.GetInt32(2),
                                CodGrupo = dr.GetInt32(3),
                                CodLinha = dr.GetInt32(4),
                                CodTipoProduto = dr.GetInt32(5)
                            },
                            BProdLoja = new ProdLoja
                            {
                                CodComissao = dr.GetInt32(6),
                                Classe = dr.GetString(7),
                                CodSecao = dr.GetString(8),
                                CodPrecificacao = dr.GetInt32(9),
                                Demanda = dr[10] != DBNull.Value ? Convert.ToSingle(dr.GetDecimal(10)) : 0
                            },
                            BProdRevisoes = new ProdRevisoes
                            {
                                DataRecontagem = dr.GetDateTime(11)
                            },
                            BProdFabricante = new ProdFabricante
                            {
                                CodFabricante = dr.GetInt32(2),
                                NomeFantasia = dr[12] != DBNull.Value ? dr.GetString(12) : null
                            }
                        });
                    }
                }
            }

            return lstDados;
        }
        /// <summary>
        /// Returns one row per active product (Status 'A') in the store, with store, price, tax,
        /// pricing, manufacturer, active ingredient and molecule data. Price, tax and pricing rows
        /// are inner joined, so a product missing any of them is left out. With apenasComEstoque
        /// set, the left-joined stock row must have a quantity above zero, which also drops
        /// products that have no stock row.
        /// </summary>
        public static DataTable ListaTable(int codigoEmpresa, bool apenasComEstoque = false)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(
            @"Select PP.CodProduto,PP.DescricaoProduto, PP.CodFabricante,PP.CodGrupo,PP.CodBarra, PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, PL.Classe,PL.CodSecao, PL.CodPrecificacao,PL.Demanda, PR.DataRecontagem, PF.NomeFantasia,PL.Status, PE.PrecoFabrica,PE.PrecoCusto,PE.PrecoVenda, PE.PrecoMaximo,PE.PrecoVenda2,PP.Status as StatusGeral, PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, Pe.PrecoDelimitador, PPR.DescricaoPrecificacao,PP.MedControlado, PT.Tributacao,PP.PisCofins,PT.CstPis,PT.CstIcms, PP.CodGrupoPreco,PT.AliquotaICMS,PP.CodNCM, PE.DataValPromocao,PL.DemandaFixa,PE.PerCom, PP.CodPrincipioAtivo,PA.Descricao as NomePAtivo, PT.CstIPI, PT.PercRedBaseIcms, PP.Fracionado,m.CodMolecula as CodMolecula, cm.Descricao as DescricaoMolecula, PP.ImAv,
                    PP.CodCEST, PP.ListNegPos,PP.GeraEtiqueta,PP.CodMolecula, PP.PagaComissao From Produto PP 
                  Inner Join ProdLoja PL ON PP.CodProduto = PL.CodProduto 
                  LEFT Join ProdFabricante PF ON PP.CodFabricante = PF.CodFabricante Left Join ProdRevisoes PR ON PL.CodProduto = PR.CodProduto And PL.CodEmpresa = PR.CodEmpresa 
                  Inner Join ProdPreco PE ON PL.CodProduto = PE.CodProduto And PL.CodEmpresa = PE.CodEmpresa 
                  Inner Join ProdTributacao PT ON PL.CodProduto = PT.CodProduto And PL.CodEmpresa = PT.CodEmpresa 
                  Inner Join ProdPrecificacao PPR On PPR.CodPrecificacao = PL.CodPrecificacao 
                  LEFT Join ProdPrincipioAtivo PA ON PP.CodPrincipioAtivo = PA.CodPrincipioAtivo 
                  left join SAGSYSTEM..CadMoleculasProd  as m  on m.CodProduto = pp.CodProduto 
                  left join DETNEW..ProdEstoque pre on pre.CodEmpresa = pl.CodEmpresa and pre.CodProduto = pp.CodProduto and pre.CodEmpresa= pl.CodEmpresa
                  left join SAGSYSTEM..CadMoleculas as cm  on cm.CodMolecula = m.CodMolecula 
                  Where PL.CodEmpresa = @1 and PP.Status = 'A' " + (apenasComEstoque ? "and pre.Quantidade > 0" : string.Empty) + ";");

            IDbCommand cmd = DAL.ObjectCommand();

            cmd.CommandText = sql.ToString();
            // A negative store code is mapped to store 1; zero and positive codes are passed
            // through unchanged.
            cmd.Parameters.Add(DAL.ObjectParameter("@1", (codigoEmpresa < 0) ? 1 : codigoEmpresa));

            return new DbHelper().GetDataTable(cmd);
        }

        /// <summary>
        /// Same query as ListaTable, except that inactive products are kept (there is no Status
        /// filter) and PrecoDelimitador is not selected. The same join rules and the same stock
        /// filter apply.
        /// </summary>
        public static DataTable ListaTableTodos(int codigoEmpresa, bool apenasComEstoque = false)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(
            @"Select PP.CodProduto,PP.DescricaoProduto, PP.CodFabricante,PP.CodGrupo,PP.CodBarra, PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, PL.Classe,PL.CodSecao, PL.CodPrecificacao,PL.Demanda, PR.DataRecontagem, PF.NomeFantasia,PL.Status, PE.PrecoFabrica,PE.PrecoCusto,PE.PrecoVenda, PE.PrecoMaximo,PE.PrecoVenda2,PP.Status as StatusGeral, PE.PrecoVenda3,PE.PrecoVenda4,PE.PrecoPromocao, PPR.DescricaoPrecificacao,PP.MedControlado, PT.Tributacao,PP.PisCofins,PT.CstPis,PT.CstIcms, PP.CodGrupoPreco,PT.AliquotaICMS,PP.CodNCM, PE.DataValPromocao,PL.DemandaFixa,PE.PerCom, PP.CodPrincipioAtivo,PA.Descricao as NomePAtivo, PT.CstIPI, PT.PercRedBaseIcms, PP.Fracionado,m.CodMolecula as CodMolecula, cm.Descricao as DescricaoMolecula, PP.ImAv,
                    PP.CodCEST, PP.ListNegPos,PP.GeraEtiqueta,PP.CodMolecula, PP.PagaComissao From Produto PP 
                  Inner Join ProdLoja PL ON PP.CodProduto = PL.CodProduto 
                  LEFT Join ProdFabricante PF ON PP.CodFabricante = PF.CodFabricante Left Join ProdRevisoes PR ON PL.CodProduto = PR.CodProduto And PL.CodEmpresa = PR.CodEmpresa 
                  Inner Join ProdPreco PE ON PL.CodProduto = PE.CodProduto And PL.CodEmpresa = PE.CodEmpresa 
                  Inner Join ProdTributacao PT ON PL.CodProduto = PT.CodProduto And PL.CodEmpresa = PT.CodEmpresa 
                  Inner Join ProdPrecificacao PPR On PPR.CodPrecificacao = PL.CodPrecificacao 
                  LEFT Join ProdPrincipioAtivo PA ON PP.CodPrincipioAtivo = PA.CodPrincipioAtivo 
                  left join SAGSYSTEM..CadMoleculasProd  as m  on m.CodProduto = pp.CodProduto 
                  left join DETNEW..ProdEstoque pre on pre.CodEmpresa = pl.CodEmpresa and pre.CodProduto = pp.CodProduto and pre.CodEmpresa= pl.CodEmpresa
                  left join SAGSYSTEM..CadMoleculas as cm  on cm.CodMolecula = m.CodMolecula Where PL.CodEmpresa = @1  " + (apenasComEstoque ? "and pre.Quantidade > 0" : string.Empty) + ";");

            IDbCommand cmd = DAL.ObjectCommand();

            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", (codigoEmpresa < 0) ? 1 : codigoEmpresa));

            return new DbHelper().GetDataTable(cmd);
        }

        public static DataTable ListaTableMov(int codigoEmpresa, bool apenasComEstoque = false)
        {
            StringBuilder sql = new StringBuilder();

            // Three sources feed the work table. The first is finished receipt lines with status F
            // or N. When such a line's total equals quantity × 0.01, it is replaced by quantity ×
            // unit price, so a total of 0.03 for quantity 3 becomes 3 × unit price. The second is
            // returned pre-sales (status D), stored with negated quantity, price and total. The
            // third is cash log rows whose columns are read with DECRYPTBYPASSPHRASE and cast to
            // numbers, given status N, with unit price computed as total divided by quantity.
            sql.Append(@"truncate table caixa..TMPcupomfiscal;
                            insert into caixa..TMPcupomfiscal
                              (CodEmpresa_cf
                              , Cliente_cf
                              , NroVendedor_Cf
                              , CodProduto_Cf
                              , Quantidade_Cf
                              , PrecoUnitario_Cf
                              , PrecoTotal_Cf
                              , DataHora_Cf
                              , Status_Cf
                              , PrecoCad_cf
                              , PreVenda_cf
                              )
                            select
                              codempresa_cf
                            , Cliente_cf
                            , nrovendedor_cf
                            , codproduto_cf
                            , Quantidade_Cf
                            , PrecoUnitario_Cf
                            ,
                              (
                                CASE
                                  WHEN PrecoTotal_cf = (Quantidade_cf * 0.01)
                                    THEN(Quantidade_Cf                * PrecoUnitario_Cf)
                                    ELSE PrecoTotal_cf
                                END
                              )
                              as PrecoTotal_cf
                            , DataHora_Cf
                            , Status_Cf
                            , PrecoCad_cf
                            , COALESCE(Prevenda_cf, 0) as Prevenda_cf
                            from
                              caixa..cupomfiscal
                            where
                              Status_cf IN('F'
                                         , 'N')
                              and CAST(DataHora_Cf as date) between getdate() -90 and getdate()--and CodEmpresa_cf = @Empresa
                            UNION ALL
                            select
                              prevenda.codempresa
                            , CodPessoa
                            , prevenda.NumVendedor
                            , CodProduto
                            , QuantSol * -1
                            , Preco * -1
                            ,(QuantSol * Pliquido) * -1
                            , Data
                            ,'F'
                            , PrecoCad
                            , PRevenda.NumPrevenda
                            from
                              DETNEW..PreVenda
                              inner join
                                DETNEW..PreVendaProd
                                on
                                  PreVendaProd.NumPrevenda    = PreVenda.NumPrevenda
                                  and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa
                            where
                              Status = 'D'
                              and cast(Data as date) between getdate() -90 and getdate()--AND Prevenda.CodEmpresa = @Empresa
                            union all
                            SELECT
                              CODEMPRESA_LC
                            , cast( convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col5_Lc)) as Numeric(18, 0))
                            , cast( convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col1_Lc)) as int)
                            , cast( convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col2_Lc)) as VARCHAR)
                            , cast( convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) as int)
                            ,( cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) as Numeric(18, 2)) / cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) as int))
                            ,
                              (
                                CASE
                                  WHEN cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) as Numeric(18, 2)) = (cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) as int) * 0.01)
                                    THEN(cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) as int)                                                                                        * (cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) as Numeric(18, 2)) / cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col3_Lc)) as int)))
                                    ELSE cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col4_Lc)) as Numeric(18, 2))
                                END
                              )
                            , DATAHORA_LC
                            , 'N' as STATUS_CF
                            , cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col8_Lc)) as Numeric(18, 2))
                            , COALESCE(cast(convert(varchar(20), DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER', Col7_Lc)) as Numeric(18, 0)), 0)
                            FROM
                              CAIXA..LOGCAIXA
                            WHERE
                              CAST(DATAHORA_LC AS DATE) BETWEEN getdate() -90 and getdate()--AND CodEmpresa_Lc = @Empresa
                            Select
                              PP.CodProduto
                            , PP.DescricaoProduto
                            , PP.CodFabricante
                            , PP.CodGrupo
                            , PP.CodBarra
                            , PP.CodLinha
                            , PP.CodTipoProduto
                            , PL.CodComissao
                            , PL.Classe
                            , PL.CodSecao
                            , PL.CodPrecificacao
                            , PL.Demanda
                            , PR.DataRecontagem
                            , PF.NomeFantasia
                            , PL.Status
                            , PE.PrecoFabrica
                            , PE.PrecoCusto
                            , PE.PrecoVenda
                            , PE.PrecoMaximo
                            , PE.PrecoVenda2
                            , PP.Status as StatusGeral
                            , PE.PrecoVenda3
                            , PE.PrecoVenda4
                            , PE.PrecoPromocao
                            , PPR.DescricaoPrecificacao
                            , PP.MedControlado
                            , PT.Tributacao
                            , PP.PisCofins
                            , PT.CstPis
                            , PT.CstIcms
                            , PP.CodGrupoPreco
                            , PT.AliquotaICMS
                            , PP.CodNCM
                            , PE.DataValPromocao
                            , PL.DemandaFixa
                            , PE.PerCom
                            , PP.CodPrincipioAtivo
                            , PA.Descricao as NomePAtivo
                            , PP.Fracionado
                            , coalesce(Mov, 0) as Mov
                            , PP.ImAv
                            , PP.CodCEST
                            , PP.ListNegPos
                            , PT.CstIPI
                            , PT.PercRedBaseIcms
                            From
                              Produto PP
                              Inner Join
                                ProdLoja PL
                                ON
                                  PP.CodProduto = PL.CodProduto
                              LEFT Join
                                ProdFabricante PF
                                ON
                                  PP.CodFabricante = PF.CodFabricante
                              Left Join
                                ProdRevisoes PR
                                ON
                                  PL.CodProduto     = PR.CodProduto
                                  And PL.CodEmpresa = PR.CodEmpresa
                              inner Join
                                ProdPreco PE
                                ON
                                  PL.CodProduto     = PE.CodProduto
                                  And PL.CodEmpresa = PE.CodEmpresa
                              Inner Join
                                ProdTributacao PT
                                ON
                                  PL.CodProduto     = PT.CodProduto
                                  And PL.CodEmpresa = PT.CodEmpresa
                              Inner Join
                                ProdPrecificacao PPR
                                On
                                  PPR.CodPrecificacao = PL.CodPrecificacao
                              LEFT Join
                                ProdPrincipioAtivo PA
                                ON
                                  PP.CodPrincipioAtivo = PA.CodPrincipioAtivo
                              inner join
                                (
                                  select
                                    CodProduto_Cf
                                  , sum(Quantidade_Cf) as Mov
                                  from
                                    caixa..TMPcupomfiscal
                                  group by
                                    CodProduto_Cf
                                )
                                as Vendas30
                                on
                                  Vendas30.CodProduto_Cf = pp.CodProduto
                              left join
                                DETNEW..ProdEstoque pre
                                on
                                  pre.CodEmpresa     = pl.CodEmpresa
                                  and pre.CodProduto = pp.CodProduto
                                  and pre.CodEmpresa = pl.CodEmpresa
                            Where
                              PL.CodEmpresa = @1  " + (apenasComEstoque ? "and pre.Quantidade > 0" : string.Empty) + ";");
            // This method uses DataBaseHelper rather than DbHelper. Parameters are cleared, then
            // @1 is added with negative codes mapped to store 1.
            DataBaseHelper dbp = new DataBaseHelper();
            dbp.LimparParametros();
            dbp.AddParametros("@1", (codigoEmpresa < 0) ? 1 : codigoEmpresa);
            return dbp.GetDataTable(sql.ToString(), false, System.Data.CommandType.Text);
        }

        /// <summary>
        /// Builds the price-maintenance grid for one store: one row per active product. Each row
        /// carries its current prices twice (plain and ...Antigo columns), the pricing group's
        /// reference, margins and type, and the store's operating cost. Each row is then filled
        /// with margin values, percentages and suggested prices computed from the column named by
        /// PrecoReferencia. Break-even and markup expression columns are added last. When DataInMov
        /// is given, a QuantMov column holds the quantity moved after that date.
        /// </summary>
        public static DataTable GetAltPrecos(int codEmpresa, DateTime? DataInMov)
        {
            decimal ValCustoOp = 0;

            try
            {
                DataBaseHelper Dbp1 = new DataBaseHelper();

                // Any exception while reading the operating cost leaves ValCustoOp at 0, and the
                // grid is still built.
                ValCustoOp = Dbp1.ExecuteScalar("Select COALESCE(CustoOperacional,0.00) From EmpresaNf Where CodEmpresa = " + codEmpresa.ToString(), false, System.Data.CommandType.Text).ToDecimal();
            }
            catch
            {
            }

            StringBuilder strSql = new StringBuilder();

            if (DataInMov != null)
            {
                // @TmpMov collects, per product, the quantity moved strictly after DataInMov. It
                // adds receipt lines with status F or N, subtracts returned pre-sales (status D),
                // and adds cash log rows decoded with DECRYPTBYPASSPHRASE. The inner union is
                // summed again per product, so the three sources merge into one Quant_mov value.
                strSql.Append("declare @TmpMov table(CodProduto_mov int,Quant_mov int);");
                strSql.Append("INSERT INTO @TmpMov SELECT CodProduto_cf,SUM(Quantidade_cf) as Qt from(SELECT CodProduto_cf,SUM(Quantidade_cf) as Quantidade_cf FROM CAIXA..CupomFiscal where  Status_cf in('F','N') and cast(DataHora_Cf as date) >'" + DataInMov.Value.ToString("dd/MM/yyyy") + "' GROUP BY CodProduto_cf");
                strSql.Append(" UNION ALL SELECT PrevendaProd.CodProduto,SUM(QuantSol *-1) FROM DETNEW..PREVENDAPROD inner join DETNEW..Prevenda on PRevenda.NumPrevenda = PRevendaProd.NumPrevenda And Prevenda.CodEmpresa = PRevendaProd.CodEmpresa ");
                strSql.Append(" WHERE Prevenda.Status ='D' And cast(Prevenda.Data as date) >'" + DataInMov.Value.ToString("dd/MM/yyyy") + "' group by PrevendaProd.CodProduto");
                strSql.Append(" UNION ALL SELECT cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as Quantidade_cf FROM CAIXA..LogCaixa where  cast(DataHora_Lc as date) >'" + DataInMov.Value.ToString("dd/MM/yyyy") + "' GROUP BY cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) )as rs group by CodProduto_cf; ");
            }

            strSql.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            strSql.Append("PF.NomeFantasia NomeFabricante, ");
            strSql.Append("PE.PrecoCusto, PE.PrecoCusto PrecoCustoAntigo, ");

            if (DataInMov != null)
            {
                // Products with no movement get 0 through COALESCE. The column exists only when
                // DataInMov is given, so consumers must not expect QuantMov otherwise.
                strSql.Append("COALESCE((SELECT Quant_mov from @TmpMov Where CodProduto_mov = PP.CodProduto),0) as QuantMov,");
            }

            strSql.Append("PE.PrecoFabrica, PE.PrecoFabrica PrecoFabricaAntigo, ");
            strSql.Append("PE.PrecoVenda,PE.PrecoVenda PrecoVendaAntigo,PE.PrecoVenda2 as Venda2Sugerido,PE.PrecoVenda3 as Venda3Sugerido,PE.PrecoVenda4 as Venda4Sugerido, ");
            strSql.Append("PE.PrecoMaximo,PE.PrecoMaximo as PrecoMaximoAntigo, PE.PrecoVenda2,PE.PrecoVenda3,PE.PrecoVenda4, PE.PrecoDelimitador, ");
            strSql.Append("PE.PrecoPromocao,PE.PrecoPromocao PrecoPromocaoAntigo,COALESCE(PE.UltFrete,0) as UltFrete,COALESCE(PE.UltIPI,0) as UltIPI, ");
            strSql.Append("PPR.DescricaoPrecificacao, PE.PrecoVenda2 as PrecoVenda2Antigo, PE.PrecoVenda3 as PrecoVenda3Antigo, PE.PrecoVenda4 as PrecoVenda4Antigo, PE.PrecoDelimitador as PrecoDelimitadorAntigo, ");
            strSql.Append("PPR.PrecoReferencia,PPR.MargemLucro,PPR.TipoMargem,COALESCE(PPR.MargemLucro2,0) as MargemLucro2,COALESCE(PPR.MargemLucro3,0) as MargemLucro3 ,COALESCE(PPR.MargemLucro4,0) as MargemLucro4 , ");
            // The operating cost is written into the select as a constant column, formatted with
            // Function.NumberFormat. PontoEquilibrio later reads it from there.
            strSql.Append(ValCustoOp.ToString(Function.NumberFormat) + " CustoOperacional, ");
            // RefCalcPmaximo falls back to PrecoReferencia when it is empty or NULL, so the
            // maximum-price margin has a reference whenever the group has a sale reference.
            strSql.Append("Linha.Descricao DescricaoLinha,PL.Status,CASE WHEN COALESCE(RefCalcPmaximo,'')='' THEN PrecoReferencia ELSE RefCalcPmaximo END as RefCalcPmaximo,PE.PerCom, ProdEstoque.Quantidade as Estoque ");
            strSql.Append("From Produto PP ");
            strSql.Append("Inner Join ProdLinha Linha ");
            strSql.Append("On PP.CodLinha = Linha.CodLinha ");
            strSql.Append("Inner Join ProdLoja PL ");
            strSql.Append("ON PP.CodProduto = PL.CodProduto ");
            strSql.Append("Inner Join ProdFabricante PF ");
            strSql.Append("ON PP.CodFabricante = PF.CodFabricante ");
            strSql.Append("Inner Join ProdPreco PE ");
            strSql.Append("ON PL.CodProduto = PE.CodProduto ");
            strSql.Append("And PL.CodEmpresa = PE.CodEmpresa ");
            strSql.Append("Inner Join ProdPrecificacao PPR ");
            strSql.Append("On PPR.CodPrecificacao = PL.CodPrecificacao ");
            // The stock join is an inner join, so a product without a stock row in this store is
            // missing from the grid.
            strSql.Append("inner Join ProdEstoque on ProdEstoque.CodProduto = pp.CodProduto and ProdEstoque.CodEmpresa = PL.CodEmpresa ");
            strSql.Append("Where PL.CodEmpresa = @CodEmpresa  and PP.Status = 'A'");
            strSql.Append("Order by PP.DescricaoProduto ");

            IDbCommand Cmd = DAL.ObjectCommand();

            // The @senhaSoldaren token is replaced in the command text by the value from
            // Geral.Geral.GetSenha; it is not bound as a parameter. Without DataInMov the text
            // contains no such token.
            Cmd.CommandText = strSql.ToString().Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));

            Cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));

            DataTable dtRetorno = new DbHelper().GetDataTable(Cmd);

            // Alterado and the computed columns start as DBNull. A row whose reference value is
            // not above zero keeps its percentage and suggestion columns empty. Venda2Sugerido
            // through Venda4Sugerido still hold the current prices copied by the query.
            dtRetorno.Columns.Add("Alterado", typeof(System.Boolean));
            dtRetorno.Columns.Add("MargemVendaPerc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVendaValor", typeof(decimal));
            dtRetorno.Columns.Add("MargemPromocaoPerc", typeof(decimal));
            // MargemPromocaoValor is an expression column that the DataTable recalculates from
            // PrecoVenda and PrecoPromocao. It has to exist before the loop because the loop reads
            // it.
            dtRetorno.Columns.Add("MargemPromocaoValor", typeof(decimal), "(PrecoVenda - PrecoPromocao)");
            dtRetorno.Columns.Add("VendaSugerido", typeof(decimal));
            dtRetorno.Columns.Add("PromocaoSugerido", typeof(decimal));
            dtRetorno.Columns.Add("MargemFabrCusto", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda2Perc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda2Valor", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda3Perc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda3Valor", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda4Perc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda4Valor", typeof(decimal));
            dtRetorno.Columns.Add("MargemMaximoPerc", typeof(decimal));
            dtRetorno.Columns.Add("MargemMaximoValor", typeof(decimal));
            dtRetorno.Columns.Add("DescVenda", typeof(decimal));
            // This column is added without a type, so it is string-typed and the percentage is
            // stored as text.
            dtRetorno.Columns.Add("PercPrecoDelimitador");

            for (int i = 0; i < dtRetorno.Rows.Count; i++)
            {
                DataRow dr = dtRetorno.Rows[i];
                // Any exception, such as a PrecoReferencia that names no column, ends the work
                // on this row. The row keeps whatever was filled before the error.
                try
                {
                    // Missing secondary prices and a missing delimiter are set to 0 before any
                    // arithmetic, so the Convert.ToDecimal calls below do not meet DBNull.
                    if (dr["PrecoVenda2"] == DBNull.Value) dr["PrecoVenda2"] = Convert.ToDecimal(0);
                    if (dr["PrecoVenda3"] == DBNull.Value) dr["PrecoVenda3"] = Convert.ToDecimal(0);
                    if (dr["PrecoVenda4"] == DBNull.Value) dr["PrecoVenda4"] = Convert.ToDecimal(0);
                    if (dr["PrecoDelimitador"] == DBNull.Value) dr["PrecoDelimitador"] = Convert.ToDecimal(0);

                    // PrecoReferencia holds a column name, and the value of that column in the
                    // same row becomes the base. A reference of PrecoCusto with a cost of 10.00
                    // gives MrgRef 10.00. RefCalcPmaximo works the same way for the maximum price.
                    decimal MrgRef = Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()]);

                    decimal MrgRefMC = Convert.ToDecimal(dr[dr["RefCalcPmaximo"].ToString()]);

                    // Each margin value is that price minus the reference value. With reference
                    // 10.00 and sale price 13.00, MargemVendaValor is 3.00.
                    dr["MargemVendaValor"] = (Convert.ToDecimal(dr["PrecoVenda"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemVenda2Valor"] = (Convert.ToDecimal(dr["PrecoVenda2"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemVenda3Valor"] = (Convert.ToDecimal(dr["PrecoVenda3"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemVenda4Valor"] = (Convert.ToDecimal(dr["PrecoVenda4"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemMaximoValor"] = (Convert.ToDecimal(dr["PrecoMaximo"]) - Convert.ToDecimal(dr[dr["RefCalcPmaximo"].ToString()])).RoundDecimal(2);
                    // Discount of the sale price below the maximum price. Example: maximum 20.00
                    // and sale 18.00 give 10.00. A maximum of 0 gives 0.
                    dr["DescVenda"] = Convert.ToDecimal(dr["PrecoMaximo"]) == 0 ? 0 : ((Convert.ToDecimal(dr["PrecoMaximo"]) - Convert.ToDecimal(dr["PrecoVenda"])) / Convert.ToDecimal(dr["PrecoMaximo"]) * 100).RoundDecimal(2);

                    decimal PrecoVenda1 = Convert.ToDecimal(dr["PrecoVenda"]);
                    decimal PrecoPromocao = Convert.ToDecimal(dr["PrecoPromocao"]);
                    decimal PrecoCusto = dr["PrecoCusto"].ToDecimal();
                    decimal PrecoFabrica = dr["PrecoFabrica"].ToDecimal();

                    // Percentages and suggestions are computed only for a positive base, since the
                    // divisions below use it as the divisor.
                    if (MrgRef > 0)
                    {
                        // Type V derives the percentage from the current prices, so 3.00 over
                        // 10.00 gives 30. With PrecoMaximo as the reference, the sign is flipped
                        // so that a sale below the maximum counts as positive: 18.00 against 20.00
                        // gives −2.00, which becomes 10. Any other type copies the configured
                        // MargemLucro values instead.
                        if (dr["TipoMargem"].ToString() == "V")
                        {
                            dr["MargemVendaPerc"] = (Convert.ToDecimal(dr["MargemVendaValor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemVenda2Perc"] = (Convert.ToDecimal(dr["MargemVenda2Valor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemVenda3Perc"] = (Convert.ToDecimal(dr["MargemVenda3Valor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemVenda4Perc"] = (Convert.ToDecimal(dr["MargemVenda4Valor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemMaximoPerc"] = MrgRefMC == 0 ? 0 : (Convert.ToDecimal(dr["MargemMaximoValor"]) / MrgRefMC * 100).RoundDecimal(2);
                        }
                        else
                        {
                            dr["MargemVendaPerc"] = dr["MargemLucro"];
                            dr["MargemVenda2Perc"] = dr["MargemLucro2"];
                            dr["MargemVenda3Perc"] = dr["MargemLucro3"];
                            dr["MargemVenda4Perc"] = dr["MargemLucro4"];
                            // In this branch the maximum-price percentage is taken over the sale
                            // reference MrgRef, whereas type V divides by MrgRefMC.
                            dr["MargemMaximoPerc"] = (Convert.ToDecimal(dr["MargemMaximoValor"]) / MrgRef * 100).RoundDecimal(2);
                        }
                        // Suggested price is reference × (1 + margin/100), or × (1 − margin/100)
                        // below PrecoMaximo. Example: 10.00 at 30 % gives 13.00.
                        dr["VendaSugerido"] = (Convert.ToDecimal(dr["MargemVendaPerc"]) / 100 * MrgRef * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1) + MrgRef).RoundDecimal(2);
                        dr["Venda2Sugerido"] = (Convert.ToDecimal(dr["MargemVenda2Perc"]) / 100 * MrgRef * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1) + MrgRef).RoundDecimal(2);
                        dr["Venda3Sugerido"] = (Convert.ToDecimal(dr["MargemVenda3Perc"]) / 100 * MrgRef * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1) + MrgRef).RoundDecimal(2);
                        dr["Venda4Sugerido"] = (Convert.ToDecimal(dr["MargemVenda4Perc"]) / 100 * MrgRef * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1) + MrgRef).RoundDecimal(2);

                        // Gives the delimiter's distance from the reference in percent, without
                        // the sign flip used above. A delimiter of 12.00 over a reference of 10.00
                        // gives 20.
                        dr["PercPrecoDelimitador"] = ((Convert.ToDecimal(dr["PrecoDelimitador"]) - MrgRef) / MrgRef * 100).RoundDecimal(2);
                    }

                    // The promotion percentage is the discount off the sale price, and
                    // PromocaoSugerido rebuilds the promotion price from it. A sale price of 20.00
                    // with a promotion of 15.00 gives 25, and 20.00 less 25 % gives 15.00.
                    if (PrecoPromocao > 0 && PrecoVenda1 > 0)
                    {
                        dr["MargemPromocaoPerc"] = (Convert.ToDecimal(dr["MargemPromocaoValor"]) / PrecoVenda1 * 100).RoundDecimal(2);
                        dr["PromocaoSugerido"] = (PrecoVenda1 - (Convert.ToDecimal(dr["MargemPromocaoPerc"]) / 100 * PrecoVenda1)).RoundDecimal(2);
                    }

                    // Gives the gap between factory and cost price as a share of the factory
                    // price. Factory 10.00 and cost 7.00 give 30. If either price is not positive,
                    // the value is 0.
                    if (PrecoCusto > 0 && PrecoFabrica > 0)
                    {
                        dr["MargemFabrCusto"] = ((PrecoFabrica - PrecoCusto) / PrecoFabrica * 100).RoundDecimal(2);
                    }
                    else
                    {
                        dr["MargemFabrCusto"] = 0;
                    }
                }
                catch (Exception ex)
                {
                }
            }

            // The break-even price covers cost plus the operating cost percentage. A cost of 10.00
            // with CustoOperacional 20 gives 12.50. These are expression columns, computed by the
            // DataTable from the row values.
            dtRetorno.Columns.Add("PontoEquilibrio", typeof(decimal), "(PrecoCusto * 100)/(100 - CustoOperacional)");
            dtRetorno.Columns.Add("PontoEquilibrioDifValor", typeof(decimal), "IIF(PrecoPromocao > 0,(PrecoPromocao - PontoEquilibrio),(PrecoVenda - PontoEquilibrio))");
            // The difference and its ratio use the promotion price when there is one, otherwise
            // the sale price. The ratio is a fraction, not a percentage: a sale price of 15.00
            // over a break-even of 12.50 gives a difference of 2.50 and a ratio of about 0.17.
            dtRetorno.Columns.Add("PontoEquilibrioDifPerc", typeof(decimal), "IIF(PrecoPromocao > 0 And PontoEquilibrioDifValor <> 0,(PontoEquilibrioDifValor / PrecoPromocao), IIF(PrecoVenda > 0,(PontoEquilibrioDifValor / PrecoVenda),0))");
            // Markup1 is the margin over the selling price and Markup2 the markup over cost. Both
            // are fractions, and both use the promotion price when one is set. A sale price of
            // 12.50 over a cost of 10.00 gives 0.2 and 0.25. A non-positive cost gives 0.
            dtRetorno.Columns.Add("Markup1", typeof(decimal), "(IIF(PrecoPromocao > 0 And (PrecoCusto) > 0 ,(PrecoPromocao - PrecoCusto) / (PrecoPromocao), IIF(PrecoVenda > 0 And (PrecoCusto) > 0,(PrecoVenda - PrecoCusto)/ (PrecoVenda),0)))");
            dtRetorno.Columns.Add("Markup2", typeof(decimal), "(IIF(PrecoPromocao > 0 And (PrecoCusto) > 0, (PrecoPromocao - PrecoCusto) / (PrecoCusto), IIF(PrecoVenda > 0 And (PrecoCusto) > 0, (PrecoVenda - PrecoCusto) /(PrecoCusto),0)))");

            return dtRetorno;
        }
        /// <summary>
        /// Builds the price-maintenance grid from incoming invoice items. It takes either all items
        /// of one invoice key (ChaveNF) or, when DataIni is given, all items accepted between
        /// DataIni and DataFim, in which case ChaveNF is ignored. Each row carries current prices,
        /// the invoice's per-unit cost and factory values, the last old sale and cost prices from
        /// the change history, and the pricing group's rules. Rows get the same margin columns as
        /// GetAltPrecos, plus a second set of suggestions based on the invoice values. Chaves
        /// returns each invoice key met, once.
        /// </summary>
        public static DataTable GetAltPrecosEntNF(int codEmpresa, string ChaveNF, out string[] Chaves, string DataIni = "", string DataFim = "")
        {
            List<string> chavesNFE = new List<string>();

            decimal ValCustoOp = 0;

            try
            {
                DbHelper Dbp1 = new DbHelper();

                // The scalar is unboxed straight to decimal, so any other runtime type makes the
                // cast throw. As with any error here, ValCustoOp then stays 0.
                ValCustoOp = (decimal)Dbp1.ExecuteScalar(DbHelper.CriarComando("Select COALESCE(CustoOperacional,0.00) From EmpresaNf Where CodEmpresa = " + codEmpresa.ToString()));
            }
            catch
            {
            }

            StringBuilder strSql = new StringBuilder();
            strSql.Append("Select NFM.Modificado, PS.Nome,cast('N° NF = '+ NC.NumNF +' CHAVE NF = '+ NC.ChaveNFE AS varchar(MAX)) AS ID_SEFAZ, PP.CodProduto,PP.DescricaoProduto, ");
            strSql.Append("PF.NomeFantasia NomeFabricante, ");
            strSql.Append("PE.PrecoCusto, PE.PrecoCusto PrecoCustoAntigo, NI.ValorIcmsSubstTrib, NI.QtdComer, NI.ValorUnitario,NI.ValorDesconto,ValorAcrescimo,ValorUnitComer,NI.IpiValor, ");
            strSql.Append("PE.PrecoFabrica, PE.PrecoFabrica PrecoFabricaAntigo, ");
            strSql.Append("PE.PrecoVenda,PE.PrecoVenda PrecoVendaAntigo,PE.PrecoVenda2 as Venda2Sugerido,PE.PrecoVenda3 as Venda3Sugerido,PE.PrecoVenda4 as Venda4Sugerido, ");
            strSql.Append("PE.PrecoVenda2 as Venda2Sugerido2,PE.PrecoVenda3 as Venda3Sugerido2,PE.PrecoVenda4 as Venda4Sugerido2,");
            //referenciar com as precos existentes - pois serao alterado depois!
            strSql.Append("PE.PrecoMaximo,PE.PrecoVenda2,PE.PrecoVenda3,PE.PrecoVenda4, PrecoDelimitador, ");
            strSql.Append(" PE.PrecoVenda2 as PrecoVenda2Antigo,PE.PrecoVenda3 as PrecoVenda3Antigo, PE.PrecoVenda4 as PrecoVenda4Antigo, PrecoDelimitador as PrecoDelimitadorAntigo, PE.PrecoMaximo as PrecoMaximoAntigo, ");
            strSql.Append("PE.PrecoPromocao,PE.PrecoPromocao PrecoPromocaoAntigo,COALESCE(PE.UltFrete,0) as UltFrete,COALESCE(PE.UltIPI,0) as UltIPI, ");
            // CustoNF is the invoice line total per unit, cast to two decimals. FabricaNF is the
            // product value per unit; one of them feeds the maximum-price and reference steps in
            // the loop.
            strSql.Append("PPR.DescricaoPrecificacao,cast((NI.TotalItem / NI.Quantidade)as decimal(18,2)) as CustoNF,(NI.ValorProd / NI.Quantidade) as FabricaNF, ");
            strSql.Append("NI.TotalItem,NI.Quantidade,NI.ValorProd,NI.ValorDesconto,NI.NumLanc,NI.ChaveNFE,NI.CodEmpresa,");
            strSql.Append("NI.PrecoMaximo as PMCNF, ");
            strSql.Append("PPR.Arredondamento,PPR.PrecCalcPmaximo, ");
            strSql.Append("PPR.ValorArredondamento,PPR.PrecoReferencia,");
            strSql.Append("PPR.AlteraPreco,PPR.TipoMargem,PPR.AbaixarPreco,");
            strSql.Append("PPR.PrecoReferencia,PPR.MargemLucro,PPR.TipoMargem,COALESCE(PPR.MargemLucro2,0) as MargemLucro2,COALESCE(PPR.MargemLucro3,0) as MargemLucro3 ,COALESCE(PPR.MargemLucro4,0) as MargemLucro4 , ");
            strSql.Append(ValCustoOp.ToString(Function.NumberFormat) + " CustoOperacional, ");
            strSql.Append("Linha.Descricao DescricaoLinha,PL.Status,CASE WHEN COALESCE(RefCalcPmaximo,'')='' THEN PrecoReferencia ELSE RefCalcPmaximo END as RefCalcPmaximo,PE.PerCom,PP.CodGrupoPreco ");
            // PVA and PCA hold the most recent old value recorded for PrecoVenda and PrecoCusto in
            // the change history. They are returned as text with a decimal comma, or '0,00' when
            // there is none. The loop compares them with the current prices.
            strSql.Append(",(replace(COALESCE((select top 1 ISNULL(NULLIF(valorantigo, ''), '0,00') from Historico..AlteracoesProd where DescCampo like 'PrecoVenda' and codproduto = pp.CodProduto order by (DataAlt+horaalt) desc),'0,00'),'.',',')) as PVA ");
            strSql.Append(",(replace(COALESCE((select top 1 ISNULL(NULLIF(valorantigo, ''), '0,00') from Historico..AlteracoesProd where DescCampo like 'PrecoCusto' and codproduto = pp.CodProduto order by (DataAlt+horaalt) desc),'0,00'),'.',',')) as PCA,  MarkupFixo, MarkupFixo as MarkupFixoAntigo ");
            strSql.Append("From Produto PP ");
            strSql.Append("left Join ProdLinha Linha ");
            strSql.Append("On PP.CodLinha = Linha.CodLinha ");
            strSql.Append("left Join ProdLoja PL ");
            strSql.Append("ON PP.CodProduto = PL.CodProduto ");
            strSql.Append("left Join NfentradaItens NI ");
            strSql.Append("On NI.CodEmpresa = PL.CodEmpresa ");
            strSql.Append("and NI.CodProduto = PL.CodProduto ");
            strSql.Append("left Join ProdFabricante PF ");
            strSql.Append("ON PP.CodFabricante = PF.CodFabricante ");
            strSql.Append("left Join ProdPreco PE ");
            strSql.Append("ON PL.CodProduto = PE.CodProduto ");
            strSql.Append("And PL.CodEmpresa = PE.CodEmpresa ");
            strSql.Append("left Join ProdPrecificacao PPR ");
            strSql.Append("On PPR.CodPrecificacao = PL.CodPrecificacao ");
            strSql.Append("left Join NfEntradaCAB NC ");
            strSql.Append("On NC.CodEmpresa = NI.CodEmpresa ");
            strSql.Append("And NC.ChaveNfe = NI.ChaveNFE ");
            strSql.Append("And NC.NumLanc = NI.NumLanc ");
            strSql.Append("left join Pessoa PS on PS.CodPessoa= NC.CodPessoa ");
            strSql.Append("left join Historico..NfeModificada NFM on NFM.CodProduto = NI.CodProduto And NFM.Chave = NC.ChaveNFE ");

            // With DataIni, the filter is on the invoice acceptance date and ChaveNF is not bound.
            // Without it, the filter is the single invoice key. Either way, only the given store
            // is included.
            if (!string.IsNullOrEmpty(DataIni))
            {
                strSql.Append("Where PL.CodEmpresa = @CodEmpresa and CAST(CAST(DataHoraAceiteNF as datetime) as date) BETWEEN @DataIni AND @DataFim ");
            }
            else
            {
                strSql.Append("Where PL.CodEmpresa = @CodEmpresa ");
                strSql.Append("AND NI.ChaveNFE = @ChaveNF ");
            }

            strSql.Append("Order by NI.ChaveNFE,NI.SeqItem ");

            IDbCommand Cmd = DAL.ObjectCommand();

            Cmd.CommandText = strSql.ToString().Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));

            Cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));

            if (!string.IsNullOrEmpty(DataIni))
            {
                Cmd.Parameters.Add(DAL.ObjectParameter("@DataIni", DataIni));
                // DataIni and DataFim are bound as strings, and a null DataFim becomes empty.
                // Their conversion to dates happens in SQL.
                Cmd.Parameters.Add(DAL.ObjectParameter("@DataFim", DataFim ?? ""));
            }
            else
            {
                Cmd.Parameters.Add(DAL.ObjectParameter("@ChaveNF", ChaveNF ?? ""));
            }

            DataTable dtRetorno = new DbHelper().GetDataTable(Cmd);

            dtRetorno.Columns.Add("Alterado", typeof(System.Boolean));
            dtRetorno.Columns.Add("MargemVendaPerc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVendaValor", typeof(decimal));
            dtRetorno.Columns.Add("MargemPromocaoPerc", typeof(decimal));
            dtRetorno.Columns.Add("MargemPromocaoValor", typeof(decimal), "(PrecoVenda - PrecoPromocao)");
            dtRetorno.Columns.Add("VendaSugerido", typeof(decimal));
            dtRetorno.Columns.Add("VendaSugerido2", typeof(decimal));
            dtRetorno.Columns.Add("PromocaoSugerido", typeof(decimal));
            dtRetorno.Columns.Add("MargemFabrCusto", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda2Perc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda2Valor", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda3Perc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda3Valor", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda4Perc", typeof(decimal));
            dtRetorno.Columns.Add("MargemVenda4Valor", typeof(decimal));
            dtRetorno.Columns.Add("MargemMaximoPerc", typeof(decimal));
            dtRetorno.Columns.Add("MargemMaximoValor", typeof(decimal));
            dtRetorno.Columns.Add("PercDesconto", typeof(decimal));
            dtRetorno.Columns.Add("DescPedido", typeof(decimal));
            dtRetorno.Columns.Add("QtdPedido", typeof(int));
            dtRetorno.Columns.Add("TipoDiv", typeof(int));
            dtRetorno.Columns.Add("NomeForn", typeof(string));
            dtRetorno.Columns.Add("NumNF", typeof(int));
            dtRetorno.Columns.Add("VARIACAO_VENDA_ANTIGO", typeof(decimal));
            dtRetorno.Columns.Add("VARIACAO_CUSTO_ANTIGO", typeof(decimal));
            dtRetorno.Columns.Add("PercPrecoDelimitador", typeof(decimal));

            // These running values are declared once for the whole loop and reassigned for each
            // row before use.
            decimal MrgRef = 0;
            decimal MrgRefNF = 0;
            decimal MrgRefMC = 0;
            decimal PrecoVenda1 = 0;
            decimal PrecoPromocao = 0;
            decimal PrecoCusto = 0;
            decimal PrecoFabrica = 0;
            decimal Variacao_Venda = 0;
            decimal Variacao_Compra = 0;

            for (int i = 0; i < dtRetorno.Rows.Count; i++)
            {
                DataRow dr = dtRetorno.Rows[i];
                // As in GetAltPrecos, any exception ends the work on this row, and the row keeps
                // whatever was filled before the error.
                try
                {
                    // The key is recorded before any calculation, so rows that fail later still
                    // contribute to Chaves.
                    if (!chavesNFE.Contains(Convert.ToString(dr["ChaveNFE"])))
                    {
                        chavesNFE.Add(Convert.ToString(dr["ChaveNFE"]));
                    }

                    // Computes the discount percentage of the invoice line: 5.00 off 50.00 gives
                    // 10. A zero ValorProd gives an infinite or NaN double, which
                    // Convert.ToDecimal rejects, and that ends the work on the row.
                    dr["PercDesconto"] = (Convert.ToDecimal((Convert.ToDouble((dr["ValorDesconto"])) / Convert.ToDouble((dr["ValorProd"])) * 100d))).RoundDecimal(2);
                    // Computes the sale price change against the last recorded old price, in
                    // percent. An old price of 10.00 with a current price of 11.00 gives 10, and
                    // with 9.00 gives −10. Without an old price above zero, the change is 0.
                    if ((Convert.ToDecimal(dr["PVA"]) > decimal.Zero))
                    {
                        decimal PrecoAtual = Convert.ToDecimal(dr["PrecoVenda"]);
                        decimal PrecoAntigo = Convert.ToDecimal(dr["PVA"]);
                        decimal diffValor = PrecoAtual - PrecoAntigo;
                        if (diffValor > decimal.Zero)
                        {
                            Variacao_Venda = diffValor * 100 / PrecoAntigo;
                        }
                        else
                        {
                            Variacao_Venda = (diffValor / PrecoAntigo) * 100;
                        }
                    }
                    else
                    {
                        Variacao_Venda = 0;
                    }
                    // Does the same for the cost price. An old cost of 8.00 and a current cost of
                    // 6.00 give (0.75 − 1) × 100 = −25.
                    if ((Convert.ToDecimal(dr["PCA"]) > decimal.Zero))
                    {
                        decimal PrecoAtual = Convert.ToDecimal(dr["PrecoCusto"]);
                        decimal PrecoAntigo = Convert.ToDecimal(dr["PCA"]);
                        decimal diffValor = PrecoAtual - PrecoAntigo;
                        if (diffValor > decimal.Zero)
                        {
                            Variacao_Compra = diffValor * 100 / PrecoAntigo;
                        }
                        else
                        {
                            Variacao_Compra = ((PrecoAtual / PrecoAntigo) - 1) * 100;
                        }
                    }
                    else
                    {
                        Variacao_Compra = 0;
                    }
                    dr["VARIACAO_VENDA_ANTIGO"] = (Variacao_Venda.RoundDecimal(2));
                    dr["VARIACAO_CUSTO_ANTIGO"] = (Variacao_Compra.RoundDecimal(2));
                    // A maximum price is derived here only when the invoice brought none, that is,
                    // when PMCNF is zero or less. RefCalcPmaximo names the store price used as the
                    // base, and it is mapped to the matching invoice value. PrecoFabrica maps to
                    // FabricaNF, PrecoCusto to CustoNF, and PrecoMaximo to the current
                    // PrecoMaximo. Any other name leaves the column name empty, and reading that
                    // column throws.
                    if (Convert.ToDouble(dr["PMCNF"].ToDecimal()) <= 0)
                    {
                        if (!string.IsNullOrEmpty(dr["RefCalcPmaximo"].ToString()))
                        {
                            var PrecoMaximoColName = "";
                            if (dr["RefCalcPmaximo"].ToString() == "PrecoFabrica")
                            {
                                PrecoMaximoColName = "FabricaNF";
                            }
                            else if (dr["RefCalcPmaximo"].ToString() == "PrecoCusto")
                            {
                                PrecoMaximoColName = "CustoNF";
                            }
                            else if (dr["RefCalcPmaximo"].ToString() == "PrecoMaximo")
                            {
                                PrecoMaximoColName = "PrecoMaximo";
                            }
                            // A positive PrecCalcPmaximo overwrites the store's PrecoMaximo
                            // itself, not PMCNF. FabricaNF 10.00 at 35 gives 13.50.
                            // MargemMaximoValor below then reads this new value.
                            if ((Extension.ToDecimal(dr["PrecCalcPmaximo"])) > decimal.Zero)
                            {
                                dr["PrecoMaximo"] = Convert.ToDecimal(Extension.ToDecimal(dr[PrecoMaximoColName]) * (decimal.One + (Extension.ToDecimal((dr["PrecCalcPmaximo"])) / new decimal(100)))).RoundDecimal(2);
                            }
                            else
                            {
                                // Type "V" keeps the current gap between the maximum price and its
                                // reference and applies it to the invoice value in PMCNF. Example:
                                // maximum 13.50 over factory 10.00 is 35 %, so FabricaNF 12.00
                                // gives 16.20. A zero reference leaves PMCNF as it is.
                                if ((dr["TipoMargem"].ToString() == "V") && Extension.ToDecimal(dr[dr["RefCalcPmaximo"].ToString()]) != 0)
                                {
                                    decimal Mrg = (Convert.ToDecimal(Convert.ToDouble(dr["PrecoMaximo"]) - Convert.ToDouble(dr[dr["RefCalcPmaximo"].ToString()])) / Extension.ToDecimal(dr[dr["RefCalcPmaximo"].ToString()]) * 100).RoundDecimal(2);
                                    dr["PMCNF"] = Convert.ToDecimal(Extension.ToDecimal(dr[PrecoMaximoColName]) * (decimal.One + (Mrg / new decimal(100)))).RoundDecimal(2);
                                }
                            }
                        }
                    }
                    if (dr["PrecoVenda2"] == DBNull.Value) dr["PrecoVenda2"] = Convert.ToDecimal(0);
                    if (dr["PrecoVenda3"] == DBNull.Value) dr["PrecoVenda3"] = Convert.ToDecimal(0);
                    if (dr["PrecoVenda4"] == DBNull.Value) dr["PrecoVenda4"] = Convert.ToDecimal(0);
                    if (dr["PrecoDelimitador"] == DBNull.Value)
                    {
                        dr["PrecoDelimitador"] = Convert.ToDecimal(0);
                        dr["PercPrecoDelimitador"] = Convert.ToDecimal(0);
                    }

                    // From here the calculation follows GetAltPrecos, using the values as they
                    // stand after the maximum-price step above.
                    MrgRef = Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()]);

                    MrgRefMC = Convert.ToDecimal(dr[dr["RefCalcPmaximo"].ToString()]);

                    dr["MargemVendaValor"] = (Convert.ToDecimal(dr["PrecoVenda"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemVenda2Valor"] = (Convert.ToDecimal(dr["PrecoVenda2"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemVenda3Valor"] = (Convert.ToDecimal(dr["PrecoVenda3"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemVenda4Valor"] = (Convert.ToDecimal(dr["PrecoVenda4"]) - Convert.ToDecimal(dr[dr["PrecoReferencia"].ToString()])).RoundDecimal(2);
                    dr["MargemMaximoValor"] = (Convert.ToDecimal(dr["PrecoMaximo"]) - Convert.ToDecimal(dr[dr["RefCalcPmaximo"].ToString()])).RoundDecimal(2);

                    // The sale reference is also mapped to its invoice counterpart, with
                    // PrecoMaximo mapping to PMCNF. MrgRefNF takes that value for the second set
                    // of suggestions. A reference with no mapping leaves Column empty, and reading
                    // it throws.
                    var Column = "";
                    if (dr["PrecoReferencia"].ToString() == "PrecoFabrica")
                    {
                        Column = "FabricaNF";
                    }
                    else if (dr["PrecoReferencia"].ToString() == "PrecoCusto")
                    {
                        Column = "CustoNF";
                    }
                    else if (dr["PrecoReferencia"].ToString() == "PrecoMaximo")
                    {
                        Column = "PMCNF";
                    }
                    MrgRefNF = Extension.ToDecimal(dr[Column]);

                    PrecoVenda1 = Convert.ToDecimal(dr["PrecoVenda"]);
                    PrecoPromocao = Convert.ToDecimal(dr["PrecoPromocao"]);
                    PrecoCusto = dr["PrecoCusto"].ToDecimal();
                    PrecoFabrica = dr["PrecoFabrica"].ToDecimal();


                    if (MrgRef > 0)
                    {
                        //Y = X + (r% * X)
                        if (dr["TipoMargem"].ToString() == "V")
                        {
                            dr["MargemVendaPerc"] = (Convert.ToDecimal(dr["MargemVendaValor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemVenda2Perc"] = (Convert.ToDecimal(dr["MargemVenda2Valor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemVenda3Perc"] = (Convert.ToDecimal(dr["MargemVenda3Valor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemVenda4Perc"] = (Convert.ToDecimal(dr["MargemVenda4Valor"]) / MrgRef * 100 * (Convert.ToString(dr["PrecoReferencia"]) == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                            dr["MargemMaximoPerc"] = MrgRefMC == 0 ? 0 : (Convert.ToDecimal(dr["MargemMaximoValor"]) / MrgRefMC * 100).RoundDecimal(2);
                        }
                        else
                        {
                            dr["MargemVendaPerc"] = dr["MargemLucro"];
                            dr["MargemVenda2Perc"] = dr["MargemLucro2"];
                            dr["MargemVenda3Perc"] = dr["MargemLucro3"];
                            dr["MargemVenda4Perc"] = dr["MargemLucro4"];
                            dr["MargemMaximoPerc"] = (Convert.ToDecimal(dr["MargemMaximoValor"]) / MrgRef * 100).RoundDecimal(2);
                        }
                        // The margin part is added to the reference, or subtracted when the
                        // reference is the maximum price. A reference of 10.00 at 30 gives 13.00.
                        // A maximum-price reference of 20.00 at 10 gives 18.00.
                        dr["VendaSugerido"] = (MrgRef + ((Extension.ToDecimal(dr["MargemVendaPerc"]) / 100 * MrgRef)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        dr["Venda2Sugerido"] = (MrgRef + ((Extension.ToDecimal(dr["MargemVenda2Perc"]) / 100 * MrgRef)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        dr["Venda3Sugerido"] = (MrgRef + ((Extension.ToDecimal(dr["MargemVenda3Perc"]) / 100 * MrgRef)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        dr["Venda4Sugerido"] = (MrgRef + ((Extension.ToDecimal(dr["MargemVenda4Perc"]) / 100 * MrgRef)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        // Here the delimiter percentage is sign-flipped for the maximum-price
                        // reference, unlike in GetAltPrecos.
                        dr["PercPrecoDelimitador"] = (((Extension.ToDecimal(dr["PrecoDelimitador"]) - MrgRef) / MrgRef * 100) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        // The ...Sugerido2 columns apply the same percentages to the invoice-based
                        // reference. At 30 with CustoNF 12.00, VendaSugerido2 is 15.60, while
                        // VendaSugerido from a stored cost of 10.00 is 13.00.
                        dr["VendaSugerido2"] = (MrgRefNF + ((Extension.ToDecimal(dr["MargemVendaPerc"]) / 100 * MrgRefNF)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        dr["Venda2Sugerido2"] = (MrgRefNF + ((Extension.ToDecimal(dr["MargemVenda2Perc"]) / 100 * MrgRefNF)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        dr["Venda3Sugerido2"] = (MrgRefNF + ((Extension.ToDecimal(dr["MargemVenda3Perc"]) / 100 * MrgRefNF)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);

                        dr["Venda4Sugerido2"] = (MrgRefNF + ((Extension.ToDecimal(dr["MargemVenda4Perc"]) / 100 * MrgRefNF)) * ((Convert.ToString(Column) == "PMCNF") ? -1 : 1)).RoundDecimal(2);
                    }

                    // The promotion and factory-to-cost values follow the same rules as in
                    // GetAltPrecos: sale 20.00 with promotion 15.00 gives 25.
                    if (PrecoPromocao > 0 && PrecoVenda1 > 0)
                    {
                        dr["MargemPromocaoPerc"] = (Convert.ToDecimal(dr["MargemPromocaoValor"]) / PrecoVenda1 * 100).RoundDecimal(2);
                        dr["PromocaoSugerido"] = (PrecoVenda1 - (Convert.ToDecimal(dr["MargemPromocaoPerc"]) / 100 * PrecoVenda1)).RoundDecimal(2);
                    }

                    if (PrecoCusto > 0 && PrecoFabrica > 0)
                    {
                        dr["MargemFabrCusto"] = ((PrecoFabrica - PrecoCusto) / PrecoFabrica * 100).RoundDecimal(2);
                    }
                    else
                    {
                        dr["MargemFabrCusto"] = 0;
                    }
                }
                catch (Exception ex)
                {
                }
            }

            // The break-even and markup expressions match those of GetAltPrecos and read the
            // PrecoMaximo and prices as left by the loop.
            dtRetorno.Columns.Add("PontoEquilibrio", typeof(decimal), "(PrecoCusto * 100)/(100 - CustoOperacional)");
            dtRetorno.Columns.Add("PontoEquilibrioDifValor", typeof(decimal), "IIF(PrecoPromocao > 0,(PrecoPromocao - PontoEquilibrio),(PrecoVenda - PontoEquilibrio))");
            dtRetorno.Columns.Add("PontoEquilibrioDifPerc", typeof(decimal), "IIF(PrecoPromocao > 0 And PontoEquilibrioDifValor <> 0,(PontoEquilibrioDifValor / PrecoPromocao),IIF(PrecoVenda > 0,(PontoEquilibrioDifValor / PrecoVenda),0))");
            dtRetorno.Columns.Add("Markup1", typeof(decimal), "(IIF(PrecoPromocao > 0 And (PrecoCusto) > 0 ,(PrecoPromocao - PrecoCusto) / (PrecoPromocao),IIF(PrecoVenda > 0 And (PrecoCusto) > 0,(PrecoVenda - PrecoCusto)/ (PrecoVenda),0)))");
            dtRetorno.Columns.Add("Markup2", typeof(decimal), "(IIF(PrecoPromocao > 0 And (PrecoCusto) > 0 ,(PrecoPromocao - PrecoCusto) / (PrecoCusto) ,IIF(PrecoVenda > 0 And (PrecoCusto) > 0,(PrecoVenda - PrecoCusto) /(PrecoCusto),0)))");

            // The keys come out in the order they were first met, which follows the query's sort
            // by invoice key and item sequence.
            Chaves = chavesNFE.ToArray();

            return dtRetorno;
        }

        /// <summary>
        /// Previews a new margin for one pricing group in one store. Every product in that group
        /// gets VendaSugerido from NovaMargem applied to the column named by Prp.PrecoReferencia.
        /// Venda2Sugerido to Venda4Sugerido come from NovaMargem2 to NovaMargem4 when those are
        /// above zero, and otherwise keep the current prices. When the group uses a final digit,
        /// the last decimal of each recomputed suggestion is replaced by DigitoFinal. Every row is
        /// marked Alterado.
        /// </summary>
        public static DataTable GetAltPrecosPrecificacao(int codEmpresa, ProdPrecificacao Prp, float NovaMargem, float NovaMargem2 = 0, float NovaMargem3 = 0, float NovaMargem4 = 0)
        {
            // Only zero is mapped to store 1 here. A negative code is passed as it is, unlike in
            // the ListaTable methods.
            if (codEmpresa == 0) codEmpresa = 1;

            StringBuilder StrSql = new StringBuilder(@"Select
                                                  PP.CodProduto
                                                , PP.DescricaoProduto
                                                , PF.NomeFantasia NomeFabricante
                                                , PE.PrecoCusto
                                                , PE.PrecoCusto as PrecoCustoAntigo
                                                , PE.PrecoVenda
                                                , PE.PrecoVenda as PrecoVendaAntigo
                                                , PE.PrecoMaximo
                                                , PE.PrecoMaximo as MaximoSugerido
                                                , PE.PrecoMaximo as PrecoMaximoAntigo
                                                , PE.PrecoPromocao
                                                , Pe.PrecoPromocao as PrecoPromocaoAntigo
                                                , PE.PrecoFabrica
                                                , PE.PrecoFabrica as PrecoFabricaAntigo
                                                , PE.PrecoVenda2  as PrecoVenda2Antigo
                                                , PE.PrecoVenda3  as PrecoVenda3Antigo
                                                , PE.PrecoVenda4  as PrecoVenda4Antigo
                                                , PPR.DescricaoPrecificacao
                                                , PE.PrecoVenda2
                                                , PE.PrecoVenda3
                                                , PE.PrecoVenda4
                                                , PE.PrecoDelimitador
                                                , PE.PrecoDelimitador as PrecoDelimitadorAntigo
                                                , Linha.Descricao DescricaoLinha
                                                , PL.Status
                                                , PP.CodGrupoPreco
                                                , PPR.UtilizaDF
                                                , PPR.DigitoFinal
                                                , PE.PerCom
                                             From
                                                  Produto PP
                                                  Inner Join
                                                    ProdLinha Linha
                                                    On
                                                      PP.CodLinha = Linha.CodLinha
                                                  Inner Join
                                                    ProdLoja PL
                                                    ON
                                                      PP.CodProduto = PL.CodProduto
                                                  Inner Join
                                                    ProdFabricante PF
                                                    ON
                                                      PP.CodFabricante = PF.CodFabricante
                                                  Inner Join
                                                    ProdPreco PE
                                                    ON
                                                      PL.CodProduto     = PE.CodProduto
                                                      And PL.CodEmpresa = PE.CodEmpresa
                                                  Inner Join
                                                    ProdPrecificacao PPR
                                                    On
                                                      PPR.CodPrecificacao = PL.CodPrecificacao
                                             Where
                                                  PL.CodEmpresa           = @CodEmpresa
                                                  AND PPR.CodPrecificacao = @CodPrecificacao
                                             Order by
                                                  PP.DescricaoProduto");
            DataBaseHelper dbprod = new DataBaseHelper();

            dbprod.LimparParametros();
            dbprod.AddParametros("@CodEmpresa", codEmpresa);
            dbprod.AddParametros("@CodPrecificacao", Prp.CodPrecificacao);

            DataTable dtRetorno = dbprod.GetDataTable(StrSql.ToString(), false, System.Data.CommandType.Text);

            dtRetorno.Columns.Add("Alterado", typeof(System.Boolean));
            dtRetorno.Columns.Add("MargemVendaPerc", typeof(decimal));
            // Here MargemVendaValor is always sale minus cost, whatever the group's reference. The
            // percentage column instead holds the new margin.
            dtRetorno.Columns.Add("MargemVendaValor", typeof(decimal), "(PrecoVenda - PrecoCusto)");
            dtRetorno.Columns.Add("MargemPromocaoPerc", typeof(decimal));
            dtRetorno.Columns.Add("MargemPromocaoValor", typeof(decimal), "(PrecoVenda - PrecoPromocao)");
            dtRetorno.Columns.Add("VendaSugerido", typeof(decimal));
            dtRetorno.Columns.Add("Venda2Sugerido", typeof(decimal));
            dtRetorno.Columns.Add("Venda3Sugerido", typeof(decimal));
            dtRetorno.Columns.Add("Venda4Sugerido", typeof(decimal));
            dtRetorno.Columns.Add("PromocaoSugerido", typeof(decimal));
            // PMCNF and CUSTONF are expression columns that mirror PrecoMaximo and PrecoCusto,
            // which gives this table the column names used by the invoice grid. MaximoSugerido
            // stays at the current maximum.
            dtRetorno.Columns.Add("PMCNF", typeof(decimal), "PrecoMaximo");
            dtRetorno.Columns.Add("CUSTONF", typeof(decimal), "PrecoCusto");
            dtRetorno.Columns.Add("PercPrecoDelimitador", typeof(decimal));

            // This loop has no catch. A DBNull price other than the delimiter throws and aborts
            // the whole call.
            foreach (DataRow dr in dtRetorno.Rows)
            {
                decimal PrecoComp = Convert.ToDecimal(dr["PrecoCusto"]);
                decimal PrecoVenda1 = Convert.ToDecimal(dr["PrecoVenda"]);
                decimal PrecoPromocao = Convert.ToDecimal(dr["PrecoPromocao"]);

                dr["Venda2Sugerido"] = dr["PrecoVenda2"];
                dr["Venda3Sugerido"] = dr["PrecoVenda3"];
                dr["Venda4Sugerido"] = dr["PrecoVenda4"];
                dr["MargemVendaPerc"] = Convert.ToDecimal(NovaMargem);
                // Prp.PrecoReferencia must name a column of this select, such as PrecoCusto or
                // PrecoMaximo. A reference of 10.00 with NovaMargem 30 gives 13.00. With
                // PrecoMaximo 20.00 and a margin of 10, the margin is subtracted, giving 18.00.
                // The name is compared without regard to case here, unlike the exact comparisons
                // in the other grids.
                dr["VendaSugerido"] = (Convert.ToDecimal(dr[Prp.PrecoReferencia]) + (Convert.ToDecimal(NovaMargem) / 100 * Convert.ToDecimal(dr[Prp.PrecoReferencia])) * (Prp.PrecoReferencia.ToUpper() == "PRECOMAXIMO" ? -1 : 1)).RoundDecimal(2);

                // Delimiter as a percentage over the reference, sign flipped for PrecoMaximo.
                // Example: 12.00 against 10.00 gives 20. Unlike the suggested prices, this value
                // is not rounded. A missing delimiter counts as 0, and a zero reference gives 0.
                if (dr["PrecoDelimitador"] == DBNull.Value) dr["PrecoDelimitador"] = Convert.ToDecimal(0);
                dr["PercPrecoDelimitador"] = Convert.ToDecimal(dr[Prp.PrecoReferencia]) == 0 ? 0 : (Convert.ToDecimal(dr["PrecoDelimitador"]) - Convert.ToDecimal(dr[Prp.PrecoReferencia])) / Convert.ToDecimal(dr[Prp.PrecoReferencia]) * 100 * (Prp.PrecoReferencia.ToUpper() == "PRECOMAXIMO" ? -1 : 1);

                // A margin of zero or less keeps the current secondary price copied above.
                if (NovaMargem2 > 0)
                {
                    dr["Venda2Sugerido"] = (Convert.ToDecimal(dr[Prp.PrecoReferencia]) + (Convert.ToDecimal(NovaMargem2) / 100 * Convert.ToDecimal(dr[Prp.PrecoReferencia])) * (Prp.PrecoReferencia.ToUpper() == "PRECOMAXIMO" ? -1 : 1)).RoundDecimal(2);
                }
                if (NovaMargem3 > 0)
                {
                    dr["Venda3Sugerido"] = (Convert.ToDecimal(dr[Prp.PrecoReferencia]) + (Convert.ToDecimal(NovaMargem3) / 100 * Convert.ToDecimal(dr[Prp.PrecoReferencia])) * (Prp.PrecoReferencia.ToUpper() == "PRECOMAXIMO" ? -1 : 1)).RoundDecimal(2);
                }
                if (NovaMargem4 > 0)
                {
                    dr["Venda4Sugerido"] = (Convert.ToDecimal(dr[Prp.PrecoReferencia]) + (Convert.ToDecimal(NovaMargem4) / 100 * Convert.ToDecimal(dr[Prp.PrecoReferencia])) * (Prp.PrecoReferencia.ToUpper() == "PRECOMAXIMO" ? -1 : 1)).RoundDecimal(2);
                }

                // Without a promotion, both promotion columns are 0 rather than DBNull.
                dr["MargemPromocaoPerc"] = PrecoPromocao > 0 && PrecoVenda1 > 0 ? Extension.RoundDecimal(Convert.ToDecimal(dr["MargemPromocaoValor"]) / PrecoVenda1 * 100, 2) : 0;
                dr["PromocaoSugerido"] = PrecoPromocao > 0 && PrecoVenda1 > 0 ? Extension.RoundDecimal(PrecoVenda1 - (Convert.ToDecimal(dr["MargemPromocaoPerc"]) / 100 * PrecoVenda1), 2) : 0;
                dr["Alterado"] = true;

                //Calula Digito Final
                if (Convert.ToInt32(dr["UtilizaDF"]) == 1)
                {
                    // With UtilizaDF equal to 1, the last printed decimal is swapped for
                    // DigitoFinal. Under a two-decimal culture, 13.47 formats as "13.47", becomes
                    // "13.4" plus a final digit of 9, and parses back as 13.49. Formatting with
                    // "F" and parsing with Convert.ToDecimal both follow the current culture. A
                    // DBNull UtilizaDF throws, and with no catch in this loop the whole call
                    // fails.
                    string auxSug = Convert.ToDouble(dr["VendaSugerido"]).ToString("F");
                    auxSug = auxSug.Substring(0, auxSug.Length - 1) + dr["DigitoFinal"];
                    dr["VendaSugerido"] = Convert.ToDecimal(auxSug).RoundDecimal(2);

                    // Secondary suggestions get the final digit only when they were recomputed;
                    // copied current prices are left as they are.
                    if (NovaMargem2 > 0)
                    {
                        auxSug = Convert.ToDouble(dr["Venda2Sugerido"]).ToString("F");
                        auxSug = auxSug.Substring(0, auxSug.Length - 1) + dr["DigitoFinal"];
                        dr["Venda2Sugerido"] = Convert.ToDecimal(auxSug).RoundDecimal(2);
                    }
                    if (NovaMargem3 > 0)
                    {
                        auxSug = Convert.ToDouble(dr["Venda3Sugerido"]).ToString("F");
                        auxSug = auxSug.Substring(0, auxSug.Length - 1) + dr["DigitoFinal"];
                        dr["Venda3Sugerido"] = Convert.ToDecimal(auxSug).RoundDecimal(2);
                    }
                    if (NovaMargem4 > 0)
                    {
                        auxSug = Convert.ToDouble(dr["Venda4Sugerido"]).ToString("F");
                        auxSug = auxSug.Substring(0, auxSug.Length - 1) + dr["DigitoFinal"];
                        dr["Venda4Sugerido"] = Convert.ToDecimal(auxSug).RoundDecimal(2);
                    }
                }
            }

            return dtRetorno;
        }

        /// <summary>
        /// Same query and mapping as Lista(int), limited to one product, so the same join and NULL
        /// rules apply. The list is empty when the product has no store row or no review row in
        /// that store. Keep its select and ordinals in step with the other overload.
        /// </summary>
        public static List<ProdutoBase> Lista(int codigoEmpresa, int codProduto)
        {
            StringBuilder sql = new StringBuilder(@"Select PP.CodProduto,PP.DescricaoProduto, PP.CodFabricante,
                                                      PP.CodGrupo, PP.CodLinha, PP.CodTipoProduto,
                                                      PL.CodComissao, PL.Classe, PL.CodSecao,
                                                      PL.CodPrecificacao, PL.Demanda, PR.DataRecontagem,
                                                      PF.NomeFantasia From Produto PP
                                                  Inner Join
                                                      ProdLoja PL
                                                      ON
                                                          PP.CodProduto = PL.CodProduto
                                                  LEFT Join
                                                      ProdFabricante PF
                                                      ON
                                                          PP.CodFabricante = PF.CodFabricante
                                                  Inner Join
                                                      ProdRevisoes PR
                                                      ON
                                                          PL.CodProduto = PR.CodProduto
                                                          And PL.CodEmpresa = PR.CodEmpresa
                                                  Where
                                                      PL.CodEmpresa = @1 AND Pl.CodProduto = @2");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", codProduto));
            List<ProdutoBase> lstDados = new List<ProdutoBase>();
            using (IDataReader dr = new DbHelper().GetDataReader(cmd))
            {
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        lstDados.Add(new ProdutoBase
                        {
                            BProduto = new Produto
                            {
                                CodProduto = dr.GetInt32(0),
                                DescricaoProduto = dr.GetString(1),
                                CodFabricante = dr.GetInt32(2),
                                CodGrupo = dr.GetInt32(3),
                                CodLinha = dr.GetInt32(4),
                                CodTipoProduto = dr.GetInt32(5)
                            },
                            BProdLoja = new ProdLoja
                            {
                                CodComissao = dr.GetInt32(6),
                                Classe = dr.GetString(7),
                                CodSecao = dr.GetString(8),
                                CodPrecificacao = dr.GetInt32(9),
                                Demanda = dr[10] != DBNull.Value ? Convert.ToSingle(dr.GetDecimal(10)) : 0
                            },
                            BProdRevisoes = new ProdRevisoes
                            {
                                DataRecontagem = dr.GetDateTime(11)
                            },
                            BProdFabricante = new ProdFabricante
                            {
                                CodFabricante = dr.GetInt32(2),
                                NomeFantasia = dr[12] != DBNull.Value ? dr.GetString(12) : null
                            }
                        });
                    }
                }
            }
            return lstDados;
        }

        /// <summary>
        /// Follows the same path as GravarAlteracaoGlobalParaTodasAsLojas.
        /// </summary>
        public static void GravarAlteracaoGlobal(int codigoEmpresa, List<String2D> dicAlteracao)
        {
            RetornaListaDeComandos(codigoEmpresa, dicAlteracao);
        }

        private static string RetornaSelectAlteracao(string campoModificar, int codEmpresa = -1)
        {
            StringBuilder strSql = new StringBuilder();

            switch (campoModificar)
            {
                case "CodFabricante":
                case "CodGrupo":
                case "CodBarra":
                case "CodTipoProduto":
                case "CodLinha":
                case "EmbCompraQtd":
                case "CodGrupoPreco":
                case "DescricaoProduto":
                case "MedControlado":
                case "PisCofins":
                case "CodNCM":
                case "Texto":
                case "CodPrincipioAtivo":
                case "CodCEST":
                case "ListNegPos":
                case "ImAv":
                    // The column name comes from the field name itself through NomeColuna, so the
                    // field must match a column of Produto.
                    strSql.Append("Update DETNEW..Produto Set ");
                    strSql.Append(NomeColuna(campoModificar) + " = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

                case "DataRecontagem":
                    // SET DATEFORMAT DMY makes the text formatted dd/MM/yyyy by
                    // RetornaListaDeComandos parse with the day first.
                    strSql.Append("SET DATEFORMAT DMY;Update Detnew..ProdRevisoes Set ");
                    strSql.Append(NomeColuna(campoModificar) + " = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

                case "Tributacao":
                case "CstPis":
                case "AliquotaICMS":
                case "CstIcms":
                case "CstIPI":
                case "PercRedBaseIcms":
                    // There is no store filter, so a tax change applies to the product's tax row
                    // in every store.
                    strSql.Append("Update DETNEW..ProdTributacao Set ");
                    strSql.Append(NomeColuna(campoModificar) + " = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

                case "StatusGeral":
                    // StatusGeral is the field name for the Status column of Produto, a name
                    // NomeColuna would not produce from the field.
                    strSql.Append("Update DETNEW..Produto Set ");
                    strSql.Append("Status = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

                case "PagaComissao":
                case "Fracionado":
                    strSql.Append("Update DETNEW..Produto Set ");
                    strSql.Append(NomeColuna(campoModificar) + " = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

                case "CodMolecula":
                    // The molecule link is replaced rather than updated. The old row is deleted
                    // and one new row is inserted, both keyed by @2.
                    strSql.Append("delete from SAGSYSTEM..CadMoleculasProd ");
                    strSql.Append("Where CodProduto = @2; ");
                    strSql.Append("insert into SAGSYSTEM..CadMoleculasProd(Codproduto,CodMolecula) values(@2, @1 ); ");
                    break;

                case "GeraEtiqueta":
                    strSql.Append("Update DETNEW..Produto Set ");
                    strSql.Append(NomeColuna(campoModificar) + " = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

                case "DemandaFixa":
                    // Only for Demanda and DemandaFixa does the store condition depend on
                    // codEmpresa. A code of zero or more adds CodEmpresa = @3, and a negative code
                    // updates every store.
                    strSql.Append("update DETNEW..ProdLoja set DemandaFixa = @1 " +
                        " where CodProduto = @2" + ((codEmpresa < 0) ? "" : " and CodEmpresa = @3") + ";");
                    break;

                case "Demanda":
                    strSql.Append("update DETNEW..ProdLoja set Demanda = @1 " +
                        " where CodProduto = @2" + ((codEmpresa < 0) ? "" : " and CodEmpresa = @3") + ";");
                    break;

                default:
                    // Any other field, such as Classe, CodSecao or Status, updates the ProdLoja
                    // column of the same name, again for every store.
                    strSql.Append("Update DETNEW..ProdLoja Set ");
                    strSql.Append(NomeColuna(campoModificar) + " = @1 ");
                    strSql.Append("Where CodProduto = @2;");
                    break;

            }
            return strSql.ToString();
        }

        /// <summary>
        /// Wraps a name as a bracketed SQL Server identifier and doubles any closing bracket inside
        /// it, so "Cod]X" becomes "[Cod]]X]". A null name gives "[]".
        /// </summary>
        private static string NomeColuna(string nome)
        {
            return "[" + (nome ?? string.Empty).Replace("]", "]]") + "]";
        }

    }


}
