/*
 * Maps the Funcionario table of the DETNEW database and runs the queries on it. The list and
 * single-record lookups build SQL with a parameter @1 and hand the command to Gerenciador for
 * mapping. Lookup by CPF first counts matches, and adds a store filter only when that CPF is
 * repeated. BuscarFrequencia instead fills placeholders in a raw SQL text and returns an untyped
 * DataTable of sales and returns per seller.
 */
using System;
using System.Data;
using System.Collections.Generic;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Classe que representa a tabela: 'Funcionario'.
    /// </summary>
	[DataBase(NOME = "DETNEW..")]
    public class Funcionario
    {
        #region PROPRIEDADES

        /// <summary>
        /// CodEmpresa and CodFuncionario together form the primary key.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodFuncionario { get; set; }
        public string Nome { get; set; }
        public string CPF { get; set; }
        public string Cargo { get; set; }
        public TimeSpan HoraEnt { get; set; }
        public TimeSpan HoraSai { get; set; }
        public float Intervalo { get; set; }
        public int Local { get; set; }
        public int Status { get; set; }
        public DateTime DataAdm { get; set; }


        #endregion

        #region MÉTODOS

        /// <summary>
        /// Método que busca uma lista de funcionários.
        /// </summary>
        public static List<Funcionario> Buscar(int codEmpresa)
        {
            // Returns only the employees of the given company, ordered by name.
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodEmpresa,CodFuncionario,Nome,CPF,Cargo,HoraEnt,HoraSai,Intervalo,Local,Status,DataAdm from DETNEW..Funcionario");
            SQL.Append(" Where CodEmpresa = @1 ");
            SQL.Append(" Order By nome ");
            IDbCommand CMD = EvveTia.Classes.AcessoDados.DAL.ObjectCommand();
            CMD.CommandText = SQL.ToString();
            CMD.Parameters.Add(DAL.ObjectParameter("@1", codEmpresa));
            return Gerenciador.ListT<Funcionario>(CMD);
        }

        /// <summary>
        /// Método que busca um funcionário pelo CPF.
        /// </summary>
        public static Funcionario Buscar(string CPF)
        {
            // A null CPF is treated as empty. Single quotes are doubled so the value can sit
            // inside the quoted literal of the count query.
            string CpfSql = (CPF ?? "").Replace("'", "''");
            // Counts matching rows across all companies, not just the current store.
            int Quant = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("Select count(*) from DETNEW..Funcionario Where CPF = '" + CpfSql + "'")));
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodEmpresa,CodFuncionario,Nome,CPF,Cargo,HoraEnt,HoraSai,Intervalo,Local,Status,DataAdm from DETNEW..Funcionario");
            SQL.Append(" Where CPF = @1 ");
            // When more than one employee shares the CPF, the search is narrowed to
            // Geral.NumeroLoja. With zero or one match, no company filter is applied.
            if (Quant > 1) SQL.Append(" AND CodEmpresa =" + Geral.NumeroLoja.ToString());
            SQL.Append(" Order By Nome ");
            IDbCommand CMD = EvveTia.Classes.AcessoDados.DAL.ObjectCommand();
            CMD.CommandText = SQL.ToString();
            CMD.Parameters.Add(DAL.ObjectParameter("@1", CPF ?? ""));
            return Gerenciador.Find<Funcionario>(CMD);
        }

        /// <summary>
        /// Returns the employees of every company, ordered by name.
        /// </summary>
        public static List<Funcionario> Buscar()
        {
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodEmpresa,CodFuncionario,Nome,CPF,Cargo,HoraEnt,HoraSai,Intervalo,Local,Status,DataAdm from DETNEW..Funcionario ");
            SQL.Append("Order By nome ");
            IDbCommand CMD = EvveTia.Classes.AcessoDados.DAL.ObjectCommand();
            CMD.CommandText = SQL.ToString();
            return Gerenciador.ListT<Funcionario>(CMD);
        }

        public static int MaxCodigo()
        {
            // Next code is the current maximum plus one, so a maximum of 41 yields 42.
            return Convert.ToInt32(Gerenciador.MaxValue<Funcionario>(new Funcionario(), "codfuncionario")) + 1;
        }

        /// <summary>
        /// Busca frequencia de vendas e devoluções por vendedor.
        /// </summary>
        public static DataTable BuscarFrequencia(int CodEmpresa, DateTime DataIni, DateTime DataFim)
        {

            // Three sources are combined with UNION ALL. Fiscal coupons with status F or N count
            // as Tipo 1. Pre-sales with status D count as Tipo 2, valued as QuantSol * Pliquido.
            // LogCaixa rows, with their columns decrypted by passphrase, count as Tipo 1. Column
            // names come from the first SELECT. Rows are grouped by company and seller name, and
            // the LEFT JOIN keeps sellers missing from Vendedor under a null name.
            string SQL = @"select CodEmpresa_cf as CoEmpresa,NomeVendedor,COUNT(distinct nrocupom_cf) as Cupons,
SUM(case when Tipo=1 then Quantidade_Cf  else 0 end) as QuantVenda,
SUM(case when Tipo=2 then Quantidade_Cf else 0 end) as QuantDev,
SUM(case when Tipo=1 then (PrecoTotal_cf) else 0 end) as ValorTotal,
SUM(case when Tipo=2 then (PrecoTotal_cf) else 0 end) as Devolucao  
from(
select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal 
where CodEmpresa_cf =[EMP] and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' 
UNION ALL
select Prevenda.CodEmpresa,PreVenda.NumPrevenda,prevenda.NumVendedor, CodProduto,QuantSol,(quantSol * Pliquido),Data,'F',2  
from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda 
and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa where Prevenda.CodEmpresa =[EMP] AND Status ='D' 
and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' 

UNION ALL
select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),
cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),
cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),
cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),DataHora_Lc,'N',1 as Tipo 
from caixa..LogCaixa 
where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' 

) as Vendas
left join DETNEW..Vendedor on CodVendedor = NroVendedor_Cf 
group by CodEmpresa_cf,NomeVendedor ";

            // The placeholders are replaced as plain text. Dates are formatted without their time
            // part, so the 00:00:00 and 23:59:59 bounds cover whole days from DataIni through
            // DataFim. The passphrase token is replaced with the value from Geral.GetSenha.
            SQL = SQL.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", Geral.GetSenha("SENHA_PLACEHOLDER"));
            return DAL.GetDataTable(CommandSql.Select(SQL));
        }

        #endregion
    }
}
