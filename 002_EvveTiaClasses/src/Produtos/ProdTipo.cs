/*
 * Holds product types from the PRODTIPO table, each an int code and a description of 2 to 100
 * characters. Buscar loads every row through a DataBaseHelper reader. MaxCodigo and
 * ContaDependentes each read a single value through DataBaseExtensoes. Salvar numbers new rows
 * from MaxCodigo before passing them to DbHelper.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..", TABELA = "PRODTIPO")]
    public class ProdTipo
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodTipoProduto
        {
            get;
            set;
        } = 0;

        [Required(ErrorMessage = "A descrição do tipo deve conter 2 ou mais caracteres.")]
        [MinLength(2, ErrorMessage = "A descrição do tipo deve conter 2 ou mais caracteres.")]        
        [MaxLength(100, ErrorMessage = "A descrição do tipo deve conter no máximo 100 caracteres.")]
        public string Descricao
        {
            get;
            set;
        } = string.Empty;

        [Coluna(NAO_MAPEADA = true)]
        public string ProdTipoFull
        {
            get {
                    // Code 3 with description "Genérico" formats as "3 | Genérico".
                    return string.Format("{0} | {1}", this.CodTipoProduto, this.Descricao);
                }
        }

        public static List<ProdTipo> Buscar()
        {
            DataBaseHelper dbHelper = new DataBaseHelper();

            dbHelper.LimparParametros();
            List<ProdTipo> lstProdTipo = new List<ProdTipo>();

            // The reader is declared in the using statement, so it is disposed when the loop ends
            // or when a row fails to convert.
            using (IDataReader dr = dbHelper.GetDataReader("SELECT CodTipoProduto, Descricao FROM ProdTipo", false, CommandType.Text))
            {
                while (dr.Read())
                    lstProdTipo.Add(new ProdTipo
                    {
                        Descricao = dr["Descricao"].ToString(),                    
                        CodTipoProduto = dr["CodTipoProduto"].ToInt32()
                    });
            }

            return lstProdTipo;
        }

        public static int MaxCodigo()
        {
            object obj = DataBaseExtensoes.GetMaxId("ProdTipo", "CodTipoProduto");
            return obj.ToInt32();
        }

        /// <summary>
        /// Retorna a quantidade de dependentes para um determinado tipo
        /// </summary>
        public static int ContaDependentes(int codTipo)
        {
            // Counts the Produto rows whose CodTipoProduto equals codTipo; a nonzero result means
            // products still refer to this type.
            object obj = DataBaseExtensoes.GetCountOnForeignkey("Produto", "CodTipoProduto", codTipo);
            return obj.ToInt32();
        }

        public static int Salvar(ProdTipo obj, eTipoPersistencia persistencia)
        {
            // On INSERIR the code becomes the highest existing code plus one, so a highest code of
            // 7 gives 8. Other modes keep the code already on obj.
            if (persistencia == eTipoPersistencia.INSERIR)
                obj.CodTipoProduto = (MaxCodigo() + 1);

            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteNonQueryObjeto<ProdTipo>(obj, persistencia, eTipoReplicacao.NENHUM);
        }
    }
}
