/*
 * Holds the accountant data of one company, keyed by CodEmpresa, one record per company key.
 * NewContador and UpdateContador pass the whole object to DbHelper with replication on and return
 * its int result. ListaContador joins city, state and company names for display, and FindContador
 * reads one company's row through a parameter.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class ContabilContador
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public string NomeContador { get; set; }
        public string CPF { get; set; }
        public string CRC { get; set; }
        public string CNPJ { get; set; }
        public string CEP { get; set; }
        public string Endereco { get; set; }
        public string Complemento { get; set; }
        public string NumeroCasa { get; set; }
        public string Bairro { get; set; }
        public string Telefone { get; set; }
        public string Fax { get; set; }
        public string Email { get; set; }
        public int CodCidade { get; set; }
        public int CodUf { get; set; }

        /// <summary>
        /// These four display fields are filled by the joins in ListaContador.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomeCidade { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string NomeEmpresa { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string NomeEstado { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Sigla { get; set; }

        public ContabilContador()
        {
            // New objects target company 1 unless changed; text fields start empty rather than
            // null.
            CodEmpresa = 1;
            NomeContador = string.Empty;
            CPF = string.Empty;
            CRC = string.Empty;
            CNPJ = string.Empty;
            CEP = string.Empty;
            Endereco = string.Empty;
            Complemento = string.Empty;
            NumeroCasa = string.Empty;
            Bairro = string.Empty;
            Telefone = string.Empty;
            Fax = string.Empty;
            Email = string.Empty;
            CodCidade = 0;
            CodUf = 0;
        }


        public static int NewContador(ContabilContador contador)
        {
            var _help = new DbHelper();
            return _help.ExecuteNonQueryObjeto(contador, eTipoPersistencia.Inserir, eTipoReplicacao.Sim);
        }

        public static int UpdateContador(ContabilContador contador)
        {
            var _help = new DbHelper();
            return _help.ExecuteNonQueryObjeto(contador, eTipoPersistencia.Alterar,eTipoReplicacao.Sim);
        }

        public static List<ContabilContador> ListaContador()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select C.CodEmpresa,C.NomeContador,C.CPF,C.CRC,C.CNPJ,C.CEP, ");
            sql.Append("C.Endereco,C.NumeroCasa,C.Complemento, C.Bairro,C.Telefone,C.Fax,C.Email,C.CodCidade, M.Nome NomeCidade,E.RazaoSocial NomeEmpresa,");
            // CodUf comes from the city row M, not from the stored C.CodUf, so the listed state
            // always follows the city.
            sql.Append("M.CodUf,UF.Nome AS NomeEstado, UF.Sigla ");
            // The inner joins drop an accountant whose city code has no Cidades row, or whose
            // company is missing from EmpresaNf or EstadosUF has no matching state.
            sql.Append("From ContabilContador C Inner Join Cidades M On C.CodCidade = M.CodMunicipio ");
            sql.Append("INNER JOIN EstadosUF UF ON UF.CodUf = M.CodUf ");
            sql.Append("Inner Join  EmpresaNf E On C.CodEmpresa = E.CodEmpresa");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<ContabilContador>(cmd);
        }

        /// <summary>
        /// Returns what Gerenciador.Find gives for company codigoEmpresa; this query has none of
        /// the display joins used by ListaContador.
        /// </summary>
        public static ContabilContador FindContador(int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(CommandSql.SelectObjectToFieldsSql(new ContabilContador()));
            sql.Append("Where CodEmpresa = @1 ");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codigoEmpresa));
            return Gerenciador.Find<ContabilContador>(cmd);
        }
    }
}
