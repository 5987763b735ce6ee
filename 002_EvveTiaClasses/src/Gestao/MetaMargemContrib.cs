/*
 * Builds sales-performance figures for one store and month by running T-SQL batches through
 * DataBaseHelper and mapping each result row, by column position, onto a model object.
 * getContribVendedor returns each seller's month target, sales, commission and contribution
 * margin, for the month and for the given day. getVendaDiaVendedor returns day-by-day totals for
 * one seller or for all sellers. getVendaG2 tracks targets for products whose pricing group is G2.
 * getMargemcontribuicao holds a fixed bonus table in code, and GetPercentual looks up a bonus
 * value in it by sale amount and margin. The methods share no fields; each query method creates
 * its own helper, and its temporary tables belong to its own batch.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using EvveTia.Classes.Tabelas;
using EvveTia.Classes.Config;
using System.Reflection;

namespace EvveTia.Classes.Gestao
{
    /// <summary>
    /// classe responsavel por trazer as informacoes de metas mensais e da performance dos vendedores dia a dia 
    /// </summary>
    public class MetaMargemContrib
    {

        /// <summary>
        /// Metodo responsavel por trazer as margens de contribuicao dos vendedores
        /// </summary>
        public List<MargemContribVendedor> getContribVendedor(int CodEmpresa, DateTime data)
        {
            // A new helper is created on every call, so no connection or reader is shared between
            // calls or between methods.
            DataBaseHelper dbHelper = new DataBaseHelper();
            // This is a composite format string: {0} takes the store code and {1} the date as
            // yyyyMMdd. The batch must contain no other brace characters, or string.Format will
            // fail or misread them. The batch first derives the month window from @Data.
            // @PrimeiroDiaMes is the month's first day, @ultimoData its last, @ultimoDia its day
            // count and @Dif the days already elapsed. For the 10th of a 30-day month, @Dif is 9
            // and @ultimoDia is 30. It then fills #Vendas with the whole month, fills #Vendas2
            // with per-seller totals for @Data alone, and finishes with one SELECT.
            string Query = @"declare
@CodEmpresa int ={0}


declare @Data date = '{1}'

declare @Mes int= month(@Data)
declare @ano int= year(@Data)
declare @PrimeiroDiaMes date =  (cast(dateadd(mm,0,dateadd(dd,-day(@Data)+1,@Data)) as date))
declare @Dif int = datediff(day,@PrimeiroDiaMes,@Data)
declare @ultimoDia int =  day(eomonth(@Data))
declare @ultimoData date =  eomonth(@Data)







SET NOCOUNT ON;
set dateformat dmy;
/*---------------------------------------------------------------------------- Buscando vendas----------------------------------------------------------------------------------*/
Create table #Vendas( CodEmpresa_cf int,Cliente_cf int,NroVendedor_Cf int,CodProduto_Cf int,Quantidade_Cf int,PrecoUnitario_Cf decimal(18,2),PrecoTotal_Cf decimal(18,2),DataHora_Cf datetime,Status_Cf nchar(2),PrecoCad_cf numeric(18,2),PreVenda_cf nchar(20) ) 
Create table #Vendas2( CodEmpresa_cf int,NroVendedor_Cf int,VD_GERAL_DIA decimal(18,2),CREDITO_ICMS_DIA decimal(18,2),DEBITO_ICMS_DIA decimal(18,2),Comissao_dia decimal(18,2),CUSTO_FINAL_DIA numeric(18,2)) 
Create table #Vendas_atual( CodEmpresa_cf int,Cliente_cf int,NroVendedor_Cf int,CodProduto_Cf int,Quantidade_Cf int,PrecoUnitario_Cf decimal(18,2),PrecoTotal_Cf decimal(18,2),DataHora_Cf datetime,Status_Cf nchar(2),PrecoCad_cf numeric(18,2),PreVenda_cf nchar(20) ) 

declare @Precificacao as table(CodPrecificacao int,Comissao numeric(18,2))
insert into @Precificacao
select distinct  CodPrecificacao,Comissao from detnew..ProdPrecificacaoFaixaCom order by CodPrecificacao

    insert into #Vendas
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and CAST(DataHora_Cf as date) between @PrimeiroDiaMes  and @ultimoData and CodEmpresa_cf = @CodEmpresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol * -1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and cast(Data as date) between @PrimeiroDiaMes and @ultimoData  AND Prevenda.CodEmpresa = @CodEmpresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  cast(DataHora_Lc as date) between @PrimeiroDiaMes and @ultimoData  AND CodEmpresa_Lc = @CodEmpresa
	 insert into #Vendas2
   select 

         CodEmpresa_cf,
		 NroVendedor_Cf,
		 sum(VD_GERAL_DIA) as VD_GERAL_DIA,
		 sum(CREDITO_ICMS_DIA) as CREDITO_ICMS_DIA,
		 sum(DEBITO_ICMS_DIA) as DEBITO_ICMS_DIA,
		 cast(sum(Comissao_dia) as numeric(18,2)) as Comissao_dia,
		 sum(CUSTO_FINAL_DIA) as CUSTO_FINAL_DIA


   from(
     select CodEmpresa_cf ,
	        NroVendedor_Cf ,
			sum(PrecoTotal_Cf) as VD_GERAL_DIA,
			sum(Quantidade_Cf * PrecoCusto) as CUSTO_FINAL_DIA,
			CAST(sum(prodpreco.PrecoCusto * r.Quantidade_Cf) *   (case when AliquotaIcms = 19 then 0.11 when AliquotaIcms = 17 then 0.11  when AliquotaIcms = 0 then 0 else (AliquotaIcms/100) end) as numeric(18,2)) as CREDITO_ICMS_DIA,
	        cast(sum(r.PrecoTotal_Cf * (AliquotaIcms / 100)) as numeric(18,2)) AS DEBITO_ICMS_DIA,
			(sum(r.PrecoTotal_Cf * (precif.Comissao / 100))) as Comissao_dia
	 
	 from(
	select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and CAST(DataHora_Cf as date) between cast(@Data as date)  and cast(@Data as date)  and CodEmpresa_cf = @CodEmpresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol * -1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and cast(Data as date) between cast(@Data as date)  and cast(@Data as date)   AND Prevenda.CodEmpresa = @CodEmpresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  cast(DataHora_Lc as date) between cast(@Data as date)  and cast(@Data as date)   AND CodEmpresa_Lc = @CodEmpresa
	) as r 
	inner join detnew..ProdTributacao as trib on trib.CodProduto = r.CodProduto_Cf and trib.CodEmpresa = r.CodEmpresa_cf
	left join detnew..prodpreco on prodpreco.CodProduto = r.CodProduto_Cf and prodpreco.CodEmpresa = r.CodEmpresa_cf
	left join detnew..prodloja on prodloja.CodProduto = prodpreco.CodProduto and prodloja.CodEmpresa = prodpreco.CodEmpresa
	left join @Precificacao as precif on precif.CodPrecificacao = prodloja.CodPrecificacao
	
	
	group by r.CodEmpresa_cf ,NroVendedor_Cf,AliquotaIcms

	) as final

	group by CodEmpresa_cf ,NroVendedor_Cf



    insert into #Vendas_atual
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and CAST(DataHora_Cf as date) between cast(@Data as date)  and cast(@Data as date) and CodEmpresa_cf = @CodEmpresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and cast(Data as date) between cast(@Data as date)  and cast(@Data as date)  AND Prevenda.CodEmpresa = @CodEmpresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  cast(DataHora_Lc as date) between cast(@Data as date)  and cast(@Data as date)  AND CodEmpresa_Lc = @CodEmpresa

/*------------------------------------------------------------------------------Dias de folga----------------------------------------------------------------------------------------*/
declare @folgas table(CodVendedor int,folgas int)
declare @folgasInicial table(CodVendedor int,folgasInicial int)
declare @Vendedor table(id int identity(1,1),CodVendedor int,folgas varchar(max))

insert into @Vendedor
select vendedor.CodVendedor,FOLGAS from detnew..Vendedor  
inner join detnew..MetaVenda as metas on metas.CodVendedor = Vendedor.CodVendedor and metas.CodEmpresa = vendedor.CodEmpresa
where vendedor.CodEmpresa = @CodEmpresa and Mes = month(@Data)   and Ano = year(@Data)

declare @Countini int = 1
declare @CountFim int = (select count(*) from @Vendedor)

while(@Countini <= @CountFim)
begin

declare @CodVendedor int = (select codvendedor from @Vendedor where id = @Countini)
declare @FolgasVendedor varchar(max) = (select folgas from @Vendedor where id = @Countini)

insert into @folgas
select @CodVendedor,count(s.Campo) from detnew..FctSplitString(@FolgasVendedor,',') as s where s.Campo >= day(@Data)

insert into @folgasInicial
select @CodVendedor,count(s.Campo) from detnew..FctSplitString(@FolgasVendedor,',') as s 


set @Countini = @Countini + 1


end


-------------------------------------------------------------------------------Testar dias folgas-----------------------------------------------------------------------------------------

select 
         CodVendedor as NroVendedor_Cf,
		--fg,
		--@CodEmpresa as Empresa,
        NomeVendedor,
        coalesce(META_TOTAL,0) AS MetaMes,
	    coalesce(MetaGeral_Inicial,0) AS MetaDiariaInicial,
        coalesce(sum(VD_GERAL),0) AS VendaGeral,
		--SUM(CUSTO_FINAL) as CUSTO_FINAL,
		--sum(CREDITO_ICMS) as CREDITO_ICMS,
		--sum(DEBITO_ICMS) as DEBITO_ICMS,
		cast(coalesce(sum(Comissao),0) as numeric(18,2)) as Comissao,
		--(sum(VD_GERAL) - (sum(DEBITO_ICMS) - sum(CREDITO_ICMS) ) - sum(Comissao)) - sum(CUSTO_FINAL) as LB,
		CAST(coalesce(((sum(VD_GERAL) - (sum(DEBITO_ICMS) - sum(CREDITO_ICMS) ) - sum(Comissao)) - sum(CUSTO_FINAL)) / sum(VD_GERAL),0) * 100 AS NUMERIC(18,2)) as [PLB],
	 	coalesce(META_GERAL,0) as MetaGeralDia,
		coalesce(VD_GERAL_DIA,0) AS VendaGeralDia,
		--((VD_GERAL_DIA) - ((DEBITO_ICMS_DIA) - (CREDITO_ICMS_DIA) ) - (Comissao_dia)) - ((CUSTO_FINAL_DIA)) as LB_dia,
		case when VD_GERAL_DIA =0 then 0 else coalesce(CAST((((VD_GERAL_DIA) - ((DEBITO_ICMS_DIA) - (CREDITO_ICMS_DIA) ) - (Comissao_dia)) - (CUSTO_FINAL_DIA)) / (VD_GERAL_DIA) * 100 AS NUMERIC(18,2)),0) end as PlbDia




	

from(

select 

        final.CodVendedor,
		fg,
        final.NomeVendedor,
        final.MetaGeral_Inicial,
		/* calculando mes*/
        final.META_GERAL,
        sum(tmp2.PrecoTotal_Cf) as VD_GERAL,
		sum(tmp2.Quantidade_Cf * precocusto) as CUSTO_FINAL,
		CAST(SUM(prodpreco.PrecoCusto * tmp2.Quantidade_Cf) *   (case when AliquotaIcms = 19 then 0.11 when AliquotaIcms = 17 then 0.11  when AliquotaIcms = 0 then 0 else (AliquotaIcms/100) end) as numeric(18,2)) as CREDITO_ICMS,
		cast(SUM(tmp2.PrecoTotal_Cf) * (AliquotaIcms / 100) as numeric(18,2)) AS DEBITO_ICMS,
		sum(tmp2.PrecoTotal_Cf * (precif.Comissao / 100)) as Comissao,
	    /* calculando dia*/
		tmp3.VD_GERAL_DIA,
		tmp3.CREDITO_ICMS_DIA,
		tmp3.DEBITO_ICMS_DIA,
		tmp3.Comissao_dia,
		tmp3.CUSTO_FINAL_DIA,
		META_TOTAL
	




from(

select 

        r.CodVendedor,
		CodEmpresa_cf,
        fg,
        NomeVendedor,
		META_GERAL AS META_TOTAL,
		VD_GERAL,
        cast((META_GERAL / (@ultimoDia - folgasInicial)) as numeric(18,2)) as MetaGeral_Inicial,
        case when ((@ultimoDia - @DIF) - folgas ) = 0 then 0 else  case when CAST((META_GERAL - VD_GERAL) / ((@ultimoDia - @DIF) - folgas ) AS NUMERIC(18,2)) <0 then 0 else  CAST((META_GERAL - VD_GERAL) / ((@ultimoDia - @DIF) - folgas ) AS NUMERIC(18,2))  end end as META_GERAL


from( 
select 
        CodVendedor,fg,
		CodEmpresa_cf,
        folgas,
        folgasInicial,
        NomeVendedor,
        MetasGeral AS [META_GERAL],
        SUM(VendaGeral) AS VD_GERAL



from(
select  
        MetaVenda.CodVendedor,
		CodEmpresa_cf,
        folga.folgas,
        vendedor.FOLGAS as fg,
        folgaIni.folgasInicial,
        NomeVendedor,
        MetaVenda.MetaG1 + MetaVenda.MetaG2 as [MetasGeral],
        sum(tmp.precototal_cf) as [VendaGeral]




from detnew..MetaVenda
LEFT join #Vendas as tmp on MetaVenda.CodVendedor = tmp.NroVendedor_Cf and MetaVenda.CodEmpresa = tmp.CodEmpresa_cf
left join detnew..Vendedor on vendedor.CodVendedor = MetaVenda.CodVendedor--and vendedor.CodEmpresa = tmp.CodEmpresa_cf
left join @folgasInicial as folgaIni on folgaIni.CodVendedor = MetaVenda.CodVendedor
left join @folgas as folga on folga.CodVendedor = MetaVenda.CodVendedor
where MetaVenda.CodEmpresa = @CodEmpresa 
and MetaVenda.mes = month(@Data) and ano = year(@Data)



group by MetaVenda.CodVendedor,
         NomeVendedor,
		 MetaVenda.MetaG1 + MetaVenda.MetaG2,
		 folga.folgas,
		 vendedor.FOLGAS ,
		 folgaIni.folgasInicial,
		 CodEmpresa_cf

) as result




GROUP BY    CodVendedor,
            NomeVendedor,
            MetasGeral,
            folgas,
            folgasInicial,
			fg,
			CodEmpresa_cf

) as r



) as final
left join #Vendas as tmp2 on tmp2.NroVendedor_Cf = final.CodVendedor   and tmp2.CodEmpresa_cf = final.CodEmpresa_cf and cast(tmp2.DataHora_Cf as date) between @PrimeiroDiaMes and @ultimoData
left join #Vendas2 as tmp3 on tmp3.NroVendedor_Cf = final.CodVendedor  and tmp3.CodEmpresa_cf = final.CodEmpresa_cf 
left join detnew..prodpreco on prodpreco.CodProduto = tmp2.CodProduto_Cf and prodpreco.CodEmpresa = tmp2.CodEmpresa_cf
left join detnew..ProdTributacao on ProdTributacao.CodProduto = tmp2.CodProduto_Cf and ProdTributacao.CodEmpresa = tmp2.CodEmpresa_cf
left join detnew..Produto on produto.CodProduto = tmp2.CodProduto_Cf
left join detnew..prodloja on prodloja.CodProduto = prodpreco.CodProduto and prodloja.CodEmpresa = prodpreco.CodEmpresa
left join @Precificacao as precif on precif.CodPrecificacao = prodloja.CodPrecificacao


group by    final.CodVendedor,
            final.NomeVendedor,
            final.MetaGeral_Inicial,
            final.META_GERAL,
			fg,
			AliquotaIcms,
			final.CodEmpresa_cf,
			tmp3.VD_GERAL_DIA,
		    tmp3.CREDITO_ICMS_DIA,
		    tmp3.DEBITO_ICMS_DIA,
		    tmp3.Comissao_dia,
			tmp3.CUSTO_FINAL_DIA,
			META_TOTAL
		


) as final2



GROUP BY CodVendedor,
        NomeVendedor,
        MetaGeral_Inicial,
        META_GERAL,
       -- fg,
		VD_GERAL_DIA,
		CREDITO_ICMS_DIA,
		DEBITO_ICMS_DIA,
		Comissao_dia,
	    CUSTO_FINAL_DIA,
		META_TOTAL

		
		


ORDER BY NomeVendedor

      
         drop table #Vendas
		 drop table #Vendas2
         drop table #Vendas_atual";

            // The store code is formatted with the current culture's default format and the
            // date as invariant yyyyMMdd.
            IDataReader reader = dbHelper.GetDataReader(string.Format(Query, CodEmpresa, data.ToString("yyyyMMdd", CultureInfo.InvariantCulture)), false, CommandType.Text);
            // Month and day sales both come from a three-way UNION ALL. The first part takes
            // fiscal coupon lines with status F or N. The second takes returned pre-sales (Status
            // 'D'), negating quantity, unit price and total so they subtract from sums. The third
            // takes cash-log rows, whose columns are decrypted and cast back to numbers with
            // status 'N'. If a line's total equals quantity × 0.01, the total is rebuilt as
            // quantity × unit price. For example, 3 units at 12.50 with a stored total of 0.03
            // count as 37.50.
            List<MargemContribVendedor> retorno = new List<MargemContribVendedor>();
            // Days off come from each seller's FOLGAS text, split on commas, for sellers with a
            // MetaVenda row in that month. folgasInicial counts every entry; folgas counts only
            // entries on or after the day of @Data. MetaDiariaInicial spreads the month target,
            // MetaG1 + MetaG2, over the working days: target / (@ultimoDia − folgasInicial). A
            // 60000 target in a 30-day month with 6 days off gives 2500.00. The reader is disposed
            // when the loop ends or when a conversion throws.
            using (reader)
            while (reader.Read())
            {
                // Columns are read by ordinal 0 to 9, so the final SELECT must keep this order.
                // MetaGeralDia is the remaining target spread over the remaining working days:
                // (target − month sales) / ((@ultimoDia − @Dif) − folgas). It is forced to 0 when
                // the divisor is 0 or the result is negative. For example, with 60000 target,
                // 30000 sold, the 16th of a 30-day month (@Dif 15) and 2 days off left, the
                // divisor is 13 and the result is 2307.69.
                retorno.Add(new MargemContribVendedor { NroVendedor = Convert.ToInt32(reader.GetValue(0)), NomeVendedor = Convert.ToString(reader.GetValue(1)), MetaMes = Convert.ToDecimal(reader.GetValue(2)), MetaDiariaInicial = Convert.ToDecimal(reader.GetValue(3)), VendaGeral = Convert.ToDecimal(reader.GetValue(4)), Comissao = Convert.ToDecimal(reader.GetValue(5)), PLB = Convert.ToDecimal(reader.GetValue(6)), MetaGeralDia = Convert.ToDecimal(reader.GetValue(7)), VendaGeralDia = Convert.ToDecimal(reader.GetValue(8)), PlbDia = Convert.ToDecimal(reader.GetValue(9)) });
            }


            // PLB is (sales − (ICMS debit − ICMS credit) − commission − cost) / sales × 100. Debit
            // is sales × rate/100. Credit is cost × 0.11 for rates 19 or 17, 0 for rate 0, and
            // cost × rate/100 otherwise. Commission is sales × the pricing code's Comissao/100.
            // Example: sales 1000, debit 180, credit 50, commission 20 and cost 600 give 25.00.
            // PlbDia repeats this formula on the #Vendas2 day totals and is 0 when the day's sales
            // are 0. Rows arrive ordered by NomeVendedor, and the returned copy keeps that order.
            return retorno.ToList();
        }



        /// <summary>
        /// Funcao responsavel por trazer os dados das venda do vendedor por dia de vendas
        /// </summary>
        public List<VendaDiaVendedor> getVendaDiaVendedor(int CodEmpresa, int CodVendedor, DateTime data)
        {
            // Store, seller and date are written straight into the batch text. A seller code of 0
            // selects every seller of the store.
            DataBaseHelper dbHelper = new DataBaseHelper();
            // @PrimeiroDiaMes works out as the first day of @Data's month. @ultimoData is one
            // second before the next month begins; the date type drops the time, which leaves the
            // month's last day. Unlike the other queries, #Vendas here also stores each line's
            // pricing code from its own source, the cash-log part reading it from Col9_Lc.
            // Commission is therefore looked up per sale line, not through the product's ProdLoja
            // row.
            string Query = $@"
				declare
				@CodEmpresa int = {CodEmpresa},
				@CodVendedor int = {CodVendedor}
		
			declare @Data date = '{data.ToString("yyyyMMdd", CultureInfo.InvariantCulture)}'
			declare @PrimeiroDiaMes date = DATEADD(month, DATEDIFF(month, -1, @Data) - 1, 0)
			declare @ultimoData date = DATEADD(ss, -1, DATEADD(month, DATEDIFF(month, 0, @Data) + 1, 0))
			

			/* INICIO - criar tabelas temporarias */
			CREATE TABLE #Vendas (
				CodEmpresa_cf INT,
				Cliente_cf INT,
				NroVendedor_Cf INT,
				CodProduto_Cf INT,
				Quantidade_Cf INT,
				PrecoUnitario_Cf DECIMAL ( 18, 2 ),
				PrecoTotal_Cf DECIMAL ( 18, 2 ),
				DataHora_Cf datetime,
				Status_Cf NCHAR ( 2 ),
				PrecoCad_cf NUMERIC ( 18, 2 ),
				PreVenda_cf NCHAR ( 20 ),
				codprecificacao_cf int
			)
			CREATE TABLE #VendasTMP (
				CodEmpresa_cf INT,
				Cliente_cf INT,
				NroVendedor_Cf INT,
				CodProduto_Cf INT,
				Quantidade_Cf INT,
				PrecoUnitario_Cf DECIMAL ( 18, 2 ),
				PrecoTotal_Cf DECIMAL ( 18, 2 ),
				DataHora_Cf datetime,
				Status_Cf NCHAR ( 2 ),
				PrecoCad_cf NUMERIC ( 18, 2 ),
				PreVenda_cf NCHAR ( 20 ),
				codprecificacao_cf int
			)	
			CREATE TABLE #VendasTMPTratadas (
				Dia INT,
				VendaTotal NUMERIC ( 18, 2 ),
				Comissao NUMERIC ( 18, 2 ),
				VcContribuicao NUMERIC ( 18, 2 ),
				PContribuicao NUMERIC ( 18, 2 ),
				Atendimentos INT,
				TicketMedio NUMERIC ( 18, 2 )
			)
			/* FIM - criar tabelas temporarias */

			/* INICIO - alimentar tabela temporaria com vendas */
	
				INSERT INTO #Vendas 
	
				SELECT
				codempresa_cf,
				Cliente_cf,
				nrovendedor_cf,
				codproduto_cf,
				Quantidade_Cf,
				PrecoUnitario_Cf,
				( CASE WHEN PrecoTotal_cf = ( Quantidade_cf * 0.01 ) THEN ( Quantidade_Cf * PrecoUnitario_Cf ) ELSE PrecoTotal_cf END ) AS PrecoTotal_cf,
				DataHora_Cf,
				Status_Cf,
				PrecoCad_cf,
				COALESCE ( Prevenda_cf, 0 ) AS Prevenda_cf,
				CodPrecificacao_cf
			FROM
				caixa..cupomfiscal 
			WHERE
				Status_cf IN ( 'F', 'N' )
				AND CAST ( DataHora_Cf AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_cf = @CodEmpresa 
				
				UNION ALL


			SELECT
				prevenda.codempresa,
				CodPessoa,
				prevenda.NumVendedor,
				CodProduto,
				QuantSol * -1,
				Preco *- 1,
				( QuantSol * Pliquido ) *- 1,
				Data,
				'F',
				PrecoCad,
				PRevenda.NumPrevenda,
				codprecificacao
				
			FROM
				DETNEW..PreVenda
				INNER JOIN DETNEW..PreVendaProd ON PreVendaProd.NumPrevenda = PreVenda.NumPrevenda 
				AND PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
			WHERE
				Status = 'D' 
				AND CAST ( Data AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND Prevenda.CodEmpresa = @CodEmpresa 
								
			UNION ALL

			SELECT
				CODEMPRESA_LC,
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col5_Lc )) AS NUMERIC ( 18, 0 )),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col1_Lc )) AS INT ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col2_Lc )) AS VARCHAR ),
				CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ),
				(
				CAST (
				CONVERT (
				VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT )),
				(
			CASE
								
				WHEN CAST (
				CONVERT (
			VARCHAR ( 20 ),
				DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) = ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * 0.01 ) THEN
					(
						CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ) * (
							CAST (
								CONVERT (
									VARCHAR ( 20 ),
								DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) / CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col3_Lc )) AS INT ))) ELSE CAST (
						CONVERT (
							VARCHAR ( 20 ),
						DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col4_Lc )) AS NUMERIC ( 18, 2 )) 
				END 
				),
				DATAHORA_LC,
				'N' AS STATUS_CF,
				CAST (
					CONVERT (
						VARCHAR ( 20 ),
					DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col8_Lc )) AS NUMERIC ( 18, 2 )),
				COALESCE ( CAST ( CONVERT ( VARCHAR ( 20 ), DECRYPTBYPASSPHRASE ( 'PASSPHRASE_PLACEHOLDER', Col7_Lc )) AS NUMERIC ( 18, 0 )), 0 ),
				cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col9_Lc)) as int)
			FROM
				CAIXA..LOGCAIXA 
			WHERE
				CAST ( DataHora_Lc AS DATE ) BETWEEN @PrimeiroDiaMes 
				AND @ultimoData 
				AND CodEmpresa_Lc = @CodEmpresa
			/* FIM - alimentar tabela temporaria com vendas */
							
														
			/* INICIO - alimentar tabela temporaria com vendas de vendedor especifico ou geral */
			if @CodVendedor = 0 BEGIN
				INSERT INTO #VendasTMP SELECT * FROM #Vendas
			END ELSE BEGIN 
				INSERT INTO #VendasTMP SELECT * FROM #Vendas WHERE NroVendedor_Cf = @CodVendedor
			END
			/* FIM - alimentar tabela temporaria com vendas de vendedor especifico ou geral */

			/* INICIO - montar query com vendas tratadas e comissoes e salvar em tabela temporaria */
			insert into #VendasTMPTratadas select VendasDia.DIA,
				SUM(VendaTotal) as VENDATOTAL,
				SUM(VComissao) as COMISSAO,
				((SUM(VendaTotal)) - ((SUM(DEBITO_ICMS)) - (SUM(CREDITO_ICMS)) ) - (SUM(VComissao))) - (SUM(PRECOCUSTO)) as VCONTRIBUICAO,
				coalesce(CAST( ((((SUM(VendaTotal)) - ((SUM(DEBITO_ICMS)) - (SUM(CREDITO_ICMS)) ) - (SUM(VComissao))) - (SUM(PRECOCUSTO)) ) / nullif(SUM(VendaTotal), 0) * 100 ) as numeric(18,2) ),0)  as PCONTRIBUICAO,
				TicketMedioEAtendimentos.ATENDIMENTOS as ATENDIMENTOS,
				CAST(TicketMedioEAtendimentos.TICKETMEDIO as numeric(18,2) ) as TICKETMEDIO
			from (
				select DIA,
				CODPRODUTO,
				Quantidade,
				VendaTotal,
				PrecoUnitario,
				PRECOCUSTO,
				codprecificacao_cf,
				PComissao,
				VComissao,
				AliqICMS,
				DEBITO_ICMS,
				CREDITO_ICMS,
				((VendaTotal) - ((DEBITO_ICMS) - (CREDITO_ICMS) ) - (VComissao)) - (PRECOCUSTO) as VCONTRIBUICAO
				from (
					select datepart(day,DataHora_Cf) as DIA,
						PreVenda_Cf,
						CodProduto_Cf as CODPRODUTO,
						Quantidade_Cf as Quantidade,
						PrecoTotal_Cf as VendaTotal,
						PrecoUnitario_Cf as PrecoUnitario,
						((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) AS PRECOCUSTO,
						codprecificacao_cf,
						ProdPrecificacaoFaixaCom.Comissao as PComissao,
						cast((PrecoTotal_Cf / 100) * ProdPrecificacaoFaixaCom.Comissao as numeric(18,2)) as VComissao,
						ProdTributacao.AliquotaICMS as AliqICMS,
						cast(((PrecoTotal_Cf / 100) * ProdTributacao.AliquotaICMS) as numeric(18,2)) as DEBITO_ICMS,
						cast(((case when PreVendaProdPrecoAtual.PrecoCusto > 0 then PreVendaProdPrecoAtual.PrecoCusto else ProdPreco.PrecoCusto end) * Quantidade_Cf) * (case when ProdTributacao.AliquotaICMS in(19,17)  then 0.11 when ProdTributacao.AliquotaICMS = 0 then 0 else (AliquotaIcms/100) end) as numeric(18,2)) as CREDITO_ICMS
					from #VendasTMP as VendasTMP
					LEFT JOIN DETNEW..PreVendaProdPrecoAtual as PreVendaProdPrecoAtual on PreVendaProdPrecoAtual.CodProduto = CodProduto_Cf AND PreVendaProdPrecoAtual.CodEmpresa = @CodEmpresa AND PreVendaProdPrecoAtual.NumPreVenda = PreVenda_Cf
					INNER JOIN DETNEW..ProdPreco as ProdPreco on ProdPreco.CodProduto = CodProduto_Cf AND ProdPreco.CodEmpresa = @CodEmpresa
					INNER JOIN DETNEW..ProdTributacao as ProdTributacao on ProdTributacao.CodProduto = CodProduto_Cf AND ProdTributacao.CodEmpresa = @CodEmpresa
					INNER JOIN (select distinct CodPrecificacao,Comissao from detnew..ProdPrecificacaoFaixaCom ) as ProdPrecificacaoFaixaCom on ProdPrecificacaoFaixaCom.CodPrecificacao = VendasTMP.codprecificacao_cf	
					) as BC
				) as VendasDia
				INNER JOIN (
					SELECT DataHora_Cf as DIA,
					COUNT(distinct PreVenda_cf) as ATENDIMENTOS,
					(SUM(PrecoTotal_Cf) / COUNT(distinct PreVenda_cf)) as TICKETMEDIO
					from (
						select datepart(day,DataHora_Cf) as DataHora_Cf, PreVenda_cf, PrecoTotal_Cf from #VendasTMP
				)
				as B
				group by DataHora_Cf
			) as TicketMedioEAtendimentos on TicketMedioEAtendimentos.DIA = VendasDia.DIA
			group by VendasDia.DIA, TicketMedioEAtendimentos.ATENDIMENTOS, TicketMedioEAtendimentos.TICKETMEDIO
	

						
			select * from #VendasTMPTratadas order by DIA /* mostrar resultado dia a dia */
			
			
			
			drop table #VendasTMPTratadas
			drop table #VendasTMP
			drop table #Vendas";



            // The batch copies #Vendas into #VendasTMP, either whole when the seller code is 0 or
            // filtered to one seller. Every figure after that step is computed from #VendasTMP
            // only.
            List<VendaDiaVendedor> retorno = new List<VendaDiaVendedor>();
            // Per sale line, cost is unit cost × quantity, using PreVendaProdPrecoAtual's cost
            // when it is above 0 and ProdPreco's otherwise. Commission, debit and credit follow
            // the same rules as in getContribVendedor but are computed and rounded line by line.
            // Example: a line with total 200, rate 18 and cost 120 gives a debit of 36.00 and a
            // credit of 21.60. VcContribuicao and PContribuicao are then summed or derived per day
            // of the month.
            IDataReader reader = dbHelper.GetDataReader(Query, false, CommandType.Text);
            // The inner joins to ProdPreco, ProdTributacao and the commission table drop sale
            // lines that lack a matching row, so those lines are left out of the value totals.
            // Attendances and ticket are counted over every #VendasTMP line. Days are keyed by day
            // of month alone, which is unique because the window is one month. Only days with
            // sales get a row.
            using (reader)
            while (reader.Read())
            {

                // The final step is SELECT * from #VendasTMPTratadas, so ordinals 0 to 6 follow
                // that table's column order. PContribuicao uses NULLIF, so a day whose sales sum
                // to 0 gets 0 instead of a division error. Atendimentos counts distinct pre-sale
                // numbers per day, and TicketMedio is the day total divided by that count: 3
                // pre-sales totalling 900 give 300.00. Lines without a pre-sale number were
                // coalesced to 0, so they count together as one attendance.
                retorno.Add(new VendaDiaVendedor
                {
                    Dia = Convert.ToInt32(reader.GetValue(0)),
                    VendaTotal = Convert.ToDecimal(reader.GetValue(1)),
                    Comissao = Convert.ToDecimal(reader.GetValue(2)),
                    VcContribuicao = Convert.ToDecimal(reader.GetValue(3)),
                    PContribuicao = Convert.ToDecimal(reader.GetValue(4)),
                    Atendimentos = Convert.ToInt32(reader.GetValue(5)),
                    TicketMedio = Convert.ToDecimal(reader.GetValue(6))
                });
            }


            // Rows come back in ascending day order, as the batch sorts them.
            return retorno.ToList();
        }

        /// <summary>
        /// Metodo responsavel por trazer todas as vendas do G2
        /// </summary>
        public List<VendaVendedorG2> getVendaG2(int Codempresa, DateTime Data)
        {
            // Each call builds its own helper, as in the other query methods.
            DataBaseHelper dbHelper = new DataBaseHelper();
            // Store and date are interpolated into the batch. If #Vendas already exists in the
            // session, both temporary tables are dropped before being recreated, because this
            // batch does not drop them at the end. The days-off loop and the month-long #Vendas
            // fill work as in getContribVendedor.
            string Query = $@"declare
@CodEmpresa int = {Codempresa}

declare @Data date = '{Data.ToString("yyyyMMdd", CultureInfo.InvariantCulture)}'

declare @Mes int= month(@Data)
declare @ano int= year(@Data)
declare @PrimeiroDiaMes date =  (cast(dateadd(mm,0,dateadd(dd,-day(@Data)+1,@Data)) as date))
declare @Dif int = datediff(day,@PrimeiroDiaMes,@Data)
declare @ultimoDia int =  day(eomonth(@Data))
declare @ultimoData date =  eomonth(@Data)


SET NOCOUNT ON;
set dateformat dmy;
/*---------------------------------------------------------------------------- Buscando vendas----------------------------------------------------------------------------------*/
iF OBJECT_ID('TempDB.dbo.#Vendas') IS not  NULL
begin

drop table #Vendas, #VendasDia

end

Create table #Vendas( CodEmpresa_cf int,Cliente_cf int,NroVendedor_Cf int,CodProduto_Cf int,Quantidade_Cf int,PrecoUnitario_Cf decimal(18,2),PrecoTotal_Cf decimal(18,2),DataHora_Cf datetime,Status_Cf nchar(2),PrecoCad_cf numeric(18,2),PreVenda_cf nchar(20) ) 
Create table #VendasDia( CodEmpresa_cf int,NroVendedor_Cf int,PrecoTotal_Cf decimal(18,2)) 




declare @folgas table(CodVendedor int,folgas int)
declare @folgasInicial table(CodVendedor int,folgasInicial int)
declare @Vendedor table(id int identity(1,1),CodVendedor int,folgas varchar(max))

insert into @Vendedor
select vendedor.CodVendedor,FOLGAS from detnew..Vendedor  
inner join detnew..MetaVenda as metas on metas.CodVendedor = Vendedor.CodVendedor and metas.CodEmpresa = vendedor.CodEmpresa
where vendedor.CodEmpresa = @CodEmpresa and Mes = month(@Data)   and Ano = year(@Data)

declare @Countini int = 1
declare @CountFim int = (select count(*) from @Vendedor)

while(@Countini <= @CountFim)
begin

declare @CodVendedor int = (select codvendedor from @Vendedor where id = @Countini)
declare @FolgasVendedor varchar(max) = (select folgas from @Vendedor where id = @Countini)

insert into @folgas
select @CodVendedor,count(s.Campo) from detnew..FctSplitString(@FolgasVendedor,',') as s where s.Campo >= day(@Data)

insert into @folgasInicial
select @CodVendedor,count(s.Campo) from detnew..FctSplitString(@FolgasVendedor,',') as s 


set @Countini = @Countini + 1


end


    insert into #Vendas
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and CAST(DataHora_Cf as date) between @PrimeiroDiaMes  and @ultimoData and CodEmpresa_cf = @CodEmpresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol * -1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and cast(Data as date) between @PrimeiroDiaMes and @ultimoData  AND Prevenda.CodEmpresa = @CodEmpresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  cast(DataHora_Lc as date) between @PrimeiroDiaMes and @ultimoData  AND CodEmpresa_Lc = @CodEmpresa

	insert into #VendasDia
	select CodEmpresa_cf,nroVendedor_cf,sum(PrecoTotal_cf) from(
    select codempresa_cf,Cliente_cf ,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoUnitario_Cf,(CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf from caixa..cupomfiscal 
    where Status_cf IN('F','N') and CAST(DataHora_Cf as date) =  cast(GETDATE() as date) and CodEmpresa_cf = @CodEmpresa
    UNION ALL 
    select prevenda.codempresa,CodPessoa,prevenda.NumVendedor,CodProduto,QuantSol * -1,Preco*-1,(QuantSol *Pliquido)*-1,Data,'F',PrecoCad,PRevenda.NumPrevenda  from DETNEW..PreVenda 
    inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 
    where Status ='D'  and cast(Data as date) =  cast(GETDATE() as date)  AND Prevenda.CodEmpresa = @CodEmpresa 
    union all
    SELECT CODEMPRESA_LC,
    cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col5_Lc)) as Numeric(18,0)) ,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col1_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col2_Lc)) as VARCHAR),cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int),( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int)),(CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),DATAHORA_LC, 'N' as STATUS_CF,cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col8_Lc)) as Numeric(18,2)),COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('PASSPHRASE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)),0)  FROM CAIXA..LOGCAIXA 
    WHERE  cast(DataHora_Lc as date) =  cast(GETDATE() as date)  AND CodEmpresa_Lc = @CodEmpresa
	) as r 
	inner join detnew..prodloja on prodloja.CodProduto = r.CodProduto_Cf and prodloja.CodEmpresa = r.CodEmpresa_cf
	left join detnew..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = prodloja.CodPrecificacao
	where ProdPrecificacao.Agrupador = 'G2'
    group by NroVendedor_Cf,CodEmpresa_cf

	select

	result2.NroVendedor_Cf,
	MetaG2 as MetaGeralG2,
	VendaGeral as VendaGeralG2,
	coalesce(cast((MetaG2 / (@ultimoDia - folgasInicial)) as numeric(18,2)),0) as Meta_Inicial_G2,
    coalesce(case when ((@ultimoDia - @DIF) - folgas ) = 0 then 0 else  case when CAST((MetaG2 - VendaGeral) / ((@ultimoDia - @DIF) - folgas ) AS NUMERIC(18,2)) <0 then 0 else  CAST((MetaG2 - VendaGeral) / ((@ultimoDia - @DIF) - folgas ) AS NUMERIC(18,2))  end end,0) as MetaG2Dia,
	isnull(vd.PrecoTotal_Cf,0) as VendaDia



	from(
	select 
			NroVendedor_Cf,
			coalesce(MetaG2,0.00) as MetaG2,
			sum(coalesce(VendaGeral,0.00)) as VendaGeral



	
	from(
				select 
						NroVendedor_Cf,
						MetaG2,
						case when precif.Agrupador = 'G2' THEN sum(PrecoTotal_Cf) else 0 end as VendaGeral

	

				from #Vendas as vendas
				inner join detnew..prodloja on prodloja.Codproduto = vendas.CodProduto_Cf and prodloja.CodEmpresa = vendas.CodEmpresa_cf
				left join detnew..ProdPrecificacao as precif on precif.CodPrecificacao = prodloja.CodPrecificacao
				left join detnew..MetaVenda as metas on metas.CodEmpresa = vendas.CodEmpresa_cf   and metas.CodVendedor = vendas.NroVendedor_Cf  and metas.Mes =  @Mes and metas.Ano = @ano
				

				group by NroVendedor_Cf,
						 MetaG2,
						 precif.Agrupador

			 ) as result

	

			 group by NroVendedor_Cf,
					  MetaG2

		) as result2

		       left join @folgasInicial as folgaIni on folgaIni.CodVendedor = result2.NroVendedor_Cf
			   left join @folgas as folga on folga.CodVendedor = result2.NroVendedor_Cf
			   left join #VendasDia as vd on vd.NroVendedor_Cf = result2.NroVendedor_Cf 


	

";

            // G2 lines are those whose product's ProdLoja pricing code maps to a ProdPrecificacao
            // row with Agrupador 'G2'. The inner grouping adds a seller's totals per Agrupador and
            // turns non-G2 groups into 0. A seller with month sales but none in G2 still appears
            // with VendaGeralG2 0. Sellers are taken from #Vendas, so a seller with no sales in
            // the month gets no row even if a G2 target exists. Lines whose product has no
            // ProdLoja row for the store are dropped by the inner join.
            List<VendaVendedorG2> retorno = new List<VendaVendedorG2>();
            // Meta_Inicial_G2 is MetaG2 / (@ultimoDia − folgasInicial). MetaG2Dia is (MetaG2 − G2
            // sales) / ((@ultimoDia − @Dif) − folgas), floored at 0 and set to 0 when the divisor
            // is 0. Example: MetaG2 20000, 8000 sold, the 10th of a 30-day month (@Dif 9) and 3
            // days off left give a divisor of 18 and 666.67. Both are coalesced to 0 when the
            // seller has no target or no days-off row.
            IDataReader reader = dbHelper.GetDataReader(Query, false, CommandType.Text);
            // VendaDia is the seller's G2 total from #VendasDia, or 0 when the seller has no row
            // there.
            using (reader)
            while (reader.Read())
            {

                // These are direct unboxing casts, not Convert calls. Any column whose runtime
                // type is not exactly int or decimal, or that holds DBNull, throws
                // InvalidCastException. The batch coalesces the computed columns for that reason,
                // and ordinals 0 to 5 must match the final SELECT's order.
                retorno.Add(new VendaVendedorG2
                {
                    CodVendedor = (int)reader.GetValue(0),
                    MetaGeralG2 = (decimal)reader.GetValue(1),
                    VendaGeralG2 = (decimal)reader.GetValue(2),
                    MetaInicialG2 = (decimal)reader.GetValue(3),
                    MetaG2Dia = (decimal)reader.GetValue(4),
                    VendaG2Dia = (decimal)reader.GetValue(5)
                });
            }


            // The method returns a fresh copy of the list; rows are in no ordering set by the
            // batch.
            return retorno.ToList();
        }


        /// <summary>
        /// Metodo responsavel por montar a tabela de contribuicao
        /// </summary>
        public List<TabelaMargemContribuicao> getMargemcontribuicao()
        {
            // A new list is built on every call, so a caller can change it without affecting later
            // calls or GetPercentual.
            List<TabelaMargemContribuicao> retorno = new List<TabelaMargemContribuicao>();
            // Rows are added in descending VdaInividual order. GetPercentual depends on that
            // order, because it pairs each row with the next one to form a sale bracket.
            List<TabelaMargemContribuicao> lst2035 = new List<TabelaMargemContribuicao>();
            // In each row, Premiacao is 0.5% of VdaInividual, as in 550 = 110000 × 0.005. Each LB
            // column holds the value for the margin band starting at that number, so LB24 covers
            // margins from 24 up to 26.
            TabelaMargemContribuicao l110  = new TabelaMargemContribuicao
            { VdaInividual = 110000, Premiacao = 550, LB20 = 2.40, LB22 = 2.60,LB24 =2.80, LB26 = 3.00, LB28 = 3.20,LB30 = 3.40,LB32 = 3.60,LB34 = 3.80
            };
            lst2035.Add(l110);

            // Going down one 10000 tier mostly lowers each LB value by 0.20. LB20, for instance,
            // is 2.40 at 110000 and 2.20 here.
            TabelaMargemContribuicao l100 = new TabelaMargemContribuicao
            { VdaInividual = 100000, Premiacao = 500, LB20 = 2.20, LB22 = 2.40, LB24 = 2.60, LB26 = 2.80, LB28 = 3.00, LB30 = 3.20, LB32 = 3.40, LB34 = 3.60
            };
            lst2035.Add(l100);

            TabelaMargemContribuicao l90 = new TabelaMargemContribuicao
            { VdaInividual = 90000, Premiacao = 450, LB20 = 2.00, LB22 = 2.20, LB24 = 2.40, LB26 = 2.60, LB28 = 2.80, LB30 = 3.00, LB32 = 3.20, LB34 = 3.40
            };
            lst2035.Add(l90);

            TabelaMargemContribuicao l80 = new TabelaMargemContribuicao
            { VdaInividual = 80000, Premiacao = 400, LB20 = 1.80, LB22 = 2.00, LB24 = 2.20, LB26 = 2.40, LB28 = 2.60, LB30 = 2.80, LB32 = 3.00, LB34 = 3.20
            };
            lst2035.Add(l80);

            TabelaMargemContribuicao l70 = new TabelaMargemContribuicao
            { VdaInividual = 70000, Premiacao = 350, LB20 = 1.60, LB22 = 1.80, LB24 = 2.00, LB26 = 2.20, LB28 = 2.40, LB30 = 2.60, LB32 = 2.80, LB34 = 3.00
            };
            lst2035.Add(l70);

            TabelaMargemContribuicao l60 = new TabelaMargemContribuicao
            { VdaInividual = 60000, Premiacao = 300, LB20 = 1.40, LB22 = 1.60, LB24 = 1.80, LB26 = 2.00, LB28 = 2.20, LB30 = 2.40, LB32 = 2.60, LB34 = 2.80
            };
            lst2035.Add(l60);

            TabelaMargemContribuicao l50 = new TabelaMargemContribuicao
            { VdaInividual = 50000, Premiacao = 250, LB20 = 1.20, LB22 = 1.40, LB24 = 1.60, LB26 = 1.80, LB28 = 2.00, LB30 = 2.20, LB32 = 2.40, LB34 = 2.60
            };
            lst2035.Add(l50);

            TabelaMargemContribuicao l40 = new TabelaMargemContribuicao
            { VdaInividual = 40000, Premiacao = 200, LB20 = 1.00, LB22 = 1.20, LB24 = 1.40, LB26 = 1.60, LB28 = 1.80, LB30 = 2.00, LB32 = 2.20, LB34 = 2.40,
            };
            lst2035.Add(l40);

            TabelaMargemContribuicao l30 = new TabelaMargemContribuicao
            { VdaInividual = 30000, Premiacao = 150, LB20 = 0.80, LB22 = 1.00, LB24 = 1.20, LB26 = 1.40, LB28 = 1.60, LB30 = 1.80, LB32 = 2.00, LB34 = 2.20,            };
            lst2035.Add(l30);

            TabelaMargemContribuicao l20 = new TabelaMargemContribuicao
            { VdaInividual = 20000, Premiacao = 100, LB20 = 0.80, LB22 = 0.80, LB24 = 1.00, LB26 = 1.20, LB28 = 1.40, LB30 = 1.60, LB32 = 1.80, LB34 = 2.00
            };
            lst2035.Add(l20);

            // The lowest tier: 10000 is the smallest sale GetPercentual will look up, and anything
            // below it gets an empty result.
            TabelaMargemContribuicao l10 = new TabelaMargemContribuicao
            { VdaInividual = 10000, Premiacao = 50, LB20 = 0.40, LB22 = 0.60, LB24 = 0.80, LB26 = 1.00, LB28 = 1.20, LB30 = 1.40, LB32 = 1.60, LB34 = 1.80
            };
            lst2035.Add(l10);


            // AddRange keeps insertion order, so the returned list keeps the descending tiers.
            retorno.AddRange(lst2035);

            return retorno;
        }

        /// <summary>
        /// Metodo responsavel por trazer o percentual de premiacao de acordo com o valor da venda e a margem de contribuicao
        /// </summary>
        public retornPerc GetPercentual(double valorVenda, double margemContribuicao)
        {
            // The table is rebuilt on every call; nothing is cached between lookups.
            List<TabelaMargemContribuicao> retorno = getMargemcontribuicao();

            // Adjacent pairs of these bounds form the seven bands 20–22 up to 32–34. Each lower
            // bound names an LB property of the table rows.
            List<double> faixasDeMargem = new List<double> { 20, 22, 24, 26, 28, 30, 32, 34 };

            // Min over the table gives 10000, the lowest tier.
            double minValue = retorno.ToList().Min(o => o.VdaInividual);

            // The early return gives ValorIndiVidual 0, NomeColuna null and Resultado 0.
            if (valorVenda < (minValue))
                return new retornPerc();


            // Each pass tests the bracket formed by row i and row i+1.
            for (int i = 0; i < retorno.Count; i++)
            {
                // The last row has no lower neighbour, so it cannot open a bracket and is skipped.
                if ((i + 1) >= retorno.Count)
                    continue;

                // Rows are in descending VdaInividual order, so this matches the first bracket
                // where row i is at or above the sale and row i+1 at or below it. For 75000 the
                // bracket is 80000/70000. A sale exactly on a tier, such as 100000, matches the
                // higher bracket first (110000/100000). The top bracket has no upper bound, so a
                // sale above 110000 also matches 110000/100000.
                if ((i == 0 || valorVenda <= retorno[i].VdaInividual) && valorVenda >= retorno[i + 1].VdaInividual)
                {
                    // This is the lower tier of the matched bracket, and it is the row whose LB
                    // values are read. A sale of 75000 gives 70000 here.
                    double SuperiorVenda = retorno[i + 1].VdaInividual;
                    // The row index for the lower tier of the bracket, used for the property read
                    // below.
                    int index = i + 1;

                    // The loop stops one short of the list's end, so only the seven bands are
                    // tested. A margin of exactly 34 falls in the 32–34 band and reads LB32.
                    for (int a = 0; a < faixasDeMargem.Count - 1; a++)
                    {
                        double faixaMargemInicial = faixasDeMargem[a];
                        double faixaMargemFinal = faixasDeMargem[a + 1];
                        // Reset for each band; it stays 0 if the column lookup below finds no
                        // property.
                        double retornoResultado = 0;
                        // Both bounds are inclusive and the bands run in ascending order. A margin
                        // on a shared bound, such as 22, matches the lower band (20–22) first and
                        // reads LB20.
                        if (margemContribuicao >= faixaMargemInicial && margemContribuicao <= faixaMargemFinal)
                        {
                            // The name is built from the band's lower bound, so a margin of 25 in
                            // band 24–26 gives "LB24".
                            string nomeColuna = "LB" + faixaMargemInicial.ToInt32().ToString();
                            var indiceVendaSuperior = retorno[index];
                            // Reflection finds the public property whose name matches the built
                            // column name on the row's runtime type. It returns null when no such
                            // property exists.
                            PropertyInfo propInfo = indiceVendaSuperior.GetType().GetProperty(nomeColuna);

                            // When the property is missing, Resultado stays 0 but NomeColuna is
                            // still returned with the built name.
                            if(propInfo != null)
                             retornoResultado = propInfo.GetValue(retorno[index]).ToDouble();

                            // Worked case: a sale of 75000 with margin 25 returns NomeColuna
                            // "LB24", Resultado 2.00 from the 70000 row, and ValorIndiVidual
                            // 70000.
                            return new retornPerc { NomeColuna = nomeColuna, Resultado = retornoResultado, ValorIndiVidual = SuperiorVenda };
                        }

                    }
                }
            }


            // Reached when the margin is outside 20..34. Callers then get an empty retornPerc
            // with Resultado 0 and NomeColuna null.
            return new retornPerc();
        }










        /// <summary>
        /// Holds the result of GetPercentual. A default instance, with all properties left unset,
        /// means no bracket or band matched.
        /// </summary>
        public class retornPerc
        {
            /// <summary>
            /// The lower-tier VdaInividual of the matched bracket, read from the same row as
            /// Resultado.
            /// </summary>
            public double ValorIndiVidual { get; set; }
            /// <summary>
            /// The name of the LB column that was read, such as "LB24".
            /// </summary>
            public string NomeColuna { get; set; }

            /// <summary>
            /// The value taken from that LB column of the lower-tier row, or 0 when nothing
            /// matched.
            /// </summary>
            public double Resultado { get; set; }
        }


    }
}
