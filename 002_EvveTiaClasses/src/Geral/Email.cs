/*
 * Maps the Email account table in DETNEW and offers static reads: every account, the account
 * linked to a company, and the greatest Id. It also reads and writes the last message number kept
 * for each company in the general configuration. Both Buscar overloads select the same column
 * list, which Gerenciador turns into Email objects.
 */
using System.Collections.Generic;
using System.Data;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using DalviZa.Util;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class Email
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Id { get; set; }
        public string Nome { get; set; }
        public string Endereco { get; set; }
        public string Senha { get; set; }
        public int Porta { get; set; }
        public bool SSL { get; set; }
        public string Smtp { get; set; }
        public bool EmEmpresa { get; set; }
        public string Pop { get; set; }
        public int PortaPop { get; set; }

        #region Métodos Estáticos
        /// <summary>
        /// Retorna uma lista com todos os 'e-mails'
        /// </summary>
        /// <returns>Lista com todos os 'e-mails'</returns>
        public static List<Email> Buscar()
        {
            var cmdSql = new StringBuilder();

            cmdSql.Append("Select Id,Nome,Endereco,Senha, ");
            cmdSql.Append("Smtp,EmEmpresa,SSL,Porta,Pop,PortaPop ");
            cmdSql.Append("From Email ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();

            return Gerenciador.ListT<Email>(cmd);
        }

        /// <summary>
        /// Retorna o 'e-mail' vinculado à empresa
        /// </summary>
        /// <returns>'E-mail' da empresa</returns>
        public static Email Buscar(int codEmpresa)
        {
            var cmdSql = new StringBuilder();

            cmdSql.Append("Select Id,Nome,Endereco,Senha, ");
            cmdSql.Append("Smtp,EmEmpresa,SSL,Porta,Pop,PortaPop ");
            cmdSql.Append("From Email ");
            // codEmpresa is an int concatenated into the SQL text. The subquery picks the idemail
            // values of that company's EmpresaNF rows, so the account is found through
            // EmpresaNf.IdEmail.
            cmdSql.Append("Where Id in(select idemail from detnew..empresanf where codempresa = " + codEmpresa + ")");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();

            return Gerenciador.Find<Email>(cmd);
        }

        public static int GetNumUltMsg(int codEmpresa)
        {
            // Reads the setting keyed C_NumUltEmail_ followed by the company code. The "0" prefix
            // lets a null setting convert to 0 and leaves digits unchanged: "42" becomes "042" and
            // then 42.
            return System.Convert.ToInt32("0" + DataBaseExtensoes.GetConfiguracaoGeral("C_NumUltEmail_" + codEmpresa));
        }

        public static void SetNumUltMsg(int codEmpresa, int NumeroMsg)
        {
            // Writes under the same key that GetNumUltMsg reads, so both methods must keep the
            // C_NumUltEmail_ prefix identical.
            DataBaseExtensoes.GravarConfigGeral("C_NumUltEmail_" + codEmpresa, NumeroMsg.ToString());
        }

        /// <summary>
        /// Retorna ultima id
        /// </summary>
        /// <returns></returns>
        public static int MaxId()
        {
            // Passes a new Email and the column name to Gerenciador.MaxValue and converts the
            // returned value to int.
            return Gerenciador.MaxValue(new Email(), "Id").ConvertTo<int>();
        }
        #endregion
    }
}
