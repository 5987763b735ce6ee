/*
 * Runs cash-register closing and payment-maintenance SQL for one store and one day against two
 * parallel sets of tables. One set is the unencrypted cupomfiscal/cupomformapagto pair. The other
 * is the LogCaixa/LogCaixaSoldaren pair, whose value columns are stored with ENCRYPTBYPASSPHRASE
 * and read back through DECRYPTBYPASSPHRASE. FechamentoOperador first removes duplicate rows
 * through LimparDuplicidades, then records the day's receipt keys under 'W_FechaCaixa' in
 * TempGeral and TempFechaOperador. GetTotalDesconto and DetalhaFormaPagto read those TempGeral
 * keys back, so they only find data after a closing ran for the same store, operator and date
 * text. Payment edits on a receipt also rebuild installment rows in ContasAReceber when the
 * payment method's description contains CARTAO or CHEQU.
 */
using System;
using System.Collections.Generic;
using System.Data;
using DalviZa.Db;
using System.Data.SqlClient;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Caixa
{
    /// <summary>
    /// Static class with no mutable state: each method builds its own DataBaseHelper, DbHelper or
    /// DAL command. The only shared value is the constant used to obtain the passphrase that is
    /// spliced into the SQL text.
    /// </summary>
    public static class Pdv
    {
        private const string SenhaCrip = "SENHA_CRIPTOGRAFADA";

        /// <summary>
        /// Maps a reader by column position, not by name, so the query feeding it must return, in
        /// order: code, description, total, coupon count and value. The reader is read to the end
        /// but not closed here, so the caller keeps ownership and must dispose it. A reader with no
        /// rows yields an empty list.
        /// </summary>
        public static List<CamposFechamentoCaixa> RetonalListaFechaCaixa(IDataReader reader)
        {
            List<CamposFechamentoCaixa> lista = new List<CamposFechamentoCaixa>();

            // Each Read advances one row; the loop ends when the reader reports no more rows.
            while (reader.Read())
            {
                lista.Add(new CamposFechamentoCaixa() { Codigo = reader.GetValue(0).ToInt32(), Descricao = reader.GetValue(1).ToString(), Total = reader.GetValue(2).ToDecimal(), Cupons = reader.GetValue(3).ToInt32(),
                    Valor=reader.GetValue(4).ToDecimal()
                });
            }

            return lista;
        }
        /// <summary>
        /// Returns the receipts of one store and day where the sum of the item totals differs from
        /// the sum of the payments, from both table sets. Unmatched receipts get -1 through
        /// COALESCE, which keeps them in the result. For example, a total of 50.00 with no payment
        /// gives -1, which differs from both 50.00 and 0, so it is listed. Payments of 49.99 are
        /// listed as well. Payments of exactly 50.00, or payments summing to exactly 0, are not.
        /// </summary>
        public static DataTable VerifVendaValErrado(int Loja, DateTime Data)
        {
            var dbHelper = new DataBaseHelper();
            // The helper is fresh, but it is cleared before use so that no parameter leaks into
            // the text-only query.
            dbHelper.LimparParametros();

            // Unencrypted branch. It counts only item rows with status F or N and groups items and
            // payments per ECF and receipt number. The day runs from 00:00:00 to 23:59:59 of Data,
            // written as dd/MM/yyyy literals. For example, 5 March gives '05/03/yyyy 00:00:00'
            // through '05/03/yyyy 23:59:59'.
            string Sql = @" select cupons.*,pagto.Valor from (  select nroecf_cf,NroCupom_cf,SUM(PrecoTotal_Cf) as total from CAIXA..cupomfiscal  where CodEmpresa_cf =" + Loja.ToString() + @" AND datahora_cf between '" + Data.ToString("dd/MM/yyyy") + @" 00:00:00' and '" + Data.ToString("dd/MM/yyyy") + @" 23:59:59'  and Status_Cf IN('F','N')  group by nroecf_cf,NroCupom_cf  )as cupons   left join (  select nroecf_cfp,NroCupom_cfp,SUM(Valor_Cfp) as valor from CAIXA..cupomformapagto  where CodEmpresa_cfp = " + Loja.ToString() + @" AND datahora_cfp between '" + Data.ToString("dd/MM/yyyy") + @" 00:00:00' and '" + Data.ToString("dd/MM/yyyy") + @" 23:59:59'  group by nroecf_cfp,NroCupom_cfp  ) as pagto on NroEcf_cfp = NroECF_cf and NroCupom_cf = NroCupom_Cfp  where coalesce(valor,-1) <> total and coalesce(Valor,-1) <> 0 ";
            // Encrypted branch, appended with UNION ALL, so its columns line up with the first
            // branch by position: terminal, number, total, paid value. The total decrypts Col4_Lc
            // and the payment decrypts Col2_Lcf, both cast to numeric(18,2). The same -1 rule
            // applies. This branch has no status filter.
            Sql = Sql + @" UNION ALL select cupons.*,pagto.Valor from (  select NroTerminal_Lc,Numero_Lc,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))) as total from CAIXA..LogCaixa  where CodEmpresa_Lc =" + Loja.ToString() + @" AND datahora_Lc between '" + Data.ToString("dd/MM/yyyy") + @" 00:00:00' and '" + Data.ToString("dd/MM/yyyy") + @" 23:59:59'  group by NroTerminal_Lc,Numero_Lc  )as cupons   left join (  select NroTerminal_Lcf,Numero_Lcf,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2))) as valor from CAIXA..LogCaixaSoldaren  where CodEmpresa_Lcf = " + Loja.ToString() + @" AND datahora_Lcf between '" + Data.ToString("dd/MM/yyyy") + @" 00:00:00' and '" + Data.ToString("dd/MM/yyyy") + @" 23:59:59'  group by NroTerminal_Lcf,Numero_Lcf  ) as pagto on NroTerminal_Lcf = NroTerminal_Lc and Numero_Lc = Numero_Lcf  where coalesce(valor,-1) <> total and coalesce(Valor,-1) <> 0 ";

            // The placeholder is replaced with the passphrase text before execution, because the
            // query text refers to it in every DECRYPTBYPASSPHRASE call.
            return dbHelper.GetDataTable(Sql.Replace("@senhaSoldaren",Geral.Geral.GetSenha(SenhaCrip)), false, CommandType.Text);
        }

        /// <summary>
        /// Performs the same duplicate cleanup as LimparDuplicidades, with identical SQL, but
        /// through DataBaseHelper instead of DbHelper.CriarComando with 120. The data argument is
        /// inserted verbatim into dd/MM/yyyy-style literals, so it must already be in that form.
        /// </summary>
        public static void LimparDuplicidadesTeste(int Loja, int operador, string data)
        {
            var dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            // Finds the LogCaixa receipts of the day where some (terminal, number, Seq_lc)
            // combination occurs more than once. Rows with a null Seq_lc are never counted.
            // DISTINCT reduces a receipt with several repeated sequences to a single (store,
            // number) pair.
            var LogCaixa = dbHelper.GetDataReader($@"select distinct CodEmpresa_Lc,Numero_Lc 
 from(
 select codempresa_lc, NroTerminal_Lc, Numero_Lc, Seq_lc, COUNT(*) as qt from CAIXA..LogCaixa where CodEmpresa_lc ={Loja} AND DataHora_Lc between '{data} 00:00:00' and '{data } 23:59:59' and Seq_lc is not null group by codempresa_lc, NroTerminal_Lc, Numero_Lc, Seq_lc) as res where qt > 1", false, CommandType.Text);


            // Finds LogCaixaSoldaren groups that occur more than once. Grouping includes the
            // decrypted method code (Col1 as int) and amount (Col2 as numeric). So two payment
            // rows count as duplicates only when store, terminal, timestamp, number, method and
            // amount all match. Column 3 of each result row is Numero_Lcf, which the second loop
            // reads.
            var LogCaixaSoldaren = dbHelper.GetDataReader($@"select * from (select CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf,count(*) as qt FROM Caixa..LogCaixaSoldaren where codempresa_lcf = { Loja } and DataHora_Lcf between '{ data } 00:00:00' and '{ data } 23:59:59' group by CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2))) as res where qt > 1; ".Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), false, CommandType.Text);
            // Both readers are already open. Any exception inside this block ends the cleanup at
            // that point with no error reported, and the finally block still disposes both
            // readers.
            try
            {
                // For the whole day of the store, copies DISTINCT rows into table variables,
                // deletes the originals and reinserts the copies. Exact duplicates, equal in every
                // column, collapse to one row. Because SELECT * is used in both directions, the
                // table variable columns must match the real tables' column order. SET DATEFORMAT
                // DMY makes the dd/MM literals parse as day first.
                dbHelper.ExecuteNonQuery($"SET DATEFORMAT DMY;" +
$@"DECLARE  @TTcupomfiscal as table(
	[NroECF_cf] [varchar](50) NULL,
	[NroCupom_cf] [numeric](17, 0) NULL,
	[NroCcf_cf] [numeric](17, 0) NULL,
	[Sequencia_Cf] [numeric](20, 0) NULL,
	[NroOperador_Cf] [numeric](18, 0) NULL,
	[NroVendedor_Cf] [numeric](18, 0) NULL,
	[CodProduto_Cf] [varchar](30) NULL,
	[Quantidade_Cf] [numeric](18, 0) NULL,
	[PrecoUnitario_Cf] [numeric](18, 2) NULL,
	[Desconto_cf] [numeric](18, 2) NULL,
	[PrecoTotal_Cf] [numeric](18, 2) NULL,
	[DataHora_Cf] [datetime] NULL,
	[Tributacao_Cf] [varchar](1) NULL,
	[Aliquota_Cf] [numeric](18, 2) NULL,
	[Cliente_cf] [numeric](18, 0) NULL,
	[Status_Cf] [varchar](2) NULL,
	[CodEmpresa_cf] [int] NULL,
	[TipoPreco_cf] [int] NULL,
	[PreVenda_cf] [numeric](18, 0) NULL,
	[Gerente_cf] [varchar](50) NULL,[PrecoCad_cf] [numeric](18, 2) NULL,[CodPrecificacao_cf] [int] NULL) ;

DECLARE @TTcupomformapagto as table(
	[NroEcf_cfp] [varchar](50) NULL,
	[NroCupom_Cfp] [numeric](18, 0) NULL,
	[CodFPagto_Cfp] [numeric](18, 0) NULL,
	[TipoVenda_Cfp] [int] NULL,
	[Valor_Cfp] [numeric](18, 2) NULL,
	[DataHora_Cfp] [datetime] NULL,
	[NroTransacao_cfp] [numeric](18, 0) NULL,
	[nsu_cfp] [varchar](200) NULL,
	[Gnf_cfp] [int] NULL,
	[CodEmpresa_cfp] [int] NULL);
insert into @TTcupomformapagto
select distinct * from CAIXA..cupomformapagto where CodEmpresa_cfp= {Loja} AND DataHora_Cfp between '{data} 00:00:00' and '{data} 23:59:59';  
 delete from CAIXA..cupomformapagto where CodEmpresa_cfp= {Loja} AND DataHora_Cfp between '{data} 00:00:00' and '{data} 23:59:59';
insert into CAIXA..cupomformapagto
select * from @TTcupomformapagto where CodEmpresa_cfp= {Loja} AND DataHora_Cfp between '{data} 00:00:00' and '{data} 23:59:59';  
 insert into @TTcupomfiscal
select distinct * from CAIXA..cupomfiscal where CodEmpresa_cf= {Loja} AND DataHora_Cf between '{data} 00:00:00' and '{data} 23:59:59';  
 delete from CAIXA..cupomfiscal where CodEmpresa_cf= {Loja} AND DataHora_Cf between '{data} 00:00:00' and '{data} 23:59:59';
insert into CAIXA..cupomfiscal
select * from @TTcupomfiscal where CodEmpresa_cf= {Loja} AND DataHora_Cf between '{data} 00:00:00' and '{data} 23:59:59';",
                eTipoReplicacao.IgnorarReplicacao);

                // Rewrites each duplicated LogCaixa receipt through decrypted values. DISTINCT
                // over the encrypted columns would not merge repeats, because ENCRYPTBYPASSPHRASE
                // produces different ciphertext for the same value on each call.
                while (LogCaixa.Read())
                {
                    // Decrypts the nine value columns into varchar columns, applying the same
                    // casts as elsewhere: int, numeric(18,0) or numeric(18,2). It keeps distinct
                    // rows, deletes the receipt's rows for the day, then re-encrypts the varchar
                    // text on reinsertion. Store and number come from reader columns 0 and 1.
                    dbHelper.ExecuteNonQuery($@"DECLARE  @TTcupomfiscal as table([CodEmpresa_Lc] [int] NULL,[NroTerminal_Lc] [varchar](20) NULL, [Numero_Lc] [numeric](17, 0) NULL,[DataHora_Lc] [datetime] NULL,[NroOperador_Lc] [numeric](18, 0) NULL,[Col1_Lc] varchar(100) NULL,[Col2_Lc] varchar(100) NULL,[Col3_Lc] varchar(100) NULL,[Col4_Lc] varchar(100) NULL,[Col5_Lc] varchar(100) NULL,[Col6_Lc] varchar(100) NULL,[Col7_Lc] varchar(100) NULL,[Col8_Lc] varchar(100) NULL,[Col9_Lc] varchar(100) NULL,[Seq_lc] [int] NULL) ;
              insert into @TTcupomfiscal 
 select Distinct CodEmpresa_lc, NroTerminal_lc, Numero_Lc, DataHora_lc, NroOperador_lc, cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lc)) as int), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lc)) as VARCHAR), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lc)) as int), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as Numeric(18, 2)), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col5_Lc)) as Numeric(18, 0)),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col6_Lc)) as int),  cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col7_Lc)) as Numeric(18, 0)),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col8_Lc)) as Numeric(18, 2)),  cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col9_Lc)) as int),Seq_Lc 
 FROM Caixa..LogCaixa 
 where CodEmpresa_Lc = {LogCaixa.GetValue(0)} AND Numero_Lc = {LogCaixa.GetValue(1)} AND DataHora_Lc between '{data} 00:00:00' and '{data} 23:59:59';
                        delete from CAIXA..LogCaixa where CodEmpresa_Lc = {LogCaixa.GetValue(0)} AND Numero_Lc = {LogCaixa.GetValue(1)} AND DataHora_Lc between '{data} 00:00:00' and '{data} 23:59:59';
                        insert into CAIXA..LogCaixa(CodEmpresa_lc, NroTerminal_lc, Numero_lc, DataHora_lc, NroOperador_lc, Col1_lc, Col2_lc, Col3_lc, Col4_lc, Col5_lc, Col6_lc, Col7_lc, Col8_lc, Col9_lc,Seq_Lc)
 select CodEmpresa_lc, NroTerminal_lc, Numero_Lc, DataHora_lc, NroOperador_lc, ENCRYPTBYPASSPHRASE(@senhaSoldaren, col1_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col2_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col3_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col4_lc) ,ENCRYPTBYPASSPHRASE(@senhaSoldaren, col5_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col6_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col7_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col8_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col9_lc),Seq_lc
 from @TTcupomfiscal       WHERE CodEmpresa_Lc ={LogCaixa.GetValue(0)} AND Numero_Lc = {LogCaixa.GetValue(1)}; ".Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), eTipoReplicacao.IgnorarReplicacao);
                }

                // For each duplicate group found in LogCaixaSoldaren, rewrites the payment rows of
                // that receipt number. A number that appears in several groups is rewritten once
                // per group. Later passes find rows that are already distinct and reinsert the
                // same set.
                while (LogCaixaSoldaren.Read())
                {
                    // Unlike the LogCaixa step, the selection and the deletion here filter only by
                    // store and Numero_Lcf, with no date or terminal. All payment rows of that
                    // number in the store are therefore decrypted, made distinct and re-encrypted.
                    // Col3 is decrypted to varchar(200), and Col1 and Col2 to int and numeric
                    // text.
                    dbHelper.ExecuteNonQuery($@"DECLARE  @TTcupomfiscal as table([CodEmpresa_Lcf] [int] NULL,[NroTerminal_Lcf] [varchar](20) NULL, [DataHora_Lcf] [datetime] NULL, [Numero_Lcf] [numeric](17, 0) NULL, [Col1_Lcf] varchar(100) NULL,[Col2_Lcf] varchar(100),[Col3_Lcf] varchar(200) NULL ) ; 
 insert into @TTcupomfiscal 
select Distinct CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2)),convert(varchar(200), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf))
 FROM Caixa..LogCaixaSoldaren where CodEmpresa_Lcf = {Loja} AND Numero_Lcf = {LogCaixaSoldaren.GetValue(3)} ;
                        delete from CAIXA..LogCaixaSoldaren where CodEmpresa_Lcf = {Loja} AND Numero_Lcf = {LogCaixaSoldaren.GetValue(3)};
                        insert into CAIXA..LogCaixaSoldaren(CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, Col1_Lcf, Col2_Lcf, Col3_Lcf) 
 select CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf), ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf), ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf) 
 from @TTcupomfiscal  WHERE CodEmpresa_Lcf = {Loja} AND Numero_Lcf = {LogCaixaSoldaren.GetValue(3)}; ".Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), eTipoReplicacao.IgnorarReplicacao);
                }
            }
            catch
            {
            }
            finally
            {
                // Disposed in finally so the readers are released even when a command fails.
                LogCaixa.Dispose();
                LogCaixaSoldaren.Dispose();
            }
        }


        /// <summary>
        /// Deduplicates the day's rows for a store in all four tables before a closing: unencrypted
        /// tables wholesale, encrypted tables per affected receipt. Every command is built by
        /// DbHelper.CriarComando with 120 and CommandType.Text. The data argument must be in
        /// dd/MM/yyyy form because it is placed directly into the date literals.
        /// </summary>
        public static void LimparDuplicidades(int Loja, int operador, string data)
        {
            var dbHelper = new DbHelper();
            // Same LogCaixa duplicate search as the test variant: distinct (store, number) pairs
            // where a (terminal, number, Seq_lc) group repeats and Seq_lc is not null.
            var LogCaixa = dbHelper.GetDataReader(DbHelper.CriarComando($@"select distinct CodEmpresa_Lc,Numero_Lc 
 from(
 select codempresa_lc, NroTerminal_Lc, Numero_Lc, Seq_lc, COUNT(*) as qt from CAIXA..LogCaixa where CodEmpresa_lc ={Loja} AND DataHora_Lc between '{data} 00:00:00' and '{data} 23:59:59' and Seq_lc is not null group by codempresa_lc, NroTerminal_Lc, Numero_Lc, Seq_lc) as res where qt > 1", 120, CommandType.Text), false);


            // The .Replace call binds only to the second interpolated string, which is where the
            // placeholder occurs. A placeholder moved into the first part would reach the server
            // unreplaced.
            var LogCaixaSoldaren = dbHelper.GetDataReader(DbHelper.CriarComando($@"select * from (select CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf,count(*) as qt FROM Caixa..LogCaixaSoldaren where codempresa_lcf = { Loja } and DataHora_Lcf between '{ data } 00:00:00' and '{ data } 23:59:59' group by CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, " +
                $"cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2))) as res where qt > 1; "
                .Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), 120, CommandType.Text), false);
            // Failures inside this block are swallowed; whatever steps ran before the failure stay
            // applied, and the readers are disposed in finally.
            try
            {
                // Collapses exact duplicate rows of cupomformapagto and then cupomfiscal for the
                // store and day by copying distinct rows out, deleting and reinserting. The table
                // variable definitions must match the real column order because SELECT * feeds
                // both inserts.
                dbHelper.ExecuteNonQuery(DbHelper.CriarComando($"SET DATEFORMAT DMY;" +
$@"DECLARE  @TTcupomfiscal as table(
	[NroECF_cf] [varchar](50) NULL,
	[NroCupom_cf] [numeric](17, 0) NULL,
	[NroCcf_cf] [numeric](17, 0) NULL,
	[Sequencia_Cf] [numeric](20, 0) NULL,
	[NroOperador_Cf] [numeric](18, 0) NULL,
	[NroVendedor_Cf] [numeric](18, 0) NULL,
	[CodProduto_Cf] [varchar](30) NULL,
	[Quantidade_Cf] [numeric](18, 0) NULL,
	[PrecoUnitario_Cf] [numeric](18, 2) NULL,
	[Desconto_cf] [numeric](18, 2) NULL,
	[PrecoTotal_Cf] [numeric](18, 2) NULL,
	[DataHora_Cf] [datetime] NULL,
	[Tributacao_Cf] [varchar](1) NULL,
	[Aliquota_Cf] [numeric](18, 2) NULL,
	[Cliente_cf] [numeric](18, 0) NULL,
	[Status_Cf] [varchar](2) NULL,
	[CodEmpresa_cf] [int] NULL,
	[TipoPreco_cf] [int] NULL,
	[PreVenda_cf] [numeric](18, 0) NULL,
	[Gerente_cf] [varchar](50) NULL,[PrecoCad_cf] [numeric](18, 2) NULL,[CodPrecificacao_cf] [int] NULL) ;

DECLARE @TTcupomformapagto as table(
	[NroEcf_cfp] [varchar](50) NULL,
	[NroCupom_Cfp] [numeric](18, 0) NULL,
	[CodFPagto_Cfp] [numeric](18, 0) NULL,
	[TipoVenda_Cfp] [int] NULL,
	[Valor_Cfp] [numeric](18, 2) NULL,
	[DataHora_Cfp] [datetime] NULL,
	[NroTransacao_cfp] [numeric](18, 0) NULL,
	[nsu_cfp] [varchar](200) NULL,
	[Gnf_cfp] [int] NULL,
	[CodEmpresa_cfp] [int] NULL);
insert into @TTcupomformapagto
select distinct * from CAIXA..cupomformapagto where CodEmpresa_cfp= {Loja} AND DataHora_Cfp between '{data} 00:00:00' and '{data} 23:59:59';  
 delete from CAIXA..cupomformapagto where CodEmpresa_cfp= {Loja} AND DataHora_Cfp between '{data} 00:00:00' and '{data} 23:59:59';
insert into CAIXA..cupomformapagto
select * from @TTcupomformapagto where CodEmpresa_cfp= {Loja} AND DataHora_Cfp between '{data} 00:00:00' and '{data} 23:59:59';  
 insert into @TTcupomfiscal
select distinct * from CAIXA..cupomfiscal where CodEmpresa_cf= {Loja} AND DataHora_Cf between '{data} 00:00:00' and '{data} 23:59:59';  
 delete from CAIXA..cupomfiscal where CodEmpresa_cf= {Loja} AND DataHora_Cf between '{data} 00:00:00' and '{data} 23:59:59';
insert into CAIXA..cupomfiscal
select * from @TTcupomfiscal where CodEmpresa_cf= {Loja} AND DataHora_Cf between '{data} 00:00:00' and '{data} 23:59:59';",120,CommandType.Text),
                eTipoReplicacao.IgnorarReplicacao);

                // Runs once per LogCaixa receipt that has a repeated sequence.
                while (LogCaixa.Read())
                {
                    // Decrypts the receipt's rows for the day into a table variable, keeps
                    // distinct rows, deletes the originals and reinserts them re-encrypted with
                    // the same passphrase. Decryption comes first so that equal values compare
                    // equal despite differing ciphertexts.
                    dbHelper.ExecuteNonQuery(DbHelper.CriarComando($@"DECLARE  @TTcupomfiscal as table([CodEmpresa_Lc] [int] NULL,[NroTerminal_Lc] [varchar](20) NULL, [Numero_Lc] [numeric](17, 0) NULL,[DataHora_Lc] [datetime] NULL,[NroOperador_Lc] [numeric](18, 0) NULL,[Col1_Lc] varchar(100) NULL,[Col2_Lc] varchar(100) NULL,[Col3_Lc] varchar(100) NULL,[Col4_Lc] varchar(100) NULL,[Col5_Lc] varchar(100) NULL,[Col6_Lc] varchar(100) NULL,[Col7_Lc] varchar(100) NULL,[Col8_Lc] varchar(100) NULL,[Col9_Lc] varchar(100) NULL,[Seq_lc] [int] NULL) ;
              insert into @TTcupomfiscal 
 select Distinct CodEmpresa_lc, NroTerminal_lc, Numero_Lc, DataHora_lc, NroOperador_lc, cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lc)) as int), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lc)) as VARCHAR), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lc)) as int), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as Numeric(18, 2)), cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col5_Lc)) as Numeric(18, 0)),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col6_Lc)) as int),  cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col7_Lc)) as Numeric(18, 0)),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col8_Lc)) as Numeric(18, 2)),  cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col9_Lc)) as int),Seq_Lc 
 FROM Caixa..LogCaixa 
 where CodEmpresa_Lc = {LogCaixa.GetValue(0)} AND Numero_Lc = {LogCaixa.GetValue(1)} AND DataHora_Lc between '{data} 00:00:00' and '{data} 23:59:59';
                        delete from CAIXA..LogCaixa where CodEmpresa_Lc = {LogCaixa.GetValue(0)} AND Numero_Lc = {LogCaixa.GetValue(1)} AND DataHora_Lc between '{data} 00:00:00' and '{data} 23:59:59';
                        insert into CAIXA..LogCaixa(CodEmpresa_lc, NroTerminal_lc, Numero_lc, DataHora_lc, NroOperador_lc, Col1_lc, Col2_lc, Col3_lc, Col4_lc, Col5_lc, Col6_lc, Col7_lc, Col8_lc, Col9_lc,Seq_Lc)
 select CodEmpresa_lc, NroTerminal_lc, Numero_Lc, DataHora_lc, NroOperador_lc, ENCRYPTBYPASSPHRASE(@senhaSoldaren, col1_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col2_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col3_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col4_lc) ,ENCRYPTBYPASSPHRASE(@senhaSoldaren, col5_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col6_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col7_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col8_lc),ENCRYPTBYPASSPHRASE(@senhaSoldaren, col9_lc),Seq_lc
 from @TTcupomfiscal       WHERE CodEmpresa_Lc ={LogCaixa.GetValue(0)} AND Numero_Lc = {LogCaixa.GetValue(1)}; ".Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)),120 ,CommandType.Text), eTipoReplicacao.IgnorarReplicacao);
                }

                // Runs once per duplicate payment group; reader column 3 supplies the receipt
                // number.
                while (LogCaixaSoldaren.Read())
                {
                    // Rewrites every LogCaixaSoldaren row of the store with that number, on any
                    // date or terminal. It decrypts them into a table variable, deletes them and
                    // reinserts the DISTINCT rows re-encrypted.
                    dbHelper.ExecuteNonQuery(DbHelper.CriarComando($@"DECLARE  @TTcupomfiscal as table([CodEmpresa_Lcf] [int] NULL,[NroTerminal_Lcf] [varchar](20) NULL, [DataHora_Lcf] [datetime] NULL, [Numero_Lcf] [numeric](17, 0) NULL, [Col1_Lcf] varchar(100) NULL,[Col2_Lcf] varchar(100),[Col3_Lcf] varchar(200) NULL ) ; 
 insert into @TTcupomfiscal 
select Distinct CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf)) as int),cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf)) as numeric(18, 2)),convert(varchar(200), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf))
 FROM Caixa..LogCaixaSoldaren where CodEmpresa_Lcf = {Loja} AND Numero_Lcf = {LogCaixaSoldaren.GetValue(3)} ;
                        delete from CAIXA..LogCaixaSoldaren where CodEmpresa_Lcf = {Loja} AND Numero_Lcf = {LogCaixaSoldaren.GetValue(3)};
                        insert into CAIXA..LogCaixaSoldaren(CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, Col1_Lcf, Col2_Lcf, Col3_Lcf) 
 select CodEmpresa_Lcf, NroTerminal_Lcf, DataHora_Lcf, Numero_Lcf, ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col1_Lcf), ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col2_Lcf), ENCRYPTBYPASSPHRASE(@senhaSoldaren, Col3_Lcf) 
 from @TTcupomfiscal  WHERE CodEmpresa_Lcf = {Loja} AND Numero_Lcf = {LogCaixaSoldaren.GetValue(3)}; ".Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), 120, CommandType.Text), eTipoReplicacao.IgnorarReplicacao);
                }
            }
            catch
            {
            }
            finally
            {
                // Readers are disposed even when an exception was swallowed above.
                LogCaixa.Dispose();
                LogCaixaSoldaren.Dispose();
            }
        }
        /// <summary>
        /// Function que monta a query para buscar os dados de fechamento do Operador.
        /// </summary>
        public static IDataReader FechamentoOperador(int Loja, int operador, string data, bool OclVendFI = false)
        {
            // The order of steps matters. Duplicates are removed first, then the receipt keys of
            // the day are snapshotted into TempGeral and TempFechaOperador, and only then is
            // FechaCaixa executed. The keys written under 'W_FechaCaixa' are the ones
            // GetTotalDesconto and DetalhaFormaPagto later match on.
            var dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();

            // Doubles single quotes so that the date text can sit inside the quoted SQL literals
            // below. A null date stays null. The escaped value is also what LimparDuplicidades and
            // the stored keys receive.
            data = data?.Replace("'", "''");

            // Runs before the snapshot so that receipts and payments repeated by duplicate rows
            // are not counted twice in the closing.
            LimparDuplicidades(Loja, operador, data);

            // Purges 'W_FechaCaixa' rows whose Valor5 date is more than three months old. A null
            // Valor5 falls back to the fixed early date in the literal, so such rows are always
            // purged.
            dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;DELETE FROM DETNEW..TempGeral where Chave='W_FechaCaixa' and CAST(COALESCE(valor5,'01/01/2014') as DATE) < DATEADD(month,-3,GETDATE())", eTipoReplicacao.IgnorarReplicacao);
            // Removes this store, operator and date's previous snapshot, so that running the
            // closing again replaces the keys instead of adding them twice.
            dbHelper.ExecuteNonQuery("DELETE FROM DETNEW..TempGeral where Chave='W_FechaCaixa' and valor3 ='" + Loja.ToString() + "' and valor1='" + operador.ToString() + "' and Valor5 ='" + data + "'", eTipoReplicacao.IgnorarReplicacao);
            // Stores one row per distinct receipt: Valor1 is the operator, Valor2 the receipt
            // number, Valor3 the store, Valor4 the ECF, and Valor5 the date text. An operator of 0
            // or less drops the operator filter, so every operator's receipts are taken while
            // Valor1 still holds the value passed. Only statuses F and N are taken.
            dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;insert into DETNEW..TempGeral(Chave,Valor1,Valor2,Valor3,Valor4,Valor5) select distinct 'W_FechaCaixa','" + operador.ToString() + "', nrocupom_cf,'" + Loja.ToString() + "',NroEcf_cf,'" + data + "' as Dat from CAIXA..cupomfiscal as cf where cf.CodEmpresa_cf =" + Loja.ToString() + (operador > 0 ? " and  cf.Nrooperador_cf ='" + operador.ToString() + "' " : "") + " and cf.Status_cf IN('F','N') and cf.dataHora_cf BETWEEN '[DATA] 00:00:00' AND '[DATA] 23:59:59'".Replace("[DATA]", data), eTipoReplicacao.IgnorarReplicacao);
            // Same snapshot for LogCaixa, with terminal and Numero_Lc as the key parts and no
            // status filter. The "[DATA]" replacement applies only to the final literal, which is
            // the one containing the tokens.
            dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;insert into DETNEW..TempGeral(Chave,Valor1,Valor2,Valor3,Valor4,Valor5) select distinct 'W_FechaCaixa','" + operador.ToString() + "', numero_Lc,'" + Loja.ToString() + "',NroTerminal_lc,'" + data + "' as Dat from CAIXA..LogCaixa as cf where cf.CodEmpresa_Lc =" + Loja.ToString() + (operador > 0 ? " and  cf.Nrooperador_Lc ='" + operador.ToString() + "' " : "") + " and cf.dataHora_Lc BETWEEN '[DATA] 00:00:00' AND '[DATA] 23:59:59'".Replace("[DATA]", data), eTipoReplicacao.IgnorarReplicacao);
            // Empties TempFechaOperador for every store and operator, so this table only ever
            // holds the keys of the most recent closing.
            dbHelper.ExecuteNonQuery("truncate table caixa..TempFechaOperador;", eTipoReplicacao.IgnorarReplicacao);
            // Fills TempFechaOperador with the same unencrypted receipt keys that were written to
            // TempGeral.
            dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;insert into caixa..TempFechaOperador(Chave,Valor1,Valor2,Valor3,Valor4,Valor5) select distinct 'W_FechaCaixa','" + operador.ToString() + "', nrocupom_cf,'" + Loja.ToString() + "',NroEcf_cf,'" + data + "' as Dat from CAIXA..cupomfiscal as cf where cf.CodEmpresa_cf =" + Loja.ToString() + (operador > 0 ? " and  cf.Nrooperador_cf ='" + operador.ToString() + "' " : "") + " and cf.Status_cf IN('F','N') and cf.dataHora_cf BETWEEN '[DATA] 00:00:00' AND '[DATA] 23:59:59'".Replace("[DATA]", data), eTipoReplicacao.IgnorarReplicacao);
            // Fills TempFechaOperador with the encrypted-side receipt keys, mirroring the
            // TempGeral insert above.
            dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;insert into caixa..TempFechaOperador(Chave,Valor1,Valor2,Valor3,Valor4,Valor5) select distinct 'W_FechaCaixa','" + operador.ToString() + "', numero_Lc,'" + Loja.ToString() + "',NroTerminal_lc,'" + data + "' as Dat from CAIXA..LogCaixa as cf where cf.CodEmpresa_Lc =" + Loja.ToString() + (operador > 0 ? " and  cf.Nrooperador_Lc ='" + operador.ToString() + "' " : "") + " and cf.dataHora_Lc BETWEEN '[DATA] 00:00:00' AND '[DATA] 23:59:59'".Replace("[DATA]", data), eTipoReplicacao.IgnorarReplicacao);


            // Arguments are positional: operator, store, then the quoted date text.
            string sql = string.Format("exec caixa..FechaCaixa {0},{1},'{2}' ", operador, Loja, data);

            // The reader is returned open on its own DbHelper, so the caller must read and dispose
            // it.
            var dReader = new DbHelper().GetDataReader(DbHelper.CriarComando(sql, 120, CommandType.Text), false);

            return dReader;
        }

        /// <summary>
        /// Builds a report of payments on receipts whose paid total differs from their item total
        /// for a store and day. First, every receipt of the given operator that has no payment row
        /// at all gets a method-1 payment one cent below its total. Then CAIXA..Temp is refilled
        /// with mismatched receipt keys, and their payment rows are returned with the customer
        /// name.
        /// </summary>
        public static DataTable DetalhaFormaPagtoVendErradas(int Loja, int operador, DateTime Data, bool OclVendFI = false)
        {
            // A failure of this insert is ignored and the report is still produced.
            try
            {
                // Selects only receipts with status F or N, of the given operator, whose LEFT JOIN
                // to summed payments found nothing (Pagto.Valor is Null). For example, a receipt
                // totalling 100.00 without payments receives one payment of 99.99 under method
                // code 1.
                DAL.ExecuteNonQuery(CommandSql.Select("SET DATEFORMAT DMY;" +
                                                              "insert into caixa..cupomformapagto(nroEcf_cfp,NroCupom_cfp,CodFPagto_cfp,Valor_cfp,DataHora_cfp,CodEmpresa_cfp) " +
                                                              $" select nroEcf_cf,NroCupom_cf,1,SUM(PrecoTotal_cf)-0.01,DataHora_cf,CodEmpresa_Cf from CAIXA..cupomfiscal " +
                                                              $" left join (" +
                                                              $" select CodEmpresa_cfp, nroecf_cfp,NroCupom_cfp,SUM(Valor_Cfp) as valor from CAIXA..cupomformapagto " +
                                                              $" where CodEmpresa_cfp = {Loja} AND datahora_cfp between '" + Data.ToString("dd/MM/yyyy") + @" 00:00:00' and '" + Data.ToString("dd/MM/yyyy") + @" 23:59:59' " +
                                                              $" group by CodEmpresa_cfp,nroecf_cfp,NroCupom_cfp " +
                                                              $" ) as pagto on NroEcf_cfp = NroECF_cf and NroCupom_cf = NroCupom_Cfp and CodEmpresa_cf = CodEmpresa_cfp " +
                                                              $" where CodEmpresa_cf ={Loja} AND datahora_cf between '{Data.ToString("dd/MM/yyyy")} 00:00:00' and '{Data.ToString("dd/MM/yyyy")} 23:59:59' " +
                                                              $" and Status_Cf IN('F','N') and NroOperador_cf ={operador} AND Pagto.Valor is Null " +
                                                              $" group by nroEcf_cf,NroCupom_cf,DataHora_cf,CodEmpresa_Cf "));
            }
            catch { }
            // Encrypted counterpart, also ignoring any failure.
            try
            {
                // Inserts an encrypted '1' as the method and the decrypted Col4 sum minus 0.01 as
                // the encrypted amount, for this operator's LogCaixa receipts of the day that have
                // no payment rows. Unlike the unencrypted insert, there is no status filter.
                DAL.ExecuteNonQuery(CommandSql.Select(("SET DATEFORMAT DMY;" +
                                                              "insert into caixa..LogCaixaSoldaren(nroTerminal_lcf,Numero_lcf,Col1_lcf,Col2_lcf,DataHora_lcf,CodEmpresa_lcf) " +
                                                              $" select nroTerminal_Lc,Numero_lc,ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST('1' as Varchar)),ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST((SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)))-0.01) as Varchar)) ,DataHora_Lc,CodEmpresa_Lc from CAIXA..LogCaixa " +
                                                              $" left join (" +
                                                              $" select CodEmpresa_Lcf, nroTerminal_lcf,Numero_lcf,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2))) as valor from CAIXA..LogCaixaSoldaren" +
                                                              $" where CodEmpresa_Lcf = {Loja} AND datahora_Lcf between '" + Data.ToString("dd/MM/yyyy") + @" 00:00:00' and '" + Data.ToString("dd/MM/yyyy") + @" 23:59:59' " +
                                                              $" group by CodEmpresa_Lcf,nroTerminal_LCf,Numero_Lcf " +
                                                              $" ) as pagto on NroTerminal_Lcf = NroTerminal_Lc and Numero_lc = Numero_lcf and CodEmpresa_Lc = CodEmpresa_lcf " +
                                                              $" where CodEmpresa_Lc ={Loja} AND datahora_Lc between '{Data.ToString("dd/MM/yyyy")} 00:00:00' and '{Data.ToString("dd/MM/yyyy")} 23:59:59' " +
                                                              $" and NroOperador_Lc ={operador} AND Pagto.Valor is Null " +
                                                              $" group by nroTerminal_Lc,Numero_Lc,DataHora_Lc,CodEmpresa_Lc ")
                                                      .Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip))));
            }
            catch { }

            // One batch, run in sequence. It truncates CAIXA..Temp, a shared table cleared
            // entirely, then stores the keys of receipts where valor <> total, for the whole store
            // and not just the operator. Receipts that still have no payment are skipped, because
            // NULL <> total is not true. The one-cent rows above make such receipts appear. The
            // batch then collects customers per receipt and returns each listed receipt's payment
            // rows, with 'CONSUMIDOR FINAL' when no customer was found.
            var sqlVendasErradas = $@"SET DATEFORMAT DMY; declare @CodEmpresa int = {Loja.ToString()};
            declare @DataIni datetime = '{Data.ToString("dd/MM/yyyy")} 00:00:00';
            declare @DataFim datetime = '{Data.ToString("dd/MM/yyyy")} 23:59:59';
            Truncate table CAIXA..Temp; 
            DECLARE @TTCliente as table(
[NroEcf_cli][varchar](30) NULL,[NroCupom_cli] [numeric](18, 0) NULL,[CodPessoa_cli] int,[Nome_cli] varchar(150)); insert into  CAIXA..Temp(Chave_tmp,Chave2_tmp) 
 select nroecf_cf, NroCupom_cf from(
 select nroecf_cf, NroCupom_cf, SUM(PrecoTotal_Cf) as total from CAIXA..cupomfiscal 
   where CodEmpresa_cf =@CodEmpresa AND datahora_cf between  @DataIni and @DataFim 
   and Status_Cf IN('F','N') group by nroecf_cf,NroCupom_cf 
 )as cupons left join( select nroecf_cfp, NroCupom_cfp, SUM(Valor_Cfp) as valor from CAIXA..cupomformapagto 
   where CodEmpresa_cfp = @CodEmpresa AND datahora_cfp between  @DataIni and @DataFim 
  group by nroecf_cfp, NroCupom_cfp 
 ) as pagto on NroEcf_cfp = NroECF_cf and NroCupom_cf = NroCupom_Cfp where valor<> total
UNION all
select nroTerminal_Lc, Numero_lc from(
 select nroTerminal_Lc, Numero_lc, SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col4_Lc)) as numeric(18,2))) as total from CAIXA..LogCaixa 
    where CodEmpresa_Lc =@CodEmpresa AND datahora_LC between  @DataIni and @DataFim 
    group by NroTerminal_Lc, Numero_Lc 
 )as cupons left join( select nroTerminal_Lcf, Numero_Lcf, SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_LcF)) as numeric(18,2))) as valor from CAIXA..LogCaixaSoldaren 
   where CodEmpresa_Lcf = @CodEmpresa AND datahora_Lcf between  @DataIni and @DataFim 
   group by NroTerminal_Lcf, Numero_Lcf 
 ) as pagto on pagto.NroTerminal_Lcf = cupons.NroTerminal_Lc and pagto.Numero_Lcf = cupons.Numero_Lc where valor<> total;
        insert into @TTCliente
        SELECT Res.*,(Select top 1 Pessoa.Nome FROM DETNEW..Pessoa where CodPessoa = Cliente_cf) FROM(
        select DIstinct nroecf_cf, nrocupom_cf, cliente_cf from caixa..cupomfiscal 
         inner join CAIXA..Temp 
         on Chave_tmp = NroEcf_cf and Chave2_tmp = NroCupom_Cf 
         where CodEmpresa_cf = @CodEmpresa AND datahora_cf between @DataIni and @DataFim and cliente_cf >1 
         UNION ALL 
         Select Distinct NroTerminal_lc, Numero_lc, cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col5_Lc)) as numeric(18,2)) from caixa..logcaixa 
            inner join CAIXA..Temp 
            on Chave_tmp = NroTerminal_lc and Chave2_tmp = numero_lc 
            where CodEmpresa_lc = @CodEmpresa AND datahora_lc between @DataIni and @DataFim 
        )as Res; 
         SELECT Res.*, COALESCE(Cli.Nome_cli,'CONSUMIDOR FINAL') as Cliente FROM(
 Select fp.Codigo_fp as Codigo, nroecf_cfp, fp.descricao_fp as FormaPagto, cfp.valor_cfp as Total, cfp.nrocupom_cfp as Cupom, DataHora_cfp as DataHora, 
 Nsu_Cfp 
 from CAIXA..formapagto as fp inner join CAIXA..cupomformapagto as cfp on fp.codigo_fp= cfp.codFPagto_cfp and cfp.CodEmpresa_cfp = @CodEmpresa 
                      inner join 
                      CAIXA..Temp 
                      on Chave_tmp = NroEcf_cfp and Chave2_tmp = NroCupom_Cfp 
                      WHERE Codempresa_cfp = @CodEmpresa and Datahora_cfp between @DataIni and @DataFim 
  UNION ALL 
  Select fp.Codigo_fp as Codigo, NroTerminal_lcf, fp.descricao_fp as FormaPagto, cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren, Col2_LcF)) as numeric(18,2)) as Total,cfp.Numero_Lcf as Cupom,DataHora_Lcf as DataHora,  
  '' as Nsu_Cfp from CAIXA..formapagto as fp inner join CAIXA..LogCaixaSoldaren as cfp on fp.codigo_fp= cast(convert(varchar(20), DECRYPTBYPASSPHRASE(@senhaSoldaren, Col1_LcF)) as int) and cfp.CodEmpresa_Lcf = @CodEmpresa
                     inner join 
                     CAIXA..Temp 
                     on Chave_tmp = NroTerminal_lcf and Chave2_Tmp = Numero_lcf 
             WHERE cfp.CodEmpresa_Lcf= @CodEmpresa and datahora_LCf between @DataIni and @DataFim)as res 
                 left join @TTCliente cli on NroEcf_cli = NroEcf_cfp and NroCupom_cli = Cupom";

            // The placeholder occurs in several DECRYPTBYPASSPHRASE calls and in the Temp and
            // customer steps, and is replaced throughout before the single call.
            DataTable table = DAL.GetDataTable(CommandSql.Select(sqlVendasErradas.Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip))));

            return table;
        }
        /// <summary>
        /// Retorna o total de Desconto em Cupons
        /// </summary>
        public static double GetTotalDesconto(int Loja, int operador, string data)
        {
            // Doubling quotes keeps the date inside the quoted Valor5 comparisons.
            data = data?.Replace("'", "''");
            // Any failure, including an unparsable result, returns 0.0.
            try
            {
                // Both SELECTs match receipts by building "number;ECF" text and looking it up
                // among the 'W_FechaCaixa' keys for this operator, store and date text. For
                // example, receipt 1234 on ECF "E1" becomes "1234;E1". This only finds anything
                // after FechamentoOperador ran with the same arguments. Method code -2 marks the
                // rows summed.
                string Sql = "SET DATEFORMAT DMY;";
                //cupom
                Sql = Sql + "Select SUM(cfp.valor_cfp) as Total from " +
                    "CAIXA..CupomFormaPagto as cfp " +
                    "WHERE  cfp.CodEmpresa_cfp=" + Loja.ToString() +
                    " and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in" +
                    "(Select Valor2 +';'+ Valor4 from DETNEW..tempGeral " +
                    "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                    " and Valor5='" + data + "')" + " AND cfp.CodFPagto_cfp = '-2'";

                // Encrypted counterpart. The method code comes from decrypting Col1_Lcf, and the
                // amount from Col2_Lcf, before summing.
                Sql = Sql + "Select SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))) as Total from " +
                    "CAIXA..LogCaixaSoldaren as cfp " +
                    "WHERE  cfp.CodEmpresa_Lcf=" + Loja.ToString() +
                    " and CAST(cfp.numero_Lcf as varchar) +';' + NroTerminal_lcf in" +
                    "(Select Valor2 +';'+ Valor4 from DETNEW..tempGeral " +
                    "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                    " and Valor5='" + data + "')" + " AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) = '-2'";


                // The "0" prefix turns a null scalar into "0", which becomes 0. A result of
                // "15.30" becomes "015.30", which parses to 15.30 under the current culture.
                return Convert.ToDouble("0" + DAL.ExecuteScalar(CommandSql.Select(Sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip))))?.ToString());
            }
            catch
            {
                return 0.0;
            }


        }
        /// <summary>
        /// Returns the payment lines of an operator's closing, taken from the 'W_FechaCaixa'
        /// snapshot for the store, operator and date text. The lines come with a Cliente column
        /// from a per-receipt name table. FormaPg "1" produces an aggregated cash view. Any other
        /// code lists that method's individual rows. OclVendFI set to true leaves out the
        /// encrypted-table rows in both views.
        /// </summary>
        public static DataTable DetalhaFormaPagto(int Loja, int operador, string data, string FormaPg, bool OclVendFI = false)
        {
            data = data?.Replace("'", "''");
            // FormaPg is compared inside quotes later, so its quotes are doubled the same way as
            // the date.
            FormaPg = FormaPg?.Replace("'", "''");
            // Fills @TTPES with store, receipt number, ECF or terminal, and customer name for
            // every snapshotted receipt from both table sets. LogCaixa customers come from the
            // decrypted Col5_Lc. A missing person gives an empty name through COALESCE. The
            // receipt number is cast to varchar here and converted back to numeric by the insert.
            String Sql2 = "declare @TTPES as table(CodEmpresa int,NroCupom numeric(18,0),nroEcf varchar(25),NomePes varchar(300)); " +
                " insert into @TTPES " +
                " select CodEmpresa_cf,CAST(nrocupom_cf as varchar), nroecf_cf,COALESCE(Pessoa.nome, '') from caixa..cupomfiscal " +
                " left join detnew..pessoa on pessoa.codpessoa = Cliente_cf " +
                "    WHERE  CodEmpresa_cf = " + Loja.ToString() +
                " and CAST(nrocupom_cf as varchar) + ';' + nroecf_cf  in" +
                "(Select Valor2 + ';' + Valor4 from DETNEW..tempGeral " +
                "where chave = 'W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                " and Valor5='" + data + "') UNION ALL " +
                " select CodEmpresa_Lc, CAST(numero_Lc as varchar), nroterminal_lc, COALESCE(Pessoa.nome, '')  from caixa..LogCaixa " +
                " left join detnew..pessoa on pessoa.codpessoa = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as numeric(18,2)) " +
                "    WHERE  CodEmpresa_Lc = " + Loja.ToString() +
                " and CAST(numero_Lc as varchar) + ';' + nroTerminal_Lc  in" +
                "(Select Valor2 + ';' + Valor4 from DETNEW..tempGeral " +
                "where chave = 'W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                " and Valor5='" + data + "') ; " +

                "          ";
            var Sql = Sql2;

            // The "1" view combines codes -2, -1 and 1 into one 'DINHEIRO' line per receipt and
            // day, and shows code -3 separately as 'DEVOLUCAO'. For example, rows of 50.00 under
            // code 1 and 10.00 under code -2 on one receipt give a single DINHEIRO line of 60.00.
            // Every line reports Codigo 1.
            if (FormaPg == "1")
            {
                // DataHora for the cash line is taken from any one payment row of the receipt
                // through TOP 1 without ordering. The devolution line uses only the date part.
                // Grouping by CONVERT(date, ...) splits a receipt into one line per day if its
                // payments span days.
                Sql = Sql +
                    "SET DATEFORMAT DMY;SELECT * FROM(" +
                    "Select 1 as Codigo,nroecf_cfp,'DINHEIRO' as FormaPagto,SUM(cfp.valor_cfp) as Total,cfp.nrocupom_cfp as Cupom, " +
                        " (SELECT TOP 1 DataHora_cfp FROM CAIXA..CUPOMFormaPagto  as cpp WHERE cpp.nroCupom_cfp  = cfp.nrocupom_cfp and cpp.codempresa_cfp = cfp.codempresa_cfp and cpp.nroecf_cfp = cfp.nroecf_cfp) as DataHora, " +
                        " (SELECT top 1 NomePes From @TTPES WHERE NroCupom = cfp.nrocupom_cfp and  codempresa = cfp.codempresa_cfp and NroEcf = cfp.NroEcf_cfp) " +
                        " AS Cliente,'' as NSU from CAIXA..cupomformapagto as cfp " +
                        " WHERE cfp.CodEmpresa_cfp=" + Loja.ToString() + " and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in" +
                        "(Select Valor2 +';'+ Valor4 from DETNEW..tempGeral " +
                        "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                        " and Valor5='" + data + "') AND Cfp.CodFPagto_Cfp IN(-2,-1,1) GROUP by CodEmpresa_cfp,nroecf_cfp,nrocupom_cfp," +
                        "CONVERT(date,DataHora_Cfp),nroEcf_cfp " +

                    " UNION ALL " +
                    "Select 1 as Codigo,nroecf_cfp,'DEVOLUCAO' as FormaPagto,SUM(cfp.valor_cfp) as Total,cfp.nrocupom_cfp as Cupom,CONVERT(date,DataHora_Cfp) as DataHora, (SELECT top 1 NomePes From @TTPES WHERE NroCupom = cfp.nrocupom_cfp and  codempresa = cfp.codempresa_cfp and NroEcf = cfp.NroEcf_cfp) " +
                    " AS Cliente,NSU_cfp from CAIXA..cupomformapagto as cfp " +
                    " WHERE cfp.CodEmpresa_cfp=" + Loja.ToString() + " and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in" +
                    "(Select Valor2 +';' + Valor4 from DETNEW..tempGeral " +
                    "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                    " and Valor5='" + data + "') AND Cfp.CodFPagto_Cfp IN(-3) GROUP by CodEmpresa_cfp,nrocupom_cfp,CONVERT(date,DataHora_Cfp),Nsu_cfp,nroEcf_cfp "
                    ;
                // Only when OclVendFI is false are the encrypted payment rows appended, through
                // UNION ALL with the same column order.
                if (!OclVendFI)
                {
                    // Same DINHEIRO and DEVOLUCAO aggregation for LogCaixaSoldaren, on decrypted
                    // method codes and amounts. Here NSU comes from the decrypted Col3 and is part
                    // of the grouping, so cash rows with different NSU values appear as separate
                    // lines.
                    Sql = Sql +
                    " UNION ALL " +
                    "Select 1 as Codigo,nroterminal_lcf,'DINHEIRO' as FormaPagto,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))) as Total,cfp.Numero_Lcf as Cupom, " +
                        " (SELECT TOP 1 DataHora_Lcf FROM CAIXA..LogCaixaSoldaren  as cpp WHERE cpp.Numero_Lcf  = cfp.numero_lcf and cpp.codempresa_Lcf = cfp.codempresa_Lcf and cpp.NroTerminal_Lcf = cfp.NroTerminal_Lcf) as DataHora, " +
                        " (SELECT top 1 NomePes From @TTPES WHERE NroCupom = cfp.Numero_Lcf and  codempresa = cfp.codempresa_Lcf and NroEcf = NroTerminal_lcf) " +
                        " AS Cliente,coalesce(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('SENHA_BANCO',Col3_Lcf)) as VARCHAR),'') as NSU from CAIXA..LogCaixaSoldaren as cfp " +
                        " WHERE cfp.CodEmpresa_Lcf=" + Loja.ToString() + " and CAST(cfp.Numero_Lcf as varchar) +';' + NroTerminal_Lcf in" +
                        "(Select Valor2 +';'+ Valor4 from DETNEW..tempGeral " +
                        "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                        " and Valor5='" + data + "') AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) IN(-2,-1,1) GROUP by CodEmpresa_Lcf,nroterminal_Lcf,numero_Lcf,CONVERT(date,DataHora_Lcf),NroTerminal_lcf," +
                        " coalesce(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('SENHA_BANCO',Col3_Lcf)) as VARCHAR),'') " +

                    " UNION ALL " +
                    "Select 1 as Codigo,nroterminal_lcf,'DEVOLUCAO' as FormaPagto,SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2))) as Total,cfp.Numero_Lcf as Cupom,CONVERT(date,DataHora_Lcf) as DataHora, (SELECT top 1 NomePes From @TTPES WHERE NroCupom = cfp.Numero_Lcf and  codempresa = cfp.codempresa_Lcf and NroEcf = NroTerminal_lcf) " +
                    " AS Cliente,'' as NSU_cfp from CAIXA..LogCaixaSoldaren as cfp " +
                    " WHERE cfp.CodEmpresa_Lcf=" + Loja.ToString() + " and CAST(cfp.Numero_Lcf as varchar) +';' + nroTerminal_Lcf in" +
                    "(Select Valor2 +';' + Valor4 from DETNEW..tempGeral " +
                    "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                    " and Valor5='" + data + "') AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) IN(-3) GROUP by CodEmpresa_Lcf,numero_Lcf,CONVERT(date,DataHora_Lcf),NroTerminal_lcf "

                    ;
                }

                // Closes the derived table opened with "SELECT * FROM(" so the ORDER BY covers
                // both sources.
                Sql =
                    Sql +
                    " ) AS res Order by Cupom  ";
            }
            else
            {
                // Lists each payment row separately, joined to FormaPagto for the description. The
                // filter on fp.codigo_fp in WHERE drops rows whose method has no FormaPagto entry,
                // although the join itself is a LEFT JOIN.
                Sql = Sql +

                     "SET DATEFORMAT DMY;SELECT * FROM (Select fp.Codigo_fp as Codigo,nroecf_cfp,fp.descricao_fp as FormaPagto,cfp.valor_cfp as Total,cfp.nrocupom_cfp as Cupom,DataHora_cfp as DataHora, " +
                        " (SELECT top 1 NomePes From @TTPES WHERE NroCupom = cfp.nrocupom_cfp and  codempresa = cfp.codempresa_cfp and NroEcf = NroEcf_cfp) " +
                        " AS Cliente,Nsu_Cfp as NSU from CAIXA..CupomFormaPagto as Cfp left join CAIXA..formapagto as fp on fp.codigo_fp=cfp.codFPagto_cfp and cfp.CodEmpresa_cfp ='" + Loja.ToString() + "' " +
                        " WHERE  cfp.CodEmpresa_cfp=" + Loja.ToString() +
                        " and CAST(cfp.nrocupom_cfp as varchar) +';' + nroecf_cfp in" +
                        "(Select Valor2 +';'+ Valor4 from DETNEW..tempGeral " +
                        "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                        " and Valor5='" + data + "') AND fp.codigo_fp = '" + FormaPg + "'";
                // The encrypted rows are appended only when OclVendFI is false.
                if (!OclVendFI)
                {
                    // Encrypted counterpart: it joins FormaPagto on the decrypted Col1 code,
                    // returns the decrypted Col2 amount, and returns the decrypted Col3 or an
                    // empty string as NSU.
                    Sql = Sql +
                        " UNION ALL " +
                        "Select fp.Codigo_fp as Codigo,nroterminal_lcf,fp.descricao_fp as FormaPagto,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2)) as Total,cfp.Numero_Lcf as Cupom,DataHora_Lcf as DataHora, " +
                        " (SELECT top 1 NomePes From @TTPES WHERE NroCupom = cfp.Numero_Lcf and  codempresa = cfp.codempresa_Lcf and NroEcf = NroTerminal_lcf)" +
                        " AS Cliente, coalesce(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('SENHA_BANCO',Col3_Lcf)) as VARCHAR),'') as  NSU from CAIXA..LogCaixaSoldaren as Cfp left join CAIXA..formapagto as fp on fp.codigo_fp=cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) and cfp.CodEmpresa_Lcf ='" + Loja.ToString() + "' " +
                        " WHERE  cfp.CodEmpresa_Lcf=" + Loja.ToString() +
                        " and CAST(cfp.numero_Lcf as varchar) +';' + nroTerminal_Lcf in" +
                        "(Select Valor2 +';'+ Valor4 from DETNEW..tempGeral " +
                        "where chave ='W_FechaCaixa' and Valor1='" + operador.ToString() + "' and Valor3='" + Loja.ToString() + "' " +
                        " and Valor5='" + data + "') AND fp.codigo_fp = '" + FormaPg + "'";
                }

                // Closes the derived table and orders all rows by receipt number.
                Sql = Sql + " ) as Res ORDER By Cupom";
            }

            // The passphrase replaces every placeholder, including those in @TTPES, before the
            // query runs.
            DataTable table = DAL.GetDataTable(CommandSql.Select(Sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip))));
            return table;
        }
        /// <summary>
        /// Returns the payments of one receipt on one ECF or terminal for a day, from both table
        /// sets. Codes -1 and -2 are labelled TROCO and DESCONTO; other codes use the FormaPagto
        /// description. Excessoes must not be null. An empty string applies no exclusion.
        /// Otherwise, rows whose "code;value" text is in the list produced by
        /// FechamentoCaixaPDV.ListaLiterais are left out. For example, a code-1 payment of 25.00 is
        /// compared as "1;25.00".
        /// </summary>
        public static DataTable DetalhaFormaPagtoCupom(int Loja, string NroCupom, DateTime Data, string Excessoes, string NroEcf)
        {
            string sql = "";

            // The customer name is looked up by receipt number and store only, not by ECF. The
            // receipt number and ECF are bound as parameters, while the store and date are written
            // into the text.
            sql = "SET DATEFORMAT DMY;Select  codFPagto_cfp  as Codigo,CASE codFPagto_cfp WHEN '-1' THEN 'TROCO' WHEN '-2' THEN 'DESCONTO' ELSE fp.descricao_fp END as FormaPagto,cfp.valor_cfp as Total,cfp.nrocupom_cfp as Cupom,DataHora_cfp as DataHora, (SELECT TOP 1 Pessoa.Nome FROM CAIXA..CUPOMFISCAL  as cf " +
                    " LEFT JOIN DETNEW..Pessoa on Pessoa.CodPessoa = Cliente_cf WHERE  Cf.NroCupom_Cf = cfp.nrocupom_cfp and cf.codempresa_cf = cfp.codempresa_cfp) " +
                    " AS Cliente,Nsu_Cfp as NSU from CAIXA..cupomformapagto as cfp left join CAIXA..FormaPagto as fp on fp.codigo_fp=cfp.codFPagto_cfp and cfp.CodEmpresa_cfp ='" + Loja.ToString() + "' " +
                    " WHERE  cfp.CodEmpresa_cfp=" + Loja.ToString() + " AND cfp.nrocupom_cfp = @NroCupom and nroecf_cfp = @NroEcf AND cfp.DataHora_cfp Between  '" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Data.ToString("dd/MM/yyyy 23:59:59") + "'";
            if (Excessoes.Length > 0)
            {
                // The value is cast to numeric(18,2) before the text comparison so that it always
                // carries two decimals, as in "1;25.00".
                sql = sql + " AND CAST(codFPagto_cfp as varchar) +';'+ cast(cast(Valor_cfp as numeric(18,2)) as varchar) NOT IN(" + FechamentoCaixaPDV.ListaLiterais(Excessoes) + ")";
            }
            // Encrypted branch, appended with UNION ALL using the same parameters. The code,
            // amount, NSU and the customer code in Col5_Lc are all obtained by decryption.
            sql = sql + " UNION ALL Select  cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int)  as Codigo,CASE cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) WHEN '-1' THEN 'TROCO' WHEN '-2' THEN 'DESCONTO' ELSE fp.descricao_fp END as FormaPagto,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as numeric(18,2)) as Total,cfp.Numero_lcf as Cupom,DataHora_Lcf as DataHora, (SELECT TOP 1 Pessoa.Nome FROM CAIXA..LogCaixa  as cf " +
                    "  LEFT JOIN DETNEW..Pessoa on Pessoa.CodPessoa = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as numeric(18,2)) WHERE Cf.Numero_lc = cfp.Numero_Lcf and cf.codempresa_Lc = cfp.codempresa_Lcf) " +
                    " AS Cliente,coalesce(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('SENHA_BANCO',Col3_Lcf)) as VARCHAR),'') as NSU from CAIXA..LogCaixaSoldaren as cfp left join CAIXA..FormaPagto as fp on fp.codigo_fp=cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF)) as int) and cfp.CodEmpresa_Lcf ='" + Loja.ToString() + "' " +
                    " WHERE  cfp.CodEmpresa_Lcf=" + Loja.ToString() + " AND cfp.Numero_lcf = @NroCupom and NroTerminal_lcf = @NroEcf AND cfp.DataHora_lcf Between  '" + Data.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + Data.ToString("dd/MM/yyyy 23:59:59") + "'";
            if (Excessoes.Length > 0)
            {
                // Builds the same "code;value" text from the decrypted columns. The amount text is
                // the decrypted string as stored, without the numeric(18,2) cast used above.
                sql = sql + " AND CAST( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_LcF))  as varchar) +';'+ cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_LcF)) as varchar) NOT IN(" + FechamentoCaixaPDV.ListaLiterais(Excessoes) + ")";
            }

            // Replacement happens before parameters are added, so @NroCupom and @NroEcf remain
            // real parameters while the passphrase placeholder does not.
            IDbCommand cmd = CommandSql.Select(sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)));
            cmd.Parameters.Add(DAL.ObjectParameter("@NroCupom", NroCupom));
            // A null ECF is bound as an empty string, which matches only rows stored with an empty
            // ECF or terminal.
            cmd.Parameters.Add(DAL.ObjectParameter("@NroEcf", NroEcf ?? ""));
            DataTable table = DAL.GetDataTable(cmd);
            return table;
        }
        /// <summary>
        /// Returns the items of one receipt on one ECF or terminal for a day, from both table sets,
        /// with product and seller names attached through LEFT JOINs. Unencrypted items with status
        /// 'C' are skipped.
        /// </summary>
        public static DataTable DetalhaItensCupom(int Loja, DateTime data, long NroCupom, string NroEcf)
        {
            string sql = "SET DATEFORMAT DMY;select NroOperador_Cf as Oper,NomeVendedor,CodProduto_Cf,DescricaoProduto," +
                "Quantidade_Cf as Qtd,PrecoUnitario_Cf as Valor,Desconto_cf as Desco,PrecoTotal_cf as Total from caixa..cupomfiscal " +
                "left join DETNEW..Produto on produto.CodProduto = CodProduto_Cf " +
                "left join DETNEW..Vendedor on Vendedor.CodVendedor = NroVendedor_Cf " +
                "where CodEmpresa_cf =" + Loja.ToString() +
                " and DataHora_Cf between '" + data.ToString("dd/MM/yyyy") + " 00:00:00' and '" + data.ToString("dd/MM/yyyy") + " 23:59:59' and NroCupom_cf = " + NroCupom.ToString() + " AND NroEcf_cf = @NroEcf and Status_Cf <>'C'";
            // Encrypted branch. The product code is Col2, the quantity Col3, the total Col4 and
            // the seller Col1, all decrypted. The unit value is the total divided by the quantity,
            // kept to two decimals: a total of 10.00 over quantity 3 gives 3.33. The discount is
            // always 0. A decrypted quantity of 0 makes the division fail and the whole query
            // fail.
            sql = sql + " UNION ALL select NroOperador_Lc as Oper,NomeVendedor,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) ,DescricaoProduto,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as numeric(18,0)) as Qtd,CAST ((cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) /cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as numeric(18,2))  as Valor,0 as Desco,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) as Total from caixa..LogCaixa " +
                "left join DETNEW..Produto on produto.CodProduto = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) " +
                "left join DETNEW..Vendedor on Vendedor.CodVendedor = cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as numeric(18,0)) " +
                "where CodEmpresa_Lc =" + Loja.ToString() +
                " and DataHora_Lc between '" + data.ToString("dd/MM/yyyy") + " 00:00:00' and '" + data.ToString("dd/MM/yyyy") + " 23:59:59' and Numero_Lc = " + NroCupom.ToString() + " and NroTerminal_lc = @NroEcf";

            // The receipt number is written into the text as a long, and only the ECF is bound as
            // a parameter.
            IDbCommand cmd = CommandSql.Select(sql.Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)));
            cmd.Parameters.Add(DAL.ObjectParameter("@NroEcf", NroEcf ?? ""));
            DataTable table = DAL.GetDataTable(cmd);
            return table;
        }
        /// <summary>
        /// Deletes one payment of a receipt and, for card or cheque methods, its receivables. An
        /// ECF starting with "DETFI" selects the encrypted table; any other ECF selects
        /// cupomformapagto. NroEcf must not be null, because StartsWith is called on it.
        /// </summary>
        public static void DeletaFPagamento(int NumLoja, long NroCupom, int CodFpAnt, double Valor, string NroEcf)
        {
            var dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            dbHelper.AddParametros("@CodEmpresa", NumLoja);
            dbHelper.AddParametros("@NroCupom", NroCupom);
            dbHelper.AddParametros("@CodFpAnt", CodFpAnt);
            // The amount is written with two decimals and a dot separator regardless of culture,
            // for example 12.5 becomes "12.50". This keeps the comparison with the stored
            // numeric(18,2) stable.
            dbHelper.AddParametros("@Valor", Valor.ToString("F2").Replace(",", "."));
            dbHelper.AddParametros("@NroEcf", NroEcf);
            // This method binds the passphrase as a real parameter named @senhaSoldaren instead of
            // replacing text.
            dbHelper.AddParametros("@senhaSoldaren", "SENHA_BANCO");

            // Reads the description of the deleted method. With no FormaPagto row,
            // Convert.ToString yields an empty string, the CARTAO and CHEQU checks fail, and no
            // receivables are touched.
            string Forma = Convert.ToString(dbHelper.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, CommandType.Text));
            if (NroEcf.StartsWith("DETFI"))
            {
                // TOP(1) removes only one row, so if identical payments exist, exactly one of them
                // goes. The match uses the decrypted method code and amount.
                dbHelper.ExecuteNonQuery(@"DELETE TOP(1) FROM CAIXA..LogCaixaSoldaren WHere CodEmpresa_Lcf = @CodEmpresa AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int)= @CodFpAnt AND Numero_lcf = @NroCupom and NroTerminal_lcf = @NroEcf AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2)) = @Valor", eTipoReplicacao.Reenviar, new[] { NumLoja });
                // Deletes every receivable of the store whose ChaveNfe is the receipt number and
                // whose CentroCusto is the method. This removes all installments of that method on
                // the receipt, not only those of the deleted payment.
                if (Forma.Contains("CARTAO") || Forma.Contains("CHEQU"))
                    dbHelper.ExecuteNonQuery($@"DELETE FROM DETNEW..ContasAReceber Where CodEmpresa = {NumLoja} AND ChaveNfe='{NroCupom}' and CentroCusto = {CodFpAnt} ", eTipoReplicacao.Reenviar, new[] { NumLoja });
            }
            else
            {
                // TOP(1) again removes a single matching row when duplicates exist.
                dbHelper.ExecuteNonQuery("DELETE TOP(1) FROM CAIXA..CupomFormaPagto  WHere CodEmpresa_cfp = @CodEmpresa AND CodFPagto_cfp= @CodFpAnt AND NroCupom_cfp = @NroCupom  and NroEcf_cfp = @NroEcf AND Valor_Cfp = @Valor", eTipoReplicacao.Reenviar, new[] { NumLoja });
                dbHelper.AddParametros("@CodFpAnt", CodFpAnt);
                if (Forma.Contains("CARTAO") || Forma.Contains("CHEQU"))
                {
                    // Cleared so that only the two parameters the receivables delete uses remain
                    // bound.
                    dbHelper.LimparParametros();
                    dbHelper.AddParametros("@CodEmpresa", NumLoja);
                    dbHelper.AddParametros("@CodFpAnt", CodFpAnt);
                    dbHelper.ExecuteNonQuery("DELETE FROM DETNEW..ContasAReceber Where CodEmpresa = @CodEmpresa AND ChaveNfe='" + NroCupom.ToString() + "' AND CentroCusto = @CodFpAnt ", eTipoReplicacao.Reenviar, new[] { NumLoja });
                }
            }
        }
        /// <summary>
        /// Inserts a payment, then generates receivable installments when the method's description
        /// contains CARTAO or CHEQU. An ECF starting with "DETFI" writes encrypted values to
        /// LogCaixaSoldaren; any other ECF writes a plain row to CupomFormaPagto. NumSerieECF must
        /// not be null.
        /// </summary>
        public static void IncluirFPagamento(int NumLoja, string NumSerieECF, long NroCupom, int CodFpAnt, double Valor, string NSU, int NumParc, DateTime DataFp)
        {
            var dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            if (NumSerieECF.StartsWith("DETFI"))
            {
                dbHelper.AddParametros("@NumSerieEcf", NumSerieECF);
                dbHelper.AddParametros("@Nsu", NSU ?? string.Empty);
                // Method code and amount are encrypted from text, and the NSU from @Nsu cast to
                // varchar(200), so decryption elsewhere gets back the same text. The timestamp
                // literal is parsed day first because of SET DATEFORMAT DMY.
                dbHelper.ExecuteNonQuery(("SET DATEFORMAT DMY;" +
                    "Insert into CAIXA..LogCaixaSoldaren(CodEmpresa_Lcf,NroTerminal_Lcf,Numero_Lcf,Col1_Lcf,Col2_Lcf,DataHora_Lcf,Col3_Lcf) " +
                    "values(" + NumLoja.ToString() +
                    ",@NumSerieEcf," + NroCupom.ToString() + ",ENCRYPTBYPASSPHRASE(@senhaSoldaren,'" + CodFpAnt.ToString() +
                    "'),ENCRYPTBYPASSPHRASE(@senhaSoldaren,'" + Geral.Geral.LimpaPrecoSql(Valor.ToString("F")) + "'),'" + DataFp.ToString("dd/MM/yyyy HH:mm:ss") + "', ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST(@Nsu as varchar(200))))").Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), eTipoReplicacao.Reenviar, new[] { NumLoja });
            }
            else
            {
                dbHelper.AddParametros("@CodEmpresa", NumLoja);
                dbHelper.AddParametros("@NumSerieEcf", NumSerieECF);
                dbHelper.AddParametros("@NroCupom", NroCupom);
                dbHelper.AddParametros("@CodFpAnt", CodFpAnt);
                // The amount, timestamp, transaction number 0, NSU and gnf flag '0' are all bound
                // as parameters, in the column order of the insert.
                dbHelper.AddParametros("@Valor", Geral.Geral.FormatarPrecoSQL(Valor));
                dbHelper.AddParametros("@DataFp", DataFp.ToString("dd/MM/yyyy HH:mm:ss"));
                dbHelper.AddParametros("@NroTransacao_cfp", 0);
                dbHelper.AddParametros("@Nsu", NSU);
                dbHelper.AddParametros("@gnf_cfp", '0');

                dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;" +
                    "Insert into CAIXA..CupomFormaPagto(CodEmpresa_Cfp,NroEcf_cfp,NroCupom_Cfp,CodFPagto_Cfp,Valor_Cfp,DataHora_Cfp,NroTransacao_cfp,nsu_cfp,gnf_cfp) " +
                    "values(@CodEmpresa, @NumSerieEcf, @NroCupom, @CodFpAnt, @Valor,@DataFp,@NroTransacao_cfp,@Nsu,@gnf_cfp)", eTipoReplicacao.Reenviar, new[] { NumLoja });
            }

            dbHelper.AddParametros("@CodFpAnt", CodFpAnt);
            // Looks up the description of the method just inserted. An absent row gives an empty
            // string and skips the installments.
            string Forma = Convert.ToString(dbHelper.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, CommandType.Text));
            if (Forma.Contains("CARTAO") || Forma.Contains("CHEQU"))
            {
                // Rebinds only the method and NSU, since the installment inserts use only @Nsu and
                // the lookups use only @CodFpAnt.
                dbHelper.LimparParametros();
                dbHelper.AddParametros("@CodFpAnt", CodFpAnt);
                dbHelper.AddParametros("@Nsu", NSU ?? string.Empty);

                // Defaults are 1 day between installments and no fee. They are kept when the
                // FormaPagto lookups throw, for example when the Prazo_fp value cannot be
                // converted.
                double Taxa = 0;
                int Dias = 1;
                try
                {
                    Dias = Convert.ToInt32(dbHelper.ExecuteScalar("Select Prazo_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, CommandType.Text));
                    Taxa = Convert.ToDouble("0.00" + dbHelper.ExecuteScalar("Select Taxa_fp FROM CAIXA..FormaPagto Where Codigo_fp = @CodFpAnt", false, CommandType.Text)?.ToString());
                }
                catch { }
                // A count of 0 means a single installment. A negative count is kept, and the loop
                // below then creates no installment.
                NumParc = NumParc == 0 ? 1 : NumParc;
                // Each installment is the amount divided by the count, rounded through "F" to two
                // decimals. For example, 100.00 over 3 gives 33.33 each, 99.99 in all.
                double VLParce = Convert.ToDouble((Valor / NumParc).ToString("F"));
                // The fee per installment is that value times Taxa percent, rounded to two
                // decimals. For example, 33.33 at 2 gives 0.67, so the net value written is 32.66.
                double VLTaxa = Convert.ToDouble((VLParce * (Taxa / 100)).ToString("F"));
                // Installment I+1 falls due (I+1)*Dias days after DataFp. With Dias 30, the due
                // dates are at 30, 60 and 90 days.
                for (int I = 0; I < NumParc; I++)
                {
                    // The next NumeroLanc is read as the store's current maximum plus one right
                    // before each insert. An empty table yields 1 through COALESCE.
                    int Nro = Convert.ToInt32("0" + dbHelper.ExecuteScalar($"(select COALESCE(MAX(numerolanc),0)+1 from DETNEW..ContasAReceber where CodEmpresa = {NumLoja})", false, CommandType.Text)?.ToString());
                    // Each row stores the gross value, the fee as Desconto and the net value, with
                    // status 'A', NumParc I+1, the method as CentroCusto, the NSU as
                    // NumeroDuplicata and the receipt number as ChaveNfe. The delete paths later
                    // match on ChaveNfe and CentroCusto.
                    dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;" +
                        "insert into DETNEW..ContasAReceber(NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,DataVencimento, " +
                        "ValorTotal,Desconto,ValorLiquido,Status,NumParc,CentroCusto,Compensada,NumeroDuplicata,ChaveNfe) values(" +
                        Nro.ToString() + "," + NumLoja.ToString() + ",0,'" + DataFp.ToString("dd/MM/yyyy hh:mm:ss") +
                        "','" + DataFp.AddDays(((I + 1) * Dias)).ToString("dd/MM/yyyy 00:00:00") + "', " +
                        Geral.Geral.FormatarPrecoSQL(VLParce) + "," + Geral.Geral.FormatarPrecoSQL(VLTaxa) + "," +
                        Geral.Geral.FormatarPrecoSQL(VLParce - VLTaxa) + ",'A'," + (I + 1).ToString() + "," + CodFpAnt.ToString() + ",0,@Nsu,'" + NroCupom.ToString() + "') ", eTipoReplicacao.Reenviar, new[] { NumLoja });
                }
            }
        }

        /// <summary>
        /// Changes a payment's method and NSU in both payment tables, whatever the ECF. In each
        /// table, only rows matching store, receipt, ECF, old method and amount change, and all
        /// such rows change, not just one. Receivables of the old method are deleted when it is
        /// card or cheque, and new installments are generated when the new method is. If the old
        /// and new codes are the same card method, the installments are simply rebuilt with the new
        /// count.
        /// </summary>
        public static void AlterarFPagamento(int NumLoja, long NroCupom, int CodFpAnt, double Valor, int CodFpNovo, string NSU, int NumParc, DateTime DataFp, string NroEcf)
        {
            var dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            dbHelper.AddParametros("@Nsu", NSU ?? string.Empty);
            dbHelper.AddParametros("@NroEcf", NroEcf ?? string.Empty);
            // The amount is compared as dot-separated text such as '12.50' against Valor_Cfp.
            dbHelper.ExecuteNonQuery("UPDATE CAIXA..CupomFormaPagto Set CodFPagto_cfp =" + CodFpNovo.ToString() + ",NSU_cfp=@Nsu" +
                                     " WHere CodEmpresa_cfp =" + NumLoja.ToString() + " AND CodFPagto_cfp=" + CodFpAnt.ToString() + " AND NroCupom_cfp=" + NroCupom.ToString() +
                                     " and NroEcf_cfp = @NroEcf AND Valor_Cfp ='" + Valor.ToString("F").Replace(",", ".") + "'", eTipoReplicacao.Enviar);

            // Encrypted counterpart. It re-encrypts the new code into Col1 and the NSU into Col3.
            // Rows are matched on the decrypted old code and the decrypted Col2 amount.
            dbHelper.ExecuteNonQuery(("UPDATE CAIXA..LogCaixaSoldaren " +
                "Set Col1_Lcf = ENCRYPTBYPASSPHRASE(@senhaSoldaren,'" + CodFpNovo.ToString() + "'), Col3_Lcf = ENCRYPTBYPASSPHRASE(@senhaSoldaren,CAST(@Nsu as varchar(200)))  WHere CodEmpresa_Lcf =" + NumLoja.ToString() +
                " AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lcf)) as int)=" + CodFpAnt.ToString() + " AND Numero_Lcf=" + NroCupom.ToString() +
                " and NroTerminal_lcf = @NroEcf AND cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lcf)) as numeric(18,2)) ='" + Valor.ToString("F").Replace(",", ".") + "'")
                .Replace("@senhaSoldaren", Geral.Geral.GetSenha(SenhaCrip)), eTipoReplicacao.Reenviar, new[] { NumLoja });

            // Forma describes the new method and Forma2 the old one. A missing method gives an
            // empty string, which fails both checks.
            string Forma = Convert.ToString(dbHelper.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpNovo.ToString(), false, CommandType.Text));
            string Forma2 = Convert.ToString(dbHelper.ExecuteScalar("Select Descricao_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpAnt.ToString(), false, CommandType.Text));

            // Term and fee come from the new method, with the same defaults and the same failure
            // handling as in IncluirFPagamento.
            int Dias = 1;
            double Taxa = 0;
            try
            {
                Dias = Convert.ToInt32(dbHelper.ExecuteScalar("Select Prazo_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpNovo.ToString(), false, CommandType.Text));
                Taxa = Convert.ToDouble("0.00" + dbHelper.ExecuteScalar("Select Taxa_fp FROM CAIXA..FormaPagto Where Codigo_fp =" + CodFpNovo.ToString(), false, CommandType.Text)?.ToString());
            }
            catch { }
            // Deletes all receivables of this receipt under the old method, before any new ones
            // are created.
            if (Forma2.Contains("CARTAO") || Forma2.Contains("CHEQU"))
            {
                dbHelper.ExecuteNonQuery("DELETE FROM DETNEW..ContasAReceber Where CodEmpresa =" + NumLoja.ToString() + " AND ChaveNfe='" + NroCupom.ToString() + "' AND CentroCusto =" + CodFpAnt.ToString(), eTipoReplicacao.Reenviar, new[] { NumLoja });
            }

            if (Forma.Contains("CARTAO") || Forma.Contains("CHEQU"))
            {
                // Zero and negative counts both become 1 here, so at least one installment is
                // always written for a card or cheque method.
                NumParc = NumParc > 0 ? NumParc : 1;
                double VLParce = Convert.ToDouble((Valor / NumParc).ToString("F"));
                double VLTaxa = Convert.ToDouble((VLParce * (Taxa / 100)).ToString("F"));
                for (int I = 0; I < NumParc; I++)
                {
                    // Installments are generated exactly as in IncluirFPagamento, with the new
                    // method stored as CentroCusto.
                    int Nro = Convert.ToInt32("0" + dbHelper.ExecuteScalar($"(select COALESCE(MAX(numerolanc),0)+1 from DETNEW..ContasAReceber where CodEmpresa = {NumLoja})", false, CommandType.Text)?.ToString());
                    dbHelper.ExecuteNonQuery("SET DATEFORMAT DMY;" +
                        "insert into DETNEW..ContasAReceber(NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,DataVencimento, " +
                        "ValorTotal,Desconto,ValorLiquido,Status,NumParc,CentroCusto,Compensada,NumeroDuplicata,ChaveNfe) values(" +
                        Nro.ToString() + "," + NumLoja.ToString() + ",0,'" + DataFp.ToString("dd/MM/yyyy hh:mm:ss") +
                        "','" + DataFp.AddDays(((I + 1) * Dias)).ToString("dd/MM/yyyy 00:00:00") + "', " +
                        Geral.Geral.FormatarPrecoSQL(VLParce) + "," + Geral.Geral.FormatarPrecoSQL(VLTaxa) + "," + Geral.Geral.FormatarPrecoSQL(VLParce - VLTaxa) + ",'A'," + (I + 1).ToString() + "," + CodFpNovo.ToString() + ",0,@Nsu,'" + NroCupom.ToString() + "') ", eTipoReplicacao.Reenviar, new[] { NumLoja });
                }
            }
        }
        /// <summary>
        /// Returns the pre-sale number of a receipt from CupomFiscal, or 0 when no row exists for
        /// the store and receipt. Without an ORDER BY and without an ECF filter, TOP 1 returns any
        /// one matching row.
        /// </summary>
        public static long ConsultaNumPrevenda(int numLoja, long numCupom)
        {
            var dataTable = new DbHelper().GetDataTable(DbHelper.CriarComando($@"SELECT TOP 1 Prevenda_cf FROM Caixa..CupomFiscal WHERE CodEmpresa_cf = {numLoja} AND NroCupom_cf = {numCupom} ", 120, CommandType.Text), false);

            if (dataTable.Rows.Count <= 0)
                return 0;

            object value = dataTable.Rows[0][0];

            return value == null ? Convert.ToInt64(0) : Convert.ToInt64(value);
        }

        /// <summary>
        /// Records pre-sales as in progress for a store and terminal. An empty list returns without
        /// touching the database. The list must not be null, because Count is read first.
        /// </summary>
        public static void GravarPreVendasAndamento(List<long> numPrevendas, string status, int codLoja, int numTerminal)
        {
            if (!(numPrevendas.Count > 0))
                return;

            // Concatenates one INSERT per number into a single batch that shares one @Status
            // parameter. For example, the list [10, 11] yields two INSERT statements with the same
            // status. Repeated numbers are inserted repeatedly.
            string commandText = numPrevendas.Aggregate(string.Empty, (current, numPrevenda) => current + $"INSERT INTO [HISTORICO]..[PrevendaAndamento] ([NumPrevenda],[Status],[CodLoja],[NumTerminal]) VALUES ({numPrevenda},@Status,{codLoja},{numTerminal});");

            var command = DbHelper.CriarComando(commandText, 120, CommandType.Text);

            // A null status is stored as an empty string.
            command.AddParametros("@Status", status ?? string.Empty);

            new DbHelper()
                .ExecuteNonQuery(command, eTipoReplicacao.IgnorarReplicacao);
        }

        /// <summary>
        /// Removes every in-progress row of the store and terminal, which undoes all that
        /// GravarPreVendasAndamento wrote for that terminal.
        /// </summary>
        public static void DeletarPreVendasAndamento(int codLoja, int numTerminal) => new DbHelper()
            .ExecuteNonQuery(DbHelper.CriarComando($"DELETE FROM  [HISTORICO]..[PrevendaAndamento] WHERE [CodLoja] = {codLoja} AND NumTerminal = {numTerminal};", 120, CommandType.Text), eTipoReplicacao.IgnorarReplicacao);

        /// <summary>
        /// True when at least one in-progress row exists for the pre-sale number and store, from
        /// any terminal and with any status.
        /// </summary>
        public static bool BuscaRetornoPreVendasAndamento(long numPrevendas, int codloja) => new DbHelper()
            .ExecuteScalar(DbHelper.CriarComando($@"SELECT COALESCE(COUNT(NumPrevenda), 0) FROM [HISTORICO]..[PrevendaAndamento] WHERE NUMPREVENDA = {numPrevendas} AND CODLOJA = {codloja};", 120, CommandType.Text), false)
            .ToInt32() > 0;

        public static bool BuscaRetornoPreVendasBaixada(long numPrevendas, int codloja) => new DbHelper()
            .ExecuteScalar(DbHelper.CriarComando($@"
declare @CodEmpresa int = {codloja}
declare @NumPreVenda int = {numPrevendas}


select COUNT(NumPreVenda) 

from (

select coalesce(PreVenda_cf,0) as NumPreVenda 

from caixa..cupomfiscal where CodEmpresa_cf = @CodEmpresa and PreVenda_cf = @NumPreVenda and Status_Cf in ('F', 'N')

union 

select coalesce(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('SENHA_BANCO',Col7_Lc)) as Numeric(18,0)), 0) as NumPreVenda from caixa..logcaixa

where CodEmpresa_Lc = @CodEmpresa and cast( convert(varchar(20),DECRYPTBYPASSPHRASE('SENHA_BANCO',Col7_Lc)) as Numeric(18,0)) = @NumPreVenda
) as r
", 120, CommandType.Text), false)
            .ToInt32() > 0;

        /// <summary>
        /// True only when prevenda holds a row with this number, store and exactly this timestamp
        /// to the second. The yyyyMMdd HH:mm:ss literal is read the same way under any DATEFORMAT.
        /// A stored value with a fractional second does not match.
        /// </summary>
        public static bool CheckPrevendaInalterada(int codEmpresa, long numPrevenda, DateTime dataPrevenda) => new DbHelper()
            .ExecuteScalar(DbHelper.CriarComando($"select count(numPrevenda) from detnew..prevenda where numprevenda = {numPrevenda} and codempresa = {codEmpresa} and data = '{dataPrevenda.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)}';", 120, CommandType.Text), false)
            .ToInt32() > 0;

        /// <summary>
        /// Returns the first non-empty Cupom stored for the pre-sale and store. With no such row,
        /// ExecuteScalar gives null, which Convert.ToString turns into an empty string.
        /// </summary>
        public static string CupomFarmPop(long numPrevenda, int codEmpresa)
        {
            var command = DbHelper.CriarComando("select  Cupom from soldarenNEW..PreVendaCupom where NumPrevenda = @NumPrevenda and CodEmpresa = @CodEmpresa and LEN(cast(Cupom as nvarchar(max))) > 0");

            command.AddParametros("@NumPrevenda", numPrevenda);

            command.AddParametros("@CodEmpresa", codEmpresa);

            return Convert.ToString(new DbHelper().ExecuteScalar(command, false));
        }

        /// <summary>
        /// True when some non-empty Cupom entry of the pre-sale is not marked Estornado and its
        /// PreVenda row has status 'A'. Marking an entry through SetEstornoFarmPop therefore makes
        /// this return false for it.
        /// </summary>
        public static bool FarmPopAutorizadaAnteriormente(long numPrevenda, int codEmpresa)
        {
            var command = DbHelper.CriarComando("select count(pvc.NumPrevenda) from soldarenNEW..PreVendaCupom pvc inner join soldarenNEW..PreVenda pv on pv.NumPrevenda = pvc.NumPrevenda and pv.CodEmpresa = pvc.CodEmpresa where pvc.NumPrevenda = @NumPrevenda and pvc.CodEmpresa = @CodEmpresa and LEN(cast(Cupom as nvarchar(max))) > 0 and pv.Status = 'A' and pvc.Estornado = 'false';");

            command.AddParametros("@NumPrevenda", numPrevenda);

            command.AddParametros("@CodEmpresa", codEmpresa);

            return new DbHelper().ExecuteScalar(command, false).ToInt32() > 0;
        }

        /// <summary>
        /// Sets the Estornado flag on every PreVendaCupom row of the pre-sale and store. The
        /// default true marks them; passing false clears the mark again.
        /// </summary>
        public static void SetEstornoFarmPop(long numPrevenda, int codEmpresa, bool estorno = true)
        {
            var command = DbHelper.CriarComando("update soldarenNEW..PreVendaCupom set Estornado = @Estornado where NumPrevenda = @NumPrevenda and CodEmpresa = @CodEmpresa;");

            command.AddParametros("@NumPrevenda", numPrevenda);

            command.AddParametros("@CodEmpresa", codEmpresa);

            command.AddParametros("@Estornado", estorno);

            new DbHelper().ExecuteNonQuery(command, eTipoReplicacao.Enviar);
        }
    }
}
