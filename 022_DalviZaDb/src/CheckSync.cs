/*
 * Counts the rows of each replication connection's command replication table per store, stores
 * those counts locally, and reads counts back with store names attached.
 * ObtemQuantidadesComandosLojas loads the connection list into
 * DataBaseHelper._conexoesReplicacoes, queries each remote database and persists the collected
 * InfoReplicacao rows with a delete followed by an insert. GetInfoReplicacaos returns the rows of
 * Historico..InfoReplicacao together with a fresh count taken from the local ComandoReplicacao
 * table.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace DalviZa.Db
{
    public static class CheckSync
    {
        public static void ObtemQuantidadesComandosLojas(int lojaAtual)
        {
            try
            {
                // The list goes into the shared static field on DataBaseHelper, so other code
                // reading that field sees this refresh; if fetching it throws, the outer catch
                // ends the method with nothing written.
                DataBaseHelper._conexoesReplicacoes = ConexaoReplicacao.GetListConexaoReplic();
                var listaInfoReplicacao = new List<InfoReplicacao>();
                foreach (var Conexao in DataBaseHelper._conexoesReplicacoes)
                {
                    // Each connection has its own catch, so a failing remote database only drops
                    // that store's rows and the loop continues with the next connection.
                    try
                    {
                        DataBaseHelper ExterneDb = new DataBaseHelper(Cripto.Decrypt(Conexao.UrlConexao));
                        // The using has no braces, so it covers the while loop below and the
                        // reader is disposed after the last row is read. Each row is one store
                        // code with its count, for example LOJA 7 with QTDE_COMANDO 12.
                        using (var DataReaderExtenal = ExterneDb.GetDataReader("select IdLoja AS LOJA, COUNT(IdLoja) as QTDE_COMANDO from historico..comandoreplicacao group by IdLoja"))

                        while (DataReaderExtenal.Read())
                        {
                            // IdLoja records which connection the count came from, and
                            // IdLojaDestinoComando is the store code from the remote row; a NULL
                            // in either read column becomes 0. UltimaChecagem is formatted to
                            // whole seconds and converted back, which drops its fractional
                            // seconds.
                            listaInfoReplicacao.Add(new InfoReplicacao
                            {                               
                                IdLoja                = Conexao.IdLoja,
                                IdLojaDestinoComando  = DataReaderExtenal["LOJA"]            != DBNull.Value ? Convert.ToInt32(DataReaderExtenal["LOJA"])         : 0,
                                QtdeComando           = DataReaderExtenal["QTDE_COMANDO"]    != DBNull.Value ? Convert.ToInt32(DataReaderExtenal["QTDE_COMANDO"]) : 0,                                
                                UltimaChecagem        = Convert.ToDateTime(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"))
                            });
                        }
                    }
                    catch { }
                };


                var DataHelper = new DataBaseHelper();
                // Both calls get the same list and use NAO_REPLICA, with the deletion run before
                // the insertion. If every connection failed, both receive an empty list.
                DataHelper.ExecuteNonQueryLista(listaInfoReplicacao, eTipoPersistencia.DELETAR, eTipoReplicacao.NAO_REPLICA);
                DataHelper.ExecuteNonQueryLista(listaInfoReplicacao, eTipoPersistencia.INSERIR, eTipoReplicacao.NAO_REPLICA);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns the Historico..InfoReplicacao rows followed by live counts from the local
        /// database, labelled with idloja.
        /// </summary>
        public static List<InfoReplicacao> GetInfoReplicacaos(int idloja)
        {
            var DataBaseHelper = new DataBaseHelper();
            // idloja fills both {0} and {1}: it becomes IdLoja on the live rows and picks the
            // local store's name. The LEFT JOINs keep rows whose codes have no EmpresaNf match,
            // leaving those names null. With idloja 5 and two store codes in ComandoReplicacao,
            // the second SELECT yields two rows, each with IdLoja 5 and the current GETDATE time.
            return DataBaseHelper.GetListaObjetos<InfoReplicacao>(string.Format(@"  SELECT
                                                                    ir.*                        ,
                                                                    emp.RazaoSocial        AS LojaLocal,
                                                                    empComando.RazaoSocial AS LojaOrigem
                                                            FROM
                                                                    Historico..InfoReplicacao ir
                                                            LEFT JOIN
                                                                    DETNEW..EmpresaNf emp
                                                            ON
                                                                    emp.CodEmpresa= ir.IdLoja
                                                            LEFT JOIN
                                                                    DETNEW..EmpresaNf empComando
                                                            ON
                                                                    empComando.CodEmpresa= ir.IdLojaDestinoComando

                                                            UNION ALL

                                                            SELECT
                                                                    {0}               AS IdLoja              ,
                                                                    cr.IdLoja              AS IdLojaDestinoComando,
                                                                    COUNT(IdLoja)          AS QtdeComando         ,
                                                                    GETDATE()              AS UltimaChecagem      ,
                                                                    emp.RazaoSocial        AS LojaLocal           ,
                                                                    empComando.RazaoSocial AS LojaOrigem
                                                            FROM
                                                                    Historico..ComandoReplicacao cr
                                                            LEFT JOIN
                                                                    DETNEW..EmpresaNf emp
                                                            ON
                                                                    emp.CodEmpresa = {1}
                                                            LEFT JOIN
                                                                    DETNEW..EmpresaNf empComando
                                                            ON
                                                                    empComando.CodEmpresa= cr.IdLoja
                                                            GROUP BY
                                                                    IdLoja         ,
                                                                    cr.IdLoja      ,
                                                                    emp.RazaoSocial,
                                                                    empComando.RazaoSocial", idloja, idloja));
        }        
    }
}
