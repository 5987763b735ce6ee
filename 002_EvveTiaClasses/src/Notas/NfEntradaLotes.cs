/*
 * Reads and writes lot rows for incoming and outgoing invoice items. Writes to the incoming lot
 * table build parameterized commands with DbHelper and run them with replication to the current
 * store number. Reads go through DAL commands and are mapped by Gerenciador.ListT or
 * DbHelper.GetListaObjetos. GravarLotesSngpc runs a fixed chain for one invoice key: it loads the
 * controlled-medicine lots, inserts one SNGPC..Notas header, then adds movement rows and adds to
 * or creates stock rows. Outgoing lots are attached to their invoice items by MontaLotesItensNFE,
 * and BuscandoLotesItem reads the positive SNGPC stock of one product.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa;
using DalviZa.Db;

namespace EvveTia.Classes.Notas
{
    /// <summary>
    /// One lot of an incoming invoice item. The properties marked NAO_MAPEADA carry values that the
    /// queries below select from Produto (description and medicine flags) and from NfEntradaCab
    /// (CodPessoa, DataLanc).
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NfEntradaProdLotes : NFBaseItensLote
    {
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string MedControlado { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string MedAntibiotico { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public long CodPessoa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public DateTime DataLanc { get; set; }

        /// <summary>
        /// Ok has no NAO_MAPEADA mark. GetLotesProdutoNF selects it as L.Ok and UpdateLoteProdNF
        /// writes it back.
        /// </summary>
        public bool Ok { get; set; }

        /// <summary>
        /// Removes every lot of the invoice that matches all four header fields together: launch
        /// number, company, access key and invoice number.
        /// </summary>
        public static void DeleteLotesProdNF(NfEntradaCab nfCab)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Delete From SoldarenNEW..NfEntradaProdLotes ");
            Sql.Append("Where NumLanc = @1 ");
            Sql.Append("And CodEmpresa = @2 ");
            Sql.Append("And ChaveNFE = @3 ");
            Sql.Append("And NumNF = @4 ");

            var objCommand = DbHelper.CriarComando(Sql.ToString());
            objCommand.AddParametros("@1", nfCab.NumLanc);
            objCommand.AddParametros("@2", nfCab.CodEmpresa);
            objCommand.AddParametros("@3", nfCab.ChaveNFE);
            objCommand.AddParametros("@4", nfCab.NumNF);
            var replicacaoBanco = new DbHelper();
            // The delete is run through DbHelper with Replica_SQL and the current store number, so
            // it is replicated like the other writes in this class.
            replicacaoBanco.ExecuteNonQuery(objCommand, eTipoReplicacao.Replica_SQL, new[] { GerenciadorStatico.NumeroLoja });
        }
        /// <summary>
        /// The row is located by numLoteAntigo rather than by loteProduto.NumLote, because NumLote
        /// may be the new value being written. numLoteAntigo is compared exactly as given.
        /// </summary>
        public static void UpdateLoteProdNF(NfEntradaProdLotes loteProduto, string numLoteAntigo)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Update SoldarenNEW..NfEntradaProdLotes Set ");
            Sql.Append("QuantLote = @QuantLote, ");
            Sql.Append("DataValidade = @DataValidade, ");
            Sql.Append("NumLote = @NumLote, ");
            Sql.Append("Ok = @Ok, ");
            Sql.Append("CodProdAnvisa = @CodProdAnvisa ");
            Sql.Append("Where NumLanc = @NumLanc ");
            Sql.Append("And CodEmpresa = @CodEmpresa ");
            Sql.Append("And CodProduto = @CodProduto ");
            Sql.Append("And SeqItem = @SeqItem ");
            Sql.Append("And NumLote = @numLoteAntigo ");

            var objCommand = DbHelper.CriarComando(Sql.ToString());

            objCommand.AddParametros("@QuantLote", loteProduto.QuantLote);
            objCommand.AddParametros("@DataValidade", loteProduto.DataValidade);
            // The lot number is stored in upper case, so NumLote must be non-null here. The SNGPC
            // inserts below uppercase it the same way.
            objCommand.AddParametros("@NumLote", loteProduto.NumLote.ToUpper());
            objCommand.AddParametros("@Ok", loteProduto.Ok);
            objCommand.AddParametros("@NumLanc", loteProduto.NumLanc);
            objCommand.AddParametros("@CodEmpresa", loteProduto.CodEmpresa);
            objCommand.AddParametros("@CodProduto", loteProduto.CodProduto);
            objCommand.AddParametros("@SeqItem", loteProduto.SeqItem);
            objCommand.AddParametros("@numLoteAntigo", numLoteAntigo);
            objCommand.AddParametros("@CodProdAnvisa", loteProduto.CodProdAnvisa);

            var replicacaoBanco = new DbHelper();
            replicacaoBanco.ExecuteNonQuery(objCommand, eTipoReplicacao.Replica_SQL, new[] { GerenciadorStatico.NumeroLoja });
        }
        /// <summary>
        /// Switches the lots of one launch and company from codProdAnterior to the new product code
        /// and barcode. SeqItem is not in the filter, so every lot row of the old product in that
        /// launch changes.
        /// </summary>
        public static void UpdateCodProdutoNfEntradaProdLote(NfEntradaProdLotes loteProduto, long codProdAnterior)
        {
            var sql = new System.Text.StringBuilder();
            sql.Append("Update SoldarenNEW..NfEntradaProdLotes Set ");
            sql.Append("CodProduto = @CodProduto, ");
            sql.Append("CodBarra = @CodBarra ");
            sql.Append("Where NumLanc = @NumLanc ");
            sql.Append("And CodEmpresa = @CodEmpresa ");
            sql.Append("And CodProduto = @CodProdutoAnt ");
            var command = DbHelper.CriarComando(sql.ToString());
            command.AddParametros("@NumLanc", loteProduto.NumLanc);
            command.AddParametros("@CodEmpresa", loteProduto.CodEmpresa);
            command.AddParametros("@CodProduto", loteProduto.CodProduto);
            command.AddParametros("@CodBarra", loteProduto.CodBarra);
            command.AddParametros("@CodProdutoAnt", codProdAnterior);
            var replicacaoBanco = new DbHelper();
            replicacaoBanco.ExecuteNonQuery(command, eTipoReplicacao.Replica_SQL, new[] { GerenciadorStatico.NumeroLoja });
        }
        /// <summary>
        /// Adds up QuantLote over the rows that match launch, company, product, item sequence and
        /// lot number. It reads through DAL and does not replicate.
        /// </summary>
        public static int TotalQuantLote(NfEntradaProdLotes loteProduto)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Select Sum(QuantLote)  ");
            Sql.Append("From SoldarenNEW..NfEntradaProdLotes  ");
            Sql.Append("Where NumLanc = @NumLanc ");
            Sql.Append("And CodEmpresa = @CodEmpresa ");
            Sql.Append("And CodProduto = @CodProduto ");
            Sql.Append("And SeqItem = @SeqItem ");
            Sql.Append("And NumLote = @NumLote");

            var objCommand = DAL.ObjectCommand();
            objCommand.CommandText = Sql.ToString();
            objCommand.Parameters.Add(DAL.ObjectParameter("@NumLanc", loteProduto.NumLanc));
            objCommand.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", loteProduto.CodEmpresa));
            objCommand.Parameters.Add(DAL.ObjectParameter("@CodProduto", loteProduto.CodProduto));
            objCommand.Parameters.Add(DAL.ObjectParameter("@SeqItem", loteProduto.SeqItem));
            objCommand.Parameters.Add(DAL.ObjectParameter("@NumLote", loteProduto.NumLote));
            var result = DAL.ExecuteScalar(objCommand);
            // SUM yields NULL when no row matches, and that comes back as DBNull, so it is mapped
            // to 0. For example, two matching rows of 4 and 6 return 10.
            return result == DBNull.Value ? 0 : Convert.ToInt32(result);
        }
        /// <summary>
        /// Lists the lots of one launch with the product description and flags. The join to
        /// NfEntradaItens matches on launch, company and product but not SeqItem, so a product on
        /// several items would repeat lot rows; DISTINCT collapses identical rows.
        /// </summary>
        public static List<NfEntradaProdLotes> GetLotesProdutoNF(long numLanc, int codEmpresa)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Select distinct L.SeqItem,L.NumLanc,L.CodEmpresa,L.ChaveNFE, ");
            Sql.Append("L.NumNF,L.CodProdFornec,L.CodProduto, ");
            Sql.Append("L.CodBarra,L.NumLote,L.QuantLote, L.CodProdAnvisa, ");
            Sql.Append("L.DataValidade,L.DataFabr, ");
            Sql.Append("P.DescricaoProduto,P.MedControlado, ");
            Sql.Append("P.MedAntibiotico,L.Ok ");
            Sql.Append("From NfEntradaProdLotes L ");
            Sql.Append("Inner join NfEntradaItens N ");
            Sql.Append("On L.NumLanc = N.NumLanc ");
            Sql.Append("And L.CodEmpresa = N.CodEmpresa ");
            Sql.Append("And L.CodProduto = N.CodProduto ");
            Sql.Append("Inner Join Produto P ");
            Sql.Append("On L.CodProduto = P.CodProduto ");
            Sql.Append("Where L.NumLanc = @1 ");
            Sql.Append("And L.CodEmpresa = @2 ");

            var objCommand = DAL.ObjectCommand();
            objCommand.CommandText = Sql.ToString();
            objCommand.Parameters.Add(DAL.ObjectParameter("@1", numLanc));
            objCommand.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));

            return Gerenciador.ListT<NfEntradaProdLotes>(objCommand);
        }

        /// <summary>
        /// Groups lots by product and expiry date and sums QuantLote within each group, dropping
        /// lot number and item sequence. For example, two joined rows of the same product and
        /// expiry with 3 and 5 units become one row with QuantLote 8. It maps through
        /// DbHelper.GetListaObjetos instead of Gerenciador.ListT.
        /// </summary>
        public static List<NfEntradaProdLotes> GetProdutoNFProxVencimento(long numLanc, int codEmpresa)
        {
            var sql = new System.Text.StringBuilder();
            sql.Append("Select L.NumLanc,L.CodEmpresa,L.ChaveNFE, ");
            sql.Append("L.NumNF, L.CodProduto, ");
            sql.Append("sum(L.QuantLote) as QuantLote, ");
            sql.Append("L.DataValidade, ");
            sql.Append("P.DescricaoProduto ");
            sql.Append("From NfEntradaProdLotes L ");
            sql.Append("Inner join NfEntradaItens N ");
            sql.Append("On L.NumLanc = N.NumLanc ");
            sql.Append("And L.CodEmpresa = N.CodEmpresa ");
            sql.Append("And L.CodProduto = N.CodProduto ");
            sql.Append("Inner Join Produto P ");
            sql.Append("On L.CodProduto = P.CodProduto ");
            sql.Append("Where L.NumLanc = @1 ");
            sql.Append("And L.CodEmpresa = @2 ");
            sql.Append("group by L.CodEmpresa, L.ChaveNFE,L.NumNF, ");
            sql.Append("L.CodProduto, L.DataValidade, ");
            sql.Append("P.DescricaoProduto, L.NumLanc ");

            var objCommand = DAL.ObjectCommand();
            objCommand.CommandText = sql.ToString();
            objCommand.Parameters.Add(DAL.ObjectParameter("@1", numLanc));
            objCommand.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));

            var helper = new DbHelper();

            return helper.GetListaObjetos<NfEntradaProdLotes>(objCommand);
        }

        /// <summary>
        /// Finds lots by access key rather than launch number, and keeps only products whose
        /// MedControlado is 'S'. The header join adds the supplier CodPessoa and DataLanc used when
        /// writing the SNGPC note. GravarLotesSngpc reads its lots from here.
        /// </summary>
        public static List<NfEntradaProdLotes> GetLotesProdutoNF(string chaveNfe, int codEmpresa)
        {
            var Sql = new System.Text.StringBuilder();
            Sql.Append(@"Select distinct
                              cab.CodPessoa
                            , cab.DataLanc
                            , L.SeqItem
                            , L.NumLanc
                            , L.CodEmpresa
                            , L.ChaveNFE
                            , L.NumNF
                            , L.CodProdFornec
                            , L.CodProduto
                            , L.CodBarra
                            , L.NumLote
                            , L.QuantLote
                            , L.DataValidade
                            , L.DataFabr
                            , P.DescricaoProduto
                            , P.MedControlado
                            , P.MedAntibiotico
                            , L.Ok
                            , L.CodProdAnvisa
                            From
                              NfEntradaProdLotes L
                              Inner join
                                NfEntradaItens N
                                On
                                  L.NumLanc        = N.NumLanc
                                  And L.CodEmpresa = N.CodEmpresa
                                  And L.CodProduto = N.CodProduto
                              Inner Join
                                Produto P
                                On
                                  L.CodProduto = P.CodProduto
                              inner join
                                DETNEW..NfEntradaCab cab
                                on
                                  cab.CodEmpresa = L.CodEmpresa
                                  and L.ChaveNfe = cab.ChaveNFE
                            Where
                              L.ChaveNFE          = @1
                              And L.CodEmpresa    = @2
                              and P.MedControlado = 'S'");

            var objCommand = DAL.ObjectCommand();
            objCommand.CommandText = Sql.ToString();
            objCommand.Parameters.Add(DAL.ObjectParameter("@1", chaveNfe));
            objCommand.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));
            return Gerenciador.ListT<NfEntradaProdLotes>(objCommand);
        }
        /// <summary>
        /// Writes the note, its movements and its stock for one access key and store, and returns
        /// true only when every step that runs succeeds.
        /// </summary>
        public static bool GravarLotesSngpc(string chaveNfe, int loja)
        {
            var lotes = GetLotesProdutoNF(chaveNfe, loja);

            // An invoice with no controlled lots has nothing to record and counts as success.
            if (lotes.Count <= 0) return true;

            // The note header's number, supplier and date are taken from the first lot.
            var id = InserirNotaSngpc(lotes.FirstOrDefault(), loja);

            // InserirNotaSngpc returns 0 when the key is already registered for this store.
            // Nothing further is written and the call reports false.
            if (id == 0)
            {
                return false;
            }

            // The && short-circuits, so stock rows are not touched when the movement batch fails.
            return InserirMovimentacoesSngpc(lotes, loja, id) && InserirProdutosEstoqueSngpc(lotes, loja);
        }

        /// <summary>
        /// Returns the new note id, or 0 when a note with this key already exists for the store.
        /// </summary>
        private static int InserirNotaSngpc(NfEntradaProdLotes lote, int loja)
        {
            var comandoConsulta = DbHelper.CriarComando("SELECT coalesce(Id_Not,0) from SNGPC..Notas where Chave_Not = @ChaveNFE AND Loja_Not =" + loja);
            comandoConsulta.AddParametros("@ChaveNFE", lote.ChaveNFE ?? string.Empty);
            // Prefixing "0" lets an absent or null result parse as 0. A found id such as "5"
            // becomes "05", which parses as 5.
            var id = Convert.ToInt32("0" + new DbHelper().ExecuteScalar(comandoConsulta)?.ToString());

            if (id > 0)
            {
                return 0;
            }

            // Ids are numbered per store as the current maximum plus one. A store with notes up to
            // 12 gets 13, and a store with none gets 1 through the coalesce.
            id = Convert.ToInt32("0" + new DbHelper().ExecuteScalar(DbHelper.CriarComando($"select coalesce(MAX(Id_Not),0) from SNGPC..Notas where Loja_Not =" + loja))?.ToString()) + 1;

            // DataLanc is passed as a parameter, so the stored date does not depend on the
            // process culture.
            var comandoInsercao = DbHelper.CriarComando($"INSERT INTO SNGPC..[Notas]([Loja_Not],[Id_Not],[Chave_Not],[Numero_Not],[Fornecedor_Not],[Data_Not],[TipoOper_Not]) VALUES ({loja}, {id}, @ChaveNFE, {lote.NumNF}, {lote.CodPessoa}, @DataLanc, {1})");
            // A null key is sent as an empty string, the same value the lookup above uses.
            comandoInsercao.AddParametros("@ChaveNFE", lote.ChaveNFE ?? string.Empty);
            comandoInsercao.AddParametros("@DataLanc", lote.DataLanc);
            // This write is replicated to the store passed in as loja, not to
            // GerenciadorStatico.NumeroLoja.
            new DbHelper().ExecuteNonQuery(comandoInsercao, eTipoReplicacao.Replica_SQL, new[] { loja });
            return id;
        }

        /// <summary>
        /// Sends all movements of the note as one batch command. Any exception is turned into
        /// false.
        /// </summary>
        private static bool InserirMovimentacoesSngpc(List<NfEntradaProdLotes> lotes, int loja, int id)
        {
            try
            {
                var command = DbHelper.CriarComando(string.Empty);
                var comandoSql = string.Empty;
                var indice = 0;
                foreach (var lote in lotes)
                {
                    indice++;
                    // Parameter names carry a per-lot index (@NumLote1, @NumLote2, ...) so that
                    // every lot's values can share one command without name clashes.
                    command.AddParametros($"@NumLote{indice}", lote.NumLote.ToUpper());
                    command.AddParametros($"@CodProdAnvisa{indice}", lote.CodProdAnvisa ?? string.Empty);
                    command.AddParametros($"@DataMov{indice}", DateTime.Today);
                    // Each statement adds a movement of Tipo_Mov 1 dated today. NumDocumento_Mov
                    // holds the note id, the quantity goes through ToInt32, and ID_Mov is one more
                    // than the table's current maximum across all stores.
                    comandoSql += $"INSERT INTO sngpc..[Movimentacoes]([Loja_Mov],[Tipo_Mov],[Data_Mov],[NumDocumento_Mov],[CodProd_Mov],[Lote_Mov],[Quantidade_Mov],[Status_Mov],[AConfirm_Mov],[ID_Mov],[Obs_Mov],[UsoProlo_Mov], [NumRegistroMs_Mov]) VALUES({loja},{1},@DataMov{indice},{id},{lote.CodProduto},@NumLote{indice},{lote.QuantLote.ToInt32()},0,0,(select coalesce(MAX(ID_Mov),0)+1 from SNGPC..[Movimentacoes]),'','', @CodProdAnvisa{indice});";
                }
                command.CommandText = comandoSql;

                // The concatenated statements run as a single command.
                new DbHelper().ExecuteNonQuery(command, eTipoReplicacao.Replica_SQL, new[] { loja });

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// For each lot, adds its quantity to the SNGPC stock row with the same store, product, lot
        /// and registration number, or creates that row. All lots go in one batch, and any
        /// exception returns false.
        /// </summary>
        private static bool InserirProdutosEstoqueSngpc(List<NfEntradaProdLotes> lotes, int loja)
        {
            try
            {
                var command = DbHelper.CriarComando(string.Empty);
                var comandoSql = string.Empty;
                var indice = 0;
                foreach (var lote in lotes)
                {
                    indice++;
                    command.AddParametros($"@NumLote{indice}", lote.NumLote.ToUpper());
                    command.AddParametros($"@CodProdAnvisa{indice}", lote.CodProdAnvisa ?? string.Empty);
                    // If the stock row exists its quantity grows: 10 on hand plus a lot of 4 gives
                    // 14. Otherwise a row is inserted with 4. The null-to-empty registration
                    // number keeps this key consistent with the movement rows.
                    comandoSql += $@"if exists(SELECT * from SNGPC..[Prod_Estoque] where Loja_Est ={loja} and CodProd_Est = {lote.CodProduto} and Lote_Est = @NumLote{indice} and NumRegistroMs_Est = @CodProdAnvisa{indice})            
                                BEGIN            
                                 UPDATE SNGPC..[Prod_Estoque]
                                   SET Quantidade_Est = Quantidade_Est + {lote.QuantLote.ToInt32()}
                                 where Loja_Est ={loja} and CodProd_Est = {lote.CodProduto} and Lote_Est = @NumLote{indice} and NumRegistroMs_Est = @CodProdAnvisa{indice}
                                End                    
                                else            
                                begin  
                                INSERT INTO SNGPC..[Prod_Estoque]
                                           ([Loja_Est]
                                           ,[CodProd_Est]
                                           ,[Lote_Est]
                                           ,[Quantidade_Est]
                                           ,[NumRegistroMs_Est])
                                     VALUES
                                           ({loja}
                                           ,{lote.CodProduto}
                                           ,@NumLote{indice}
                                           ,{lote.QuantLote.ToInt32()}
                                           ,@CodProdAnvisa{indice})
                                end; {Environment.NewLine}";
                }
                command.CommandText = comandoSql;

                new DbHelper().ExecuteNonQuery(command,
                    eTipoReplicacao.Replica_SQL, new[] { loja });

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
    /// <summary>
    /// One lot of an outgoing invoice item. DescricaoProduto and MedControlado are filled from
    /// Produto by GetLotesProdutoNF.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class NfSaidaProdLotes : NFBaseItensLote
    {
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string MedControlado { get; set; }
        /// <summary>
        /// Uses the same four-field match as the incoming delete. It runs through
        /// DAL.ExecuteNonQuery without the replication arguments that the incoming version passes.
        /// </summary>
        public static void DeleteLotesProdNF(NFSaidaCab nfCab)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Delete From SoldarenNEW..NfSaidaProdLotes ");
            Sql.Append("Where NumLanc = @1 ");
            Sql.Append("And CodEmpresa = @2 ");
            Sql.Append("And ChaveNFE = @3 ");
            Sql.Append("And NumNF = @4 ");

            var objCommand = DAL.ObjectCommand();
            objCommand.CommandText = Sql.ToString();
            objCommand.Parameters.Add(DAL.ObjectParameter("@1", nfCab.NumLanc));
            objCommand.Parameters.Add(DAL.ObjectParameter("@2", nfCab.CodEmpresa));
            objCommand.Parameters.Add(DAL.ObjectParameter("@3", nfCab.ChaveNFE));
            objCommand.Parameters.Add(DAL.ObjectParameter("@4", nfCab.NumNF));
            DAL.ExecuteNonQuery(objCommand);
        }
        /// <summary>
        /// Lists the lots of one outgoing launch with product description, controlled flag, ANVISA
        /// code and PrecoMaximo.
        /// </summary>
        public static List<NfSaidaProdLotes> GetLotesProdutoNF(long numLanc, int codEmpresa)
        {
            var Sql = new System.Text.StringBuilder();

            Sql.Append("Select distinct L.NumLanc,L.CodEmpresa,L.ChaveNFE,L.SeqItem, ");
            Sql.Append("L.NumNF,L.CodProdFornec,L.CodProduto, ");
            Sql.Append("L.CodBarra,L.NumLote,L.QuantLote, ");
            Sql.Append("L.DataValidade,L.DataFabr, L.CodProdAnvisa,");
            Sql.Append("P.DescricaoProduto,P.MedControlado,L.PrecoMaximo ");
            Sql.Append("From NfSaidaProdLotes L ");
            // Like the incoming query, this join matches on company and DISTINCT removes repeats.
            Sql.Append("Inner join NfSaidaItens N ");
            Sql.Append("On L.NumLanc = N.NumLanc ");
            Sql.Append("And L.CodEmpresa = N.CodEmpresa ");
            Sql.Append("And L.CodProduto = N.CodProduto ");
            Sql.Append("Inner Join Produto P ");
            Sql.Append("On L.CodProduto = P.CodProduto ");
            Sql.Append("Where L.NumLanc = @1 ");
            Sql.Append("And L.CodEmpresa = @2 ");

            var objCommand = DAL.ObjectCommand();
            objCommand.CommandText = Sql.ToString();
            objCommand.Parameters.Add(DAL.ObjectParameter("@1", numLanc));
            objCommand.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));

            return Gerenciador.ListT<NfSaidaProdLotes>(objCommand);
        }
        /// <summary>
        /// Gives each item a fresh ProdLotes list built from the lots with the same product and
        /// item sequence. An item with no match gets an empty list. lstItens is passed by ref, but
        /// only its elements are changed.
        /// </summary>
        public static void MontaLotesItensNFE(ref List<NFSaidaItens> lstItens, List<NfSaidaProdLotes> lstLotes)
        {
            try
            {
                foreach (var item in lstItens)
                {

                    var lstLotItem = new List<NfSaidaProdLotes>();
                    // Matching needs both CodProduto and SeqItem, so lots of the same product on
                    // different items stay separate.
                    lstLotes.Where(i => i.CodProduto == item.CodProduto && i.SeqItem == item.SeqItem).ToList().ForEach(b =>
                    {
                        // Copies are made, not references to the source lots. Header fields (key,
                        // launch, invoice number, company, product) come from the item, and lot
                        // data comes from the source lot.
                        lstLotItem.Add(new NfSaidaProdLotes {
                            CodProdAnvisa = b.CodProdAnvisa,
                            ChaveNFE = item.ChaveNFE,
                            CodProduto = item.CodProduto,
                            NumLanc = item.NumLanc,
                            NumNF = item.NumNF,
                            CodEmpresa = item.CodEmpresa,
                            NumLote = b.NumLote,
                            QuantLote = b.QuantLote,
                            DataFabr = b.DataFabr,
                            DataValidade = b.DataValidade,
                            SeqItem = b.SeqItem
                            
                        });
                    });
                    item.ProdLotes = lstLotItem;
                }
            }
            catch
            { }
        }
        /// <summary>
        /// Returns the SNGPC stock lots of one product at one store that still have quantity, or an
        /// empty list if anything fails.
        /// </summary>
        public static List<NfSaidaProdLotes> BuscandoLotesItem(int CodEmpresa, long CodProduto)
        {
            try
            {
                List<NfSaidaProdLotes> lstProdLotesSngpc = new List<NfSaidaProdLotes>();
                System.Text.StringBuilder Sql = new System.Text.StringBuilder();
                // Quantidade_est > 0 drops exhausted lots, so lots holding 5 and 0 return only the
                // first. The inner join keeps only products also present in DETNEW..Produto.
                Sql.Append($"Select CodProd_Est,Lote_Est,Quantidade_Est, NumRegistroMs_Est from SNGPC..PROD_ESTOQUE " +
                        "pe inner join DETNEW..Produto p on pe.CodProd_Est=p.CodProduto " +
                        $"WHERE Loja_est ={CodEmpresa} and CodProd_est ='{CodProduto}' and Quantidade_est >0");

                using (IDataReader reader = new DbHelper().GetDataReader(DbHelper.CriarComando(Sql.ToString())))
                while (reader.Read())
                {
                    // The first three columns are read by position in the SELECT order, and the
                    // registration number is read by name. The reader is disposed by the using
                    // block.
                    lstProdLotesSngpc.Add(new NfSaidaProdLotes
                    {
                        CodProduto = Convert.ToInt64(reader.GetValue(0)),
                        NumLote = Convert.ToString(reader.GetValue(1)),
                        QuantLote = Convert.ToInt32(reader.GetValue(2)),
                        CodProdAnvisa = reader["NumRegistroMs_Est"].ToString()
                    });
                }
                return lstProdLotesSngpc;
            }
            catch
            {
                // Errors yield an empty list, the same result as having no stock.
                return new List<NfSaidaProdLotes>();
            }
        }
    }
}
