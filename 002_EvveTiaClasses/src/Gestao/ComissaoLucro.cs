/*
 * Stores and maintains one commission percentage per company, salesperson and pricing table in the
 * DETNEW ComissaoLucro table. Reads build SQL text and map rows with Gerenciador.ListT, while
 * almost all writes go through DbHelper with company-wide replication. Seeding inserts a 0 percent
 * row for each combination: for everything, for one new salesperson, or for one new pricing table.
 * The table's primary key covers the three codes, so an insert fails when a combination already
 * exists, and LimparComissaoLucro or the Deleta methods must clear it first.
 * RestaurarComissaoLucro creates the table when it is missing before seeding.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Gestao
{
    [DataBase(NOME = "Detnew..")]
    public class ComissaoLucro
    {

        public int CodEmpresa { get; set; }

        public int CodVendedor { get; set; }

        public int CodPrecificacao { get; set; }

        public decimal PercentComissao { get; set; }

        /// <summary>
        /// Filled only by BuscarComissaoLucroVendedor from ProdPrecificacao.DescricaoPrecificacao;
        /// the left join leaves it null when the pricing code has no ProdPrecificacao row.
        /// </summary>
        public string Precificacao { get; set; }

        #region Busca

        /// <summary>
        /// Returns the salesperson's rows across all companies, sorted by pricing description; the
        /// code is an int, so the text spliced into the SQL is always a number.
        /// </summary>
        public static List<ComissaoLucro> BuscarComissaoLucroVendedor(int CodVendedor)
        {
            var sb = new StringBuilder();
            sb.Append("select CodEmpresa, CodVendedor, ComissaoLucro.CodPrecificacao, ProdPrecificacao.DescricaoPrecificacao as Precificacao,  PercentComissao ");
            sb.Append("from DETNEW..ComissaoLucro left join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ComissaoLucro.CodPrecificacao  ");
            sb.Append(" where CodVendedor =  " + CodVendedor.ToString() + " order by ProdPrecificacao.DescricaoPrecificacao  ");
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sb.ToString();

            return Gerenciador.ListT<ComissaoLucro>(dbCommand);
        }

        /// <summary>
        /// Returns every row of every company; the description column is not selected, so the left
        /// join only serves the sort by description.
        /// </summary>
        public static List<ComissaoLucro> BuscarComissaoLucro()
        {
            var sb = new StringBuilder();
            sb.Append("select CodEmpresa, COdVendedor, ComissaoLucro.CodPrecificacao, PerCentComissao ");
            sb.Append("from DETNEW..ComissaoLucro left join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ComissaoLucro.CodPrecificacao order by ProdPrecificacao.DescricaoPrecificacao   ");
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sb.ToString();

            return Gerenciador.ListT<ComissaoLucro>(dbCommand);
        }

        #endregion

        #region Grava


        /// <summary>
        /// Runs an insert pass and then an update pass over the same list, both with company-wide
        /// replication.
        /// </summary>
        public static void Gravar(List<ComissaoLucro> Gm)
        {
            var dbHelper = new DbHelper();
            dbHelper.ExecuteNonQueryLista<ComissaoLucro>(Gm, eTipoPersistencia.INCLUIR, eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
            dbHelper.ExecuteNonQueryLista<ComissaoLucro>(Gm, eTipoPersistencia.UPDATE, eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void Atualizar(List<ComissaoLucro> listaDeComissaoLucro) 
        {
            // Builds one UPDATE per item, each wrapped by DbHelper.CriarComando, so an empty list
            // yields an empty command list.
            var listaComandos = listaDeComissaoLucro.Select(comissaoLucro => DbHelper.CriarComando(comissaoLucro.CrieComandoDeUpdate(comissaoLucro))).ToList();

            var dbHelper = new DbHelper();
            dbHelper.ExecuteNonQueryListaComandos(listaComandos, eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        /// <summary>
        /// Uses only its argument and never the instance it is called on; the row is matched on all
        /// three key codes, so a combination without a row changes nothing.
        /// </summary>
        public string CrieComandoDeUpdate(ComissaoLucro comissaoLucro)
        {
            return String.Format("Update DETNEW..ComissaoLucro SET PercentComissao = {0}  WHERE CodEmpresa = {1}  AND CodPrecificacao = '{2}' AND  CodVendedor = {3} ",
                                         Geral.Geral.LimpaPrecoSql(comissaoLucro.PercentComissao), comissaoLucro.CodEmpresa, comissaoLucro.CodPrecificacao, comissaoLucro.CodVendedor);
        }
        #endregion Grava

        public void LimparComissaoLucro()
        {
            var dbHelper = new DbHelper();
            var sql = "truncate table detnew..ComissaoLucro ";
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sql;
            // Truncate empties the table for every company at once; unlike the other writes it
            // passes no replication option.
            dbHelper.ExecuteScalar(new SqlCommand(dbCommand.CommandText), transaction: false);
        }

        public void RestaurarComissaoLucro()
        {
            // The insert below needs the table, so it is created first when the system catalog
            // shows it missing.
            if (VerificaExistComissaoLucro() == 0)
            {
                RecriaComissaoLucro();
            }

            var sb = new StringBuilder();
            // The distinct keeps one row per combination even when ProdPrecificacaoSoldaren lists a
            // pricing table more than once for a company.
            sb.Append(@"
insert into DETNEW..ComissaoLucro

select CodEmpresa,
	   CodVendedor,
	   CodPrecificacao,
	   PercentComissao
	   	    
from (

select distinct ProdPrecificacao.CodPrecificacao,
	   0 as PercentComissao,
	   EmpresaNf.CodEmpresa,
	   Vendedor.CodVendedor
	    

from DETNEW..EmpresaNf
inner join DETNEW..Vendedor on Vendedor.CodEmpresa = EmpresaNf.CodEmpresa
inner join DETNEW..ProdPrecificacaoSoldaren on ProdPrecificacaoSoldaren.CodEmpresa = EmpresaNf.CodEmpresa
inner join detnew..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ProdPrecificacaoSoldaren.CodPrecificacao

) as Restult ");
            
            var dbHelper = new DbHelper();
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sb.ToString();
            // Inner joins mean a company without salespeople or without ProdPrecificacaoSoldaren
            // links seeds nothing. For example, company 1 with salespeople 10 and 11, linked to
            // pricing tables 3 and 4, seeds four rows, all at 0.
            dbHelper.ExecuteNonQuery(new SqlCommand(dbCommand.CommandText), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);

        }

        public static int VerificaExistComissaoLucro()
        {
            var dbHelper = new DbHelper();
            // Returns how many user tables named ComissaoLucro exist in DETNEW. Prefixing "0"
            // turns the scalar into text before conversion, so a count of 1 becomes "01" and
            // converts to 1, while a null result becomes "0" and converts to 0.
            var retorno = Convert.ToInt32("0" + dbHelper.ExecuteScalar(new SqlCommand("SELECT COUNT(*) FROM DETNEW..SYSOBJECTS WHERE XTYPE = 'U' AND NAME = 'ComissaoLucro' "), transaction: false));
            return retorno;
        }

        public static int VerificaExistComissaoLucroCadastrada()
        {
            var dbHelper = new DbHelper();
            // Counts all rows of the table across companies; the same "0" prefix maps a null
            // scalar to 0.
            var retorno = Convert.ToInt32("0" + dbHelper.ExecuteScalar(DbHelper.CriarComando("select count(*) from detnew..ComissaoLucro"), transaction: false));
            return retorno;
        }

        public static void AddNovoVendedor(int CodEmpresa, int CodVendedor)
        {
            // Seeds one 0 percent row for the salesperson per distinct pricing table linked to the
            // company in ProdPrecificacaoSoldaren; a company with no links inserts nothing, and
            // the company code fills both the selected value and the filter.
            string sql = string.Format(@"
insert into DETNEW..ComissaoLucro

select {0},
	   {1},
	   CodPrecificacao,
	   PercentComissao
	   	    
from (

select distinct ProdPrecificacao.CodPrecificacao,
	   0 as PercentComissao,
	   EmpresaNf.CodEmpresa
	    

from DETNEW..EmpresaNf
inner join DETNEW..ProdPrecificacaoSoldaren on ProdPrecificacaoSoldaren.CodEmpresa = EmpresaNf.CodEmpresa
inner join detnew..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ProdPrecificacaoSoldaren.CodPrecificacao

where EmpresaNf.CodEmpresa = {2}

) as Restult
 ", CodEmpresa, CodVendedor, CodEmpresa);
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sql;
            var dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(new SqlCommand(dbCommand.CommandText), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        /// <summary>
        /// Adds a 0 percent row for a new pricing table to every salesperson of every company,
        /// without checking ProdPrecificacaoSoldaren; it fails if any of those rows already exist.
        /// </summary>
        public static void AddNovaPrecificacao(int CodPrecificacao)
        {
            string sql = string.Format(@" insert into DETNEW..ComissaoLucro 
select CodEmpresa,
	   CodVendedor,
	   {0},
	   PercentComissao
	   	    
from (

select 0 as PercentComissao,
	   EmpresaNf.CodEmpresa,
	   Vendedor.CodVendedor
	    

from DETNEW..EmpresaNf
inner join detnew..Vendedor on Vendedor.CodEmpresa = EmpresaNf.CodEmpresa

) as Restult ",CodPrecificacao);

            var dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void RecriaComissaoLucro()
        {
            var dbHelper = new DbHelper();
            // The CREATE TABLE script fails if the table already exists, which is why
            // RestaurarComissaoLucro checks VerificaExistComissaoLucro first.
            dbHelper.ExecuteNonQuery( DbHelper.CriarComando(RetornarCriacaoComissaoLucro()), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void DeletaComissaLucro(int CodEmpresa, int CodVendedor)
        {
            // Removes every pricing-table row of one salesperson in one company, which lets
            // AddNovoVendedor run again for them without a key conflict.
            string sql = string.Format("delete from detnew..ComissaoLucro where CodEmpresa = {0} and CodVendedor = {1} ", CodEmpresa, CodVendedor);
            var dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static void DeletaPrecificacaoComissaoLucro(int CodPrecificacao)
        {
            // Removes one pricing table from every company and salesperson, clearing the way for
            // AddNovaPrecificacao with the same code.
            string sql = string.Format("delete from detnew..ComissaoLucro where CodPrecificacao = {0} " , CodPrecificacao);
            var dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(sql), eTipoReplicacao.REPLICA_EMPRESA_SEMPRE);
        }

        public static string RetornarCriacaoComissaoLucro()
        {
            // PercentComissao is numeric(18,2), so SQL Server rounds the stored value to two
            // decimals, for example 2.345 to 2.35. The clustered key on the three codes is what
            // makes duplicate seeding fail.
            var sql = @" USE [DETNEW]

SET ANSI_NULLS ON

SET QUOTED_IDENTIFIER ON


CREATE TABLE [dbo].[ComissaoLucro](
	[CodEmpresa] [int] NOT NULL,
	[CodVendedor] [int] NOT NULL,
	[CodPrecificacao] [int] NOT NULL,
	[PercentComissao] [numeric](18, 2) NOT NULL,
 CONSTRAINT [PK_ComissaoLucro] PRIMARY KEY CLUSTERED 
(
	[CodEmpresa] ASC,
	[CodVendedor] ASC,
	[CodPrecificacao] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
 ";
            return sql;
        }
    }
}
