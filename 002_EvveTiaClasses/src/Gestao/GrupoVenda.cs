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
    public class GrupoVenda
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodGrupoVenda { get; set; }

        public string Descricao { get; set; }

        public int CodPrecificacao { get; set; }

        public static List<GrupoVenda> Listar()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("SELECT 0 as CodGrupoVenda,'TODOS' as Descricao UNION ALL Select Distinct CodGrupoVenda, Descricao ");
            sql.Append("From DETNEW..GrupoVenda ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<GrupoVenda>(cmd);
        }

        public static List<GrupoVenda> Buscar()
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select Distinct CodGrupoVenda, Descricao,CodPrecificacao ");
            sql.Append("From DETNEW..GrupoVenda ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<GrupoVenda>(cmd);
        }

        public static int ProxCodigo()
        {
            // The next code is the reported maximum CodGrupoVenda plus one, so 7 yields 8.
            return Convert.ToInt32(Gerenciador.MaxValue(new GrupoVenda(), "CodGrupoVenda")) + 1;
        }

        public static void Gravar(List<GrupoVenda> Gm)
        {
            Gerenciador.ExecuteBlockCommand<GrupoVenda>(Gm);
        }

        public static void Excluir(GrupoVenda gm)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQueryObjeto<GrupoVenda>(gm, eTipoPersistencia.Excluir);

        }

        public static List<ProdPrecificacao> BuscarDetalhes(int CodGrupoVenda)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select GrupoVenda.CodPrecificacao, DescricaoPrecificacao,");
            sql.Append("0 as MargemLucro,0 as PercComissao,'' as AlteraPreco, ");
            // Unlike GrupoMeta.BuscarDetalhes, this query returns Agrupador as a constant empty
            // string and no Tipo or meta columns, matching a class that has no such properties.
            sql.Append("'' as Arredondamento,0 as ValorArredondamento,'' as Agrupador,0 as TipoComissao  ");
            sql.Append("From DETNEW..GrupoVenda INNER JOIN DETNEW..PRODPRECIFICACAO on ProdPrecificacao.CodPrecificacao = GrupoVenda.CodPrecificacao ");
            sql.Append(" WHERE GrupoVenda.CodGrupoVenda =" + CodGrupoVenda.ToString());

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<ProdPrecificacao>(cmd);
        }
    }
}
