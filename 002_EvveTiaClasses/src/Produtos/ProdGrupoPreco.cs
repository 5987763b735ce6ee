/*
 * Keeps price groups (a code and a description). The validation attributes require a description
 * of 2 to 100 characters. Reads go through DataBaseHelper with manual mapping. Writes go through
 * the generic DbHelper mapper with ADM replication, and an insert takes the current maximum code
 * plus one. ContaDependentes counts the Produto rows that use a group.
 */
using System;
using System.Collections.Generic;
using System.Data;

using EvveTia.Classes.Config;

using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdGrupoPreco
    {
        #region    Propriedades da Classe
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodGrupoPreco { get; set; }
        [System.ComponentModel.DataAnnotations.Required(ErrorMessage = "A descrição do grupo de preço deve conter 2 ou mais caracteres.")]
        [System.ComponentModel.DataAnnotations.MinLength(2, ErrorMessage = "A descrição do grupo de preço deve conter 2 ou mais caracteres.")]
        [System.ComponentModel.DataAnnotations.MaxLength(100, ErrorMessage = "A descrição do grupo de preço deve conter no máximo 100 caracteres.")]
        public string Descricao { get; set; } = String.Empty;

        /// <summary>
        /// Display text for the group. Example: code 3 with description "Varejo" gives "3 |
        /// Varejo". It is not mapped, so it is never written.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string ProdGrupoPrecoFull { get { return $"{this.CodGrupoPreco} | {this.Descricao}"; } }
        #endregion Propriedades da Classe

        #region    Metodos
        public static List<ProdGrupoPreco> Buscar()
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            using (IDataReader leitor = dbHelper.GetDataReader("SELECT CodGrupoPreco, Descricao FROM ProdGrupoPreco"))
            {
            List<ProdGrupoPreco> lstRetorno = new List<ProdGrupoPreco>();
            while (leitor.Read())
                lstRetorno.Add(new ProdGrupoPreco()
                {
                    Descricao = leitor["Descricao"].ToString(),                    
                    CodGrupoPreco = leitor["CodGrupoPreco"].ToInt32(),                    
                });
            return lstRetorno;
            }
        }
        /// <summary>
        /// The where text is appended after a space exactly as given, so it must be a complete
        /// clause such as a WHERE or ORDER BY; an empty string returns all rows.
        /// </summary>
        public static List<ProdGrupoPreco> Buscar(string where)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            using (IDataReader leitor = dbHelper.GetDataReader("SELECT CodGrupoPreco, Descricao FROM ProdGrupoPreco " + where))
            {
            List<ProdGrupoPreco> lstRetorno = new List<ProdGrupoPreco>();
            while (leitor.Read())
                lstRetorno.Add(new ProdGrupoPreco()
                {
                    Descricao = leitor["Descricao"].ToString(),
                    CodGrupoPreco = leitor["CodGrupoPreco"].ToInt32(),                    
                });
            return lstRetorno;
            }
        }
        /// <summary>
        /// When no row matches, the result is a new object with code 0 and an empty description,
        /// not null.
        /// </summary>
        public static ProdGrupoPreco Buscar(int codGrupoPreco)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            dbHelper.AddParametros("@CodGrupoPreco", codGrupoPreco);
            using (IDataReader leitor = dbHelper.GetDataReader("SELECT CodGrupoPreco, Descricao FROM ProdGrupoPreco where CodGrupoPreco = @CodGrupoPreco;"))
            {
            ProdGrupoPreco _ProdGrupoPreco = new ProdGrupoPreco();
            while (leitor.Read())
            {
                _ProdGrupoPreco.Descricao = leitor["Descricao"].ToString();
                _ProdGrupoPreco.CodGrupoPreco = leitor["CodGrupoPreco"].ToInt32();
            }
            return _ProdGrupoPreco;
            }
        }
        /// <summary>
        /// Counts the Produto rows whose CodGrupoPreco equals the given code.
        /// </summary>
        public static int ContaDependentes(int codGrupoPreco)
        {
            return DataBaseExtensoes.GetCountOnForeignkey("Produto", "CodGrupoPreco", codGrupoPreco).ToInt32();
        }
        public static int MaxCodigo()
        {
            return DataBaseExtensoes.GetMaxId("ProdGrupoPreco", "CodGrupoPreco").ToInt32();
        }
        /// <summary>
        /// On INSERT the code is assigned here. Example: a maximum of 7 gives 8. Other modes keep
        /// the object's own code. The mapper's integer result is returned.
        /// </summary>
        public static int Salvar(ProdGrupoPreco obj, eTipoPersistencia persistencia)
        {
            if (persistencia == eTipoPersistencia.INSERT)
                obj.CodGrupoPreco = MaxCodigo() + 1;
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteNonQueryObjeto<ProdGrupoPreco>(obj, persistencia, eTipoReplicacao.ADM);
        }
        #endregion Metodos
    }
}
