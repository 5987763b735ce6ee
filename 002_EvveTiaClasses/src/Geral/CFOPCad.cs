/*
 * Reads the fiscal operation code table CFOPCad of DETNEW in several shapes. The shapes are: all
 * codes with Tipo shortened to E or S, one code by value, only codes linked to a nature of
 * operation, all codes in numeric order, and a fixed set of return codes. Every method only
 * selects and maps rows through Gerenciador.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class CFOPCad
    {
        public string CFOP { get; set; }
        public string DescricaoCFOP { get; set; }
        public string Aplicacao { get; set; }
        public string Tipo { get; set; }
        public int CodNatOper { get; set; }
        public string CodigoPlanoConta { get; set; }

        public static List<CFOPCad> Busca()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CFOP,DescricaoCFOP,Aplicacao, ");
            // Tipo 'ENTRADA' becomes 'E' and any other value, null included, becomes 'S';
            // CodNatOper is not selected, so it stays 0.
            sql.Append("case when Tipo = 'ENTRADA' then 'E' else 'S' end Tipo, CodigoPlanoConta ");
            sql.Append("From CFOPCad ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<CFOPCad>(cmd);
        }

        public static CFOPCad Busca(string Cfop)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CFOP,DescricaoCFOP,Aplicacao, ");
            // This single-code form also leaves out CodigoPlanoConta, so that property stays null.
            sql.Append("case when Tipo = 'ENTRADA' then 'E' else 'S' end Tipo ");
            sql.Append("From CFOPCad ");
            sql.Append("Where CFOP = @1 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", Cfop));
            return Gerenciador.Find<CFOPCad>(cmd);
        }

        /// NF-e
        public static List<CFOPCad> Busca(int CodNatOper = 0)
        {
            // A call with no arguments binds to the parameterless Busca, so this overload is
            // reached only with an explicit int; it keeps rows whose CodNatOper is above 0 and
            // returns Tipo as stored, not shortened.
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CFOP,DescricaoCFOP,Tipo,CodNatOper ");
            sql.Append("From CFOPCad ");
            sql.Append("Where CodNatOper > 0 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<CFOPCad>(cmd);
        }

        public static List<CFOPCad> ListaGeralCfop()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CFOP,DescricaoCFOP,Tipo,CodNatOper ");
            sql.Append("From CFOPCad ");
            // Casting to bigint sorts numerically, so '999' comes before '5102'; it needs every
            // CFOP to hold digits only.
            sql.Append("order by Cast(Cfop as bigint) ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<CFOPCad>(cmd);
        }
        public static List<CFOPCad> ListaGeralCfopDevolucao()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CFOP,DescricaoCFOP,Tipo,CodNatOper ");
            sql.Append("From CFOPCad where CFOP in ('5202','6202', '5411', '6411') ");
            sql.Append("order by Cast(Cfop as bigint) ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<CFOPCad>(cmd);
        }
    }
}
