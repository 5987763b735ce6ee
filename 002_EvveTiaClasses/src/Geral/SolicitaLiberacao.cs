/*
 * Reads and resolves release requests kept in Historico..SolicitaLiberacao for one company.
 * ListarSolicitacao returns only requests with status 'P'. Approval moves a request to 'A' and
 * records the approver's login and type. Denial moves it to 'N' and clears both fields. Both
 * writes are sent with priority replication aimed at the request's company.
 */
using DalviZa.Db;
using System.Data;
using System.Collections.Generic;
using System;

namespace EvveTia.Classes.Geral
{
    public class SolicitaLiberacao
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Id { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        public string Tela { get; set; }

        public string Funcao { get; set; }

        public string Obs { get; set; }

        public string Status { get; set; }
        public string UsrResponsavel { get; set; }
        public string TipoUsr { get; set; }


        public static List<SolicitaLiberacao> ListarSolicitacao(int codEmpresa)
        {
            DbHelper dbHelper = new DbHelper();
            // UsrResponsavel and TipoUsr are not selected, so the returned objects do not get
            // those values from the database.
            return dbHelper.GetListaObjetos<SolicitaLiberacao>(DbHelper.CriarComando("SELECT Id,CodEmpresa,Tela,Funcao,Obs,Status FROM Historico..SolicitaLiberacao where Status ='P' and codempresa =" + codEmpresa, 120, CommandType.Text));
        }

        private static string EscaparTexto(string valor)
        {
            return (valor ?? string.Empty).Replace("'", "''");
        }

        /// <summary>
        /// login and tipo are quote-escaped before concatenation, while id and codEmpresa are
        /// integers and go into the SQL as written.
        /// </summary>
        public static void AprovarSolicitacao(string login , string tipo , int codEmpresa , int id)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando("UPDATE Historico..SolicitaLiberacao SET Status = 'A', UsrResponsavel = '" +
                EscaparTexto(login) + "', TipoUsr = '" + EscaparTexto(tipo) + "'  where Id = " + id + " and CodEmpresa = " + codEmpresa,
             120, CommandType.Text), eTipoReplicacao.Priorizada, new int[] {codEmpresa},true);

        }

        public static void NegarSolicitacao(int codEmpresa, int Id)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando
            (
            string.Format(@"UPDATE Historico..SolicitaLiberacao SET Status ='N',UsrResponsavel ='',TipoUsr ='' where Id=  {0}   and CodEmpresa = {1}", Id,codEmpresa),
             120, CommandType.Text), eTipoReplicacao.Priorizada, new int[] { codEmpresa },true);

        }




    }
}
