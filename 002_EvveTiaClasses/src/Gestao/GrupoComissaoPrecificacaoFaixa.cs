/*
 * Reads and replaces the commission bands of each commission group and pricing table, each band
 * pairing a discount level with a commission percentage. BuscarGrupoComissaoFaixa reads the band
 * table alone. BuscarGrupoComissaoPrecificacao adds the pricing description through inner joins,
 * and PreencherPrecificacao lists the distinct pricing tables a group has bands for. Bands are
 * replaced by DeletarFaixas followed by InserirFaixaComissao, both run directly through DAL
 * without a replication option.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Gestao
{
    [DataBase(NOME = "Detnew..")]
    public class GrupoComissaoPrecificacaoFaixa
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodGrupoComissao { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPrecificacao { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public decimal FaixaDesconto { get; set; }

        /// <summary>
        /// All four stored columns carry the key attribute, so a band is identified by its full set
        /// of values.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public decimal PercentualComissao { get; set; }

        /// <summary>
        /// Not selected by any query in this class.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoGrupoComissao { get; set; }

        /// <summary>
        /// Filled only by the two joined queries, BuscarGrupoComissaoPrecificacao and
        /// PreencherPrecificacao.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoPrecificacao { get; set; }

        /// <summary>
        /// No join is made, so band rows are returned even when the group or pricing table no
        /// longer has its own row.
        /// </summary>
        public static List<GrupoComissaoPrecificacaoFaixa> BuscarGrupoComissaoFaixa(int CodPrecificacao, int CodGrupoComissao)
        {
            var sb = new StringBuilder();
            sb.Append("select CodGrupoComissao, CodPrecificacao, FaixaDesconto, PercentualComissao from detnew..GrupoComissaoPrecificacaoFaixa ");
            sb.Append("  where CodPrecificacao = " + CodPrecificacao.ToString() + " and CodGrupoComissao = " + CodGrupoComissao.ToString());
            
            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sb.ToString();

            return Gerenciador.ListT<GrupoComissaoPrecificacaoFaixa>(dbCommand);
        }

        /// <summary>
        /// Removes every band of the group for the pricing table, so a following
        /// InserirFaixaComissao starts from nothing.
        /// </summary>
        public static void DeletarFaixas(int codPrecificacao, int CodGrupoComissao)
        {
            EvveTia.Classes.AcessoDados.DAL.ExecuteNonQuery(AcessoDados.CommandSql.Select(String.Format("DELETE FROM DETNEW..[GrupoComissaoPrecificacaoFaixa] WHERE CodPrecificacao = {0} and CodGrupoComissao = {1} ", codPrecificacao, CodGrupoComissao)));
        }

        public static void InserirFaixaComissao(List<GrupoComissaoPrecificacaoFaixa> grupoComissaoFaixa)
        {
            StringBuilder sql = new StringBuilder();

            // Each band becomes one INSERT line in a single batch, with both decimal values passed
            // through Geral.LimpaPrecoSql; an empty list sends nothing.
            foreach (GrupoComissaoPrecificacaoFaixa item in grupoComissaoFaixa)
                sql.AppendLine(String.Format("INSERT INTO DETNEW..[GrupoComissaoPrecificacaoFaixa] ([CodGrupoComissao], [CodPrecificacao],[FaixaDesconto],[PercentualComissao]) VALUES ({0},{1},{2},{3});",
                                                         item.CodGrupoComissao, item.CodPrecificacao, Geral.Geral.LimpaPrecoSql(item.FaixaDesconto), Geral.Geral.LimpaPrecoSql(item.PercentualComissao)));

            if (sql.ToString().Length > 0)
                EvveTia.Classes.AcessoDados.DAL.ExecuteNonQuery(AcessoDados.CommandSql.Select(sql.ToString()));

        }

        public static List<GrupoComissaoPrecificacaoFaixa> BuscarGrupoComissaoPrecificacao(int CodPrecificacao, int CodGrupoComissao)
        {
            // Unlike BuscarGrupoComissaoFaixa, the inner joins drop bands whose group or pricing
            // table row is gone.
            var sql = string.Format(@"
select gc.CodGrupoComissao,
	   gcp.CodPrecificacao,
	   gcp.FaixaDesconto,
	   gcp.PercentualComissao,
	   pp.DescricaoPrecificacao 
from 
detnew..GrupoComissao gc
inner join detnew..GrupoComissaoPrecificacaoFaixa gcp on gcp.CodGrupoComissao = gc.CodGrupoComissao
inner join detnew..ProdPrecificacao pp on pp.CodPrecificacao = gcp.CodPrecificacao

where gcp.CodPrecificacao = {0} and gcp.CodGrupoComissao = {1}

order by pp.DescricaoPrecificacao", CodPrecificacao, CodGrupoComissao);

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sql;

            return Gerenciador.ListT<GrupoComissaoPrecificacaoFaixa>(dbCommand);
        }

        public static List<GrupoComissaoPrecificacaoFaixa> PreencherPrecificacao(int CodGrupoComissao)
        {
            // Distinct folds the bands of one pricing table into one row, and band values are not
            // selected. For example, group 2 with bands 10 and 20 on pricing table 5 gives a
            // single row for table 5.
            var sql = string.Format(@"

select distinct gcp.CodPrecificacao,
	   gc.CodGrupoComissao,
	   pp.DescricaoPrecificacao 
from 
detnew..GrupoComissao gc
inner join detnew..GrupoComissaoPrecificacaoFaixa gcp on gcp.CodGrupoComissao = gc.CodGrupoComissao
inner join detnew..ProdPrecificacao pp on pp.CodPrecificacao = gcp.CodPrecificacao

where gc.CodGrupoComissao = {0}

order by pp.DescricaoPrecificacao", CodGrupoComissao);

            var dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sql;

            return Gerenciador.ListT<GrupoComissaoPrecificacaoFaixa>(dbCommand);
        }
    }
}
