/*
 * Handles the product lines of a transfer: loading them with product details and lot rows,
 * building new lines from a product code, saving and deleting them, and applying their quantities
 * to stock. Lines carry the same transfer and store keys as Transf, plus the product code. Salvar
 * copies those keys onto lines whose transfer code is still zero, which is how lines built by
 * ConverteProdutoToTransfProduto join a transfer. OrganizarEstoque, called from Transf.Salva,
 * reloads the lines from the database and moves stock for this store and for each lot. Most writes
 * are replicated to specific stores.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Produtos;
using DalviZa;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Linq;

namespace EvveTia.Classes._Transferencia
{
    /// <summary>
    /// A line is keyed by product, transfer code and both store codes, so one product appears at
    /// most once per transfer.
    /// </summary>
    [DalviZa.Db.DataBase(NOME = "DETNEW.." )]
    public class TransfProduto
    {
        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true )]
        public long CodProduto { get; set; }

        [DalviZa.Db.Coluna(NAO_MAPEADA = true )]
        public Produto Produto { get; set; }

        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true )]
        public long CodTransf { get; set; }

        [DalviZa.Db.Coluna(NAO_MAPEADA = true )]
        public Transf Transf { get; set; }

        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true )]
        public int CodLojaOrigem { get; set; }

        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true )]
        public int CodLojaDestino { get; set; }

        public int Qtde { get; set; }

        /// <summary>
        /// Read from the stored value on load and set to zero on new lines; the stock moves in
        /// OrganizarEstoque use Qtde, not this field.
        /// </summary>
        public int QtdeRecebida { get; set; }

        public decimal PrecoCustoAtual { get; set; }

        public decimal PrecoVenda { get; set; }

        public decimal PrecoFabrica { get; set; }

        public decimal PrecoMaximo { get; set; }

        public bool PossuiDivergencia { get; set; }

        [MaxLength( 255, ErrorMessage = "A descrição da divergencia deve conter no máximo 250 caracteres." )]
        public string DescricaoDivergencia { get; set; } = string.Empty;

        [DalviZa.Db.Coluna(NAO_MAPEADA = true )]
        public List<TransfProdutoControlado> Lotes { get; set; }

        [DalviZa.Db.Coluna(NAO_MAPEADA = true )]
        public bool IndicadorConferencia { get; set; } = false;

        /// <summary>
        /// Throws on null or empty input, which is why Transf.DeletarTransfProdutos checks the
        /// count first. Each delete is sent only to the destination store, while Salvar and Deletar
        /// also target the origin.
        /// </summary>
        public static void DeletarProdutos( List<TransfProduto> transfProdutos )
        {
            if ( transfProdutos == null || transfProdutos.Count <= 0 )
                throw new Exception( "Não foi encontrado produtos na transferência." );

            DbHelper dbHelper = new DbHelper();

            foreach ( TransfProduto obj in transfProdutos )
                dbHelper.ExecuteNonQueryObjeto( obj, eTipoPersistencia.DELETAR, eTipoReplicacao.SALVAR_ENVIAR_ESPECIFICA, new int[1]
                {
                    obj.CodLojaDestino
                } );
        }

        public static List<TransfProduto> GetTransfProdutos( Transf transf )
        {
            // Lots are loaded once for the whole transfer and matched to lines in memory further
            // down.
            List<TransfProdutoControlado> transfProdutos = TransfProdutoControlado.GetTransfProdutos( transf );

            DbHelper dbHelper = new DbHelper();

            IDbCommand dbCommand = DbHelper.CriarComando( "", 120 );
            // The inner join drops lines whose product is missing from PRODUTO; the left join
            // keeps products without a maker. PT.CodProduto and P.CodProduto come back under the
            // same name and are equal through the join, so reading that name by index gives the
            // same value either way.
            dbCommand.CommandText = @"SELECT
                                          PT.[CodProduto]
                                        , [CodTransf]
                                        , [CodLojaOrigem]
                                        , [CodLojaDestino]
                                        , [Qtde]
                                        , [QtdeRecebida]
                                        , [PrecoCustoAtual]
                                        , [PrecoVenda]
                                        , [PrecoFabrica]
                                        , [PrecoMaximo]
                                        , [PossuiDivergencia]
                                        , [DescricaoDivergencia]
                                        , P.CodProduto
                                        , P.DescricaoProduto
                                        , P.CodBarra
                                        , PF.RazaoSocial AS NomeFabricante
                                        FROM
                                          DETNEW..[TransfProduto] PT
                                          INNER JOIN
                                            DETNEW..PRODUTO P
                                            ON
                                              P.CodProduto = PT.CodProduto
                                          LEFT JOIN
                                            DETNEW..ProdFabricante PF
                                            ON
                                              PF.CodFabricante = P.CodFabricante
                                        WHERE
                                          PT.CodLojaDestino    = @CodLojaDestino
                                          AND PT.CodLojaOrigem = @CodLojaOrigem
                                          AND PT.CodTransf     = @CodTransf";
            dbCommand.AddParametros( "@CodLojaDestino", transf.CodLojaDestino );
            dbCommand.AddParametros( "@CodLojaOrigem", transf.CodLojaOrigem );
            dbCommand.AddParametros( "@CodTransf", transf.CodTransf );

            IDataReader dataReader = dbHelper.GetDataReader( dbCommand, false );

            List<TransfProduto> transfProdutoList = new List<TransfProduto>();

            // The using disposes the reader once all rows are read, even if a conversion throws
            // midway.
            using ( dataReader )
            while ( dataReader.Read() )
                transfProdutoList.Add( new TransfProduto
                {
                    CodTransf = dataReader[ "CodTransf" ].ToInt32(),
                    CodLojaOrigem = dataReader[ "CodLojaOrigem" ].ToInt32(),
                    CodLojaDestino = dataReader[ "CodLojaDestino" ].ToInt32(),
                    PrecoCustoAtual = dataReader[ "PrecoCustoAtual" ].ToDecimal(),
                    PrecoVenda = dataReader[ "PrecoVenda" ].ToDecimal(),
                    PrecoFabrica = dataReader[ "PrecoFabrica" ].ToDecimal(),
                    PrecoMaximo = dataReader[ "PrecoMaximo" ].ToDecimal(),
                    Qtde = dataReader[ "Qtde" ].ToInt32(),
                    QtdeRecebida = dataReader[ "QtdeRecebida" ].ToInt32(),
                    CodProduto = dataReader[ "CodProduto" ].ToInt32(),
                    PossuiDivergencia = Convert.ToBoolean( dataReader[ "PossuiDivergencia" ] ),
                    DescricaoDivergencia = dataReader[ "DescricaoDivergencia" ].ToString(),
                    Produto = new Produto
                    {
                        CodProduto = dataReader[ "CodProduto" ].ToInt64(),
                        DescricaoProduto = dataReader[ "DescricaoProduto" ].ToString(),
                        CodBarra = dataReader[ "CodBarra" ].ToString(),
                        NomeFabricante = !( dataReader[ "NomeFabricante" ] is DBNull ) ? dataReader[ "NomeFabricante" ]?.ToString() : "*SEM FABRICANTE*"
                    }
                } );

            // Each line gets the lots with its product code. A product with no lots gets an empty
            // list, not null, since ToList on no matches returns an empty list.
            foreach ( TransfProduto transfProduto in transfProdutoList )
            {
                TransfProduto produto = transfProduto;
                produto.Lotes = transfProdutos.Where<TransfProdutoControlado>( new Func<TransfProdutoControlado, bool>( o => o.CodProduto == produto.CodProduto ) ).ToList<TransfProdutoControlado>();
            }
            return transfProdutoList;
        }

        /// <summary>
        /// Builds an unsaved line sending one unit from this store to codEmpresaDestino. CodTransf
        /// 0 makes Salvar fill in the transfer keys later.
        /// </summary>
        public static TransfProduto ConverteProdutoToTransfProduto(
          long codProduto,
          int codEmpresaDestino )
        {
            Produto simplicarado = Produto.GetProdutoSimplificado( codProduto );
            // A product with no price record for this store falls back to zero prices instead of
            // failing. Those prices are float there and are converted to decimal below.
            ProdPreco prodPreco = ProdPreco.BuscarPrecoProdutoPorLoja( simplicarado.CodProduto, GerenciadorStatico.NumeroLoja ) ?? new ProdPreco()
            {
                PrecoCusto = 0.0f,
                PrecoFabrica = 0.0f,
                PrecoMaximo = 0.0f,
                PrecoVenda = 0.0f
            };
            return new TransfProduto
            {
                CodTransf = 0L,
                CodLojaOrigem = GerenciadorStatico.NumeroLoja,
                CodLojaDestino = codEmpresaDestino,
                CodProduto = simplicarado.CodProduto,
                PrecoCustoAtual = Extension.ToDecimal( prodPreco.PrecoCusto ),
                Qtde = 1,
                QtdeRecebida = 0,
                PossuiDivergencia = false,
                PrecoVenda = Extension.ToDecimal( prodPreco.PrecoVenda ),
                PrecoFabrica = Extension.ToDecimal( prodPreco.PrecoFabrica ),
                PrecoMaximo = Extension.ToDecimal( prodPreco.PrecoMaximo ),
                Produto = simplicarado
            };
        }

        /// <summary>
        /// Reloads the lines from the database, so in-memory changes that were not saved are
        /// ignored. Every quantity change is booked to this store, never to the other side.
        /// </summary>
        internal static void OrganizarEstoque(
          Transf transf,
          Classes.Produtos.eTipoAlteracaoEstoque tipoAlteracaoEstoque )
        {
            foreach ( TransfProduto transfProdute in GetTransfProdutos( transf ) )
            {
                // Stays zero when this store is not the side the status acts on, so AlterarEstoque
                // is still called, but with quantity zero and the type that was passed in.
                int transfQuantity = 0;
                // RECEBIDA adds at the destination, DEVOLVIDA adds at the origin, DESPACHADA
                // subtracts at the origin. Example: DESPACHADA with this store as origin and Qtde
                // 5 gives SUBTRACAO of 5.
                switch ( transf.Status )
                {
                    case eStatusTransfProduto.RECEBIDA:
                        if ( transf.CodLojaDestino != GerenciadorStatico.NumeroLoja )
                            break;
                        tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.ADICAO;
                        transfQuantity = transfProdute.Qtde;
                        break;
                    case eStatusTransfProduto.DEVOLVIDA:
                        if ( transf.CodLojaOrigem != GerenciadorStatico.NumeroLoja )
                            break;
                        tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.ADICAO;
                        transfQuantity = transfProdute.Qtde;
                        break;
                    case eStatusTransfProduto.DESPACHADA:
                        if ( transf.CodLojaOrigem != GerenciadorStatico.NumeroLoja )
                            break;
                        tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.SUBTRACAO;
                        transfQuantity = transfProdute.Qtde;
                        break;
                }
                ProdEstoque.AlterarEstoque( GerenciadorStatico.NumeroLoja, transfProdute.CodProduto, transfQuantity, tipoAlteracaoEstoque );
                // Lots are adjusted for these three statuses without the store check used for the
                // quantity above. Each lot gets type 1 for RECEBIDA, 2 for DESPACHADA and 3
                // otherwise, which here can only be DEVOLVIDA.
                if ( transf.Status == eStatusTransfProduto.DESPACHADA || transf.Status == eStatusTransfProduto.RECEBIDA || transf.Status == eStatusTransfProduto.DEVOLVIDA )
                {
                    foreach ( TransfProdutoControlado lote in transfProdute.Lotes )
                    {
                        TransfProdutoControlado o = lote;
                        int type;
                        switch ( transf.Status )
                        {
                            case eStatusTransfProduto.RECEBIDA:
                                type = 1;
                                break;
                            case eStatusTransfProduto.DESPACHADA:
                                type = 2;
                                break;
                            default:
                                type = 3;
                                break;
                        }
                        TransfProdutoControlado.AlterarEstoqueControlado( o, type );
                    }
                }
            }
        }

        /// <summary>
        /// Items with no transfer code are new and inherit the transfer key. Items that already
        /// have a code are persisted with ALTERAR.
        /// </summary>
        public static void Salvar(
          Transf transf,
          List<TransfProduto> transfProdutos,
          eTipoPersistencia persistencia = eTipoPersistencia.INSERIR )
        {
            // A transfer code above zero is required, so the header must first be saved through
            // Transf.Salva, where MaxCodigo assigns it.
            if ( transf == null || transf.CodTransf <= 0L )
                throw new Exception( "Transferência inválida ou não preenchida corretamente." );
            if ( transfProdutos == null || transfProdutos.Count <= 0 )
                throw new Exception( "Não foi encontrados produtos na transferência." );
            DbHelper dbHelper = new DbHelper();
            foreach ( TransfProduto obj in transfProdutos )
            {
                // persistencia applies only to lines not yet tied to a transfer, so passing
                // DELETAR still updates lines that already have a code.
                eTipoPersistencia persistenciaItem = persistencia;
                // Example: header 7 from store 1 to store 3 and a new line with code 0 means the
                // line takes 7, 1 and 3 and is saved with persistencia. A line already holding
                // code 7 keeps its own store codes and is saved with ALTERAR.
                if ( obj.CodTransf <= 0L )
                {
                    obj.CodTransf = transf.CodTransf;
                    obj.CodLojaOrigem = transf.CodLojaOrigem;
                    obj.CodLojaDestino = transf.CodLojaDestino;
                }
                else
                {
                    persistenciaItem = eTipoPersistencia.ALTERAR;
                }
                // Each line is replicated to both its destination and its origin store.
                dbHelper.ExecuteNonQueryObjeto( obj, persistenciaItem, eTipoReplicacao.SALVAR_ENVIAR_ESPECIFICA, new int[ 2 ]
                {
                    obj.CodLojaDestino,
                    obj.CodLojaOrigem
                } );
            }
        }

        public static void Deletar( TransfProduto transfProdutos )
        {
            // Only the code is checked. The store codes on the line decide which row is deleted
            // and which stores receive the delete.
            if ( transfProdutos == null || transfProdutos.CodTransf <= 0L )
                throw new Exception( "transfProdutos inválida ou não preenchida corretamente." );

            new DbHelper().ExecuteNonQueryObjeto( transfProdutos, eTipoPersistencia.DELETAR, eTipoReplicacao.SALVAR_ENVIAR_ESPECIFICA, new int[ 2 ]
            {
                transfProdutos.CodLojaDestino,
                transfProdutos.CodLojaOrigem
            } );
        }

        /// <summary>
        /// Same rules as Salvar, including ALTERAR for items that already have a code, but persists without
        /// sending rows to specific stores.
        /// </summary>
        public static void SalvarRemanejamentoCompra(
          Transf transf,
          List<TransfProduto> transfProdutos,
          eTipoPersistencia persistencia = eTipoPersistencia.INSERIR )
        {
            if ( transf == null || transf.CodTransf <= 0L )
                throw new Exception( "Transferência inválida ou não preenchida corretamente." );
            if ( transfProdutos == null || transfProdutos.Count <= 0 )
                throw new Exception( "Não foi encontrados produtos na transferência." );
            foreach ( TransfProduto dbProd in transfProdutos )
            {
                eTipoPersistencia persistenciaItem = persistencia;
                if ( dbProd.CodTransf <= 0L )
                {
                    dbProd.CodTransf = transf.CodTransf;
                    dbProd.CodLojaOrigem = transf.CodLojaOrigem;
                    dbProd.CodLojaDestino = transf.CodLojaDestino;
                }
                else
                {
                    persistenciaItem = eTipoPersistencia.ALTERAR;
                }
                // Written through the overload without target stores, like the two-argument
                // Transf.Salva.
                new DbHelper().ExecuteNonQueryObjeto( dbProd, persistenciaItem );
            }
        }
    }
}
