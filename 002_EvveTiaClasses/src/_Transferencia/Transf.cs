/*
 * Reads, saves and deletes store-to-store transfer headers, and keeps one local JSON snapshot of
 * the last transfer. GetTransf lists this store's outgoing and incoming transfers for a date
 * range, filling each header and both store records from one joined query. Both Salva overloads
 * stamp the status time, number new headers per origin-destination pair through MaxCodigo, and
 * write the row. After that they either cascade a delete to lots and products, or, for the three
 * movement statuses, adjust stock through TransfProduto and add a history entry. The store number
 * in GerenciadorStatico decides which side of a transfer this process is on.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa;
using DalviZa.Db;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;

namespace EvveTia.Classes._Transferencia
{
    /// <summary>
    /// Rows live in the DETNEW database, and a transfer is keyed by its code plus both store codes,
    /// so the same code repeats across different store pairs.
    /// </summary>
    [DataBase(NOME = "DETNEW.." )]
    public class Transf
    {
        [Coluna(CHAVE_PRIMARIA = true )]
        public long CodTransf { get; set; }

        [Coluna(CHAVE_PRIMARIA = true )]
        public int CodLojaOrigem { get; set; }

        /// <summary>
        /// Filled by GetTransf from the EmpresaNf row joined on CodLojaOrigem, carrying only code,
        /// company name and CNPJ.
        /// </summary>
        [Coluna(NAO_MAPEADA = true )]
        public EmpresaNf LojaOrigem { get; set; }

        [Coluna(CHAVE_PRIMARIA = true )]
        public int CodLojaDestino { get; set; }

        /// <summary>
        /// Filled the same way from the EmpresaNf row joined on CodLojaDestino.
        /// </summary>
        [Coluna(NAO_MAPEADA = true )]
        public EmpresaNf LojaDestino { get; set; }

        public DateTime DataCriacao { get; set; } = DateTime.Now;

        public eStatusTransfProduto Status { get; set; } = eStatusTransfProduto.INICIADA;

        public eTipoTransf TipoTransf { get; set; } = eTipoTransf.NORMAL;

        /// <summary>
        /// Reset to the current time on every Salva call, and it is the date GetTransf filters on,
        /// so a save moves a transfer into the date range of the day it was saved.
        /// </summary>
        public DateTime DataStatusAtual { get; set; } = DateTime.Now;

        public string UsuarioCriador { get; set; } = string.Empty;

        public string UsuarioTransportador { get; set; } = string.Empty;

        [Coluna(NAO_MAPEADA = true )]
        public string Movimentacao { get; set; } = string.Empty;

        [Coluna(NAO_MAPEADA = true )]
        public List<TransfProduto> TransfProdutos { get; set; } = new List<TransfProduto>();

        /// <summary>
        /// Both date bounds are inclusive through BETWEEN, so a date-only dataFinal (midnight)
        /// excludes rows saved later that day. Outgoing transfers are listed in every status, but
        /// incoming ones only when Status is above zero.
        /// </summary>
        public static List<Transf> GetTransf( DateTime dataInicial, DateTime dataFinal )
        {
            DataBaseHelper dataBaseHelper = new DataBaseHelper();

            dataBaseHelper.LimparParametros();
            dataBaseHelper.AddParametros( "@Loja", GerenciadorStatico.NumeroLoja );
            dataBaseHelper.AddParametros( "@DataInicial", dataInicial );
            dataBaseHelper.AddParametros( "@DataFinal", dataFinal );

            // UNION keeps a transfer whose origin and destination are both this store as two rows,
            // because the Movimentacao literal differs. The inner joins drop any transfer whose
            // store code has no EmpresaNf row.
            IDataReader dataReader = dataBaseHelper.GetDataReader( @"SELECT
                          [CodTransf]
                        , [CodLojaOrigem]
                        , [CodLojaDestino]
                        , [Status]
                        , [TipoTransf]
                        , [DataCriacao]
                        , [DataStatusAtual]
                        , [UsuarioCriador]
                        , [UsuarioTransportador]
                        , LO.CodEmpresa as CodEmpresaLO
                        , LO.RazaoSocial as RazaoSocialLO
                        , LO.Cnpj as CnpjLO
                        , LD.CodEmpresa as CodEmpresaLD
                        , LD.RazaoSocial as RazaoSocialLD
                        , LD.Cnpj as CnpjLD
                        , 'SAIDA' as Movimentacao
                        FROM
                          [DETNEW]..[Transf] T
                          INNER JOIN
                            DETNEW..EmpresaNf LO
                            ON
                              LO.CodEmpresa = T.CodLojaOrigem
                          INNER JOIN
                            DETNEW..EmpresaNf LD
                            ON
                              LD.CodEmpresa = T.CodLojaDestino
                        WHERE
                          T.CodLojaOrigem = @Loja AND DataStatusAtual BETWEEN @DataInicial AND @DataFinal 
                        UNION
                        SELECT
                          [CodTransf]
                        , [CodLojaOrigem]
                        , [CodLojaDestino]
                        , [Status]
                        , [TipoTransf]
                        , [DataCriacao]
                        , [DataStatusAtual]
                        , [UsuarioCriador]
                        , [UsuarioTransportador]
                        , LO.CodEmpresa as CodEmpresaLO
                        , LO.RazaoSocial as RazaoSocialLO
                        , LO.Cnpj as CnpjLO
                        , LD.CodEmpresa as CodEmpresaLD
                        , LD.RazaoSocial as RazaoSocialLD
                        , LD.Cnpj as CnpjLD
                        , 'ENTRADA' as Movimentacao
                        FROM
                          [DETNEW]..[Transf] T
                          INNER JOIN
                            DETNEW..EmpresaNf LO
                            ON
                              LO.CodEmpresa = T.CodLojaOrigem
                          INNER JOIN
                            DETNEW..EmpresaNf LD
                            ON
                              LD.CodEmpresa = T.CodLojaDestino
                        WHERE
                          T.CodLojaDestino = @Loja AND DataStatusAtual BETWEEN @DataInicial AND @DataFinal AND Status > 0;" );

            List<Transf> list = new List<Transf>();

            while ( dataReader.Read() )
            {
                // Status and TipoTransf are cast straight from the stored integers, so a number
                // with no matching enum member still gives a value rather than an error.
                list.Add( new Transf
                {
                    CodLojaOrigem = dataReader[ "CodLojaOrigem" ].ToInt32(),
                    CodLojaDestino = dataReader[ "CodLojaDestino" ].ToInt32(),
                    Status = (eStatusTransfProduto)dataReader[ "Status" ].ToInt32(),
                    TipoTransf = (eTipoTransf)dataReader[ "TipoTransf" ].ToInt32(),
                    DataCriacao = Convert.ToDateTime( dataReader[ "DataCriacao" ] ),
                    DataStatusAtual = Convert.ToDateTime( dataReader[ "DataStatusAtual" ] ),
                    UsuarioCriador = dataReader[ "UsuarioCriador" ].ToString(),
                    UsuarioTransportador = dataReader[ "UsuarioTransportador" ].ToString(),
                    CodTransf = dataReader[ "CodTransf" ].ToInt32(),
                    Movimentacao = dataReader[ "Movimentacao" ].ToString(),
                    LojaDestino = new EmpresaNf
                    {
                        CodEmpresa = dataReader[ "CodEmpresaLD" ].ToInt32(),
                        RazaoSocial = dataReader[ "RazaoSocialLD" ].ToString(),
                        Cnpj = dataReader[ "CnpjLD" ].ToString()
                    },
                    LojaOrigem = new EmpresaNf
                    {
                        CodEmpresa = dataReader[ "CodEmpresaLO" ].ToInt32(),
                        RazaoSocial = dataReader[ "RazaoSocialLO" ].ToString(),
                        Cnpj = dataReader[ "CnpjLO" ].ToString()
                    }
                } );
            }

            return list;
        }

        public static Transf Salva( Transf obj, eTipoPersistencia persistencia, int lojaDestinoComando )
        {
            // Stamped before the write so the saved row and the returned object carry the same
            // status time.
            obj.DataStatusAtual = DateTime.Now;

            DbHelper dbHelper = new DbHelper();

            // Only inserts get a new code; updates and deletes rely on the code already on obj.
            // Example: pair 1 to 3 already holding codes 1, 2 and 5 gets 6.
            if ( persistencia == eTipoPersistencia.INSERIR )
                obj.CodTransf = MaxCodigo( obj.CodLojaOrigem, obj.CodLojaDestino );

            // The row is saved and marked for replication to exactly the destination and origin
            // stores.
            dbHelper.ExecuteNonQueryObjeto( obj,  persistencia, eTipoReplicacao.SALVAR_ENVIAR_ESPECIFICA, new int[ 2 ]
            {
                obj.CodLojaDestino,
                obj.CodLojaOrigem
            } );

            // On delete the header goes first, then its lots, then its product lines, and the
            // method returns before any stock or history work.
            if ( persistencia == eTipoPersistencia.DELETAR )
                TransfProdutoControlado.DeletarLotesTransf( obj );

            if ( persistencia == eTipoPersistencia.DELETAR )
                DeletarTransfProdutos( obj );

            if ( persistencia == eTipoPersistencia.DELETAR )
                return obj;


            // Runs on every save in one of these statuses, not only when the status changes, and
            // only after the header row has been written.
            if ( obj.Status == eStatusTransfProduto.RECEBIDA || obj.Status == eStatusTransfProduto.DEVOLVIDA || obj.Status == eStatusTransfProduto.DESPACHADA )
            {
                OrganizarEstoque( obj );
                HistoricoTransf.OrganizarHistoricoTransf( obj, eTipoPersistencia.INSERIR );
            }

            return obj;
        }

        /// <summary>
        /// Same steps as the overload above, but the row is written without the list of target
        /// stores.
        /// </summary>
        public static Transf Salva( Transf obj, eTipoPersistencia persistencia )
        {
            obj.DataStatusAtual = DateTime.Now;

            DbHelper dbHelper = new DbHelper();

            if ( persistencia == eTipoPersistencia.INSERIR )
                obj.CodTransf = MaxCodigo( obj.CodLojaOrigem, obj.CodLojaDestino );

            dbHelper.ExecuteNonQueryObjeto( obj, persistencia  );

            if ( persistencia == eTipoPersistencia.DELETAR )
                TransfProdutoControlado.DeletarLotesTransf( obj );

            if ( persistencia == eTipoPersistencia.DELETAR )
                DeletarTransfProdutos( obj );

            if ( persistencia == eTipoPersistencia.DELETAR )
                return obj;


            if ( obj.Status == eStatusTransfProduto.RECEBIDA || obj.Status == eStatusTransfProduto.DEVOLVIDA || obj.Status == eStatusTransfProduto.DESPACHADA )
            {
                OrganizarEstoque( obj );
                HistoricoTransf.OrganizarHistoricoTransf( obj, eTipoPersistencia.INSERIR );
            }

            return obj;
        }

        /// <summary>
        /// The early return is needed because TransfProduto.DeletarProdutos throws when it gets no
        /// products.
        /// </summary>
        private static void DeletarTransfProdutos( Transf transf )
        {
            List<TransfProduto> transfProdutos = TransfProduto.GetTransfProdutos( transf );
            if ( transfProdutos.Count <= 0 )
                return;
            TransfProduto.DeletarProdutos( transfProdutos );
        }

        private static void OrganizarEstoque( Transf transf )
        {
            // The switch only sets the default that is passed on. TransfProduto.OrganizarEstoque
            // resets the type for each status where this store is the side acting, so this value
            // reaches the stock call only when the store check there fails and the quantity is
            // zero. Example: DESPACHADA at a store that is not the origin keeps ADICAO here.
            Classes.Produtos.eTipoAlteracaoEstoque tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.ADICAO;

            switch ( transf.Status )
            {
                case eStatusTransfProduto.RECEBIDA:
                    if ( transf.CodLojaDestino == GerenciadorStatico.NumeroLoja )
                        tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.ADICAO;
                    break;
                case eStatusTransfProduto.DEVOLVIDA:
                    if ( transf.CodLojaOrigem == GerenciadorStatico.NumeroLoja )
                        tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.ADICAO;
                    break;
                case eStatusTransfProduto.DESPACHADA:
                    if ( transf.CodLojaOrigem != GerenciadorStatico.NumeroLoja )
                        break;
                    tipoAlteracaoEstoque = Classes.Produtos.eTipoAlteracaoEstoque.SUBTRACAO;
                    break;
            }

            TransfProduto.OrganizarEstoque( transf, tipoAlteracaoEstoque );
        }

        /// <summary>
        /// Numbering is per origin-destination pair. MAX returns NULL when the pair has no rows,
        /// and that becomes code 1.
        /// </summary>
        private static long MaxCodigo( int codLojaOrigem, int codLojaDestino )
        {
            DataBaseHelper dataBaseHelper = new DataBaseHelper();

            dataBaseHelper.LimparParametros();
            dataBaseHelper.AddParametros( "@CodLojaOrigem", codLojaOrigem );
            dataBaseHelper.AddParametros( "@CodLojaDestino", codLojaDestino );

            object maximo = dataBaseHelper.ExecuteScalar( "SELECT MAX(CodTransf) FROM TRANSF WHERE CodLojaOrigem = @CodLojaOrigem AND CodLojaDestino = @CodLojaDestino", false );

            if ( maximo == null || maximo is DBNull )
                return 1L;

            return maximo.ToInt64() + 1L;
        }

        /// <summary>
        /// The file name is relative, so it resolves against the process's current directory.
        /// </summary>
        public static bool ExisteUltimaTransfJson() => File.Exists( "UltimaTransf.json" );

        /// <summary>
        /// A missing file gives a blank Transf with its defaults (INICIADA, NORMAL, current time)
        /// instead of null.
        /// </summary>
        public static Transf LerUltimaTransfJson()
        {
            if ( !File.Exists( "UltimaTransf.json" ) )
                return new Transf();
            return JsonConvert.DeserializeObject<Transf>( File.ReadAllText( "UltimaTransf.json" ) );
        }

        public static void DeleteUltimaTransfJson()
        {
            if ( !File.Exists( "UltimaTransf.json" ) )
                return;
            File.Delete( "UltimaTransf.json" );
        }

        /// <summary>
        /// Overwrites any earlier snapshot. Newtonsoft writes every public property, including the
        /// product list and both store objects, because none carries a JSON ignore attribute.
        /// </summary>
        public static void SalvaUltimaTransfJson( Transf transf ) => File.WriteAllText( "UltimaTransf.json", JsonConvert.SerializeObject( transf ) );
    }
}
