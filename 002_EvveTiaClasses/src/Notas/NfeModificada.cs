/*
 * Records, in HISTORICO, whether a product of a given invoice key was modified, keyed by key and
 * product code. Inserir sends the whole list as a DELETE and then as an INSERT through DbHelper
 * with Loja replication.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Validacoes;
using DalviZa.Db;
using System;
using System.Collections.Generic;

namespace EvveTia.Classes.Notas
{
    [DataBase(NOME = "HISTORICO..")]
    public class NfeModificada
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Chave { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public Int64 CodProduto { get; set; }

        public bool Modificado { get;set;}

        /// <summary>
        /// DELETE runs before INSERT, so a key pair already present is removed before it is written
        /// again.
        /// </summary>
        public static void Inserir(List<NfeModificada> nfeModificadas)
        {
            DbHelper cmm = new DbHelper();
            cmm.ExecuteNonQueryLista(nfeModificadas, DalviZa.Db.eTipoPersistencia.DELETE, eTipoReplicacao.Loja);
            cmm.ExecuteNonQueryLista(nfeModificadas, DalviZa.Db.eTipoPersistencia.INSERT, eTipoReplicacao.Loja);
        }
    }
}
