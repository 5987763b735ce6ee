/*
 * Maintains rows linking a conveniado code to store codes in DETNEW..ConveniadoLoja. Saving sends
 * all inserts as one batched command, deleting clears every row for a code, and reading maps rows
 * back into objects.
 */
using DalviZa.Db;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace EvveTia.Classes.Convenio
{
    public class ConveniadoLoja
    {
        public int CodLoja { get; set; }
        public long CodConveniado { get; set; }

        /// <summary>
        /// A null list throws at the foreach. An empty list leaves the builder empty, so the method
        /// returns false without calling the database. Duplicate pairs are inserted as given.
        /// </summary>
        public static bool GravarLojasConveniado(List<ConveniadoLoja> conveniadoLojas)
        {
            DataBaseHelper db = new DataBaseHelper();
            db.LimparParametros();
            var sb = new System.Text.StringBuilder();

            foreach (ConveniadoLoja c in conveniadoLojas)
                sb.AppendLine($@"INSERT INTO DETNEW..ConveniadoLoja(CodLoja,CodConveniado) VALUES ({c.CodLoja}, {c.CodConveniado});");

            if (sb.Length <= 0) return false;

            db.ExecuteNonQuery(sb.ToString(), DalviZa.Db.eTipoReplicacao.DESCONSIDERAR_SALVAR_COM_TRIGGER_FUNCTION_INSERT, null, true, CommandType.Text);

            return true;
        }

        public static bool DeletarLojasConveniado(long codConveniado)
        {
            // A zero or negative code returns false without issuing the DELETE.
            if (codConveniado <= 0) return false;

            var db = new DataBaseHelper();
            db.LimparParametros();
            db.ExecuteNonQuery($@"DELETE FROM DETNEW..ConveniadoLoja WHERE CodConveniado = {codConveniado};", DalviZa.Db.eTipoReplicacao.DESCONSIDERAR_SALVAR_COM_TRIGGER_FUNCTION_INSERT, null, true, CommandType.Text);

            return true;
        }

        public static List<ConveniadoLoja> GetConveniadoLojas(long codPessoa)
        {
            // For non-positive codes this returns an empty list rather than querying.
            if (codPessoa <= 0) return new List<ConveniadoLoja>();

            var db = new DbHelper();
            return db.GetListaObjetos<ConveniadoLoja>(DbHelper.CriarComando($"select CodConveniado, CodLoja from detnew..ConveniadoLoja where CodConveniado = {codPessoa};", 120, CommandType.Text));
        }
    }
}
