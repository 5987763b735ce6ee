/*
 * Manages prescription entry headers in SNGPC..RecImsCab, whose items live in RecImsItens under
 * the same CodEmpresa and NumLanc. A new entry takes its number from ProxNumLanc and is then
 * written with its items by GravarLanc. ListaReceitas merges these headers with the older
 * SNGPC..Receitas records and tags each row with TipoLanc 2 or 1. RecImsItens.ListaItensIms uses
 * that tag to pick the item query. ExcluirLanc removes a header and its items, and
 * AtualizarStatusExportacao flags pending rows as exported.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "SNGPC..")]
    public class RecImsCab : Gerenciador
    {
        private DateTime _dataInicialLanc;
        private DateTime _dataFinalLanc;
        private bool _apenasPrescritoresComCRM;

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }

        public DateTime DataLanc { get; set; }

        public DateTime HoraLanc { get; set; }

        public DateTime DataPresc { get; set; }

        public string RegistroPresc { get; set; }

        public string RegEnviado { get; set; }

        public string ConselhoPresc { get; set; }

        public string UfPresc { get; set; }

        public int CodVendedor { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string NomePresc { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int TipoLanc { get; set; }

        public RecImsCab()
        {
        }

        /// <summary>
        /// Stores the date range and the CRM-only flag in private fields; none of the database
        /// columns are set.
        /// </summary>
        public RecImsCab(DateTime dataInicial, DateTime dataFinal, bool apenasPrescritoresComCRM)
        {
            _dataInicialLanc = dataInicial;
            _dataFinalLanc = dataFinal;
            _apenasPrescritoresComCRM = apenasPrescritoresComCRM;
        }

        public static long ProxNumLanc(int codEmpresa)
        {
            
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("Select ");
            // Isnull makes a store with no entries start from 0.
            sbSql.Append("Isnull(Max(NumLanc),0)  ");
            sbSql.Append("From SNGPC..RecImsCab ");
            sbSql.Append("Where CodEmpresa = @codEmpresa ");
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            // Returns the highest number for the store plus one. For example, with a current max
            // of 41 the next entry is 42, and with no rows it is 1.
            return DAL.ExecuteScalar(cmd).ToObjectInt64() + 1;
        }

        public static void GravarLanc(RecImsCab recImsCab, List<RecImsItens> lstRecImsItens)
        {
            List<IDbCommand> listIDbCommand = new List<IDbCommand>();
            // The header insert is queued before the item commands, and the whole list is executed
            // in one ExecuteListCommand call.
            listIDbCommand.Add(CommandSql.Insert<RecImsCab>(recImsCab));
            listIDbCommand.AddRange(ListObjectCommand(lstRecImsItens, 1));
            DAL.ExecuteListCommand(listIDbCommand);
        }

        public static List<RecImsCab> ListaReceitas(int codEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("Select ");
            sbSql.Append("RC.CodEmpresa,RC.CodVendedor, ");
            sbSql.Append("RC.NumLanc,RC.DataLanc,RC.RegEnviado, ");
            sbSql.Append("RC.HoraLanc,RC.DataPresc,RC.RegistroPresc, ");
            sbSql.Append("RC.UfPresc,RC.ConselhoPresc, ");
            // NomePresc comes from a subquery matching registration, state and council. It is null
            // when no prescriber matches.
            sbSql.Append("( ");
            sbSql.Append("Select Max(PR.Nome_Presc) From SNGPC..Prescritores PR ");
            sbSql.Append("Where RC.RegistroPresc = PR.Registro_Presc ");
            sbSql.Append("And RC.UfPresc = PR.Uf_Presc ");
            sbSql.Append("And RC.ConselhoPresc = PR.Conselho_Presc ");
            sbSql.Append(") NomePresc, ");
            sbSql.Append("2 TipoLanc ");
            sbSql.Append("From SNGPC..RecImsCab RC  ");
            sbSql.Append("Where RC.CodEmpresa = @codEmpresa ");
            sbSql.Append("And RC.DataLanc Between @dataInicial And @dataFinal ");

            // UNION ALL pairs columns by position, so both selects must keep the same column order
            // and compatible types.
            sbSql.Append("Union All ");
            sbSql.Append("Select ");
            sbSql.Append("RC.Loja_Rec CodEmpresa, ");
            sbSql.Append("case   ");
            // A seller code that is null, 0 or not numeric becomes 10; otherwise it is cast to
            // int.
            sbSql.Append("  When Isnull(RC.CodVendedor_Rec,0) = 0 then 10  ");
            sbSql.Append("  When Isnumeric(RC.CodVendedor_Rec) = 0 then 10  ");
            sbSql.Append("  else Cast(RC.CodVendedor_Rec as int)  ");
            sbSql.Append("End CodVendedor,  ");
            sbSql.Append("RC.Id_Rec NumLanc, ");
            // Data_Rec is cast to Date so the range check ignores the time part, while DataPresc
            // keeps the full value. HoraLanc is the server's current time because Receitas has no
            // separate time column here.
            sbSql.Append("cast(RC.Data_Rec as Date) DataLanc, ");
            sbSql.Append("RC.EnvioIMS RegEnviado, ");
            sbSql.Append("GetDate()HoraLanc, ");
            sbSql.Append("RC.Data_Rec DataPresc, ");
            sbSql.Append("PR.Registro_Presc RegistroPresc,  ");
            sbSql.Append("PR.Uf_Presc UfPresc, ");
            sbSql.Append("PR.Conselho_Presc ConselhoPresc, ");
            sbSql.Append("PR.Nome_Presc NomePresc, ");
            sbSql.Append("1 TipoLanc ");
            sbSql.Append("From SNGPC..Receitas RC ");
            sbSql.Append("Inner Join SNGPC..Prescritores PR ");
            sbSql.Append("On RC.Prescritor_Rec = PR.Id_Presc ");
            sbSql.Append("Where RC.Loja_Rec = @codEmpresa ");
            sbSql.Append("And cast(RC.Data_Rec as Date) Between @dataInicial And @dataFinal ");
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            return ListT<RecImsCab>(cmd);
        }

        public static List<RecImsCab> ResumoLancVendedores(int codEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            StringBuilder sbSql = new StringBuilder();
            // Each returned object carries only CodVendedor and a per-seller entry count, which is
            // placed in NumLanc.
            sbSql.Append("Select RC.CodVendedor, ");
            sbSql.Append("Isnull(Count(RC.NumLanc),0)NumLanc ");
            sbSql.Append("From RecImsCab RC  ");
            sbSql.Append("Where RC.CodEmpresa = @codEmpresa ");
            sbSql.Append("And RC.DataLanc Between @dataInicial And @dataFinal ");
            sbSql.Append("Group By RC.CodVendedor ");
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            return ListT<RecImsCab>(cmd);
        }

        /// <summary>
        /// Deletes only from RecImsCab and RecImsItens; entries from the older Receitas table are
        /// not touched by this method.
        /// </summary>
        public static void ExcluirLanc(int codEmpresa, long numLanc)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("Delete ");
            sbSql.Append("From SNGPC..RecImsCab ");
            sbSql.Append("Where NumLanc = @numLanc ");
            sbSql.Append("And CodEmpresa = @codEmpresa ");
            List<IDbCommand> listComando = new List<IDbCommand>();
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));
            listComando.Add(cmd);

            sbSql = new StringBuilder();
            sbSql.Append("Delete ");
            sbSql.Append("From SNGPC..RecImsItens ");
            sbSql.Append("Where NumLanc = @numLanc ");
            sbSql.Append("And CodEmpresa = @codEmpresa ");
            // The items delete reuses the same parameter names and values, so it removes exactly
            // the items of the header deleted above.
            cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));
            listComando.Add(cmd);
            DAL.ExecuteListCommand(listComando);
            
            
        }

        /// <summary>
        /// Marks every pending 'N' row as sent in both tables. Type 0 sets RegEnviado on RecImsCab
        /// and EnvioIMS on Receitas; any other value sets RegEnvCLUP and EnvioCLUP.
        /// </summary>
        public static void AtualizarStatusExportacao(int Tipo)
        {
            List<IDbCommand> lstCommand = new List<IDbCommand>();
            IDbCommand cmd;
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("Update SNGPC..RecImsCab Set ");
            // The two if blocks test Tipo in opposite order but pair the same branches: 0 goes to
            // the IMS columns and anything else goes to the CLUP columns.
            if (Tipo != 0)
            {
                sbSql.Append("RegEnvCLUP = 'S' ");
                sbSql.Append("Where RegEnvCLUP = 'N' ");
            }
            else
            {
                
                sbSql.Append("RegEnviado = 'S' ");
                sbSql.Append("Where RegEnviado = 'N' ");
            }

            cmd = DAL.ObjectCommand(sbSql.ToString());
            lstCommand.Add(cmd);

            sbSql = new StringBuilder();
            sbSql.Append("Update SNGPC..Receitas Set ");
            if (Tipo == 0) {
                sbSql.Append("EnvioIMS = 'S' ");
                sbSql.Append("Where EnvioIMS = 'N' ");
            }
            else
            {
                sbSql.Append("EnvioCLUP = 'S' ");
                sbSql.Append("Where EnvioCLUP = 'N' ");
            }

            cmd = DAL.ObjectCommand(sbSql.ToString());
            lstCommand.Add(cmd);
            // Both updates go out together in one list.
            DAL.ExecuteListCommand(lstCommand);
        }
    }
}
