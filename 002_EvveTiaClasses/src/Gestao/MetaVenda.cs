/*
 * Stores per-seller monthly sales goals and reports a store's sales against them. MetaVenda maps
 * one goal row (store, goal group, MED or PERF type, seller, month, year, G1 and G2 amounts), and
 * its static methods insert, update, delete and read those rows through DbHelper, Gerenciador and
 * plain SQL text. The report methods share one pattern. They gather a month of sales for one store
 * from cupomfiscal, PreVenda rows with status D entered with negated totals, and LOGCAIXA rows
 * decrypted with DECRYPTBYPASSPHRASE. They then sum those sales per seller, day and pricing group,
 * labelled through GrupoMeta as G1 MED, G2 MED, G1 PERF or G2 PERF. Goal totals come from the same
 * MetaVenda rows split by Tipo. Results go back as an open IDataReader or as lists of the nested
 * Venda and Meta shapes, and FiltroVendedor turns an optional seller code into an extra SQL
 * condition.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using DalviZa.Db;
using System.Data;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Gestao
{
    /// <summary>
    /// Maps one row of the MetaVenda goal table, with CodMetaVenda marked as primary key through
    /// the Coluna attribute. The static methods below either persist instances of this class or run
    /// report queries whose rows come back as an IDataReader or as lists of the nested Venda and
    /// Meta classes.
    /// </summary>
    [DataBase(NOME = "SoldarenNEW..")]
    public class MetaVenda
    {
        /// <summary>
        /// Key of the goal row. It stays 0 on a new instance until Gravar with tipoManipulacao 0
        /// fills it with MAX + 1 just before the insert.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodMetaVenda { get; set; } = 0;
        /// <summary>
        /// Goal group number. Update uses it both as a value to set and as one of the six columns
        /// that locate the old row.
        /// </summary>
        public int CodGrupoMeta { get; set; }
        /// <summary>
        /// Seller code. Buscar(int) and Excluir(int) select goal rows by this value alone, and the
        /// reports join it to vendedor.CodVendedor.
        /// </summary>
        public int CodVendedor { get; set; }
        /// <summary>
        /// Goal type. The goal queries only count the values 'MED' and 'PERF', so a row with any
        /// other Tipo adds zero to every goal total.
        /// </summary>
        public string Tipo { get; set; }
        /// <summary>
        /// Goal amount for the G1 grouping, summed into MetaG1Med or MetaG1Perf according to Tipo.
        /// For example, a MED row with MetaG1 100 adds 100 to MetaG1Med.
        /// </summary>
        public float MetaG1 { get; set; }
        /// <summary>
        /// Goal amount for the G2 grouping, summed into MetaG2Med or MetaG2Perf according to Tipo,
        /// in the same way as MetaG1.
        /// </summary>
        public float MetaG2 { get; set; }
        /// <summary>
        /// Written by Gravar and Update, but none of the report queries in this class read it.
        /// </summary>
        public float ValorComissao { get; set; }
        /// <summary>
        /// Store code. Every report limits both goals and sales to a single store through it.
        /// </summary>
        public int CodEmpresa { get; set; }
        /// <summary>
        /// Month number, matched against the Mes column. Together with Ano and CodEmpresa it picks
        /// the goal rows a report uses.
        /// </summary>
        public int Mes { get; set; }
        public int Ano { get; set; }

        /// <summary>
        /// One row of the list overload of BuscarVendas: a seller's totals for one day of the
        /// month. The query's result columns carry these exact names, with every total cast to
        /// numeric(18,2) and set to 0 when the seller sold nothing that day.
        /// </summary>
        public class Venda
        {
            /// <summary>
            /// Day of the month, from 1 up to the UltimoDiaMes given to BuscarVendas.
            /// </summary>
            public Int32 Dia { get; set; }
            /// <summary>
            /// Weekday name from SQL Server DATENAME, so its language follows the session's
            /// language setting.
            /// </summary>
            public String NomeDia { get; set; }
            /// <summary>
            /// Seller code taken from the day grid, so it is filled in even on days without sales.
            /// </summary>
            public Int32 CodVendedor { get; set; }
            /// <summary>
            /// Name from vendedor when the day had sales, otherwise the name kept in the grid for
            /// that seller. It is NULL when the seller code has no vendedor row.
            /// </summary>
            public String NomeVendedor { get; set; }
            /// <summary>
            /// All sales of the day, including products whose pricing group has no GrupoMeta label,
            /// so it need not equal TotalMed plus TotalPerf.
            /// </summary>
            public Double TotalVendas { get; set; }
            /// <summary>
            /// TotalMedG1 + TotalMedG2.
            /// </summary>
            public Double TotalMed { get; set; }
            /// <summary>
            /// Each G field holds the day's sales of products whose pricing group maps to that
            /// label through GrupoMeta. For example, Tipo MED with Agrupador G1 feeds TotalMedG1.
            /// </summary>
            public Double TotalMedG1 { get; set; }
            public Double TotalMedG2 { get; set; }
            /// <summary>
            /// TotalPerfG1 + TotalPerfG2.
            /// </summary>
            public Double TotalPerf { get; set; }
            public Double TotalPerfG1 { get; set; }
            public Double TotalPerfG2 { get; set; }
        }

        /// <summary>
        /// Goal totals for one seller, as returned by Buscar(CodEmpresa, Mes, Ano, CodVendedor).
        /// The query sums every MetaVenda row of that seller for the store and month, split by Tipo
        /// and by G1 or G2.
        /// </summary>
        public class Meta
        {
            /// <summary>
            /// Seller code. The list holds at most one Meta per code because the query groups by
            /// it.
            /// </summary>
            public Int32 CodVendedor { get; set; }
            /// <summary>
            /// MetaMed + MetaPerf, which is the sum of all four split goals.
            /// </summary>
            public Double TotalMeta { get; set; }
            /// <summary>
            /// MetaG1Med + MetaG2Med.
            /// </summary>
            public Double MetaMed { get; set; }
            /// <summary>
            /// Sum of MetaG1 over the seller's MED rows. MetaG2Med, MetaG1Perf and MetaG2Perf
            /// follow the same pattern with MetaG2 and with PERF rows.
            /// </summary>
            public Double MetaG1Med { get; set; }
            public Double MetaG2Med { get; set; }
            /// <summary>
            /// MetaG1Perf + MetaG2Perf.
            /// </summary>
            public Double MetaPerf { get; set; }
            public Double MetaG1Perf { get; set; }
            public Double MetaG2Perf { get; set; }
        }

        /// <summary>
        /// Builds the optional seller condition that is appended to report SQL. A null or empty
        /// code returns an empty string, so no condition is added and all sellers stay in.
        /// Otherwise "42" gives clausula + "42", while "abc" gives clausula + "NULL". A comparison
        /// with NULL is never true under SQL Server's default ANSI_NULLS setting, so no sales or
        /// goal rows match that condition.
        /// </summary>
        private static string FiltroVendedor(string clausula, string CodVendedor)
        {
            if (String.IsNullOrEmpty(CodVendedor))
                return "";

            // TryParse accepts surrounding spaces and a leading sign, so " 42 " yields 42 and "-5"
            // yields -5.
            long cod;
            // Only the parsed number's own ToString or the word NULL reaches the SQL, never the
            // raw input text.
            return clausula + (long.TryParse(CodVendedor, out cod) ? cod.ToString() : "NULL");
        }

        /// <summary>
        /// Returns every goal row of one seller across all stores, months and years. DISTINCT drops
        /// only rows equal in every selected column, and CodMetaVenda is among them, so rows with
        /// different keys are all kept.
        /// </summary>
        public static List<MetaVenda> Buscar(int CodVendedor)
        {
            // The filter value is an int, so the text appended to the WHERE is always a number.
            StringBuilder sb = new StringBuilder();
            sb.Append("Select Distinct CodMetaVenda, CodGrupoMeta, Tipo,MetaG1,MetaG2,CodVendedor, ValorComissao, CodEmpresa, Mes, Ano ");
            sb.Append("From DETNEW..MetaVenda WHERE CodVendedor =" + CodVendedor.ToString());

                return new DbHelper().GetListaObjetos<MetaVenda>(DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text));

        }

        /// <summary>
        /// Hands the whole list to Gerenciador.ExecuteBlockCommand, which decides how each item is
        /// persisted. Unlike the single-item Gravar, this method assigns no keys itself.
        /// </summary>
        public static void Gravar(List<MetaVenda> Gm)
        {
            Gerenciador.ExecuteBlockCommand<MetaVenda>(Gm);
           
        }

        /// <summary>
        /// Saves one goal. tipoManipulacao 0 means a new row: the key becomes the highest
        /// CodMetaVenda plus one, or 1 on an empty table because of COALESCE, and the object is
        /// written with PersisteInserirAtualizar. Any other value writes with PersisteAtualizar
        /// using the key already in gm. Example: with keys up to 41 in the table, a new goal gets
        /// 42.
        /// </summary>
        public static void Gravar(MetaVenda gm, int tipoManipulacao)
        {
            DbHelper db = new DbHelper();

            if (tipoManipulacao == 0)
            {
                // Overwrites whatever key gm carried, so a caller cannot choose the key of a new
                // row. The key query and the write run as two separate commands on different
                // DbHelper instances.
                gm.CodMetaVenda = Convert.ToInt64(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE(MAX(CodMetaVenda),0) + 1 FROM DETNEW..METAVENDA", 120, CommandType.Text)));
                
                db.ExecuteNonQueryObjeto<MetaVenda>(gm, eTipoPersistencia.PersisteInserirAtualizar);
            }
            else
                db.ExecuteNonQueryObjeto<MetaVenda>(gm, eTipoPersistencia.PersisteAtualizar);

        }

        /// <summary>
        /// Deletes through DbHelper's object persistence with PersisteExcluir, so DbHelper decides
        /// from gm which row is removed.
        /// </summary>
        public static void Excluir(MetaVenda gm)
        {
            DbHelper db = new DbHelper();
            db.ExecuteNonQueryObjeto<MetaVenda>(gm, eTipoPersistencia.PersisteExcluir);
        }

        /// <summary>
        /// Deletes every goal row of the seller in every store, month and year, not just those of
        /// one period.
        /// </summary>
        public static void Excluir(int CodVendedor)
        {
          new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("DELETE FROM DETNEW..METAVENDA WHERE CODVENDEDOR = " + CodVendedor.ToString(), 120, CommandType.Text));
        }

        /// <summary>
        /// Rewrites goal rows in place. The SET list takes all nine data columns from meta, and the
        /// WHERE takes six identifying columns from metaAntiga. CodMetaVenda of either object is
        /// not used, and neither are ValorComissao or the G1 and G2 amounts of metaAntiga. Passing
        /// an unchanged copy as metaAntiga updates the amounts while keeping the row's identifying
        /// columns.
        /// </summary>
        public static void Update(MetaVenda meta, MetaVenda metaAntiga)
        {
            var sql = new StringBuilder();

            // The WHERE clause locates the row by its old values, so the key fields themselves
            // (store, group, type, seller, month, year) can be changed. Every row matching all six
            // old values is updated, not just one. Single quotes in Tipo are doubled so that they
            // stay inside the SQL string literal. Numbers are written with the invariant culture,
            // so a fractional goal keeps its decimal point.
            sql.Append(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Update Detnew..MetaVenda SET CodGrupoMeta = {0}, Tipo = '{1}', MetaG1 = '{2}',MetaG2 = '{3}',CodVendedor = '{4}', ValorComissao = '{5}', CodEmpresa = {6}, Mes = '{7}', Ano = {8}  WHERE CodEmpresa = {9} AND CodGrupoMeta = {10} AND Tipo = '{11}' AND  CodVendedor = {12} AND MES = {13} AND Ano = {14} ", meta.CodGrupoMeta,meta.Tipo?.Replace("'", "''"),meta.MetaG1,meta.MetaG2,meta.CodVendedor,meta.ValorComissao,meta.CodEmpresa,meta.Mes,meta.Ano,metaAntiga.CodEmpresa, metaAntiga.CodGrupoMeta,metaAntiga.Tipo?.Replace("'", "''"),metaAntiga.CodVendedor,metaAntiga.Mes,metaAntiga.Ano));
            // The affected-row count from ExecuteNonQuery is discarded, so an old combination that
            // matches no row finishes without an error.
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text));
            
        }

        /*Buscando total dos Vendedores Sem Separar Por Grupo Meta Ex: G1 G2 G3 G4 */
        public static IDataReader BuscarVendas(int CodEmpresa,int Mes,int Ano,string CodVendedor = "")
        {
            // The batch drops any #venda left in the session, then refills it for the store and
            // month from three sources. These are cupomfiscal rows with status F or N; PreVenda
            // items with status D, entered with quantity, unit price and total negated so they
            // subtract; and LOGCAIXA rows decrypted and cast to the same column types. In the
            // first and third sources, a total equal to quantity times 0.01 is replaced by
            // quantity times unit price, so quantity 3, total 0.03 and unit price 10 become 30.
            // The optional seller filter goes into the innermost WHERE.
            string sql = $@"declare 
@Mes int= {Mes},
@ano int= {Ano},
@Empresa int = {CodEmpresa}

IF OBJECT_ID('TempDB.dbo.#venda') IS NOT NULL

drop table #venda

select *  into #venda from(
      select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and MONTH(DataHora_Cf) = @Mes  and year(datahora_cf) = @ano  and CodEmpresa_cf = @Empresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol*-1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and MONTH(Data) = @Mes  and year(Data) = @ano  AND Prevenda.CodEmpresa = @Empresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  MONTH(DataHora_Lc) = @Mes  and year(DataHora_Lc) = @ano AND CodEmpresa_Lc = @Empresa
	) as r


select distinct
        SUM(G1MED) as G1MED,
        SUM(G2MED) as G2MED,
        SUM(G1PERF) as G1PERF,
        SUM(G2PERF) as G2PERF,
        SUM(TotalVendas) as TotalVendas

from(


select 
        DataHora_Cf,
        NroVendedor_Cf,
        NomeVendedor,
        Tipo,
        sum(case when Tipo = 'G1 MED' then TotalVendas  else 0 end ) as  G1MED,
        sum(case when Tipo = 'G2 MED' then TotalVendas  else 0 end ) as  G2MED,
        sum(case when Tipo = 'G1 PERF' then TotalVendas  else 0 end ) as G1PERF,
        sum(case when Tipo = 'G2 PERF' then TotalVendas  else 0 end ) as G2PERF,
        SUM(TotalVendas) as TotalVendas



 from(


select 
       DataHora_Cf,
       NroVendedor_Cf,
       NomeVendedor,
       DescricaoPrecificacao,
	   case when Tipo = 'MED' and Agrupador ='G1' then 'G1 MED' when Tipo = 'MED' and Agrupador ='G2' then 'G2 MED' when Tipo = 'PERF' and Agrupador ='G1' then  'G1 PERF' when Tipo = 'PERF' and Agrupador ='G2' then 'G2 PERF'  end as Tipo, 
       TotalVendas


from(

select 
       cast(DataHora_Cf as date) as DataHora_Cf,
       NroVendedor_Cf,
       Vendedor.NomeVendedor,
       ProdPrecificacao.DescricaoPrecificacao,
	   GrupoMeta.CodPrecificacao,
       GrupoMeta.Tipo,
	   GrupoMeta.Agrupador,
       sum(PrecoTotal_cf) as TotalVendas
     
from(

  
    SELECT CodEmpresa_cf, Cliente_cf , NroVendedor_Cf ,CodProduto_Cf,SUM(Quantidade_cf) as Quantidade_cf,sum(PrecoTotal_cf) as PrecoTotal_cf,Prevenda_cf,DataHora_Cf FROM #venda
    group by CodEmpresa_cf,CodProduto_Cf,NroVendedor_Cf,Cliente_cf,Prevenda_cf,DataHora_Cf
    ) as CupomFiscal
   
   inner join DETNEW..Produto on produto.CodProduto = cupomfiscal.CodProduto_Cf 
   inner join DETNEW..ProdLoja on ProdLoja.CodProduto = produto.CodProduto and ProdLoja.CodEmpresa = cupomfiscal.CodEmpresa_cf
   inner join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ProdLoja.CodPrecificacao and ProdLoja.CodEmpresa like @Empresa
   left join detnew..GrupoMeta on GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao 
   left join DETNEW..ProdPreco on ProdPreco.CodProduto = ProdLoja.CodProduto and ProdPreco.CodEmpresa = ProdLoja.CodEmpresa
   left join DETNEW..Vendedor on Vendedor.CodVendedor = CupomFiscal.NroVendedor_Cf

where CupomFiscal.CodEmpresa_cf = @Empresa
{FiltroVendedor(" and CupomFiscal.NroVendedor_Cf = ", CodVendedor)}

group by    NomeVendedor,
            GrupoMeta.CodPrecificacao,
			GrupoMeta.Tipo,
			GrupoMeta.Agrupador,    
            ProdPrecificacao.DescricaoPrecificacao,
            DataHora_Cf,
            NroVendedor_Cf

		
        
   ) ResultFinal    
          
   ) ResultFinal2
 
            group by NomeVendedor,
                     DataHora_Cf,
                     Tipo,
                     NroVendedor_Cf
                
   )Resultfinal3


   drop table #venda
";
            // The reader holds a single row: G1MED, G2MED, G1PERF, G2PERF and TotalVendas summed
            // over the whole month, because the outer SELECT aggregates without GROUP BY. A sale
            // whose pricing group has no GrupoMeta row, or whose Tipo and Agrupador pair is not
            // one of the four, gets a NULL label and adds only to TotalVendas. When nothing was
            // sold, the row still comes back, with NULL in every column.
            return new DbHelper().GetDataReader(DbHelper.CriarComando(sql, 120, CommandType.Text));
        }

        /// <summary>
        /// Returns one row with the goals of all sellers of the store for the month and year added
        /// together, split by Tipo into MED and PERF and by G1 and G2. Only goal rows joined to a
        /// vendedor row and passing status = 0 count. With no matching rows every SUM is NULL, so
        /// all seven columns come back NULL rather than 0.
        /// </summary>
        public static IDataReader BuscarMetas(int CodEmpresa, int Mes,int Ano)
        {
            // A goal row whose Tipo is neither MED nor PERF adds zero to each of the four sums.
            // TotalMeta, MetaMed and MetaPerf are then added from those sums in the outer SELECT.
            string sql = $@"
declare @CodEmpresa int = {CodEmpresa}  

select MetaG1Med + MetaG2Med + MetaG1Perf + MetaG2Perf as TotalMeta,
	   MetaG1Med + MetaG2Med as MetaMed,
	   MetaG1Med,
	   MetaG2Med,
	   MetaG1Perf + MetaG2Perf as MetaPerf,
	   MetaG1Perf,
	   MetaG2Perf
 
 from(
 select  

		sum(case when Tipo = 'MED' then MetaVenda.MetaG1 else 0 end) as MetaG1Med,
        sum(case when Tipo = 'MED' then MetaVenda.MetaG2 else 0 end) as MetaG2Med,
        sum(case when Tipo = 'PERF' then MetaVenda.MetaG1 else 0 end) as MetaG1Perf,
        sum(case when Tipo = 'PERF' then MetaVenda.MetaG2 else 0 end) as MetaG2Perf

from detnew..MetaVenda 
inner join detnew..vendedor on vendedor.CodVendedor = MetaVenda.CodVendedor
where metavenda.CodEmpresa = @CodEmpresa and status = 0
and mes =  {Mes} 
and Ano = {Ano} 

) as Result";

            return new DbHelper().GetDataReader(DbHelper.CriarComando(sql, 120, CommandType.Text));
        }


        /// <summary>
        /// Builds the same three-source month of sales as the other reports, but here PreVenda
        /// items with status D keep a positive quantity while unit price and total are negated, so
        /// only the totals subtract. No product or pricing join applies, so every sale of the month
        /// counts, whatever its product. #TMPcupomfiscal is created empty with select top 0 into,
        /// which copies the column layout of caixa..TMPcupomfiscal without its rows. The query runs
        /// through DAL.GetDataReader and CommandSql.Select rather than DbHelper.
        /// </summary>
        public static IDataReader BuscarVendaVendedor(int CodEmpresa,int Mes, int Ano)
        {
            // Monthly sales total per seller name, ordered by name. Sellers with no Vendedor row
            // are grouped together under a NULL name. This method fills the session temp table
            // #TMPcupomfiscal before reading it; the create, then insert, then select order must
            // stay inside the one batch.
            return DAL.GetDataReader(CommandSql.Select($@" declare 
@Mes int= {Mes},
@ano int= {Ano},
@Empresa int = {CodEmpresa}

/*---------------------------------------------------------------------------- Buscando vendas------------------------------------------------------------------------------*/

select top 0 CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf into #TMPcupomfiscal from caixa..TMPcupomfiscal;
insert into #TMPcupomfiscal( CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf ) 
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and MONTH(DataHora_Cf) = @Mes  and year(datahora_cf) = @ano  and CodEmpresa_cf = @Empresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and MONTH(Data) = @Mes  and year(Data) = @ano  AND Prevenda.CodEmpresa = @Empresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  MONTH(DataHora_Lc) = @Mes  and year(DataHora_Lc) = @ano AND CodEmpresa_Lc = @Empresa


select nomevendedor,
	   sum(PrecoTotal_Cf) as Vendas


from #tmpcupomfiscal as tmp
left join detnew..vendedor on vendedor.codvendedor = NroVendedor_Cf

group by nomevendedor

order by nomevendedor

"));
        }


        /// <summary>
        /// Fills #TMPcupomfiscal the same way as BuscarMetaVenda, including the 0.01 total
        /// correction for cupomfiscal and LOGCAIXA rows. Custo and Vendas are plain sums; only the
        /// ordering and the five-row cut depend on MB. So a group with a high margin but small
        /// sales can outrank a large one. When fewer than five pricing groups have sales, all of
        /// them are returned.
        /// </summary>
        public static IDataReader BuscarMB(int CodEmpresa, int Mes, int Ano)
        {
            // Top five pricing groups by gross margin for the store and month. MB is (sales minus
            // cost) divided by sales, times 100, rounded to two decimals. For example, sales of
            // 1000 and cost of 700 give 30.00. Cost is precocusto from prodpreco times the
            // quantity sold. A product with no prodpreco or prodloja row for the store drops out
            // through the INNER JOINs. Pre-sales with status D come in with quantity and total
            // negated, so they subtract from both cost and sales.
            return DAL.GetDataReader(CommandSql.Select($@" declare 
@Mes int= {Mes},
@ano int= {Ano},
@Empresa int = {CodEmpresa}

/*---------------------------------------------------------------------------- Buscando vendas------------------------------------------------------------------------------*/

select top 0 CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf into #TMPcupomfiscal from caixa..TMPcupomfiscal;
insert into #TMPcupomfiscal( CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf ) 
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and MONTH(DataHora_Cf) = @Mes  and year(datahora_cf) = @ano  and CodEmpresa_cf = @Empresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol*-1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and MONTH(Data) = @Mes  and year(Data) = @ano  AND Prevenda.CodEmpresa = @Empresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  MONTH(DataHora_Lc) = @Mes  and year(DataHora_Lc) = @ano AND CodEmpresa_Lc = @Empresa


select top 5
		descricaoprecificacao,
		sum(precocusto * quantidade_cf) as Custo,
		sum(precototal_cf) as Vendas,
		CAST((sum(precototal_cf) - sum(precocusto * quantidade_cf)) / sum(precototal_cf) * 100 as numeric(18,2)) AS MB

from #TMPcupomfiscal as tmp
inner join detnew..prodloja on prodloja.codproduto = tmp.codproduto_cf and prodloja.codempresa = tmp.codempresa_cf
inner join detnew..prodprecificacao on prodprecificacao.codprecificacao = prodloja.codprecificacao
inner join detnew..prodpreco on prodpreco.codproduto = prodloja.codproduto and prodpreco.codempresa = prodloja.codempresa
group by descricaoprecificacao

order by CAST((sum(precototal_cf) - sum(precocusto * quantidade_cf)) / sum(precototal_cf) * 100 as numeric(18,2)) desc"));
        }



        /*------------------------------------------------------- Buscando a venda diária do vendedor-------------------------------------------------- */
        public static IDataReader BuscarMetaVenda(int CodEmpresa, int Mes, int Ano,string CodVendedor = "")
        {
            // Daily sales per seller for the store and month, each row carrying that seller's
            // monthly goals. Goals are summed per seller into #metas, counting only sellers whose
            // vendedor.status is 0. The goals are joined with a LEFT JOIN, so a seller with sales
            // but no goals still appears, with NULL in the goal columns. The goal values repeat on
            // every daily row of the same seller, so summing them across rows multiplies the goal
            // by the number of days. The seller filter is a WHERE after the join; when CodVendedor
            // is empty, the WHERE is left out and every seller is returned. This method reads from
            // the session temp table #TMPcupomfiscal and fills it first. Here pre-sales with
            // status D come in with quantity, unit price and total all negated.
            string sql = $@"
 declare 
@Mes int= {Mes},
@ano int= {Ano},
@Empresa int = {CodEmpresa}


/*---------------------------------------------------------------------------- Buscando vendas------------------------------------------------------------------------------*/

select top 0 CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf into #TMPcupomfiscal from caixa..TMPcupomfiscal;

insert into #TMPcupomfiscal( CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf ) 
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and MONTH(DataHora_Cf) = @Mes  and year(datahora_cf) = @ano  and CodEmpresa_cf = @Empresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol*-1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and MONTH(Data) = @Mes  and year(Data) = @ano  AND Prevenda.CodEmpresa = @Empresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  MONTH(DataHora_Lc) = @Mes  and year(DataHora_Lc) = @ano AND CodEmpresa_Lc = @Empresa

--if  exists(select * from Tempdb..SysObjects where xtype like '%metas%') begin drop table #metas end;

select  
	   
	   CodVendedor,
	   MetaG1Med + MetaG2Med + MetaG1Perf + MetaG2Perf as TotalMeta,
	   MetaG1Med + MetaG2Med as MetaMed,
	   MetaG1Med,
	   MetaG2Med,
	   MetaG1Perf + MetaG2Perf as MetaPerf,
	   MetaG1Perf,
	   MetaG2Perf
 
 into #metas from(
 select  

		MetaVenda.CodVendedor,
		sum(case when Tipo = 'MED' then MetaVenda.MetaG1 else 0 end) as MetaG1Med,
        sum(case when Tipo = 'MED' then MetaVenda.MetaG2 else 0 end) as MetaG2Med,
        sum(case when Tipo = 'PERF' then MetaVenda.MetaG1 else 0 end) as MetaG1Perf,
        sum(case when Tipo = 'PERF' then MetaVenda.MetaG2 else 0 end) as MetaG2Perf

from detnew..MetaVenda 
inner join detnew..vendedor on vendedor.CodVendedor = MetaVenda.CodVendedor
where metavenda.CodEmpresa = @Empresa and status = 0
and mes =  @Mes 
and Ano = @ano
group by metavenda.CodVendedor

) as Result



select 
		DataHora_Cf,
		NomeDia,
		NomeVendedor,
		TotalMeta,
		TOTAL_VENDAS as TotalVendas,
		MetaG1Med,
		G1MED as VendasMedG1,
		MetaG2Med,
		G2MED as VendasMedG2,
		MetaG1Perf,
		G1PERF as VendasPerfG1,
		MetaG2Perf,
		G2PERF as VendasPerfG2

from(

select 
        DataHora_Cf,
		DATENAME(DW,datahora_cf) as Nomedia,
        NroVendedor_Cf,
        NomeVendedor,
        sum(case when Tipo = 'G1 MED' then TotalVendas  else 0 end ) as  G1MED,
        sum(case when Tipo = 'G2 MED' then TotalVendas  else 0 end ) as  G2MED,
        sum(case when Tipo = 'G1 PERF' then TotalVendas  else 0 end ) as G1PERF,
        sum(case when Tipo = 'G2 PERF' then TotalVendas  else 0 end ) as G2PERF,
        SUM(TotalVendas) as TOTAL_VENDAS


 from(


select 
       DataHora_Cf,
       NroVendedor_Cf,
       NomeVendedor,
       DescricaoPrecificacao,
	   case when Tipo = 'MED' and Agrupador ='G1' then 'G1 MED' when Tipo = 'MED' and Agrupador ='G2' then 'G2 MED' when Tipo = 'PERF' and Agrupador ='G1' then  'G1 PERF' when Tipo = 'PERF' and Agrupador ='G2' then 'G2 PERF'  end as Tipo, 
       TotalVendas


from(

select 
       cast(DataHora_Cf as date) as DataHora_Cf,
       NroVendedor_Cf,
       Vendedor.NomeVendedor,
       ProdPrecificacao.DescricaoPrecificacao,
	   GrupoMeta.CodPrecificacao,
       GrupoMeta.Tipo,
	   GrupoMeta.Agrupador,
       sum(PrecoTotal_cf) as TotalVendas
     
from(

  
    SELECT CodEmpresa_cf, Cliente_cf , NroVendedor_Cf ,CodProduto_Cf,SUM(Quantidade_cf) as Quantidade_cf,sum(PrecoTotal_cf) as PrecoTotal_cf,Prevenda_cf,DataHora_Cf FROM #TMPcupomfiscal
    group by CodEmpresa_cf,CodProduto_Cf,NroVendedor_Cf,Cliente_cf,Prevenda_cf,DataHora_Cf
    ) as CupomFiscal
   
   inner join DETNEW..Produto on produto.CodProduto = cupomfiscal.CodProduto_Cf 
   inner join DETNEW..ProdLoja on ProdLoja.CodProduto = produto.CodProduto and ProdLoja.CodEmpresa = cupomfiscal.CodEmpresa_cf
   inner join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ProdLoja.CodPrecificacao and ProdLoja.CodEmpresa like @Empresa
   left join detnew..GrupoMeta on GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao 
   left join DETNEW..ProdPreco on ProdPreco.CodProduto = ProdLoja.CodProduto and ProdPreco.CodEmpresa = ProdLoja.CodEmpresa
   left join DETNEW..Vendedor on Vendedor.CodVendedor = CupomFiscal.NroVendedor_Cf

where CupomFiscal.CodEmpresa_cf = @Empresa

group by    NomeVendedor,
            GrupoMeta.CodPrecificacao,
			GrupoMeta.Tipo,
			GrupoMeta.Agrupador,    
            ProdPrecificacao.DescricaoPrecificacao,
            DataHora_Cf,
            NroVendedor_Cf

		
        
   ) ResultFinal      
          
   ) ResultFinal2
   
 
            group by NomeVendedor,
                     DataHora_Cf,
                     NroVendedor_Cf

) resultFinal3

left join #metas as m on m.CodVendedor = resultFinal3.NroVendedor_Cf		
			
{FiltroVendedor(" where resultFinal3.NroVendedor_Cf = ", CodVendedor)}

order by  NomeVendedor,DataHora_Cf



drop table #metas 
";

            // The batch's result set is the final SELECT, and #metas is dropped after it in the
            // same batch. A day row exists only where the seller had sales; days without sales are
            // absent, unlike the list overload of BuscarVendas, which fills every day. Sales with
            // no vendedor row come back with a NULL NomeVendedor and sort first under the
            // ascending ORDER BY.
            return new DbHelper().GetDataReader(DbHelper.CriarComando(sql, 120, CommandType.Text));
        } 



        /* Buscando metas na tabela Metas vendedor*/
        public static List<Meta> Buscar(int CodEmpresa, int Mes, int Ano, string CodVendedor = "")
        {
            // Uses the same goal sums as BuscarMetas, but grouped by seller, so each Meta holds
            // one seller's totals. The seller filter sits in the WHERE before grouping, so a given
            // code yields at most one item, while an empty code lists every seller with goals for
            // the store and month. A seller whose row fails status = 0 gets no item at all.
            // Example: a MED row with G1 100 and G2 50 plus a PERF row with G1 30 and G2 20 give
            // MetaMed 150, MetaPerf 50 and TotalMeta 200.
            string sql = $@"select CodVendedor,
	   MetaG1Med + MetaG2Med + MetaG1Perf + MetaG2Perf as TotalMeta,
	   MetaG1Med + MetaG2Med as MetaMed,
	   MetaG1Med,
	   MetaG2Med,
	   MetaG1Perf + MetaG2Perf as MetaPerf,
	   MetaG1Perf,
	   MetaG2Perf
 
 from(
 select  

		MetaVenda.CodVendedor,
		sum(case when Tipo = 'MED' then MetaVenda.MetaG1 else 0 end) as MetaG1Med,
        sum(case when Tipo = 'MED' then MetaVenda.MetaG2 else 0 end) as MetaG2Med,
        sum(case when Tipo = 'PERF' then MetaVenda.MetaG1 else 0 end) as MetaG1Perf,
        sum(case when Tipo = 'PERF' then MetaVenda.MetaG2 else 0 end) as MetaG2Perf


from detnew..MetaVenda 
inner join detnew..vendedor on vendedor.CodVendedor = MetaVenda.CodVendedor
where metavenda.CodEmpresa = {CodEmpresa} and status = 0
and mes =  {Mes}
and Ano = {Ano}
{FiltroVendedor(" and MetaVenda.CodVendedor = ", CodVendedor)}

group by metavenda.CodVendedor

) as Result";

            return new DbHelper().GetListaObjetos<Meta>(DbHelper.CriarComando(sql, 120, CommandType.Text));
        }


        /// <summary>
        /// Returns one Venda per seller per day from 1 to UltimoDiaMes, with zeros on days without
        /// sales, ordered by seller code and then day. Only sellers with at least one sale in the
        /// month appear. UltimoDiaMes must not exceed the real length of the month. A day without
        /// sales gets its weekday by converting a built date, and a day that does not exist in the
        /// month fails that conversion. A smaller value leaves the later days out.
        /// </summary>
        public static List<Venda> BuscarVendas(int CodEmpresa, int Mes, int Ano,int UltimoDiaMes,string CodVendedor = "")
        {
            // Fills #TMPcupomfiscal like the other reports, here with PreVenda quantities kept
            // positive and only unit price and total negated. @Vendas gets one row per seller and
            // day with the label totals, where TotalMed and TotalPerf each add their G1 and G2
            // sums. @Vendedor then lists each distinct code and name pair, and the nested loops
            // insert one @DiasMes row per day for each pair, resetting @DiaInicial to 1 per
            // seller. The final LEFT JOIN from @DiasMes keeps every day and turns missing totals
            // into 0.
            string sql = $@" declare 
@Mes int= {Mes},
@ano int= {Ano},
@Empresa int = {CodEmpresa},
@ultimoDiaMes int = {UltimoDiaMes}
/*---------------------------------------------------------------------------- Buscando vendas------------------------------------------------------------------------------*/

select top 0 CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf into #TMPcupomfiscal from caixa..TMPcupomfiscal;
insert into #TMPcupomfiscal( CodEmpresa_cf,Cliente_cf,NroVendedor_Cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,PrecoCad_cf,PreVenda_cf ) 
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and MONTH(DataHora_Cf) = @Mes  and year(datahora_cf) = @ano  and CodEmpresa_cf = @Empresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and MONTH(Data) = @Mes  and year(Data) = @ano  AND Prevenda.CodEmpresa = @Empresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('<PASSPHRASE>',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  MONTH(DataHora_Lc) = @Mes  and year(DataHora_Lc) = @ano AND CodEmpresa_Lc = @Empresa



/*---------------------------------------------------------------------------- Criando tabela temporaria------------------------------------------------------------------------------*/

declare @Vendas table (id int identity(1,1),
					   Dia int,NomeDia varchar(100),
					   CodVendedor int,
					   NomeVendedor varchar(max),
					   TotalVD decimal(18,2),
					   TotalMed decimal(18,2),
					   TotalMedG1 decimal(18,2),
					   TotalMedG2 decimal(18,2),
					   TotalPerf decimal(18,2),
					   TotalPerfG1 decimal(18,2),
					   TotalPerfG2 decimal(18,2) )

declare @DiasMes table(Id int identity(1,1),Dia int, CodVendedor int,NomeVendedor varchar(max))

declare @Vendedor table( Id int identity(1,1),CodVendedor int,NomeVendedor varchar(max))

/*---------------------------------------------------------------------------- Inserindo vendas tabela temporaria------------------------------------------------------------------------------*/

insert into @Vendas
select 
        datepart(Day,DataHora_Cf) as Dia,
		DATENAME(DW,datahora_cf) as Nomedia,
        NroVendedor_Cf,
        NomeVendedor,
		SUM(TotalVendas) as TOTAL_VENDAS,
		sum(case when Tipo = 'G1 MED' then TotalVendas  else 0 end ) +  sum(case when Tipo = 'G2 MED' then TotalVendas  else 0 end ) as TOTAL_MED,
        sum(case when Tipo = 'G1 MED' then TotalVendas  else 0 end ) as  G1MED,
sum(case when Tipo = 'G2 MED' then TotalVendas  else 0 end ) as  G2MED,
        sum(case when Tipo = 'G1 PERF' then TotalVendas  else 0 end ) + sum(case when Tipo = 'G2 PERF' then TotalVendas  else 0 end ) as TOTAL_PERF,
        sum(case when Tipo = 'G1 PERF' then TotalVendas  else 0 end ) as G1PERF,
        sum(case when Tipo = 'G2 PERF' then TotalVendas  else 0 end ) as G2PERF
      


 from(


select 
       DataHora_Cf,
       NroVendedor_Cf,
       NomeVendedor,
	   case when Tipo = 'MED' and Agrupador ='G1' then 'G1 MED' when Tipo = 'MED' and Agrupador ='G2' then 'G2 MED' when Tipo = 'PERF' and Agrupador ='G1' then  'G1 PERF' when Tipo = 'PERF' and Agrupador ='G2' then 'G2 PERF'  end as Tipo, 
       TotalVendas


from(

select 
       cast(DataHora_Cf as date) as DataHora_Cf,
       NroVendedor_Cf,
       Vendedor.NomeVendedor,
	   GrupoMeta.CodPrecificacao,
       GrupoMeta.Tipo,
	   GrupoMeta.Agrupador,
       sum(PrecoTotal_cf) as TotalVendas
     
from(

  
    SELECT CodEmpresa_cf, Cliente_cf , NroVendedor_Cf ,CodProduto_Cf,SUM(Quantidade_cf) as Quantidade_cf,sum(PrecoTotal_cf) as PrecoTotal_cf,Prevenda_cf,DataHora_Cf FROM #TMPcupomfiscal
    group by CodEmpresa_cf,CodProduto_Cf,NroVendedor_Cf,Cliente_cf,Prevenda_cf,DataHora_Cf
    ) as CupomFiscal
   
   inner join DETNEW..Produto on produto.CodProduto = cupomfiscal.CodProduto_Cf 
   inner join DETNEW..ProdLoja on ProdLoja.CodProduto = produto.CodProduto and ProdLoja.CodEmpresa = cupomfiscal.CodEmpresa_cf
   inner join DETNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ProdLoja.CodPrecificacao and ProdLoja.CodEmpresa like @Empresa
   left join detnew..GrupoMeta on GrupoMeta.CodPrecificacao = ProdPrecificacao.CodPrecificacao 
   left join DETNEW..ProdPreco on ProdPreco.CodProduto = ProdLoja.CodProduto and ProdPreco.CodEmpresa = ProdLoja.CodEmpresa
   left join DETNEW..Vendedor on Vendedor.CodVendedor = CupomFiscal.NroVendedor_Cf

where CupomFiscal.CodEmpresa_cf = @Empresa

{FiltroVendedor(" and CupomFiscal.NroVendedor_Cf = ", CodVendedor)}

group by    NomeVendedor,
            GrupoMeta.CodPrecificacao,
			GrupoMeta.Tipo,
			GrupoMeta.Agrupador,    
            DataHora_Cf,
            NroVendedor_Cf

		
        
   ) ResultFinal      
          
   ) ResultFinal2
   
 
            group by NomeVendedor,
                     DataHora_Cf,
                     NroVendedor_Cf

order by  NomeVendedor,Dia

insert into @Vendedor
select distinct Codvendedor,NomeVendedor from @Vendas

/*------------------------------------------------------------------------- Inicia Primeiro Laço para percorrer todos os vendedores------------------------------------------------------------------------------*/
declare @countIni int = 1;
declare @CountFim int = (select count(*) from @Vendedor)
declare @DiaInicial int = 1


while(@countIni <= @CountFim)
begin

declare @CodVendedor int = (select CodVendedor from @Vendedor where id = @countIni) 
declare @NomeVEndedor varchar(max) = (select NomeVendedor from @Vendedor where id = @countIni) 
set @countIni = @countIni + 1

/*------------------------------------------------------------------------- Inicia Segundo Laço para todos os dias a  todos os vendedores------------------------------------------------------------------------------*/
while(@DiaInicial <= @ultimoDiaMes)
begin

insert into @DiasMes values(@DiaInicial,@CodVendedor,@NomeVEndedor); 

set @DiaInicial = @DiaInicial + 1
end

set @DiaInicial = 1


end

/*------------------------------------------------------------------------- seleçao do resultado------------------------------------------------------------------------------*/
select 
  	dm.Dia,
	coalesce(vd.NomeDia,datename(DW,cast(cast(dm.dia as varchar(max)) + '/' + cast(@Mes as varchar) + '/' + cast(@Ano as varchar) as date))) as NomeDia,
	dm.CodVendedor,
	coalesce(vd.NomeVendedor,dm.NomeVendedor) as NomeVendedor,
	cast(coalesce(TotalVD,0) as numeric(18,2))  TotalVendas,
	cast(coalesce(TotalMed,0) as numeric(18,2)) TotalMed,
	cast(coalesce(TotalMedG1,0) as numeric(18,2)) TotalMedG1,
	cast(coalesce(TotalMedG2,0) as numeric(18,2)) TotalMedG2,
	cast(coalesce(TotalPerf,0) as numeric(18,2)) TotalPerf,
	cast(coalesce(TotalPerfG1,0) as numeric(18,2)) TotalPerfG1,
	cast(coalesce(TotalPerfG2,0) as numeric(18,2)) TotalPerfG2


from @DiasMes dm
left join @Vendas as vd on vd.CodVendedor = dm.CodVendedor and vd.Dia = dm.Dia
{FiltroVendedor(" where dm.CodVendedor = ", CodVendedor)}

order by dm.CodVendedor,dm.Dia
";

            // The weekday fallback builds the date as day/month/year text, so how it is read
            // depends on the session's date format setting. The seller filter is applied twice,
            // once to the sales and once to the day grid. Example: a seller with 100 in G1 MED, 40
            // in G2 PERF and 10 in an unlabelled group on day 3 gets TotalVendas 150, TotalMed
            // 100, TotalMedG1 100, TotalPerf 40 and TotalPerfG2 40 for that day, and all zeros on
            // day 4.
            return new DbHelper().GetListaObjetos<Venda>(DbHelper.CriarComando(sql, 120, CommandType.Text));
        }
    }
}
