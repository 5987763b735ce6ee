/*
 * Holds one payable or receivable entry as a mapped entity and provides static cash-flow reports
 * and a balance calculation for one store over a date range. Each method first empties and refills
 * the shared DETNEW..Temp table with coupon keys for its range, then runs one large union query
 * that reads Temp. That union combines payables, boleto items, receivables, agreement sales, cash
 * withdrawals and coupon payments, and it is joined to CentroCusto. The reports run one command
 * twice, changing only @4, so that Tipo 0 rows fill Descontos and Tipo 1 rows fill Proventos.
 * GetSaldo uses the same union to total credits and debits and to carry a configured opening
 * balance forward to the period.
 */
using DalviZa.Db;
using MaximusModel;
using System;
using System.Collections.Generic;
using System.Data;
using DalviZa.Util;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Compras;
using EvveTia.Classes.Utilidades;
using EvveTia.Classes.Relatorios;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.Financeiro
{
    /// <summary>
    /// Properties without NAO_MAPEADA correspond to table columns, and the two properties marked
    /// CHAVE_PRIMARIA together identify an entry.
    /// </summary>
    public class Contas
    {
        /// <summary>
        /// Forms a composite key together with CodEmpresa, so the same NumeroLanc can appear for
        /// different stores.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public Int64 NumeroLanc { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public int CodFornecedor { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string NomeFornecedor { get; set; }
        public int CentroCusto { get; set; }
        public int TipoNota { get; set; }
        public string NumeroDuplicata { get; set; }
        public DateTime DataVencimento { get; set; }
        public DateTime DataLancamento { get; set; }
        public decimal ValorTotal { get; set; }
        public decimal Desconto { get; set; }
        public decimal Acrescimos { get; set; }
        public decimal ValorLiquido { get; set; }
        public string Status { get; set; }
        public Int64 NumArquivo { get; set; }
        public string ChaveNFE { get; set; }
        public int NumParc { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public int Tipo { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public List<ContasVinculadas> listPedidos { get; set; }
        /// <summary>
        /// Nullable. GetSaldo's SQL dates payables and receivables whose status is B or P by this
        /// compensation date instead of DataVencimento.
        /// </summary>
        public DateTime? DataCompensacao { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public bool IsSelected { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public EnumOrigemConta OrigemConta { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string OrigemContaFullDescription => OrigemConta.GetDescription();

        public int? IdContaBancaria { get; set; }

        /// <summary>
        /// Starts as an empty string rather than null.
        /// </summary>
        public string NumDocumento { get; set; } = string.Empty;

        /// <summary>
        /// Totals per cost centre for the whole period, with no date columns: each result row holds
        /// DescTipo, written as "code - description", and Total. Both tables come back through the
        /// ref arguments.
        /// </summary>
        public static void BuscaMovPeriodoSint(int NumLoja, List<string> Datas, byte Tipo, DateTime DataI, DateTime DataF, ref DataTable Descontos,
            ref DataTable Proventos)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();                     
            dbHelper.LimparParametros();
            // Moves the end date to the last second of its day. The coupon key script below also
            // writes the time as literal text, so both range edges cover whole days.
            DataF = new DateTime(DataF.Year, DataF.Month, DataF.Day, 23, 59, 59);
            string sqlLista;
            // SET DATEFORMAT DMY makes SQL Server read the dd/MM/yyyy literals day first. The
            // script deletes every row of DETNEW..Temp and refills it with distinct triples from
            // this store's fiscal coupons with status F or N and from LogCaixa. Each triple holds
            // an ECF or terminal number, a coupon number and a third key; for LogCaixa the third
            // key is decrypted from Col5_Lc.
            sqlLista = string.Format(@"SET DATEFORMAT DMY; DELETE FROM DETNEW..Temp;
                         insert into DETNEW..Temp(chave,Chave2,Chave3)
                        select distinct NroECF_cf,NroCupom_cf,Cliente_cf from CAIXA..cupomfiscal where CodEmpresa_cf ={0} and status_cf in('F','N') and DataHora_Cf between '{1}' AND  '{2}'  
                        UNION ALL      
                    select distinct NroTerminal_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) 
                    from CAIXA..LogCaixa where CodEmpresa_Lc ={3} and  DataHora_Lc between '{4}' AND  '{5}' ",
                  NumLoja,
                  DataI.ToString("dd/MM/yyyy 00:00:00"),
                  DataF.ToString("dd/MM/yyyy 23:59:59"),
                  NumLoja,
                  DataI.ToString("dd/MM/yyyy 00:00:00"),
                  DataF.ToString("dd/MM/yyyy 23:59:59"));
            // The @senhaSoldaren token is replaced as text with the GetSenha result before the
            // script runs, because no parameter is added for it. The fill must finish before the
            // report query, which filters coupon payments through Temp.
            dbHelper.ExecuteNonQuery(sqlLista.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")),
                                      eTipoReplicacao.NAO_REPLICAR,
                                      null,
                                      true,
                                      CommandType.Text);
            string Query = "";
            // Union branches line up by position, not by name. The receivable subquery has sixteen
            // columns ending in CentroCusto, NumParc and Tipo. Agreement sales land in cost centre
            // 4, while negated cash withdrawals (CodMov 5) and coupon payments with a form code of
            // at most 1 land in cost centre 1. The outer Result select stamps Tipo 1 on every
            // inner row. A coupon payment counts only when its text pair, such as 'E1;42', matches
            // a CHAVE;CHAVE2 pair in Temp.
            Query = @"SELECT *  FROM( 
	select (CAST(CentroCusto.CodCusto as Varchar) +' - ' + CentroCusto.Descricao) as DescTipo,SUM(valorLiquido) as Total from( 
	select CodEmpresa,NumeroDuplicata,Datavencimento,valorLiquido,CentroCusto,0 as Tipo from contasapagar WHERE CodEmpresa =@1 AND DataVencimento BETWEEN @2 AND @3 UNION ALL 
	 
	select CodEmpresa,CodBarra, Vencimento,(valor -Desconto + multa) as ValorLiq,CentroCusto,0 as Tipo from nfentradaboletoitens         Where CodEmpresa =@1 AND Vencimento BETWEEN @2 AND @3 AND Status <>'B'          group by CodEmpresa,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela 	UNION ALL  SELECT Result.CodEmpresa,Result.ChaveNFE,Result.DataVencimento,Result.ValorLiquido,Result.CentroCusto,1 as Tipo FROM (   select NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata,DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,NumParc,0 as Tipo from ContasAReceber    WHERE CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3  union ALL  select 0,CodEmpresa,COALESCe(Convenio.codpessoa,0),Datavencimento,'0','0',Datavencimento,SUM(Valor) as Valor,0,0,SUM(Valor) as Liquido,'A',0,4,Parcela, 1 from Historico..ComprasConvenio    left join DETNEW..Conveniados   on Conveniados.CodPessoa = ComprasConvenio.CodPessoa   left join DETNEW..Convenio    on Convenio.CodConvenio = Conveniados.CodConvenio   where ComprasConvenio.Status = 'A' AND CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3   group by CodEmpresa,Convenio.CodPessoa,datavencimento , Parcela  UNION ALL  select 0,CodEmpresa_mov,'0',CONVERT(date,Data_mov),0,'0',CONVERT(date,Data_mov),SUM(Valor_mov)*-1,0,0,SUM(Valor_mov)*-1,'B',0,1,0,0 from CAIXA..movimentacoes    WHERE CodEmpresa_mov =@1 AND CAST( Data_mov as date) between @2 and @3 and CodMov_mov =5  GROUP BY CodEmpresa_mov,CONVERT(date,Data_mov)  UNION ALL  select nrocupom_cfp,CodEmpresa_cfp,(SELECT TOP 1 TEMP.Chave3 FROM DETNEW..TEMP WHERE Chave = NROECF_CFp and Chave2 = NroCupom_cfp),CONVERT(date,DataHora_Cfp),NroCupom_Cfp,'0',CONVERT(date,DataHora_Cfp),SUM(Valor_Cfp ),0,0,sum(Valor_Cfp),'B',0,1,0,0 as Tipo from CAIXA..cupomformapagto   WHERE CodEmpresa_cfp =@1 AND CAST( DataHora_Cfp as date) between @2 and @3  AND NROECF_CFp +';'+ CAST(NROCUPOM_cfp as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )   and CodFPagto_Cfp <=1   group by CodEmpresa_cfp,nrocupom_cfp,NroEcf_cfp,CONVERT(date,DataHora_Cfp)  UNION ALL  select CAST(Numero_lcf as bigint),CodEmpresa_Lcf,(SELECT TOP 1 TEMP.Chave3 FROM DETNEW..TEMP WHERE Chave = NRoTerminal_Lcf and Chave2 = Numero_Lcf),CONVERT(date,DataHora_Lcf),CAST(Numero_Lcf as varchar),'0',CONVERT(date,DataHora_Lcf),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2)) ),0,0,sum(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2))),'B',0,1,0,0 as Tipo from CAIXA..LogCaixaSoldaren   WHERE CodEmpresa_Lcf =@1 AND CAST( DataHora_Lcf as date) between @2 and @3  AND NROTerminal_Lcf +';'+ CAST(Numero_Lcf as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )  and cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int) <=1  group by CodEmpresa_Lcf,numero_Lcf,NroTerminal_Lcf,CONVERT(date,DataHora_Lcf)  ) AS Result  
	) as Contas 
	INNER JOIN CentroCusto ON CodCusto = Contas.CentroCusto      WHERE CodEmpresa =@1 AND DataVencimento BETWEEN @2 AND @3 AND Contas.Tipo  = @4  
	group by (CAST(CentroCusto.CodCusto as Varchar) +' - ' + CentroCusto.Descricao),Contas.Tipo  ) as rs";
            // The same command runs twice: first with @4 = 0 to fill Descontos, then with @4 = 1
            // to fill Proventos.
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Query.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@1", NumLoja));
            // DataI.Date and DataF.Date drop the time, so both bounds are midnight of their days.
            dbCommand.Parameters.Add(DAL.ObjectParameter("@2", DataI.Date));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@3", DataF.Date));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@4", 0));
            Descontos = DAL.GetDataTable(dbCommand);
            // Index 3 is the fourth parameter added, @4. Replacing it keeps @1 to @3 in place, so
            // the Add order above must not change.
            dbCommand.Parameters[3] = DAL.ObjectParameter("@4", 1);
            Proventos = DAL.GetDataTable(dbCommand);
        }


        /// <summary>
        /// Gives the same totals as BuscaMovPeriodoSint, pivoted by due day: each row is one cost
        /// centre and each column one entry of Datas, holding that day's sum. Datas must use SQL
        /// Server style 5 text (dd-mm-yy), because the pivot compares them with CONVERT(varchar,
        /// DataVencimento, 5). Dates missing from Datas are dropped, and listed days with no
        /// entries give null. Agreement sales count here with status A or P.
        /// </summary>
        public static void BuscaMovimentacaoPeriodo(int NumLoja, List<string> Datas, byte Tipo, DateTime DataI, DateTime DataF, ref DataTable Descontos,
            ref DataTable Proventos)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            System.Text.StringBuilder strBuilder = new System.Text.StringBuilder();
            DataF = new DateTime(DataF.Year, DataF.Month, DataF.Day, 23, 59, 59);
            string sqlLista;
            sqlLista = string.Format(@"SET DATEFORMAT DMY; DELETE FROM DETNEW..Temp;
                        insert into DETNEW..Temp(chave,Chave2,Chave3)
                        select distinct NroECF_cf,NroCupom_cf,Cliente_cf from CAIXA..cupomfiscal where CodEmpresa_cf ={0} and status_cf in('F','N') and DataHora_Cf between '{1}' AND  '{2}' 
                      UNION ALL      
                    select distinct NroTerminal_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) from CAIXA..LogCaixa where CodEmpresa_Lc ={3} and  DataHora_Lc between '{4}' AND  '{5}' ",
                  NumLoja,
                  DataI.ToString("dd/MM/yyyy 00:00:00"),
                  DataF.ToString("dd/MM/yyyy 23:59:59"),
                  NumLoja,
                  DataI.ToString("dd/MM/yyyy 00:00:00"),
                  DataF.ToString("dd/MM/yyyy 23:59:59"));
            // Uses the same Temp refill as BuscaMovPeriodoSint, and it must run before the pivot
            // query reads Temp.
            dbHelper.ExecuteNonQuery(sqlLista.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")),
                                      eTipoReplicacao.NAO_REPLICAR,
                                      null,
                                      true,
                                      CommandType.Text);
            string sQuery = "";
            // Builds the PIVOT column list. For Datas "05-03-24" and "06-03-24" the loop yields ",
            // [05-03-24], [06-03-24]". Doubling ']' stops a bracket inside a value from closing
            // the identifier early.
            for (int i = 0; i < Datas.Count; i++)
            {
                strBuilder.Append(", [" + Datas[i].Replace("]", "]]") + "]");
            }
            // Removes only the leading comma, leaving " [05-03-24], [06-03-24]". With an empty
            // Datas the builder is empty and Remove throws ArgumentOutOfRangeException.
            strBuilder.Remove(0, 1);
            // The inner select groups by cost centre, the style-5 text and DataVencimento. PIVOT
            // then sums Total for each listed Data value. DescTipo is the only other column of p,
            // so it becomes the row key.
            sQuery = @"SELECT *  FROM( 
	select SUM(valorLiquido) as Total,(CAST(CentroCusto.CodCusto as Varchar) +' - ' + CentroCusto.Descricao) as DescTipo,CONVERT(varchar,DataVencimento,5) as Data from( 
	select CodEmpresa,NumeroDuplicata,Datavencimento,valorLiquido,CentroCusto,0 as Tipo from contasapagar WHERE CodEmpresa =@1 AND CAST(DataVencimento as date) BETWEEN @2 AND @3 UNION ALL 
	 
	select CodEmpresa,CodBarra, Vencimento,(valor -Desconto + multa) as ValorLiq,CentroCusto,0 as Tipo from nfentradaboletoitens         Where CodEmpresa =@1 AND CAST( Vencimento as Date) BETWEEN @2 AND @3 AND Status <>'B'          group by CodEmpresa,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela 	UNION ALL  SELECT Result.CodEmpresa,Result.ChaveNFE,Result.DataVencimento,Result.ValorLiquido,Result.CentroCusto,1 as Tipo FROM (   select NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata,DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,NumParc,0 as Tipo from ContasAReceber    WHERE CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3  union ALL  select 0,CodEmpresa,COALESCe(Convenio.codpessoa,0),Datavencimento,'0','0',Datavencimento,SUM(Valor) as Valor,0,0,SUM(Valor) as Liquido,'A',0,4,Parcela, 1 from Historico..ComprasConvenio    left join DETNEW..Conveniados   on Conveniados.CodPessoa = ComprasConvenio.CodPessoa   left join DETNEW..Convenio    on Convenio.CodConvenio = Conveniados.CodConvenio   where ComprasConvenio.Status IN('A','P') AND CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3   group by CodEmpresa,Convenio.CodPessoa,datavencimento , Parcela  UNION ALL  select 0,CodEmpresa_mov,'0',CONVERT(date,Data_mov),0,'0',CONVERT(date,Data_mov),SUM(Valor_mov)*-1,0,0,SUM(Valor_mov)*-1,'B',0,1,0,0 from CAIXA..movimentacoes    WHERE CodEmpresa_mov =@1 AND CAST( Data_mov as date) between @2 and @3 and CodMov_mov =5  GROUP BY CodEmpresa_mov,CONVERT(date,Data_mov)  UNION ALL  select nrocupom_cfp,CodEmpresa_cfp,(SELECT TOP 1 TEMP.Chave3 FROM DETNEW..TEMP WHERE Chave = NROECF_CFp and Chave2 = NroCupom_cfp),CONVERT(date,DataHora_Cfp),NroCupom_Cfp,'0',CONVERT(date,DataHora_Cfp),SUM(Valor_Cfp ),0,0,sum(Valor_Cfp),'B',0,1,0,0 as Tipo from CAIXA..cupomformapagto   WHERE CodEmpresa_cfp =@1 AND CAST( DataHora_Cfp as date) between @2 and @3  AND NROECF_CFp +';'+ CAST(NROCUPOM_cfp as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )   and CodFPagto_Cfp <=1   group by CodEmpresa_cfp,nrocupom_cfp,NroEcf_cfp,CONVERT(date,DataHora_Cfp)  UNION ALL  select CAST(Numero_lcf as bigint),CodEmpresa_Lcf,(SELECT TOP 1 TEMP.Chave3 FROM DETNEW..TEMP WHERE Chave = NRoTerminal_Lcf and Chave2 = Numero_Lcf),CONVERT(date,DataHora_Lcf),CAST(Numero_Lcf as varchar),'0',CONVERT(date,DataHora_Lcf),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2)) ),0,0,sum(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2))),'B',0,1,0,0 as Tipo from CAIXA..LogCaixaSoldaren   WHERE CodEmpresa_Lcf =@1 AND CAST( DataHora_Lcf as date) between @2 and @3  AND NROTerminal_Lcf +';'+ CAST(Numero_Lcf as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )  and cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int) <=1  group by CodEmpresa_Lcf,numero_Lcf,NroTerminal_Lcf,CONVERT(date,DataHora_Lcf)  ) AS Result  
	) as Contas 
	INNER JOIN CentroCusto ON CodCusto = Contas.CentroCusto      WHERE CodEmpresa =@1 AND cast(DataVencimento as date) BETWEEN @2 AND @3 AND Contas.Tipo  = @4  
	group by (CAST(CentroCusto.CodCusto as Varchar) +' - ' + CentroCusto.Descricao),CONVERT(varchar,DataVencimento,5),DataVencimento,Contas.Tipo  )p PIVOT (SUM(Total) for Data in(" + strBuilder + ")) as pvt";
            IDbCommand dbCommand = DAL.ObjectCommand();
            // The token replacement also covers the LogCaixaSoldaren decryptions inside this
            // query.
            dbCommand.CommandText = sQuery.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@1", NumLoja));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@2", DataI.Date));
            // Date-only bounds match the CAST(... as date) filters used in every branch and in the
            // outer WHERE.
            dbCommand.Parameters.Add(DAL.ObjectParameter("@3", DataF.Date));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@4", 0));
            Descontos = DAL.GetDataTable(dbCommand);
            dbCommand.Parameters[3] = DAL.ObjectParameter("@4", 1);
            Proventos = DAL.GetDataTable(dbCommand);
        }

        /// <summary>
        /// Month-by-month variant of the pivot. Its key is SUBSTRING(CONVERT(varchar,
        /// DataVencimento, 5), 4, 5), which turns 15-03-24 into 03-24, so Datas must hold mm-yy
        /// values. Agreement sales are summed per store and due date without the Conveniados join.
        /// </summary>
        public static void BuscaMovimentacaoAnual(int NumLoja, List<string> Datas, byte Tipo, DateTime DataI, DateTime DataF, ref DataTable Descontos,
            ref DataTable Proventos)
        {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            System.Text.StringBuilder strBuilder = new System.Text.StringBuilder();
            DataF = new DateTime(DataF.Year, DataF.Month, DataF.Day, 23, 59, 59);
            string sQuery = "";
            // Builds the same bracketed list as BuscaMovimentacaoPeriodo, with month keys such as
            // [03-24].
            for (int i = 0; i < Datas.Count; i++)
            {
                strBuilder.Append(", [" + Datas[i].Replace("]", "]]") + "]");
            }
            // An empty Datas list throws here, before Temp is touched.
            strBuilder.Remove(0, 1);
            string sqlLista;
            // Refills Temp with the keys for the whole DataI to DataF span, so a yearly range
            // collects all coupons of the year.
            sqlLista = string.Format(@"SET DATEFORMAT DMY; DELETE FROM DETNEW..Temp;
                       insert into DETNEW..Temp(chave,Chave2,Chave3)
                       select distinct NroECF_cf,NroCupom_cf,Cliente_cf from CAIXA..cupomfiscal where CodEmpresa_cf ={0} and status_cf in('F','N') and DataHora_Cf between '{1}' AND  '{2}' 
                       UNION ALL      
                      
                     select distinct NroTerminal_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) from CAIXA..LogCaixa where CodEmpresa_Lc ={3} and  DataHora_Lc between '{4}' AND  '{5}' ",
                  NumLoja,
                  DataI.ToString("dd/MM/yyyy 00:00:00"),
                  DataF.ToString("dd/MM/yyyy 23:59:59"),
                  NumLoja,
                  DataI.ToString("dd/MM/yyyy 00:00:00"),
                  DataF.ToString("dd/MM/yyyy 23:59:59"));
            dbHelper.ExecuteNonQuery(sqlLista.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")),
                                      eTipoReplicacao.NAO_REPLICAR,
                                      null,
                                      true,
                                      CommandType.Text);
            // This simplified union has the columns CodEmpresa, due date, value, cost centre and
            // Tipo, in that order, and each branch must keep that order. Agreement sales are
            // booked to cost centre 4 as receivables. The withdrawal row has cost centre 1 and
            // Tipo 1, so, as in the other reports, it lowers the receivable total.
            sQuery = @"SELECT *  FROM( 
	select SUM(valorLiquido) as Total,(CAST(CentroCusto.CodCusto as Varchar) +' - ' + CentroCusto.Descricao) as DescTipo,SUBSTRING(CONVERT(varchar,DataVencimento,5),4,5) as Data from( 
	select CodEmpresa,Datavencimento,valorLiquido,CentroCusto,0 as Tipo from contasapagar WHERE CodEmpresa =@1 AND CAST(DataVencimento as date) BETWEEN @2 AND @3 UNION ALL 
	 
	select CodEmpresa, Vencimento,(valor -Desconto + multa) as ValorLiq,CentroCusto,0 as Tipo from nfentradaboletoitens         Where CodEmpresa =@1 AND CAST( Vencimento as Date) BETWEEN @2 AND @3 AND Status <>'B'          group by CodEmpresa,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela 	UNION ALL  select CodEmpresa,DataVencimento,ValorLiquido,CentroCusto,1 as Tipo from ContasAReceber    WHERE CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3  union ALL  select CodEmpresa,Datavencimento,SUM(Valor) as Liquido,4, 1 from Historico..ComprasConvenio    where ComprasConvenio.Status IN('A','P') AND CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3   group by CodEmpresa,datavencimento   UNION ALL  select CodEmpresa_mov,CONVERT(date,Data_mov),SUM(Valor_mov)*-1,1,1 from CAIXA..movimentacoes    WHERE CodEmpresa_mov =@1 AND CAST( Data_mov as date) between @2 and @3 and CodMov_mov =5  GROUP BY CodEmpresa_mov,CONVERT(date,Data_mov)  UNION ALL  select CodEmpresa_cfp,CONVERT(date,DataHora_Cfp),sum(Valor_Cfp),1,1 as Tipo from CAIXA..cupomformapagto   WHERE CodEmpresa_cfp =@1 AND CAST( DataHora_Cfp as date) between @2 and @3  AND NROECF_CFp +';'+ CAST(NROCUPOM_cfp as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )   and CodFPagto_Cfp <=1   group by CodEmpresa_cfp,CONVERT(date,DataHora_Cfp)  UNION ALL  select CodEmpresa_Lcf,CONVERT(date,DataHora_Lcf),sum(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2))),1,1 as Tipo from CAIXA..LogCaixaSoldaren   WHERE CodEmpresa_Lcf =@1 AND CAST( DataHora_Lcf as date) between @2 and @3  AND NROTerminal_Lcf +';'+ CAST(Numero_Lcf as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )  and cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int) <=1  group by CodEmpresa_Lcf,CONVERT(date,DataHora_Lcf) 
	) as Contas 
	INNER JOIN CentroCusto ON CodCusto = Contas.CentroCusto      WHERE CodEmpresa =@1 AND DataVencimento BETWEEN @2 AND @3 AND Contas.Tipo  = @4  
	group by (CAST(CentroCusto.CodCusto as Varchar) +' - ' + CentroCusto.Descricao),SUBSTRING(CONVERT(varchar,DataVencimento,5),4,5),DataVencimento,Contas.Tipo )p PIVOT (SUM(Total) for Data in(" + strBuilder + ")) as pvt";
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = sQuery.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@1", NumLoja));
            // Unlike the other reports, the bounds keep their times: DataI as given and DataF at
            // 23:59:59. This lets the outer uncast DataVencimento filter still take rows from the
            // whole last day.
            dbCommand.Parameters.Add(DAL.ObjectParameter("@2", DataI));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@3", DataF));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@4", 0));
            Descontos = DAL.GetDataTable(dbCommand);
            dbCommand.Parameters[3] = DAL.ObjectParameter("@4", 1);
            Proventos = DAL.GetDataTable(dbCommand);
        }

        /// <summary>
        /// Computes period totals and balances for store Numloja. It totals credits (Tipo 1) and
        /// debits (Tipo 0), the overdue and realised parts of each, and opening and closing
        /// balances, both over all entries and over realised entries only. The opening balance
        /// starts from the configured initial balance and adds the net of everything from the
        /// initial balance's date up to the day before DataI.
        /// </summary>
        public static Saldo GetSaldo(int Numloja, DateTime DataI, DateTime DataF)
        {
            DbHelper dbHelper = new DbHelper();
            DataF = new DateTime(DataF.Year, DataF.Month, DataF.Day, 23, 59, 59);
            string sqlLista;
            // Composite format items such as {1:dd/MM/yyyy 00:00:00} format the DateTime arguments
            // directly into the script text.
            sqlLista = string.Format(@"SET DATEFORMAT DMY; DELETE FROM DETNEW..Temp; 
                         insert into DETNEW..Temp(chave,Chave2,Chave3) 
                         select distinct NroECF_cf,NroCupom_cf,Cliente_cf from CAIXA..cupomfiscal where CodEmpresa_cf ={0}  and status_cf in('F','N') and DataHora_Cf between '{1:dd/MM/yyyy 00:00:00} ' AND  '{2:dd/MM/yyyy 23:59:59}' 
                      UNION ALL      
                     select distinct NroTerminal_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) from CAIXA..LogCaixa where CodEmpresa_Lc ={3}  and  DataHora_Lc between '{4:dd/MM/yyyy 00:00:00}' AND  '{5:dd/MM/yyyy 23:59:59}'", Numloja, DataI, DataF, Numloja, DataI, DataF);
            // Temp must hold this period's keys before the totals query runs, because both coupon
            // branches inner-join it to obtain Chave3.
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(sqlLista.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text),
                eTipoReplicacao.NAO_REPLICAR,
                null,
                true);
            // The totals start at 0.00, so they stay zero if no row is read.
            Saldo saldo = default(Saldo);
            saldo.TotalCreditos = 0.00;
            saldo.TotalDebitos = 0.00;
            saldo.SaldoAnterior = 0.00;
            saldo.SaldoAtual = 0.00;
            DataF = new DateTime(DataF.Year, DataF.Month, DataF.Day, 23, 59, 59);
            // Both settings are looked up by the Numloja argument.
            string saldoini = DataBaseExtensoes.GetConfiguracaoGeral("C_SALDOINI_L" + Numloja.ToString());
            string datasaldoini = DataBaseExtensoes.GetConfiguracaoGeral("C_DATASALDOINI_L" + Numloja.ToString());
            // A missing or empty setting gives a zero opening balance. Any other value is parsed
            // with the current culture, and text that is not a number makes Convert throw
            // FormatException.
            double Saldoinicial = Convert.ToDouble(string.IsNullOrEmpty(saldoini) ? "0.00" : saldoini);
            // With no configured date the opening date is the current moment. A report starting
            // today then takes the if branch, and an earlier DataI gives an empty earlier range.
            DateTime DataSaldoinicial = Convert.ToDateTime(string.IsNullOrEmpty(datasaldoini) ? DateTime.Now.ToString() : datasaldoini);
            // CASE sorts each row: Tipo 1 is credit and Tipo 0 is debit. Overdue means due before
            // GETDATE() and not settled, which is status other than B for credits and other than B
            // or P for debits. Realised means status B for credits, or B or P for debits. Boleto
            // items are given status A. Cash rows carry status B, so they count as realised
            // credits, and the negated withdrawals lower that sum.
            string Query = @"SELECT COALESCE(SUM(Credito),0)as Credito,COALESCE(SUM(Debito),0)as Debito,COALESCE(SUM(CredVenc),0)as CredVenc,COALESCE(SUM(DebVenc),0)as DebVenc,
                                COALESCE(SUM(CredReal),0) as CredReal,COALESCE(SUM(DebReal),0) as DebReal
                                FROM( 
	select CASE WHEN Contas.Tipo =1 THEN ValorLiquido ELSE 0 END As Credito,CASE WHEN Contas.Tipo =0 THEN ValorLiquido ELSE 0 END As Debito,CASE WHEN Contas.Tipo =1 AND [Status] <>'B' and DataVencimento < GETDATE() THEN ValorLiquido ELSE 0 END As CredVenc,CASE WHEN Contas.Tipo =0 AND [Status] not in('B','P') and DataVencimento < GETDATE() THEN ValorLiquido ELSE 0 END As DebVenc,CASE WHEN Contas.Tipo =1 AND [Status] ='B' THEN ValorLiquido ELSE 0 END As CredReal,CASE WHEN Contas.Tipo =0 AND [Status] in('B','P') THEN ValorLiquido ELSE 0 END As DebReal from( 
	select CodEmpresa,NumeroDuplicata,CASE WHEN STATUS in ('B','P') THEN  CAST(DataCompensacao as date) ELSE CAST(DataVencimento as date)  end DataVencimento,valorLiquido,CentroCusto,Status,0 as Tipo from contasapagar WHERE CodEmpresa =@1 AND CASE WHEN STATUS in ('B','P') THEN  CAST(DataCompensacao as date) ELSE CAST(DataVencimento as date)  end BETWEEN @2 AND @3 UNION ALL 
	 
	select CodEmpresa,CodBarra, Vencimento,(valor -Desconto + multa) as ValorLiq,CentroCusto,'A',0 as Tipo from nfentradaboletoitens         Where CodEmpresa =@1 AND CAST( Vencimento as date) BETWEEN @2 AND @3 AND Status <>'B'          group by CodEmpresa,CodBarra,Vencimento,Valor,Desconto,Multa,CentroCusto,NumParcela 	UNION ALL  SELECT Result.CodEmpresa,Result.ChaveNFE,Result.DataVencimento,Result.ValorLiquido,Result.CentroCusto,Status,1 as Tipo FROM (   select NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,ChaveNFE,NumeroDuplicata, CASE WHEN STATUS in ('B','P') THEN  CAST(DataCompensacao as date) ELSE CAST(DataVencimento as date)  end AS DataVencimento,ValorTotal,Desconto,Acrescimos,ValorLiquido,Status,TipoNota,CentroCusto,NumParc,0 as Tipo from ContasAReceber    WHERE CodEmpresa =@1 AND CASE WHEN STATUS in ('B','P') THEN  CAST(DataCompensacao as date) ELSE CAST(DataVencimento as date)  end BETWEEN @2 AND @3 union ALL  select 0,CodEmpresa,COALESCe(Convenio.codpessoa,0),Datavencimento,'0','0',Datavencimento,SUM(Valor) as Valor,0,0,SUM(Valor) as Liquido,'A',0,4,Parcela, 1 from Historico..ComprasConvenio    left join DETNEW..Conveniados   on Conveniados.CodPessoa = ComprasConvenio.CodPessoa   left join DETNEW..Convenio    on Convenio.CodConvenio = Conveniados.CodConvenio   where ComprasConvenio.Status = 'A' AND CodEmpresa =@1 AND CAST( DataVencimento as DATE) between @2 and @3   group by CodEmpresa,Convenio.CodPessoa,datavencimento , Parcela  UNION ALL  select 0,CodEmpresa_mov,'0',CONVERT(date,Data_mov),0,'0',CONVERT(date,Data_mov),SUM(Valor_mov)*-1,0,0,SUM(Valor_mov)*-1,'B',0,1,0,0 from CAIXA..movimentacoes    WHERE CodEmpresa_mov =@1 AND CAST( Data_mov as date) between @2 and @3 and CodMov_mov =5  GROUP BY CodEmpresa_mov,CONVERT(date,Data_mov)  UNION ALL  select nrocupom_cfp,CodEmpresa_cfp,Chave3,CONVERT(date,DataHora_Cfp),NroCupom_Cfp,'0',CONVERT(date,DataHora_Cfp),SUM(Valor_Cfp ),0,0,sum(Valor_Cfp),'B',0,1,0,0 as Tipo from CAIXA..cupomformapagto   inner join DETNEW..Temp on NroEcf_cfp = chave and NroCupom_Cfp = Chave2    WHERE CodEmpresa_cfp =@1 AND CAST( DataHora_Cfp as date) between @2 and @3   and CodFPagto_Cfp <=1   group by CodEmpresa_cfp,nrocupom_cfp,NroEcf_cfp,CONVERT(date,DataHora_Cfp),Chave3  UNION ALL  select CAST(Numero_lcf as bigint),CodEmpresa_Lcf,Chave3,CONVERT(date,DataHora_Lcf),CAST(Numero_Lcf as varchar),'0',CONVERT(date,DataHora_Lcf),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2)) ),0,0,sum(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as Numeric(18,2))),'B',0,1,0,0 as Tipo from CAIXA..LogCaixaSoldaren   inner join DETNEW..Temp on NroTerminal_Lcf = chave and Numero_Lcf = Chave2    WHERE CodEmpresa_Lcf =@1 AND CAST( DataHora_Lcf as date) between @2 and @3  AND NROTerminal_Lcf +';'+ CAST(Numero_Lcf as varchar) IN ( SELECT CHAVE +';'+ CHAVE2 FROM DETNEW..TEMP )  and cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int) <=1  group by CodEmpresa_Lcf,numero_Lcf,NroTerminal_Lcf,CONVERT(date,DataHora_Lcf),Chave3  ) AS Result  
	) as Contas 
	INNER JOIN CentroCusto ON CodCusto = Contas.CentroCusto      WHERE CodEmpresa =@1 AND CAST(DataVencimento as date) BETWEEN @2 AND @3 ) as rs";

            // @2 and @3 are date-only bounds for the period. The same Query text is reused later
            // for the earlier range.
            IDbCommand dbCommand = DAL.ObjectCommand();
            dbCommand.CommandText = Query.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@1", Numloja));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@2", DataI.Date));
            dbCommand.Parameters.Add(DAL.ObjectParameter("@3", DataF.Date));
            IDataReader dataReader;
            dataReader = DAL.GetDataReader(dbCommand);
            // The aggregate has no GROUP BY, so a successful query returns exactly one row, and
            // COALESCE turns empty sums into 0. Columns 0 to 5 follow the SELECT order: Credito,
            // Debito, CredVenc, DebVenc, CredReal, DebReal.
            if (dataReader.Read())
            {
                saldo.TotalCreditos = Convert.ToDouble(dataReader.GetValue(0));
                saldo.TotalDebitos = Convert.ToDouble(dataReader.GetValue(1));
                saldo.CreditosVencidos = Convert.ToDouble(dataReader.GetValue(2));
                saldo.DebitosVencidos = Convert.ToDouble(dataReader.GetValue(3));
                saldo.CreditoReal = Convert.ToDouble(dataReader.GetValue(4));
                saldo.DebitoReal = Convert.ToDouble(dataReader.GetValue(5));
            }
            // Closed before Temp is rebuilt and dbCommand is replaced in the else branch.
            dataReader.Close();


            // Compares the dates as dd/MM/yyyy text, so their times are ignored. When the period
            // starts on the opening date, the opening balance is used as is. For example, an
            // opening balance of 1000.00 with credits of 500.00 and debits of 300.00 gives
            // SaldoAtual 1200.00. The realised pair uses CreditoReal and DebitoReal the same way.
            if (DataSaldoinicial.ToString("dd/MM/yyyy") == DataI.ToString("dd/MM/yyyy"))
            {
                saldo.SaldoAnterior = Saldoinicial;
                saldo.SaldoRAnterior = Saldoinicial;
                saldo.SaldoAtual = saldo.SaldoAnterior + (saldo.TotalCreditos - saldo.TotalDebitos);
                saldo.SaldoReal = saldo.SaldoRAnterior + (saldo.CreditoReal - saldo.DebitoReal);

            }
            else
            {
                // Overwrites Temp with keys from the opening date to the end of DataI. The period
                // totals have already been read from the old contents, so this step must stay
                // after that read.
                sqlLista = string.Format(@"SET DATEFORMAT DMY; DELETE FROM DETNEW..Temp;
                      insert into DETNEW..Temp(chave,Chave2,Chave3)
                      select distinct NroECF_cf,NroCupom_cf,Cliente_cf from CAIXA..cupomfiscal where CodEmpresa_cf ={0} and status_cf in('F','N') and DataHora_Cf between '{1}' AND  '{2}' 
                       UNION ALL      
                       select distinct NroTerminal_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) from CAIXA..LogCaixa where CodEmpresa_Lc ={3} and  DataHora_Lc between '{4}' AND  '{5}'", Numloja, DataSaldoinicial.ToString("dd/MM/yyyy 00:00:00"), DataI.ToString("dd/MM/yyyy 23:59:59"), Numloja, DataSaldoinicial.ToString("dd/MM/yyyy 00:00:00"), DataI.ToString("dd/MM/yyyy 23:59:59"));
                dbHelper.ExecuteNonQuery(DbHelper.CriarComando(sqlLista.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text),
              eTipoReplicacao.NAO_REPLICAR,
              null,
              true);
                dbCommand = DAL.ObjectCommand();
                dbCommand.CommandText = Query.Replace("@senhaSoldaren", Geral.Geral.GetSenha("SENHA_PLACEHOLDER"));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@1", Numloja));
                dbCommand.Parameters.Add(DAL.ObjectParameter("@2", DataSaldoinicial.Date));
                // The earlier range ends the day before DataI, so no day is counted in both sums.
                // If the opening date is later than DataI minus one day, BETWEEN matches nothing,
                // the sums are zero, and SaldoAnterior equals the opening balance.
                dbCommand.Parameters.Add(DAL.ObjectParameter("@3", DataI.AddDays(-1).Date));
                dataReader = DAL.GetDataReader(dbCommand);
                if (dataReader.Read())
                {
                    // Example: an opening balance of 1000.00 on day 1 and a DataI of day 10, with
                    // credits of 400.00 and debits of 100.00 over days 1 to 9, give SaldoAnterior
                    // 1300.00. Period credits of 500.00 and debits of 300.00 then give SaldoAtual
                    // 1500.00.
                    saldo.SaldoAnterior = Saldoinicial + Convert.ToDouble(dataReader.GetValue(0)) - Convert.ToDouble(dataReader.GetValue(1));
                    saldo.SaldoRAnterior = Saldoinicial + Convert.ToDouble(dataReader.GetValue(4)) - Convert.ToDouble(dataReader.GetValue(5));
                    saldo.SaldoAtual = saldo.SaldoAnterior + (saldo.TotalCreditos - saldo.TotalDebitos);
                    saldo.SaldoReal = saldo.SaldoRAnterior + (saldo.CreditoReal - saldo.DebitoReal);
                }
                dataReader.Close();
            }

            return saldo;
        }


    }

}
