/*
 * Runs a fixed set of stored procedures in the DETNEW database, with one public method per
 * procedure, all routed through a single private helper. Each call creates a new DataBaseHelper,
 * clears its parameters and executes the procedure with no arguments. The class holds no state, so
 * calls are independent of one another, and any order between the procedures is left to the
 * caller.
 */
using DalviZa.Db;

namespace EvveTia.Classes.Financeiro
{
    public class RMD
    {
        #region Métodos Privados

        /// <summary>
        /// Prefixes the procedure name with "DETNEW.." so it resolves in that database under the
        /// default schema, and runs it as CommandType.StoredProcedure. Clearing the parameters
        /// first means the call passes no arguments to the procedure.
        /// </summary>
        private void ExecProceduresRMD(string procedure)
        {
            DataBaseHelper DBHelper = new DataBaseHelper();
            DBHelper.LimparParametros();
            DBHelper.ExecuteNonQuery("DETNEW.." + procedure, eTipoReplicacao.DEFAULT, null, true, System.Data.CommandType.StoredProcedure);
        }

        #endregion

        #region Métodos Públicos

        public void ExecProcedureATENDIMENTOS()
        {
            ExecProceduresRMD("ATENDIMENTOS");
        }

        public void ExecProcedureATENDIMENTOS_VENDEDOR()
        {
            ExecProceduresRMD("ATENDIMENTOS_VENDEDOR");
        }

        public void ExecProcedureCOMPRA_DIARIA()
        {
            ExecProceduresRMD("COMPRA_DIARIA");
        }

        public void ExecProcedureLimparIndices()
        {
            ExecProceduresRMD("LimparIndices");
        }

        public void ExecProcedurePERFIL()
        {
            ExecProceduresRMD("PERFIL");
        }

        public void ExecProcedurePERFIL_VENDEDOR_SIMILAR_GENERICO()
        {
            ExecProceduresRMD("PERFIL_VENDEDOR_SIMILAR_GENERICO");
        }

        public void ExecProcedurePONTOS_VENDEDOR()
        {
            ExecProceduresRMD("PONTOS_VENDEDOR");
        }

        public void ExecProcedureRENTABILIDADE_ACUMULADA()
        {
            ExecProceduresRMD("RENTABILIDADE_ACUMULADA");
        }

        public void ExecProcedureRENTABILIDADE_DIARIA()
        {
            ExecProceduresRMD("RENTABILIDADE_DIARIA");
        }

        public void ExecProcedureTICKETMEDIO_VENDEDOR()
        {
            ExecProceduresRMD("TICKETMEDIO_VENDEDOR");
        }

        public void ExecProcedureVenda_FormaPagto()
        {
            ExecProceduresRMD("Venda_FormaPagto");
        }

        #endregion
    }
}
