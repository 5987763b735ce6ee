/*
 * Manages commission groups in GrupoComissao and keeps their per-pricing-table bands in
 * GrupoComissaoPrecificacaoFaixa in step with them. Creating a group also seeds one band per
 * existing pricing table, and deleting a group removes its bands. Adding or removing a pricing
 * table is mirrored into every group's bands. Every write goes through DbHelper with company-wide
 * replication, and reads map rows with GetListaObjetos.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvveTia.Classes.Gestao
{
    [DataBase(NOME = "Detnew..")]
    public class GrupoComissao
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodGrupoComissao { get; set; }

        public string DescricaoGrupoComissao { get; set; }

        public string DescricaoPrecificacao { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int CodPrecificacao { get; set; }

        /// <summary>
        /// Not selected by either search here, which read only the code and description.
        /// </summary>
        public List<GrupoComissaoPrecificacaoFaixa> GrupoComissaoPrecificacaoFaixa { get; set; }

        public static List<GrupoComissao> BuscarTodosGruposComissao()
        {
            string sql = "select CodGrupoComissao, DescricaoGrupoComissao from DETNEW..GrupoComissao ";
            return new DbHelper().GetListaObjetos<GrupoComissao>(DbHelper.CriarComando(sql));
        }

        public static int MaxCodigo()
        {
            return Convert.ToInt32(DataBaseExtensoes.GetMaxId("GrupoComissao", "CodGrupoComissao"));
        }

        public static void AtualizarDescricaoGrupoComissao(int CodGrupoComissao, string Descricao)
        {
            // Single quotes are doubled so the text stays one SQL literal, so Loja's becomes
            // 'Loja''s'. A null description formats as an empty string and stores ''.
            string sql = String.Format("update detnew..GrupoComissao set DescricaoGrupoComissao = '{0}'  where CodGrupoComissao = {1} ;", Descricao?.Replace("'", "''"), CodGrupoComissao);
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static List<GrupoComissao> BuscarGrupoComissao(int CodGrupoComissao)
        {
            string sql = String.Format(" select CodGrupoComissao, DescricaoGrupoComissao from DETNEW..GrupoComissao where CodGrupoComissao = {0}  order by DescricaoGrupoComissao  ", CodGrupoComissao);
            return new DbHelper().GetListaObjetos<GrupoComissao>(DbHelper.CriarComando(sql));
        }

        public static void Inserir(int CodGrupoComissao, string Descricao)
        {
            // Both statements run in one command. Every pricing table in ProdPrecificacao gets a
            // starting band with FaixaDesconto 100 and PercentualComissao 0, so with three pricing
            // tables the new group starts with three band rows.
            string sql = String.Format("insert into detnew..GrupoComissao (CodGrupoComissao, DescricaoGrupoComissao) values({0}, '{1}' );  insert into DETNEW..GrupoComissaoPrecificacaoFaixa (CodGrupoComissao, CodPrecificacao, FaixaDesconto, PercentualComissao) select {2}, CodPrecificacao, 100, 0 from DETNEW..ProdPrecificacao; ", CodGrupoComissao, Descricao?.Replace("'", "''"), CodGrupoComissao);
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void Deletar(int CodGrupoComissao)
        {
            // The group and its bands are removed in one command, so no band rows stay behind
            // under a deleted code.
            string sql = "DELETE FROM DETNEW..GrupoComissao WHERE CodGrupoComissao = " + CodGrupoComissao.ToString() + "; DELETE FROM DETNEW..GrupoComissaoPrecificacaoFaixa WHERE CodGrupoComissao = " + CodGrupoComissao.ToString() + ";";
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void DeletarPrecificacaoGrupoComissao(int codPrecificacao)
        {
            string sql = String.Format("DELETE FROM DETNEW..GrupoComissaoPrecificacaoFaixa WHERE CodPrecificacao = {0} ", codPrecificacao);
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void AddNovaPrecificacaoGrupoComissao(int codPrecificacao)
        {
           // Groups are taken from existing band rows rather than from GrupoComissao, so a group
           // with no bands gets none. With groups 1 and 2 each having bands, two rows are added at
           // FaixaDesconto 100 and 0 percent.
           string sql = String.Format(@"insert into detnew..GrupoComissaoPrecificacaoFaixa
select CodGrupoComissao,
	   {0},
	   100,
	   0

from (
select distinct CodGrupoComissao 
from DETNEW..GrupoComissaoPrecificacaoFaixa
) as result
", codPrecificacao);
           new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static int VerificaExistGrupoComissaoCadastrado()
        {
            var dbHelper =new DbHelper();
            // The "0" prefix makes a null scalar convert to 0, and a count such as 5 reads as
            // "05", which is still 5.
            var retorno = Convert.ToInt32("0" + dbHelper.ExecuteScalar(DbHelper.CriarComando("select COUNT(*) from DETNEW..GrupoComissao"), false));
            return retorno;
        }
    }
}
