/*
 * Reads and writes per-salesperson commission settings by pricing table, with the bands for each
 * salesperson and pricing table kept in ComissaoVendedorFaixa. Searches build SQL text and map
 * rows with Gerenciador.ListT, while band writes go straight to DAL without a replication option.
 * Inserting bands only adds rows, so replacing a salesperson's bands means calling DeletarFaixas
 * before InserirFaixaComissao.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Gestao
{
    [DataBase(NOME = "Detnew..")]
    public class ComissaoVendedor
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public int CodVendedor { get; set; }
        public int CodPrecificacao { get; set; }
        public string Precificacao { get; set; }
        /// <summary>
        /// BuscarComissaoVendedor selects no band columns; the bands are read separately through
        /// BuscarComissaoVendedorComFaixa.
        /// </summary>
        public List<ComissaoVendedorFaixa> ComissaoVendedorFaixas { get; set; }

        public static List<ComissaoVendedor> BuscarComissaoVendedor(int CodVendedor)
        {
            var sb = new StringBuilder();
            // Returns rows from every company for the salesperson; Precificacao is null when the
            // pricing code has no ProdPrecificacao row.
            sb.Append("select CodEmpresa, ComissaoVendedor.CodVendedor, ComissaoVendedor.CodPrecificacao, ProdPrecificacao.DescricaoPrecificacao as Precificacao from DETNEW..ComissaoVendedor  ");
            sb.Append("left join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ComissaoVendedor.CodPrecificacao  ");
            sb.Append(" where ComissaoVendedor.CodVendedor =  " + CodVendedor.ToString());
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sb.ToString();

            return Gerenciador.ListT<ComissaoVendedor>(dbCommand);
        }

        public static List<ComissaoVendedorFaixa> BuscarComissaoVendedorComFaixa(int CodVendedor, int CodPrecificacao)
        {
            var sb = new StringBuilder();
            // Faixa is aliased to FaixaComissao to match the band property name. Bands are joined
            // on pricing table and salesperson only, not on company, so each company row for the
            // same pair repeats the same bands. A pair without bands still yields one row with
            // null band values.
            sb.Append("select CodEmpresa, ComissaoVendedor.CodVendedor, ComissaoVendedor.CodPrecificacao, ProdPrecificacao.DescricaoPrecificacao as Precificacao,ComissaoVendedorFaixa.Faixa as FaixaComissao, ComissaoVendedorFaixa.PercentualComissao from DETNEW..ComissaoVendedor  ");
            sb.Append("left join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ComissaoVendedor.CodPrecificacao  ");
            sb.Append("left join DETNEW..ComissaoVendedorFaixa on ComissaoVendedorFaixa.CodPrecificacao = ComissaoVendedor.CodPrecificacao and ComissaoVendedorFaixa.CodVendedor = ComissaoVendedor.CodVendedor  ");
            sb.Append(" where ComissaoVendedor.CodVendedor =  " + CodVendedor.ToString() +" and ComissaoVendedor.CodPrecificacao = " + CodPrecificacao.ToString()+ " order by ProdPrecificacao.DescricaoPrecificacao  ");
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sb.ToString();

            return Gerenciador.ListT<ComissaoVendedorFaixa>(dbCommand);
        }

        public static void DeletarFaixas(int codPrecificacao, int codVendedor)
        {
            DAL.ExecuteNonQuery(CommandSql.Select(String.Format("DELETE FROM DETNEW..[ComissaoVendedorFaixa] WHERE CodPrecificacao = {0} and CodVendedor = {1}", codPrecificacao, codVendedor)));
        }

        public static void InserirFaixaComissao(List<ComissaoVendedorFaixa> comissaoVendedorFaixas)
        {
            StringBuilder sql = new StringBuilder();
            
            // All inserts go into one batch, one statement per band; for example, two bands
            // produce two INSERT lines sent in a single call.
            foreach (ComissaoVendedorFaixa item in comissaoVendedorFaixas)
                sql.AppendLine(String.Format("INSERT INTO DETNEW..[ComissaoVendedorFaixa] ([CodPrecificacao],[Faixa],[PercentualComissao],[CodVendedor]) VALUES ({0},{1},{2},{3});",
                                                         item.CodPrecificacao, Geral.Geral.LimpaPrecoSql(item.FaixaComissao), Geral.Geral.LimpaPrecoSql(item.PercentualComissao), item.CodVendedor));

            // An empty list builds no text, so no command is sent.
            if (sql.ToString().Length > 0)
                DAL.ExecuteNonQuery(CommandSql.Select(sql.ToString()));

        }

        public static void Gravar(List<ComissaoVendedor> Gm)
        {
            Gerenciador.ExecuteBlockCommand<ComissaoVendedor>(Gm);
        }

        /// <summary>
        /// Despite its name, this seeds ComissaoLucro rather than ComissaoVendedor, and it takes
        /// pricing tables from ProdLoja. With the inner join, a company with no ProdLoja rows
        /// seeds no rows.
        /// </summary>
        public void RestaurarComissaoVendedor()
        {
            var sb = new StringBuilder();
            // The distinct collapses repeated ProdLoja rows for the same pricing table into one
            // row per company, salesperson and pricing table, each at 0 percent.
            sb.Append(@"   
insert into DETNEW..ComissaoLucro

select CodEmpresa,
	   CodVendedor,
	   CodPrecificacao,
	   PercentComissao
	   	    
from (

select distinct ProdLoja.CodPrecificacao,
	   0 as PercentComissao,
	   EmpresaNf.CodEmpresa,
	   Vendedor.CodVendedor
	    

from DETNEW..EmpresaNf
inner join DETNEW..Vendedor on Vendedor.CodEmpresa = EmpresaNf.CodEmpresa
inner join DETNEW..ProdLoja on ProdLoja.CodEmpresa = EmpresaNf.CodEmpresa
) as Restult ");
IDbCommand dbCommand = DAL.ObjectCommand();
dbCommand.CommandText = sb.ToString();

DAL.ExecuteScalar(CommandSql.Select(dbCommand.CommandText));
}
        }

        /// <summary>
        /// Holds the bands for one salesperson and pricing table: FaixaComissao holds the band
        /// value and PercentualComissao the percent applied in it, both passed through
        /// Geral.LimpaPrecoSql on insert.
        /// </summary>
        public class ComissaoVendedorFaixa
        {

            [Coluna(CHAVE_PRIMARIA = true)]
            public int CodPrecificacao { get; set; }
            public decimal FaixaComissao { get; set; }
            public decimal PercentualComissao { get; set; }
            [Coluna(CHAVE_PRIMARIA = true)]
            public int CodVendedor { get; set; }
        }
    }
