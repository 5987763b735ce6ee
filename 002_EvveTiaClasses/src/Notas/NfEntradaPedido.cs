/*
 * Records which purchase order lines an incoming invoice settles, and applies the invoice's
 * effects when it is posted. The static queries read order lines into NfEntradaPedido rows: lines
 * already linked to an invoice launch, open lines that name an invoice's number, and open lines
 * for one product. SetAtualizarSaldoPedidos and SetGravarHistorico turn those rows into update and
 * insert commands. They either run the commands at once or return them for a caller's batch.
 * GravarNota is such a caller: it collects the invoice, stock, boleto, order, price, price history
 * and freight payable commands into two batches and runs them in turn.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Produtos;
using DalviZa;
using DalviZa.Db;
using DalviZa.Util;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// The attribute names the DETNEW.. database prefix that the queries below also use. Each
    /// stored row ties an invoice launch (NumLanc, CodEmpresa, ChaveNfe, NumNF) to an order number
    /// and product, with quantity, price and discount.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NfEntradaPedido
    {
        public long NumLanc { get; set; }
        public int CodEmpresa { get; set; }
        public string ChaveNfe { get; set; }
        public string NumNF { get; set; }
        public int NumPedido { get; set; }
        public long CodProduto { get; set; }
        /// <summary>
        /// In rows from the pending queries this holds the order line's open quantity
        /// (PedidoRetornos.QuantAtual). In rows from GetPedidosNFEntrada it is the quantity stored
        /// in the history row.
        /// </summary>
        public float Quantidade { get; set; }
        public float Preco { get; set; }
        public float Desconto { get; set; }

        /// <summary>
        /// Filled by the Produto join in the queries. It is not among the columns
        /// SetGravarHistorico inserts.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        /// <summary>
        /// Quantity the invoice settles against this order line. No query here selects it, so it
        /// stays 0 unless the caller sets it. SetGravarHistorico stores it as Quantidade, and
        /// SetAtualizarSaldoPedidos skips rows where it is not above 0.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float QuantNF { get; set; }

        /// <summary>
        /// Value that SetAtualizarSaldoPedidos writes to PedidoRetornos.QuantAtual. Nothing here
        /// computes it, so the caller must set it before that call.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float Saldo { get; set; }

        /// <summary>
        /// Sequence of the matching invoice item (NfentradaItens.SeqItem) in GetPedidosNFPendente,
        /// or 0 when the invoice has no item for the product.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public long IdItem { get; set; }

        /// <summary>
        /// Sets numbers to zero and strings to empty, so string fields are never null before the
        /// queries or caller fill them. Saldo and IdItem are not assigned here and keep their
        /// default 0.
        /// </summary>
        public NfEntradaPedido()
        {
            this.NumLanc = 0;
            this.CodEmpresa = 0;
            this.ChaveNfe = string.Empty;
            this.NumNF = string.Empty;
            this.NumPedido = 0;
            this.CodProduto = 0;
            this.Quantidade = 0;
            this.DescricaoProduto = string.Empty;
            this.QuantNF = 0;
            this.Preco = 0;
            this.Desconto = 0;
        }

        /// <summary>
        /// Reads the history rows saved for one invoice launch and company, joined to Produto for
        /// the description. NumLanc and NumNF are not selected, so they are not filled from the
        /// query.
        /// </summary>
        public static List<NfEntradaPedido> GetPedidosNFEntrada(long numLanc, int codEmpresa)
        {
            var sql = new StringBuilder();
            sql.Append("Select NF.CodEmpresa,NF.NumPedido,NF.CodProduto, ");
            sql.Append("NF.ChaveNfe,PD.DescricaoProduto,NF.Quantidade,NF.Preco,NF.Desconto ");
            sql.Append("from DETNEW..NfEntradaPedido NF ");
            sql.Append("Inner Join DETNEW..Produto PD ");
            sql.Append("On NF.CodProduto = PD.CodProduto ");
            sql.Append("where NF.NumLanc = @1 ");
            sql.Append("And NF.CodEmpresa = @2 ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", numLanc));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));

            return Gerenciador.ListT<NfEntradaPedido>(cmd);
        }

        #region Busca Informacoes Pedidos

        /// <summary>
        /// Finds open order lines (QuantAtual &gt; 0) of the given company that list the number of
        /// the invoice with this launch. Results are sorted by product description.
        /// </summary>
        public static List<NfEntradaPedido> GetPedidosNFPendente(long numLanc, int codEmpresa)
        {
            var sql = new StringBuilder();
            sql.Append("Select IP.CodEmpresa,cast(IP.NumPedido as int)NumPedido, ");
            sql.Append("COALESCE(NI.CodProduto,0) as CodProduto,COALESCE(NC.ChaveNfe,'0') as ChaveNfe, ");
            sql.Append("PD.DescricaoProduto,IP.QuantAtual Quantidade,");
            sql.Append("COALESCE(cast(NI.SeqItem as bigint),0) as IdItem,NC.NumLanc,NC.NumNF,IP.Preco,IP.Desconto ");
            sql.Append("from DETNEW..NfEntradaCab NC ");
            sql.Append("Inner Join DETNEW..PedidoRetornos IP ");
            sql.Append("On NC.CodEmpresa = IP.CodEmpresa  ");
            // NotasPed is matched as a semicolon-delimited list of invoice numbers. For NumNF 123,
            // a value such as ';120;123;' matches and ';1234;' does not. The first and last
            // entries match only when the stored text starts and ends with a semicolon.
            sql.Append("And IP.NotasPed LIKE '%;' + NC.NumNF +';%' ");
            sql.Append("Inner Join DETNEW..Produto PD ");
            sql.Append("On IP.CodProduto = PD.CodProduto ");
            // Left join, so order lines for products missing from the invoice still appear. For
            // them the COALESCE calls give CodProduto 0 and IdItem 0. When the invoice has several
            // items for the same product, each one yields its own row.
            sql.Append("left Join DETNEW..NfentradaItens NI ");
            sql.Append("On NI.CodEmpresa = NC.CodEmpresa  ");
            sql.Append("AND NI.NumLanc = NC.NumLanc  ");
            sql.Append("AND NI.ChaveNfe = NC.ChaveNfe  ");
            sql.Append("AND NI.CodProduto = IP.Codproduto  ");
            sql.Append("where IP.QuantAtual > 0 ");
            sql.Append("And NC.NumLanc = @1 ");
            sql.Append("And NC.CodEmpresa = @2 ");
            sql.Append("Order by PD.DescricaoProduto ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", numLanc));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));

            return Gerenciador.ListT<NfEntradaPedido>(cmd);
        }

        /// <summary>
        /// Lists one company's open order lines for one product, regardless of any invoice.
        /// NumLanc, ChaveNfe and NumNF are not selected.
        /// </summary>
        public static List<NfEntradaPedido> GetPedidosPendenteProduto(int codEmpresa, long codProduto)
        {
            var sql = new StringBuilder();
            sql.Append("Select IP.CodEmpresa,cast(IP.NumPedido as int)NumPedido, ");
            sql.Append("IP.CodProduto,PD.DescricaoProduto,IP.QuantAtual Quantidade,");
            // No invoice item is joined here, so IdItem is 0.
            sql.Append("cast(0 as bigint)IdItem ");
            sql.Append("from DETNEW..PedidoRetornos IP ");
            sql.Append("Inner Join DETNEW..Produto PD ");
            sql.Append("On IP.CodProduto = PD.CodProduto ");
            sql.Append("where IP.QuantAtual > 0 ");
            sql.Append("And IP.CodEmpresa = @1 ");
            sql.Append("And IP.CodProduto = @2 ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", codProduto));

            return Gerenciador.ListT<NfEntradaPedido>(cmd);
        }


        #endregion

        #region Metodos

        /// <summary>
        /// Builds one insert into NfEntradaPedido per row, with all inserts sharing the same SQL
        /// text. Quantidade takes QuantNF, the settled amount, and not the row's Quantidade, which
        /// the pending queries fill with the open quantity. With executeCommand false nothing runs
        /// here and the commands only go back to the caller, as GravarNota uses it. An empty list
        /// yields an empty command list.
        /// </summary>
        public static List<IDbCommand> SetGravarHistorico(List<NfEntradaPedido> lstPedidos, bool executeCommand = true)
        {
            var xSql = new StringBuilder();
            xSql.Append("Insert into DETNEW..NfEntradaPedido ");
            xSql.Append("(NumLanc,CodEmpresa,ChaveNfe,NumNF, ");
            xSql.Append("NumPedido, CodProduto, Quantidade,Preco,Desconto ) ");
            xSql.Append("Values(@1,@2,@3,@4,@5,@6,@7,@8,@9) ");

            List<IDbCommand> lstCommands = new List<IDbCommand>();
            foreach (NfEntradaPedido pedido in lstPedidos)
            {
                // A new command per row keeps each row's parameter values separate.
                IDbCommand commandPed = DbHelper.CriarComando(xSql.ToString(), 120, CommandType.Text);
                commandPed.AddParametros("@1", pedido.NumLanc);
                commandPed.AddParametros("@2", pedido.CodEmpresa);
                commandPed.AddParametros("@3", pedido.ChaveNfe);
                commandPed.AddParametros("@4", pedido.NumNF);
                commandPed.AddParametros("@5", pedido.NumPedido);
                commandPed.AddParametros("@6", pedido.CodProduto);
                commandPed.AddParametros("@7", pedido.QuantNF);
                commandPed.AddParametros("@8", pedido.Preco);
                commandPed.AddParametros("@9", pedido.Desconto);

                lstCommands.Add(commandPed);

            }
            // Runs the commands right away, replicated to the origin and to the store numbered
            // GerenciadorStatico.NumeroLoja.
            if (executeCommand)
            {
                var dbHelper = new DbHelper();
                dbHelper.ExecuteNonQueryListaComandos(lstCommands, eTipoReplicacao.Origem_E_Loja, new[]{GerenciadorStatico.NumeroLoja});
            }
            return lstCommands;
        }

        /// <summary>
        /// Sets each order line's QuantAtual to the row's Saldo, matched by company, order number
        /// and product. Rows with QuantNF of 0 or below get no command, so lines the invoice does
        /// not settle keep their open quantity. For example, a line open for 10 that receives
        /// QuantNF 4 is left with 6 open only if the caller set Saldo to 6.
        /// </summary>
        public static List<IDbCommand> SetAtualizarSaldoPedidos(List<NfEntradaPedido> lstPedidos,bool executeCommand = true)
        {
            var xSql = new StringBuilder();
            xSql.Append("Update DETNEW..PedidoRetornos Set ");
            xSql.Append("QuantAtual = @1 ");
            xSql.Append("Where CodEmpresa = @2 ");
            xSql.Append("And NumPedido = @3 ");
            xSql.Append("And CodProduto = @4 ");
            List<IDbCommand> lstCommands = new List<IDbCommand>();

            foreach (var ped in lstPedidos.Where(l => l.QuantNF > 0).ToList())
            {
                IDbCommand commandPed = DbHelper.CriarComando(xSql.ToString(), 120, System.Data.CommandType.Text);
                commandPed.AddParametros("@1", ped.Saldo);
                commandPed.AddParametros("@2", ped.CodEmpresa);
                commandPed.AddParametros("@3", ped.NumPedido);
                commandPed.AddParametros("@4", ped.CodProduto);
                lstCommands.Add(commandPed);

            }

            if (executeCommand)
            {
                var dbHelper = new DbHelper();
                dbHelper.ExecuteNonQueryListaComandos(lstCommands, eTipoReplicacao.Origem_E_Loja,
                    new[] {GerenciadorStatico.NumeroLoja});
            }
            return lstCommands;
        }

        #region CRIAR ALTERACOES PRODUTO
        #region INSERIR HISTORICO DE PREÇOS
        /// <summary>
        /// Reads the new value from the property of preco named by campo, using reflection. Reads
        /// the old value from the produtos row with the same CodProduto, in the column of the same
        /// name. The table must contain that product and that column, because First throws when no
        /// row matches.
        /// </summary>
        private static void InserirHistoricoAlteracaoPreco(List<AlteracoesProd> lista, NfEntradaCab nfCab, DataTable produtos, ProdPreco preco, string campo)
        {
            PropertyInfo fieldPreco = preco.GetType().GetProperty(campo);
            float valorAlterado = Convert.ToSingle(fieldPreco.GetValue(preco));
            float valorAntigo = produtos.Rows.OfType<DataRow>().ToList().Where(l => l["CodProduto"].ToInt64() == preco.CodProduto).First()[campo].ToFloat();

            InserirHistoricoAlteracaoPreco(lista, nfCab, preco, campo, valorAntigo, valorAlterado);
        }

        /// <summary>
        /// Appends one change record with today's date (passed through a dd/MM/yyyy string), the
        /// current time, status F and user ADM. Both values are written with two decimals in the
        /// current culture, so 12.5 becomes 12.50.
        /// </summary>
        private static void InserirHistoricoAlteracaoPreco(List<AlteracoesProd> lista, NfEntradaCab nfCab, ProdPreco preco, string campo, float valorAntigo, float novoValor)
        {
            lista.Add(new AlteracoesProd
            {
                CodEmpresa = nfCab.CodEmpresa,
                CodProduto = preco.CodProduto,
                DataAlt = DateTime.Now.ToString("dd/MM/yyyy").ToDateTime(),
                DescCampo = campo,
                HoraAlt = DateTime.Now.ToString("HH:mm:ss"),
                NumLanc = nfCab.NumLanc,
                NumNF = nfCab.NumNF,
                Status = "F",
                UsuarioAlt = "ADM",
                ValorAntigo = valorAntigo.ToString("0.00"),
                ValorNovo = novoValor.ToString("0.00")
            });
        }
        #endregion

        #endregion
        /// <summary>
        /// Posts an incoming invoice in two batches. lstCommands gathers the status, stock, last
        /// entry date, boleto, order and freight payable commands, and runs replicated to the
        /// origin and the invoice's company. lstCommandsEspecificos gathers the price updates and
        /// their change history, and runs afterwards as Loja_Especifico. Any exception raised while
        /// building either batch, such as the pricing error below, stops the method before anything
        /// is executed.
        /// </summary>
        public static void GravarNota(NfEntradaCab nfCab, List<NfEntradaItens> nfItens, NfEntradaBoletoCab boletoCab, List<NfEntradaBoletoItens> boletoItens,List<NfEntradaPedido> pedidos, decimal valorFrete)
        {
            // Only the company's CodZona is kept. BuscaEmpZona turns it into that zone's
            // companies, and ToStringIn formats them for the in(...) filters of the price updates.
            var empresa = EmpresaNf.GetFindEmpresa(nfCab.CodEmpresa).CodZona;
            var temZonas = ZonaPreco.TemZonas();
            var empresasZona = ZonaPreco.BuscaEmpZona(empresa).ToStringIn();

            var lstCommands = new List<IDbCommand>();
            var lstCommandsEspecificos = new List<IDbCommand>();

            lstCommands.Add(NfEntradaCab.UpdateStatusNF(nfCab, false));
            lstCommands.AddRange(NfEntradaItens.SetAtualizarEstoque(nfItens, false));
            lstCommands.AddRange(NfEntradaItens.SetAtualizarDtUltEntrada(nfItens));

            // A boleto header built only from the invoice keys. It is added only when
            // ExistBoletoCab finds none for them, so posting the same invoice again adds no second
            // header.
            var boleto = new NfEntradaBoletoCab()
            {
                ChaveNFE = nfCab.ChaveNFE,
                CodEmpresa = nfCab.CodEmpresa,
                NumLanc = nfCab.NumLanc,
                NumNF = nfCab.NumNF
            };

            if (!NfEntradaBoletoCab.ExistBoletoCab(boleto))
                lstCommands.Add(NfEntradaBoletoCab.AddBoletoCab(boleto, false));

            if (boletoItens.Count > 0)
                lstCommands.AddRange(NfEntradaBoletoItens.AddListBoleto(boletoItens, false));

            // Order balances and history are written only when there are order rows. The QuantNF
            // filter applies only to the balance update, so SetGravarHistorico also inserts
            // history for rows with QuantNF 0.
            if (pedidos.Count > 0)
            {
                lstCommands.AddRange(SetAtualizarSaldoPedidos(pedidos, false));
                lstCommands.AddRange(SetGravarHistorico(pedidos, false));
            }

            #region Busca de produtos relacionados a nota
            var xItemNF = string.Empty;

            var sqlUpt = new StringBuilder();

            List<AlteracoesProd> listaAlteracao = new List<AlteracoesProd>();

            int x = 0;
            int y = 0;
            // The setting is wrapped in commas so that Contains matches whole codes. With the
            // setting '12,40', supplier 4 looks for ',4,' in ',12,40,' and fails, while supplier
            // 40 matches.
            var excludeFornecedor = $",{ConfiguracaoGeral.W_EXCLFORNECEPRECIFICACAO},";
            var atualizarPrecosFornecedor = false;

            List<ProdPreco> precosPromocionais = new List<ProdPreco>();
            List<ProdPreco> precosRevenda = new List<ProdPreco>();
            List<ProdPreco> precosEspecificos = new List<ProdPreco>();
            DataTable produtos = new DataTable();

            // For an excluded supplier no price data is loaded and the three price lists stay
            // empty. The flag then skips the base price update, and the empty resale list skips
            // the promotional one. Otherwise GetAltPrecosItensNfe returns the current product
            // price table and fills the promotional, resale and specific lists.
            if (excludeFornecedor.Contains($",{nfCab.CodPessoa},"))
                atualizarPrecosFornecedor = true;
            else
                produtos = NfEntradaItens.GetAltPrecosItensNfe(nfCab, valorFrete, out precosPromocionais, out precosRevenda, out precosEspecificos);

            // grupoPrecos holds products that belong to price groups. Every loop below reads each
            // entry's CodEmpresa as the group key, not as a company.
            var grupoPrecos = NfEntradaItens.GetGrupoPrecoItensNfe(nfCab, null);

            #region ATUALIZACAO DE PRECOS
            // Builds a single UPDATE with FROM, JOIN and VALUES across all kept invoice items. The
            // new PrecoMaximo is the larger of the new maximum and the new sale price when the new
            // maximum is positive. Otherwise it is the larger of the stored maximum and the new
            // sale price. For example, a new maximum of 0, a stored maximum of 30 and a sale price
            // of 25 give 30.
            if (ConfiguracaoGeral.W_ALTERAPRECOSBASE != "1" && !atualizarPrecosFornecedor)
            {
                x = 0;
                sqlUpt = new StringBuilder();
                sqlUpt.Append("UPDATE PP SET ");
                sqlUpt.Append("PP.PrecoFabrica = Tmp.PrecoFabrica, ");
                sqlUpt.Append("PP.PrecoCusto = Tmp.PrecoCusto, ");
                sqlUpt.Append("PP.PrecoMaximo = ");
                sqlUpt.Append("CASE ");
                sqlUpt.Append("  WHEN Tmp.PrecoMaximo > 0 THEN CASE WHEN Tmp.PrecoMaximo > Tmp.PrecoVenda THEN Tmp.PrecoMaximo ELSE Tmp.PrecoVenda END");
                sqlUpt.Append("  ELSE CASE WHEN PP.PrecoMaximo > Tmp.PrecoVenda THEN PP.PrecoMaximo ELSE Tmp.PrecoVenda END ");
                sqlUpt.Append("END, ");
                sqlUpt.Append("PP.UltFrete = Tmp.UltFrete, ");
                sqlUpt.Append("PP.UltIpi = Tmp.UltIPI ");
                sqlUpt.Append("FROM soldarenNEW..ProdPreco PP ");
                sqlUpt.Append("JOIN ( ");
                sqlUpt.Append("VALUES ");

                // A separate list, so RemoveAll below leaves nfItens untouched. The item objects
                // are shared, though, so the QuantPedido writes below also appear on the items in
                // nfItens.
                List<NfEntradaItens> lNfe = new List<NfEntradaItens>();
                lNfe.AddRange(nfItens);

                if (precosEspecificos.Count > 0)
                {
                    #region RETIRADA ITENS EM GRUPOS DE PRECO
                    // Stores each grouped product's group key in the matching invoice item's
                    // QuantPedido, so the next loop can compare it. Group products that are not on
                    // the invoice are skipped.
                    foreach (var precoProd in grupoPrecos)
                    {
                        var posItemNF = lNfe.FindIndex(b => b.CodProduto == precoProd.CodProduto);
                        if (posItemNF < 0)
                            continue;
                        lNfe[posItemNF].QuantPedido = precoProd.CodEmpresa;
                    }
                    #endregion

                    #region REMOVER ITENS DO GRUPO COM MULTIPLOS INCORRETO
                    // Drops invoice items whose group key equals a specific price's PPromMultiplo,
                    // except the product that specific price belongs to. That group is then priced
                    // only from that product, and its other members receive those prices through
                    // the group loop below.
                    foreach (var pAlterar in precosEspecificos)
                    {
                        lNfe.RemoveAll(b => b.QuantPedido == pAlterar.PPromMultiplo && grupoPrecos.Exists(g => g.CodProduto == b.CodProduto) && b.CodProduto != pAlterar.CodProduto);
                    }
                    #endregion
                }

                List<long> lstProducts = lNfe.Select(cp => cp.CodProduto).ToList();
                // Per-product flags keyed by Index (the product code). Valor1 decides whether the
                // factory price comes from the invoice, and Valor2 whether the maximum price may
                // come from it.
                List<Retorno5Chaves> lstPermiteAtualizarPrecos = ProdLoja.PermiteAtualizarPrecosMaximoFabrica(nfCab.CodEmpresa, lstProducts);

                foreach (var itemNF in lNfe)
                {
                    decimal precoBase;
                    decimal precoMaximo;
                    decimal precoFabrica = 0;
                    // Freight as a share of the invoice total. For example, freight 50 over a
                    // TotalNF of 1000 gives 0.05. Without freight the value is 0 and no division
                    // is done.
                    decimal fretePorItem = valorFrete > decimal.Zero
                        ? valorFrete / (decimal)nfCab.TotalNF
                        : 0;

                    // This multiplies the fraction by the item's TotalItem, which gives the item's
                    // share of the freight rounded to 2 places. Using the example above, an item
                    // totalling 200 gets 0.05 × 200 = 10.00.
                    decimal freteCalculado = Extension.RoundDecimal(fretePorItem * (decimal)itemNF.TotalItem, 2);//Use somente das casas decimais

                    var posProdRev = precosRevenda.FindIndex(b => b.CodProduto == itemNF.CodProduto);
                    // The product's current prices at the invoice company. They are the fallback
                    // for any price not taken from the invoice, and the old values recorded in the
                    // history.
                    ProdPreco bascPreco = ProdPreco.BuscarPrecoProdutoPorLoja(itemNF.CodProduto, nfCab.CodEmpresa);

                    // With Valor1 true, the factory price is ValorProd / Quantidade to 2 places;
                    // for example, 150 over 10 gives 15.00. Any exception while choosing the
                    // factory price is replaced by one that names the product as having incomplete
                    // pricing at the store.
                    try
                    {
                        precoFabrica =
                            Convert.ToBoolean(lstPermiteAtualizarPrecos.FirstOrDefault(o => o.Index.ToInt64() == itemNF.CodProduto).Valor1)
                            ? Extension.RoundDecimal((decimal)(itemNF.ValorProd / itemNF.Quantidade), 2)
                            : Extension.RoundDecimal(bascPreco.PrecoFabrica.ToDecimal(), 2);
                    }
                    catch
                    {
                        throw new Exception($"O PRODUTO {itemNF.CodProduto} | {itemNF.DescricaoProduto} ESTA COM INFORMAÇÕES INCOMPLETAS EM RELAÇÃO A SUA PRECIFICAÇÃO NA LOJA.");
                    }

                    // With PRECOHOSPITALAR set, cost is (ValorProd - ValorDesconto) / Quantidade,
                    // unrounded and without freight. Otherwise it is (TotalItem + freteCalculado)
                    // / Quantidade, rounded to 2 places. For example, TotalItem 200, freight share 10
                    // and Quantidade 10 give 21.00.
                    decimal precoCusto = ConfiguracaoGeral.PRECOHOSPITALAR.Length > 0
                          ? Convert.ToDecimal((itemNF.ValorProd - itemNF.ValorDesconto) / itemNF.Quantidade)
                          : Extension.RoundDecimal((((decimal)itemNF.TotalItem + freteCalculado)) / (decimal)itemNF.Quantidade, 2);//Somente valor total item + freteItem

                    // This flag lookup is outside the try, so its failures surface unchanged. A
                    // resale price for the product, when one exists, replaces the maximum computed
                    // from the invoice.
                    if (Convert.ToBoolean(lstPermiteAtualizarPrecos.FirstOrDefault(o => o.Index.ToInt64() == itemNF.CodProduto).Valor2))
                    {
                        // The invoice maximum price is divided by the whole number of sale units
                        // per invoice unit. For example, PrecoMaximo 120 with Quantidade 24 and
                        // QtdComer 2 gives 12 units, so 10.00. The int cast truncates, and a ratio
                        // below 1 keeps the stored maximum instead.
                        if (itemNF.PrecoMaximo > 0 && (int)(itemNF.Quantidade / itemNF.QtdComer) > 0)
                            precoMaximo = (decimal)(itemNF.PrecoMaximo / (int)(itemNF.Quantidade / itemNF.QtdComer));
                        else
                            precoMaximo = bascPreco.PrecoMaximo.ToDecimal();

                        posProdRev = precosRevenda.FindIndex(b => b.CodProduto == itemNF.CodProduto);

                        if (posProdRev >= 0)
                            precoMaximo = Convert.ToDecimal(precosRevenda[posProdRev].PrecoMaximo);
                    }
                    else
                    {
                        precoMaximo = bascPreco.PrecoMaximo.ToDecimal();
                    }

                    // The sale price comes from the specific list when it has the product, and
                    // from the store price otherwise. The maximum is then raised to at least the
                    // sale price; for example, a maximum of 18 and a sale price of 20 give 20.
                    posProdRev = precosEspecificos.FindIndex(b => b.CodProduto == itemNF.CodProduto);
                    decimal precoVenda = Convert.ToDecimal(posProdRev >= 0 ? precosEspecificos[posProdRev].PrecoVenda : bascPreco.PrecoVenda);

                    if (precoMaximo < precoVenda)
                        precoMaximo = precoVenda;

                    // Each item tuple ends in ',' except the last item's, which ends in ' '. A
                    // group member tuple starts with ',' after the last item and with ' '
                    // otherwise, and then takes the item's ending. For items A and B, where A has
                    // member G, this gives '(A), (G),(B) '. Values are written into the SQL text
                    // with Function.NumberFormat, not passed as parameters.
                    x++;
                    xItemNF = x < lNfe.Count ? "," : " ";
                    sqlUpt.Append("(");
                    sqlUpt.Append(itemNF.CodProduto.ToString() + ",");
                    sqlUpt.Append(precoFabrica.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(precoCusto.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(precoMaximo.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(precoVenda.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(itemNF.IpiValor.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(freteCalculado.ToString(Function.NumberFormat));
                    sqlUpt.Append(")" + xItemNF);

                    // Every other product in the item's group gets the same prices. For those
                    // members, a change is detected against the member's own stored price, but the
                    // old value recorded is the invoice product's store price.
                    y = grupoPrecos.FindIndex(b => b.CodProduto == itemNF.CodProduto);

                    if (y >= 0)
                    {
                        int codEmpresa = grupoPrecos[y].CodEmpresa;
                        List<ProdPreco> atualizar = grupoPrecos.FindAll(b => b.CodEmpresa == codEmpresa && b.CodProduto != itemNF.CodProduto);

                        foreach (ProdPreco uptPreco in atualizar)
                        {
                            sqlUpt.Append((xItemNF == " " ? "," : " ") + "(");
                            sqlUpt.Append(uptPreco.CodProduto.ToString() + ",");
                            sqlUpt.Append(precoFabrica.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(precoCusto.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(precoMaximo.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(precoVenda.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(itemNF.IpiValor.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(freteCalculado.ToString(Function.NumberFormat));
                            sqlUpt.Append(")" + xItemNF);

                            if (precoFabrica > 0 && (decimal)uptPreco.PrecoFabrica != precoFabrica)
                                listaAlteracao.Add(AlteracoesProd.RetornaClasse(nfCab.CodEmpresa, uptPreco.CodProduto, "PrecoFabrica", nfCab.NumLanc, nfCab.NumNF, bascPreco.PrecoFabrica.ToString("0.00"), precoFabrica.ToString("0.00"), "", -1));
                            if (precoCusto > 0 && (decimal)uptPreco.PrecoCusto != precoCusto)
                                listaAlteracao.Add(AlteracoesProd.RetornaClasse(nfCab.CodEmpresa, uptPreco.CodProduto, "PrecoCusto", nfCab.NumLanc, nfCab.NumNF, bascPreco.PrecoCusto.ToString("0.00"), precoCusto.ToString("0.00"), "", -1));
                            if (precoMaximo > 0 && (decimal)uptPreco.PrecoMaximo != precoMaximo)
                                listaAlteracao.Add(AlteracoesProd.RetornaClasse(nfCab.CodEmpresa, uptPreco.CodProduto, "PrecoMaximo", nfCab.NumLanc, nfCab.NumNF, bascPreco.PrecoMaximo.ToString("0.00"), precoMaximo.ToString("0.00"), "", -1));
                        }
                    }
                    #region GERAR HISTORICO DE ALTERACOES
                    // History for the invoice product itself. A field is recorded only when its
                    // new value is positive and differs from the store price; for example, a cost
                    // of 21.00 against a stored 20.00 records 20.00 to 21.00.
                    if (precoFabrica > 0 && (decimal)bascPreco.PrecoFabrica != precoFabrica)
                        InserirHistoricoAlteracaoPreco(listaAlteracao, nfCab, bascPreco, "PrecoFabrica", bascPreco.PrecoFabrica, precoFabrica.ToFloat());
                    if (precoCusto > 0 && (decimal)bascPreco.PrecoCusto != precoCusto)
                        InserirHistoricoAlteracaoPreco(listaAlteracao, nfCab, bascPreco, "PrecoCusto", bascPreco.PrecoCusto, precoCusto.ToFloat());
                    if (precoMaximo > 0 && (decimal)bascPreco.PrecoMaximo != precoMaximo)
                        InserirHistoricoAlteracaoPreco(listaAlteracao, nfCab, bascPreco, "PrecoMaximo", bascPreco.PrecoMaximo, precoMaximo.ToFloat());
                    #endregion
                }

                // Closes the VALUES list and names its columns in the order each tuple was
                // written.
                sqlUpt.Append(") Tmp (CodProduto, PrecoFabrica, PrecoCusto, PrecoMaximo, PrecoVenda, UltIpi, UltFrete) ");
                sqlUpt.Append("ON PP.CodProduto = Tmp.CodProduto ");

                // With zones, only stores in the invoice company's zone are updated. Without
                // zones, the product's price rows at every store are updated.
                if (temZonas)
                    sqlUpt.Append("WHERE PP.CodEmpresa in(" + empresasZona + ") ");

                lstCommandsEspecificos.Add(DbHelper.CriarComando(sqlUpt.ToString(), 120, CommandType.Text));
            }
            #endregion

            #region ALTERAR PRECO PROMOCIONAL
            // Resale prices of other products that share a specific price's PPromMultiplo are
            // removed. That group therefore keeps only the specific product's entry.
            if (precosEspecificos.Count > 0)
            {
                #region REMOVER ITENS PERTENCENTES A OUTROS GRUPOS
                foreach (var pAlterar in precosEspecificos)
                {
                    precosRevenda.RemoveAll(b => b.PPromMultiplo == pAlterar.PPromMultiplo && b.CodProduto != pAlterar.CodProduto);
                }
                #endregion
            }

            // Runs whenever resale prices remain, whatever W_ALTERAPRECOSBASE holds. Tuple
            // separators follow the same rules as the base price update.
            if (precosRevenda.Count > 0)
            {
                x = 0;
                xItemNF = string.Empty;
                sqlUpt = new StringBuilder();
                sqlUpt.Append("UPDATE PP SET ");
                // Each of the four sale prices is multiplied by the store's Overprice and capped
                // at the row's current PrecoMaximo. The inner joins limit the update to stores
                // whose ProdLoja pricing code matches a ProdPrecificacaoSoldaren row.
                sqlUpt.Append("PP.PrecoVenda  = CASE WHEN Tmp.PrecoVenda  * PD.Overprice > PP.PrecoMaximo THEN PP.PrecoMaximo ELSE Tmp.PrecoVenda  * PD.Overprice END, ");
                sqlUpt.Append("PP.PrecoVenda2 = CASE WHEN Tmp.PrecoVenda2 * PD.Overprice > PP.PrecoMaximo THEN PP.PrecoMaximo ELSE Tmp.PrecoVenda2 * PD.Overprice END, ");
                sqlUpt.Append("PP.PrecoVenda3 = CASE WHEN Tmp.PrecoVenda3 * PD.Overprice > PP.PrecoMaximo THEN PP.PrecoMaximo ELSE Tmp.PrecoVenda3 * PD.Overprice END, ");
                sqlUpt.Append("PP.PrecoVenda4 = CASE WHEN Tmp.PrecoVenda4 * PD.Overprice > PP.PrecoMaximo THEN PP.PrecoMaximo ELSE Tmp.PrecoVenda4 * PD.Overprice END ");
                sqlUpt.Append("FROM soldarenNEW..ProdPreco PP ");
                sqlUpt.Append("JOIN ( ");
                sqlUpt.Append("VALUES ");

                foreach (var preco in precosRevenda)
                {
                    x++;
                    xItemNF = x < precosRevenda.Count ? "," : " ";
                    sqlUpt.Append("(");
                    sqlUpt.Append(preco.CodProduto.ToString() + ",");
                    sqlUpt.Append(preco.PrecoVenda.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(preco.PrecoVenda2.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(preco.PrecoVenda3.ToString(Function.NumberFormat) + ",");
                    sqlUpt.Append(preco.PrecoVenda4.ToString(Function.NumberFormat));
                    sqlUpt.Append(")" + xItemNF);

                    y = grupoPrecos.FindIndex(b => b.CodProduto == preco.CodProduto);

                    if (y >= 0)
                    {
                        int codGrupo = grupoPrecos[y].CodEmpresa;
                        List<ProdPreco> atualizar = grupoPrecos.FindAll(b => b.CodEmpresa == codGrupo && b.CodProduto != preco.CodProduto);

                        foreach (ProdPreco uptPreco in atualizar)
                        {
                            sqlUpt.Append((xItemNF == " " ? "," : " ") + "(");
                            sqlUpt.Append(uptPreco.CodProduto.ToString() + ",");
                            sqlUpt.Append(preco.PrecoVenda.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(preco.PrecoVenda2.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(preco.PrecoVenda3.ToString(Function.NumberFormat) + ",");
                            sqlUpt.Append(preco.PrecoVenda4.ToString(Function.NumberFormat));
                            sqlUpt.Append(")" + xItemNF);
                            listaAlteracao.Add(AlteracoesProd.RetornaClasse(nfCab.CodEmpresa, uptPreco.CodProduto,
                                "PrecoVenda", nfCab.NumLanc, nfCab.NumNF, uptPreco.PrecoVenda.ToString("0.00"),
                                preco.PrecoVenda.ToString("0.00"), "", -1));
                        }
                    }
                    #region GERAR HISTORICO DE ALTERACOES

                    // PrecoVenda is always recorded, and PrecoPromocao only when it is positive,
                    // even if the value did not change. Old values come from the produtos table,
                    // which must contain the product.
                    InserirHistoricoAlteracaoPreco(listaAlteracao, nfCab, produtos, preco, "PrecoVenda");
                    if (preco.PrecoPromocao > 0)
                        InserirHistoricoAlteracaoPreco(listaAlteracao, nfCab, produtos, preco, "PrecoPromocao");

                    #endregion
                }

                sqlUpt.Append(") Tmp (CodProduto, PrecoVenda, PrecoVenda2, PrecoVenda3, PrecoVenda4) ");
                sqlUpt.Append("ON PP.CodProduto = Tmp.CodProduto ");
                sqlUpt.Append("INNER JOIN ProdPrecificacaoSoldaren PD ON PD.CodEmpresa = PP.CodEmpresa ");
                sqlUpt.Append("INNER JOIN ProdLoja PL ON PD.CodEmpresa = PL.CodEmpresa AND PD.CodPrecificacao = PL.CodPrecificacao");
                sqlUpt.Append(" AND PL.CodProduto = PP.CodProduto AND PL.CodEmpresa = PP.CodEmpresa ");

                if (temZonas)
                    sqlUpt.Append("WHERE PP.CodEmpresa in(" + empresasZona + ") ");

                lstCommandsEspecificos.Add(DbHelper.CriarComando(sqlUpt.ToString(), 120, CommandType.Text));
            }
            #endregion

            // GerarListaComandos turns the collected change records into commands that run with
            // the price batch.
            if (listaAlteracao.Count > 0)
            {
                lstCommandsEspecificos.AddRange(listaAlteracao.GerarListaComandos());
            }
            #endregion
            #region Insert Valor Frete
            // A freight payable is created only when there is freight and the invoice's transport
            // record gives a positive carrier code. It is a single installment due 30 days after
            // the launch date, with cost center 101 and total and net both equal to the freight.
            var codFOrnecedorTransportadora = NFEntradaTransporte.FindCodPessoa(nfCab.ChaveNFE);
            if (valorFrete > decimal.Zero && codFOrnecedorTransportadora > 0)
            {
                var xParcFrete = new Financeiro.ContasAPagar()
                {
                    Acrescimos = decimal.Zero,
                    CentroCusto = 101,
                    ChaveNFE = nfCab.ChaveNFE,
                    CodEmpresa = nfCab.CodEmpresa,
                    CodFornecedor = codFOrnecedorTransportadora,
                    DataCompensacao = null,
                    DataLancamento = nfCab.DataLanc,
                    DataVencimento = nfCab.DataLanc.AddDays(30),
                    Desconto = decimal.Zero,
                    NumArquivo = 0,
                    NumeroDuplicata = nfCab.NumNF,
                    NumeroLanc = Financeiro.ContasAPagar.ProxNumLanc(),
                    NumParc = 1,
                    Status = "F",
                    Tipo = 0,
                    TipoNota = nfCab.TipoNF,
                    ValorLiquido = valorFrete,
                    ValorTotal = valorFrete
                };
                lstCommands.Add(NFEntradaTransporte.UpdateValorFrete(valorFrete, nfCab.ChaveNFE));
                lstCommands.Add(xParcFrete.GerarComando());
            }
            #endregion
            // The general batch runs first. If it throws, the price commands are not executed.
            var dbHelper = new DbHelper();

            dbHelper.ExecuteNonQueryListaComandos(lstCommands, eTipoReplicacao.Origem_E_Loja, new[] { nfCab.CodEmpresa });
            // Skipped when pricing produced nothing, for example for an excluded supplier.
            if (lstCommandsEspecificos.Count > 0)
            {
                dbHelper.ExecuteNonQueryListaComandos(lstCommandsEspecificos, eTipoReplicacao.Loja_Especifico); //NÃO PASSAR O PARAMETRO WHERE 
            }
        }

        #endregion
    }
}
