/*
 * Lists companies from the EmpresaNF table. BuscarCodigos returns only their integer codes. Buscar
 * returns full Empresa entries and keeps them in a static list shared by all callers. The first
 * Buscar call queries the database and fills that list; later calls copy the list instead of
 * querying again.
 */
using System.Collections.Generic;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Geral
{
    public class Empresa : Pessoa
    {
        /// <summary>
        /// Static cache filled by Buscar. While it holds any entry, Buscar returns its contents
        /// without querying, so newer companies appear only after the list is emptied.
        /// </summary>
        public static List<Empresa> Empresas = new List<Empresa>();
        public string Codigo { get; set; }
        public string NomeFantasia { get; set; }
        public string RazaoSocial { get; set; }
        public long CNPJ { get; set; }
        public string Telefone { get; set; }
        public string DescEtiq { get; set; }
        public long InscEst { get; set; }

        public Empresa()
        {

        }

        /// <summary>
        /// Puts the name in RazaoSocial. DescEtiq stays null here, unlike the entries built by
        /// Buscar.
        /// </summary>
        public Empresa(string Codigo, string Nome)
        {
            this.Codigo = Codigo;
            RazaoSocial = Nome;
        }

        public static List<int> BuscarCodigos()
        {
            var lista = new List<int>();

            // DISTINCT applies to code and name together, so a code stored with two different
            // names is added to the list twice.
            var sql = "SELECT DISTINCT CodEmpresa,RazaoSocial from DETNEW..EmpresaNF order by codEmpresa ";

            var dr = DAL.GetDataReader(CommandSql.Select(sql));

            while (dr.Read())
            {
                lista.Add(System.Convert.ToInt32(dr.GetValue(0)));
            }

            return lista;
        }

        public static List<Empresa> Buscar()
        {
            var lista = new List<Empresa>();

            if (Empresas.Count > 0)
            {
                // Returns a new list holding the cached objects. Callers can add or remove items
                // without touching the cache, but the Empresa objects themselves are shared.
                lista.AddRange(Empresas);
                return lista;
            }

            var sql = "select distinct CodEmpresa, RazaoSocial, cnpj from soldarenNEW..EmpresaNF ORDER BY CodEmpresa";


            Empresa empresa;

            var dr = DAL.GetDataReader(CommandSql.Select(sql));
            while (dr.Read())
            {
                empresa = new Empresa
                {
                    Codigo = dr.GetValue(0).ToString(),
                    RazaoSocial = System.Convert.ToString(dr.GetValue(1)),
                    CNPJ = System.Convert.ToInt64(dr.GetValue(2))
                };
                // Builds the label from code and name: code 5 and name X give "5 - X".
                empresa.DescEtiq = empresa.Codigo + " - " + empresa.RazaoSocial;
                lista.Add(empresa);
            }

            // Appends a pseudo-entry with code -1 that stands for all companies. It always comes
            // last and is cached along with the real entries.
            lista.Add(new Empresa { Codigo = "-1", RazaoSocial = "TODAS", DescEtiq = "-1 - TODAS" });
            Empresas = lista;
            return lista;
        }
    }
}
