/*
 * Reads and writes the DETNEW..GrupoMeta table, whose queries treat one group code as possibly
 * spanning several rows that differ by CodPrecificacao and Tipo. Listar returns one row per
 * distinct group header. BuscarTipos and BuscarDetalhes look into the rows of a single group.
 * ProxCodigo supplies a new code before Gravar saves a whole list through Gerenciador, and Excluir
 * deletes one object through DbHelper.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using EvveTia.Classes.Produtos;

using EvveTia.Classes.AcessoDados;
using System.Data;
using System.Data.Common;
using DalviZa.Db;
namespace EvveTia.Classes.Gestao
{
    [DataBase(NOME = "DETNEW..")]
    public class GrupoMeta
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodGrupoMeta { get; set; }

        public string Descricao { get; set; }

        public int CodPrecificacao { get; set; }

        public string Agrupador { get; set; }

        public float MetaG1 { get; set; }

        public float MetaG2 { get; set; }

        public string Tipo { get; set; }

        public static List<GrupoMeta> Listar()
        {
            StringBuilder sql = new StringBuilder();
            
            // Only four columns are selected, so CodPrecificacao, Agrupador and Tipo get no value
            // from this query. DISTINCT folds a group's rows into one when they share description
            // and both metas: two rows for group 5 with equal Descricao, MetaG1 and MetaG2 come
            // back once.
            sql.Append("Select Distinct CodGrupoMeta, Descricao,MetaG1,MetaG2 ");
            sql.Append("From DETNEW..GrupoMeta ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<GrupoMeta>(cmd);
        }

        public static int ProxCodigo()
        {
            // The next code is one more than the maximum that MaxValue reports for CodGrupoMeta,
            // so a maximum of 41 gives 42.
            return Convert.ToInt32(Gerenciador.MaxValue(new GrupoMeta(), "CodGrupoMeta")) + 1;
        }

        public static void Gravar(List<GrupoMeta> Gm)
        {
             // The whole list is passed to Gerenciador in a single block call.
             Gerenciador.ExecuteBlockCommand<GrupoMeta>(Gm);
        }

        public static void Excluir(GrupoMeta gm)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQueryObjeto<GrupoMeta>(gm, eTipoPersistencia.Excluir);

        }

        public static List<string> BuscarTipos(int CodGrupoMeta)
        {
            List<string> Tipos = new List<string>();


            using (IDataReader reader = EvveTia.Classes.AcessoDados.DAL.GetDataReader(CommandSql.Select("Select distinct Tipo FRom DETNEW..GrupoMeta Where CodGrupoMeta=" + CodGrupoMeta.ToString())))
            {
                while (reader.Read())
                {
                    // Convert.ToString turns a NULL Tipo into an empty string, so such rows appear
                    // in the list as "".
                    Tipos.Add(Convert.ToString(reader.GetValue(0)));
                }
            }


            return Tipos;
        }

        public static List<ProdPrecificacao> BuscarDetalhes(int CodGrupoMeta)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select GrupoMeta.CodPrecificacao, DescricaoPrecificacao,");
            // Fields of ProdPrecificacao with no source in this join are filled with the constants
            // 0 or empty string, while Agrupador, Tipo and both metas come from the group row.
            sql.Append("0 as MargemLucro,0 as PercComissao,'' as AlteraPreco, ");
   sql.Append("'' as Arredondamento,0 as ValorArredondamento,GrupoMeta.Agrupador,0 as TipoComissao, GrupoMeta.Tipo, GrupoMeta.MetaG1, GrupoMeta.MetaG2 ");
            // The inner join leaves out group rows whose CodPrecificacao has no match in
            // PRODPRECIFICACAO.
            sql.Append("From DETNEW..GrupoMeta INNER JOIN DETNEW..PRODPRECIFICACAO on ProdPrecificacao.CodPrecificacao = GrupoMeta.CodPrecificacao ");
            sql.Append(" WHERE GrupoMeta.CodGrupoMeta =" + CodGrupoMeta.ToString());

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<ProdPrecificacao>(cmd);
        }
    }
}
