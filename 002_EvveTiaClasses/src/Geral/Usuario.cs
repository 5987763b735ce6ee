/*
 * Represents a system user keyed by Login in DETNEW.. and offers lookups that build SQL text,
 * using column aliases where the source names differ from this class. The list queries run through
 * DAL.ObjectCommand and Gerenciador.ListT. The single lookup uses DataBaseHelper.GetObjeto.
 * Operators come from a separate CAIXA..Usuarios table.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class Usuario
    {
        /// <summary>
        /// New instances start with this login text instead of null.
        /// </summary>
        public Usuario()
        {
            Login = "Usuario Sistema";
        }

        public int CodPessoa { get; set; }
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public string Login { get; set; }
        public string Senha { get; set; }
        public string Tipo { get; set; }
        public string Departamento { get; set; }
        public DateTime DataAlteracao { get; set; }
        public int CodZonaPreco { get; set; }


        /// <summary>
        /// DataAlteracao is not selected, so it keeps its default value in the results.
        /// </summary>
        public static List<Usuario> Buscar()
        {
            StringBuilder Comando = new StringBuilder();
            Comando.Append("Select CodPessoa,CodEmpresa,Login, ");
            Comando.Append("Senha,Tipo,Departamento, CodZonaPreco ");
            Comando.Append("From DETNEW..Usuario ORDER BY Login");

            IDbCommand com = DAL.ObjectCommand();
            com.CommandText = Comando.ToString();

            return Gerenciador.ListT<Usuario>(com);

        }

        public static Usuario Buscar(string Login)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            StringBuilder comando = new StringBuilder();
            comando.Append("Select CodPessoa,CodEmpresa,Login, ");
            comando.Append("Senha,Tipo,Departamento, CodZonaPreco  ");
            // Each single quote in Login is doubled, so a'b becomes 'a''b' in the SQL. A null
            // Login produces WHERE Login=''.
            comando.Append("From DETNEW..Usuario WHERE Login='" + Login?.Replace("'", "''") + "'");
            return dbHelper.GetObjeto<Usuario>(comando.ToString());
        }

        public static List<Usuario> BuscarOperadores()
        {
            StringBuilder Comando = new StringBuilder();
            // Departamento is fixed to 'A', and CodZonaPreco is not selected. Nothing links
            // EmpresaNf to Usuarios, so every operator is returned once for each EmpresaNf row of
            // company NumeroLoja. If that company has no row, nothing is returned.
            Comando.Append(string.Format("Select Codigo_usr as CodPessoa, CodEmpresa, Login_usr as Login, Senha_Usr as Senha, Tipo_usr as Tipo, 'A' as Departamento from CAIXA..Usuarios, DETNEW..EmpresaNf  WHERE CodEmpresa = {0} order by login_usr", Geral.NumeroLoja));
            IDbCommand com = DAL.ObjectCommand();
            com.CommandText = Comando.ToString();
            return Gerenciador.ListT<Usuario>(com);
        }

        public static List<Usuario> BuscarEntregadores()
        {
            StringBuilder Comando = new StringBuilder();
            // Only users with Tipo 'E' are returned. CodEmpresa is read from EmpresaNf, so every
            // row carries company NumeroLoja rather than the user's own code.
            Comando.Append(string.Format("SELECT CodPessoa, EmpresaNf.CodEmpresa, Login, Senha, Tipo, Departamento,CodZonaPreco FROM DETNEW..Usuario, DETNEW..EmpresaNf  WHERE EmpresaNf.CodEmpresa = {0} AND Usuario.Tipo = 'E' ORDER BY Login", Geral.NumeroLoja));
            IDbCommand com = DAL.ObjectCommand();
            com.CommandText = Comando.ToString();
            return Gerenciador.ListT<Usuario>(com);
        }
    }
}
