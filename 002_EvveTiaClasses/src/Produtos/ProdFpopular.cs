/*
 * Stores a product's unit, package quantity and price for each company in ProdFpopular, keyed by
 * product and company. Buscar lists all rows and Find reads one by both keys. GetByAllCodProduto
 * lists a product's rows with the company's name and Cnpj in Loja. Salvar replaces a row through
 * Delete followed by a mapped insert. Loja is filled only by GetByAllCodProduto.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;

using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdFpopular
    {
        #region    Propriedades da Classe
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        /// <summary>
        /// Loja is not a mapped column, so Salvar does not write it.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public EmpresaNf Loja { get; set; }
        public string UN { get; set; }
        public int QuantEmb { get; set; }
        public float Preco { get; set; }
        #endregion Propriedades da Classe

        #region    Metodos

        public static List<ProdFpopular> Buscar()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select CodProduto,UN, ");
            sb.Append("QuantEmb,Preco , CodEmpresa ");
            sb.Append("From DETNEW..ProdFpopular ");

            IDbCommand comando = DAL.ObjectCommand();
            comando.CommandText = sb.ToString();

            List<ProdFpopular> clista = Gerenciador.ListT<ProdFpopular>(comando);

            return clista;
        }

        /// <summary>
        /// Both key parts are passed as parameters, so at most one row matches.
        /// </summary>
        public static ProdFpopular Find(long codProduto, int codEmpresa)
        {
            string query = "Select CodProduto, UN, QuantEmb, Preco, CodEmpresa From DETNEW..ProdFpopular Where CodProduto = @1 and CodEmpresa = @2";
            IDbCommand dbCommand = DbHelper.CriarComando(query);
            dbCommand.AddParametros("@1", codProduto);
            dbCommand.AddParametros("@2", codEmpresa);
            return new DbHelper().GetObjeto<ProdFpopular>(dbCommand);
        }

        /// <summary>
        /// The rows are mapped by hand because the joined company columns go into the nested Loja
        /// object. The inner join drops rows whose company has no EmpresaNf entry.
        /// </summary>
        public static List<ProdFpopular> GetByAllCodProduto(long codProduto)
        {
            string query = "Select CodProduto, UN, QuantEmb, Preco, emp.CodEmpresa,emp.RazaoSocial, emp.Cnpj From DETNEW..ProdFpopular pf inner join detnew..empresanf emp on pf.CodEmpresa = emp.CodEmpresa Where CodProduto = @1 ";
            IDbCommand dbCommand = DbHelper.CriarComando(query);
            dbCommand.AddParametros("@1", codProduto);
            List<ProdFpopular> lstRetorno = new List<ProdFpopular>();
            using (IDataReader dr = new DbHelper().GetDataReader(dbCommand))
            while (dr.Read())
            {
                lstRetorno.Add(
                    new ProdFpopular()
                    {
                        CodEmpresa = dr["CodEmpresa"].ToInt32(),
                        CodProduto = dr["CodProduto"].ToInt64(),
                        Preco = dr["Preco"].ToFloat(),
                        QuantEmb = dr["QuantEmb"].ToInt32(),
                        UN = dr["UN"].ToString(),
                        Loja = new EmpresaNf()
                        {
                            CodEmpresa = dr["CodEmpresa"].ToInt32(),
                            RazaoSocial = dr["RazaoSocial"].ToString(),
                            Cnpj = dr["Cnpj"].ToString(),
                        }
                    });
            }
            return lstRetorno;
        }

        /// <summary>
        /// Removes the row with both keys; it does nothing when the row is absent.
        /// </summary>
        public static void Delete(long codProduto, int codEmpresa)
        {
            string query = "Delete From DETNEW..ProdFpopular Where CodProduto = @1 and CodEmpresa = @2";
            IDbCommand dbCommand = DbHelper.CriarComando(query);
            dbCommand.AddParametros("@1", codProduto);
            dbCommand.AddParametros("@2", codEmpresa);
            new DbHelper().ExecuteNonQuery(dbCommand);
        }

        /// <summary>
        /// Deleting before inserting lets the same call save a new row or replace an existing one
        /// without a separate update.
        /// </summary>
        public static void Salvar(ProdFpopular fp)
        {
            Delete(fp.CodProduto, fp.CodEmpresa);
            new DbHelper().ExecuteNonQueryObjeto(fp, eTipoPersistencia.INSERT);
        }

        #endregion Metodos
    }
}
