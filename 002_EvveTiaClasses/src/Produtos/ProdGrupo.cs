/*
 * Reads and writes product groups, each a code and a description, in the ProdGrupo table. The
 * three Buscar overloads open a DataBaseHelper reader, copy CodGrupo and Descricao into new
 * objects and close the reader before returning. Salvar hands the whole object to DbHelper for
 * persistence, first assigning the next code on insert. ContaDependentes counts Produto rows that
 * carry a given group code.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdGrupo : EvveTia.Classes.AcessoDados.Gerenciador
    {
        [Required(ErrorMessage = "A descrição do grupo deve conter 2 ou mais caracteres.")]
        [MinLength(2, ErrorMessage = "A descrição do grupo deve conter 2 ou mais caracteres.")]
        [MaxLength(100, ErrorMessage = "A descrição do grupo deve conter no máximo 100 caracteres.")]
        public string Descricao { get; set; } = string.Empty;
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodGrupo { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string ProdGrupoFull => string.Format("{0} | {1}", CodGrupo, Descricao);
        public static List<ProdGrupo> Buscar()
        {
            DataBaseHelper Db = new DataBaseHelper();
            Db.LimparParametros();
            var Reader = Db.GetDataReader("SELECT CodGrupo, Descricao FROM ProdGrupo");
            var List = new List<ProdGrupo>();
            while (Reader.Read())
                List.Add(new ProdGrupo()
                {
                    Descricao = Reader["Descricao"].ToString(),
                    CodGrupo = Reader["CodGrupo"].ToInt32()
                });
            Reader.Close();
            return List;
        }
        public static List<ProdGrupo> Buscar(string where)
        {
            DataBaseHelper Db = new DataBaseHelper();
            Db.LimparParametros();
            // The where text is appended verbatim after the table name, so it must be a complete
            // clause such as "WHERE CodGrupo > 5"; an empty string returns every group.
            var Reader = Db.GetDataReader($"SELECT CodGrupo, Descricao FROM ProdGrupo {where}");
            var List = new List<ProdGrupo>();
            while (Reader.Read())
                List.Add(new ProdGrupo()
                {
                    Descricao = Reader["Descricao"].ToString(),
                    CodGrupo = Reader["CodGrupo"].ToInt32()
                });
            Reader.Close();
            return List;
        }
        public static int MaxCodigo()
        {
            return DataBaseExtensoes.GetMaxId("ProdGrupo", "CodGrupo").ToInt32();
        }
        public static int ContaDependentes(int codGrupo)
        {
            return DataBaseExtensoes.GetCountOnForeignkey("Produto", "CodGrupo", codGrupo).ToInt32();
        }
        public static int Salvar(ProdGrupo obj, eTipoPersistencia persistencia)
        {
            if (persistencia == eTipoPersistencia.Insert)
                obj.CodGrupo = MaxCodigo() + 1;
            DbHelper db = new DbHelper();
            return db.ExecuteNonQueryObjeto(obj, persistencia, eTipoReplicacao.Unica);
        }
        
        public static ProdGrupo Buscar(int codGrupo)
        {
            DataBaseHelper Db = new DataBaseHelper();
            Db.LimparParametros();
            Db.AddParametros("@CodGrupo", codGrupo);
            var Reader = Db.GetDataReader(@"SELECT CodGrupo, Descricao FROM ProdGrupo WHERE CodGrupo = @CodGrupo;");
            // When no row matches, the caller gets a blank group with CodGrupo 0 and empty
            // Descricao rather than null; if several rows matched, the last one read would win.
            ProdGrupo obj = new ProdGrupo();
            while (Reader.Read())
            {
                obj.Descricao = Reader["Descricao"].ToString();
                obj.CodGrupo = Reader["CodGrupo"].ToInt32();
            }
            Reader.Close();
            return obj;
        }

    }
}
