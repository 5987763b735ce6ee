/*
 * Reads and writes active-ingredient records, each a numeric code plus a description, in the
 * ProdPrincipioAtivo table. The three Buscar overloads open a DataBaseHelper reader and copy the
 * CodPrincipioAtivo and Descricao columns into new instances. Salvar hands a whole instance to
 * DbHelper. On insert, Salvar first calls MaxCodigo so the new code is one above the current
 * highest. ContaDependentes counts the Produto rows that point at a code.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdPrincipioAtivo
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public Int64 CodPrincipioAtivo
        {
            get;
            set;
        } = 0;

        [Required(ErrorMessage = "A descrição do principio ativo deve conter 2 ou mais caracteres.")]
        [MinLength(2, ErrorMessage = "A descrição do principio ativo deve conter 2 ou mais caracteres.")]
        [MaxLength(255, ErrorMessage = "A descrição do principio ativo deve conter no máximo 255 caracteres.")]
        public string Descricao
        {
            get;
            set;
        } = string.Empty;

        /// <summary>
        /// This value is built on demand from the stored code and description, so it is flagged
        /// NAO_MAPEADA; code 12 with description "Ibuprofeno" gives "12 | Ibuprofeno".
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string ProdPrincipioAtivoFull
        {
            get
            {
                return string.Format("{0} | {1}", this.CodPrincipioAtivo, this.Descricao);
            }
        }

        public static List<ProdPrincipioAtivo> Buscar()
        {
            DataBaseHelper dbHelper = new DataBaseHelper();

            dbHelper.LimparParametros();
            IDataReader dr = dbHelper.GetDataReader("SELECT CodPrincipioAtivo, Descricao FROM ProdPrincipioAtivo", false, CommandType.Text);

            List<ProdPrincipioAtivo> lstProdPrincipioAtivo = new List<ProdPrincipioAtivo>();

            // The using block disposes the reader once every row has been copied, and also when a
            // conversion throws.
            using (dr)
                while (dr.Read())
                    lstProdPrincipioAtivo.Add(new ProdPrincipioAtivo
                    {
                        Descricao = dr["Descricao"].ToString(),
                        CodPrincipioAtivo = dr["CodPrincipioAtivo"].ToInt64()
                    });

            return lstProdPrincipioAtivo;
        }

        public static List<ProdPrincipioAtivo> Buscar(string where)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();

            dbHelper.LimparParametros();
            // The text is appended after the table name with one space, so it must carry its own
            // WHERE keyword, as in "WHERE Descricao LIKE 'A%'". An empty string returns every row,
            // as the overload without arguments does.
            IDataReader dr = dbHelper.GetDataReader("SELECT CodPrincipioAtivo, Descricao FROM ProdPrincipioAtivo " + where, false, CommandType.Text);

            List<ProdPrincipioAtivo> lstProdPrincipioAtivo = new List<ProdPrincipioAtivo>();

            using (dr)
                while (dr.Read())
                    lstProdPrincipioAtivo.Add(new ProdPrincipioAtivo
                    {
                        Descricao = dr["Descricao"].ToString(),
                        CodPrincipioAtivo = dr["CodPrincipioAtivo"].ToInt64()
                    });

            return lstProdPrincipioAtivo;
        }

        public static Int64 MaxCodigo()
        {
            object obj = DataBaseExtensoes.GetMaxId("ProdPrincipioAtivo", "CodPrincipioAtivo");
            return obj.ToInt64();
        }

        /// <summary>
        /// Retorna a quantidade de dependentes para um determinado principio ativo
        /// </summary>
        public static Int64 ContaDependentes(int codPrincipioAtivo)
        {
            object obj = DataBaseExtensoes.GetCountOnForeignkey("Produto", "CodPrincipioAtivo", codPrincipioAtivo);
            return obj.ToInt64();
        }

        /// <summary>
        /// For INSERIR the code is replaced with MaxCodigo() + 1, so a current highest code of 41
        /// gives the new row 42. Other modes keep the code already on obj. The result is whatever
        /// ExecuteNonQueryObjeto returns, run without replication.
        /// </summary>
        public static int Salvar(ProdPrincipioAtivo obj, eTipoPersistencia persistencia)
        {
            if (persistencia == eTipoPersistencia.INSERIR)
                obj.CodPrincipioAtivo = (MaxCodigo() + 1);

            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteNonQueryObjeto<ProdPrincipioAtivo>(obj, persistencia, eTipoReplicacao.NENHUM);
        }

        public static ProdPrincipioAtivo Buscar(int codPrincipioAtivo)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();

            dbHelper.LimparParametros();
            dbHelper.AddParametros("@CodPrincipioAtivo", codPrincipioAtivo);

            IDataReader dr = dbHelper.GetDataReader(@"SELECT CodPrincipioAtivo, Descricao FROM ProdPrincipioAtivo WHERE CodPrincipioAtivo = @CodPrincipioAtivo;", false, CommandType.Text);

            // When no row matches, this default instance is returned unchanged, with code 0 and an
            // empty description, rather than null.
            ProdPrincipioAtivo obj = new ProdPrincipioAtivo();
            using (dr)
                while (dr.Read())
                {
                    obj.Descricao = dr["Descricao"].ToString();
                    obj.CodPrincipioAtivo = dr["CodPrincipioAtivo"].ToInt64();
                }

            return obj;
        }
    }
}
